Imports System.IO
Imports Connect
Imports Connect.Tests.AppFixture

''' <summary>Configuration and window places, in this process.</summary>
<Collection("App")>
Public Class ConfigTests
    ''' <summary>
    ''' Opens the configuration form by a tray item, an action or a version upgrade, changes its
    ''' controls, and checks the stored settings and the tray menu. OpenConfiguration runs the
    ''' trigger, then polls for up to 20 seconds until the form is open. Save sets the close action
    ''' and preview, clicks Save, and waits until both the stored setting and the tray reflect them.
    ''' The first test ends by saving CLOSE and no preview, so later tests share those settings.
    ''' </summary>
    Private Shared Function OpenConfiguration(a As Action) As UCClientUI.frmConfiguration
        a()
        WaitUntil(Function() OpenForm(Of UCClientUI.frmConfiguration)() IsNot Nothing)
        Return OpenForm(Of UCClientUI.frmConfiguration)()
    End Function

    Private Shared Sub Save(frm As UCClientUI.frmConfiguration, sCloseAction As String, bPreview As Boolean)
        Ui(Sub()
               Find(Of ComboBox)(frm, "cmbCloseAction").Text = sCloseAction
               Find(Of CheckBox)(frm, "chkPreview").Checked = bPreview
           End Sub)
        Click(frm, "btnSave")
        WaitUntil(Function() Ui(Function() Common.GetSetting("User\Interface\CloseAction") = sCloseAction AndAlso basConnect.gTrayMenu.PreviewCalls = bPreview))
    End Sub

    <Fact>
    Public Sub SavedConfigurationIsKeptAndTheTrayMenuReflectsIt()
        Assert.True(File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Go Communicator", "Settings.xml")).Contains("<Devices>"))

        ' The tray's "Configuration" item opens the same form that the Settings action opens
        ' later.
        Dim frm = OpenConfiguration(Sub() Ui(Sub() basConnect.gTrayMenu.TrayIcon.ContextMenuStrip.Items.Cast(Of ToolStripItem).First(Function(i) i.Text = "Configuration").PerformClick()))
        Assert.Equal("CLOSE", Find(Of ComboBox)(frm, "cmbCloseAction").Text)
        Save(frm, "HIDE", True)
        Assert.Equal("HIDE", Ui(Function() Common.GetSetting("User\Interface\CloseAction")))
        Assert.True(Ui(Function() basConnect.gTrayMenu.PreviewCalls))

        ' Hosted by the core, the tray neither previews calls nor sends DTMF, whatever the settings
        WithBranding("<Branding><Device>DEVCORE</Device></Branding>", Sub() Ui(Sub() basConnect.LoadTray()))
        ' The tray is reloaded under DEVCORE branding and read before it is loaded again without
        ' branding; WithBranding reloads only the branding, not the tray.
        Dim bPreviewOrDtmf As Boolean = Ui(Function() basConnect.gTrayMenu.PreviewCalls OrElse basConnect.gTrayMenu.SupportDtmf)
        Ui(Sub() basConnect.LoadTray())
        ' The assert comes after the tray is restored, so a failure can't leave the DEVCORE tray
        ' to later tests.
        Assert.False(bPreviewOrDtmf)

        frm = OpenConfiguration(Sub() Act("Settings"))
        Assert.Equal("HIDE", Find(Of ComboBox)(frm, "cmbCloseAction").Text)
        Save(frm, "CLOSE", False)
    End Sub

    <Fact>
    Public Sub VersionUpgradeOpensTheConfigurationAndCancelKeepsTheSettings()
        ' The cmbMode change is dropped by Cancel, so Machine\Mode keeps "CRM".
        Dim frm = OpenConfiguration(Sub() Act("#VersionUpgrade"))
        Ui(Sub() Find(Of ComboBox)(frm, "cmbMode").Text = "CLIENT")
        Click(frm, "btnCancel")
        WaitUntil(Function() frm.IsDisposed)
        Assert.Equal("CRM", Ui(Function() Common.GetSetting("Machine\Mode")))
    End Sub

    <Fact>
    Public Sub AWindowOpensWhereItWasClosed()
        Act("Contacts()")
        Ui(Sub() OpenForm(Of frmAB)().Bounds = New Rectangle(123, 77, 560, 400))
        Ui(Sub() OpenForm(Of frmAB)().Close())
        ' Closing the form stores its location and size; Reload reads them back from storage, so
        ' the asserts check what was saved, not only what sits in memory.
        Ui(Sub() Connect.My.MySettings.Default.Reload())
        Assert.Equal(New Point(123, 77), Ui(Function() Connect.My.MySettings.Default.LocationAB))
        Assert.Equal(New Size(560, 400), Ui(Function() Connect.My.MySettings.Default.SizeAB))

        Act("Contacts()")
        Assert.Equal(New Rectangle(123, 77, 560, 400), Ui(Function() OpenForm(Of frmAB)().Bounds))
    End Sub
End Class
