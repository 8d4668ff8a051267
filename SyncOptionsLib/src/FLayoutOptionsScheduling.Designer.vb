Partial Class FLayoutOptionsScheduling
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents frameMissedSchedules As System.Windows.Forms.GroupBox
    Public WithEvents lblDefaultSchedTime As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents lblMissedRange As System.Windows.Forms.Label
    Friend WithEvents dtpDefaultSchedTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents dtpMissedRange As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents nudMaxJobs As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents lblMaxJobs As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutOptionsScheduling))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMaxJobs = New System.Windows.Forms.Label
        Me.frameMissedSchedules = New System.Windows.Forms.GroupBox
        Me.optReschedule = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.dtpMissedRange = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.lblMissedRange = New System.Windows.Forms.Label
        Me.lblDefaultSchedTime = New System.Windows.Forms.Label
        Me.dtpDefaultSchedTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.nudMaxJobs = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.frameMissedSchedules.SuspendLayout()
        CType(Me.optReschedule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpMissedRange, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpDefaultSchedTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxJobs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMaxJobs
        '
        Me.lblMaxJobs.AccessibleDescription = Nothing
        Me.lblMaxJobs.AccessibleName = Nothing
        resources.ApplyResources(Me.lblMaxJobs, "lblMaxJobs")
        Me.lblMaxJobs.Font = Nothing
        Me.lblMaxJobs.Name = "lblMaxJobs"
        Me.ToolTip.SetToolTip(Me.lblMaxJobs, resources.GetString("lblMaxJobs.ToolTip"))
        '
        'frameMissedSchedules
        '
        Me.frameMissedSchedules.AccessibleDescription = Nothing
        Me.frameMissedSchedules.AccessibleName = Nothing
        resources.ApplyResources(Me.frameMissedSchedules, "frameMissedSchedules")
        Me.frameMissedSchedules.BackColor = System.Drawing.Color.Transparent
        Me.frameMissedSchedules.BackgroundImage = Nothing
        Me.frameMissedSchedules.Controls.Add(Me.optReschedule)
        Me.frameMissedSchedules.Controls.Add(Me.dtpMissedRange)
        Me.frameMissedSchedules.Controls.Add(Me.lblMissedRange)
        Me.frameMissedSchedules.Font = Nothing
        Me.frameMissedSchedules.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameMissedSchedules.Name = "frameMissedSchedules"
        Me.frameMissedSchedules.TabStop = False
        Me.ToolTip.SetToolTip(Me.frameMissedSchedules, resources.GetString("frameMissedSchedules.ToolTip"))
        '
        'optReschedule
        '
        Me.optReschedule.AccessibleDescription = Nothing
        Me.optReschedule.AccessibleName = Nothing
        resources.ApplyResources(Me.optReschedule, "optReschedule")
        Me.optReschedule.BackgroundImage = Nothing
        Me.optReschedule.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.optReschedule.Font = Nothing
        ValueListItem1.DataValue = 0
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = 1
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        ValueListItem3.DataValue = 2
        resources.ApplyResources(ValueListItem3, "ValueListItem3")
        Me.optReschedule.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3})
        Me.optReschedule.ItemSpacingVertical = 16
        Me.optReschedule.MaxColumnWidth = 2000
        Me.optReschedule.Name = "optReschedule"
        Me.optReschedule.TextIndentation = 4
        Me.ToolTip.SetToolTip(Me.optReschedule, resources.GetString("optReschedule.ToolTip"))
        '
        'dtpMissedRange
        '
        Me.dtpMissedRange.AccessibleDescription = Nothing
        Me.dtpMissedRange.AccessibleName = Nothing
        resources.ApplyResources(Me.dtpMissedRange, "dtpMissedRange")
        Me.dtpMissedRange.BackgroundImage = Nothing
        Me.dtpMissedRange.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpMissedRange.Font = Nothing
        Me.dtpMissedRange.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
        Me.dtpMissedRange.MaskInput = "{LOC}hh:mm"
        Me.dtpMissedRange.Name = "dtpMissedRange"
        Me.dtpMissedRange.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.dtpMissedRange.SpinWrap = True
        Me.ToolTip.SetToolTip(Me.dtpMissedRange, resources.GetString("dtpMissedRange.ToolTip"))
        '
        'lblMissedRange
        '
        Me.lblMissedRange.AccessibleDescription = Nothing
        Me.lblMissedRange.AccessibleName = Nothing
        resources.ApplyResources(Me.lblMissedRange, "lblMissedRange")
        Me.lblMissedRange.BackColor = System.Drawing.Color.Transparent
        Me.lblMissedRange.Font = Nothing
        Me.lblMissedRange.Name = "lblMissedRange"
        Me.ToolTip.SetToolTip(Me.lblMissedRange, resources.GetString("lblMissedRange.ToolTip"))
        '
        'lblDefaultSchedTime
        '
        Me.lblDefaultSchedTime.AccessibleDescription = Nothing
        Me.lblDefaultSchedTime.AccessibleName = Nothing
        resources.ApplyResources(Me.lblDefaultSchedTime, "lblDefaultSchedTime")
        Me.lblDefaultSchedTime.BackColor = System.Drawing.Color.Transparent
        Me.lblDefaultSchedTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDefaultSchedTime.Font = Nothing
        Me.lblDefaultSchedTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDefaultSchedTime.Name = "lblDefaultSchedTime"
        Me.ToolTip.SetToolTip(Me.lblDefaultSchedTime, resources.GetString("lblDefaultSchedTime.ToolTip"))
        '
        'dtpDefaultSchedTime
        '
        Me.dtpDefaultSchedTime.AccessibleDescription = Nothing
        Me.dtpDefaultSchedTime.AccessibleName = Nothing
        resources.ApplyResources(Me.dtpDefaultSchedTime, "dtpDefaultSchedTime")
        Me.dtpDefaultSchedTime.BackgroundImage = Nothing
        Me.dtpDefaultSchedTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpDefaultSchedTime.Font = Nothing
        Me.dtpDefaultSchedTime.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
        Me.dtpDefaultSchedTime.MaskInput = "{time}"
        Me.dtpDefaultSchedTime.Name = "dtpDefaultSchedTime"
        Me.dtpDefaultSchedTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.dtpDefaultSchedTime.SpinWrap = True
        Me.ToolTip.SetToolTip(Me.dtpDefaultSchedTime, resources.GetString("dtpDefaultSchedTime.ToolTip"))
        '
        'nudMaxJobs
        '
        Me.nudMaxJobs.AccessibleDescription = Nothing
        Me.nudMaxJobs.AccessibleName = Nothing
        resources.ApplyResources(Me.nudMaxJobs, "nudMaxJobs")
        Me.nudMaxJobs.BackgroundImage = Nothing
        Me.nudMaxJobs.Font = Nothing
        Me.nudMaxJobs.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudMaxJobs.MaskInput = "nnnnnnnnn"
        Me.nudMaxJobs.MinValue = 0
        Me.nudMaxJobs.Name = "nudMaxJobs"
        Me.nudMaxJobs.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxJobs.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.ToolTip.SetToolTip(Me.nudMaxJobs, resources.GetString("nudMaxJobs.ToolTip"))
        '
        'FLayoutOptionsScheduling
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.nudMaxJobs)
        Me.Controls.Add(Me.lblMaxJobs)
        Me.Controls.Add(Me.dtpDefaultSchedTime)
        Me.Controls.Add(Me.frameMissedSchedules)
        Me.Controls.Add(Me.lblDefaultSchedTime)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = Nothing
        Me.HelpButton = True
        Me.Icon = Nothing
        Me.Name = "FLayoutOptionsScheduling"
        Me.ToolTip.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.frameMissedSchedules.ResumeLayout(False)
        Me.frameMissedSchedules.PerformLayout()
        CType(Me.optReschedule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpMissedRange, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpDefaultSchedTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxJobs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optReschedule As Infragistics.Win.UltraWinEditors.UltraOptionSet

End Class
