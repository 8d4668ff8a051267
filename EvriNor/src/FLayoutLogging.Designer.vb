<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutLogging
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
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
    Public WithEvents lblTechSupport As System.Windows.Forms.Label
    Public WithEvents frameTrace As System.Windows.Forms.GroupBox
    Public WithEvents lblReportingLevel As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblWinLogLevel As System.Windows.Forms.Label
    Friend WithEvents chkTraceWrap As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceJobs As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboWinLogLevel As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboReportingLevel As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents lblTraceOutput As System.Windows.Forms.Label
    Friend WithEvents txtTraceOutput As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents chkTraceSession As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceSockets As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceControl As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkFileStatistics As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTraceDriver As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutLogging))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtTraceOutput = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.chkTraceWrap = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkFileStatistics = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.frameTrace = New System.Windows.Forms.GroupBox
        Me.chkTraceDriver = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceControl = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceSockets = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkTraceSession = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblTraceOutput = New System.Windows.Forms.Label
        Me.chkTraceJobs = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblTechSupport = New System.Windows.Forms.Label
        Me.lblWinLogLevel = New System.Windows.Forms.Label
        Me.lblReportingLevel = New System.Windows.Forms.Label
        Me.comboWinLogLevel = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.comboReportingLevel = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        CType(Me.txtTraceOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameTrace.SuspendLayout()
        CType(Me.comboWinLogLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboReportingLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtTraceOutput
        '
        resources.ApplyResources(Me.txtTraceOutput, "txtTraceOutput")
        Me.txtTraceOutput.Name = "txtTraceOutput"
        Me.ToolTip.SetToolTip(Me.txtTraceOutput, resources.GetString("txtTraceOutput.ToolTip"))
        '
        'chkTraceWrap
        '
        resources.ApplyResources(Me.chkTraceWrap, "chkTraceWrap")
        Me.chkTraceWrap.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceWrap.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTraceWrap.Name = "chkTraceWrap"
        Me.ToolTip.SetToolTip(Me.chkTraceWrap, resources.GetString("chkTraceWrap.ToolTip"))
        '
        'chkFileStatistics
        '
        resources.ApplyResources(Me.chkFileStatistics, "chkFileStatistics")
        Me.chkFileStatistics.BackColor = System.Drawing.Color.Transparent
        Me.chkFileStatistics.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkFileStatistics.Name = "chkFileStatistics"
        Me.ToolTip.SetToolTip(Me.chkFileStatistics, resources.GetString("chkFileStatistics.ToolTip"))
        '
        'frameTrace
        '
        resources.ApplyResources(Me.frameTrace, "frameTrace")
        Me.frameTrace.BackColor = System.Drawing.Color.Transparent
        Me.frameTrace.Controls.Add(Me.chkTraceDriver)
        Me.frameTrace.Controls.Add(Me.chkTraceControl)
        Me.frameTrace.Controls.Add(Me.chkTraceSockets)
        Me.frameTrace.Controls.Add(Me.chkTraceSession)
        Me.frameTrace.Controls.Add(Me.txtTraceOutput)
        Me.frameTrace.Controls.Add(Me.lblTraceOutput)
        Me.frameTrace.Controls.Add(Me.chkTraceJobs)
        Me.frameTrace.Controls.Add(Me.chkTraceWrap)
        Me.frameTrace.Controls.Add(Me.lblTechSupport)
        Me.frameTrace.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameTrace.Name = "frameTrace"
        Me.frameTrace.TabStop = False
        '
        'chkTraceDriver
        '
        resources.ApplyResources(Me.chkTraceDriver, "chkTraceDriver")
        Me.chkTraceDriver.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceDriver.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTraceDriver.Name = "chkTraceDriver"
        '
        'chkTraceControl
        '
        resources.ApplyResources(Me.chkTraceControl, "chkTraceControl")
        Me.chkTraceControl.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceControl.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTraceControl.Name = "chkTraceControl"
        '
        'chkTraceSockets
        '
        resources.ApplyResources(Me.chkTraceSockets, "chkTraceSockets")
        Me.chkTraceSockets.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceSockets.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTraceSockets.Name = "chkTraceSockets"
        '
        'chkTraceSession
        '
        Me.chkTraceSession.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceSession.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkTraceSession, "chkTraceSession")
        Me.chkTraceSession.Name = "chkTraceSession"
        '
        'lblTraceOutput
        '
        resources.ApplyResources(Me.lblTraceOutput, "lblTraceOutput")
        Me.lblTraceOutput.Name = "lblTraceOutput"
        '
        'chkTraceJobs
        '
        Me.chkTraceJobs.BackColor = System.Drawing.Color.Transparent
        Me.chkTraceJobs.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkTraceJobs, "chkTraceJobs")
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
        'comboWinLogLevel
        '
        resources.ApplyResources(Me.comboWinLogLevel, "comboWinLogLevel")
        Me.comboWinLogLevel.DropDownListWidth = -1
        Me.comboWinLogLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboWinLogLevel.Name = "comboWinLogLevel"
        '
        'comboReportingLevel
        '
        resources.ApplyResources(Me.comboReportingLevel, "comboReportingLevel")
        Me.comboReportingLevel.DropDownListWidth = -1
        Me.comboReportingLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboReportingLevel.Name = "comboReportingLevel"
        '
        'FLayoutLogging
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkFileStatistics)
        Me.Controls.Add(Me.comboReportingLevel)
        Me.Controls.Add(Me.comboWinLogLevel)
        Me.Controls.Add(Me.frameTrace)
        Me.Controls.Add(Me.lblWinLogLevel)
        Me.Controls.Add(Me.lblReportingLevel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutLogging"
        CType(Me.txtTraceOutput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameTrace.ResumeLayout(False)
        Me.frameTrace.PerformLayout()
        CType(Me.comboWinLogLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboReportingLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
