Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPresence
    Inherits AppBarForm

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
        Dim DataGridViewCellStyle1 As DataGridViewCellStyle = New DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPresence))
        Me.colPhoto = New System.Windows.Forms.DataGridViewImageColumn()
        Me.colPicture = New System.Windows.Forms.DataGridViewImageColumn()
        Me.PresenceList2 = New UCClientUI.PresenceList()
        Me.colTel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDirection = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUserState = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colContact = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMessage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PresenceList3 = New UCClientUI.PresenceList3()
        Me.OwnStatus = New UCClientUI.SessionStatus3()
        Me.bfLine2 = New System.Windows.Forms.Label()
        Me.bfLine1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'colPhoto
        '
        Me.colPhoto.DataPropertyName = "Photo"
        Me.colPhoto.HeaderText = "Photo"
        Me.colPhoto.Name = "colPhoto"
        Me.colPhoto.ReadOnly = True
        Me.colPhoto.Visible = False
        Me.colPhoto.Width = 40
        '
        'colPicture
        '
        Me.colPicture.DataPropertyName = "Picture"
        Me.colPicture.HeaderText = ""
        Me.colPicture.Name = "colPicture"
        Me.colPicture.ReadOnly = True
        Me.colPicture.Width = 32
        '
        'PresenceList2
        '
        Me.PresenceList2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PresenceList2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PresenceList2.Basic = False
        Me.PresenceList2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PresenceList2.ExtendedSupport = False
        Me.PresenceList2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.PresenceList2.Location = New System.Drawing.Point(0, 73)
        Me.PresenceList2.Margin = New System.Windows.Forms.Padding(0)
        Me.PresenceList2.Name = "PresenceList2"
        Me.PresenceList2.Size = New System.Drawing.Size(301, 270)
        Me.PresenceList2.TabIndex = 5
        '
        'colTel
        '
        Me.colTel.DataPropertyName = "CurrentTel"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colTel.DefaultCellStyle = DataGridViewCellStyle1
        Me.colTel.HeaderText = "Telephone"
        Me.colTel.Name = "colTel"
        Me.colTel.ReadOnly = True
        Me.colTel.Width = 80
        '
        'colName
        '
        Me.colName.DataPropertyName = "Name"
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        Me.colName.Width = 140
        '
        'colState
        '
        Me.colState.DataPropertyName = "State"
        Me.colState.HeaderText = "State"
        Me.colState.Name = "colState"
        Me.colState.ReadOnly = True
        Me.colState.Width = 60
        '
        'colDirection
        '
        Me.colDirection.DataPropertyName = "Direction"
        Me.colDirection.HeaderText = "Direction"
        Me.colDirection.Name = "colDirection"
        Me.colDirection.ReadOnly = True
        Me.colDirection.Width = 60
        '
        'colUserState
        '
        Me.colUserState.DataPropertyName = "UserState"
        Me.colUserState.HeaderText = "User state"
        Me.colUserState.Name = "colUserState"
        Me.colUserState.ReadOnly = True
        '
        'colContact
        '
        Me.colContact.DataPropertyName = "Contact"
        Me.colContact.HeaderText = "Contact"
        Me.colContact.Name = "colContact"
        Me.colContact.ReadOnly = True
        Me.colContact.Visible = False
        Me.colContact.Width = 140
        '
        'colMessage
        '
        Me.colMessage.DataPropertyName = "Message"
        Me.colMessage.HeaderText = "Message"
        Me.colMessage.Name = "colMessage"
        Me.colMessage.ReadOnly = True
        Me.colMessage.Width = 250
        '
        'PresenceList3
        '
        Me.PresenceList3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.PresenceList3.Basic = False
        Me.PresenceList3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PresenceList3.ExtendedSupport = False
        Me.PresenceList3.Location = New System.Drawing.Point(0, 73)
        Me.PresenceList3.Name = "PresenceList3"
        Me.PresenceList3.Size = New System.Drawing.Size(301, 270)
        Me.PresenceList3.TabIndex = 7
        '
        'OwnStatus
        '
        Me.OwnStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.OwnStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.OwnStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me.OwnStatus.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.OwnStatus.Location = New System.Drawing.Point(0, 1)
        Me.OwnStatus.Name = "OwnStatus"
        Me.OwnStatus.Size = New System.Drawing.Size(301, 71)
        Me.OwnStatus.TabIndex = 8
        '
        'bfLine2
        '
        Me.bfLine2.BackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(131, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bfLine2.Dock = System.Windows.Forms.DockStyle.Top
        Me.bfLine2.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bfLine2.Location = New System.Drawing.Point(0, 72)
        Me.bfLine2.Name = "bfLine2"
        Me.bfLine2.Size = New System.Drawing.Size(301, 1)
        Me.bfLine2.TabIndex = 9
        '
        'bfLine1
        '
        Me.bfLine1.BackColor = System.Drawing.Color.FromArgb(CType(CType(24, Byte), Integer), CType(CType(131, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.bfLine1.Dock = System.Windows.Forms.DockStyle.Top
        Me.bfLine1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.bfLine1.Location = New System.Drawing.Point(0, 0)
        Me.bfLine1.Name = "bfLine1"
        Me.bfLine1.Size = New System.Drawing.Size(301, 1)
        Me.bfLine1.TabIndex = 10
        '
        'frmPresence
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(301, 343)
        Me.Controls.Add(Me.PresenceList3)
        Me.Controls.Add(Me.PresenceList2)
        Me.Controls.Add(Me.bfLine2)
        Me.Controls.Add(Me.OwnStatus)
        Me.Controls.Add(Me.bfLine1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(200, 340)
        Me.Name = "frmPresence"
        Me.Text = "Presence"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents colPhoto As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colPicture As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents colTel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDirection As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUserState As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colContact As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMessage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PresenceList2 As UCClientUI.PresenceList
    Friend WithEvents PresenceList3 As UCClientUI.PresenceList3
    Friend WithEvents OwnStatus As UCClientUI.SessionStatus3
    Private WithEvents bfLine2 As System.Windows.Forms.Label
    Private WithEvents bfLine1 As System.Windows.Forms.Label
End Class
