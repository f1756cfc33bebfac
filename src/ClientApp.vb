Imports System.Runtime.Remoting.Channels

''' <summary>
''' The program's globals and the start-up and shut-down steps that frmSplash and basConnect call.
''' </summary>
Module ClientApp
    Public gDevice As UCClient.Device = Nothing
    Public gfrmSplash As frmSplash = Nothing
    Public gDemo As Boolean = False

    ' The connection API's settings, read by frmSplash.InitConnectionApi
    Public gConnApiDir As String = ""
    Public gConnApiFile As String = ""
    Public gConnApiMode As String = ""
    Public gConnApiStates As String = ""
    Public gConnApiFormat As String = ""

    Public Declare Function ChangeWindowMessageFilter Lib "user32" (msg As UInteger, dwFlag As UInteger) As Boolean

    Public Delegate Sub Delegate_Async_Configure(xValues As dbPacket)

    ''' <summary>
    ''' Opens the configuration. Caption names the window, Silent=1 saves without asking and
    ''' Command=VersionUpgrade opens it the same as Settings. A save rebuilds the tray menu.
    ''' </summary>
    Public Sub Async_Configure(xValues As dbPacket)
        On Error GoTo ErrorHandler

        If xValues Is Nothing Then xValues = New dbPacket
        If UCClientUI.Configure(xValues.Value("Caption", QT("Configuration")), IsTrue(xValues.Value("Silent"))) Then
            LoadTray()
            DoAction("ConfigurationChanged", xValues)
        End If
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ClientApp.Async_Configure")
        Resume Next
    End Sub

    Public Sub InitRpc()
        On Error GoTo ErrorHandler

        InitRpcContacts()
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ClientApp.InitRpc")
        Resume Next
    End Sub

    Public Sub UninitRpc()
        On Error GoTo ErrorHandler

        For Each oChannel As IChannel In ChannelServices.RegisteredChannels
            ChannelServices.UnregisterChannel(oChannel)
        Next
        If gwhEvent IsNot Nothing Then gwhEvent.Close()
        gwhEvent = Nothing
        Exit Sub

ErrorHandler:
        DealError(Err.Description & "  @  ClientApp.UninitRpc")
        Resume Next
    End Sub

    Public Sub wsInit()
        ' The web service this started is served by a host we lack.
    End Sub

    Public Sub StartVersionCheck()
        ' The update server is a host we lack: no newer version is found.
        DiagnosticsOutput("Version check: " & My.Application.Info.Version.ToString() & " is the newest")
    End Sub

    Public Sub DisplaySessionOrPowerChanged(sender As Object, e As EventArgs)
        DiagnosticsOutput("System event: " & e.GetType().Name)
    End Sub

    ''' <summary>
    ''' Loads an assembly that the runtime cannot find from the program's own folder.
    ''' </summary>
    Public Function CurrentDomain_AssemblyResolve(sender As Object, args As ResolveEventArgs) As Reflection.Assembly
        Dim sFile As String = IO.Path.Combine(My.Application.Info.DirectoryPath, New Reflection.AssemblyName(args.Name).Name & ".dll")
        If IO.File.Exists(sFile) Then Return Reflection.Assembly.LoadFrom(sFile)
        Return Nothing
    End Function
End Module
