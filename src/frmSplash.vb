Imports UCClient
Imports UCClientUI
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Public NotInheritable Class frmSplash

    ''' <summary>
    ''' Matches DoAction's signature so WndProc can queue DoAction through BeginInvoke with a string
    ''' action and a packet.
    ''' </summary>
    Public Delegate Sub Delegate_DoAction(sAction As String, xValues As dbPacket)
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' If an error occurs, DealError reports it and Resume Next continues with the
            ' statement after the one that failed, so the property still returns.
            On Error GoTo EH

            CreateParams = MyBase.CreateParams
            ' Adds one extended window style bit to the base creation parameters and keeps every
            ' style the base class set.
            CreateParams.ExStyle = CreateParams.ExStyle Or 524288
            Return CreateParams

EH:
            DealError(Err.Description + " @ frmSplash.CreateParams")
            Resume Next
        End Get
    End Property

    Private Sub frmSplash_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        On Error GoTo EH

        ' Make sure Connect is closed properly
        Select Case e.CloseReason
            ' For these close reasons the phone form is closed first and End then stops the whole
            ' process. Any other reason falls through, and the splash form closes without ending
            ' the application.
            Case CloseReason.TaskManagerClosing, CloseReason.WindowsShutDown, CloseReason.None
                gfrmPhone.Close()
                End

        End Select

        Exit Sub
EH:
        DealError(Err.Description + "  @  frmSplash.Load")
        Resume Next
    End Sub

    Private Sub frmSplash_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo EH

        ' The assembly resolver and the system event handlers are attached first, so they are in
        ' place for every step that follows.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
        AddHandler SystemEvents.DisplaySettingsChanged, AddressOf DisplaySessionOrPowerChanged
        AddHandler SystemEvents.PowerModeChanged, AddressOf DisplaySessionOrPowerChanged
        AddHandler SystemEvents.SessionSwitch, AddressOf DisplaySessionOrPowerChanged
        AddHandler SystemEvents.SessionEnded, AddressOf DisplaySessionOrPowerChanged


        UCClientUi.CheckNotTurkish()

        LoadBranding()

        gProductName = GetBrandingText("ApplicationDisplayName", gProductName)

        ' The -Demo switch is matched case-insensitively anywhere in the command line. A branded
        ' name "X" becomes "X Demo", which also changes the default settings name and the mutex
        ' name below.
        If InStr(Command(), "-Demo", CompareMethod.Text) > 0 Then
            gProductName = gProductName & " Demo"
            gDemo = True
        End If


        LoadSettings(GetBrandingText("SettingsName", gProductName), GetBrandingText("PreviousName"))

        gAppDisplayName = gProductName

        ' The mutex is named after the display name, so a demo and a normal build do not block
        ' each other.
        gAppMutex = New System.Threading.Mutex(False, gAppDisplayName)

        ' Single-instance is on unless branding turns SingleInstance off or -MultiInstance is
        ' passed. A process name containing .vshost is exempt. WaitOne(0) does not wait, so if
        ' another instance owns the mutex this one ends at once.
        If IsTrue(GetBrandingText("SingleInstance", "1")) And InStr(1, Command, "-MultiInstance", CompareMethod.Text) = 0 Then
            If InStr(Process.GetCurrentProcess.ProcessName, ".vshost", CompareMethod.Text) = 0 Then
                If gAppMutex.WaitOne(0, False) = False Then End
            End If
        End If

        ' These globals are assigned before UCClientUI.Initialize runs.
        gfrmSplash = Me

        gTrayMenu = New UCClientUI.TrayMenu3()

        UCClientUI.gInvokeForm = Me

        ' The device mode is a settings path prefix. For example, "USER" makes the mode lookup
        ' below read "USER\Mode", falling back to "CRM".
        Dim sMachineMode As String = GetSetting("Machine\DeviceMode", "Machine")

        If IsTrue(GetBrandingText("HostedDevice")) Then
            UCClientUI.Initialize(gProductName, "", xCombinedSettings)
        Else
            ' The FirstParty and Demo flags must be written into xCombinedSettings before
            ' Initialize receives it.
            xCombinedSettings.Value("FirstParty") = IIf(Len(GetBrandingText("Device")) > 0, "1", "")
            xCombinedSettings.Value("Demo") = IIf(gDemo, "1", "")

            UCClientUI.Initialize(gProductName, GetSetting(sMachineMode & "\Mode", "CRM"), xCombinedSettings)
        End If

        Hide()
        InitConnectionApi()

        Pic.Image = GetBrandingImage("Splash")

        Size = Pic.Size
        ' Centres the form on the primary working area. For example, a 1920x1040 area and a
        ' 600x400 picture give (660, 320).
        Location = New Point(Screen.PrimaryScreen.WorkingArea.Width / 2 - Width / 2, Screen.PrimaryScreen.WorkingArea.Height / 2 - Height / 2)
        Show()


        ' The timer fires once, because Timer_Tick hides the splash and disables the timer. It
        ' fires after 0.5 s with -nosplash and after 6 s otherwise.
        Timer.Interval = IIf(InStr(Command(), "-nosplash", CompareMethod.Text) > 0, 500, 6000)

        gDevice = UCClientUI.Device

        InitRpc()
        wsInit()
        InitHttp()

        LoadTray()


        StartVersionCheck()

        ' A first run is detected when neither machine nor user settings hold a Devices
        ' sub-packet. On a first run the settings action opens silently, with DeviceMode USER, for
        ' -silent or hosted devices. Branding Device "DEVNONE" suppresses it entirely.
        If xMachineSettings.HasSubPacket("Devices") = False And xUserSettings.HasSubPacket("Devices") = False Then
            ' 1st time run

            ' This way we can hide built in devices
            If UCase(GetBrandingText("Device")) = "DEVNONE" Then
                ' Do nothing
            ElseIf InStr(Command(), "-silent", CompareMethod.Text) > 0 Or IsTrue(GetBrandingText("HostedDevice")) Then

                xMachineSettings.Value("DeviceMode") = "USER"

                DoAction("Settings", New dbPacket("Data", "Silent=1"))
            Else
                DoAction("Settings")
            End If

        ElseIf InStr(Command(), "-firstrun", CompareMethod.Text) > 0 Then
            DoAction("Settings", New dbPacket("Data", "Silent=1"))
        End If

        Dim sSplash As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & Replace(gAppName, " ", "") & "\Splash.png"
        If IsTrue(GetBrandingText("CustomSplash")) Or Exist(sSplash) Then
            If Exist(Exist(sSplash)) Then
                Dim bmpEx As System.Drawing.Bitmap = Image.FromFile(sSplash)

            End If
        End If

        ' Lets message &H4A, the one WndProc turns into DoAction calls, reach this window from
        ' other processes.
        ChangeWindowMessageFilter(&H4A, 1)

        Exit Sub
EH:
        DealError(Err.Description + "  @  frmSplash.Load")
        Resume Next

    End Sub

    Public Sub InitConnectionApi()
        On Error GoTo EH

        ' Values come from settings first. Values under the HKLM ConnectionApi key override them,
        ' and If() keeps the setting when GetValue returns Nothing because the key is absent.
        gConnApiDir = GetSetting("Machine\ConnectionAPIDir", My.Application.Info.DirectoryPath & "\")
        gConnApiFile = GetSetting("Machine\ConnectionAPIFile", "*")
        gConnApiMode = GetSetting("Machine\ConnectionAPIMode", "")
        gConnApiStates = GetSetting("Machine\ConnectionAPIStates", "*")
        gConnApiFormat = GetSetting("Machine\ConnectionAPIFormat", "*")


        gConnApiDir = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ConnectionApi", "Directory", gConnApiDir), gConnApiDir)
        gConnApiFile = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ConnectionApi", "File", gConnApiFile), gConnApiFile)
        gConnApiMode = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ConnectionApi", "Mode", gConnApiMode), gConnApiMode)
        gConnApiStates = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ConnectionApi", "States", gConnApiStates), gConnApiStates)
        gConnApiFormat = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\ConnectionApi", "Format", gConnApiFormat), gConnApiFormat)

        ' A state list such as "A,B" becomes ",A,B,", while "*" is left unchanged.
        If gConnApiStates <> "*" Then gConnApiStates = "," + gConnApiStates + ","
        ' Ensures a non-empty directory ends in a backslash, for example "C:\Api" becomes
        ' "C:\Api\". An empty directory stays empty.
        If Len(gConnApiDir) > 0 Then If Strings.Right(gConnApiDir, 1) <> "\" Then gConnApiDir = gConnApiDir + "\"
        If gConnApiMode = "TEXT" Then gConnApiMode = "TXT"

        Exit Sub
EH:
        DealError(Err.Description + "  @  frmSplash.InitConnectionApi")
        Resume Next

    End Sub


    Private Sub Timer_Tick(sender As Object, e As System.EventArgs) Handles Timer.Tick
        On Error GoTo EH
        Hide()

        Timer.Enabled = False

        Exit Sub
EH:
        DealError(Err.Description + "  @  frmSplash.Timer_Tick")
        Resume Next
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub WndProc(ByRef m As Message)
        On Error GoTo EH
        If m.Msg = &H4A Then
            ' cbData is a byte count, so dividing by the system character size gives the character
            ' count. For example, 20 bytes at 2 bytes per character gives 10 characters.
            Dim o = DirectCast(m.GetLParam(GetType(Win32.CopyData)), Win32.CopyData)
            Dim str As String = Marshal.PtrToStringAuto(o.lpData, o.cbData \ Marshal.SystemDefaultCharSize)
            ' BeginInvoke queues DoAction to run later on this form's thread, so WndProc returns
            ' at once. Returning 1 acknowledges the message to the sender.
            Me.BeginInvoke(New Delegate_DoAction(AddressOf DoAction), {str, New dbPacket})
            m.Result = New IntPtr(1)
        Else
            MyBase.WndProc(m)
        End If
        Exit Sub
EH:
        DealError(Err.Description + "  @  frmSplash.WndProc")
        Resume Next


    End Sub

End Class
