Partial Class FLayoutRuleDates
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso Not components Is Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleDates))
		Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblRelativeHrsMins = New System.Windows.Forms.Label
		Me.lblRelativeDays1 = New System.Windows.Forms.Label
		Me.lblRelativeAgo = New System.Windows.Forms.Label
		Me.lblRelativeDays2 = New System.Windows.Forms.Label
		Me.lblRangeAnd = New System.Windows.Forms.Label
		Me.lblRelativeAnd = New System.Windows.Forms.Label
		Me.lblDateFilter = New System.Windows.Forms.Label
		Me.dtpRangeFrom = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpRangeTo = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpRelativeToHrMin = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.dtpRelativeFromHrMin = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
		Me.nudRelativeFromDays = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
		Me.nudRelativeToDays = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
		Me.optsDates = New Infragistics.Win.UltraWinEditors.UltraOptionSet
		Me.optsDateRelative = New Infragistics.Win.UltraWinEditors.UltraOptionSet
		CType(Me.dtpRangeFrom, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRangeTo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRelativeToHrMin, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpRelativeFromHrMin, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudRelativeFromDays, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudRelativeToDays, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optsDates, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.optsDateRelative, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		resources.ApplyResources(Me.lblRelativeHrsMins, "lblRelativeHrsMins")
		Me.lblRelativeHrsMins.BackColor = System.Drawing.Color.Transparent
		Me.lblRelativeHrsMins.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRelativeHrsMins.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRelativeHrsMins.Name = "lblRelativeHrsMins"
		Me.lblRelativeDays1.BackColor = System.Drawing.Color.Transparent
		Me.lblRelativeDays1.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.lblRelativeDays1, "lblRelativeDays1")
		Me.lblRelativeDays1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRelativeDays1.Name = "lblRelativeDays1"
		resources.ApplyResources(Me.lblRelativeAgo, "lblRelativeAgo")
		Me.lblRelativeAgo.BackColor = System.Drawing.Color.Transparent
		Me.lblRelativeAgo.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRelativeAgo.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRelativeAgo.Name = "lblRelativeAgo"
		Me.lblRelativeDays2.BackColor = System.Drawing.Color.Transparent
		Me.lblRelativeDays2.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.lblRelativeDays2, "lblRelativeDays2")
		Me.lblRelativeDays2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRelativeDays2.Name = "lblRelativeDays2"
		Me.lblRangeAnd.BackColor = System.Drawing.Color.Transparent
		Me.lblRangeAnd.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.lblRangeAnd, "lblRangeAnd")
		Me.lblRangeAnd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRangeAnd.Name = "lblRangeAnd"
		Me.lblRelativeAnd.BackColor = System.Drawing.Color.Transparent
		Me.lblRelativeAnd.Cursor = System.Windows.Forms.Cursors.Default
		resources.ApplyResources(Me.lblRelativeAnd, "lblRelativeAnd")
		Me.lblRelativeAnd.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRelativeAnd.Name = "lblRelativeAnd"
		resources.ApplyResources(Me.lblDateFilter, "lblDateFilter")
		Me.lblDateFilter.BackColor = System.Drawing.Color.Transparent
		Me.lblDateFilter.Name = "lblDateFilter"
		resources.ApplyResources(Me.dtpRangeFrom, "dtpRangeFrom")
		Me.dtpRangeFrom.MaskInput = "{date}"
		Me.dtpRangeFrom.Name = "dtpRangeFrom"
		resources.ApplyResources(Me.dtpRangeTo, "dtpRangeTo")
		Me.dtpRangeTo.MaskInput = "{date}"
		Me.dtpRangeTo.Name = "dtpRangeTo"
		resources.ApplyResources(Me.dtpRelativeToHrMin, "dtpRelativeToHrMin")
		Me.dtpRelativeToHrMin.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpRelativeToHrMin.MaskInput = "{LOC}hh:mm"
		Me.dtpRelativeToHrMin.Name = "dtpRelativeToHrMin"
		Me.dtpRelativeToHrMin.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
		Me.dtpRelativeToHrMin.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpRelativeToHrMin.SpinWrap = True
		resources.ApplyResources(Me.dtpRelativeFromHrMin, "dtpRelativeFromHrMin")
		Me.dtpRelativeFromHrMin.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpRelativeFromHrMin.MaskInput = "{LOC}hh:mm"
		Me.dtpRelativeFromHrMin.Name = "dtpRelativeFromHrMin"
		Me.dtpRelativeFromHrMin.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
		Me.dtpRelativeFromHrMin.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpRelativeFromHrMin.SpinWrap = True
		resources.ApplyResources(Me.nudRelativeFromDays, "nudRelativeFromDays")
		Me.nudRelativeFromDays.MaskInput = "{LOC}nn,nnn,nnn"
		Me.nudRelativeFromDays.MaxValue = 9999
		Me.nudRelativeFromDays.MinValue = 0
		Me.nudRelativeFromDays.Name = "nudRelativeFromDays"
		Me.nudRelativeFromDays.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
		Me.nudRelativeFromDays.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		resources.ApplyResources(Me.nudRelativeToDays, "nudRelativeToDays")
		Me.nudRelativeToDays.MaskInput = "{LOC}nn,nnn,nnn"
		Me.nudRelativeToDays.MaxValue = 9999
		Me.nudRelativeToDays.MinValue = 0
		Me.nudRelativeToDays.Name = "nudRelativeToDays"
		Me.nudRelativeToDays.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
		Me.nudRelativeToDays.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		resources.ApplyResources(Me.optsDates, "optsDates")
		Me.optsDates.BackColor = System.Drawing.Color.Transparent
		Me.optsDates.BackColorInternal = System.Drawing.Color.Transparent
		Me.optsDates.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		ValueListItem1.DataValue = 0
		resources.ApplyResources(ValueListItem1, "ValueListItem1")
		ValueListItem1.ForceApplyResources = ""
		ValueListItem2.DataValue = 1
		resources.ApplyResources(ValueListItem2, "ValueListItem2")
		ValueListItem2.ForceApplyResources = ""
		Me.optsDates.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
		Me.optsDates.ItemSpacingVertical = 16
		Me.optsDates.MaxColumnWidth = 2000
		Me.optsDates.Name = "optsDates"
		Me.optsDates.TextIndentation = 4
		Me.optsDates.UseMnemonics = True
		resources.ApplyResources(Me.optsDateRelative, "optsDateRelative")
		Me.optsDateRelative.BackColor = System.Drawing.Color.Transparent
		Me.optsDateRelative.BackColorInternal = System.Drawing.Color.Transparent
		Me.optsDateRelative.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
		ValueListItem3.DataValue = 2
		resources.ApplyResources(ValueListItem3, "ValueListItem3")
		ValueListItem3.ForceApplyResources = ""
		Me.optsDateRelative.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem3})
		Me.optsDateRelative.ItemSpacingVertical = 16
		Me.optsDateRelative.MaxColumnWidth = 2000
		Me.optsDateRelative.Name = "optsDateRelative"
		Me.optsDateRelative.TextIndentation = 4
		Me.optsDateRelative.UseMnemonics = True
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.optsDateRelative)
		Me.Controls.Add(Me.optsDates)
		Me.Controls.Add(Me.nudRelativeToDays)
		Me.Controls.Add(Me.nudRelativeFromDays)
		Me.Controls.Add(Me.dtpRelativeFromHrMin)
		Me.Controls.Add(Me.dtpRelativeToHrMin)
		Me.Controls.Add(Me.dtpRangeTo)
		Me.Controls.Add(Me.dtpRangeFrom)
		Me.Controls.Add(Me.lblDateFilter)
		Me.Controls.Add(Me.lblRelativeHrsMins)
		Me.Controls.Add(Me.lblRelativeDays1)
		Me.Controls.Add(Me.lblRelativeAgo)
		Me.Controls.Add(Me.lblRelativeDays2)
		Me.Controls.Add(Me.lblRangeAnd)
		Me.Controls.Add(Me.lblRelativeAnd)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutRuleDates"
		CType(Me.dtpRangeFrom, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRangeTo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRelativeToHrMin, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpRelativeFromHrMin, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.nudRelativeFromDays, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.nudRelativeToDays, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optsDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.optsDateRelative, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Public WithEvents lblRelativeHrsMins As System.Windows.Forms.Label
	Public WithEvents lblRelativeDays1 As System.Windows.Forms.Label
	Public WithEvents lblRelativeAgo As System.Windows.Forms.Label
	Public WithEvents lblRelativeDays2 As System.Windows.Forms.Label
	Public WithEvents lblRangeAnd As System.Windows.Forms.Label
	Public WithEvents lblRelativeAnd As System.Windows.Forms.Label
	Friend WithEvents lblDateFilter As System.Windows.Forms.Label
	Friend WithEvents dtpRangeFrom As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents dtpRangeTo As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents dtpRelativeToHrMin As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents dtpRelativeFromHrMin As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
	Friend WithEvents nudRelativeFromDays As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Friend WithEvents nudRelativeToDays As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Friend WithEvents optsDates As Infragistics.Win.UltraWinEditors.UltraOptionSet
	Friend WithEvents optsDateRelative As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region
End Class
