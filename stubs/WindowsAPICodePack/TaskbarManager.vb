' Stand-in for the Windows API Code Pack's TaskbarManager (the Windows taskbar).
' It sets no overlay: it writes one line to standard output telling what the
' taskbar would show.
Namespace Microsoft.WindowsAPICodePack.Taskbar
    Public Class TaskbarManager
        Private Shared ReadOnly m_oInstance As New TaskbarManager

        Public Shared ReadOnly Property Instance As TaskbarManager
            Get
                Return m_oInstance
            End Get
        End Property

        Public Sub SetOverlayIcon(ByVal windowHandle As IntPtr, ByVal icon As System.Drawing.Icon, ByVal accessibilityText As String)
            If icon Is Nothing Then
                Console.WriteLine("TaskbarManager: overlay cleared on window " & windowHandle.ToString())
            Else
                Console.WriteLine("TaskbarManager: overlay set on window " & windowHandle.ToString() & " (" & icon.Width & "x" & icon.Height & ")")
            End If
        End Sub
    End Class
End Namespace
