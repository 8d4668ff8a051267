<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMonitorInterval
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
    '*** Start of Visual Basic 6 Designer Code ***
	Public WithEvents lblFilterFileSize As System.Windows.Forms.Label
    Public WithEvents lblPriority As System.Windows.Forms.Label
	Public WithEvents lblEndTime As System.Windows.Forms.Label
	Public WithEvents lblStartTime As System.Windows.Forms.Label
	Public WithEvents lblDays As System.Windows.Forms.Label
	'*** End of Visual Basic 6 Designer Code ***
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMonitorInterval))
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.chkWeekdays = New System.Windows.Forms.CheckedListBox()
		Me.cmdSelectAll = New Infragistics.Win.Misc.UltraButton()
		Me.cmdInvert = New Infragistics.Win.Misc.UltraButton()
		Me.lblFilterFileSize = New System.Windows.Forms.Label()
		Me.lblPriority = New System.Windows.Forms.Label()
		Me.lblEndTime = New System.Windows.Forms.Label()
		Me.lblStartTime = New System.Windows.Forms.Label()
		Me.lblDays = New System.Windows.Forms.Label()
		Me.cmdOK = New Infragistics.Win.Misc.UltraButton()
		Me.cmdCancel = New Infragistics.Win.Misc.UltraButton()
		Me.comboPriority = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
		Me.comboFilterFileSize = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
		Me.nudFilterFileSize = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
		Me.dtpEndTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
		Me.dtpStartTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
		CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.comboFilterFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.nudFilterFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpEndTime, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.dtpStartTime, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'ToolTip
		'
		Me.ToolTip.AutoPopDelay = 20000
		Me.ToolTip.InitialDelay = 500
		Me.ToolTip.ReshowDelay = 100
		'
		'chkWeekdays
		'
		resources.ApplyResources(Me.chkWeekdays, "chkWeekdays")
		Me.chkWeekdays.BackColor = System.Drawing.SystemColors.Control
		Me.chkWeekdays.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.chkWeekdays.CheckOnClick = True
		Me.chkWeekdays.Items.AddRange(New Object() {resources.GetString("chkWeekdays.Items"), resources.GetString("chkWeekdays.Items1"), resources.GetString("chkWeekdays.Items2"), resources.GetString("chkWeekdays.Items3"), resources.GetString("chkWeekdays.Items4"), resources.GetString("chkWeekdays.Items5"), resources.GetString("chkWeekdays.Items6")})
		Me.chkWeekdays.Name = "chkWeekdays"
		Me.ToolTip.SetToolTip(Me.chkWeekdays, resources.GetString("chkWeekdays.ToolTip"))
		'
		'cmdSelectAll
		'
		resources.ApplyResources(Me.cmdSelectAll, "cmdSelectAll")
		Me.cmdSelectAll.Name = "cmdSelectAll"
		Me.ToolTip.SetToolTip(Me.cmdSelectAll, resources.GetString("cmdSelectAll.ToolTip"))
		Me.cmdSelectAll.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
		'
		'cmdInvert
		'
		resources.ApplyResources(Me.cmdInvert, "cmdInvert")
		Me.cmdInvert.Name = "cmdInvert"
		Me.ToolTip.SetToolTip(Me.cmdInvert, resources.GetString("cmdInvert.ToolTip"))
		Me.cmdInvert.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
		'
		'lblFilterFileSize
		'
		Me.lblFilterFileSize.BackColor = System.Drawing.Color.Transparent
		Me.lblFilterFileSize.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFilterFileSize.ForeColor = System.Drawing.SystemColors.ControlText
		resources.ApplyResources(Me.lblFilterFileSize, "lblFilterFileSize")
		Me.lblFilterFileSize.Name = "lblFilterFileSize"
		'
		'lblPriority
		'
		Me.lblPriority.BackColor = System.Drawing.Color.Transparent
		Me.lblPriority.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblPriority.ForeColor = System.Drawing.SystemColors.ControlText
		resources.ApplyResources(Me.lblPriority, "lblPriority")
		Me.lblPriority.Name = "lblPriority"
		'
		'lblEndTime
		'
		resources.ApplyResources(Me.lblEndTime, "lblEndTime")
		Me.lblEndTime.BackColor = System.Drawing.Color.Transparent
		Me.lblEndTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblEndTime.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblEndTime.Name = "lblEndTime"
		'
		'lblStartTime
		'
		resources.ApplyResources(Me.lblStartTime, "lblStartTime")
		Me.lblStartTime.BackColor = System.Drawing.Color.Transparent
		Me.lblStartTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblStartTime.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblStartTime.Name = "lblStartTime"
		'
		'lblDays
		'
		resources.ApplyResources(Me.lblDays, "lblDays")
		Me.lblDays.BackColor = System.Drawing.Color.Transparent
		Me.lblDays.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblDays.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblDays.Name = "lblDays"
		'
		'cmdOK
		'
		resources.ApplyResources(Me.cmdOK, "cmdOK")
		Me.cmdOK.Name = "cmdOK"
		'
		'cmdCancel
		'
		resources.ApplyResources(Me.cmdCancel, "cmdCancel")
		Me.cmdCancel.CausesValidation = False
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Name = "cmdCancel"
		'
		'comboPriority
		'
		resources.ApplyResources(Me.comboPriority, "comboPriority")
		Me.comboPriority.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
		Me.comboPriority.Name = "comboPriority"
		Me.comboPriority.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
		'
		'comboFilterFileSize
		'
		resources.ApplyResources(Me.comboFilterFileSize, "comboFilterFileSize")
		Me.comboFilterFileSize.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
		Me.comboFilterFileSize.Name = "comboFilterFileSize"
		Me.comboFilterFileSize.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
		'
		'nudFilterFileSize
		'
		resources.ApplyResources(Me.nudFilterFileSize, "nudFilterFileSize")
		Me.nudFilterFileSize.FormatString = ""
		Me.nudFilterFileSize.MaskInput = "{LOC}nn,nnn,nnnKB"
		Me.nudFilterFileSize.MinValue = 0
		Me.nudFilterFileSize.Name = "nudFilterFileSize"
		Me.nudFilterFileSize.PromptChar = " "c
		Me.nudFilterFileSize.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		'
		'dtpEndTime
		'
		resources.ApplyResources(Me.dtpEndTime, "dtpEndTime")
		Me.dtpEndTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpEndTime.FormatString = ""
		Me.dtpEndTime.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
		Me.dtpEndTime.MaskInput = "{time}"
		Me.dtpEndTime.Name = "dtpEndTime"
		Me.dtpEndTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpEndTime.SpinWrap = True
		'
		'dtpStartTime
		'
		resources.ApplyResources(Me.dtpStartTime, "dtpStartTime")
		Me.dtpStartTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
		Me.dtpStartTime.FormatString = ""
		Me.dtpStartTime.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
		Me.dtpStartTime.MaskInput = "{time}"
		Me.dtpStartTime.Name = "dtpStartTime"
		Me.dtpStartTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
		Me.dtpStartTime.SpinWrap = True
		'
		'FMonitorInterval
		'
		Me.AcceptButton = Me.cmdOK
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.CancelButton = Me.cmdCancel
		Me.Controls.Add(Me.cmdInvert)
		Me.Controls.Add(Me.dtpStartTime)
		Me.Controls.Add(Me.dtpEndTime)
		Me.Controls.Add(Me.nudFilterFileSize)
		Me.Controls.Add(Me.comboFilterFileSize)
		Me.Controls.Add(Me.comboPriority)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.cmdSelectAll)
		Me.Controls.Add(Me.chkWeekdays)
		Me.Controls.Add(Me.lblFilterFileSize)
		Me.Controls.Add(Me.lblPriority)
		Me.Controls.Add(Me.lblEndTime)
		Me.Controls.Add(Me.lblStartTime)
		Me.Controls.Add(Me.lblDays)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FMonitorInterval"
		Me.ShowInTaskbar = False
		CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.comboFilterFileSize, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.nudFilterFileSize, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpEndTime, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.dtpStartTime, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
#End Region
	Friend WithEvents chkWeekdays As System.Windows.Forms.CheckedListBox
	Friend WithEvents cmdSelectAll As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents comboPriority As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboFilterFileSize As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents nudFilterFileSize As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents dtpEndTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents dtpStartTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdInvert As Infragistics.Win.Misc.UltraButton
End Class
