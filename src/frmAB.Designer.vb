<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAB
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAB))
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.txtWho = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lnkCreate = New System.Windows.Forms.LinkLabel()
        Me.ltSearch = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlAdvanced = New UCClientUI.ctlConfigPanel()
        Me.ltWhere = New System.Windows.Forms.Label()
        Me.ltWhat = New System.Windows.Forms.Label()
        Me.txtWhere = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtWhat = New System.Windows.Forms.TextBox()
        Me.cmbDevice = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ABResults = New UCClientUI.Contacts3()
        Me.bfClient.SuspendLayout()
        Me.pnlAdvanced.SuspendLayout()
        Me.SuspendLayout()
        '
        'bfClient
        '
        Me.bfClient.Controls.Add(Me.pnlAdvanced)
        Me.bfClient.Controls.Add(Me.ABResults)
        Me.bfClient.Controls.Add(Me.Label1)
        Me.bfClient.Controls.Add(Me.txtWho)
        Me.bfClient.Controls.Add(Me.btnSearch)
        Me.bfClient.Controls.Add(Me.lnkCreate)
        Me.bfClient.Controls.Add(Me.ltSearch)
        Me.bfClient.Size = New System.Drawing.Size(600, 594)
        Me.bfClient.Controls.SetChildIndex(Me.ltSearch, 0)
        Me.bfClient.Controls.SetChildIndex(Me.lnkCreate, 0)
        Me.bfClient.Controls.SetChildIndex(Me.btnSearch, 0)
        Me.bfClient.Controls.SetChildIndex(Me.txtWho, 0)
        Me.bfClient.Controls.SetChildIndex(Me.Label1, 0)
        Me.bfClient.Controls.SetChildIndex(Me.ABResults, 0)
        Me.bfClient.Controls.SetChildIndex(Me.pnlAdvanced, 0)
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.Enabled = False
        Me.btnSearch.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSearch.Location = New System.Drawing.Point(474, 25)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(109, 30)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "&Go"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'txtWho
        '
        Me.txtWho.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWho.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWho.Location = New System.Drawing.Point(114, 27)
        Me.txtWho.Name = "txtWho"
        Me.txtWho.Size = New System.Drawing.Size(342, 27)
        Me.txtWho.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Search:"
        '
        'lnkCreate
        '
        Me.lnkCreate.ActiveLinkColor = System.Drawing.Color.Navy
        Me.lnkCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkCreate.AutoEllipsis = True
        Me.lnkCreate.ForeColor = System.Drawing.Color.Navy
        Me.lnkCreate.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkCreate.LinkColor = System.Drawing.Color.Navy
        Me.lnkCreate.Location = New System.Drawing.Point(476, 58)
        Me.lnkCreate.Name = "lnkCreate"
        Me.lnkCreate.Size = New System.Drawing.Size(102, 34)
        Me.lnkCreate.TabIndex = 3
        Me.lnkCreate.TabStop = True
        Me.lnkCreate.Text = "New contact"
        Me.lnkCreate.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ltSearch
        '
        Me.ltSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ltSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ltSearch.Location = New System.Drawing.Point(114, 58)
        Me.ltSearch.Name = "ltSearch"
        Me.ltSearch.Size = New System.Drawing.Size(317, 15)
        Me.ltSearch.TabIndex = 61
        Me.ltSearch.UseMnemonic = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(636, -43)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 60
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pnlAdvanced
        '
        Me.pnlAdvanced.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAdvanced.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlAdvanced.Controls.Add(Me.ltWhere)
        Me.pnlAdvanced.Controls.Add(Me.ltWhat)
        Me.pnlAdvanced.Controls.Add(Me.btnCancel)
        Me.pnlAdvanced.Controls.Add(Me.txtWhere)
        Me.pnlAdvanced.Controls.Add(Me.Label4)
        Me.pnlAdvanced.Controls.Add(Me.txtWhat)
        Me.pnlAdvanced.Controls.Add(Me.cmbDevice)
        Me.pnlAdvanced.Controls.Add(Me.Label3)
        Me.pnlAdvanced.Controls.Add(Me.Label5)
        Me.pnlAdvanced.Controls.Add(Me.Label2)
        Me.pnlAdvanced.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pnlAdvanced.Location = New System.Drawing.Point(0, 83)
        Me.pnlAdvanced.Name = "pnlAdvanced"
        Me.pnlAdvanced.Size = New System.Drawing.Size(600, 126)
        Me.pnlAdvanced.TabIndex = 3
        '
        'ltWhere
        '
        Me.ltWhere.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ltWhere.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ltWhere.Location = New System.Drawing.Point(406, 56)
        Me.ltWhere.Name = "ltWhere"
        Me.ltWhere.Size = New System.Drawing.Size(183, 33)
        Me.ltWhere.TabIndex = 63
        Me.ltWhere.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ltWhere.UseMnemonic = False
        '
        'ltWhat
        '
        Me.ltWhat.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ltWhat.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ltWhat.Location = New System.Drawing.Point(405, 27)
        Me.ltWhat.Name = "ltWhat"
        Me.ltWhat.Size = New System.Drawing.Size(183, 33)
        Me.ltWhat.TabIndex = 62
        Me.ltWhat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ltWhat.UseMnemonic = False
        '
        'txtWhere
        '
        Me.txtWhere.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWhere.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtWhere.Location = New System.Drawing.Point(114, 62)
        Me.txtWhere.Name = "txtWhere"
        Me.txtWhere.Size = New System.Drawing.Size(285, 23)
        Me.txtWhere.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label4.Location = New System.Drawing.Point(10, 65)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(44, 15)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Wh&ere:"
        '
        'txtWhat
        '
        Me.txtWhat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWhat.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtWhat.Location = New System.Drawing.Point(114, 33)
        Me.txtWhat.Name = "txtWhat"
        Me.txtWhat.Size = New System.Drawing.Size(285, 23)
        Me.txtWhat.TabIndex = 4
        '
        'cmbDevice
        '
        Me.cmbDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDevice.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.cmbDevice.FormattingEnabled = True
        Me.cmbDevice.Location = New System.Drawing.Point(114, 91)
        Me.cmbDevice.Name = "cmbDevice"
        Me.cmbDevice.Size = New System.Drawing.Size(285, 23)
        Me.cmbDevice.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label3.Location = New System.Drawing.Point(10, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 15)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "W&hat:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.Label5.Location = New System.Drawing.Point(11, 94)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 15)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "S&ource:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 15)
        Me.Label2.TabIndex = 59
        '
        'ABResults
        '
        Me.ABResults.AllowDrop = True
        Me.ABResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ABResults.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ABResults.Location = New System.Drawing.Point(0, 215)
        Me.ABResults.Name = "ABResults"
        Me.ABResults.ShowAdd = False
        Me.ABResults.Size = New System.Drawing.Size(600, 153)
        Me.ABResults.TabIndex = 63
        '
        'frmAB
        '
        Me.AcceptButton = Me.btnSearch
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(600, 594)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(-1, 0)
        Me.MinimumSize = New System.Drawing.Size(520, 350)
        Me.Name = "frmAB"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Address Book"
        Me.bfClient.ResumeLayout(False)
        Me.bfClient.PerformLayout()
        Me.pnlAdvanced.ResumeLayout(False)
        Me.pnlAdvanced.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtWho As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents pnlAdvanced As UCClientUI.ctlConfigPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtWhat As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbDevice As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtWhere As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lnkCreate As System.Windows.Forms.LinkLabel
    Friend WithEvents ltSearch As System.Windows.Forms.Label
    Friend WithEvents ltWhere As Label
    Friend WithEvents ltWhat As Label
    Friend WithEvents ABResults As UCClientUI.Contacts3
End Class
