Partial Class FLayoutRuleArchive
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
	Public WithEvents frameAccessToArchive As System.Windows.Forms.GroupBox
	Public WithEvents lblArchiveRule As System.Windows.Forms.Label
	Public WithEvents lblArchiveRuleIntro As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkArchivePermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents comboArchiveRule As Infragistics.Win.UltraWinEditors.UltraComboEditor
	Friend WithEvents cmdUpdateArchiveRules As Infragistics.Win.Misc.UltraButton
	Friend WithEvents optsArchivePermissions As Infragistics.Win.UltraWinEditors.UltraOptionSet
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleArchive))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.frameAccessToArchive = New System.Windows.Forms.GroupBox
        Me.optsArchivePermissions = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.lblArchiveRule = New System.Windows.Forms.Label
        Me.lblArchiveRuleIntro = New System.Windows.Forms.Label
        Me.chkArchivePermissions = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboArchiveRule = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cmdUpdateArchiveRules = New Infragistics.Win.Misc.UltraButton
        Me.frameAccessToArchive.SuspendLayout()
        CType(Me.optsArchivePermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboArchiveRule, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frameAccessToArchive
        '
        resources.ApplyResources(Me.frameAccessToArchive, "frameAccessToArchive")
        Me.frameAccessToArchive.BackColor = System.Drawing.Color.Transparent
        Me.frameAccessToArchive.Controls.Add(Me.optsArchivePermissions)
        Me.frameAccessToArchive.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameAccessToArchive.Name = "frameAccessToArchive"
        Me.frameAccessToArchive.TabStop = False
        '
        'optsArchivePermissions
        '
        resources.ApplyResources(Me.optsArchivePermissions, "optsArchivePermissions")
        Me.optsArchivePermissions.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = 0
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = 1
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        Me.optsArchivePermissions.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.optsArchivePermissions.ItemSpacingVertical = 16
        Me.optsArchivePermissions.MaxColumnWidth = 2000
        Me.optsArchivePermissions.Name = "optsArchivePermissions"
        Me.optsArchivePermissions.TextIndentation = 4
        Me.optsArchivePermissions.UseMnemonics = True
        '
        'lblArchiveRule
        '
        Me.lblArchiveRule.BackColor = System.Drawing.Color.Transparent
        Me.lblArchiveRule.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArchiveRule.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblArchiveRule, "lblArchiveRule")
        Me.lblArchiveRule.Name = "lblArchiveRule"
        '
        'lblArchiveRuleIntro
        '
        resources.ApplyResources(Me.lblArchiveRuleIntro, "lblArchiveRuleIntro")
        Me.lblArchiveRuleIntro.BackColor = System.Drawing.Color.Transparent
        Me.lblArchiveRuleIntro.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArchiveRuleIntro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblArchiveRuleIntro.Name = "lblArchiveRuleIntro"
        '
        'chkArchivePermissions
        '
        resources.ApplyResources(Me.chkArchivePermissions, "chkArchivePermissions")
        Me.chkArchivePermissions.BackColor = System.Drawing.Color.Transparent
        Me.chkArchivePermissions.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkArchivePermissions.Name = "chkArchivePermissions"
        Me.chkArchivePermissions.UseMnemonics = True
        '
        'comboArchiveRule
        '
        resources.ApplyResources(Me.comboArchiveRule, "comboArchiveRule")
        Me.comboArchiveRule.DropDownListWidth = -1
        Me.comboArchiveRule.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comboArchiveRule.Name = "comboArchiveRule"
        Me.comboArchiveRule.SyncWithCurrencyManager = False
        '
        'cmdUpdateArchiveRules
        '
        resources.ApplyResources(Me.cmdUpdateArchiveRules, "cmdUpdateArchiveRules")
        Me.cmdUpdateArchiveRules.Name = "cmdUpdateArchiveRules"
        '
        'FLayoutRuleArchive
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdUpdateArchiveRules)
        Me.Controls.Add(Me.comboArchiveRule)
        Me.Controls.Add(Me.chkArchivePermissions)
        Me.Controls.Add(Me.frameAccessToArchive)
        Me.Controls.Add(Me.lblArchiveRule)
        Me.Controls.Add(Me.lblArchiveRuleIntro)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRuleArchive"
        Me.frameAccessToArchive.ResumeLayout(False)
        CType(Me.optsArchivePermissions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboArchiveRule, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
