' A borderless, skinned phone window. Load paints the form and buttons from branding images, makes
' magenta areas transparent, restores the saved position, and passes gDevice to CallPages and the
' volume controls. Keystrokes go to CallPages, mouse presses on the surface drag the window, and
' the menu, minimize and close buttons drive the tray menu or hide the form. A user close only
' hides the form, while shutdown or task-manager closes run the FormClosed cleanup and end the
' process. The event handlers and WndProc report errors through DealError and then continue with
' the next statement.
Imports UCClient
Imports UCClient.Common
Imports System.Runtime.InteropServices
Imports UCClientUI
Public Class frmPhone

    Private Sub frmPhone_FormClosed(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed
        On Error GoTo oops
        gTrayMenu.ResetHelp(-1)
        SaveLocation(Me)

        ' This also runs when FormClosing calls this handler directly, with Nothing arguments,
        ' just before End.
        CallPages.Dispose()
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.FormClosed")
        Resume Next
    End Sub

    Private Sub frmPhone_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        On Error GoTo oops
        Dim hasMinMax As Boolean

        ' True for right-to-left layouts; it is passed only with the main panel's picture.
        hasMinMax = UCClientUi.gTranslate.RightToLeft <> RightToLeft.No
        ' Using magenta as both the back color and the transparency key lets the branding
        ' picture's shape define the visible window.
        Me.BackColor = Color.Magenta

        Me.TransparencyKey = Color.Magenta

        MainPanel.Dock = DockStyle.Fill


        BrandingSetPicture("CallPages3", CallPages, True, False)
        BrandingSetPicture("Phone3", MainPanel, True, hasMinMax)
        BrandingSetPicture("MenuEnabled3", btnMenu, True, False)

        BrandingSetPicture("Marque3", labBranding, False, False)
        ' If there is no marque image, the label shows translated text instead.
        If (labBranding.Image Is Nothing) Then
            labBranding.Text = QT("Phone", False, "", "")
        End If

        BrandingSetPicture("MinimizeEnabled3", btnMin, True, False)
        BrandingSetPicture("CloseEnabled3", btnClose, True, False)

        Dim bmp As Bitmap = libBranding.GetBrandingImage("TrayMenu_Phone1")
        lblIcon.Image = Pictures.GetThumbnailImage(bmp, 16)
        ' The top panel grows to the lowest bottom edge among the label and the two buttons.
        TopPanel.Height = Math.Max(labBranding.Bottom, _
            Math.Max(btnMin.Bottom, btnClose.Bottom))

        RestoreLocation(Me)
        UCClientUi.Translate(Me)

        CallPages.Initialize(gDevice)

        Dim pkt As dbPacket = Nothing

        ' With no device or no Capabilities packet, an empty packet is used, so both volume
        ' controls are hidden unless "Volume" is true.
        If Not (gDevice Is Nothing) Then pkt = gDevice.GetProperty("Capabilities")
        If (pkt Is Nothing) Then pkt = New dbPacket
        CtlVolumeMic.Visible = IsTrue(pkt.Value("Volume", Nothing))
        CtlVolumeSpk.Visible = IsTrue(pkt.Value("Volume", Nothing))

        ' The "MIC" and "SPK" modes given here come back as sMode in CtlVolume_VolumeChanged.
        CtlVolumeMic.Initialize("MIC", 50)
        CtlVolumeSpk.Initialize("SPK", 50)
        Return
oops:
        Common.DealError(Err.Description & "  @  frmPhone.Load")
        Resume Next
    End Sub

    Private Sub frmPhone_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        On Error GoTo oops
        CallPages.KeyPressed(e)
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.Load")
        Resume Next
    End Sub

    Private Sub btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu.Click, btnClose.Click, btnMin.Click
        On Error GoTo oops
        ' One handler serves three buttons, chosen by the upper-cased control name.
        Select Case UCase(sender.name)
            Case "BTNMENU"
                ' The tray's context menu opens just under the button, 2 px in and 5 px above its
                ' bottom, and grows leftward in right-to-left layouts.
                If UCClientUi.gTranslate.RightToLeft Then
                    gTrayMenu.TrayIcon.ContextMenuStrip.Show(btnMenu, _
                        New Point(2, btnMenu.Height - 5), _
                        ToolStripDropDownDirection.BelowLeft)
                Else
                    gTrayMenu.TrayIcon.ContextMenuStrip.Show(btnMenu, _
                        New Point(2, btnMenu.Height - 5), _
                        ToolStripDropDownDirection.BelowRight)
                End If

            Case "BTNMIN"
                Me.WindowState = FormWindowState.Minimized

            Case "BTNCLOSE"
                gTrayMenu.ResetHelp(-1)

                ' The setting defaults to "CLOSE", and "HIDE" matches in any case. Close raises
                ' FormClosing, where a UserClosing close is cancelled and the form hidden.
                If UCase(Common.GetSetting("User\Interface\CloseAction", "CLOSE")) = "HIDE" Then
                    gTrayMenu.ShowHint("CloseHide", QT("The Phone window has been minimized to the tray. Double click here to show it again.", False, "", ""))
                    Me.WindowState = FormWindowState.Minimized
                    Me.Hide()
                Else
                    Me.Close()
                End If

        End Select
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.btn_Click")
        Resume Next
    End Sub

    Private Sub MainPanel_MouseDown(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles MainPanel.MouseDown, labBranding.MouseDown, TopPanel.MouseDown
        On Error GoTo oops
        ' Releasing capture and sending WM_NCLBUTTONDOWN with HTCAPTION makes Windows treat the
        ' press as a title-bar drag of this borderless form.
        Win32.ReleaseCapture()
        Win32.SendMessage(Me.Handle, &HA1, &H2, 0)
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.MainPanel_MouseDown")
        Resume Next
    End Sub

    Private Sub frmPhone_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo oops
        SaveLocation(Me)
        Select Case e.CloseReason
            ' For these reasons the cleanup in FormClosed is run by hand and End stops the process
            ' at once.
            Case CloseReason.WindowsShutDown, CloseReason.None, CloseReason.TaskManagerClosing
                frmPhone_FormClosed(Nothing, Nothing)
                End
            ' For user or MDI closes the form is kept alive and only hidden. Any other reason lets
            ' the close proceed normally.
            Case CloseReason.MdiFormClosing, CloseReason.UserClosing
                e.Cancel = True
                Me.Hide()
        End Select
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.FormClosing")
        Resume Next
    End Sub

    ''' <summary>
    ''' This gives the same drag for presses on the form's own surface outside the panels.
    ''' </summary>
    Private Sub frmPhone_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error GoTo oops
        Win32.ReleaseCapture()
        Win32.SendMessage(Me.Handle, &HA1, &H2, 0)
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.MouseDown")
        Resume Next
    End Sub
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error GoTo oops
        Select Case m.Msg
            ' Non-client and client right-button presses (WM_NCRBUTTONDOWN, WM_RBUTTONDOWN) never
            ' reach the base WndProc, so default right-click handling does not run.
            Case &HA4, &H204
                Win32.ReleaseCapture()
            Case Else
                MyBase.WndProc(m)
        End Select

        Exit Sub
oops:
        DealError(Err.Description & " @ frmPhone.WndProc")
        Resume Next
    End Sub

    Private Sub CtlVolumeSpk_ExpandedChanged(ByVal bExpanded) Handles CtlVolumeSpk.ExpandedChanged
        On Error GoTo oops
        ' The expanded speaker panel is raised above other controls and the mic panel collapsed,
        ' so these handlers keep at most one panel open.
        If bExpanded Then
            Me.CtlVolumeSpk.BringToFront()
            CtlVolumeMic.Expanded = False
        Else
            Me.CtlVolumeSpk.SendToBack()
        End If
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.CtlVolumeSpk_ExpandedChanged")
        Resume Next
    End Sub

    Private Sub CtlVolumeMic_ExpandedChanged(ByVal bExpanded) Handles CtlVolumeMic.ExpandedChanged
        On Error GoTo oops
        ' Mirrors the speaker handler but leaves the z-order alone.
        If bExpanded Then CtlVolumeSpk.Expanded = False
        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.CtlVolumeMic_ExpandedChanged")
        Resume Next
    End Sub
    Private Sub CtlVolume_VolumeChanged(ByVal sMode As String, ByVal iNewVolume As Integer) Handles CtlVolumeMic.VolumeChanged, CtlVolumeSpk.VolumeChanged
        On Error GoTo oops
        ' Without a device, volume changes are dropped.
        If gDevice Is Nothing Then Exit Sub
        If sMode = "MIC" Then
            ' The value sent is read from the control's Volume property, not from iNewVolume.
            gDevice.SetProperty("MicrophoneVolume", CtlVolumeMic.Volume)
        Else
            gDevice.SetProperty("SpeakerVolume", CtlVolumeSpk.Volume)
        End If

        Exit Sub
oops:
        Common.DealError(Err.Description & "  @  frmPhone.CtlVolume_VolumeChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' With PreserveSig False, a failing HRESULT is raised as an exception instead of being
    ''' returned.
    ''' </summary>
    <DllImport("dwmapi.dll", PreserveSig:=False)> _
    Public Shared Sub DwmExtendFrameIntoClientArea(ByVal hwnd As IntPtr, ByRef margin As MARGINS)
    End Sub

    <DllImport("dwmapi.dll", PreserveSig:=False)> _
    Public Shared Function DwmIsCompositionEnabled() As Boolean
    End Function

    ''' <summary>
    ''' Fields stay in Left, Right, Top, Bottom order, the sequential layout that
    ''' DwmExtendFrameIntoClientArea reads.
    ''' </summary>
    Structure MARGINS
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
        Public Bottom As Integer
    End Structure
End Class
