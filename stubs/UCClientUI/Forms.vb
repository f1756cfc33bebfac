' Stand-in for the maker's UCClientUI library: the base forms of the program's windows.
Namespace UCClientUI

    ''' <summary>A form whose content lies on the panel bfClient.</summary>
    Public Class BaseForm
        Inherits Forms.DockableForm

        Protected Friend WithEvents bfClient As New Panel With {.Name = "bfClient", .Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(bfClient)
        End Sub
    End Class

End Namespace

Namespace UCClientUI.Forms

    ''' <summary>A form that docks to the screen's edge when it is maximised.</summary>
    Public Class DockableForm
        Inherits Form

        Public Property DockOnMaximize As Boolean

        Public WriteOnly Property FormIcon As Bitmap
            Set(value As Bitmap)
                Icon = Icon.FromHandle(value.GetHicon())
            End Set
        End Property
    End Class

End Namespace
