''' <summary>
''' Shows the messaging history window, wiring a History control to the global device each time the
''' window loads. When the window closes, it saves its position and disposes History. Each DoAction
''' raised by History opens a new frmChat for the packet it carries, whatever the action name. If
''' the event arrives off the UI thread, it is first re-posted to the UI thread.
''' </summary>
Public Class frmMsgHistory

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call. 

  End Sub

  Public Function GetInstance() As frmMsgHistory
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmMsgHistory.GetInstance")
    Resume Next
Start:

    ' The form created on the first call is kept and returned on later calls through this
    ' instance.
    Static sForm As New frmMsgHistory()
    Return sForm
  End Function

  Private Sub frmMsgHistory_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmMsgHistory.Load")
    Resume Next
Start:
    RestoreLocation(Me)
    Translate(Me)
    Me.Text = QT("Messaging", False, "", "")
    Dim bm = libBranding.GetBrandingImage("TrayMenu_Messaging")
    If bm IsNot Nothing Then Me.FormIcon = bm

    Translate(Me)
    History.Initialize(gDevice)
  End Sub

  Private Sub frmMsgHistory_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmMsgHistory.FormClosed")
    Resume Next
Start:
    SaveLocation(Me)
    ' History is disposed after the position is saved, so the control is not used once the window
    ' is gone.
    History.Dispose()
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmMsgHistory.btnCancel_Click")
    Resume Next
Start:
    Me.Close()
  End Sub

  Private Delegate Sub Delegate_History_DoAction(ByVal sAction As String, ByVal xValues As UCClient.dbPacket)
  Private Sub History_DoAction(ByVal sAction As String, ByVal xValues As UCClient.dbPacket) Handles History.DoAction
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmMsgHistory.History_DoAction")
    Resume Next
Start:

    ' BeginInvoke queues the same handler on the UI thread with the original arguments and returns
    ' without waiting. The else branch then runs there.
    If Me.InvokeRequired Then
      BeginInvoke(New Delegate_History_DoAction(AddressOf History_DoAction), New Object() {sAction, xValues})
    Else
      Dim frm As New frmChat
      ' Setting TopMost and then clearing it brings the new chat to the front without keeping it
      ' pinned above other windows.
      frm.TopMost = True
      frm.Show()
      ' Initialize runs after Show, so frmChat's Load has already set its title and icon before
      ' the thread is opened.
      frm.Initialize(xValues)
      frm.TopMost = False
    End If
  End Sub

End Class
