''' <summary>
''' Windows versions, oldest first.
''' </summary>
Public Enum WindowsVersions
    Older = 0
    Win8
    Win81
    Win10
End Enum

''' <summary>
''' Versions of the operating system and of Internet Explorer.
''' </summary>
Public Class OSVersionInfo
    ''' <summary>
    ''' The running Windows version; Older on any system that is not Windows NT.
    ''' </summary>
    Public Shared ReadOnly Property Version As WindowsVersions
        Get
            Dim oOS As OperatingSystem = Environment.OSVersion
            If oOS.Platform <> PlatformID.Win32NT Then Return WindowsVersions.Older
            If oOS.Version.Major >= 10 Then Return WindowsVersions.Win10
            If oOS.Version >= New Version(6, 3) Then Return WindowsVersions.Win81
            If oOS.Version >= New Version(6, 2) Then Return WindowsVersions.Win8
            Return WindowsVersions.Older
        End Get
    End Property

    ''' <summary>
    ''' Major version of the installed Internet Explorer, 0 when none is found.
    ''' </summary>
    Public Shared ReadOnly Property IEVersion As Integer
        Get
            Dim oVal As Object = Nothing
            Using oReg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Internet Explorer")
                If oReg Is Nothing Then Return 0
                oVal = oReg.GetValue("svcVersion", oReg.GetValue("Version"))
            End Using
            If oVal Is Nothing Then Return 0
            Return CInt(Val(CStr(oVal).Split("."c)(0)))
        End Get
    End Property
End Class
