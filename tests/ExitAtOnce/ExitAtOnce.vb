' Stands in for CamStudio+ in the tests: the add-in's click launches it, and it exits at once.
Module ExitAtOnce
    Sub Main()
    End Sub
End Module
