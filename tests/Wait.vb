' Helpers for tests that wait on another thread.
Module Wait
    ''' <summary>Polls until the condition holds; fails after 10 seconds.</summary>
    Sub Await(ByVal condition As Func(Of Boolean))
        Dim watch = Stopwatch.StartNew()
        Do Until condition()
            Assert.True(watch.ElapsedMilliseconds < 10000, "timed out")
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Whether a UDP socket is bound to 127.0.0.1 on the port.</summary>
    Function Listening(ByVal port As Integer) As Boolean
        Return File.ReadAllText("/proc/net/udp").Contains("0100007F:" & port.ToString("X4"))
    End Function
End Module
