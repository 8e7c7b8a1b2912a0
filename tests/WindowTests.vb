''' <summary>
''' Checks the main window's own state: placement saved in settings and restored, the hint shown on
''' the first minimize, and the tray menu. Settings are written before StartMain so that the form
''' finds them when it starts.
''' </summary>
Public Class WindowTests
    <Fact>
    Public Sub Placement_IsRestoredOnlyOnTheSameScreen_AndSavedOnMove()
        Dim oSaved As New Rectangle(60, 40, 440, 500)
        turboExecutive.My.Settings.AppCoor = oSaved
        ' ScreenCoor holds the bounds of the screen containing the saved point. Matching bounds
        ' are expected to let the saved placement be restored exactly.
        turboExecutive.My.Settings.ScreenCoor = Screen.GetBounds(oSaved.Location)
        Dim oForm As turboExecutive.frmMain = StartMain()
        Assert.Equal(oSaved, oForm.Bounds)

        ' Moving the form is expected to write its new bounds back to AppCoor once messages have
        ' been pumped.
        oForm.Location = New Point(80, 30)
        Pump()
        Assert.Equal(oForm.Bounds, turboExecutive.My.Settings.AppCoor)
        oForm.Close()

        turboExecutive.My.Settings.AppCoor = oSaved
        ' A screen rectangle that differs from the current screen's bounds is expected to make the
        ' form ignore the saved placement.
        turboExecutive.My.Settings.ScreenCoor = New Rectangle(0, 0, 640, 480)
        oForm = StartMain()
        Assert.NotEqual(oSaved.Location, oForm.Location)
        oForm.Close()
    End Sub

    <Fact>
    Public Sub MinimizeHint_IsShownOnTheFirstMinimizeOnly()
        ' False marks the hint as not yet shown. The first minimize is expected to show it and set
        ' the flag to True.
        turboExecutive.My.Settings.MinimizedShow = False
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            oForm.WindowState = FormWindowState.Minimized
            Pump()
            Dim oToast As ToastNotificationDesktop.IToast = CType(GetMember(oForm, "_Toast"), ToastNotificationDesktop.IToast)
            Assert.Equal("Click this icon to restore the turboExecutive app.", oToast.Title)
            Assert.True(turboExecutive.My.Settings.MinimizedShow)

            oForm.WindowState = FormWindowState.Normal
            Pump()
            oForm.WindowState = FormWindowState.Minimized
            Pump()
            ' Getting the same toast object after the second minimize shows that no new toast was
            ' created.
            Assert.Same(oToast, GetMember(oForm, "_Toast"))
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TrayIcon_RightClickBuildsTheMenu_AndQuitCloses()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            ' The MouseUp handler is called directly with the right button, and it is expected to
            ' build the menu's items.
            CallMember(oForm, "nicMain_MouseUp", oForm.nicMain, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            Dim oItems As String() = oForm.cmsSysTray.Items.Cast(Of ToolStripItem).Select(Function(o) o.Text).ToArray()
            Assert.Equal({"Hide turboExecutive", "", "Quit turboExecutive"}, oItems)

            ' Item 2 is the quit entry after the separator, whose text is empty. Clicking it is
            ' expected to close and dispose the form.
            oForm.cmsSysTray.Items(2).PerformClick()
            Assert.True(oForm.IsDisposed)
        Finally
            oForm.Close()
        End Try
    End Sub
End Class
