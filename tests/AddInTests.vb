<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The host loads and unloads the add-in.
Public Class AddInTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts with a fresh one-slide host
    ''' and a new Connect.
    ''' </summary>
    Private ReadOnly app As New Application({"Agenda"})
    Private ReadOnly addIn As IDTExtensibility2 = New Connect

    Private Function Captions(ByVal bar As String) As String()
        Return (From control As CommandBarControl In app.CommandBars(bar).Controls Select control.Caption).ToArray()
    End Function

    <Fact>
    Public Sub LoadingPutsOneButtonInEachBar()
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, addIn, Nothing)
        ' In Startup mode the buttons wait for OnStartupComplete.
        Assert.Empty(Captions("Tools"))
        addIn.OnStartupComplete(Nothing)
        Assert.Equal({"V3 Capture"}, Captions("Tools"))
        Assert.Equal({"V3 Capture"}, Captions("Standard"))

        ' Connecting again while the buttons exist leaves one button in each bar, not two.
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, addIn, Nothing)
        Assert.Equal({"V3 Capture"}, Captions("Tools"))
        Assert.Equal({"V3 Capture"}, Captions("Standard"))
    End Sub

    <Fact>
    Public Sub UnloadingByTheUserTakesTheStandardButtonAway()
        ' AfterStartup puts the buttons in without OnStartupComplete, so the Standard bar has one
        ' to lose.
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, addIn, Nothing)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, Nothing)
        Assert.Empty(Captions("Standard"))
    End Sub
End Class
