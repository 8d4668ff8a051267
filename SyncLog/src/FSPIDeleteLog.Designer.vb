<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPIDeleteLog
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
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Public WithEvents lblDetailLevel As System.Windows.Forms.Label
	Public WithEvents lblOlderDays As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
Me.components = New System.ComponentModel.Container()
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIDeleteLog))
Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
Me.lblDetailLevel = New System.Windows.Forms.Label
Me.lblOlderDays = New System.Windows.Forms.Label
Me.cmdDelete = New Infragistics.Win.Misc.UltraButton
Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
Me.nudOlderDays = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
Me.chkExclude = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
Me.cmbDetailLevel = New Infragistics.Win.UltraWinEditors.UltraComboEditor
Me.optsDelete = New Infragistics.Win.UltraWinEditors.UltraOptionSet
CType(Me.nudOlderDays, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.cmbDetailLevel, System.ComponentModel.ISupportInitialize).BeginInit()
CType(Me.optsDelete, System.ComponentModel.ISupportInitialize).BeginInit()
Me.SuspendLayout()
'
'lblDetailLevel
'
resources.ApplyResources(Me.lblDetailLevel, "lblDetailLevel")
Me.lblDetailLevel.BackColor = System.Drawing.Color.Transparent
Me.lblDetailLevel.Cursor = System.Windows.Forms.Cursors.Default
Me.lblDetailLevel.ForeColor = System.Drawing.SystemColors.ControlText
Me.lblDetailLevel.Name = "lblDetailLevel"
'
'lblOlderDays
'
resources.ApplyResources(Me.lblOlderDays, "lblOlderDays")
Me.lblOlderDays.BackColor = System.Drawing.Color.Transparent
Me.lblOlderDays.Cursor = System.Windows.Forms.Cursors.Default
Me.lblOlderDays.ForeColor = System.Drawing.SystemColors.ControlText
Me.lblOlderDays.Name = "lblOlderDays"
'
'cmdDelete
'
resources.ApplyResources(Me.cmdDelete, "cmdDelete")
Me.cmdDelete.Name = "cmdDelete"
'
'cmdCancel
'
resources.ApplyResources(Me.cmdCancel, "cmdCancel")
Me.cmdCancel.CausesValidation = False
Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
Me.cmdCancel.Name = "cmdCancel"
'
'nudOlderDays
'
resources.ApplyResources(Me.nudOlderDays, "nudOlderDays")
Me.nudOlderDays.MinValue = 0
Me.nudOlderDays.Name = "nudOlderDays"
Me.nudOlderDays.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
Me.nudOlderDays.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnterOrFocus
'
'chkExclude
'
resources.ApplyResources(Me.chkExclude, "chkExclude")
Me.chkExclude.BackColor = System.Drawing.Color.Transparent
Me.chkExclude.BackColorInternal = System.Drawing.Color.Transparent
Me.chkExclude.Name = "chkExclude"
'
'cmbDetailLevel
'
resources.ApplyResources(Me.cmbDetailLevel, "cmbDetailLevel")
Me.cmbDetailLevel.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
Me.cmbDetailLevel.Name = "cmbDetailLevel"
'
'optsDelete
'
resources.ApplyResources(Me.optsDelete, "optsDelete")
Me.optsDelete.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
ValueListItem1.DataValue = 0
resources.ApplyResources(ValueListItem1, "ValueListItem1")
ValueListItem2.DataValue = 1
resources.ApplyResources(ValueListItem2, "ValueListItem2")
ValueListItem3.DataValue = 2
resources.ApplyResources(ValueListItem3, "ValueListItem3")
Me.optsDelete.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3})
Me.optsDelete.ItemSpacingVertical = 12
Me.optsDelete.MaxColumnWidth = 2000
Me.optsDelete.Name = "optsDelete"
'
'FSPIDeleteLog
'
Me.AcceptButton = Me.cmdDelete
resources.ApplyResources(Me, "$this")
Me.BackColor = System.Drawing.SystemColors.Control
Me.CancelButton = Me.cmdCancel
Me.Controls.Add(Me.optsDelete)
Me.Controls.Add(Me.cmbDetailLevel)
Me.Controls.Add(Me.chkExclude)
Me.Controls.Add(Me.nudOlderDays)
Me.Controls.Add(Me.cmdCancel)
Me.Controls.Add(Me.cmdDelete)
Me.Controls.Add(Me.lblDetailLevel)
Me.Controls.Add(Me.lblOlderDays)
Me.Cursor = System.Windows.Forms.Cursors.Default
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "FSPIDeleteLog"
Me.ShowInTaskbar = False
CType(Me.nudOlderDays, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.cmbDetailLevel, System.ComponentModel.ISupportInitialize).EndInit()
CType(Me.optsDelete, System.ComponentModel.ISupportInitialize).EndInit()
Me.ResumeLayout(False)
Me.PerformLayout()

End Sub
	Friend WithEvents cmdDelete As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
	Friend WithEvents nudOlderDays As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Friend WithEvents chkExclude As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents cmbDetailLevel As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents optsDelete As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region 
End Class
