''' <summary>
''' Filters this application's mouse-wheel messages: with CTRL held, a wheel
''' turn over a WebBrowser zooms its page one step and is swallowed.
''' </summary>
Public Class MouseHook
    Implements IMessageFilter

    Private Const WM_MOUSEWHEEL As Integer = &H20A
    Private Const MK_CONTROL As Integer = &H8
    Private Const ZOOM_STEP As Integer = 10

    Public Sub SetHook()
        Application.AddMessageFilter(Me)
    End Sub

    Public Sub Unhook()
        Application.RemoveMessageFilter(Me)
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        If m.Msg <> WM_MOUSEWHEEL Then Return False

        Dim iWParam As Long = m.WParam.ToInt64()
        If (iWParam And MK_CONTROL) = 0 Then Return False

        Dim oBrowser As WebBrowser = TryCast(Control.FromChildHandle(m.HWnd), WebBrowser)
        If oBrowser Is Nothing Then Return False

        ' The high word of wParam is the signed wheel delta.
        Dim iDelta As Short = CShort((iWParam >> 16) And &HFFFF)
        Try
            Dim oWeb As Object = oBrowser.ActiveXInstance
            If oWeb Is Nothing = False Then
                Dim oZoom As Object = Nothing
                oWeb.ExecWB(Exec.OLECMDID_OPTICAL_ZOOM, execOpt.OLECMDEXECOPT_DONTPROMPTUSER, Nothing, oZoom)
                oWeb.ExecWB(Exec.OLECMDID_OPTICAL_ZOOM, execOpt.OLECMDEXECOPT_DONTPROMPTUSER, CInt(oZoom) + Math.Sign(iDelta) * ZOOM_STEP, IntPtr.Zero)
            End If
        Catch
        End Try
        Return True
    End Function
End Class
