Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Connect.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Contact16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Contact16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Phone3() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Phone3"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As String
            Get
                Return ResourceManager.GetString("Search")
            End Get
        End Property

    End Module

End Namespace
