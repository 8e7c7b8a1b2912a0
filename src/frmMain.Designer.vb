<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.webMain = New System.Windows.Forms.WebBrowser()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.nicMain = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmsSysTray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ttpMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrRestoreOverlay = New System.Windows.Forms.Timer(Me.components)
        Me.bgwUpdates = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'webMain
        '
        Me.webMain.AllowWebBrowserDrop = False
        Me.webMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.webMain.IsWebBrowserContextMenuEnabled = False
        Me.webMain.Location = New System.Drawing.Point(0, 0)
        Me.webMain.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webMain.Name = "webMain"
        Me.webMain.ScriptErrorsSuppressed = True
        Me.webMain.Size = New System.Drawing.Size(424, 562)
        Me.webMain.TabIndex = 0
        '
        'lblInfo
        '
        Me.lblInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblInfo.Location = New System.Drawing.Point(0, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(424, 562)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "#"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'nicMain
        '
        Me.nicMain.ContextMenuStrip = Me.cmsSysTray
        Me.nicMain.Icon = CType(resources.GetObject("nicMain.Icon"), System.Drawing.Icon)
        Me.nicMain.Text = "turboExecutive"
        Me.nicMain.Visible = True
        '
        'cmsSysTray
        '
        Me.cmsSysTray.Name = "cmsSysTray"
        Me.cmsSysTray.Size = New System.Drawing.Size(61, 4)
        '
        'tmrRestoreOverlay
        '
        Me.tmrRestoreOverlay.Interval = 500
        '
        'bgwUpdates
        '
        Me.bgwUpdates.WorkerReportsProgress = True
        Me.bgwUpdates.WorkerSupportsCancellation = True
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(424, 562)
        Me.Controls.Add(Me.webMain)
        Me.Controls.Add(Me.lblInfo)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(440, 10000)
        Me.MinimumSize = New System.Drawing.Size(440, 256)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "turboExecutive"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents webMain As System.Windows.Forms.WebBrowser
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents nicMain As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmsSysTray As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ttpMain As System.Windows.Forms.ToolTip
    Friend WithEvents tmrRestoreOverlay As System.Windows.Forms.Timer
    Friend WithEvents bgwUpdates As System.ComponentModel.BackgroundWorker

End Class
