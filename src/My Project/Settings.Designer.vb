Namespace My

    ' The window places that basConnect.RestoreLocation and SaveLocation keep between runs.
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property LocationAB() As Global.System.Drawing.Point
            Get
                Return CType(Me("LocationAB"), Global.System.Drawing.Point)
            End Get
            Set(value As Global.System.Drawing.Point)
                Me("LocationAB") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property LocationHistory() As Global.System.Drawing.Point
            Get
                Return CType(Me("LocationHistory"), Global.System.Drawing.Point)
            End Get
            Set(value As Global.System.Drawing.Point)
                Me("LocationHistory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property LocationPresence() As Global.System.Drawing.Point
            Get
                Return CType(Me("LocationPresence"), Global.System.Drawing.Point)
            End Get
            Set(value As Global.System.Drawing.Point)
                Me("LocationPresence") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property LocationPhone() As Global.System.Drawing.Point
            Get
                Return CType(Me("LocationPhone"), Global.System.Drawing.Point)
            End Get
            Set(value As Global.System.Drawing.Point)
                Me("LocationPhone") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property SizeAB() As Global.System.Drawing.Size
            Get
                Return CType(Me("SizeAB"), Global.System.Drawing.Size)
            End Get
            Set(value As Global.System.Drawing.Size)
                Me("SizeAB") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property SizeHistory() As Global.System.Drawing.Size
            Get
                Return CType(Me("SizeHistory"), Global.System.Drawing.Size)
            End Get
            Set(value As Global.System.Drawing.Size)
                Me("SizeHistory") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("-1, -1")>
        Public Property SizePresence() As Global.System.Drawing.Size
            Get
                Return CType(Me("SizePresence"), Global.System.Drawing.Size)
            End Get
            Set(value As Global.System.Drawing.Size)
                Me("SizePresence") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Connect.My.MySettings
            Get
                Return Global.Connect.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
