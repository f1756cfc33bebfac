<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ctlRollover
    Inherits System.Windows.Forms.PictureBox

End Class
