Namespace Global.ToastNotificationDesktop
    ''' <summary>
    ''' A desktop toast, as created from ToastNotificationDesktop.dll.
    ''' </summary>
    Public Interface IToast
        Property AppID As String
        Property Title As String
        Property Line1 As String
        Property Line2 As String
        Property Image As String
        Sub Show()
        Event Activated(ByVal sender As Object, ByVal args As Object)
    End Interface
End Namespace
