''' <summary>
''' Calls the page's notification entry on the browser's scripting object and checks where the text
''' lands. It may land in the toast, which is read back through frmMain's private _Toast field. It
''' may land in the window that toast opens. With the toast library moved away, it is expected in a
''' form whose caption is the whole text.
''' </summary>
Public Class NotificationTests
    ''' <summary>
    ''' The three parts are separated by vbNewLine and are expected to become Title, Line1 and Line2
    ''' in that order.
    ''' </summary>
    Private Const TEXT As String = "New event" & vbNewLine & "Delivered: 3" & vbNewLine & "Opened: 1"

    ''' <summary>
    ''' Windows are found by caption, and the toast window's caption is its Title.
    ''' </summary>
    Private Function FindOpenForm(ByVal sText As String) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Text = sText)
    End Function

    <Fact>
    Public Sub Notification_ReachesTheToastAsTitleAndTwoLines()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            oForm.webMain.ObjectForScripting.GetNotification(TEXT)
            Pump()
            Dim oToast As ToastNotificationDesktop.IToast = CType(GetMember(oForm, "_Toast"), ToastNotificationDesktop.IToast)
            Assert.Equal({"New event", "Delivered: 3", "Opened: 1"}, {oToast.Title, oToast.Line1, oToast.Line2})
            Assert.EndsWith("turbo_icon_72.png", oToast.Image)
            FindOpenForm("New event").Close()
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClickOnTheToast_RestoresTheWindow()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            oForm.WindowState = FormWindowState.Minimized
            Pump(500)
            oForm.webMain.ObjectForScripting.GetNotification(TEXT)
            Pump()
            ' OnClick is protected, so it is called through reflection. It raises the window's
            ' Click, which raises Activated and closes that window.
            CallMember(FindOpenForm("New event"), "OnClick", EventArgs.Empty)
            Pump(500)
            Assert.Equal(FormWindowState.Normal, oForm.WindowState)
            Assert.Null(FindOpenForm("New event"))
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTheToastDll_TheWholeTextGoesToTheBalloonTip()
        ' The form starts before the library is moved, so the fallback is expected to be chosen
        ' when the notification arrives. The file is moved back in Finally so that later tests
        ' still find it.
        Dim sDll As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ToastNotificationDesktop.dll")
        Dim oForm As turboExecutive.frmMain = StartMain()
        IO.File.Move(sDll, sDll & ".off")
        Try
            oForm.webMain.ObjectForScripting.GetNotification(TEXT)
            Pump()
            Assert.NotNull(FindOpenForm(TEXT))
        Finally
            IO.File.Move(sDll & ".off", sDll)
            oForm.Close()
        End Try
    End Sub
End Class
