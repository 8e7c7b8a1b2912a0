'------------------------------------------------------------------------------
' My.Settings: the window placement and the minimize hint, user scope.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0, 0, 0")> _
        Public Property AppCoor() As Global.System.Drawing.Rectangle
            Get
                Return CType(Me("AppCoor"), Global.System.Drawing.Rectangle)
            End Get
            Set(value As Global.System.Drawing.Rectangle)
                Me("AppCoor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("0, 0, 0, 0")> _
        Public Property ScreenCoor() As Global.System.Drawing.Rectangle
            Get
                Return CType(Me("ScreenCoor"), Global.System.Drawing.Rectangle)
            End Get
            Set(value As Global.System.Drawing.Rectangle)
                Me("ScreenCoor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property MinimizedShow() As Boolean
            Get
                Return CType(Me("MinimizedShow"), Boolean)
            End Get
            Set(value As Boolean)
                Me("MinimizedShow") = value
            End Set
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.turboExecutive.My.MySettings
            Get
                Return Global.turboExecutive.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
