' The example that does PowerPoint's part, and no more: on the stand-ins in stubs/Office it loads
' the add-in as a host does, presses its button and runs the slide show, one command a line.
Module Host
    Sub Main(ByVal args() As String)
        ' Each line of the file named by the first argument becomes one slide's title, in order,
        ' and an empty line gives a slide without a title.
        Dim app As New Application(File.ReadAllLines(args(0)))
        Dim custom As Array = Nothing
        ' CreateObject finds the add-in through its registered ProgID, so the example runs only
        ' where V3Capture.Connect is registered for COM.
        Dim addIn As IDTExtensibility2 = CreateObject("V3Capture.Connect")
        ' This handler is added before the add-in connects, so on each slide it prints before any
        ' handler that the add-in adds to the same event.
        AddHandler app.SlideShowNextSlide, Sub(Wn) PrintSlide(Wn.View.Slide)
        ' Startup mode followed by OnStartupComplete is a host's start order, and in this mode the
        ' add-in's buttons appear only once OnStartupComplete runs.
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, addIn, custom)
        addIn.OnStartupComplete(custom)
        PrintBars(app)
        Do
            Dim line = Console.ReadLine()
            If line Is Nothing OrElse line = "quit" Then Exit Do
            Dim words = line.Split({" "c}, 2)
            Try
                Select Case words(0)
                    Case "select"
                        app.Windows(1).Selection.SlideRange = app.ActivePresentation.Slides(CInt(words(1)))
                    Case "click"
                        Dim button = app.CommandBars(words(1))?.Controls("V3 Capture")
                        If button Is Nothing Then Console.WriteLine("No V3 Capture button in " & words(1)) Else button.Execute()
                    Case "next", "end"
                        Dim show = app.ActivePresentation.SlideShowWindow
                        If show Is Nothing Then
                            Console.WriteLine("No slide show is running")
                        ElseIf words(0) = "next" Then
                            show.View.Next()
                        Else
                            show.View.Exit()
                        End If
                    Case "unload"
                        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
                        PrintBars(app)
                    Case "load"
                        ' AfterStartup mode needs no OnStartupComplete, because the buttons appear
                        ' during OnConnection itself.
                        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, addIn, custom)
                        PrintBars(app)
                    Case Else
                        Console.WriteLine("Unknown command: " & line)
                End Select
            Catch ex As Exception
                ' A missing argument, a number that CInt cannot read or an error from the add-in
                ' lands here, so one bad command does not end the loop.
                Console.WriteLine(line & ": " & ex.Message)
            End Try
        Loop
        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        PrintBars(app)
        ' The add-in's listening thread, where one runs, ends with the host.
        Environment.Exit(0)
    End Sub

    Private Sub PrintBars(ByVal app As Application)
        For Each name In {"Tools", "Standard"}
            Console.WriteLine(name & ": " & String.Join(", ", From control As CommandBarControl In app.CommandBars(name).Controls Select control.Caption))
        Next
    End Sub

    Private Sub PrintSlide(ByVal shown As Slide)
        Console.WriteLine("Slide " & shown.SlideNumber & ": " & If(shown.Shapes.HasTitle, shown.Shapes.Title.TextFrame.TextRange.Text, "(no title)"))
    End Sub
End Module
