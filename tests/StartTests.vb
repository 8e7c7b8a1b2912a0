Imports Microsoft.Win32

Public Class StartTests
    ''' <summary>
    ''' The first constant is the user settings section the program reads at start. The other two
    ''' are machine keys that this class rewrites.
    ''' </summary>
    Private Const REG_SECTION As String = "Software\turboExecutive\turboExecutive"
    Private Const REG_EMULATION As String = "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer\MAIN\FeatureControl\FEATURE_BROWSER_EMULATION"
    Private Const REG_IE As String = "SOFTWARE\Microsoft\Internet Explorer"

    <Fact>
    Public Sub Start_LoadsTheMonitorWithTheLanguageOnce()
        ' A stored Language is expected to appear as l=es on the first address loaded and then be
        ' deleted. The second start therefore loads the address without it.
        Registry.CurrentUser.CreateSubKey(REG_SECTION).SetValue("Language", "es")
        Dim oForm As turboExecutive.frmMain = Nothing
        Dim sOutput As String = CaptureOutput(Sub() oForm = StartMain())
        Try
            ' The cache-deletion line carries the address about to be loaded, which shows what the
            ' form will navigate to.
            Assert.Contains("DeleteUrlCacheEntry: https://app.example/monitor/?l=es", sOutput)
            Assert.Null(Registry.CurrentUser.OpenSubKey(REG_SECTION).GetValue("Language"))
            Assert.True(CBool(GetMember(oForm, "m_bLoaded")))
            Assert.IsType(Of turboExecutive.frmMain.ObjectForScripting)(oForm.webMain.ObjectForScripting)
        Finally
            oForm.Close()
        End Try

        sOutput = CaptureOutput(Sub() oForm = StartMain())
        oForm.Close()
        ' The line feed right after the slash shows that no language parameter follows this time.
        Assert.Contains("DeleteUrlCacheEntry: https://app.example/monitor/" & vbLf, sOutput)
    End Sub

    <Fact>
    Public Sub Start_WithoutIE11ModeOrIE11_ShowsTheMessageAndCloses()
        Try
            ' First the emulation value is removed, then only the IE version is lowered. Each case
            ' is expected to produce exactly one message box and a disposed form.
            Registry.LocalMachine.CreateSubKey(REG_EMULATION).DeleteValue("turboExecutive.exe", False)
            Dim oDialogs As List(Of Form) = AnswerDialogs(DialogResult.OK)
            Assert.True(StartMain().IsDisposed)
            Assert.Single(oDialogs)

            ' IEVersion prefers svcVersion and takes the part before the first dot, so this value
            ' gives 10.
            Seed("10.0.9200.16384")
            oDialogs = AnswerDialogs(DialogResult.OK)
            Assert.True(StartMain().IsDisposed)
            Assert.Single(oDialogs)
        Finally
            ' Finally reseeds both values so that tests running later start from the usual state.
            Seed("11.0.9600.20000")
        End Try
    End Sub

    ''' <summary>
    ''' What stubs/seed-registry.sh leaves, with the given IE version.
    ''' </summary>
    Private Sub Seed(ByVal sIEVersion As String)
        ' Writes the emulation value for the program's executable and the version that IEVersion
        ' reads.
        Registry.LocalMachine.CreateSubKey(REG_EMULATION).SetValue("turboExecutive.exe", 11001)
        Registry.LocalMachine.CreateSubKey(REG_IE).SetValue("svcVersion", sIEVersion)
    End Sub
End Class
