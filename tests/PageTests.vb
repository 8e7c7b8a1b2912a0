''' <summary>
''' Raises the browser's events by hand through its protected On* methods and checks what the main
''' form does with them. It covers showing the page after a load, cancelling navigation, setting the
''' badge on taskbar and tray, and logging page errors. Captured output shows which targets reach
''' the shell and which overlays are set.
''' </summary>
Public Class PageTests
    ''' <summary>
    ''' Calling OnDocumentCompleted raises DocumentCompleted, so whatever handler frmMain attached
    ''' to it runs exactly as for a real load.
    ''' </summary>
    Private Sub RaiseDocumentCompleted(ByVal oForm As turboExecutive.frmMain)
        CallMember(oForm.webMain, "OnDocumentCompleted", New WebBrowserDocumentCompletedEventArgs(New Uri("https://app.example/monitor/")))
    End Sub

    ''' <summary>
    ''' Returns Cancel as the form's Navigating handler left it. True means the browser would not
    ''' follow the target.
    ''' </summary>
    Private Function Navigate(ByVal oForm As turboExecutive.frmMain, ByVal sUrl As String) As Boolean
        Dim oArgs As New WebBrowserNavigatingEventArgs(New Uri(sUrl), String.Empty)
        CallMember(oForm.webMain, "OnNavigating", oArgs)
        Return oArgs.Cancel
    End Function

    <Fact>
    Public Sub DocumentCompleted_ShowsTheBrowserAndSchedulesTheUpdateCheck()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            oForm.webMain.Visible = False
            RaiseDocumentCompleted(oForm)
            Assert.True(oForm.webMain.Visible)
            Assert.False(oForm.lblInfo.Visible)
            Assert.True(CType(GetMember(oForm, "m_tmrUpdates"), Timer).Enabled)
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Navigation_IsLockedAfterTheFirstLoad_AndOnlyOutsideLinksReachTheShell()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            ' Before the first completed load, navigation inside the site is expected to go
            ' through.
            Assert.False(Navigate(oForm, "https://app.example/monitor/login"))
            RaiseDocumentCompleted(oForm)

            Dim oCancelled As New List(Of Boolean)
            Dim sOutput As String = CaptureOutput(Sub()
                                                      For Each sUrl As String In {"https://app.example/monitor/events", "http://www.example.org/help",
                                                                                  "mailto:support@example.org", "javascript:void(0)"}
                                                          oCancelled.Add(Navigate(oForm, sUrl))
                                                      Next
                                                  End Sub)
            ' After the first load every target is cancelled. Only the web link and the mail link
            ' should reach the shell, in that order. The site's own page and the script target
            ' should print nothing.
            Assert.All(oCancelled, Sub(b) Assert.True(b))
            Assert.Equal("ShellExecute: open http://www.example.org/help" & vbLf & "ShellExecute: open mailto:support@example.org" & vbLf, sOutput)
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Badge_ShowsTheSumOnTaskbarAndTray_AndGoesOffToZero()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            Dim oPage As turboExecutive.frmMain.ObjectForScripting = CType(oForm.webMain.ObjectForScripting, turboExecutive.frmMain.ObjectForScripting)
            Dim fnCount = Function() CInt(GetMember(oForm, "m_iBadgeLastOverlayCount"))
            Dim oPlainIcon As Icon = oForm.nicMain.Icon

            ' The five counts add up to 7 (1 + 2 + 0 + 0 + 4), which is expected as the last
            ' overlay count, with a new tray icon object.
            Dim sOutput As String = CaptureOutput(Sub() oPage.BackgroundCheck(1, 2, 0, 0, 4))
            Assert.Equal(7, fnCount())
            Assert.StartsWith("TaskbarManager: overlay set", sOutput)
            Assert.NotSame(oPlainIcon, oForm.nicMain.Icon)

            sOutput = CaptureOutput(Sub() oPage.ResetBadgeCount())
            Assert.Equal(0, fnCount())
            Assert.StartsWith("TaskbarManager: overlay cleared", sOutput)
            ' After the reset, the tray icon is checked by one pixel rather than by reference,
            ' expecting white at (10, 10).
            Assert.Equal(Color.White.ToArgb(), oForm.nicMain.Icon.ToBitmap().GetPixel(10, 10).ToArgb())

            ' Starting from a count of 2, each BadgeOff(1) takes one off. The overlay is expected
            ' to be cleared only when the count reaches 0.
            CaptureOutput(Sub() oPage.BackgroundCheck(0, 0, 0, 0, 2))
            oPage.BadgeOff(1)
            Assert.Equal(1, fnCount())
            sOutput = CaptureOutput(Sub() oPage.BadgeOff(1))
            Assert.Equal(0, fnCount())
            Assert.StartsWith("TaskbarManager: overlay cleared", sOutput)
        Finally
            oForm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LogError_WritesThePageErrorToTheApplicationLog()
        Dim oForm As turboExecutive.frmMain = StartMain()
        Try
            oForm.webMain.ObjectForScripting.LogError("monitor.js: events is undefined")
            Dim oLog = turboExecutive.My.Application.Log.DefaultFileLogWriter
            oLog.Flush()
            ' The log writer separates fields with tabs, and the pattern expects "Error", then a
            ' numeric id, then the page's message.
            Assert.Matches("\tError\t\d+\tmonitor.js: events is undefined", IO.File.ReadAllText(oLog.FullLogFileName))
        Finally
            oForm.Close()
        End Try
    End Sub
End Class
