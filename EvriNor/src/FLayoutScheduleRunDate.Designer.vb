Partial Class FLayoutScheduleRunDate
#Region "Windows Form Designer generated code "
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

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleRunDate))
		Me.ToolTip = New System.Windows.Forms.ToolTip(components)
		Me.lblRunDateWizard = New System.Windows.Forms.Label
		Me.chkHold = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
		Me.dtpRunTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpRunDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		CType(Me.chkHold, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRunTime, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRunDate, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lblRunDateWizard
		'
		resources.ApplyResources(Me.lblRunDateWizard, "lblRunDateWizard")
		Me.lblRunDateWizard.BackColor = System.Drawing.Color.Transparent
		Me.lblRunDateWizard.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRunDateWizard.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRunDateWizard.Name = "lblRunDateWizard"
		'
		'chkHold
		'
		resources.ApplyResources(Me.chkHold, "chkHold")
		Me.chkHold.BackColor = System.Drawing.Color.Transparent
		Me.chkHold.BackColorInternal = System.Drawing.Color.Transparent
		Me.chkHold.Name = "chkHold"
		Me.chkHold.UseMnemonics = True
		'
		'dtpRunTime
		'
		resources.ApplyResources(Me.dtpRunTime, "dtpRunTime")
		Me.dtpRunTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpRunTime.MaskInput = "{time}"
		Me.dtpRunTime.Name = "dtpRunTime"
		Me.dtpRunTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpRunTime.SpinWrap = True
		'
		'dtpRunDate
		'
		resources.ApplyResources(Me.dtpRunDate, "dtpRunDate")
		Me.dtpRunDate.MaskInput = "{date}"
		Me.dtpRunDate.Name = "dtpRunDate"
		Me.dtpRunDate.SpinWrap = True
		'
		'FLayoutScheduleRunDate
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.dtpRunTime)
		Me.Controls.Add(Me.dtpRunDate)
		Me.Controls.Add(Me.chkHold)
		Me.Controls.Add(Me.lblRunDateWizard)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutScheduleRunDate"
		CType(Me.chkHold, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRunTime, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRunDate, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents lblRunDateWizard As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents chkHold As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents dtpRunTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents dtpRunDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
#End Region 
End Class
