Imports System.IO
Imports Connect
Imports Connect.Tests.AppFixture

''' <summary>Start, tray menu, phone window and its rollover buttons.</summary>
<Collection("App")>
Public Class PhoneTests
    ''' <summary>
    ''' Checks the start, the tray menu and the phone window by clicking tray items, raising
    ''' protected event methods and reading the device's properties. Tests share the program the
    ''' fixture started, so each one puts back what it changes, such as the close action or a live
    ''' call. SetVolumeAt finds the volume control at a point of the window, clicks the child under
    ''' that point to open its slider, and sets the slider's value. The rollover test writes its own
    ''' images into a Branding folder and deletes it afterwards.
    ''' </summary>
    <Fact>
    Public Sub FirstStartOpensTheConfigurationAndBuildsTheTrayMenu()
        Assert.True(FirstRunOpenedConfiguration)
        Dim lItems As List(Of String) = Ui(Function() basConnect.gTrayMenu.TrayIcon.ContextMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToList())
        ' Intersect keeps the menu's own order and drops other items, so this checks that these
        ' items are present in this order while allowing more.
        Assert.Equal({"Phone", "Presence", "Messaging", "Address Book", "Call History", "Configuration", "Exit Go Communicator"}, lItems.Intersect({"Phone", "Presence", "Messaging", "Address Book", "Call History", "Configuration", "Exit Go Communicator"}))
        Assert.True(Ui(Function() basConnect.gTrayMenu.TrayIcon.Visible))
    End Sub

    <Fact>
    Public Sub PhoneItemOpensThePhoneWindowWhereTypedKeysDial()
        Ui(Sub() basConnect.gTrayMenu.TrayIcon.ContextMenuStrip.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Phone").PerformClick())
        Dim frm As Form = basConnect.gfrmPhone
        Assert.True(Ui(Function() frm.Visible))
        Assert.Equal("Phone", Find(Of Label)(frm, "labBranding").Text)

        ' Each character goes through OnKeyPress, and the carriage return dials the digits typed
        ' so far, "50".
        For Each c As Char In "50" & vbCr
            Raise(frm, "OnKeyPress", New KeyPressEventArgs(c))
        Next
        Assert.Equal("50", Ui(Function() ClientApp.gDevice.Calls.Last()("Number")))
        ' Hangs up so later tests start without a call.
        Ui(Sub() ClientApp.gDevice.Hangup("*"))
    End Sub

    <Fact>
    Public Sub CloseButtonHidesThePhoneWhenCloseActionIsHide()
        Act("Phone")
        ' Lowercase "hide" still hides the window, so the setting's case doesn't matter here.
        Ui(Sub() xUserSettings.Value("Interface\CloseAction") = "hide")
        Raise(Find(Of PictureBox)(basConnect.gfrmPhone, "btnClose"), "OnClick", EventArgs.Empty)
        Assert.False(Ui(Function() basConnect.gfrmPhone.Visible))
        ' Puts back CLOSE so other tests keep the shared setting.
        Ui(Sub() xUserSettings.Value("Interface\CloseAction") = "CLOSE")
    End Sub

    ''' <summary>Clicks the volume button at the point of the phone window, opens its slider and moves it.</summary>
    Private Shared Function SetVolumeAt(oPoint As Point, nVolume As Integer) As UCClientUI.ctlVolume
        Dim oPanel As Control = Find(Of Control)(basConnect.gfrmPhone, "MainPanel")
        Dim ctl As UCClientUI.ctlVolume = Ui(Function() oPanel.GetChildAtPoint(oPoint))
        ' The point is in MainPanel's coordinates, and subtracting ctl.Location converts it to the
        ' control's own: (370, 270) with the control at (350, 250) gives (20, 20).
        Raise(Ui(Function() ctl.GetChildAtPoint(oPoint - ctl.Location)), "OnClick", EventArgs.Empty)
        Ui(Sub() Find(Of TrackBar)(ctl, "barVolume").Value = nVolume)
        Return ctl
    End Function

    <Fact>
    Public Sub BothVolumeButtonsOpenTheirSlidersWhichSetTheDevicesVolumes()
        Act("Phone")
        ' In this window's layout, (370, 270) lies on the speaker control and (330, 270) on the
        ' microphone control.
        Dim ctlSpk = SetVolumeAt(New Point(370, 270), 30)
        Assert.Equal("CtlVolumeSpk", ctlSpk.Name)
        Assert.Equal("30", Ui(Function() ClientApp.gDevice.GetProperty("SpeakerVolume")))
        Dim ctlMic = SetVolumeAt(New Point(330, 270), 70)
        Assert.Equal("CtlVolumeMic", ctlMic.Name)
        Assert.Equal("70", Ui(Function() ClientApp.gDevice.GetProperty("MicrophoneVolume")))
        ' Opening the microphone slider has closed the speaker's, so only one slider is open at a
        ' time.
        Assert.False(Ui(Function() ctlSpk.Expanded))
        Raise(Find(Of Label)(ctlMic, "lblMode"), "OnClick", EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub RolloverShowsTheStatesImageElseFallsBackToHoverAndEnabled()
        Dim sFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Branding")
        Directory.CreateDirectory(sFolder)
        Try
            ' The images are told apart by width: enabled is 2 pixels wide, hover 3.
            Call (New Bitmap(2, 2)).Save(Path.Combine(sFolder, "TestEnabled3.png"))
            Call (New Bitmap(3, 3)).Save(Path.Combine(sFolder, "TestHover3.png"))
            Dim btn As ctlRollover = Ui(Function() New ctlRollover With {.RolloverImage = "Test"})
            Assert.Equal(2, Ui(Function() btn.Image.Width))
            Raise(btn, "OnMouseEnter", EventArgs.Empty)
            Assert.Equal(3, Ui(Function() btn.Image.Width))
            ' There is no pressed image, so mouse down keeps the hover image.
            Raise(btn, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            Assert.Equal(3, Ui(Function() btn.Image.Width))
            Raise(btn, "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(2, Ui(Function() btn.Image.Width))
            ' There is no disabled image, so disabling falls back to the enabled one.
            Ui(Sub() btn.Enabled = False)
            Assert.Equal(2, Ui(Function() btn.Image.Width))
        Finally
            ' The folder is deleted even when an assert fails.
            Directory.Delete(sFolder, True)
        End Try
    End Sub
End Class
