''' <summary>
''' Drives the main form's key and wheel filters without real input. It builds messages with
''' Message.Create and passes them to pFilterKey or PreFilterMessage, where the return value says
''' whether the message would be swallowed.
''' </summary>
Public Class InputTests
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_MOUSEWHEEL As Integer = &H20A
    Private Const MK_CONTROL As Integer = &H8

    <Fact>
    Public Sub KeyboardFilter_SwallowsCtrlWithKeysOutsideTheList()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            Dim oHook As turboExecutive.KeyboardHook = CType(GetMember(oForm, "m_oKeyboardHook"), turboExecutive.KeyboardHook)
            ' Modifiers are passed in rather than read from Control.ModifierKeys, so keys
            ' physically held down cannot affect the result. lParam 0 makes the flags 0.
            Dim fnSwallowed = Function(eKey As Keys, eModifiers As Keys) oHook.pFilterKey(Message.Create(oForm.webMain.Handle, WM_KEYDOWN, New IntPtr(eKey), IntPtr.Zero), eModifiers)

            ' CTRL+A and CTRL+P are expected to be swallowed, and CTRL+C and CTRL+F5 let through.
            ' The same key with an extra modifier, or with none, is also let through.
            Assert.True(fnSwallowed(Keys.A, Keys.Control))
            Assert.True(fnSwallowed(Keys.P, Keys.Control))
            Assert.False(fnSwallowed(Keys.C, Keys.Control))
            Assert.False(fnSwallowed(Keys.F5, Keys.Control))
            Assert.False(fnSwallowed(Keys.A, Keys.Control Or Keys.Shift))
            Assert.False(fnSwallowed(Keys.A, Keys.Control Or Keys.Alt))
            Assert.False(fnSwallowed(Keys.A, Keys.None))
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub MouseHook_SwallowsCtrlWheelOverTheBrowserOnly()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            Dim oHook As turboExecutive.MouseHook = CType(GetMember(oForm, "m_oMouseWheelHook"), turboExecutive.MouseHook)
            Dim fnSwallowed = Function(hWnd As IntPtr, iKeys As Integer)
                                  ' The value 120 in the high word is a positive wheel delta. The
                                  ' low word carries MK_CONTROL or nothing.
                                  Return oHook.PreFilterMessage(Message.Create(hWnd, WM_MOUSEWHEEL, New IntPtr((120 << 16) Or iKeys), IntPtr.Zero))
                              End Function

            Assert.True(fnSwallowed(oForm.webMain.Handle, MK_CONTROL))
            Assert.False(fnSwallowed(oForm.webMain.Handle, 0))
            ' Over the label, a CTRL wheel turn is expected to pass, because the control holding
            ' that handle is not a WebBrowser.
            Assert.False(fnSwallowed(oForm.lblInfo.Handle, MK_CONTROL))
        Finally
            oForm.Close()
        End Try
    End Sub
End Class
