'------------------------------------------------------------------------------
' Visual Basic application framework: frmMain is the main form and the settings
' are saved when the program ends.
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.turboExecutive.frmMain
            ' Mono's NotifyIcon does not add itself to the form's components, so closing frmMain
            ' would leave the tray icon behind and its finalizer hangs the end of the program.
            AddHandler Me.MainForm.FormClosed, Sub(sender, e) CType(sender, frmMain).nicMain.Dispose()
        End Sub
    End Class
End Namespace
