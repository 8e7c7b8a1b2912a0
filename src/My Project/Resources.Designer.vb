'------------------------------------------------------------------------------
' My.Resources: the program's icons, from Resources.resx.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("turboExecutive.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property turbo_icon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("turbo_icon"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property turbo_icon_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("turbo_icon_16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property turbo_icon_72() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("turbo_icon_72"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
