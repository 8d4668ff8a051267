<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FArchiveRule
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FArchiveRule))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblArchiveRetention = New System.Windows.Forms.Label
        Me.lineInterval1 = New System.Windows.Forms.Label
        Me.lineInterval2 = New System.Windows.Forms.Label
        Me.lblNumMostRecent = New System.Windows.Forms.Label
        Me.lblRuleName = New System.Windows.Forms.Label
        Me.lvwIntervals = New System.Windows.Forms.ListView
        Me.cmdSave = New Infragistics.Win.Misc.UltraButton
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.cmdRemoveInterval = New Infragistics.Win.Misc.UltraButton
        Me.cmdEditInterval = New Infragistics.Win.Misc.UltraButton
        Me.cmdNewInterval = New Infragistics.Win.Misc.UltraButton
        Me.cmdNewRule = New Infragistics.Win.Misc.UltraButton
        Me.cmdDeleteRule = New Infragistics.Win.Misc.UltraButton
        Me.cmdRenameRule = New Infragistics.Win.Misc.UltraButton
        Me.comboRuleName = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.nudArchiveRetention = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.nudNumMostRecent = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        CType(Me.comboRuleName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudArchiveRetention, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudNumMostRecent, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 20000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'lblArchiveRetention
        '
        resources.ApplyResources(Me.lblArchiveRetention, "lblArchiveRetention")
        Me.lblArchiveRetention.BackColor = System.Drawing.Color.Transparent
        Me.lblArchiveRetention.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblArchiveRetention.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblArchiveRetention.Name = "lblArchiveRetention"
        '
        'lineInterval1
        '
        resources.ApplyResources(Me.lineInterval1, "lineInterval1")
        Me.lineInterval1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lineInterval1.Name = "lineInterval1"
        '
        'lineInterval2
        '
        resources.ApplyResources(Me.lineInterval2, "lineInterval2")
        Me.lineInterval2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lineInterval2.Name = "lineInterval2"
        '
        'lblNumMostRecent
        '
        resources.ApplyResources(Me.lblNumMostRecent, "lblNumMostRecent")
        Me.lblNumMostRecent.BackColor = System.Drawing.Color.Transparent
        Me.lblNumMostRecent.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNumMostRecent.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNumMostRecent.Name = "lblNumMostRecent"
        '
        'lblRuleName
        '
        Me.lblRuleName.BackColor = System.Drawing.Color.Transparent
        Me.lblRuleName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRuleName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblRuleName, "lblRuleName")
        Me.lblRuleName.Name = "lblRuleName"
        '
        'lvwIntervals
        '
        resources.ApplyResources(Me.lvwIntervals, "lvwIntervals")
        Me.lvwIntervals.Name = "lvwIntervals"
        Me.lvwIntervals.UseCompatibleStateImageBehavior = False
        Me.lvwIntervals.View = System.Windows.Forms.View.Details
        '
        'cmdSave
        '
        resources.ApplyResources(Me.cmdSave, "cmdSave")
        Me.cmdSave.Name = "cmdSave"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdRemoveInterval
        '
        resources.ApplyResources(Me.cmdRemoveInterval, "cmdRemoveInterval")
        Me.cmdRemoveInterval.Name = "cmdRemoveInterval"
        Me.cmdRemoveInterval.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdEditInterval
        '
        resources.ApplyResources(Me.cmdEditInterval, "cmdEditInterval")
        Me.cmdEditInterval.Name = "cmdEditInterval"
        Me.cmdEditInterval.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdNewInterval
        '
        resources.ApplyResources(Me.cmdNewInterval, "cmdNewInterval")
        Me.cmdNewInterval.Name = "cmdNewInterval"
        Me.cmdNewInterval.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdNewRule
        '
        resources.ApplyResources(Me.cmdNewRule, "cmdNewRule")
        Me.cmdNewRule.Name = "cmdNewRule"
        Me.cmdNewRule.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdDeleteRule
        '
        resources.ApplyResources(Me.cmdDeleteRule, "cmdDeleteRule")
        Me.cmdDeleteRule.Name = "cmdDeleteRule"
        Me.cmdDeleteRule.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdRenameRule
        '
        resources.ApplyResources(Me.cmdRenameRule, "cmdRenameRule")
        Me.cmdRenameRule.Name = "cmdRenameRule"
        Me.cmdRenameRule.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'comboRuleName
        '
        resources.ApplyResources(Me.comboRuleName, "comboRuleName")
        Me.comboRuleName.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboRuleName.Name = "comboRuleName"
        Me.comboRuleName.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        '
        'nudArchiveRetention
        '
        resources.ApplyResources(Me.nudArchiveRetention, "nudArchiveRetention")
        Me.nudArchiveRetention.MinValue = 0
        Me.nudArchiveRetention.Name = "nudArchiveRetention"
        Me.nudArchiveRetention.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudArchiveRetention.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRightVertical
        Me.nudArchiveRetention.Value = 1
        '
        'nudNumMostRecent
        '
        resources.ApplyResources(Me.nudNumMostRecent, "nudNumMostRecent")
        Me.nudNumMostRecent.MinValue = 0
        Me.nudNumMostRecent.Name = "nudNumMostRecent"
        Me.nudNumMostRecent.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudNumMostRecent.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRightVertical
        '
        'FArchiveRule
        '
        Me.AcceptButton = Me.cmdSave
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.nudNumMostRecent)
        Me.Controls.Add(Me.nudArchiveRetention)
        Me.Controls.Add(Me.comboRuleName)
        Me.Controls.Add(Me.cmdRenameRule)
        Me.Controls.Add(Me.cmdDeleteRule)
        Me.Controls.Add(Me.cmdNewRule)
        Me.Controls.Add(Me.cmdNewInterval)
        Me.Controls.Add(Me.cmdEditInterval)
        Me.Controls.Add(Me.cmdRemoveInterval)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lvwIntervals)
        Me.Controls.Add(Me.lblArchiveRetention)
        Me.Controls.Add(Me.lineInterval1)
        Me.Controls.Add(Me.lineInterval2)
        Me.Controls.Add(Me.lblNumMostRecent)
        Me.Controls.Add(Me.lblRuleName)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.KeyPreview = True
        Me.Name = "FArchiveRule"
        CType(Me.comboRuleName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudArchiveRetention, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudNumMostRecent, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblArchiveRetention As System.Windows.Forms.Label
    Public WithEvents lineInterval1 As System.Windows.Forms.Label
    Public WithEvents lineInterval2 As System.Windows.Forms.Label
    Public WithEvents lblNumMostRecent As System.Windows.Forms.Label
    Public WithEvents lblRuleName As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lvwIntervals As System.Windows.Forms.ListView
    Friend WithEvents cmdSave As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdRemoveInterval As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdEditInterval As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdNewInterval As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdNewRule As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdDeleteRule As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdRenameRule As Infragistics.Win.Misc.UltraButton
    Friend WithEvents comboRuleName As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents nudArchiveRetention As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents nudNumMostRecent As Infragistics.Win.UltraWinEditors.UltraNumericEditor
End Class
