<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChat
    Inherits UCClientUI.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Chat As UCClientUI.Chat3
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
  Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChat))
  Me.Chat = New UCClientUI.Chat3()
  Me.btnCancel = New System.Windows.Forms.Button()
  Me.bfClient.SuspendLayout()
  Me.SuspendLayout()
  '
  'bfClient
  '
  Me.bfClient.Controls.Add(Me.Chat)
  Me.bfClient.Size = New System.Drawing.Size(442, 505)
  Me.bfClient.Controls.SetChildIndex(Me.Chat, 0)
  '
  'Chat
  '
  Me.Chat.BackColor = System.Drawing.Color.White
  Me.Chat.Dock = System.Windows.Forms.DockStyle.Fill
  Me.Chat.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
  Me.Chat.Location = New System.Drawing.Point(0, 0)
  Me.Chat.Name = "Chat"
  Me.Chat.SendOnCtrlEnter = False
  Me.Chat.Size = New System.Drawing.Size(442, 505)
  Me.Chat.TabIndex = 1
  '
  'btnCancel
  '
  Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
  Me.btnCancel.Location = New System.Drawing.Point(221, 267)
  Me.btnCancel.Name = "btnCancel"
  Me.btnCancel.Size = New System.Drawing.Size(1, 1)
  Me.btnCancel.TabIndex = 28
  Me.btnCancel.Text = "Cancel"
  Me.btnCancel.UseVisualStyleBackColor = True
  '
  'frmChat
  '
  Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
  Me.BackColor = System.Drawing.Color.White
  Me.CancelButton = Me.btnCancel
  Me.Text = "Chat"
  Me.ClientSize = New System.Drawing.Size(442, 534)
  Me.ControlBox = True
  Me.Controls.Add(Me.btnCancel)
  Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
  Me.MaximizeBox = True
  Me.MinimizeBox = True
  Me.MinimumSize = New System.Drawing.Size(336, 352)
  Me.Name = "frmChat"
  Me.Text = "Chat"
  Me.Controls.SetChildIndex(Me.bfClient, 0)
  Me.Controls.SetChildIndex(Me.btnCancel, 0)
  Me.bfClient.ResumeLayout(False)
  Me.ResumeLayout(False)

End Sub

End Class
