''' <summary>
''' Shows the call history window, which hosts a History control and remembers its own screen
''' position. Load restores the saved position, translates the captions, applies a branding icon and
''' decides whether the History navigation is shown. Callers pick one of the two Initialize
''' overloads: one binds History to the global device, the other feeds it a "CONNECTION" filter.
''' FormClosed saves the position again. Every method reports errors through DealError with a
''' location tag and then continues at the next statement, so a failing step does not stop the steps
''' after it.
''' </summary>
Public Class frmCallHistory

  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call. 

  End Sub

  Public Function GetInstance() As frmCallHistory
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmCallHistory.GetInstance")
    Resume Next
Start:

    ' A Static local is built on the first call, and later calls through the same instance return
    ' that same form.
    Static sForm As New frmCallHistory()
    Return sForm
  End Function

  Private Sub frmCallHistory_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmCallHistory.Load")
    Resume Next
Start:
    RestoreLocation(Me)
    Translate(Me)
    Me.Text = QT("Call History", False, "", "")
    Dim bm = libBranding.GetBrandingImage("TrayMenu_CallHistory2")
    If bm IsNot Nothing Then Me.FormIcon = bm

    ' With the default of 0, navigation visibility depends on how IsFalse treats that value. The
    ' CLIENT-mode check below can override it.
    History.NavigationVisible = IsFalse(libBranding.GetBrandingInteger("PbxCallHistory", 0))

    ' In CLIENT mode, navigation is forced off unless the partner id matches one of the two listed
    ' values.
    If Common.GetSetting(gDeviceMode & "\Mode", "") = "CLIENT" Then
      If UCase(libBranding.GetBrandingText("PartnerId", "")) = "TELVITIX" Then
        ' Leaving early keeps the branding-based navigation setting from above.
        Exit Sub
      End If
      If UCase(libBranding.GetBrandingText("PartnerId", "")) = "DALMETRO" Then
        Exit Sub
      End If
      History.NavigationVisible = False
    End If

  End Sub

  Public Sub Initialize(ByVal _Device As UCClient.Interfaces.IDeviceTelephony)
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmCallHistory.Initialize")
    Resume Next
Start:
    History.Initialize(gDevice)
  End Sub

  Public Sub Initialize(ByVal _Filter As UCClient.dbFilter)
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmCallHistory.Initialize")
    Resume Next
Start:
    History.Initialize("CONNECTION", _Filter)
  End Sub

  Private Sub frmCallHistory_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmCallHistory.FormClosed")
    Resume Next
Start:
    SaveLocation(Me)
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    On Error GoTo ErrorHandler
    GoTo Start
ErrorHandler:
    DealError(Err.Description & "  @  frmCallHistory.btnCancel_Click")
    Resume Next
Start:
    Me.Close()
  End Sub
End Class
