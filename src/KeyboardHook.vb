''' <summary>
''' Filters this application's key-down messages before any control gets
''' them. A key whose KeyDown handler sets Handled is swallowed.
''' </summary>
Public Class KeyboardHook
    Implements IMessageFilter

    Public Event KeyDown(ByVal KeyCode As Keys, ByVal Flags As Integer, ByVal Alt As Boolean, ByVal Control As Boolean, ByVal Shift As Boolean, ByRef Handled As Boolean)

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_SYSKEYDOWN As Integer = &H104

    Public Sub SetHook()
        Application.AddMessageFilter(Me)
    End Sub

    Public Sub Unhook()
        Application.RemoveMessageFilter(Me)
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        Return pFilterKey(m, Control.ModifierKeys)
    End Function

    ''' <summary>
    ''' Raises KeyDown for a key-down message with the given modifier state;
    ''' True when the key is to be swallowed.
    ''' </summary>
    Friend Function pFilterKey(ByVal m As Message, ByVal eModifiers As Keys) As Boolean
        If m.Msg <> WM_KEYDOWN AndAlso m.Msg <> WM_SYSKEYDOWN Then Return False

        Dim bHandled As Boolean = False
        Dim eKey As Keys = CType(m.WParam.ToInt32(), Keys) And Keys.KeyCode
        ' The high word of lParam holds the key flags (scan code, extended, previous state).
        Dim iFlags As Integer = CInt((m.LParam.ToInt64() >> 16) And &HFFFF)
        RaiseEvent KeyDown(eKey, iFlags, (eModifiers And Keys.Alt) = Keys.Alt, (eModifiers And Keys.Control) = Keys.Control, (eModifiers And Keys.Shift) = Keys.Shift, bHandled)
        Return bHandled
    End Function
End Class
