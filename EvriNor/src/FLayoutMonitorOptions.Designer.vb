Partial Class FLayoutMonitorOptions
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutMonitorOptions))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkCancelFileCopy = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkLockFiles = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkBlockLevelMirroring = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.dtpMonRetryWait = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.nudMonRetryCount = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.comboSchedServer = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lblMonRetryCount = New System.Windows.Forms.Label
        Me.lblMonRetryWait = New System.Windows.Forms.Label
        Me.chkAnyServer = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblSchedServer = New System.Windows.Forms.Label
        CType(Me.chkCancelFileCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkLockFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkBlockLevelMirroring, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpMonRetryWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMonRetryCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboSchedServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAnyServer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkCancelFileCopy
        '
        resources.ApplyResources(Me.chkCancelFileCopy, "chkCancelFileCopy")
        Me.chkCancelFileCopy.BackColor = System.Drawing.Color.Transparent
        Me.chkCancelFileCopy.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCancelFileCopy.Name = "chkCancelFileCopy"
        '
        'chkLockFiles
        '
        resources.ApplyResources(Me.chkLockFiles, "chkLockFiles")
        Me.chkLockFiles.BackColor = System.Drawing.Color.Transparent
        Me.chkLockFiles.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkLockFiles.Name = "chkLockFiles"
        Me.ToolTip.SetToolTip(Me.chkLockFiles, resources.GetString("chkLockFiles.ToolTip"))
        '
        'chkBlockLevelMirroring
        '
        resources.ApplyResources(Me.chkBlockLevelMirroring, "chkBlockLevelMirroring")
        Me.chkBlockLevelMirroring.BackColor = System.Drawing.Color.Transparent
        Me.chkBlockLevelMirroring.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkBlockLevelMirroring.Name = "chkBlockLevelMirroring"
        '
        'dtpMonRetryWait
        '
        resources.ApplyResources(Me.dtpMonRetryWait, "dtpMonRetryWait")
        Me.dtpMonRetryWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpMonRetryWait.MaskInput = "{LOC}hh:mm"
        Me.dtpMonRetryWait.Name = "dtpMonRetryWait"
        Me.dtpMonRetryWait.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.dtpMonRetryWait.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.dtpMonRetryWait.SpinWrap = True
        '
        'nudMonRetryCount
        '
        resources.ApplyResources(Me.nudMonRetryCount, "nudMonRetryCount")
        Me.nudMonRetryCount.MaskInput = "{LOC}nn,nnn,nnn"
        Me.nudMonRetryCount.MinValue = 0
        Me.nudMonRetryCount.Name = "nudMonRetryCount"
        Me.nudMonRetryCount.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMonRetryCount.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'comboSchedServer
        '
        resources.ApplyResources(Me.comboSchedServer, "comboSchedServer")
        Me.comboSchedServer.DropDownListWidth = -1
        Me.comboSchedServer.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboSchedServer.Name = "comboSchedServer"
        '
        'lblMonRetryCount
        '
        resources.ApplyResources(Me.lblMonRetryCount, "lblMonRetryCount")
        Me.lblMonRetryCount.BackColor = System.Drawing.Color.Transparent
        Me.lblMonRetryCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMonRetryCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonRetryCount.Name = "lblMonRetryCount"
        '
        'lblMonRetryWait
        '
        resources.ApplyResources(Me.lblMonRetryWait, "lblMonRetryWait")
        Me.lblMonRetryWait.BackColor = System.Drawing.Color.Transparent
        Me.lblMonRetryWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMonRetryWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonRetryWait.Name = "lblMonRetryWait"
        '
        'chkAnyServer
        '
        resources.ApplyResources(Me.chkAnyServer, "chkAnyServer")
        Me.chkAnyServer.BackColor = System.Drawing.Color.Transparent
        Me.chkAnyServer.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAnyServer.Name = "chkAnyServer"
        '
        'lblSchedServer
        '
        Me.lblSchedServer.BackColor = System.Drawing.Color.Transparent
        Me.lblSchedServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSchedServer.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblSchedServer, "lblSchedServer")
        Me.lblSchedServer.Name = "lblSchedServer"
        '
        'FLayoutMonitorOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkCancelFileCopy)
        Me.Controls.Add(Me.chkLockFiles)
        Me.Controls.Add(Me.chkBlockLevelMirroring)
        Me.Controls.Add(Me.dtpMonRetryWait)
        Me.Controls.Add(Me.nudMonRetryCount)
        Me.Controls.Add(Me.comboSchedServer)
        Me.Controls.Add(Me.lblMonRetryCount)
        Me.Controls.Add(Me.lblMonRetryWait)
        Me.Controls.Add(Me.chkAnyServer)
        Me.Controls.Add(Me.lblSchedServer)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutMonitorOptions"
        CType(Me.chkCancelFileCopy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkLockFiles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkBlockLevelMirroring, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpMonRetryWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMonRetryCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboSchedServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAnyServer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents chkCancelFileCopy As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkLockFiles As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkBlockLevelMirroring As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents dtpMonRetryWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents nudMonRetryCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents comboSchedServer As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Public WithEvents lblMonRetryCount As System.Windows.Forms.Label
    Public WithEvents lblMonRetryWait As System.Windows.Forms.Label
    Friend WithEvents chkAnyServer As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Public WithEvents lblSchedServer As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
#End Region 
End Class
