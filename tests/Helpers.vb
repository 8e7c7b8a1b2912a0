Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts frmMain as the program does, reaches its private members, pumps its messages, answers
''' its dialogs and captures what it and the native stand-ins print.
''' </summary>
Module Helpers
    ''' <summary>
    ''' Both private and public instance members are searched, since the tests read frmMain's
    ''' private fields and call its handlers and the protected On* methods of its controls.
    ''' </summary>
    Private Const ANY_MEMBER As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>
    ''' The form is shown and its messages pumped before it is returned, so that work queued while
    ''' it opens has run. The caller owns the form and must close it.
    ''' </summary>
    Function StartMain() As turboExecutive.frmMain
        Dim oForm As New turboExecutive.frmMain
        oForm.Show()
        Pump()
        Return oForm
    End Function

    ''' <summary>
    ''' A field is tried first, then a property. A name that is neither makes GetProperty return
    ''' Nothing, and the call then throws NullReferenceException.
    ''' </summary>
    Function GetMember(ByVal oObject As Object, ByVal sName As String) As Object
        Dim oField As FieldInfo = oObject.GetType().GetField(sName, ANY_MEMBER)
        If oField IsNot Nothing Then Return oField.GetValue(oObject)
        Return oObject.GetType().GetProperty(sName, ANY_MEMBER).GetValue(oObject)
    End Function

    ''' <summary>
    ''' GetMethod throws AmbiguousMatchException when the name has overloads, so only names with a
    ''' single method can be called this way.
    ''' </summary>
    Function CallMember(ByVal oObject As Object, ByVal sName As String, ParamArray oArgs() As Object) As Object
        Return oObject.GetType().GetMethod(sName, ANY_MEMBER).Invoke(oObject, oArgs)
    End Function

    ''' <summary>
    ''' Runs this thread's message loop for at least iMilliseconds, so that timers, posted messages
    ''' and deferred handlers can fire. The 10 ms sleep keeps the loop from spinning.
    ''' </summary>
    Sub Pump(Optional ByVal iMilliseconds As Integer = 150)
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While oWatch.ElapsedMilliseconds < iMilliseconds
    End Sub

    ''' <summary>
    ''' Answers the next modal dialog with eAnswer; the returned list gets each answered dialog.
    ''' </summary>
    Function AnswerDialogs(ByVal eAnswer As DialogResult) As List(Of Form)
        Dim oAnswered As New List(Of Form)
        ' The timer ticks on the UI thread, so it keeps firing inside the modal loop that
        ' ShowDialog runs within the code under test.
        Dim oTimer As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        ' The Count check limits this to the first modal form
                                        ' found. Setting its DialogResult ends that ShowDialog
                                        ' with eAnswer.
                                        If oForm.Modal AndAlso oAnswered.Count = 0 Then
                                            oTimer.Stop()
                                            oAnswered.Add(oForm)
                                            oForm.DialogResult = eAnswer
                                        End If
                                    Next
                                End Sub
        Return oAnswered
    End Function

    <DllImport("libc")> Private Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function close(ByVal fd As Integer) As Integer
    End Function

    ''' <summary>
    ''' What oAction writes to Console.Out and, through the native stand-ins, to standard output.
    ''' </summary>
    Function CaptureOutput(ByVal oAction As Action) As String
        Dim sFile As String = IO.Path.GetTempFileName()
        Dim oWriter As New IO.StringWriter
        Dim oConsole As IO.TextWriter = Console.Out
        Using oFile As New IO.FileStream(sFile, IO.FileMode.Create)
            ' Descriptor 1 is copied so that the real standard output can be restored afterwards.
            ' Native code writes to descriptor 1 directly and never sees Console.SetOut, so both
            ' channels are redirected.
            Dim iSaved As Integer = dup(1)
            dup2(CInt(oFile.SafeFileHandle.DangerousGetHandle()), 1)
            Console.SetOut(oWriter)
            Try
                oAction()
            Finally
                ' Managed output is restored before descriptor 1 is, and both happen even when
                ' oAction throws.
                Console.SetOut(oConsole)
                dup2(iSaved, 1)
                close(iSaved)
            End Try
        End Using
        ' Managed text comes first and native text second, so the order in which the two were
        ' interleaved is lost.
        Dim sOutput As String = oWriter.ToString() & IO.File.ReadAllText(sFile)
        IO.File.Delete(sFile)
        Return sOutput
    End Function
End Module
