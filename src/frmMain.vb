' Hosts a web page in a WebBrowser control and acts as its desktop shell. On load it checks a
' browser emulation registry value, navigates to the monitor page and installs keyboard and mouse
' hooks. Once the first document completes, it blocks further navigation inside the control and
' hands external links to the shell. Page script calls back through the nested ObjectForScripting
' class to raise toast or balloon notifications and to set a badge count, which is drawn as a
' taskbar overlay and a tray icon. A timer and a background worker fetch a version file and offer
' an update, while window bounds and DPI changes are tracked through settings.
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports ToastNotificationDesktop
Imports Microsoft.WindowsAPICodePack.Taskbar

Public Class frmMain

#Region " Declarations "
    ''' <summary>
    ''' Object provided to the web control to allow
    ''' scripted Javascript events to call .Net events.
    ''' </summary>
    Private m_objBrowserNotifications As New ObjectForScripting(Me)
    ''' <summary>
    ''' Set only at the end of frmMain_Load. Until then pStoreLocation ignores move and resize
    ''' events, so restoring the saved bounds during load doesn't write back over the settings.
    ''' </summary>
    Private m_bLoaded As Boolean = False
    ''' <summary>
    ''' Prefix that marks in-app navigation; webMain_Navigating hands only URLs that don't start
    ''' with it to the shell.
    ''' </summary>
    Private Const URL_MONITOR As String = "https://app.example/monitor/"
    Private Const URL_DOWNLOADS As String = "https://app.example/downloads/"
    Private Const URL_EXTRAS As String = "https://app.example/monitor_extras/"

    ''' <summary>
    ''' Flag for when the webbrowser has
    ''' finished loading.
    ''' </summary>
    Private m_bDocComplete As Boolean = False

    ''' <summary>
    ''' Reference object to handle keyboard events.
    ''' </summary>
    Private WithEvents m_oKeyboardHook As New KeyboardHook

    ''' <summary>
    ''' This object allows to zoom in & out with the
    ''' mouse scroll wheel & the CTRL key pressed.
    ''' </summary>
    Private m_oMouseWheelHook As New MouseHook

    ''' <summary>
    ''' Regardind downloads:
    '''   The ShellExecute function performs an operation on a specified file.
    ''' </summary>
    ''' <param name="hwnd"></param>
    ''' <param name="lpOperation"></param>
    ''' <param name="lpFile"></param>
    ''' <param name="lpParameters"></param>
    ''' <param name="lpDirectory"></param>
    ''' <param name="nShowCmd"></param>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    ''' <summary>
    ''' nShowCmd value passed to ShellExecute so the opened target is shown normally.
    ''' </summary>
    Private Const SW_SHOW As Integer = 5


    ''' <summary>
    ''' True between ResizeBegin and ResizeEnd, so frmMain_Resize skips its minimize/restore
    ''' handling while the user drags a border.
    ''' </summary>
    Private m_bMouseResize As Boolean = False


    ''' <summary>
    ''' Machine-wide key holding per-executable browser emulation values; the value name is the
    ''' assembly name plus ".exe" and its data is REG_IEVER.
    ''' </summary>
    Private Const REG_KEY As String = "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer\MAIN\FeatureControl\FEATURE_BROWSER_EMULATION"
    Private Const REG_IEVER As Integer = 11001

    ''' <summary>
    ''' Per-user subkey used by RegLoad, RegSave and RegDelete, built from the assembly's company
    ''' name and title.
    ''' </summary>
    Private m_sRegSection As String = "Software\" & My.Application.Info.CompanyName & "\" & My.Application.Info.Title
    ''' <summary>
    ''' Index of the monitor the form was last seen on; -1 means unknown, so the next move always
    ''' re-checks the DPI.
    ''' </summary>
    Private m_iCurrentMonitor As Integer = -1
    ''' <summary>
    ''' DPI baseline compared against the DPI read in frmMain_Move and WndProc, and passed to
    ''' ScaleForm.
    ''' </summary>
    Private m_snLastDpi As Single = 96
    Private m_snDpiCurrent As Single = 0

    ''' <summary>
    ''' Used by RestoreMain to bring the restored window in front of others; the handle is passed as
    ''' a 32-bit integer.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("User32.dll", EntryPoint:="SetForegroundWindow")>
    Private Shared Function SetForegroundWindow(ByVal hWnd As Integer) As Int32
    End Function
#End Region

#Region " General "
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Hooks set in frmMain_Load are removed here so they don't outlive the form.
        m_oKeyboardHook.Unhook()
        m_oMouseWheelHook.Unhook()
    End Sub

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        lblInfo.Text = "Loading, please wait..."

        ' The registry check runs first: if the emulation value can't be read or written, the form
        ' closes before navigating or setting any hook.
        If RegSaveIECompatibilityMode = False Then
            MsgBox("Unable to set IE compatibility mode." & vbNewLine & "Please run this program once with administrative privileges.", MsgBoxStyle.Exclamation)
            Me.Close()
            Exit Sub
        ElseIf OSVersionInfo.IEVersion < 11 Then
            MsgBox("This app requires Microsoft Internet Explorer 11.", MsgBoxStyle.Exclamation)
            Me.Close()
            Exit Sub
        End If

        Dim sLang As String
        Dim sUrl As String

        ' Default url.
        sUrl = URL_MONITOR
        ' A Language value left in the registry is used once. It is appended as the l query
        ' parameter (for example "de" adds "?l=de"), then deleted, so later starts use the plain
        ' URL.
        sLang = RegLoad("Language", String.Empty)
        If sLang = String.Empty Then
            ' If no param in registry.
        Else
            ' If used, pass custom lang param.
            If sLang <> String.Empty Then sUrl &= "?l=" & sLang

            ' Delete registry.
            RegDelete("Language")
        End If

        '
        ' Erase cache:
        '
        DeleteUrlCacheEntry(sUrl)

        ' Navigation starts while m_bDocComplete is still False, so webMain_Navigating lets this
        ' first load through.
        webMain.Navigate(sUrl)

        ' Set mouse and keyboard hooks
        m_oKeyboardHook.SetHook()
        m_oMouseWheelHook.SetHook()

        ' Set script provider:
        ' A reference to the object that allows this page
        ' to call navigation script code.
        webMain.ObjectForScripting = m_objBrowserNotifications

        ' Global DPI reference, replaced later in frmMain_Move and WndProc when the DPI changes.
        glb_FormDpiRef = New DpiReferenceForm(Me)

        ' Restore window size & last location
        Try
            Dim oBounds As New Rectangle
            Dim oScreen As New Rectangle

            ' Saved bounds are applied only when the saved screen bounds equal the bounds of the
            ' screen that now contains the saved location. If the monitor layout changed, the form
            ' keeps its designer start position; any settings error is swallowed.
            oBounds = My.Settings.AppCoor
            If oBounds.IsEmpty = False Then
                oScreen = My.Settings.ScreenCoor
                If oScreen.IsEmpty = False Then
                    If oScreen.Equals(Screen.GetBounds(oBounds.Location)) Then
                        Me.StartPosition = FormStartPosition.Manual
                        Me.Bounds = oBounds
                    End If
                End If
            End If
        Catch
        End Try

        ' From here on, move and resize events are saved by pStoreLocation.
        m_bLoaded = True
    End Sub
#End Region

#Region " Web browser "
    Private Sub webMain_DocumentCompleted(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles webMain.DocumentCompleted
        ' Zoom is reapplied after every completed document; pSetZoom scales 75 by the current DPI.
        pSetZoom(75)

        webMain.Visible = True
        lblInfo.Visible = False

        ' Starts the five-second delay before the update check. m_bDocComplete is set just after,
        ' so the first DocumentCompleted both reveals the control and switches navigation blocking
        ' on.
        pCheckUpdates()
        m_bDocComplete = True
    End Sub

    ''' <summary>
    ''' Filters keystrokes seen by the global keyboard hook. CTRL alone with any key other than C,
    ''' Insert, F5, R, V or X is blocked by setting Handled. Keys without CTRL, and CTRL together
    ''' with Alt or Shift, pass through untouched. For example CTRL+P sets bOk to False and is
    ''' swallowed, while CTRL+SHIFT+P is never checked; any error leaves Handled as it was.
    ''' </summary>
    Private Sub m_oKeyboardHook_KeyDown(ByVal KeyCode As System.Windows.Forms.Keys, ByVal Flags As Integer, ByVal Alt As Boolean, ByVal Control As Boolean, ByVal Shift As Boolean, ByRef Handled As Boolean) Handles m_oKeyboardHook.KeyDown
        Try
            Dim bOk As Boolean = True

            If Control = True Then
                ' CTRL key pressed
                If Alt = False Then
                    If Shift = False Then
                        ' Only CTRL
                        Select Case KeyCode
                            Case Windows.Forms.Keys.C, Windows.Forms.Keys.Insert, _
                                    Windows.Forms.Keys.F5, Windows.Forms.Keys.R, _
                                    Windows.Forms.Keys.V, Windows.Forms.Keys.X

                                ' Allow these key combinations
                                ' CTRL-C (or CTRL-INS)
                                ' CTRL-F5 (or CTRL-R) for refresh
                                ' CTRL-V
                                ' CTRL-X

                            Case Else
                                bOk = False
                        End Select
                    End If
                End If
            End If


            If bOk = False Then
                Handled = True
                Return
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Once the first document has loaded, every navigation inside the control is cancelled, so the
    ''' loaded page stays put. Targets that don't start with URL_MONITOR and pass pIsShellUrl are
    ''' opened through ShellExecute instead. Cancelled URLs under URL_MONITOR go nowhere, and before
    ''' the first DocumentCompleted all navigation proceeds.
    ''' </summary>
    Private Sub webMain_Navigating(sender As Object, e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles webMain.Navigating
        Try
            If m_bDocComplete = True Then
                ' Any url navigation should be cancelled
                ' because the program has to work as a static site:

                ' Cancel event
                e.Cancel = True


                Dim sUrl As String = e.Url.ToString()
                If sUrl.StartsWith(URL_MONITOR) = False Then
                    ' EXTERNAL URLs ONLY:

                    ' Opens a url in a web browser
                    ' or allows to download a file.
                    If pIsShellUrl(e.Url) = True Then
                        ShellExecute(0, "open", e.Url.AbsoluteUri, String.Empty, String.Empty, SW_SHOW)
                    End If
                End If
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Accepts only absolute http, https and mailto URIs. Null, relative, file or script URIs
    ''' return False and are simply dropped after the cancel.
    ''' </summary>
    Private Function pIsShellUrl(ByVal oUrl As Uri) As Boolean
        If oUrl Is Nothing OrElse oUrl.IsAbsoluteUri = False Then Return False
        Return oUrl.Scheme = Uri.UriSchemeHttp OrElse
               oUrl.Scheme = Uri.UriSchemeHttps OrElse
               oUrl.Scheme = Uri.UriSchemeMailto
    End Function

    ''' <summary>
    ''' Asks the page's GetLocalizedString function for a translation; if the document or function
    ''' isn't available, the English text is returned as passed.
    ''' </summary>
    Private Function pGetString(ByVal sEnglishText As String) As String
        Dim sTranslation As String = sEnglishText
        Try
            Dim oParams(0) As Object
            oParams(0) = sEnglishText
            sTranslation = webMain.Document.InvokeScript("GetLocalizedString", oParams)
        Catch
        End Try
        Return sTranslation
    End Function

    ''' <summary>
    ''' Reads a value through the page's GetLocalStorage script function. Null, DBNull or a value
    ''' equal to Nothing under VB comparison (such as an empty string) yields DefaultVal, as does
    ''' any script error.
    ''' </summary>
    Private Function pGetStorage(ByVal sPropName As String, ByVal DefaultVal As Object) As Object
        Dim oVal As Object = Nothing
        Try
            Dim oParams(0) As Object
            oParams(0) = sPropName
            oVal = webMain.Document.InvokeScript("GetLocalStorage", oParams)
            If IsDBNull(oVal) OrElse oVal = Nothing Then
                oVal = DefaultVal
            End If
        Catch ex As Exception
            oVal = DefaultVal
        End Try
        Return oVal
    End Function
    ''' <summary>
    ''' Writes through the page's SetLocalStorage script function; failures are ignored, so a value
    ''' may silently not persist.
    ''' </summary>
    Private Sub pSetStorage(ByVal sPropName As String, ByVal oVal As Object)
        Try
            Dim oParams(1) As Object
            oParams(0) = sPropName
            oParams(1) = oVal
            webMain.Document.InvokeScript("SetLocalStorage", oParams)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Resize main form "

    ''' <summary>
    ''' When minimized, shows a hint only the first time (MinimizedShow setting), worded by Windows
    ''' version. Any other state change goes through RestoreMain, which sets the state to Normal and
    ''' shows the taskbar entry.
    ''' </summary>
    Private Sub frmMain_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            If m_bMouseResize = True Then Exit Sub

            If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then
                If My.Settings.MinimizedShow = False Then
                    If OSVersionInfo.Version >= WindowsVersions.Win8 Then
                        DisplayNotification(pGetString("Click the icon in the notification area to restore the turboExecutive app."), ToolTipIcon.Info)
                    Else
                        DisplayNotification(pGetString("Click this icon to restore the turboExecutive app."), ToolTipIcon.Info)
                    End If
                    ' The setting makes the hint appear once per settings store, not once per
                    ' minimize.
                    My.Settings.MinimizedShow = True
                End If
            Else
                RestoreMain()
            End If
        Catch
        End Try
    End Sub

    Private Sub frmMain_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin
        m_bMouseResize = True
    End Sub
    Private Sub frmMain_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        m_bMouseResize = False
        ' Size is stored once when the drag ends rather than on each Resize event.
        pStoreLocation()
    End Sub
    Private Sub frmMain_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        pStoreLocation()
    End Sub

    ''' <summary>
    ''' Saves the bounds and the containing screen's bounds to settings, which frmMain_Load compares
    ''' on the next start. Minimized bounds are skipped since they don't describe the normal window.
    ''' </summary>
    Private Sub pStoreLocation()
        If m_bLoaded = False Then Exit Sub

        If Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
            My.Settings.AppCoor = Me.Bounds
            My.Settings.ScreenCoor = Screen.GetBounds(Me.Location)
        End If
    End Sub

#End Region

#Region " Sys tray icon "
    ''' <summary>
    ''' A left click toggles: a normal window is minimized, its taskbar overlay cleared and its
    ''' taskbar button hidden, and any other state is restored. A right click rebuilds the tray menu
    ''' each time, so the Show/Hide item matches the current state and labels come from the page's
    ''' translations.
    ''' </summary>
    Private Sub nicMain_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles nicMain.MouseUp
        Try
            Select Case e.Button
                Case Windows.Forms.MouseButtons.Left
                    If Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
                        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
                        ' The overlay is cleared only when one is showing; tmrRestoreOverlay puts
                        ' it back after RestoreMain.
                        If m_iBadgeLastOverlayCount > 0 Then
                            m_oTkb.SetOverlayIcon(Me.Handle, Nothing, String.Empty)
                        End If
                        Me.ShowInTaskbar = False
                    Else
                        RestoreMain()
                    End If

                Case Windows.Forms.MouseButtons.Right
                    With cmsSysTray
                        .Items.Clear()
                        If Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
                            .Items.Add(pGetString("Hide turboExecutive"), My.Resources.turbo_icon_72, AddressOf pSysTrayMenuHide)
                        Else
                            .Items.Add(pGetString("Show turboExecutive"), My.Resources.turbo_icon_72, AddressOf pSysTrayMenuShow)
                        End If
                        .Items.Add("-")
                        .Items.Add(pGetString("Quit turboExecutive"), Nothing, AddressOf pSysTrayMenuQuit)
                        .Show(Windows.Forms.Cursor.Position)
                    End With
            End Select
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Also reached from toast activation and the tray menu. The badge overlay isn't redrawn here;
    ''' enabling tmrRestoreOverlay reapplies it on the timer's next tick.
    ''' </summary>
    Public Sub RestoreMain()
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.ShowInTaskbar = True
        tmrRestoreOverlay.Enabled = True
        Me.BringToFront()
        SetForegroundWindow(Me.Handle.ToInt32)
    End Sub

    Private Sub pSysTrayMenuShow()
        RestoreMain()
    End Sub
    Private Sub pSysTrayMenuHide()
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
    End Sub
    Private Sub pSysTrayMenuQuit()
        Me.Close()
    End Sub

#End Region

#Region " Win8 Notifications "
    ''' <summary>
    ''' In this demo, in windows 8 (or higher),
    ''' do not show the traditional notifications
    ''' running in the task bar.
    ''' </summary>
    Friend Sub DisplayNotification(ByVal sText As String, ByVal eIcon As ToolTipIcon)
        Try
            ' Text is split on vbNewLine: the first line becomes the toast title, the next two its
            ' lines, and any extra lines are dropped. For "A", newline, "B" the title is "A",
            ' Line1 "B" and Line2 empty. An empty string still yields one element, so sLines(0)
            ' exists.
            Dim sLines() As String = sText.Split({vbNewLine}, StringSplitOptions.None)
            Dim sTipTitle As String = sLines(0)
            Dim sTipLine1 As String = String.Empty
            If sLines.Length > 1 Then sTipLine1 = sLines(1)
            Dim sTipLine2 As String = String.Empty
            If sLines.Length > 2 Then sTipLine2 = sLines(2)

            If pShowToastNotification(sTipTitle, sTipLine1, sTipLine2) = False Then
                ' When the toast library can't be loaded or showing fails, the balloon fallback
                ' shows the whole unsplit text for 5000 ms, titled with the tray icon's text.
                nicMain.ShowBalloonTip(5000, nicMain.Text, sText, eIcon)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Registry "
    ''' <summary>
    ''' Registry keys:
    ''' </summary>
    Private Function RegSaveIECompatibilityMode() As Boolean
        ' Returns True when the value already matches or was just written. Writing under the
        ' machine hive fails without administrative rights; that exception is swallowed, and False
        ' makes frmMain_Load close the form.
        Dim bOk As Boolean = False

        Dim oReg As Microsoft.Win32.RegistryKey = Nothing
        Try
            ' Check if the reg key has previously saved.
            If RegLoadIECompatibilityMode() = True Then
                bOk = True
                Exit Try
            End If

            oReg = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(REG_KEY)

            ' The new security object holds a single allow rule giving the SYSTEM account full
            ' control, and is applied to the key before the value is set.
            Dim oSecurity As System.Security.AccessControl.RegistrySecurity = New System.Security.AccessControl.RegistrySecurity()
            ' NT AUTHORITY\SYSTEM
            Dim sUsrId As String = "NT AUTHORITY\SYSTEM"
            oSecurity.AddAccessRule(New System.Security.AccessControl.RegistryAccessRule(sUsrId, System.Security.AccessControl.RegistryRights.FullControl, System.Security.AccessControl.InheritanceFlags.None, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))

            oReg.SetAccessControl(oSecurity)

            Dim sValName As String = My.Application.Info.AssemblyName & ".exe"
            oReg.SetValue(sValName, REG_IEVER)

            bOk = True
        Catch
        Finally
            If oReg Is Nothing = False Then
                oReg.Close()
                oReg = Nothing
            End If
        End Try
        Return bOk
    End Function

    ''' <summary>
    ''' True only when the value named after the executable exists as a 32-bit integer equal to
    ''' REG_IEVER. A missing key or value, a string value or any other number gives False.
    ''' </summary>
    Private Function RegLoadIECompatibilityMode() As Boolean
        Dim bCompatMode As Boolean = False

        Dim oReg As Microsoft.Win32.RegistryKey = Nothing
        Try
            oReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(REG_KEY)
            If oReg Is Nothing = True Then Exit Try

            Dim oVal As Object = Nothing
            Dim sValName As String = My.Application.Info.AssemblyName & ".exe"

            ' The default 0 is returned when the value is absent, which then fails the equality
            ' test.
            oVal = oReg.GetValue(sValName, 0, Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames)
            If oVal Is Nothing = True Then Exit Try

            If oVal.GetType.ToString = "System.Int32" Then
                If oVal = REG_IEVER Then
                    bCompatMode = True
                End If
            End If
        Catch
        Finally
            If oReg Is Nothing = False Then
                oReg.Close()
                oReg = Nothing
            End If
        End Try
        Return bCompatMode
    End Function
    ''' <summary>
    ''' Reads from the per-user section, returning DefaultValue when the key or value is missing or
    ''' reading throws. When the default is Boolean the result goes through CBool, since RegSave
    ''' writes Booleans as DWORD numbers: a stored 0 gives False and any other number True.
    ''' </summary>
    Public Function RegLoad(ByVal Key As String, Optional ByVal DefaultValue As Object = Nothing) As Object
        Dim oVal As Object = DefaultValue
        Dim oReg As Microsoft.Win32.RegistryKey = Nothing
        Try
            oReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(m_sRegSection)
            If oReg Is Nothing = False Then
                oVal = oReg.GetValue(Key, DefaultValue, Microsoft.Win32.RegistryValueOptions.DoNotExpandEnvironmentNames)

                If DefaultValue Is Nothing = False AndAlso DefaultValue.GetType.ToString = "System.Boolean" Then
                    oVal = CBool(oVal)
                End If
            End If
        Catch
        Finally
            If oReg Is Nothing = False Then
                oReg.Close()
                oReg = Nothing
            End If
        End Try
        Return oVal
    End Function
    ''' <summary>
    ''' Creates the section if needed. Booleans are written as DWORD, and other types follow
    ''' SetValue's own type mapping. A Nothing Value throws on GetType, which is swallowed, so
    ''' nothing is written.
    ''' </summary>
    Public Sub RegSave(ByVal Key As String, ByVal Value As Object)
        Dim oReg As Microsoft.Win32.RegistryKey = Nothing
        Try
            oReg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(m_sRegSection)
            If Value.GetType.ToString = "System.Boolean" Then
                oReg.SetValue(Key, Value, Microsoft.Win32.RegistryValueKind.DWord)
            Else
                oReg.SetValue(Key, Value)
            End If
        Catch
        Finally
            If oReg Is Nothing = False Then
                oReg.Close()
                oReg = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Deleting a value that doesn't exist throws; the error is swallowed, so RegDelete can be
    ''' called without checking first.
    ''' </summary>
    Public Sub RegDelete(ByVal Key As String)
        Dim oReg As Microsoft.Win32.RegistryKey = Nothing
        Try
            oReg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(m_sRegSection)
            oReg.DeleteValue(Key)
        Catch
        Finally
            If oReg Is Nothing = False Then
                oReg.Close()
                oReg = Nothing
            End If
        End Try
    End Sub
#End Region

#Region " Set browser zoom "
    ''' <summary>
    ''' Sends the optical zoom command to the underlying browser COM object through late binding,
    ''' with the percentage scaled by the current DPI relative to 96.
    ''' </summary>
    Private Sub pSetZoom(ByVal iZoom As Integer)
        Try
            ' Uses current web control (must replace the com object).
            Dim oWeb As Object = webMain.ActiveXInstance

            If Not (oWeb Is Nothing) Then
                ' Setting some hints (0.75, 1, 1.25, 1.5, 2, 2.5).
                ' Uses high definition:

                Dim iVal As Integer
                ' Example: at 144 DPI and zoom 75, 144*75/96 = 112.5, which CType rounds to even,
                ' giving 112. At 96 DPI the zoom stays 75.
                iVal = CType(modCommon.DpiCurrent * iZoom / 96, Int32)

                oWeb.ExecWB(Exec.OLECMDID_OPTICAL_ZOOM, _
                                              execOpt.OLECMDEXECOPT_DONTPROMPTUSER, _
                                              iVal, _
                                              IntPtr.Zero)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Monitor change notifications "
    ''' <summary>
    ''' Detects a move to another monitor: only a change of monitor index triggers the DPI read. On
    ''' Windows 8.1 or later, a DPI different from m_snLastDpi rescales the form and reapplies the
    ''' zoom. An exception resets the index to -1 so the next move tries again.
    ''' </summary>
    Private Sub frmMain_Move(sender As Object, e As EventArgs) Handles Me.Move
        Try
            If Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
                Dim iMonitor As Integer
                iMonitor = modCommon.GetMonitorFromForm(New DpiReferenceForm(Me))
                If iMonitor >= 0 Then
                    If iMonitor <> m_iCurrentMonitor Then
                        m_iCurrentMonitor = iMonitor
                        If OSVersionInfo.Version >= WindowsVersions.Win81 Then
                            Dim oRef As New DpiReferenceForm(Me)
                            Dim snNewDpi As Single = modCommon.GetDpiAware(oRef)
                            If snNewDpi <> m_snLastDpi Then
                                modCommon.glb_FormDpiRef = oRef
                                modCommon.ScaleForm(Me, m_snLastDpi, True)

                                pSetZoom(75)
                            End If
                        End If
                    End If
                End If
            End If
        Catch
            m_iCurrentMonitor = -1
        End Try
    End Sub
    Private Const WM_DISPLAYCHANGE As Integer = &H7E
    ''' <summary>
    ''' WM_DISPLAYCHANGE arrives when display settings change. The DPI is re-read and, if it differs
    ''' from m_snLastDpi, the form is rescaled and the zoom reapplied under a wait cursor. Every
    ''' message, including this one, still goes to the base WndProc.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_DISPLAYCHANGE
                If OSVersionInfo.Version >= WindowsVersions.Win81 Then
                    Dim oRef As New DpiReferenceForm(Me)
                    Dim snNewDpi As Single = modCommon.GetDpiAware(oRef)
                    If snNewDpi <> m_snLastDpi Then
                        modCommon.glb_FormDpiRef = oRef
                        Me.Cursor = Cursors.WaitCursor
                        modCommon.ScaleForm(Me, m_snLastDpi, True)

                        pSetZoom(75)

                        Me.Cursor = Cursors.Default
                    End If
                End If
        End Select

        MyBase.WndProc(m)
    End Sub
#End Region

#Region " Win10 Notifications "
    ''' <summary>
    ''' Holds the toast last created; WithEvents lets a click on it call RestoreMain.
    ''' </summary>
    Private WithEvents _Toast As IToast = Nothing
    Private Sub _Toast_Activated(sender As Object, args As Object) Handles _Toast.Activated
        RestoreMain()
    End Sub

    ''' <summary>
    ''' Loads a fresh IToast instance for every notification, replacing the previous one. Returns
    ''' False when the library can't be loaded or any property or Show throws, so
    ''' DisplayNotification falls back to a balloon. The image is set as a file URI only if the PNG
    ''' sits beside the executable.
    ''' </summary>
    Private Function pShowToastNotification(ByVal sTitle As String, ByVal sLine1 As String, ByVal sLine2 As String) As Boolean
        Dim bOk As Boolean = False
        Try
            If _Toast Is Nothing = False Then
                _Toast = Nothing
            End If

            _Toast = pGetInstance()

            If _Toast Is Nothing Then Exit Try

            _Toast.AppID = My.Application.Info.Title
            _Toast.Title = sTitle
            _Toast.Line1 = sLine1
            _Toast.Line2 = sLine2

            Dim sFileImg As String = Path.Combine(My.Application.Info.DirectoryPath, "turbo_icon_72.png")
            If File.Exists(sFileImg) = True Then
                _Toast.Image = "file:///" & sFileImg
            End If

            _Toast.Show()
            bOk = True
        Catch ex As Exception
        End Try
        Return bOk
    End Function
    ''' <summary>
    ''' Loads the notification library from the program's directory and creates the first concrete
    ''' type implementing an interface whose full name matches IToast. Matching by full name works
    ''' even if the loaded assembly's interface is a different Type object. A missing file, a load
    ''' failure or a type without a usable parameterless constructor yields Nothing.
    ''' </summary>
    Private Function pGetInstance() As IToast
        Dim oInstance As IToast = Nothing
        Try
            Dim bOk As Boolean
            Dim sFile As String = Path.Combine(My.Application.Info.DirectoryPath, "ToastNotificationDesktop.dll")

            If File.Exists(sFile) = False Then
                Throw New System.Exception("Dll file not found.")
            End If

            Dim oAssemblyName As AssemblyName = AssemblyName.GetAssemblyName(sFile)
            Dim oAssembly As Assembly = Assembly.Load(oAssemblyName)

            Dim oType As Type = GetType(IToast)
            Dim oTypes() As Type = oAssembly.GetTypes()

            bOk = False
            For Each oTypeClass In oTypes
                If oTypeClass.IsInterface Or oTypeClass.IsAbstract Then
                    Continue For
                End If
                For Each oI As Type In oTypeClass.GetInterfaces()
                    If oI.FullName = oType.FullName Then
                        oInstance = CType(Activator.CreateInstance(oTypeClass), IToast)
                        bOk = True
                        Exit For
                    End If
                Next
                ' Leaves the outer loop after the first match, so only one instance is ever
                ' created.
                If bOk = True Then Exit For
            Next
        Catch
        End Try
        Return oInstance
    End Function
#End Region

#Region " Taskbar Badge Overlay "
    ''' <summary>
    ''' Reference to the windows 7 task bar.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_oTkb As TaskbarManager = TaskbarManager.Instance

    ''' <summary>
    ''' Badge fill colour; the border below is black at alpha 32, a faint outline.
    ''' </summary>
    Private m_colBadgeBack As Color = Color.FromArgb(0, 157, 40)
    Private m_colBadgeBorder As Color = Color.FromArgb(32, 0, 0, 0)

    ''' <summary>
    ''' Last known number of events, as passed to
    ''' AddOverlayIcon.
    ''' Excludes events as they are read in the app.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_iBadgeLastOverlayCount As Integer = 0

    ''' <summary>
    ''' Takes one event, and subtracts it from the last known badge overlay.
    ''' Only used to take it off from the desktop notification.
    ''' When re-opening the app or minimizing/restoring, the badge will
    ''' recover the original "hidden" event.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub BadgeOff()
        ' Lowers the stored count by one and redraws. At 0 nothing changes, so the count never
        ' goes negative.
        Try
            If m_iBadgeLastOverlayCount > 0 Then
                m_iBadgeLastOverlayCount -= 1
                AddOverlayIcon(m_iBadgeLastOverlayCount)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' If the app is minimized, the badge 
    ''' notifications are collapsed.
    ''' When restoring the app, the badges
    ''' must be recovered.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tmrRestoreOverlay_Tick(sender As Object, e As System.EventArgs) Handles tmrRestoreOverlay.Tick
        ' One-shot: the timer disables itself and redraws only when a count is stored.
        tmrRestoreOverlay.Enabled = False
        If m_iBadgeLastOverlayCount > 0 Then
            AddOverlayIcon(m_iBadgeLastOverlayCount)
        End If
    End Sub

    ''' <summary>
    ''' When passing the count only (no message),
    ''' the instance will draw the overlay.
    ''' Otherwise, the caller must build the overlay
    ''' image previously.
    ''' </summary>
    ''' <param name="iBadgeCount"></param>
    ''' <remarks></remarks>
    Public Sub AddOverlayIcon(ByVal iBadgeCount As Integer)
        ' Stores the count first, so tmrRestoreOverlay and BadgeOff reuse it. Zero removes the
        ' taskbar overlay and restores both default icons. Otherwise the taskbar gets a 16x16
        ' badge overlay. The tray icon becomes the 16x16 app icon with a second, tray-style badge
        ' shrunk into the 12x12 square at (4,4), its lower right corner.
        Try
            m_iBadgeLastOverlayCount = iBadgeCount

            If iBadgeCount = 0 Then
                m_oTkb.SetOverlayIcon(Me.Handle, Nothing, String.Empty)
                Me.Icon = My.Resources.turbo_icon
                nicMain.Icon = My.Resources.turbo_icon
            Else
                Using oOverlay As Bitmap = pGetBadgeIcon(iBadgeCount, False)
                    Using oIcon As Icon = IconFromImage(oOverlay)
                        m_oTkb.SetOverlayIcon(Me.Handle, oIcon, String.Empty)
                    End Using
                End Using


                Using oOverlay As Bitmap = pGetBadgeIcon(iBadgeCount, True)
                    Using oIconSysTray As Bitmap = CType(My.Resources.turbo_icon_16.Clone(), Bitmap)
                        Using oGraphics As Graphics = Graphics.FromImage(oIconSysTray)
                            Dim oRectSrcImg As New Rectangle(Point.Empty, oOverlay.Size)
                            Dim oRectDestImg As New Rectangle(4, 4, 12, 12)

                            oGraphics.DrawImage(oOverlay, oRectDestImg, oRectSrcImg, GraphicsUnit.Pixel)
                        End Using

                        ' Icon (16x16)
                        Using oIcon As Icon = IconFromImage(oIconSysTray)
                            nicMain.Icon = oIcon
                        End Using
                    End Using
                End Using

            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' This is the code to draw an icon as seen when
    ''' something is downloading, and the number of
    ''' files pending for download is set to the current
    ''' icon (overlay).
    ''' </summary>
    ''' <param name="iCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function pGetBadgeIcon(ByVal iCount As Integer, ByVal bSysTray As Boolean) As Bitmap
        ' Draws a 16x16 green disc with a faint outset border and the count centred in white bold
        ' text in the form's font. Tray badges show counts above 9 as "+" at 10 points and others
        ' at 9. Taskbar badges use 9 points below 10, 7.5 below 100 and 5 above that; 42 gives
        ' "42" at 7.5 points on the taskbar and "+" in the tray. Returns Nothing if drawing
        ' throws.
        Dim bmpNewBadge As Bitmap = Nothing
        Try
            Dim iW As Integer = 16
            Dim iH As Integer = 16

            Dim oRect As New Rectangle(0, 0, iW, iH)

            bmpNewBadge = New Bitmap(iW, iH)


            Using oGraph As Graphics = Graphics.FromImage(bmpNewBadge)

                oGraph.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear
                oGraph.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality
                oGraph.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
                oGraph.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
                oGraph.TextContrast = 0

                Using oBackBrush As New SolidBrush(m_colBadgeBack)
                    oGraph.FillEllipse(oBackBrush, oRect)
                End Using

                Using oBorderPen As New Pen(m_colBadgeBorder, 2.0!)
                    oBorderPen.Alignment = Drawing2D.PenAlignment.Outset
                    oGraph.DrawEllipse(oBorderPen, oRect)
                End Using

                Dim sCount As String = CStr(iCount)
                Dim sizeFont As Single = 0.0F
                If bSysTray = True Then
                    If iCount > 9 Then
                        sCount = "+"
                        sizeFont = 10.0F
                    Else
                        sizeFont = 9.0F
                    End If
                Else
                    Select Case iCount
                        Case Is < 10
                            sizeFont = 9.0F
                        Case Is < 100
                            sizeFont = 7.5F
                        Case Else
                            sizeFont = 5.0F
                    End Select
                End If

                Using oSFormat As New StringFormat()
                    Using oFontBadge As New Font(Me.Font.Name, sizeFont, FontStyle.Bold)
                        oSFormat.Alignment = StringAlignment.Center
                        oSFormat.LineAlignment = StringAlignment.Center
                        oGraph.DrawString(sCount, oFontBadge, Brushes.White, oRect, oSFormat)
                    End Using
                End Using
            End Using

            ' Assigning to the function name sets the return value; a failure before this line
            ' leaves Nothing.
            pGetBadgeIcon = bmpNewBadge

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes each image (bitmap) object to
    ''' a memory object.
    ''' </summary>
    ''' <param name="img"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IconFromImage(ByVal img As Image) As Icon
        ' Builds an in-memory ICO file holding one 32-bit image and loads it as an Icon. For a
        ' 16x16 image the data is 40 header bytes, 16*16*4 = 1024 pixel bytes and a 64-byte mask,
        ' so the size field becomes 1128 and the offset 22.
        Dim ms As New MemoryStream()
        Dim bw As New BinaryWriter(ms)
        ' Header
        bw.Write(CShort(0))
        ' Type 1 marks an icon resource; the next write says the directory holds one entry.
        bw.Write(CShort(1))
        bw.Write(CShort(1))
        ' Entries
        Dim iWidth As Integer = img.Width
        ' The directory stores sizes as single bytes where 0 means 256, so 256 and above are
        ' written as 0.
        If iWidth >= 256 Then iWidth = 0
        bw.Write(CByte(iWidth))
        Dim iHeight As Integer = img.Height
        If iHeight >= 256 Then iHeight = 0
        bw.Write(CByte(iHeight))
        ' Colour count, reserved byte, planes and bit count are left 0; the DIB header written
        ' below carries the real format.
        bw.Write(CByte(0))
        bw.Write(CByte(0))
        bw.Write(CShort(0))
        bw.Write(CShort(0))
        ' Image size
        Dim offset As Long = ms.Position
        ' Size placeholder, patched once the image data has been written and its length is known.
        bw.Write(0)
        ' Image offset
        Dim imageOffset = CInt(ms.Position) + 4
        bw.Write(imageOffset)
        ' Image data: a 32-bit DIB (header, bottom-up BGRA rows, then the AND mask), which Mono's
        ' Icon reads as well as Windows does; Mono cannot read PNG icon data.
        Using bmp As New Bitmap(img)
            ' DIB header: size 40, width, height doubled to cover the colour rows and the AND
            ' mask, 1 plane, 32 bits per pixel, then 24 zero bytes for compression, image size,
            ' resolution and palette fields.
            bw.Write(40)
            bw.Write(bmp.Width)
            bw.Write(bmp.Height * 2)
            bw.Write(CShort(1))
            bw.Write(CShort(32))
            bw.Write(New Byte(23) {})
            ' Rows are written bottom-up. ToArgb written as a little-endian Int32 puts the bytes
            ' in B, G, R, A order, as a 32-bit DIB expects.
            For y As Integer = bmp.Height - 1 To 0 Step -1
                For x As Integer = 0 To bmp.Width - 1
                    bw.Write(bmp.GetPixel(x, y).ToArgb())
                Next
            Next
            ' AND mask rows are padded to 32-bit boundaries: a 16-pixel row needs ((16+31)\32)*4 =
            ' 4 bytes, or 64 bytes for 16 rows. All zeros leaves transparency to the alpha
            ' channel.
            bw.Write(New Byte(((bmp.Width + 31) \ 32) * 4 * bmp.Height - 1) {})
        End Using
        ' The image data starts at byte 22 (6-byte header plus one 16-byte entry), so its size is
        ' the stream position after writing minus 22.
        Dim imageSize = CInt(ms.Position) - imageOffset
        ' Write image size
        ms.Seek(offset, SeekOrigin.Begin)
        bw.Write(imageSize)
        ' Rewinds so the Icon constructor reads the directory from the first byte.
        ms.Seek(0, SeekOrigin.Begin)

        Return New Icon(ms)
    End Function

#End Region

#Region " Updates "
    ''' <summary>
    ''' Five-second delay before the update check. pCheckUpdates enables it, and its Tick disables
    ''' it before starting the worker.
    ''' </summary>
    Private WithEvents m_tmrUpdates As New System.Windows.Forms.Timer With {.Interval = 5000, .Enabled = False}

    Private Sub m_tmrUpdates_Tick(sender As Object, e As System.EventArgs) Handles m_tmrUpdates.Tick
        Try
            ' Waits until the document has loaded, because the completed handler reads page
            ' storage and translated strings through script.
            If m_bDocComplete = False Then Exit Sub
            m_tmrUpdates.Enabled = False

            ' Throws if the worker is still busy; that is caught and the timer stays off.
            bgwUpdates.RunWorkerAsync()

        Catch ex As Exception
        End Try
    End Sub
    Private Sub pCheckUpdates()
        Try
            m_tmrUpdates.Enabled = True
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Runs on the worker thread: fetches the version text from the downloads URL and compares it
    ''' with the assembly version in fixed-width form. Result is set only when the remote version is
    ''' newer. A failed download gives an empty string, which compares lower, so no result is set.
    ''' </summary>
    Private Sub bgwUpdates_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwUpdates.DoWork
        Try
            Dim sVersion As String = pStringFromURL(URL_DOWNLOADS & "win_version.txt")

            Dim sWinVersion As String = My.Application.Info.Version.ToString

            ' Both sides are twelve-digit strings, so string order matches numeric order:
            ' 001002010000 sorts above 001002009005.
            If pFormatVersion(sVersion) > pFormatVersion(sWinVersion) Then
                e.Result = sVersion
            End If
        Catch
        End Try
    End Sub
    Private Function pFormatVersion(ByVal sVersion As String) As String
        Dim sVersionMod As String = String.Empty
        Try
            If sVersion = String.Empty Then Exit Try

            Dim sVer() As String = sVersion.Split("."c)
            If sVer.Length <> 4 Then Exit Try

            Dim iMajor As Integer = CInt(Val(sVer(0)))
            Dim iMinor As Integer = CInt(Val(sVer(1)))
            Dim iBuild As Integer = CInt(Val(sVer(2)))
            Dim iRevision As Integer = CInt(Val(sVer(3)))

            sVersionMod = iMajor.ToString("000") & iMinor.ToString("000") & iBuild.ToString("000") & iRevision.ToString("000")

        Catch
        End Try
        Return sVersionMod
    End Function
    ''' <summary>
    ''' Runs on the UI thread. A newer version is announced unless it matches the one recorded in
    ''' page storage and that one was shown less than 7 calendar days ago. Otherwise the version and
    ''' current ticks are saved, and a Yes/No box offers the download. Yes opens the upgrade
    ''' redirect with the page's stored language, defaulting to "en".
    ''' </summary>
    Private Sub bgwUpdates_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwUpdates.RunWorkerCompleted
        Try
            If TypeOf e.Result Is String Then
                Dim oStorage As Object = pGetStorage("LastAvailableVersion", String.Empty)

                ' Compare if the last shown update is the same as the currently
                ' available update.
                If oStorage = e.Result Then
                    ' If the update is the same for less than a week ago, do not show the message.
                    Dim lTicks As Long = CLng(Val(pGetStorage("UpdateCheck", 0L)))
                    ' A Long compared with Nothing means zero, so a missing or unparsable stored
                    ' tick count always shows the message.
                    If lTicks <> Nothing Then
                        Dim dtLast As New Date(lTicks)
                        Dim dtCur As Date = Now

                        ' Counts calendar-day boundaries between the dates: shown Monday evening,
                        ' a check the next Monday morning gives 7 and shows it again.
                        If DateDiff(DateInterval.Day, dtLast.Date, dtCur.Date) < 7 Then
                            Exit Sub
                        End If
                    End If
                End If

                ' Save the available update.
                pSetStorage("LastAvailableVersion", e.Result)

                ' Save the ticks for the elapsed date.
                pSetStorage("UpdateCheck", Now.Ticks)


                Dim sMsg As String = pGetString("A new update is available [1].") & vbNewLine & vbNewLine & pGetString("Do you want to download the new update?")

                ' The translated text must keep the [1] token for the version number to appear.
                sMsg = sMsg.Replace("[1]", "(" & e.Result & ")")

                If MessageBox.Show(Me, sMsg, My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    ShellExecute(0, "open", URL_EXTRAS & "urlredirect/upgrade.php?os=win&l=" & pGetStorage("lang", "en"), String.Empty, String.Empty, SW_SHOW)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gets a url thru the webrequest object.
    ''' Fails in authentication.
    ''' </summary>
    ''' <param name="url"></param>
    ''' <returns></returns>
    Private Function pStringFromURL(ByVal url As String) As String
        ' Returns the whole response body. If the request, cast or read fails it returns an empty
        ' string, which bgwUpdates_DoWork treats as no update.
        Dim sResult As String = String.Empty
        Dim strResp As New StringBuilder
        Try
            ' Create a request, do not specify the protocol (http
            ' or file or whatever).
            ' The request will interpret the parameter.
            Dim oWeb As WebRequest = WebRequest.Create(url)

            ' Get the object result for that url.
            ' Cast it to http response object, which is the default
            ' implementation.
            Using oResp As HttpWebResponse = DirectCast(oWeb.GetResponse(), HttpWebResponse)

                ' Get the stream object to read the answer from the
                ' reachable object.
                Using oData As Stream = oResp.GetResponseStream()
                    ' Start a reader to read that stream.
                    Using oReader As New StreamReader(oData)
                        ' Read it all!
                        strResp.Append(oReader.ReadToEnd())
                    End Using
                End Using
            End Using

            sResult = strResp.ToString()
        Catch ex As Exception
        End Try
        Return sResult
    End Function

#End Region

#Region " Miscellanea "
    ''' <summary>
    ''' Calls the page's ShowDebug script function; errors, such as a document without that
    ''' function, are ignored.
    ''' </summary>
    Private Sub pShowDebug()
        Try
            webMain.Document.InvokeScript("ShowDebug")
        Catch
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reference easy to be called from script provider (web control) object
    ''' </summary>
    ''' <remarks></remarks>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Class ObjectForScripting
        ''' <summary>
        ''' Owning form, set by the constructor; every callback forwards to it.
        ''' </summary>
        Private m_oOwner As frmMain = Nothing

        ''' <summary>
        ''' This method is intended to fire a desktop notification
        ''' by the web control callback.
        ''' </summary>
        ''' <param name="sText"></param>
        ''' <remarks></remarks>
        Public Sub GetNotification(ByVal sText As String)
            ' Script text goes straight to DisplayNotification, so newlines in it split into toast
            ' title and lines.
            If m_oOwner Is Nothing = False Then
                m_oOwner.DisplayNotification(sText, ToolTipIcon.Info)
            End If
        End Sub

        ''' <summary>
        ''' Zero clears the taskbar overlay and restores the default icons through AddOverlayIcon.
        ''' </summary>
        Public Sub ResetBadgeCount()
            Try
                If m_oOwner Is Nothing = False Then
                    m_oOwner.AddOverlayIcon(0)
                End If

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The badge shows the sum of all five counts: 2, 0, 1, 3 and 4 give 10, which the tray
        ''' badge draws as "+".
        ''' </summary>
        Public Sub BackgroundCheck(ByVal iDeliver As Integer, _
                ByVal iBounce As Integer, ByVal iClick As Integer, _
                ByVal iOpen As Integer, ByVal iNewEvts As Integer)
            If m_oOwner Is Nothing = False Then
                m_oOwner.AddOverlayIcon(iDeliver + iBounce + iClick + iOpen + iNewEvts)
            End If
        End Sub

        ''' <summary>
        ''' Writes to the application log with error severity; logging failures are swallowed, so
        ''' script never sees an exception.
        ''' </summary>
        Public Sub LogError(ByVal sError As String)
            Try
                My.Application.Log.WriteEntry(sError, TraceEventType.Error)
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Forwards to the form's BadgeOff, lowering the badge count by one.
        ''' </summary>
        Public Sub BadgeOff(ByVal iRelayId As Long)
            Try
                Me.m_oOwner.BadgeOff()
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Called from the frmMain field initializer with the form itself.
        ''' </summary>
        Public Sub New(ByVal oOwner As frmMain)
            Me.m_oOwner = oOwner
        End Sub
    End Class

End Class
