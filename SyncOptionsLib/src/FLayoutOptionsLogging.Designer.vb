<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutOptionsLogging
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutOptionsLogging))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtTraceOutput = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtUITraceFolder = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.chkTraceWrap = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.frameTrace = New System.Windows.Forms.GroupBox
        Me.cmdUITraceBrowseFolder = New Infragistics.Win.Misc.UltraButton
        Me.lblUITraceFolder = New System.Windows.Forms.Label
        Me.lblTraceOutput = New System.Windows.Forms.Label
        Me.chkTraceScheduler = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceUserInterface = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceJobs = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblTechSupport = New System.Windows.Forms.Label
        Me.lblWinLogLevel = New System.Windows.Forms.Label
        Me.lblReportingLevel = New System.Windows.Forms.Label
        Me.lblPurgeLog = New System.Windows.Forms.Label
        Me.chkPurgeLog = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboWinLogLevel = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.comboReportingLevel = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.nudPurgeLog = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.cmdResetTracing = New Infragistics.Win.Misc.UltraButton
        CType(Me.txtTraceOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUITraceFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameTrace.SuspendLayout()
        CType(Me.comboWinLogLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboReportingLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudPurgeLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtTraceOutput
        '
        resources.ApplyResources(Me.txtTraceOutput, "txtTraceOutput")
        Me.txtTraceOutput.Name = "txtTraceOutput"
        Me.ToolTip.SetToolTip(Me.txtTraceOutput, resources.GetString("txtTraceOutput.ToolTip"))
        '
        'txtUITraceFolder
        '
        resources.ApplyResources(Me.txtUITraceFolder, "txtUITraceFolder")
        Me.txtUITraceFolder.Name = "txtUITraceFolder"
        Me.ToolTip.SetToolTip(Me.txtUITraceFolder, resources.GetString("txtUITraceFolder.ToolTip"))
        '
        'chkTraceWrap
        '
        resources.ApplyResources(Me.chkTraceWrap, "chkTraceWrap")
        Me.chkTraceWrap.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceWrap.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTraceWrap.Name = "chkTraceWrap"
        Me.ToolTip.SetToolTip(Me.chkTraceWrap, resources.GetString("chkTraceWrap.ToolTip"))
        '
        'frameTrace
        '
        resources.ApplyResources(Me.frameTrace, "frameTrace")
        Me.frameTrace.BackColor = System.Drawing.Color.Transparent
        Me.frameTrace.Controls.Add(Me.cmdResetTracing)
        Me.frameTrace.Controls.Add(Me.cmdUITraceBrowseFolder)
        Me.frameTrace.Controls.Add(Me.txtUITraceFolder)
        Me.frameTrace.Controls.Add(Me.lblUITraceFolder)
        Me.frameTrace.Controls.Add(Me.txtTraceOutput)
        Me.frameTrace.Controls.Add(Me.lblTraceOutput)
        Me.frameTrace.Controls.Add(Me.chkTraceScheduler)
        Me.frameTrace.Controls.Add(Me.chkTraceUserInterface)
        Me.frameTrace.Controls.Add(Me.chkTraceJobs)
        Me.frameTrace.Controls.Add(Me.chkTraceWrap)
        Me.frameTrace.Controls.Add(Me.lblTechSupport)
        Me.frameTrace.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameTrace.Name = "frameTrace"
        Me.frameTrace.TabStop = False
        '
        'cmdUITraceBrowseFolder
        '
        resources.ApplyResources(Me.cmdUITraceBrowseFolder, "cmdUITraceBrowseFolder")
        Me.cmdUITraceBrowseFolder.Name = "cmdUITraceBrowseFolder"
        '
        'lblUITraceFolder
        '
        resources.ApplyResources(Me.lblUITraceFolder, "lblUITraceFolder")
        Me.lblUITraceFolder.Name = "lblUITraceFolder"
        '
        'lblTraceOutput
        '
        resources.ApplyResources(Me.lblTraceOutput, "lblTraceOutput")
        Me.lblTraceOutput.Name = "lblTraceOutput"
        '
        'chkTraceScheduler
        '
        Me.chkTraceScheduler.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceScheduler.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkTraceScheduler, "chkTraceScheduler")
        Me.chkTraceScheduler.Name = "chkTraceScheduler"
        '
        'chkTraceUserInterface
        '
        Me.chkTraceUserInterface.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceUserInterface.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkTraceUserInterface, "chkTraceUserInterface")
        Me.chkTraceUserInterface.Name = "chkTraceUserInterface"
        '
        'chkTraceJobs
        '
        resources.ApplyResources(Me.chkTraceJobs, "chkTraceJobs")
        Me.chkTraceJobs.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceJobs.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTraceJobs.Name = "chkTraceJobs"
        '
        'lblTechSupport
        '
        resources.ApplyResources(Me.lblTechSupport, "lblTechSupport")
        Me.lblTechSupport.BackColor = System.Drawing.Color.Transparent
        Me.lblTechSupport.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTechSupport.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTechSupport.Name = "lblTechSupport"
        '
        'lblWinLogLevel
        '
        resources.ApplyResources(Me.lblWinLogLevel, "lblWinLogLevel")
        Me.lblWinLogLevel.BackColor = System.Drawing.Color.Transparent
        Me.lblWinLogLevel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWinLogLevel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWinLogLevel.Name = "lblWinLogLevel"
        '
        'lblReportingLevel
        '
        resources.ApplyResources(Me.lblReportingLevel, "lblReportingLevel")
        Me.lblReportingLevel.BackColor = System.Drawing.Color.Transparent
        Me.lblReportingLevel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblReportingLevel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblReportingLevel.Name = "lblReportingLevel"
        '
        'lblPurgeLog
        '
        resources.ApplyResources(Me.lblPurgeLog, "lblPurgeLog")
        Me.lblPurgeLog.BackColor = System.Drawing.Color.Transparent
        Me.lblPurgeLog.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPurgeLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPurgeLog.Name = "lblPurgeLog"
        '
        'chkPurgeLog
        '
        resources.ApplyResources(Me.chkPurgeLog, "chkPurgeLog")
        Me.chkPurgeLog.BackColor = System.Drawing.Color.Transparent
        Me.chkPurgeLog.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkPurgeLog.Name = "chkPurgeLog"
        '
        'comboWinLogLevel
        '
        resources.ApplyResources(Me.comboWinLogLevel, "comboWinLogLevel")
        Me.comboWinLogLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboWinLogLevel.Name = "comboWinLogLevel"
        '
        'comboReportingLevel
        '
        resources.ApplyResources(Me.comboReportingLevel, "comboReportingLevel")
        Me.comboReportingLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboReportingLevel.Name = "comboReportingLevel"
        '
        'nudPurgeLog
        '
        resources.ApplyResources(Me.nudPurgeLog, "nudPurgeLog")
        Me.nudPurgeLog.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudPurgeLog.MaskInput = "nnnnnnnnn"
        Me.nudPurgeLog.MinValue = 1
        Me.nudPurgeLog.Name = "nudPurgeLog"
        Me.nudPurgeLog.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudPurgeLog.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'cmdResetTracing
        '
        resources.ApplyResources(Me.cmdResetTracing, "cmdResetTracing")
        Me.cmdResetTracing.Name = "cmdResetTracing"
        Me.ToolTip.SetToolTip(Me.cmdResetTracing, resources.GetString("cmdResetTracing.ToolTip"))
        '
        'FLayoutOptionsLogging
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.nudPurgeLog)
        Me.Controls.Add(Me.comboReportingLevel)
        Me.Controls.Add(Me.comboWinLogLevel)
        Me.Controls.Add(Me.chkPurgeLog)
        Me.Controls.Add(Me.frameTrace)
        Me.Controls.Add(Me.lblWinLogLevel)
        Me.Controls.Add(Me.lblReportingLevel)
        Me.Controls.Add(Me.lblPurgeLog)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutOptionsLogging"
        CType(Me.txtTraceOutput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUITraceFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameTrace.ResumeLayout(False)
        Me.frameTrace.PerformLayout()
        CType(Me.comboWinLogLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboReportingLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudPurgeLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblTechSupport As System.Windows.Forms.Label
    Public WithEvents frameTrace As System.Windows.Forms.GroupBox
    Public WithEvents lblReportingLevel As System.Windows.Forms.Label
    Public WithEvents lblPurgeLog As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblWinLogLevel As System.Windows.Forms.Label
    Friend WithEvents chkTraceWrap As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceJobs As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceUserInterface As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceScheduler As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkPurgeLog As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboWinLogLevel As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboReportingLevel As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents nudPurgeLog As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents lblTraceOutput As System.Windows.Forms.Label
    Friend WithEvents txtUITraceFolder As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblUITraceFolder As System.Windows.Forms.Label
    Friend WithEvents cmdUITraceBrowseFolder As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdResetTracing As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtTraceOutput As Infragistics.Win.UltraWinEditors.UltraTextEditor
End Class
