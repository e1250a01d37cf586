' The button's click, and the recorder's messages, with this test as the recorder.
Public Class ShowTests
    Implements IDisposable
    ''' <summary>
    ''' The third title is empty, so that slide has no title and its log entry reads "Slide #3".
    ''' </summary>
    Private ReadOnly app As New Application({"Agenda", "Étude à faire", ""})
    Private ReadOnly addIn As New Connect
    ''' <summary>
    ''' The test binds 10001, the port CamStudio+ listens on, to get the add-in's messages, while
    ''' the add-in listens on 10000.
    ''' </summary>
    Private ReadOnly recorder As New UdpClient(New IPEndPoint(IPAddress.Loopback, 10001))
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub New()
        ' Without CamStudio+ the click would wait on a message box.
        Assert.True(File.Exists(CamStudioPath))
        recorder.Client.ReceiveTimeout = 10000
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, addIn, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        recorder.Close()
        Directory.Delete(folder, True)
    End Sub

    ' The add-in binds its port anew for each message, so wait until it listens.
    Private Sub Say(ByVal text As String)
        ' Listening reads /proc/net/udp, so these waits work only on Linux.
        Await(Function() Listening(10000))
        Dim data = Encoding.UTF8.GetBytes(text)
        recorder.Send(data, data.Length, New IPEndPoint(IPAddress.Loopback, 10000))
    End Sub

    Private Function Hear() As String
        Dim sender As IPEndPoint = Nothing
        Return Encoding.UTF8.GetString(recorder.Receive(sender))
    End Function

    ' Clicks the Tools button (the click reaches the add-in through the Standard one's Tag).
    Private Sub Click()
        app.CommandBars("Tools").Controls("V3 Capture").Execute()
    End Sub

    Private Function StartShow() As SlideShowView
        Click()
        Say("start")
        ' Once slideshow arrives the show is running, so SlideShowWindow is set.
        Assert.Equal("slideshow", Hear())
        Return app.ActivePresentation.SlideShowWindow.View
    End Function

    ' Ends the show and, as the recorder, hands the log to folder\name; returns the log's lines.
    Private Function EndShow(ByVal view As SlideShowView, Optional ByVal name As String = "show") As String()
        view.Exit()
        ' Ending the show makes the add-in send stop, and the reply of folder and name joined by #
        ' tells it where to move the log.
        Assert.Equal("stop", Hear())
        Say(folder & "#" & name)
        ' The log is read only after objCom is Nothing again, the point at which the add-in has
        ' stopped listening.
        Await(Function() objCom Is Nothing)
        Return File.ReadAllLines(Path.Combine(folder, name & ".log"))
    End Function

    <Fact>
    Public Sub ClickListensAndStartRunsTheShowFromTheSelectedSlide()
        app.Windows(1).Selection.SlideRange = app.ActivePresentation.Slides(2)
        Dim view = StartShow()
        Assert.Equal(2, view.Slide.SlideNumber)
        ' With slide 2 selected, the show runs from that slide to the last of the 3 slides.
        Assert.Equal(3, app.ActivePresentation.SlideShowSettings.EndingSlide)
        EndShow(view)
    End Sub

    <Fact>
    Public Sub AShowStartedFromTheBeginningLogsItsOwnSlides()
        ' The click starts listening, but the show is run straight from its settings while slide 2
        ' is still selected.
        Click()
        app.Windows(1).Selection.SlideRange = app.ActivePresentation.Slides(2)
        Dim view As SlideShowView
        With app.ActivePresentation.SlideShowSettings
            .StartingSlide = 1
            .EndingSlide = 3
            view = .Run().View
        End With
        view.Next()
        view.Next()
        ' Every time is 00:00:00 because the whole show takes well under a second.
        Assert.Equal({"00:00:00 1 ""Agenda""", "00:00:00 2 ""Étude à faire""", "00:00:00 3 ""Slide #3""", "00:00:00 ""END"""}, EndShow(view))
    End Sub

    <Fact>
    Public Sub AStartThatFailsEndsListening()
        ' With no slide selected the start fails, objCom going back to Nothing shows that
        ' listening has ended, and a later click must still work.
        app.Windows(1).Selection.SlideRange = Nothing
        Click()
        Say("start")
        Await(Function() objCom Is Nothing)
        app.Windows(1).Selection.SlideRange = app.ActivePresentation.Slides(1)
        EndShow(StartShow())
    End Sub

    <Fact>
    Public Sub EachSlideShownAndTheEndAreLogged()
        Dim view = StartShow()
        view.Next()
        view.Next()
        ' While the show runs, the log sits in the current directory under a name made of digits,
        ' such as timing12_34.log.
        Assert.Matches("^timing\d+_\d+\.log$", sTimingFileName)
        Assert.True(File.Exists(Path.Combine(Environment.CurrentDirectory, sTimingFileName)))
        Assert.Equal({"00:00:00 1 ""Agenda""", "00:00:00 2 ""Étude à faire""", "00:00:00 3 ""Slide #3""", "00:00:00 ""END"""}, EndShow(view))
    End Sub

    <Fact>
    Public Sub SlidesShownDuringAPauseAndThePauseAreLeftOut()
        Dim view = StartShow()
        Say("pause")
        Await(Function() pauseMode)
        view.Next()
        ' The 2 seconds spent paused would push later times to 00:00:02 if the pause were not
        ' taken out.
        Thread.Sleep(2000)
        Say("endpause")
        Await(Function() Not pauseMode)
        view.Next()
        ' The show ends while paused.
        Say("pause")
        Await(Function() pauseMode)
        Thread.Sleep(2000)
        ' Slide 2, shown while paused, is missing, and END still reads 00:00:00 although the show
        ' ended during a second pause.
        Assert.Equal({"00:00:00 1 ""Agenda""", "00:00:00 3 ""Slide #3""", "00:00:00 ""END"""}, EndShow(view))
    End Sub

    <Fact>
    Public Sub FolderAndNameMoveTheLogAndEndListening()
        EndShow(StartShow())
        ' Moving the log leaves no copy in the current directory.
        Assert.False(File.Exists(Path.Combine(Environment.CurrentDirectory, sTimingFileName)))
        ' The add-in's thread t must have ended before the next click.
        Await(Function() Not t.IsAlive)
        ' A later click listens again.
        EndShow(StartShow(), "again")
    End Sub
End Class
