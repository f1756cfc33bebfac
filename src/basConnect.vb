Imports System.IO, System.Net, System.Net.Sockets, System.Text, System.Web
Imports System.Runtime.Remoting, System.Runtime.Remoting.Channels, System.Runtime.Remoting.Channels.Ipc, System.Runtime.Serialization.Formatters, System.Threading
Imports Microsoft.Win32
Imports UCClient, UCClient.dbPacket, UCClient.Interfaces
Imports UCClientUI

Module basConnect
    ''' <summary>
    ''' The one phone window shared by the whole module; ShowPhone shows and positions it, and the
    ''' call commands in DoAction pass the action text to its CallPages.
    ''' </summary>
    Public gfrmPhone As New frmPhone
    ''' <summary>
    ''' Set once in LoadTray from the "-OldStyling" command-line switch and kept for the rest of the
    ''' process.
    ''' </summary>
    Private OldStyling As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so device events can be handled here; LoadTray points it at gDevice, so
    ''' both names refer to the same device object after that.
    ''' </summary>
    Public WithEvents gCDevice As UCClient.Device = Nothing
    ''' <summary>
    ''' Declared WithEvents so its DoAction event arrives in DoAction below; it must already hold a
    ''' menu object when LoadTray runs, because LoadTray sets properties on it without a check.
    ''' </summary>
    Public WithEvents gTrayMenu As UCClientUI.TrayMenu3 = Nothing
    Public gAppMutex As Mutex = Nothing
    ''' <summary>
    ''' Lets ShowPhone queue a call to itself on the splash form's thread when it is called from
    ''' another thread.
    ''' </summary>
    Public Delegate Sub Delegate_ShowPhone()
    Public gProductName As String = "Go Communicator"

#Region "Init"
    ''' <summary>
    ''' Builds the tray menu as a list of "Item" packets, each described by a comma-separated
    ''' Key=Value string, and hands the list to the tray menu. When the branding Device text is
    ''' "DEVCORE" (compared in upper case), a short fixed menu is built. Otherwise the branding
    ''' flags and command-line switches choose the items. The Action value of each item is the text
    ''' that later reaches DoAction.
    ''' </summary>
    Public Sub LoadTray()
        On Error GoTo ErrorHandler

        ' InStr with vbTextCompare makes the switch match in any letter case, for example
        ' "-oldstyling".
        OldStyling = (InStr(Command(), "-OldStyling", vbTextCompare) > 0)

        Dim xValues As New dbPacket
        ' Read before the branch, but only the non-core branch uses it, for the DTMF flag further
        ' down.
        Dim xCapabilities As dbPacket = gDevice.GetProperty("Capabilities")
        Dim isHostedByCore As Boolean = UCase(GetBrandingText("Device")) = "DEVCORE"
        ' Gives gCDevice, and with it the WithEvents wiring, the same device before any menu work
        ' starts.
        gCDevice = gDevice
        If isHostedByCore Then
            xValues.Append(New dbPacket("Item", "Type=Makecall,Policy=Control"))
            xValues.Append(New dbPacket("Item", "Type=Separator"))
            xValues.Append(New dbPacket("Item", "Type=Item,Action=Contacts(),Text=Address Book,Picture=AddressBook16,Policy=ViewAb"))
            xValues.Append(New dbPacket("Item", "Type=Item,Action=Settings(),Text=Configuration,Picture=Settings16,Policy=EditOwn"))
            xValues.Append(New dbPacket("Item", "Type=Separator"))
            ' The Exit caption comes from qt, with gAppDisplayName filling the <1> placeholder.
            ' DoAction cuts the command at the first "(", so "Quit()" here and the bare "Quit" in
            ' the other branch both reach the QUIT case.
            xValues.Append(New dbPacket("Item", "Type=Item,Action=Quit(),Picture=Exit16,Translated=1,Text=" & qt("Exit <1>", , gAppDisplayName)))
            ' The core-hosted menu turns off call preview and DTMF here, and the block near the
            ' end that reads user settings is skipped for it.
            gTrayMenu.Parent = frmSplash ' Prevents Form#1 from closing when TrayMenu closes (sets form as hidden, not close)
            gTrayMenu.PreviewCalls = False
            gTrayMenu.SupportDtmf = False
        Else
            xValues.Append(New dbPacket("Item", "Type=Makecall,Policy=Control"))
            xValues.Append(New dbPacket("Item", "Type=Recent,Policy=Control"))
            xValues.Append(New dbPacket("Item", "Type=DialDevice,Policy=Control"))
            ' Each branding flag defaults to 1, so a feature stays in the menu unless the branding
            ' turns it off with a false value.
            If IsTrue(GetBrandingInteger("HasFeatures", 1)) Then xValues.Append(New dbPacket("Item", "Type=Feature,Policy=Forward"))
            ' HasAvailability defaults to the HasPresence value, which in turn defaults to 1. For
            ' example, with HasPresence=0 and no HasAvailability entry, both availability items
            ' are left out.
            If IsTrue(GetBrandingInteger("HasAvailability", IsTrue(GetBrandingInteger("HasPresence", 1)))) Then
                ' When the Equipment branding text contains this token (matched in any case), one
                ' combined availability item replaces the separator and profile pair.
                If InStr(GetBrandingText("Equipment"), "equBroadsoft", vbTextCompare) > 0 Then
                    xValues.Append(New dbPacket("Item", "Type=CommPilot,Policy=Availability"))
                Else
                    xValues.Append(New dbPacket("Item", "Type=Separator,Policy=Availability"))
                    xValues.Append(New dbPacket("Item", "Type=Profile,Policy=Availability"))
                End If
            End If
            ' The separator carries a Policy key, like the items above, and is passed to the tray
            ' menu along with them.
            xValues.Append(New dbPacket("Item", "Type=Separator,Policy=Control"))
            If IsTrue(GetBrandingInteger("HasPhone", 1)) Then xValues.Append(New dbPacket("Item", "Type=Item,Action=Phone(),Text=Phone,Picture=Handset16"))
            If IsTrue(GetBrandingInteger("HasPresence", 1)) Then
                xValues.Append(New dbPacket("Item", "Type=Item,Action=Presence(Detached=1||Label=Presence),Text=Presence,Picture=Presence16,Policy=Presence"))
            End If
            ' The call-center item appears only when "-beta" is on the command line; the ACD case
            ' in DoAction does nothing when it is chosen.
            If InStr(Command(), "-beta", vbTextCompare) > 0 Then
                xValues.Append(New dbPacket("Item", "Type=Item,Action=ACD(),Text=Call Center,Picture=ACD16,Policy=ACD"))
            End If
            ' Messaging defaults on only when the Device branding text is empty. With any Device
            ' value, for example "DEVCORE", the default becomes 0 and messaging needs an explicit
            ' HasMessaging flag.
            If IsTrue(GetBrandingInteger("HasMessaging", IIf(Len(GetBrandingText("Device")) = 0, 1, 0))) Then xValues.Append(New dbPacket("Item", "Type=Item,Action=Messages(),Text=Messaging,Picture=Message16,Policy=Messaging"))
            If IsTrue(GetBrandingInteger("HasAB", 1)) Then xValues.Append(New dbPacket("Item", "Type=Item,Action=Contacts(),Text=Address Book,Picture=AddressBook16,Policy=ViewAb"))
            If IsTrue(GetBrandingInteger("HasHistory", 1)) Then xValues.Append(New dbPacket("Item", "Type=Item,Action=CallHistory(),Text=Call History,Picture=CallHistory16,Policy=History"))
            ' Unlike the other flags, call settings default to off (0).
            If IsTrue(GetBrandingInteger("ShowCallSettings", 0)) Then xValues.Append(New dbPacket("Item", "Type=Item,Action=CallSettings(),Text=Call Settings,Picture=CallHistory16,Policy=Control"))
            xValues.Append(New dbPacket("Item", "Type=Item,Action=Settings(),Text=Configuration,Picture=Settings16,Policy=EditOwn"))
            xValues.Append(New dbPacket("Item", "Type=Help"))
            xValues.Append(New dbPacket("Item", "Type=Separator"))
            xValues.Append(New dbPacket("Item", "Type=Item,Action=Quit,Picture=Exit16,Translated=1,Text=" & qt("Exit <1>", , gAppDisplayName)))
        End If
        ' Set after the branch so both menus get the same parent; the comment on the core branch
        ' gives the reason.
        gTrayMenu.Parent = frmSplash ' Prevents Form#1 from closing when TrayMenu closes (sets form as hidden, not close)
        gTrayMenu.SupportPackages = True

        ' Only a branding bitmap that exists replaces the master icon; Icon.FromHandle wraps the
        ' HICON that GetHicon creates from it.
        Dim bmp As Bitmap = GetBrandingImage("TrayIcon")
        If Not bmp Is Nothing Then gTrayMenu.MasterIcon = Icon.FromHandle(bmp.GetHicon())
        If Not isHostedByCore Then
            ' Preview follows the user setting, and DTMF follows the device capability packet,
            ' which counts as enabled ("1") when the capability is not listed.
            gTrayMenu.PreviewCalls = IsTrue(GetSetting("User\Interface\Preview"))
            gTrayMenu.SupportDtmf = IsTrue(xCapabilities.Value("Dtmf", "1"))
        End If
        ' Runs once the item list and all menu properties are in place, passing the complete
        ' packet together with the UI device.
        gTrayMenu.Initialize(gAppDisplayName, xValues, UCClientUI.UCClientUi.Device)
        Exit Sub

ErrorHandler:
        ' Resume Next continues with the statement after the one that failed, so one failing
        ' branding lookup costs only that menu item and the rest of the menu is still built.
        DealError(Err.Description & "  @  basConnect.LoadTray")
        Resume Next
    End Sub
#End Region

#Region "DoAction"
    ''' <summary>
    ''' Receives tray menu actions, and calls itself again for DOUBLECLICK. An action arrives as
    ''' "Command(arguments)". The command is matched in upper case, and each case reads either the
    ''' raw argument text, the whole action, or the packet passed in xValues. Cases that end in Exit
    ''' Sub return at once; every other case falls to the common exit after the Select.
    ''' </summary>
    Sub DoAction(sAction As String, Optional xValues As dbPacket = Nothing) Handles gTrayMenu.DoAction
        On Error GoTo ErrorHandler

        ' Appending "(" guarantees InStr finds one, so a bare command works too. For example,
        ' "Quit" gives "QUIT" and "Dial(123)" gives "DIAL".
        Dim sCommand As String = UCase$(Left$(sAction, InStr(sAction & "(", "(") - 1))
        ' Takes everything after the first "(", closing parenthesis included. For example,
        ' "Dial(123)" gives "123)". For "Quit" the start lies past the end of the text, so sData
        ' is empty.
        Dim sData As String = Mid$(sAction, InStr(sAction & "(", "(") + 1)

        Select Case sCommand
            ' The argument is passed on raw, still ending in ")".
            Case "LYNCDIAL" : UCClientUI.UCClientUi.LyncDial(sData)
            Case "CONFIGURATIONCHANGED"
                ' The configuration event is posted only when the client is hosted by the core
                ' device; otherwise this action does nothing.
                If UCase(GetBrandingText("Device")) = "DEVCORE" Then
                    Dim xEvent As New dbPacket("Event")
                    Contacts.PostEvent(Contacts.EventType.ConfigurationChanged, xEvent)
                End If

                Exit Sub
            Case "SETREAD"
                ' GetParam reads Id from the whole action text, not from sData, and the read time
                ' is stamped in UTC.
                gDevice.SetRead3(UCClientUI.UCClientUi.GetParam(sAction, "Id"), Now.ToUniversalTime())
                Exit Sub
            Case "MESSAGES"
                frmMsgHistory.Show()
                frmMsgHistory.Focus()
                frmMsgHistory.Activate()
                Exit Sub
            Case "MESSAGE"
                ' Each message action opens a new chat window instead of reusing one.
                Dim frm As New frmChat()
                ' Guarantees a packet exists, so the value copies below can run when no packet was
                ' passed.
                If xValues Is Nothing Then xValues = New dbPacket

                Select Case UCase(xValues.Value("Type"))
                    Case "DEVICE", "USER"
                End Select

                ' Keeps any existing CreateUser\ShortName and falls back to ShortName when it is
                ' missing, then adds the Destination parameter read from the action text.
                xValues.Value("CreateUser\ShortName") = xValues.Value("CreateUser\ShortName", xValues.Value("ShortName"))
                xValues.Value("Destination") = UCClientUI.UCClientUi.GetParam(sAction, "Destination")

                ' Setting TopMost to True and then back to False around Show and Activate brings
                ' the new window in front without leaving it permanently above other windows.
                frm.TopMost = True
                frm.Show()

                frm.Activate()
                frm.TopMost = False
                ' Initialize runs only after the window is shown, with the packet prepared above.
                frm.Initialize(xValues)

            Case "NEWMESSAGE"
                Dim frm As New frmChat()

                frm.TopMost = True
                frm.Show()
                frm.Activate()
                frm.TopMost = False
                frm.Initialize(xValues)
            Case "SETPROFILE"
                ' Only the first four characters of the argument are used as the availability
                ' value. For a four-character value this also drops the closing parenthesis, for
                ' example "Away)" gives "Away".
                UCClientUI.UCClientUi.SetAvailability(Left(sData, 4))
            Case "DOUBLECLICK"
                If IsTrue(GetBrandingInteger("HasPresence", 1)) Then
                    ' Calls this method again with "Presence(Detached". That parses as PRESENCE
                    ' with the argument "Detached", which opens the presence window without
                    ' starting a search.
                    DoAction("Presence(Detached", xValues)
                ElseIf IsTrue(GetBrandingInteger("HasPhone", 1)) Then
                    ShowPhone()
                End If
            Case "PHONE"
                If IsTrue(GetBrandingInteger("HasPhone", 1)) Then ShowPhone()
            Case "PRESENCE"
                ' A minimized window is restored first, so that Show, Focus and Activate bring up
                ' a visible window.
                If frmPresence.WindowState = FormWindowState.Minimized Then frmPresence.WindowState = FormWindowState.Normal
                frmPresence.Show()
                frmPresence.Focus()
                frmPresence.Activate()

                ' Removes the closing parenthesis left over from the argument split at the top.
                If Right(sData, 1) = ")" Then sData = Left(sData, Len(sData) - 1)
                If Len(sData) > 0 Then
                    ' "Detached" only opens the window; any other non-empty text is passed on as a
                    ' search.
                    If sData <> "Detached" Then Call frmPresence.InitSearch(sData)
                End If
            Case "CALLSETTINGS"
                ' The device carries out call settings itself; no window is opened here.
                gDevice.Feature("CALLSETTINGS")
            Case "CALLHISTORY"
                If frmCallHistory.WindowState = FormWindowState.Minimized Then frmCallHistory.WindowState = FormWindowState.Normal
                frmCallHistory.Show()

                frmCallHistory.Activate()
                ' The history window is shown and activated before it is initialized with the
                ' device.
                frmCallHistory.Initialize(gDevice)
                frmCallHistory.Focus()
            Case "ACD"
            Case "OTHERHISTORY"
                If frmCallHistory.WindowState = FormWindowState.Minimized Then frmCallHistory.WindowState = FormWindowState.Normal
                frmCallHistory.Show()

                frmCallHistory.Activate()
                ' Builds the history filter from the Filter sub-packet of the incoming values and
                ' puts the Name value in the window title.
                Dim xFilter As New dbFilter(xValues.SubPacket("Filter"))
                frmCallHistory.Initialize(xFilter)
                frmCallHistory.Text = qt("Call History") & ": " & xValues.Value("Name")
                frmCallHistory.Focus()
            Case "CONTACTS"
                If frmAB.WindowState = FormWindowState.Minimized Then frmAB.WindowState = FormWindowState.Normal
                frmAB.Show()
                frmAB.Focus()

                frmAB.Activate()

                ' The argument can be "text|source", split into at most two parts. For example,
                ' "Smith|Work)" puts "Smith" in the search box and selects "Work" as the source.
                If Right(sData, 1) = ")" Then sData = Left(sData, Len(sData) - 1)
                If sData.Contains("|") Then
                    Dim sParts() As String = Split(sData, "|", 2)
                    frmAB.txtWho.Text = sParts(0)
                    If sParts.Length > 1 Then frmAB.SetSource(sParts(1))
                Else
                    frmAB.txtWho.Text = sData
                End If
                ' The search runs by calling the button's click handler directly, and only when an
                ' argument was given.
                If Len(sData) > 0 Then Call frmAB.btnSearch_Click(Nothing, Nothing)
            Case "MULTIACTION"
                If frmAB.WindowState = FormWindowState.Minimized Then frmAB.WindowState = FormWindowState.Normal
                frmAB.Show()
                frmAB.Focus()
                frmAB.BringToFront()
                ' Setting TopMost to True and back to False brings the address book in front
                ' without keeping it on top.
                frmAB.TopMost = True
                frmAB.TopMost = False

                ' Fills the search with the trimmed Tel value, opens the advanced panel, and
                ' selects the device whose id matches DeviceId before searching.
                frmAB.txtWho.Text = Trim(xValues.Value("Tel"))
                frmAB.pnlAdvanced.Expand()
                SetComboId(frmAB.cmbDevice, xValues.Value("DeviceId"))
                Call frmAB.btnSearch_Click(Nothing, Nothing)
            Case "SHOWCALL"
                If IsTrue(GetBrandingInteger("HasPhone", 1)) Then ShowPhone()
            Case "#VERSIONUPGRADE"
                ' BeginInvoke queues the configuration on the splash form's thread and returns at
                ' once, so the tray menu does not wait for it.
                gfrmSplash.BeginInvoke(New Delegate_Async_Configure(AddressOf Async_Configure), New dbPacket("Packet", "Command=VersionUpgrade"))
                Exit Sub
            Case "SETTINGS"
                ' Settings use the same queued configuration path, with the incoming packet as its
                ' argument.
                gfrmSplash.BeginInvoke(New Delegate_Async_Configure(AddressOf Async_Configure), xValues)
            Case "LOGOUT"
                ' Waits one second before logging out.
                Thread.Sleep(1000)

                ' The helper is started with a Run(...) argument naming this executable and
                ' "-Login". Teardown happens only if Process.Start returns a process; otherwise
                ' the application keeps running.
                If Process.Start(My.Application.Info.DirectoryPath & "\PhoneHelper.exe", "Run(" & My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe,-Login") IsNot Nothing Then
                    ' Shutdown order: the UI quits, the tray icon is hidden, the device is
                    ' unloaded and RPC is uninitialized; then the system event handlers are
                    ' detached and End stops the process.
                    UCClientUI.UCClientUi.Quit()
                    gTrayMenu.HideTrayIcon()
                    gDevice.Unload()
                    ClientApp.UninitRpc()

                    RemoveHandler SystemEvents.DisplaySettingsChanged, AddressOf ClientApp.DisplaySessionOrPowerChanged
                    RemoveHandler SystemEvents.PowerModeChanged, AddressOf ClientApp.DisplaySessionOrPowerChanged
                    RemoveHandler SystemEvents.SessionSwitch, AddressOf ClientApp.DisplaySessionOrPowerChanged
                    End
                End If
            Case "QUIT"
                ' Same teardown as logout but with no condition, and the presence window is closed
                ' first.
                Thread.Sleep(1000)
                frmPresence.Close()
                UCClientUI.UCClientUi.Quit()
                gTrayMenu.HideTrayIcon()
                gDevice.Unload()
                ClientApp.UninitRpc()

                RemoveHandler SystemEvents.DisplaySettingsChanged, AddressOf ClientApp.DisplaySessionOrPowerChanged
                RemoveHandler SystemEvents.PowerModeChanged, AddressOf ClientApp.DisplaySessionOrPowerChanged
                RemoveHandler SystemEvents.SessionSwitch, AddressOf ClientApp.DisplaySessionOrPowerChanged
                End
            Case "CLICK" ' Simulated ClientApp call action based on mouse action'
            Case "DIAL", "DIALUI"
                ' DIALUI first brings the splash window to the foreground; otherwise it dials like
                ' DIAL.
                If sCommand = "DIALUI" Then Win32.SetForegroundWindow(gfrmSplash.Handle)
                ' A leading "[" is replaced by "+". For example, "[4930123,custom=abc)" becomes
                ' "+4930123,custom=abc)".
                If Left$(sData, 1) = "[" Then sData = "+" & Mid$(sData, 2)
                ' The settings are the text after the first comma and the number is the text
                ' before it. In the example this gives "custom=abc)" and "+4930123".
                Dim sSettings As String = Mid$(sData, InStr(sData & ",", ",") + 1)
                sData = Left$(sData, InStr(sData & ",", ",") - 1)
                ' A "Key=value" argument keeps only the value, for example "Number=123" gives
                ' "123".
                If InStr(sData, "=") > 0 Then sData = Mid$(sData, InStr(sData, "=") + 1)
                If Right$(sData, 1) = ")" Then sData = Left$(sData, Len(sData) - 1)

                ' Skips past "custom=" (matched in any case) and cuts at ")". In the example the
                ' result is "abc". Without "custom=", InStr finds the copy appended to the text,
                ' so sSettings becomes empty.
                sSettings = Mid(sSettings, InStr(sSettings & "custom=", "custom=", vbTextCompare) + 7)
                sSettings = Left$(sSettings, InStr(sSettings & ")", ")", vbBinaryCompare) - 1)

                ' With a call already active, the number is first tried as a transfer target. A
                ' new call is made only when the device answers NOENTITY; any other error code
                ' ends the action without a call.
                If Len(gDevice.ActiveConnectionId) > 0 Then
                    Dim xResult As dbResult = gDevice.SetupTransfer("*", sData)
                    If xResult.ErrorCode = "NOENTITY" Then gDevice.MakeCall(sData, sSettings)
                Else
                    gDevice.MakeCall(sData, sSettings)
                End If
                Exit Sub
            Case "SETDATA"
                Dim sConnectionId As String = ""
                ' sConnectionId starts empty, so the save below runs only if GetConnection sets it
                ' for a connection in one of the listed states.
                Dim xConnection As UCClient.Connection = gDevice.GetConnection(sConnectionId, "Connected,Conferenced,Dialing,Network,Ringback")
                If Len(sConnectionId) > 0 Then
                    Dim xValue As New dbValues
                    xValue.Value("Custom") = sData
                    xValue.Value("Id") = sConnectionId
                    ' Stores the raw argument as the connection's Custom value under that
                    ' connection's AccountId.
                    gDevice.Save("Connection", xConnection.Value("AccountId"), xValue)
                End If
            Case "RECORDSUSPEND"
                ' The five-second balloon is shown only when the User\Recording\UI setting is
                ' true; the recording command is sent either way.
                If IsTrue(xCombinedSettings.Value("User\Recording\UI")) Then _
                gTrayMenu.TrayIcon.ShowBalloonTip(5000, gAppDisplayName, qt("Recording paused"), ToolTipIcon.Info)
                gDevice.RecordSuspend("*")
            Case "RECORDRESUME"
                If IsTrue(xCombinedSettings.Value("User\Recording\UI")) Then _
                gTrayMenu.TrayIcon.ShowBalloonTip(5000, gAppDisplayName, qt("Recording resumed"), ToolTipIcon.Info)
                gDevice.RecordResume("*")
            Case "ANSWER"
                ' These call commands pass "*" as the connection argument, the same value that
                ' CONSULT, TRANSFER and DEFLECT add as ConnectionId.
                gDevice.Answer("*")
            Case "HANGUP"
                gDevice.Hangup("*")
            Case "HOLD"
                gDevice.Hold("*")
            Case "UNHOLD"
                gDevice.Unhold("*")
            Case "SENDDTMF"
                gDevice.SendDTMF("*", sData)
            Case "MAKECALL", "CONTACT", "SENDDIGITS", "FEATURE"
                ShowPhone()
                ' The whole action text, not just its argument, is forwarded to the phone's call
                ' pages, after the phone window is shown.
                gfrmPhone.CallPages.ConnectionCommand(sAction)
            Case "CONSULT", "TRANSFER", "DEFLECT"
                ShowPhone()
                ' The suffix is added only when the text contains no "*" at all, and it goes after
                ' the whole action text. For example, "Transfer(123)" becomes
                ' "Transfer(123),ConnectionId=*)".
                If InStr(sAction, "*") = 0 Then sAction = sAction & ",ConnectionId=*)"
                gfrmPhone.CallPages.ConnectionCommand(sAction)
            Case "VOICEMAIL"
                Dim sVoiceMail As String = GetBrandingText("VoiceMailTel")
                ' Nothing is dialed when the branding has no voicemail number.
                If Len(sVoiceMail) > 0 Then gDevice.MakeCall(sVoiceMail)

        End Select

        Exit Sub
ErrorHandler:
        ' As elsewhere, the error is logged and the next statement runs, so a failing case reaches
        ' the common exit.
        DealError(Err.Description & "  @  basConnect.DoAction")
        Resume Next
    End Sub
#End Region

#Region "UI"
    ''' <summary>
    ''' Core-hosted clients ask the device to show its own phone. Otherwise the call is moved onto
    ''' the splash form's thread when needed; the phone window is then shown and brought forward,
    ''' and either restored from minimized or moved back inside the working area of its screen.
    ''' </summary>
    Sub ShowPhone()
        On Error GoTo ErrorHandler

        Dim isHostedByCore As Boolean = UCase$(GetBrandingText("Device")) = "DEVCORE"
        If isHostedByCore Then
            gDevice.DoAction("ShowPhone")
            Exit Sub
        ElseIf gfrmSplash.InvokeRequired Then
            ' BeginInvoke queues the same method on the UI thread and returns, so the window is
            ' only touched from that thread.
            gfrmSplash.BeginInvoke(New Delegate_ShowPhone(AddressOf ShowPhone))
            Exit Sub
        End If

        If Not gfrmPhone.Visible Then
            gfrmPhone.Show()
        End If
        ' The working area is taken from the screen that contains the window's current location,
        ' before any position changes.
        Dim rect As Rectangle = Screen.GetWorkingArea(gfrmPhone.Location)
        gfrmPhone.TopMost = True
        ' The window stays topmost only when "-topmost" is on the command line; otherwise the
        ' brief TopMost just helps bring it forward.
        If InStr(Command(), "-topmost", vbTextCompare) = 0 Then gfrmPhone.TopMost = False
        gfrmPhone.BringToFront()

        ' A minimized window is only restored; the position checks below run only when it was not
        ' minimized.
        If gfrmPhone.WindowState = FormWindowState.Minimized Then
            gfrmPhone.WindowState = FormWindowState.Normal
        Else
            ' Resets phone position if offscreen
            If gfrmPhone.Left < rect.Left Then gfrmPhone.Left = rect.Left
            If gfrmPhone.Top < rect.Top Then gfrmPhone.Top = rect.Top
            ' If less than 100 pixels from the left edge would fit, the window is aligned to the
            ' right edge. For example, with a right edge of 1920, Left 1850 and Width 300: 1950 >
            ' 1920, so Left becomes 1620.
            If ((gfrmPhone.Left + 100) > rect.Right) Then gfrmPhone.Left = rect.Right - gfrmPhone.Width
            ' The same 100-pixel rule is applied vertically against the bottom of the working
            ' area.
            If ((gfrmPhone.Top + 100) > rect.Bottom) Then gfrmPhone.Top = rect.Bottom - gfrmPhone.Height
        End If

        Exit Sub

      ErrorHandler:
        DealError(Err.Description & "  @  basConnect.ShowPhone")
        Resume Next
    End Sub

    ''' <summary>
    ''' Restores a saved location, and for some forms a saved size, chosen by the form's Name in
    ''' upper case. Forms not listed exit without change. The -1 starting values stand for "nothing
    ''' saved", and the phone has no saved size, so its size is never changed here.
    ''' </summary>
    Sub RestoreLocation(frm As Form)
        On Error GoTo ErrorHandler

        Dim pLoc As Point = New Point(-1, -1)
        Dim sSize As Size = New Size(-1, -1)

        Select Case UCase$(frm.Name)
            Case "FRMAB"
                pLoc = My.Settings.LocationAB
                sSize = My.Settings.SizeAB
            Case "FRMCALLHISTORY"
                pLoc = My.Settings.LocationHistory
                sSize = My.Settings.SizeHistory
            Case "FRMPRESENCE"
                pLoc = My.Settings.LocationPresence
                sSize = My.Settings.SizePresence
            Case "FRMPHONE"
                pLoc = My.Settings.LocationPhone
            Case Else
                Exit Sub
        End Select

        ' Only Y is checked, so a saved location with Y of 0 or more is applied even when X is
        ' negative; the checks below then pull X back to 0.
        If pLoc.Y >= 0 Then frm.Location = pLoc
        ' Sizes with a height of 100 or less, including the -1 default, are ignored.
        If sSize.Height > 100 Then frm.Size = sSize

        ' Resets phone position if offscreen
        If frm.Bottom > Screen.PrimaryScreen.WorkingArea.Bottom Then frm.Top = Screen.PrimaryScreen.WorkingArea.Bottom - frm.Height
        ' Bottom and right are corrected before top and left. A form taller than the working area
        ' first gets a negative Top, and the next check then puts it at 0, so its top edge stays
        ' visible. Only the primary screen is used.
        If frm.Right > Screen.PrimaryScreen.WorkingArea.Right Then frm.Left = Screen.PrimaryScreen.WorkingArea.Right - frm.Width
        If frm.Top < 0 Then frm.Top = 0
        If frm.Left < 0 Then frm.Left = 0

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  basInterface.RestoreLocation")
        Resume Next
    End Sub

    ''' <summary>
    ''' Stores the form's bounds under its Name, through the matching RestoreLocation keys.
    ''' </summary>
    Sub SaveLocation(frm As Form)
        On Error GoTo ErrorHandler

        ' A maximized form is skipped, so its maximized bounds never replace the saved normal
        ' position.
        If frm.WindowState = FormWindowState.Maximized Then Exit Sub

        Select Case UCase(frm.Name)
            Case "FRMAB"
                My.Settings.LocationAB = frm.Location
                My.Settings.SizeAB = frm.Size
            Case "FRMCALLHISTORY"
                My.Settings.LocationHistory = frm.Location
                My.Settings.SizeHistory = frm.Size
            Case "FRMPRESENCE"
                My.Settings.LocationPresence = frm.Location
                My.Settings.SizePresence = frm.Size
            Case "FRMPHONE"
                My.Settings.LocationPhone = frm.Location
        End Select
        ' Save runs on every call that passes the maximized check, including forms whose names are
        ' not listed.
        My.Settings.Save()

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  basInterface.SaveLocation")
        Resume Next
    End Sub

    Sub SettingsChange()
    End Sub
#End Region

#Region "Rpc"

    ' https://msdn.microsoft.com/en-us/library/aa382431.aspx

    Private gSrvChannel As IpcServerChannel
    ''' <summary>
    ''' A manual-reset event created unsignaled, named "S-" plus the contacts id, so another process
    ''' can open it by that name.
    ''' </summary>
    Friend gwhEvent As EventWaitHandle

    ''' <summary>
    ''' Starts an IPC remoting server for Contacts when the command line has "-id=&lt;value&gt;";
    ''' with no id nothing is created.
    ''' </summary>
    Friend Sub InitRpcContacts()
        On Error GoTo ErrorHandler

        ' Appending "-id=" guarantees a match, so without the switch Mid starts past the end and
        ' the result is empty.
        Dim sCmd As String = Mid$(Command, InStr(Command & "-id=", "-id=", vbTextCompare) + 4)
        ' The id runs to the next space. For example, "-id=abc -beta" gives "abc".
        Contacts.Id = Trim(Left$(sCmd, InStr(sCmd & " ", " ") - 1))
        If Len(Contacts.Id) = 0 Then Exit Sub

        gwhEvent = New EventWaitHandle(False, EventResetMode.ManualReset, "S-" & Contacts.Id)
        ' The server channel name is "C-" plus the id; RegisterChannel's True argument asks for a
        ' secured channel.
        gSrvChannel = New IpcServerChannel("C-" & Contacts.Id)
        ChannelServices.RegisterChannel(gSrvChannel, True)
        ' Contacts is registered as a client-activated type on that channel, and its KeepAlive
        ' then runs on a thread-pool thread.
        RemotingConfiguration.RegisterActivatedServiceType(GetType(Contacts))
        ThreadPool.QueueUserWorkItem(AddressOf Contacts.KeepAlive)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ClientApp.InitRpcContacts")
        Resume Next
    End Sub

#End Region

#Region "Http"
    ''' <summary>
    ''' Created and started by InitHttp; HttpCallback works with the listener passed to it as the
    ''' async state.
    ''' </summary>
    Dim lHttp As HttpListener
    ' Only pages of the CRM and of this listener may read the answers
    Private ReadOnly TrustedOrigins As String() = {"https://crm-trial.example", "https://localhost.phonevendor.example:21049"}

    ''' <summary>
    ''' Starts the local HTTPS listener on one fixed prefix and begins the asynchronous accept loop
    ''' that HttpCallback keeps going.
    ''' </summary>
    Public Sub InitHttp()
        On Error GoTo ErrorHandler

        lHttp = New HttpListener
        lHttp.Prefixes.Add("https://localhost.phonevendor.example:21049/")

        ' Causes an exception when started non-elevated
        ' Stopping and starting without elevation works
        ' netsh http add urlAcl url=http://*:80/mobile user=\everyone
        lHttp.Start()
        ' Only one accept is pending at a time; each callback queues the next.
        lHttp.BeginGetContext(AddressOf HttpCallback, lHttp)

        Exit Sub

ErrorHandler:
        DealError(Err.Description & " @ ClientApp.InitHttp")
        Resume Next
    End Sub

    ''' <summary>
    ''' Finishes one accepted request and queues the next accept before doing the work, so new
    ''' requests can be accepted while this one is processed.
    ''' </summary>
    Public Sub HttpCallback(Result As IAsyncResult)
        On Error GoTo ErrorHandler

        Dim lHttp As HttpListener = Result.AsyncState
        Dim Context As HttpListenerContext = lHttp.EndGetContext(Result)

        ' Once received, the multithreaded listener must be restarted
        lHttp.BeginGetContext(AddressOf HttpCallback, lHttp)
        ProcessHttpRequest(Context)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  HttpCallback")
        Resume Next
    End Sub

    ''' <summary>
    ''' Routes a request by its path. The first matching branch wins: redirect for the root path,
    ''' device callback, not-found for the manifest, image and photo paths to ProcessHttpGet, proxy
    ''' for anything outside the local API path, then POST or GET handling. Most branches fill
    ''' lResource, and the shared tail adds CORS headers and writes it.
    ''' </summary>
    Public Sub ProcessHttpRequest(Context As HttpListenerContext)
        On Error GoTo ErrorHandler

        Dim Request As HttpListenerRequest = Context.Request
        Dim Response As HttpListenerResponse = Context.Response
        ' New Byte(0) {} has one element (upper bound 0). Branches that set no body, such as the
        ' redirect, device-callback, not-found and OPTIONS branches, write that single byte.
        Dim lResource As Byte() = New Byte(0) {}

        Dim sReq As String = Request.Url.LocalPath
        ' The Replace with compare mode 1 (text) rewrites one path form into the other in any
        ' letter case, so both forms reach the same handlers below.
        sReq = Replace(sReq, "GoIntegrator/v1/GoIntegrator", "v1/SugarCRM", 1, -1, 1)
        If sReq = "/" Or sReq = "/sugarCRM" Then
            Response.Redirect("https://localhost.phonevendor.example:21049/mobile/")
        ElseIf UCase(Left$(sReq, 5)) = "/ZOHO" Then
            ' <application name="TestApp" version="1.0" description="Sample API Integration for Sample Application" url="http://localhost:8888/sampleapi/integration.html" first-title="Chats" second-title="Contacts">
            If RouteResponseToDevice(Request) Then Response.StatusCode = HttpStatusCode.OK Else Response.StatusCode = HttpStatusCode.NotFound
        ElseIf InStr(sReq, "/cache.manifest", vbTextCompare) > 0 Then
            ' The manifest request gets 404 and the one-byte default body.
            Response.StatusCode = HttpStatusCode.NotFound
        ElseIf (InStr(sReq, "/gointegrator/", vbTextCompare) > 0 Or InStr(sReq, "/Photos/", vbTextCompare) > 0) Then
            ' The image and photo prefixes (matched in any case) are served as images by
            ' ProcessHttpGet.
            lResource = ProcessHttpGet(sReq, Request)
        ElseIf InStr(sReq, "v1/sugarCRM", vbTextCompare) = 0 Then
            ' Any path without the local API segment is forwarded to the remote host, with status
            ' and headers copied back by ProxyHttpRequest.
            lResource = ProxyHttpRequest(sReq, Request, Response)
        ElseIf Request.HasEntityBody Then
            ' We only respond to post contents for this single known Url
            Console.WriteLine("Post: " & sReq)
            ' A remaining API request that has a body goes to ProcessHttpPost.
            lResource = ProcessHttpPost(sReq, Request)
        Else
            ' Answers a CORS preflight and returns early, skipping the shared headers and length
            ' setting below.
            If Request.HttpMethod = "OPTIONS" Then
                Dim Output As Stream
                Console.WriteLine("Options: " & sReq)
                ' Origin is echoed only when it appears in the origin list; a missing header is
                ' not in the list, so no allow-origin header is sent.
                If TrustedOrigins.Contains(Request.Headers("Origin")) Then Response.AppendHeader("Access-Control-Allow-Origin", Request.Headers("Origin"))
                Response.AppendHeader("Access-Control-Allow-Headers", "content-type, x-access-token, x-refresh-token, x-domain")
                Response.AppendHeader("Access-Control-Allow-Methods", "GET, POST, PUT, DELETE, OPTIONS, HEAD")
                Response.AppendHeader("Access-Control-Allow-Credentials", "true")

                Output = Response.OutputStream
                Output.Write(lResource, 0, lResource.Length)
                Output.Close()
                Exit Sub
            ElseIf InStr(sReq, "/DoAction", vbTextCompare) > 0 Then
                Console.WriteLine("DoAction: " & sReq)
                ' DoAction requests without a body still go through ProcessHttpPost, which routes
                ' on the path.
                lResource = ProcessHttpPost(sReq, Request)
            Else
                lResource = ProcessHttpGet(sReq, Request)
                Console.WriteLine("Get: " & sReq)
            End If
        End If

        ' The allow-origin header is echoed only for origins in the same list as in the preflight.
        If TrustedOrigins.Contains(Request.Headers("Origin")) Then Response.AddHeader("Access-Control-Allow-Origin", Request.Headers("Origin"))
        Response.AddHeader("Access-Control-Allow-Headers", "content-type, x-access-token, x-refresh-token, x-domain, x-requested-with")
        Response.AddHeader("Access-Control-Allow-Credentials", "true")
        ' HttpListener needs ContentLength64 before anything is written to the output stream.
        Response.ContentLength64 = lResource.Length

        ' Close streams
        Dim output2 As Stream = Response.OutputStream
        output2.Write(lResource, 0, lResource.Length)
        ' Closing the output stream sends the response to the client.
        output2.Close()

        Exit Sub

ErrorHandler:
        ' Resume Next carries on after a failure, so the client still gets whatever lResource
        ' holds at that point.
        DealError(Err.Description & "  @  ProcessHttpRequest")
        Resume Next
    End Sub

    ''' <summary>
    ''' Forwards the request, with the same method, path and query, to the remote host. Every header
    ''' except Content-Length is copied and the body is passed through. The response's headers,
    ''' status and body bytes are copied back into Response. When no response stream is available,
    ''' the result is 502 and an empty array.
    ''' </summary>
    Public Function ProxyHttpRequest(sReq As String, Request As HttpListenerRequest, Response As HttpListenerResponse) As Byte()
        Dim crmRequest As HttpWebRequest = WebRequest.Create("https://crm-trial.example" & Request.Url.PathAndQuery.ToString())
        Dim httpResponse As HttpWebResponse = Nothing
        Dim responseStream As Stream = Nothing
        ProxyHttpRequest = Nothing

        Try
            ' Copy the request itself
            crmRequest.Method = Request.HttpMethod

            ' Copy all headers from client request to server request
            For Each key In Request.Headers.AllKeys
                ' Content-Length is left to the outgoing request. Headers that HttpWebRequest
                ' refuses through Headers.Add throw, and the inner Try skips just that header.
                If key = "Content-Length" Then Continue For

                Try
                    crmRequest.Headers.Add(key, Request.Headers(key))
                Catch
                    ' Ignore error
                End Try
            Next

            ' If needed, copy the request body too
            If (Request.HasEntityBody) Then
                ' The incoming body is copied into the outgoing request stream before the response
                ' is requested.
                Using oRequestStream As Stream = crmRequest.GetRequestStream() : Request.InputStream.CopyTo(oRequestStream) : End Using
            End If

            ' Put the response back to the client
            httpResponse = crmRequest.GetResponse()

            ' Content-Length is skipped here because ProcessHttpRequest sets the length from the
            ' returned bytes.
            For Each key In httpResponse.Headers.AllKeys
                If key = "Content-Length" Then Continue For

                Try
                    Response.Headers.Add(key, httpResponse.Headers(key))
                Catch ex As ArgumentException
                Catch
                End Try
            Next

            responseStream = httpResponse.GetResponseStream()
        Catch e As WebException
            ' For a status outside the success range, GetResponse throws a WebException that
            ' carries the response, and that response is passed back instead of being treated as a
            ' failure.
            httpResponse = TryCast(e.Response, HttpWebResponse)

            If (httpResponse IsNot Nothing) Then
                ' The underlying WebRequest will throw an exception 200 <= Status Code > 300.
                ' Ignore this exception and pass the error page back to the caller' 
                For Each key In httpResponse.Headers.AllKeys
                    If key = "Content-Length" Then Continue For

                    Try
                        Response.Headers.Add(key, httpResponse.Headers(key))
                    Catch ex As ArgumentException
                    Catch
                    End Try
                Next

                ' The remote error status is kept for the client.
                Response.StatusCode = httpResponse.StatusCode
                responseStream = httpResponse.GetResponseStream()
            End If
        Catch ex As Exception
            ' Other failures are only logged; responseStream stays Nothing, which leads to the 502
            ' below.
            DealError(ex.Message & "  @  ProxyHttpRequest")
        End Try

        Try
            If responseStream Is Nothing Then
                Response.StatusCode = HttpStatusCode.BadGateway
                ProxyHttpRequest = New Byte() {}
                Exit Function
            End If

            Dim reader As BinaryReader = New BinaryReader(responseStream)
            ' Reads at most 10,000,000 bytes, so a longer body is cut off at that size.
            ProxyHttpRequest = reader.ReadBytes(10000000)
            reader.Close()
            responseStream.Close()
            httpResponse.Close()
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Packs the request as an "http" packet with the event name HTTPCALLBACK, method, URL,
    ''' version, one header element per header (its name as an attribute) and the body text, then
    ''' raises it as a device event. Errors are logged and skipped, so execution still reaches
    ''' Return True.
    ''' </summary>
    Private Function RouteResponseToDevice(Request As HttpListenerRequest) As Boolean
        On Error GoTo ErrorHandler

        Dim xPacket As New dbPacket("http")
        Dim xHeaders As dbPacket
        xPacket.Value("Event") = "HTTPCALLBACK"
        xPacket.Value("Method") = Request.HttpMethod
        xPacket.Value("Uri") = Request.Url
        xPacket.Value("Version") = Request.ProtocolVersion
        xHeaders = xPacket.SubPacket("Headers", True)

        For Each sKey As String In Request.Headers.AllKeys
            Dim xHeader As New dbPacket("header")
            xHeader.Attribute("name") = sKey
            xHeader.InnerText = Request.Headers(sKey)
            xHeaders.Append(xHeader)
        Next

        If Request.HasEntityBody Then
            ' StreamReader without an encoding argument reads the body as UTF-8.
            Using Reader As New StreamReader(Request.InputStream)
                xPacket.Value("Body") = Reader.ReadToEnd()
            End Using
        End If

        gDevice.RaiseDeviceEvent(xPacket)

        Return True

ErrorHandler:
        DealError(Err.Description & "  @  RouteResponseToDevice")
        Resume Next
    End Function

    ''' <summary>
    ''' Serves three kinds of response. Image paths return encoded image bytes. Photo paths return
    ''' the device photo. Any other path starting with "/" returns the search page, replaced by a
    ''' search-results fragment when a Text query parameter is present. Text is encoded with the
    ''' request's content encoding.
    ''' </summary>
    Public Function ProcessHttpGet(sReq As String, Request As HttpListenerRequest) As Byte()
        On Error GoTo ErrorHandler

        Dim sResponse As String = ""
        Dim sRoot As String = Mid$(sReq, 2, InStr(2, sReq & "/", "/") - 2)
        Dim oEncode As Encoding = Request.ContentEncoding
        Dim oABIterator As IDeviceContacts
        Dim xContact As dbPacket

        ' Mid from 21 drops the 20-character image prefix, leaving the image name. Lookup order:
        ' an embedded resource, then the device icon of that name, then the default contact image.
        If InStr(sReq, "v1/sugarCRM/images/", vbTextCompare) > 0 Then
            Dim converter As New System.Drawing.ImageConverter()
            sReq = Mid$(sReq, 21)
            Dim oImage As Image = My.Resources.Resources.ResourceManager.GetObject(sReq)
            If oImage Is Nothing Then oImage = gDevice.GetPicture("Icon", sReq)
            If oImage Is Nothing Then oImage = My.Resources.Contact16
            Return converter.ConvertTo(oImage, GetType(Byte()))
        ElseIf InStr(sReq, "photos/", vbTextCompare) > 0 Then
            Dim converter As New System.Drawing.ImageConverter()
            ' Mid from 9 drops "/photos/" (8 characters) and looks up the device photo with that
            ' id, falling back to the default contact image.
            sReq = Mid$(sReq, 9)
            Dim oImage As Image = gDevice.GetPicture("Photo", sReq)
            If oImage Is Nothing Then oImage = My.Resources.Contact16
            Return converter.ConvertTo(oImage, GetType(Byte()))
        ElseIf Left$(sReq, 1) = "/" Then
            sResponse = My.Resources.Search
        End If

        ' A Text parameter that is present replaces the search page even when empty; an empty
        ' value returns an empty body.
        If Request.QueryString("Text") IsNot Nothing Then
            sResponse = ""
            If Len(Request.QueryString("Text")) > 0 Then
                Dim oFilter As New dbFilter("Who", Request.QueryString("Text"))
                Dim oResult As dbResult = Nothing
                ' Every contact source is searched; each one gives a header block showing its
                ' image and name, followed by its matches.
                Dim oEnumAB As New AccountManagement("IDeviceContacts")

                For Each oABIterator In oEnumAB
                    sResponse &= "<div class='result-block open'>" & _
                        "<div class='result-header'>" & _
                        "<img class='result-arrow-down' src='data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAgAAAAGCAIAAABxZ0isAAAAAXNSR0IArs4c6QAAAARnQU1BAACxjwv8YQUAAAAJcEhZcwAADsMAAA7DAcdvqGQAAAB3SURBVBhXY/iPAzAUNPeWdkws75wER2UdE9OqWhjWbNvTMHFmy9S5bdPmAVHLlDkNE2Zu2H2Q4fPXb6u372maNBsoBERAxuY9h0FGAfHnL99Wb9vdOHFW8+TZW/cdAVvxn+Hfv39A6uPnL+t37t9x8DiE++/fPwBAOm1JTZ6KiwAAAABJRU5ErkJggg=='>" & _
                        "<img class='result-arrow-right' src ='data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAYAAAAICAYAAADaxo44AAAAAXNSR0IArs4c6QAAAARnQU1BAACxjwv8YQUAAAAJcEhZcwAADsIAAA7CARUoSoAAAACSSURBVBhXY/gPBGlVLf837D4IYoLBv3///jMxAIEAHy/Dhas3GLbsPQLiMjAyMjKAJUAMFhZmhvPXbjBs238UZApEAgSYmJiAmJHh3NXrDLsOn0RIwADQeIbvP34gJP4BtYMEtVQVGZysTCESIME/f/4waAIFPeysGfh4uCESv3//YdBRVQYKWjHwcHMCLf/PAADL30J5aZQPyQAAAABJRU5ErkJggg=='>" & _
                        "<img src='https://localhost.phonevendor.example:21049/v1/sugarCRM/images/" & oABIterator.Id & "'/> " & oABIterator.GetProperty("Name") & "</div>" & _
                        "<div class='hr'></div>" & _
                        "<div class='contact-list'>"

                    If oABIterator IsNot Nothing And oFilter.Count > 0 Then
                        ' At most five contacts are requested from each source.
                        oFilter.Value("MaxRows") = 5
                        oResult = oABIterator.Search("Contact", oFilter)
                    End If

                    Dim nContacts As Integer = 0
                    If oResult.Success Then
                        ' One row is produced per telephone number, so a contact with three
                        ' numbers gives three rows, and nContacts counts rows rather than
                        ' contacts.
                        For Each xContact In oResult.Entities
                            For Each xNumber As dbPacket In xContact.SubPacket("Telephone").SubPackets
                                sResponse &= "<div class='contact'>"

                                sResponse &= "<div class='ellipsis mb-3'>" & _
                                    "<div class='contact-name'><a href='#' onclick='showContact(""" & oABIterator.Id & ":" & xContact.Id & """)'>" & DisplayName(xContact) & "</a></div>" & _
                                    "</div>"

                                ' Clicking a number posts a call message to the parent window; the
                                ' number is passed through SafeText both in the script string and
                                ' in the link text.
                                sResponse &= "<div class='ellipsis'>" & _
                                    "<div class='contact-number'><a href='#' onclick=""window.parent.postMessage({ api: { type: 'call', number: '" & SafeText(xNumber.InnerText) & "', isVideo: false } }, '*');"">" & SafeText(xNumber.InnerText) & "</a></div>" & _
                                    "</div>"

                                sResponse &= "</div>"
                                nContacts += 1
                            Next
                        Next
                    End If

                    ' A source with no rows still gets its block, with a no-matches line.
                    If nContacts = 0 Then sResponse &= "<div class='no-matches'>No matches found</div>"
                    sResponse &= "</div></div>"
                Next
            End If
        End If

        ' The page or fragment is encoded with the request's content encoding.
        ProcessHttpGet = oEncode.GetBytes(sResponse)

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  ProcessHttpGet")
        Resume Next
    End Function

    ''' <summary>
    ''' Reads the body as JSON when the content type is JSON or the path contains /DoAction, and
    ''' converts it to a packet. The path then picks the work: notifications do nothing, DoAction
    ''' shows a contact on the device, timeline returns contact and message items as JSON, and
    ''' context returns matching emails and names. Any other path returns an empty body.
    ''' </summary>
    Public Function ProcessHttpPost(sReq As String, Request As HttpListenerRequest) As Byte()
        On Error GoTo ErrorHandler

        Dim oRequestStream As Stream = Request.InputStream
        Dim oEncode As Encoding = Request.ContentEncoding
        Dim oReader As StreamReader = New StreamReader(oRequestStream, oEncode)

        Dim xPacket As New dbPacket
        Dim sResponse As String = ""
        ' Takes the first path segment, or the second when the first is "v1". For example,
        ' "/v1/abc/timeline" gives "abc".
        Dim sRoot As String = Mid$(sReq, 2, InStr(2, sReq, "/") - 2)
        If sRoot = "v1" Then sRoot = Mid$(sReq, 5, InStr(5, sReq, "/") - 5)

        ' Load JSON into an XML packet
        If InStr(Request.ContentType, "APPLICATION/JSON", vbTextCompare) > 0 Or InStr(sReq, "/DoAction", vbTextCompare) > 0 Then
            Dim sJson As String = oReader.ReadToEnd()
            xPacket = JsonToPacket(sJson)

            If InStr(sReq, "/notifications", vbTextCompare) > 0 Then
                ' New Integration
            ElseIf InStr(sReq, "/DoAction", vbTextCompare) > 0 Then
                ' Skips "/DoAction/" (9 characters plus the slash) and removes "/ShowContact". For
                ' example, "/v1/x/DoAction/42/ShowContact" gives "42".
                sRoot = Mid$(sReq, InStr(sReq, "/DoAction", vbTextCompare) + 10)
                sRoot = Replace(sRoot, "/ShowContact", "", 1, -1, 1)
                gDevice.DoAction("ShowContact", sRoot)

            ElseIf InStr(sReq, "/timeline", vbTextCompare) > 0 Then
                Dim oFilter As New dbFilter
                Dim oResult As dbResult = Nothing
                ' Phone numbers are preferred; emails are used only when there is no phone number.
                ' sItem records the value that was used and is shown in each snippet.
                Dim sItem As String = xPacket.Value("context\phoneNumbers")
                If Len(sItem) > 0 Then
                    oFilter.Value("Telephone") = sItem
                Else
                    sItem = xPacket.Value("context\emails")
                    If Len(sItem) > 0 Then oFilter.Value("Email") = sItem
                End If

                If oFilter.Count > 0 Then
                    oFilter.Value("MaxRows") = 5
                    oResult = gDevice.Search("Contact", oFilter)
                End If

                ' The two trailing spaces matter: every item ends in ", ", and the final cut
                ' removes two characters. With no items, that cut removes the spaces, leaving an
                ' empty array.
                sResponse = "{ ""items"": [  "
                If oResult IsNot Nothing Then
                    If oResult.Success Then
                        For Each xContact As dbPacket In oResult.Entities
                            Dim sWeb As String = Trim(xContact.Value("Web"))
                            Dim sAction1 As String = "{ ""property"": ""ShowContact"", ""title"": ""Show Contact"", ""iconClass"": ""google-contacts"", ""type"": ""toggle"" }"
                            Dim sAction2 As String = ""

                            If Len(sWeb) > 0 Then
                                If UCase(Left$(sWeb, 4)) <> "HTTP" Then sWeb = "http://" & sWeb
                            End If

                            If Len(sWeb) > 0 Then
                                sAction2 = ",{ ""property"": ""launchInBrowser"", ""title"": ""Show web site"", ""type"": ""link"", ""iconClass"": ""externallink"", ""url"": """ & sWeb & """ }"
                            End If
                            ' The title uses DisplayName, which is already HTML-encoded; the date
                            ' is the current UTC time with milliseconds written as .000.
                            sResponse &= "{""title"":""<img src='https://localhost.phonevendor.example:21049/v1/sugarCRM/images/Ac'/> <b>" & DisplayName(xContact) & "</b>"",""titleMultiline"":true,""titlePopup"":""" & SafeText(DisplayName(xContact)) & " (" & SafeText(sRoot) & ")" & """,""date"":""" & Format(Now.ToUniversalTime(), "yyyy-MM-ddTHH:mm:ss.000Z") & """, "
                            sResponse &= """snippet"": ""<font size=1><i>Found: " & SafeText(sItem) & "</i></font>"
                            ' The photo image is added only when the contact has a Photo value.
                            If xContact.HasValue("Photo") Then sResponse &= "&nbsp;&nbsp;&nbsp;&nbsp;<style>.timelineItem .timelineItemContent .timelineItemDesc .emailDescription { overflow: visible}</style><img style='position: relative; left: -50px; top: 0px' height='48' width=48 src='https://localhost.phonevendor.example:21049/photos/" & xContact.Value("Photo") & "' />"
                            sResponse &= """, ""url"": """ & sWeb & """, ""actions"": [ "
                            sResponse &= sAction1 & sAction2
                            ' The id has the form "DoAction/" plus the contact id, the same shape
                            ' that the DoAction branch above takes apart.
                            sResponse &= "], ""type"": ""GoIntegrator"", ""id"": ""DoAction/" & SafeText(xContact.Id) & """ }, "
                        Next
                    End If
                End If

                ' When an email is given, up to 25 TEXT messages from that address are added to
                ' the same item list.
                If Len(xPacket.Value("context\emails")) > 0 Then
                    oFilter = New dbFilter
                    oFilter.Value("Type") = "TEXT"
                    oFilter.Value("From") = xPacket.Value("context\emails")
                    oResult = Nothing

                    ' Get recent interactions
                    oResult = gDevice.GetMessages(oFilter, 25)
                    If oResult IsNot Nothing Then
                        If oResult.Success Then
                            For Each xMsg As dbPacket In oResult.Entities
                                Dim sUrl As String = xMsg.Value("Url")
                                Dim sAction2 As String = "{ ""property"": ""launchInBrowser"", ""title"": ""Show web site"", ""type"": ""link"", ""iconClass"": ""externallink"", ""url"": """ & sUrl & """ }"

                                sResponse &= "{""title"":""<img src='https://localhost.phonevendor.example:21049/v1/sugarCRM/images/Cs'/> <b>" & SafeText(xMsg.Value("Subject")) & "</b>"",""titleMultiline"":true,""titlePopup"":""" & SafeText(xMsg.Value("Subject")) & " (" & SafeText(sRoot) & ")" & """,""date"":""" & Format(CDate(xMsg.Value("Sent")), "yyyy-MM-ddTHH:mm:ss.000Z") & """, "
                                ' The snippet shows the first 100 characters of the message body.
                                sResponse &= """snippet"": """ & SafeText(Left(xMsg.Value("Body"), 100)) & """, ""url"": """ & sUrl & """, ""actions"": [ "
                                sResponse &= sAction2
                                sResponse &= "], ""type"": ""GoIntegrator"", ""id"": """ & SafeText(xMsg.Id) & """ }, "
                            Next
                        End If
                    End If
                End If
                ' Removes the last ", " (or the two padding spaces when empty) and closes the
                ' array and object.
                sResponse = Left(sResponse, Len(sResponse) - 2) & " ]}"

            ElseIf InStr(sReq, "/context", vbTextCompare) > 0 Then
                Dim oDevice As IDevice
                Dim oFilter As New dbFilter
                Dim oResult As dbResult = Nothing
                ' Uses the same preference as the timeline: phone numbers first, then emails.
                Dim sMobile As String = xPacket.Value("context\phoneNumbers")

                If Len(sMobile) > 0 Then
                    oFilter.Value("Telephone") = sMobile
                Else
                    sMobile = xPacket.Value("context\emails")
                    If Len(sMobile) > 0 Then oFilter.Value("Email") = sMobile
                End If

                oDevice = gDevice
                ' Searches only when a device exists and a phone number or email was found, asking
                ' for at most five contacts.
                If Not oDevice Is Nothing And oFilter.Count > 0 Then
                    oFilter.Value("MaxRows") = 5
                    oResult = oDevice.Search("Contact", oFilter)
                End If

                If oResult IsNot Nothing Then
                    If oResult.Success Then
                        sResponse = "{ "
                        Dim sEmails As String = """emails"":[ "
                        Dim sNames As String = " ],""names"":[ "
                        For Each xContact In oResult.Entities
                            sEmails &= """" & SafeText(xContact("Email")) & ""","
                            sNames &= """" & DisplayName(xContact) & ""","
                        Next
                        ' Left(…, Len − 1) removes the last comma. With no contacts it removes the
                        ' padding space instead, giving empty arrays. A failed search leaves the
                        ' body empty.
                        sResponse &= Left(sEmails, Len(sEmails) - 1) & Left(sNames, Len(sNames) - 1) & " ]}"
                    End If
                End If
            End If
        End If

        ' Encoded with the request's content encoding, as in ProcessHttpGet.
        ProcessHttpPost = oEncode.GetBytes(sResponse)

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  ProcessHttpPost")
        Resume Next
    End Function

    ''' <summary>
    ''' Joins company and contact name with ", " only when both are present, then HTML-encodes the
    ''' result. For example, "Alpha Ltd" and "Jo Lee" give "Alpha Ltd, Jo Lee", and a contact name
    ''' alone stays as it is.
    ''' </summary>
    Public Function DisplayName(xContact) As String
        On Error GoTo ErrorHandler

        DisplayName = xContact("CompanyName")
        DisplayName &= IIf(Len(DisplayName) > 0 And Len(xContact("ContactName")) > 0, ", ", "")
        DisplayName &= xContact("ContactName")

        ' Make it html safe
        DisplayName = HttpUtility.HtmlEncode(DisplayName)
        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  SafeText")
        Resume Next
    End Function

    ''' <summary>
    ''' HTML-encodes the text, then replaces CR, LF and tab with spaces so the value fits inside the
    ''' one-line JSON and script strings built above. For example, "a" CR LF "b" becomes "a  b".
    ''' </summary>
    Public Function SafeText(sText As String) As String
        On Error GoTo ErrorHandler

        ' Make it html safe
        SafeText = HttpUtility.HtmlEncode(sText)
        ' Remove any tabs or line feeds because it will screw up javascript
        SafeText = Replace(Replace(Replace(SafeText, vbCr, " "), vbLf, " "), vbTab, " ")

        Exit Function

ErrorHandler:
        DealError(Err.Description & "  @  SafeText")
        Resume Next
    End Function

    ''' <summary>
    ''' Parses JSON-like text by hand into xEvent, recursing with sParent as the packet path. The
    ''' text before ":" becomes the key. An object value becomes a sub-packet, an array becomes
    ''' indexed children, and a scalar becomes a value under parent\key.
    ''' </summary>
    Public Sub Delete_ParseJson(sText As String, sParent As String, xEvent As dbPacket)
        On Error GoTo ErrorHandler

        If xEvent Is Nothing Then xEvent = New dbPacket

        Dim sKey As String, sBaseKey As String, sValue As String, hPos As Integer, sIndex As String = ""
        Dim nCount As Integer

        Do While Len(sText) > 0
            ' Skips the first character and removes quotes. For example, with '{"id":"7"}' the key
            ' is "id" and the rest is '"7"}', which the scalar branch stores as id = "7".
            sKey = Trim(Replace(Mid$(sText, 2, InStr(sText & ":", ":") - 2), Chr(34), "")) 'word before :
            sText = Mid$(sText, InStr(sText & ":", ":") + 1) 'remove {?id: then we have either { or [ or "xxx" after :

            If Left$(sText, 1) = "{" Then 'what is opening curly? an object {
                sValue = ""
                nCount = 0
                ' Copies characters until the braces balance, so sValue holds the whole nested
                ' object.
                Do While Len(sText) > 0
                    If Left$(sText, 1) = "{" Then
                        nCount = nCount + 1
                    ElseIf Left$(sText, 1) = "}" Then
                        nCount = nCount - 1
                    End If

                    sValue &= Left$(sText, 1) 'move char to check into out var
                    sText = Mid$(sText, 2) 'and remove the check char from the input
                    If nCount = 0 Then Exit Do
                Loop
                ' Drops a " }, " separator left after a nested object.
                If Left$(sText, 4) = " }, " Then sText = Mid$(sText, 5)

                nCount = 1
                sBaseKey = sKey
                ' A repeated object key gets a numbered name: the base name, then 2 through 10. If
                ' all of those exist, the name ending in 11 is used.
                Do While nCount <= 10 'loop adding unique item to array
                    If Not xEvent.HasSubPacket(sParent & "\" & sKey) Then Exit Do
                    nCount = nCount + 1
                    sKey = sBaseKey & CStr(nCount)
                Loop
                xEvent.SubPacket(sParent & "\" & sKey, True) = New dbPacket
                ' Recurses into the object with its path extended by the chosen key.
                Call Delete_ParseJson(sValue, sParent & "\" & sKey, xEvent)
            ElseIf Left$(sText, 1) = "[" Then 'square quotes means object "[ {" or "[ \"
                sValue = ""
                nCount = 0
                ' Copies characters until the brackets balance; the outer brackets are then
                ' removed.
                Do While Len(sText) > 0
                    If Left$(sText, 1) = "[" Then
                        nCount = nCount + 1
                    ElseIf Left$(sText, 1) = "]" Then
                        nCount = nCount - 1
                    End If

                    sValue &= Left$(sText, 1) 'move char to check into out var
                    sText = Mid$(sText, 2) 'and remove the check char from the input
                    If nCount = 0 Then Exit Do
                Loop
                sValue = Trim(Mid$(sValue, 2, Len(sValue) - 2))

                Dim nIndex As Integer = 1
                Dim sItem As String = ""
                ' The first character picks the element kind: objects end at a balancing "}", and
                ' anything else is read as a quoted string.
                Dim sFind As String = Left$(sValue, 1)
                Dim sFindEnd As String = IIf(sFind = "{", "}", Chr(34))
                Do While Len(sValue) > 0 And nIndex <= 500
                    If Left$(sValue, 1) = sFind Then
                        nCount = nCount + 1
                        ' After an opening quote, sFind becomes a three-character string that a
                        ' single character never equals, so the next quote counts as the closing
                        ' one.
                        If sFind = Chr(34) Then sFind = "###" 'use a char that wont be found
                    ElseIf Left$(sValue, 1) = sFindEnd Then
                        nCount = nCount - 1
                    End If

                    sItem &= Left$(sValue, 1) 'move char to check into out var
                    sValue = Mid$(sValue, 2) 'and remove the check char from the input
                    If nCount = 0 Then
                        ' Each element is parsed under key plus an index starting at 1, up to 500
                        ' elements.
                        Call Delete_ParseJson(sItem, sParent & "\" & sKey & nIndex, xEvent)
                        sItem = ""
                        If Left$(sValue, 1) = "," Then sValue = Mid$(sValue, 2)
                        If sFind = "###" Then sFind = Chr(34) 'the next element opens with a quote again
                        nIndex = nIndex + 1
                    End If
                Loop
            ElseIf Len(sKey) > 0 AndAlso Len(sText) = 0 AndAlso Len(sParent) > 0 Then
                ' A quoted string element reaches this branch with no ":", so its whole text
                ' becomes sKey and is stored at the parent path itself. A second value at the same
                ' path gets suffix 2, then 3, and sIndex keeps its value for the rest of this
                ' call.
                If xEvent.HasValue(sParent & sIndex) Then sIndex = IIf(Val(sIndex) = 0, "2", Val(sIndex) + 1 & "")
                xEvent.Value(sParent & sIndex) = sKey
            Else
                ' A scalar ends at the first comma or closing brace, whichever comes first.
                hPos = Math.Min(InStr(sText & ",", ","), InStr(sText & "}", "}")) 'find end, either , or } whichever is encountered first
                sValue = Trim(Replace(Left$(sText, hPos - 1), Chr(34), "")) 'xxx"
                sText = Mid$(sText, InStr(sText & ",", ",") + 1) 'remove xxx"

                ' Duplicate keys get the same numeric suffix scheme as above.
                If xEvent.HasValue(sParent & "\" & sKey & sIndex) Then sIndex = IIf(Val(sIndex) = 0, "2", Val(sIndex) + 1 & "")
                xEvent.Value(sParent & "\" & sKey & sIndex) = sValue
            End If
        Loop

        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ParseJson")
        Resume Next
    End Sub

    ''' <summary>
    ''' Newtonsoft turns the JSON into XML under a "Packet" root, and its document element is
    ''' wrapped as a packet, so nested keys can be read as paths such as "context\phoneNumbers". If
    ''' the conversion fails, the error is logged and the Return line gives back an unset packet.
    ''' </summary>
    Public Function JsonToPacket(sJson As String) As dbPacket
        On Error GoTo ErrorHandler

        Dim xPacket As New dbPacket(Newtonsoft.Json.JsonConvert.DeserializeXmlNode(sJson, "Packet").DocumentElement)

        Return xPacket

ErrorHandler:
        DealError(Err.Description & "  @  FromJson")
        Resume Next
    End Function

    Public Function PacketToJson(xPacket As dbPacket) As String
        On Error GoTo ErrorHandler

        ' A missing or invalid packet becomes an empty string.
        If xPacket Is Nothing Then Return ""
        If Not xPacket.Valid Then Return ""

        ' The True argument leaves out the root element's name, and Formatting.None gives compact
        ' JSON, the reverse of JsonToPacket.
        Dim sJson As String = Newtonsoft.Json.JsonConvert.SerializeXmlNode(xPacket.XmlElement, Newtonsoft.Json.Formatting.None, True)
        Return sJson

ErrorHandler:
        DealError(Err.Description & "  @  ToJson")
        Resume Next
    End Function
#End Region

End Module
