Imports System.IO
Imports System.Net
Imports System.Threading

''' <summary>
''' Starts Connect in this process as its start does (My.Application, main form frmSplash) on a
''' thread of its own, with no settings, and saves the configuration that the first run opens.
''' The tests' steps run on that thread, where the program's default forms live.
''' </summary>
Public Class AppFixture
    Implements IDisposable

    Public Shared FirstRunOpenedConfiguration As Boolean

    Public Sub New()
        Dim oThread As New Thread(Sub() Connect.My.MyProject.Application.Run(New String() {}))
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.IsBackground = True
        oThread.Start()
        WaitUntil(Function() Connect.ClientApp.gfrmSplash IsNot Nothing AndAlso Connect.ClientApp.gfrmSplash.IsHandleCreated)
        FirstRunOpenedConfiguration = WaitUntil(Function() OpenForm(Of UCClientUI.frmConfiguration)() IsNot Nothing)
        Click(OpenForm(Of UCClientUI.frmConfiguration)(), "btnSave")
        WaitUntil(Function() Ui(Function() xMachineSettings.HasSubPacket("Devices")))
    End Sub

    ''' <summary>Takes the tray icon down and ends the program's thread before the test domain unloads.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Ui(Sub()
               Connect.basConnect.gTrayMenu.TrayIcon.Dispose()
               Application.ExitThread()
           End Sub)
    End Sub

    Public Shared Function Ui(Of T)(f As Func(Of T)) As T
        Return Connect.ClientApp.gfrmSplash.Invoke(f)
    End Function

    Public Shared Sub Ui(a As Action)
        Connect.ClientApp.gfrmSplash.Invoke(a)
    End Sub

    Public Shared Sub Act(sAction As String, Optional xValues As dbPacket = Nothing)
        Ui(Sub() Connect.basConnect.DoAction(sAction, xValues))
    End Sub

    Public Shared Sub HangUpAll()
        Ui(Sub()
               Do While Len(Connect.ClientApp.gDevice.ActiveConnectionId) > 0
                   Connect.ClientApp.gDevice.Hangup("*")
               Loop
           End Sub)
    End Sub

    Public Shared Function WaitUntil(f As Func(Of Boolean)) As Boolean
        Dim dEnd As Date = Now.AddSeconds(20)
        Do Until f()
            If Now > dEnd Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    Public Shared Function OpenForm(Of T As Form)() As T
        Return Ui(Function() Application.OpenForms.OfType(Of T)().FirstOrDefault())
    End Function

    Public Shared Function Find(Of T As Control)(oParent As Control, sName As String) As T
        Return Ui(Function() CType(oParent.Controls.Find(sName, True)(0), T))
    End Function

    Public Shared Sub Click(oParent As Control, sName As String)
        Ui(Sub() CType(oParent.Controls.Find(sName, True)(0), Button).PerformClick())
    End Sub

    ''' <summary>Raises a protected On... event method of a control, as Windows would.</summary>
    Public Shared Sub Raise(oControl As Control, sMethod As String, e As EventArgs)
        Ui(Sub() oControl.GetType().GetMethod(sMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(oControl, {e}))
    End Sub

    ''' <summary>Opens a row of a list, as a double click does.</summary>
    Public Shared Sub OpenRow(oList As ListView, nIndex As Integer)
        Ui(Sub() oList.Items(nIndex).Selected = True)
        Raise(oList, "OnItemActivate", EventArgs.Empty)
    End Sub

    Public Shared Function Rows(oList As ListView) As List(Of String)
        Return Ui(Function() oList.Items.Cast(Of ListViewItem).Select(Function(r) String.Join("|", r.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text))).ToList())
    End Function

    ''' <summary>What the program writes to the console while a step runs.</summary>
    Public Shared Function Capture(a As Action) As String
        Dim oOld As TextWriter = Console.Out
        Dim oText As New StringWriter
        Console.SetOut(TextWriter.Synchronized(oText))
        Try
            a()
            Thread.Sleep(200)
        Finally
            Console.SetOut(oOld)
        End Try
        Return oText.ToString()
    End Function

    ''' <summary>A request to the integration listener at this machine's port 21049.</summary>
    Public Shared Function Http(sMethod As String, sPath As String, Optional sJson As String = Nothing, Optional sOrigin As String = "https://crm-trial.example") As HttpWebResponse
        ServicePointManager.ServerCertificateValidationCallback = Function() True
        Dim oRequest As HttpWebRequest = WebRequest.Create("https://127.0.0.1:21049" & sPath)
        oRequest.Host = "localhost.phonevendor.example:21049"
        oRequest.Method = sMethod
        oRequest.KeepAlive = False
        oRequest.Headers("Origin") = sOrigin
        If sJson IsNot Nothing Then
            oRequest.ContentType = "application/json"
            Using oWriter As New StreamWriter(oRequest.GetRequestStream())
                oWriter.Write(sJson)
            End Using
        End If
        Return oRequest.GetResponse()
    End Function

    Public Shared Function HttpText(sMethod As String, sPath As String, Optional sJson As String = Nothing) As String
        Using oReader As New StreamReader(Http(sMethod, sPath, sJson).GetResponseStream())
            Return oReader.ReadToEnd()
        End Using
    End Function

    ''' <summary>Branding.xml beside the program while a step runs.</summary>
    Public Shared Sub WithBranding(sXml As String, a As Action)
        Dim sFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Branding.xml")
        File.WriteAllText(sFile, sXml)
        Try
            Ui(Sub() LoadBranding())
            a()
        Finally
            File.Delete(sFile)
            Ui(Sub() LoadBranding())
        End Try
    End Sub
End Class

<CollectionDefinition("App")>
Public Class AppCollection
    Implements ICollectionFixture(Of AppFixture)
End Class
