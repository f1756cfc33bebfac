<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCallHistory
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

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents History As UCClientUI.CallHistory3

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
  Dim DbFilter1 As UCClient.dbFilter = New UCClient.dbFilter()
  Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCallHistory))
  Me.btnCancel = New System.Windows.Forms.Button()
  Me.History = New UCClientUI.CallHistory3()
  Me.bfClient.SuspendLayout()
  Me.SuspendLayout()
  '
  'bfClient
  '
  Me.bfClient.Controls.Add(Me.History)
  Me.bfClient.Size = New System.Drawing.Size(547, 426)
  '
  'btnCancel
  '
  Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
  Me.btnCancel.Location = New System.Drawing.Point(335, 291)
  Me.btnCancel.Name = "btnCancel"
  Me.btnCancel.Size = New System.Drawing.Size(1, 1)
  Me.btnCancel.TabIndex = 27
  Me.btnCancel.Text = "Cancel"
  Me.btnCancel.UseVisualStyleBackColor = True
  '
  'History
  '
  Me.History.Dock = System.Windows.Forms.DockStyle.Fill
  DbFilter1.Data = New Byte(-1) {}
  DbFilter1.InnerText = ""
  DbFilter1.ToStringName = ""
  Me.History.Filter = DbFilter1
  Me.History.Font = New System.Drawing.Font("Segoe UI", 9.0!)
  Me.History.Location = New System.Drawing.Point(0, 0)
  Me.History.m_Device = Nothing
  Me.History.m_Grid = Nothing
  Me.History.Name = "History"
  Me.History.NavigationVisible = True
  Me.History.Size = New System.Drawing.Size(547, 426)
  Me.History.TabIndex = 29
  '
  'frmCallHistory
  '
  Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
  Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
  Me.CancelButton = Me.btnCancel
  Me.Text = "Call History"
  Me.ClientSize = New System.Drawing.Size(547, 455)
  Me.ControlBox = True
  Me.Controls.Add(Me.btnCancel)
  Me.HelpButton = True
  Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
  Me.Location = New System.Drawing.Point(-1, 0)
  Me.MaximizeBox = True
  Me.MinimizeBox = True
  Me.MinimumSize = New System.Drawing.Size(408, 404)
  Me.Name = "frmCallHistory"
  Me.RightToLeftLayout = True
  Me.Controls.SetChildIndex(Me.bfClient, 0)
  Me.Controls.SetChildIndex(Me.btnCancel, 0)
  Me.bfClient.ResumeLayout(False)
  Me.ResumeLayout(False)

End Sub
End Class
