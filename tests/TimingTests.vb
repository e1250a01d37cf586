' The timing log's rules, through modFonctions.
Public Class TimingTests
    <Fact>
    Public Sub EntriesCountTheTimeSinceTheShowsStart()
        ' A start 3600 + 1380 + 5 = 4985 seconds ago gives 01:23:05.
        HeureDepartSlide = Now.AddSeconds(-(3600 + 23 * 60 + 5))
        Assert.Equal("01:23:05 3 ""Agenda""" & vbCrLf, TimingEntryTEMPOTXT(3, """Agenda"""))
        Assert.Equal("01:23:05 ""END""" & vbCrLf, TimingFooterTEMPOTXT())
    End Sub

    <Fact>
    Public Sub APauseIsTakenOutOfTheTimesThatFollow()
        HeureDepartSlide = Now.AddSeconds(-(7199 + 7))
        ' The pause lasts 7199 seconds, from 10:00:00 to 11:59:59, so 7206 elapsed seconds leave
        ' 7.
        pauseTimeSpent(#1/1/2026 10:00:00 AM#, #1/1/2026 11:59:59 AM#)
        Assert.Equal("00:00:07 ""END""" & vbCrLf, TimingFooterTEMPOTXT())
    End Sub
End Class
