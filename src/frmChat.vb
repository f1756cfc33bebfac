''' <summary>
''' Opens one chat conversation in its own window. Initialize reads an optional packet. If the
''' packet holds a thread id, the Chat control opens that thread; otherwise it starts a new chat
''' addressed to the packet's destination and display name.
''' </summary>
Public Class frmChat

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call. 

  End Sub

  ''' <summary>
  ''' These three fields are filled only by Initialize and stay empty when the packet is Nothing.
  ''' </summary>
  Friend ThreadId As String = ""
  Friend Destination As String = ""
  Friend DestinationName As String = ""

  Public Sub Initialize(ByVal xMessage As UCClient.dbPacket)
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmChat.Initialize")
    Resume Next
Start:
    ' Layout is suspended here and resumed at the end of Initialize, so the Chat setup and
    ' translation apply in a single pass.
    Me.SuspendLayout()
    Chat.SendOnCtrlEnter = False
    If xMessage IsNot Nothing Then
      ThreadId = xMessage.Value("Id", Nothing)
      Destination = xMessage.Value("Destination", Nothing)
      DestinationName = xMessage.Value("DestinationName", Nothing)
    End If
    ' Len of an empty or Nothing id is 0. For example, a packet with no "Id" starts a new chat to
    ' Destination.
    If Len(ThreadId) > 0 Then
      Chat.Initialize(gDevice, ThreadId)
    Else
      Chat.Initialize(gDevice, "", Destination, DestinationName)
    End If

    Chat.Visible = True

    Translate(Me)
    Me.ResumeLayout()
  End Sub

  Private Sub frmChat_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmChat.Load")
    Resume Next
Start:
    Translate(Me)
    Me.Text = QT("Chat", False, "", "")
    Dim bm = libBranding.GetBrandingImage("TrayMenu_Messaging")
    If bm IsNot Nothing Then Me.FormIcon = bm
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmChat.btnCancel_Click")
    Resume Next
Start:
    Me.Close()
  End Sub

End Class
