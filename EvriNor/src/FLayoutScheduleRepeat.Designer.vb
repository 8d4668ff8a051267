Partial Class FLayoutScheduleRepeat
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleRepeat))
		Me.ToolTip = New System.Windows.Forms.ToolTip(components)
		Me.lineSchedRetry2 = New System.Windows.Forms.Label
		Me.lineSchedRetry1 = New System.Windows.Forms.Label
		Me.lblSchedRetryWait = New System.Windows.Forms.Label
		Me.lblSchedRetryCount = New System.Windows.Forms.Label
		Me.lblRepeatFrom = New System.Windows.Forms.Label
		Me.lblRepeatUntil = New System.Windows.Forms.Label
		Me.lblRepeatInterval = New System.Windows.Forms.Label
		Me.lblStartTimeEachDay = New System.Windows.Forms.Label
		Me.chkRepeat = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
		Me.comboRepeatFrom = New Infragistics.Win.UltraWinEditors.UltraComboEditor
		Me.dtpRepeatUntil = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpDailyRunTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpRepeatInterval = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpSchedRetryWait = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.nudSchedRetryCount = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
		CType(Me.chkRepeat, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.comboRepeatFrom, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRepeatUntil, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpDailyRunTime, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRepeatInterval, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpSchedRetryWait, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudSchedRetryCount, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lineSchedRetry2
		'
		resources.ApplyResources(Me.lineSchedRetry2, "lineSchedRetry2")
		Me.lineSchedRetry2.BackColor = System.Drawing.SystemColors.ControlLight
		Me.lineSchedRetry2.Name = "lineSchedRetry2"
		'
		'lineSchedRetry1
		'
		resources.ApplyResources(Me.lineSchedRetry1, "lineSchedRetry1")
		Me.lineSchedRetry1.BackColor = System.Drawing.SystemColors.ControlDark
		Me.lineSchedRetry1.Name = "lineSchedRetry1"
		'
		'lblSchedRetryWait
		'
		resources.ApplyResources(Me.lblSchedRetryWait, "lblSchedRetryWait")
		Me.lblSchedRetryWait.BackColor = System.Drawing.Color.Transparent
		Me.lblSchedRetryWait.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSchedRetryWait.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSchedRetryWait.Name = "lblSchedRetryWait"
		'
		'lblSchedRetryCount
		'
		resources.ApplyResources(Me.lblSchedRetryCount, "lblSchedRetryCount")
		Me.lblSchedRetryCount.BackColor = System.Drawing.Color.Transparent
		Me.lblSchedRetryCount.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSchedRetryCount.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblSchedRetryCount.Name = "lblSchedRetryCount"
		'
		'lblRepeatFrom
		'
		resources.ApplyResources(Me.lblRepeatFrom, "lblRepeatFrom")
		Me.lblRepeatFrom.BackColor = System.Drawing.Color.Transparent
		Me.lblRepeatFrom.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRepeatFrom.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRepeatFrom.Name = "lblRepeatFrom"
		'
		'lblRepeatUntil
		'
		resources.ApplyResources(Me.lblRepeatUntil, "lblRepeatUntil")
		Me.lblRepeatUntil.BackColor = System.Drawing.Color.Transparent
		Me.lblRepeatUntil.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRepeatUntil.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRepeatUntil.Name = "lblRepeatUntil"
		'
		'lblRepeatInterval
		'
		resources.ApplyResources(Me.lblRepeatInterval, "lblRepeatInterval")
		Me.lblRepeatInterval.BackColor = System.Drawing.Color.Transparent
		Me.lblRepeatInterval.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRepeatInterval.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRepeatInterval.Name = "lblRepeatInterval"
		'
		'lblStartTimeEachDay
		'
		resources.ApplyResources(Me.lblStartTimeEachDay, "lblStartTimeEachDay")
		Me.lblStartTimeEachDay.BackColor = System.Drawing.Color.Transparent
		Me.lblStartTimeEachDay.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStartTimeEachDay.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStartTimeEachDay.Name = "lblStartTimeEachDay"
		'
		'chkRepeat
		'
		resources.ApplyResources(Me.chkRepeat, "chkRepeat")
		Me.chkRepeat.BackColor = System.Drawing.Color.Transparent
		Me.chkRepeat.BackColorInternal = System.Drawing.Color.Transparent
		Me.chkRepeat.Name = "chkRepeat"
		Me.chkRepeat.UseMnemonics = True
		'
		'comboRepeatFrom
		'
		resources.ApplyResources(Me.comboRepeatFrom, "comboRepeatFrom")
		Me.comboRepeatFrom.DropDownListWidth = -1
		Me.comboRepeatFrom.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
		Me.comboRepeatFrom.Name = "comboRepeatFrom"
		'
		'dtpRepeatUntil
		'
		resources.ApplyResources(Me.dtpRepeatUntil, "dtpRepeatUntil")
		Me.dtpRepeatUntil.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpRepeatUntil.MaskInput = "{time}"
		Me.dtpRepeatUntil.Name = "dtpRepeatUntil"
		Me.dtpRepeatUntil.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpRepeatUntil.SpinWrap = True
		'
		'dtpDailyRunTime
		'
		resources.ApplyResources(Me.dtpDailyRunTime, "dtpDailyRunTime")
		Me.dtpDailyRunTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpDailyRunTime.MaskInput = "{time}"
		Me.dtpDailyRunTime.Name = "dtpDailyRunTime"
		Me.dtpDailyRunTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpDailyRunTime.SpinWrap = True
		'
		'dtpRepeatInterval
		'
		resources.ApplyResources(Me.dtpRepeatInterval, "dtpRepeatInterval")
		Me.dtpRepeatInterval.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpRepeatInterval.MaskInput = "{LOC}hh:mm"
		Me.dtpRepeatInterval.Name = "dtpRepeatInterval"
		Me.dtpRepeatInterval.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpRepeatInterval.SpinWrap = True
		'
		'dtpSchedRetryWait
		'
		resources.ApplyResources(Me.dtpSchedRetryWait, "dtpSchedRetryWait")
		Me.dtpSchedRetryWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpSchedRetryWait.MaskInput = "{LOC}hh:mm"
		Me.dtpSchedRetryWait.Name = "dtpSchedRetryWait"
		Me.dtpSchedRetryWait.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpSchedRetryWait.SpinWrap = True
		'
		'nudSchedRetryCount
		'
		resources.ApplyResources(Me.nudSchedRetryCount, "nudSchedRetryCount")
		Me.nudSchedRetryCount.MaskInput = "{LOC}nn,nnn,nnn"
		Me.nudSchedRetryCount.MinValue = 0
		Me.nudSchedRetryCount.Name = "nudSchedRetryCount"
		Me.nudSchedRetryCount.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
		Me.nudSchedRetryCount.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		'
		'FLayoutScheduleRepeat
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.nudSchedRetryCount)
		Me.Controls.Add(Me.dtpSchedRetryWait)
		Me.Controls.Add(Me.dtpRepeatInterval)
		Me.Controls.Add(Me.dtpDailyRunTime)
		Me.Controls.Add(Me.dtpRepeatUntil)
		Me.Controls.Add(Me.comboRepeatFrom)
		Me.Controls.Add(Me.chkRepeat)
		Me.Controls.Add(Me.lineSchedRetry2)
		Me.Controls.Add(Me.lineSchedRetry1)
		Me.Controls.Add(Me.lblSchedRetryWait)
		Me.Controls.Add(Me.lblSchedRetryCount)
		Me.Controls.Add(Me.lblRepeatFrom)
		Me.Controls.Add(Me.lblRepeatUntil)
		Me.Controls.Add(Me.lblRepeatInterval)
		Me.Controls.Add(Me.lblStartTimeEachDay)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutScheduleRepeat"
		CType(Me.chkRepeat, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.comboRepeatFrom, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRepeatUntil, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpDailyRunTime, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRepeatInterval, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpSchedRetryWait, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.nudSchedRetryCount, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Public WithEvents lineSchedRetry2 As System.Windows.Forms.Label
	Public WithEvents lineSchedRetry1 As System.Windows.Forms.Label
	Public WithEvents lblSchedRetryWait As System.Windows.Forms.Label
	Public WithEvents lblSchedRetryCount As System.Windows.Forms.Label
	Public WithEvents lblRepeatFrom As System.Windows.Forms.Label
	Public WithEvents lblRepeatUntil As System.Windows.Forms.Label
	Public WithEvents lblRepeatInterval As System.Windows.Forms.Label
	Public WithEvents lblStartTimeEachDay As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents chkRepeat As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents comboRepeatFrom As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents dtpDailyRunTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents dtpRepeatInterval As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents dtpSchedRetryWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents nudSchedRetryCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Friend WithEvents dtpRepeatUntil As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
#End Region 
End Class
