Imports Microsoft.Office.Interop

Module modFonctions
    Private rkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
    ''' <summary>
    ''' Built once, when the module first initializes, from the InstallPath value under the SOFTWARE
    ''' registry key of the local machine, with the executable name appended.
    ''' </summary>
    Public CamStudioPath As String = rkey.OpenSubKey("SOFTWARE").OpenSubKey("CamStudio+").OpenSubKey("InstallPath").GetValue("InstallPath") & "\CamStudio+.exe"
    ''' <summary>
    ''' Set together with strNomFichierRecu by ThreadProc when a "folder#name" message arrives, and
    ''' always given a trailing backslash there; EndTreatment combines the two into the final log
    ''' path.
    ''' </summary>
    Private CheminEnreg As String = ""
    ''' <summary>
    ''' Together with pauseStartTime, this records whether a pause is running so that SSEnd can
    ''' close it before writing the footer.
    ''' </summary>
    Public pauseMode As Boolean = False
    Private pauseStartTime As Date
    Private strNomFichierRecu As String = ""

    ''' <summary>
    ''' Set only in SSBegin and pushed forward by pauseTimeSpent, so every timing line measures time
    ''' since the show began, minus pauses.
    ''' </summary>
    Public HeureDepartSlide As Date

    Public sTimingFileName As String
    Public sPathTimingInfo As String

    Private objPpt As PowerPoint.Application


    'Lancement sur le changement de la slide
    Sub SSBegin(ByVal lSlideNum As Long, ByVal sSlideTitle As String)
        HeureDepartSlide = Now()
        Dim vFSO, vTextStream As Object
        'ajout des informations dans le fichier
        Dim strPathTIMING As String = Environment.CurrentDirectory
        ' SSBegin creates the timing log empty, overwriting any file of the same name, in the
        ' current directory; SSNextSlide and SSEnd append to it later.
        vFSO = CreateObject("Scripting.FileSystemObject")
        Dim dateNow As Date = Now()
        ' Date and time parts are not zero-padded, so the name is day, month, year, an underscore,
        ' then hour, minute and second run together.
        sTimingFileName = "timing" & Day(dateNow) & Month(dateNow) & Year(dateNow) & "_" & Hour(dateNow) & Minute(dateNow) & Second(dateNow) & ".log"
        sPathTimingInfo = strPathTIMING & "\" & sTimingFileName

        vTextStream = vFSO.CreateTextFile(sPathTimingInfo, True, False)
        vTextStream.Close()

    End Sub

    Sub SSNextSlide(ByVal lSlideNum As Long, ByVal sSlideTitle As String)
        Dim vTextStream As Object
        Dim vFSO As Object = CreateObject("Scripting.FileSystemObject")
        ' In OpenTextFile, mode 8 opens the file for appending, True creates it if it is missing,
        ' and 0 writes ASCII.
        vTextStream = vFSO.OpenTextFile(sPathTimingInfo, 8, True, 0)
        vTextStream.write(TimingEntryTEMPOTXT(lSlideNum, sSlideTitle))
        vTextStream.Close()
    End Sub

    Sub SSEnd()
        ' If a pause is still open, it is closed here so that its length is excluded from the END
        ' time.
        If pauseMode = True Then
            pauseTimeSpent(pauseStartTime, Now)
            pauseMode = False
        End If

        Dim vTextStream As Object
        Dim vFSO As Object = CreateObject("Scripting.FileSystemObject")
        vTextStream = vFSO.OpenTextFile(sPathTimingInfo, 8, True, 0)
        vTextStream.write(TimingFooterTEMPOTXT())
        vTextStream.Close()
    End Sub

    Sub EndTreatment()
        ' If no name was received, the user picks a folder; if they cancel, the log stays in the
        ' current directory.
        If strNomFichierRecu = "" Then
            ' Displays the Folder Browser dialog.
            Dim FolderBrowser As New System.Windows.Forms.FolderBrowserDialog

            ' Sets the text which displays in the Folder Browser dialog.
            FolderBrowser.Description = _
                "Please choose a directory where to save the file."

            ' Shows the Folder Browser dialog.
            If (FolderBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                System.IO.File.Move(sPathTimingInfo, FolderBrowser.SelectedPath & "\" & sTimingFileName)
            End If
        Else
            Try
                ' CheminEnreg already ends with a backslash, so the name is appended directly.
                System.IO.File.Move(sPathTimingInfo, CheminEnreg & strNomFichierRecu & ".log")
            Catch ex As System.Exception
                Dim message As String
                ' On failure, the log is copied into the received folder under its generated name,
                ' and the message reports wherever the log actually remains.
                If Not CheminEnreg.Equals(String.Empty) Then
                    message = CheminEnreg & "\" & sTimingFileName
                    Try
                        System.IO.File.Copy(sPathTimingInfo, message)
                    Catch
                        message = sPathTimingInfo
                    End Try
                Else
                    message = sPathTimingInfo
                End If
                MsgBox("Error while saving the file : " & strNomFichierRecu & ".log. Message saved in " & message, MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub

    ' Tests whether the given folder is writable
    Function IsFolderWriteable(ByVal sFolderName As String) As Boolean
        Dim sTestFile As String

        ' Any failure while creating, writing or deleting the test file jumps to ErrHandler, which
        ' returns False and shows the error.
        On Error GoTo ErrHandler

        sTestFile = sFolderName & "\test.out"
        Dim objFSO, fs
        objFSO = CreateObject("Scripting.FileSystemObject")
        fs = objFSO.CreateTextFile(sTestFile, True)
        fs.WriteLine("This is a test.")
        fs.Close()
        objFSO.DeleteFile(sTestFile)

        Return True

ErrHandler:
        IsFolderWriteable = False
        MsgBox("Error: Cannot write to that folder" & vbCrLf & Err.Number & ": " & Err.Description)

    End Function

    Function TimingEntryTEMPOTXT(ByVal lSlideNum As Long, ByVal sSlideTitle As String) As String
        Dim lTotSlideLength As Long = 0
        TimingEntryTEMPOTXT = ""
        Dim lRemMinutes As Long = 0

        'create the minute, seconde,... string
        lTotSlideLength = DateDiff(DateInterval.Second, HeureDepartSlide, Now())
        ' The passes peel off seconds, then minutes, then hours, prepending each as two digits.
        ' For example, 3725 s gives 5 with 62 left, then 2 with 1 left, then 1, producing
        ' "01:02:05".
        For i = 1 To 3
            If lTotSlideLength > 0 Then
                lRemMinutes = lTotSlideLength Mod 60
                lTotSlideLength = (lTotSlideLength - lRemMinutes) / 60
            Else
                lRemMinutes = 0
            End If

            ' The colon is added after every part except the seconds, and because each part is
            ' prepended, the colons fall between the parts.
            TimingEntryTEMPOTXT = IIf(CStr(lRemMinutes).Length = 1, "0" & CStr(lRemMinutes), lRemMinutes) & IIf(i <> 1, ":", "") & TimingEntryTEMPOTXT
        Next

        'Range the tempo to the file.
        If lSlideNum = 0 Then
            TimingEntryTEMPOTXT = TimingEntryTEMPOTXT & " " & sSlideTitle & vbCrLf
        Else
            TimingEntryTEMPOTXT = TimingEntryTEMPOTXT & " " & lSlideNum & " " & sSlideTitle & vbCrLf
        End If
    End Function

    Function TimingFooterTEMPOTXT() As String
        ' The footer is an ordinary timing line whose title is "END" in quotes, with no slide
        ' number.
        TimingFooterTEMPOTXT = TimingEntryTEMPOTXT(0, """END""")
    End Function

    'Fonction Gérant la pause
    Sub pauseTimeSpent(ByVal pauseStartTime As Date, ByVal pauseStopTime As Date)
        Dim pauseNumHours As Long = DateDiff(DateInterval.Hour, pauseStartTime, pauseStopTime)
        Dim pauseNumMinutes As Long = DateDiff(DateInterval.Minute, pauseStartTime, pauseStopTime) - pauseNumHours * 60
        ' The seconds are whatever remains after the hours and minutes, so the three Add calls
        ' move HeureDepartSlide forward by exactly the pause's total whole seconds.
        Dim pauseNumSeconds As Long = DateDiff(DateInterval.Second, pauseStartTime, pauseStopTime) - (pauseNumHours * 3600 + pauseNumMinutes * 60)

        HeureDepartSlide = HeureDepartSlide.AddSeconds(pauseNumSeconds)
        HeureDepartSlide = HeureDepartSlide.AddMinutes(pauseNumMinutes)
        HeureDepartSlide = HeureDepartSlide.AddHours(pauseNumHours)
    End Sub

    Public t As System.Threading.Thread
    Public objCom As ComSocketUdp

    Public Sub ThreadProc()
        Dim message As String = Nothing
        Dim tempTab() As String
        Try
            ' The loop runs until this thread is aborted, asked to abort, or suspended.
            While (System.Threading.Thread.CurrentThread.ThreadState <> Threading.ThreadState.Aborted) And (System.Threading.Thread.CurrentThread.ThreadState <> Threading.ThreadState.AbortRequested) And (System.Threading.Thread.CurrentThread.ThreadState <> Threading.ThreadState.Suspended)
                message = objCom.Recevoir
                If Not message Is Nothing Then
                    ' A message containing "#" is read as folder#name; because it matches no
                    ' command, it also reaches the final Else branch and ends the session.
                    tempTab = message.Split("#"c)
                    If tempTab.Length > 1 Then
                        CheminEnreg = tempTab(0) & "\"
                        strNomFichierRecu = tempTab(1)
                    End If
                    ' The slideshow runs from the slide selected in the first window to the last
                    ' slide, and "slideshow" is sent back.
                    If String.Compare(message, "start") = 0 Then
                        With objPpt.ActivePresentation.SlideShowSettings
                            .RangeType = PowerPoint.PpSlideShowRangeType.ppShowSlideRange
                            .StartingSlide = objPpt.Windows(1).Selection.SlideRange.SlideNumber
                            .EndingSlide = objPpt.ActivePresentation.Slides.Count
                            .Run()
                        End With
                        objCom.Envoyer("slideshow")
                    ElseIf String.Compare(message, "error") = 0 Then

                    ElseIf String.Compare(message, "pause") = 0 Then
                        pauseMode = True
                        pauseStartTime = Now()
                    ElseIf String.Compare(message, "endpause") = 0 Then
                        pauseMode = False
                        pauseTimeSpent(pauseStartTime, Now())
                    Else
                        ' Any text that is not a command saves the log and stops listening;
                        ' Closing aborts this same thread, and the resulting abort exception lands
                        ' in the Catch below.
                        EndTreatment()
                        Closing()
                    End If
                End If
            End While
        Catch ex As System.Exception
            ' The Catch disposes of the socket and clears it, so StopCapture and Closing skip it
            ' afterwards.
            objCom.Dispose()
            objCom = Nothing
        End Try
    End Sub

    Public Sub StartListen(ByVal inAppliPpt As PowerPoint.Application)
        objPpt = inAppliPpt
        ' The socket is opened on the loopback address with ports 10000 and 10001.
        objCom = New V3Capture.ComSocketUdp("127.0.0.1", 10000, 10001, 0)
        t = New System.Threading.Thread(AddressOf ThreadProc)
        ' A single-threaded apartment is needed for the PowerPoint COM calls and for the
        ' FolderBrowserDialog that EndTreatment can show from this thread.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
    End Sub

    Sub StopCapture()
        If Not objCom Is Nothing Then
            objCom.Envoyer("stop")
        End If
    End Sub

    Sub Closing()
        If Not objCom Is Nothing Then
            ' Reception is stopped before the listening thread is aborted.
            objCom.StopperReception()
        End If
        If Not t Is Nothing Then
            t.Abort()
        End If
    End Sub

End Module
