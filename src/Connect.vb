Imports System.Runtime.InteropServices
Imports Extensibility
Imports Microsoft.Office.Core
Imports System.Windows.Forms

''' <summary>
''' The host uses this Guid and ProgId to identify the COM add-in, so changing either makes it a
''' different add-in.
''' </summary>
<GuidAttribute("E98387F3-F2DE-47EC-AF49-EAA4DB456DC7"), ProgIdAttribute("V3Capture.Connect")> _
Public Class Connect
    Implements IDTExtensibility2
    Dim addInInstance As Object
    Dim applicationObject As Object
    WithEvents objCommandBarButton As Microsoft.Office.Core.CommandBarButton
    WithEvents powerapp As Microsoft.Office.Interop.PowerPoint.Application
    Dim EnrgistrerFichier As Boolean = False
    Dim prcCamStudio As Process = New Process

#Region "Wizard Connexion"
    ''' <summary>
    ''' objCommandBarButton holds the last button created in OnStartupComplete, the Standard toolbar
    ''' one, so only that button is deleted here.
    ''' </summary>
    Public Sub OnBeginShutdown(ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnBeginShutdown


        '' Delete the command bar entry.
        objCommandBarButton.Delete()

    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnAddInsUpdate

    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnStartupComplete

        Dim commandBars As Microsoft.Office.Core.CommandBars
        Dim commandBar As Microsoft.Office.Core.CommandBar
        Dim commandBarControl As Microsoft.Office.Core.CommandBarControl
        Dim commandBarStandard As Microsoft.Office.Core.CommandBar


        '' Get the CommandBars object exposed by the application.
        commandBars = applicationObject.CommandBars

        '' Get reference to the "Tools" menubar.
        commandBar = commandBars("Tools")

        '' Delete "V3 Capture" CommandBarButton if it already exists from a previous connection
        For Each commandBarControl In commandBar.Controls
            ' Leftover buttons with this caption are removed so that reconnecting does not stack
            ' duplicates.
            If commandBarControl.Caption = "V3 Capture" Then
                commandBar.Controls("V3 Capture").Delete()
            End If
        Next

        '' Add a command bar button to the Tools menu.
        objCommandBarButton = _
            commandBar.Controls.Add(MsoControlType.msoControlButton)


        '' Set the button caption and other properties.
        With objCommandBarButton
            .Caption = "V3 Capture"  '' Text shown on the menu.
            .Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption  '' Button text only.
            .Tag = "V3 Capture"  '' We will use the tag to identify the control.
            .OnAction = "!<PowerPointAddIn.Connect>"  '' Call this Add-In.
            .Visible = True  '' Make the control visible.

        End With

        '' Get reference to the "Standard" menubar.
        commandBarStandard = commandBars("Standard")

        '' Delete "V3 Capture" CommandBarButton if it already exists from a previous connection
        For Each commandBarControl In commandBarStandard.Controls
            If commandBarControl.Caption = "V3 Capture" Then
                commandBarStandard.Controls("V3 Capture").Delete()
            End If
        Next

        '' Add a command bar button to the Standard menubar.
        objCommandBarButton = commandBarStandard.Controls.Add(MsoControlType.msoControlButton)
        '' Set the button caption and other properties.
        With objCommandBarButton
            .Caption = "V3 Capture"  '' Text shown on the menu.
            .Style = Microsoft.Office.Core.MsoButtonStyle.msoButtonCaption  '' Button text only.
            .Tag = "V3 Capture"  '' We will use the tag to identify the control.
            .OnAction = "!<PowerPointAddIn.Connect>"  '' Call this Add-In.
            .Visible = True  '' Make the control visible.
        End With

    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, _
    ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

        '' When disconnected, delete the control and all references.
        On Error Resume Next
        ' On host shutdown the host has already called OnBeginShutdown, so the button is only
        ' deleted here for other removal modes. Errors are ignored in case the button is already
        ' gone.
        If RemoveMode <> ext_DisconnectMode.ext_dm_HostShutdown Then
            OnBeginShutdown(custom)
        End If
        applicationObject = Nothing
    End Sub

    '' Save references to the Add-In and the PowerPoint application.
    Public Sub OnConnection(ByVal application As Object, _
    ByVal connectMode As Extensibility.ext_ConnectMode, _
    ByVal addInInst As Object, ByRef custom As System.Array) _
    Implements Extensibility.IDTExtensibility2.OnConnection

        ' powerapp holds the same object with a typed WithEvents reference, so the slideshow
        ' handlers below can receive events.
        applicationObject = application
        addInInstance = addInInst

        'Ajout de la variable powerapp pour placer WithEvents et disposer des événements
        powerapp = application

        ' When the add-in is loaded after startup, OnStartupComplete must be called here to create
        ' the buttons.
        If connectMode <> ext_ConnectMode.ext_cm_Startup Then
            OnStartupComplete(custom)
        End If

    End Sub
#End Region


#Region "Evnt"

    Private Sub objCommandBarButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles objCommandBarButton.Click
        ' Listening is started only while objCom is Nothing. A second click only shows a message.
        If objCom Is Nothing Then
            ' The registry read below throws if any key in the chain is missing. The file check
            ' only covers a path that does not exist.
            EnrgistrerFichier = True

            'V3 Capture will automatically and transparently start CamStudio for the user.
            'However, CamStudio is not only to be used for recording, as it is an easy to
            'use image and text editor as well. That is why we will find it by getting the
            'path in the register.

            CamStudioPath = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("CamStudio+").OpenSubKey("InstallPath").GetValue("InstallPath") & "\CamStudio+.exe"

            ' A missing executable still lets listening start; the user launches CamStudio by
            ' hand.
            If IO.File.Exists(CamStudioPath) Then
                prcCamStudio.StartInfo.FileName = CamStudioPath
            Else
                MsgBox("CamStudio not found (" & CamStudioPath & "). Please launch CamStudio manually.")
            End If

            StartListen(applicationObject)
            If IO.File.Exists(CamStudioPath) Then
                prcCamStudio.Start()
            End If
        Else
            MsgBox("V3 Capture is already launched. Please start CamStudio manually or press on CamStudio record button.")
        End If

    End Sub


    Private Sub powerapp_SlideShowBegin(ByVal Wn As Microsoft.Office.Interop.PowerPoint.SlideShowWindow) Handles powerapp.SlideShowBegin
        If EnrgistrerFichier Then
            Dim numslide As Integer

            ' The slide number is that of the slide the show displays.
            numslide = Wn.View.Slide.SlideNumber
            Dim m_titreslide As String

            If applicationObject.ActivePresentation.Slides(numslide).Shapes.HasTitle Then
                m_titreslide = """" & applicationObject.ActivePresentation.Slides(numslide).Shapes.Title.TextFrame.TextRange.Text.ToString & """"
            Else
                ' This differs from the next-slide handler, which labels an untitled slide as
                ' "Slide #n".
                m_titreslide = """Slide has no title"""
            End If

            SSBegin(numslide, m_titreslide)

        End If

    End Sub

    Private Sub powerapp_SlideShowNextSlide(ByVal Wn As Microsoft.Office.Interop.PowerPoint.SlideShowWindow) Handles powerapp.SlideShowNextSlide
        If EnrgistrerFichier Then
            Dim numslide As Integer

            numslide = Wn.View.Slide.SlideNumber
            Dim m_titreslide As String

            If applicationObject.ActivePresentation.Slides(numslide).Shapes.HasTitle Then
                m_titreslide = """" & applicationObject.ActivePresentation.Slides(numslide).Shapes.Title.TextFrame.TextRange.Text.ToString & """"
            Else
                m_titreslide = """Slide #" & numslide & """"
            End If

            ' While pauseMode is set, slide changes are not reported.
            If Not (pauseMode) Then
                SSNextSlide(numslide, m_titreslide)
            End If

        End If
    End Sub


    Private Sub powerapp_SlideShowEnd(ByVal Pres As Microsoft.Office.Interop.PowerPoint.Presentation) Handles powerapp.SlideShowEnd
        ' Capture stops on every show end, even when recording was never started.
        StopCapture()

        SSEnd()

        ' Clearing the flag means the next show is not reported until the button is clicked again.
        If EnrgistrerFichier Then
            EnrgistrerFichier = False
        End If

    End Sub

#End Region
End Class
