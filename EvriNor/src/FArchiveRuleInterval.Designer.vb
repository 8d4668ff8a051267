<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FArchiveRuleInterval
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
	Public WithEvents lblMaxVersions As System.Windows.Forms.Label
	Public WithEvents lblIntervalEndingAge As System.Windows.Forms.Label
	Friend WithEvents chkNeverEnds As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
	Friend WithEvents comboUnits As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents nudMaxVersions As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	Friend WithEvents nudCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FArchiveRuleInterval))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMaxVersions = New System.Windows.Forms.Label()
        Me.lblIntervalEndingAge = New System.Windows.Forms.Label()
        Me.chkNeverEnds = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.cmdOK = New Infragistics.Win.Misc.UltraButton()
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton()
        Me.comboUnits = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.nudMaxVersions = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.nudCount = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        CType(Me.comboUnits, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxVersions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 20000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'lblMaxVersions
        '
        Me.lblMaxVersions.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxVersions.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxVersions.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblMaxVersions, "lblMaxVersions")
        Me.lblMaxVersions.Name = "lblMaxVersions"
        '
        'lblIntervalEndingAge
        '
        Me.lblIntervalEndingAge.BackColor = System.Drawing.Color.Transparent
        Me.lblIntervalEndingAge.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIntervalEndingAge.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblIntervalEndingAge, "lblIntervalEndingAge")
        Me.lblIntervalEndingAge.Name = "lblIntervalEndingAge"
        '
        'chkNeverEnds
        '
        resources.ApplyResources(Me.chkNeverEnds, "chkNeverEnds")
        Me.chkNeverEnds.BackColor = System.Drawing.Color.Transparent
        Me.chkNeverEnds.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkNeverEnds.Name = "chkNeverEnds"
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
        'comboUnits
        '
        resources.ApplyResources(Me.comboUnits, "comboUnits")
        Me.comboUnits.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        ValueListItem1.DataValue = 1
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = 2
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        ValueListItem3.DataValue = 4
        resources.ApplyResources(ValueListItem3, "ValueListItem3")
        ValueListItem4.DataValue = 8
        resources.ApplyResources(ValueListItem4, "ValueListItem4")
        Me.comboUnits.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4})
        Me.comboUnits.Name = "comboUnits"
        '
        'nudMaxVersions
        '
        resources.ApplyResources(Me.nudMaxVersions, "nudMaxVersions")
        Me.nudMaxVersions.MinValue = 1
        Me.nudMaxVersions.Name = "nudMaxVersions"
        Me.nudMaxVersions.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxVersions.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRight
        '
        'nudCount
        '
        resources.ApplyResources(Me.nudCount, "nudCount")
        Me.nudCount.MinValue = 1
        Me.nudCount.Name = "nudCount"
        Me.nudCount.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudCount.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRight
        '
        'FArchiveRuleInterval
        '
        Me.AcceptButton = Me.cmdOK
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.nudCount)
        Me.Controls.Add(Me.nudMaxVersions)
        Me.Controls.Add(Me.comboUnits)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkNeverEnds)
        Me.Controls.Add(Me.lblMaxVersions)
        Me.Controls.Add(Me.lblIntervalEndingAge)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FArchiveRuleInterval"
        CType(Me.comboUnits, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxVersions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
