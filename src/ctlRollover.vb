' An image control that swaps branding images as the mouse enters, presses, releases and leaves,
' and when its enabled state changes. Every state goes through SetPicture, which looks up a name
' built from RolloverImage, the state and a "3" suffix, and falls back to simpler states when an
' image is missing.
Imports UCClientUI

Public Class ctlRollover

    Private m_RolloverImage As String = ""
    ''' <summary>
    ''' Setting the base name redraws the control at once in its Enabled or Disabled state.
    ''' </summary>
    Public Property RolloverImage() As String
        Get
            Return m_RolloverImage
        End Get
        Set(value As String)
            m_RolloverImage = value

            SetPicture(IIf(Me.Enabled, "Enabled", "Disabled"))
        End Set
    End Property

    Private Sub ctlRollover_EnabledChanged(sender As Object, e As EventArgs) Handles Me.EnabledChanged
        SetPicture(IIf(Me.Enabled, "Enabled", "Disabled"))
    End Sub

    Private Sub ctlRollover_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub
        SetPicture("Click")

        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseDown")
    End Sub

    Private Sub ctlRollover_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub
        SetPicture("Hover")

        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseEnter")
    End Sub

    Private Sub ctlRollover_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        On Error GoTo ErrorHandler

        SetPicture(IIf(Me.Enabled, "Enabled", "Disabled"))

        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseLeave")
    End Sub

    Private Sub ctlRollover_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        On Error GoTo ErrorHandler

        ' After a release the pointer is still over the control, so an enabled control returns to
        ' Hover rather than Enabled.
        SetPicture(IIf(Me.Enabled, "Hover", "Disabled"))

        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ ctlRollover_MouseUp")
    End Sub

    ''' <summary>
    ''' Tries base, state and "3" first, then falls back: Click to Hover, Hover to Enabled, and any
    ''' image still missing to Enabled. With RolloverImage "Dial" and state "Click", it tries
    ''' DialClick3, then DialHover3, then DialEnabled3; if all three are missing, the image becomes
    ''' Nothing.
    ''' </summary>
    Private Sub SetPicture(sText As String)
        On Error GoTo ErrorHandler

        Dim img As Image

        img = libBranding.GetBrandingImage(m_RolloverImage & sText & "3")
        If img Is Nothing Then
            Select Case UCase(sText)
                Case "CLICK"
                    img = libBranding.GetBrandingImage(m_RolloverImage & "Hover3")
                Case "HOVER"
                    img = libBranding.GetBrandingImage(m_RolloverImage & "Enabled3")
            End Select
        End If
        If img Is Nothing Then
            img = libBranding.GetBrandingImage(m_RolloverImage & "Enabled3")
        End If
        Me.Image = img

        Exit Sub

ErrorHandler:
        Common.DealError(Err.Description & " @ SetPicture")
    End Sub

    ''' <summary>
    ''' The hand cursor marks the control as clickable.
    ''' </summary>
    Public Sub New()
        Me.Cursor = Cursors.Hand
    End Sub
End Class
