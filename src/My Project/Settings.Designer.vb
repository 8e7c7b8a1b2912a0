'------------------------------------------------------------------------------
' My.Settings: the window placement and the minimize hint, user scope.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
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
