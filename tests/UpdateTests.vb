''' <summary>
''' Runs the form's update-check worker body synchronously through reflection against a version file
''' read from the stubs folder, and checks its result. It also feeds a newer version to the
''' completion handler and answers its question with Yes.
''' </summary>
Public Class UpdateTests
    Private Function CheckServer(ByVal sVersion As String) As Object
        ' The file is reached four levels above the output folder. Its contents are saved first
        ' and written back in Finally, whatever the test wrote.
        Dim sFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "app.example", "downloads", "win_version.txt")
        Dim sServed As String = IO.File.ReadAllText(sFile)
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            ' Passing Nothing checks against the version currently served, without changing the
            ' file.
            If sVersion IsNot Nothing Then IO.File.WriteAllText(sFile, sVersion)
            Dim oArgs As New System.ComponentModel.DoWorkEventArgs(Nothing)
            CallMember(oForm, "bgwUpdates_DoWork", oForm.bgwUpdates, oArgs)
            Return oArgs.Result
        Finally
            IO.File.WriteAllText(sFile, sServed)
            oForm.Close()
        End Try
    End Function

    <Fact>
    Public Sub UpdateCheck_ReturnsOnlyANewerFourPartVersion()
        ' The served file is expected to yield 1.0.1.0. An older version, or one with three parts,
        ' is expected to yield Nothing.
        Assert.Equal("1.0.1.0", CheckServer(Nothing))
        Assert.Null(CheckServer("0.9.9.9"))
        Assert.Null(CheckServer("2.0.0"))
    End Sub

    <Fact>
    Public Sub NewerVersion_AskedAndYes_OpensTheUpgradePage()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            Dim oDialogs As List(Of Form) = AnswerDialogs(DialogResult.Yes)
            ' With the question answered Yes, the test expects exactly one shell open of the
            ' upgrade page with the os and language parameters.
            Dim sOutput As String = CaptureOutput(Sub() CallMember(oForm, "bgwUpdates_RunWorkerCompleted", oForm.bgwUpdates,
                                                                   New System.ComponentModel.RunWorkerCompletedEventArgs("1.0.1.0", Nothing, False)))
            Assert.Single(oDialogs)
            Assert.Equal("ShellExecute: open https://app.example/monitor_extras/urlredirect/upgrade.php?os=win&l=en" & vbLf, sOutput)
        Finally
            oForm.Close()
        End Try
    End Sub
End Class
