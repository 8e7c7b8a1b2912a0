''' <summary>
''' Shared helpers for the monitor and DPI of the main form, and the
''' browser cache.
''' </summary>
Public Module modCommon
    ''' <summary>
    ''' What the main form's DPI is measured against; set by frmMain.
    ''' </summary>
    Public glb_FormDpiRef As DpiReferenceForm = Nothing

    ''' <summary>
    ''' Removes a url from the browser (WinINet) cache.
    ''' </summary>
    Public Declare Function DeleteUrlCacheEntry Lib "wininet.dll" Alias "DeleteUrlCacheEntryA" (ByVal lpszUrlName As String) As Boolean

    Private Declare Function MonitorFromWindow Lib "User32.dll" (ByVal hwnd As IntPtr, ByVal dwFlags As Integer) As IntPtr
    Private Declare Function GetDpiForMonitor Lib "shcore.dll" (ByVal hmonitor As IntPtr, ByVal dpiType As Integer, ByRef dpiX As UInteger, ByRef dpiY As UInteger) As Integer
    Private Const MONITOR_DEFAULTTONEAREST As Integer = 2
    Private Const MDT_EFFECTIVE_DPI As Integer = 0

    ''' <summary>
    ''' DPI of the form held by glb_FormDpiRef (96 while there is none).
    ''' </summary>
    Public ReadOnly Property DpiCurrent As Single
        Get
            If glb_FormDpiRef Is Nothing Then Return 96
            Using oGraphics As Graphics = glb_FormDpiRef.Form.CreateGraphics()
                Return oGraphics.DpiX
            End Using
        End Get
    End Property

    ''' <summary>
    ''' Index of the screen that holds the form, -1 when none does.
    ''' </summary>
    Public Function GetMonitorFromForm(ByVal oRef As DpiReferenceForm) As Integer
        Dim oScreen As Screen = Screen.FromControl(oRef.Form)
        Return Array.IndexOf(Screen.AllScreens, oScreen)
    End Function

    ''' <summary>
    ''' DPI of the monitor holding the form (Windows 8.1 per-monitor DPI).
    ''' </summary>
    Public Function GetDpiAware(ByVal oRef As DpiReferenceForm) As Single
        Dim hMonitor As IntPtr = MonitorFromWindow(oRef.Form.Handle, MONITOR_DEFAULTTONEAREST)
        Dim uDpiX As UInteger = 0
        Dim uDpiY As UInteger = 0
        If GetDpiForMonitor(hMonitor, MDT_EFFECTIVE_DPI, uDpiX, uDpiY) <> 0 Then Return DpiCurrent
        Return uDpiX
    End Function

    ''' <summary>
    ''' Scales the form from snLastDpi to the DPI of glb_FormDpiRef's monitor,
    ''' and records that DPI in snLastDpi.
    ''' </summary>
    Public Sub ScaleForm(ByVal oForm As Form, ByRef snLastDpi As Single, ByVal bScaleFont As Boolean)
        Dim snNewDpi As Single = GetDpiAware(glb_FormDpiRef)
        Dim snFactor As Single = snNewDpi / snLastDpi
        oForm.Scale(New SizeF(snFactor, snFactor))
        If bScaleFont = True Then
            oForm.Font = New Font(oForm.Font.FontFamily, oForm.Font.Size * snFactor, oForm.Font.Style)
        End If
        snLastDpi = snNewDpi
    End Sub
End Module

''' <summary>
''' ExecWB command ids.
''' </summary>
Public Enum Exec
    OLECMDID_OPTICAL_ZOOM = 63
End Enum

''' <summary>
''' ExecWB execution options.
''' </summary>
Public Enum execOpt
    OLECMDEXECOPT_DONTPROMPTUSER = 2
End Enum
