Partial Class FLayoutRuleRestoreOptions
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
    Public WithEvents lblRestoreMethod As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents framePointInTime As System.Windows.Forms.GroupBox
    Friend WithEvents chkRestorePermissions As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents dtpRestorePointDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents dtpRestorePointTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Public WithEvents lblRestoreCaution As System.Windows.Forms.Label
    Friend WithEvents optsRestDates As Infragistics.Win.UltraWinEditors.UltraOptionSet
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleRestoreOptions))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblRestoreMethod = New System.Windows.Forms.Label
        Me.framePointInTime = New System.Windows.Forms.GroupBox
        Me.optsRestDates = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.dtpRestorePointTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.dtpRestorePointDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.chkRestorePermissions = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblRestoreCaution = New System.Windows.Forms.Label
        Me.framePointInTime.SuspendLayout()
        CType(Me.optsRestDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpRestorePointTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpRestorePointDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkRestorePermissions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblRestoreMethod
        '
        resources.ApplyResources(Me.lblRestoreMethod, "lblRestoreMethod")
        Me.lblRestoreMethod.BackColor = System.Drawing.Color.Transparent
        Me.lblRestoreMethod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRestoreMethod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRestoreMethod.Name = "lblRestoreMethod"
        '
        'framePointInTime
        '
        Me.framePointInTime.Controls.Add(Me.optsRestDates)
        Me.framePointInTime.Controls.Add(Me.dtpRestorePointTime)
        Me.framePointInTime.Controls.Add(Me.dtpRestorePointDate)
        resources.ApplyResources(Me.framePointInTime, "framePointInTime")
        Me.framePointInTime.Name = "framePointInTime"
        Me.framePointInTime.TabStop = False
        '
        'optsRestDates
        '
        resources.ApplyResources(Me.optsRestDates, "optsRestDates")
        Me.optsRestDates.BackColor = System.Drawing.Color.Transparent
        Me.optsRestDates.BackColorInternal = System.Drawing.Color.Transparent
        Me.optsRestDates.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = 0
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem1.ForceApplyResources = ""
        ValueListItem2.DataValue = 1
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        ValueListItem2.ForceApplyResources = ""
        Me.optsRestDates.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.optsRestDates.ItemSpacingVertical = 24
        Me.optsRestDates.MaxColumnWidth = 2000
        Me.optsRestDates.Name = "optsRestDates"
        Me.optsRestDates.UseMnemonics = True
        '
        'dtpRestorePointTime
        '
        resources.ApplyResources(Me.dtpRestorePointTime, "dtpRestorePointTime")
        Me.dtpRestorePointTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpRestorePointTime.MaskInput = "{time}"
        Me.dtpRestorePointTime.Name = "dtpRestorePointTime"
        Me.dtpRestorePointTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        '
        'dtpRestorePointDate
        '
        resources.ApplyResources(Me.dtpRestorePointDate, "dtpRestorePointDate")
        Me.dtpRestorePointDate.MaskInput = "{date}"
        Me.dtpRestorePointDate.Name = "dtpRestorePointDate"
        Me.dtpRestorePointDate.SpinWrap = True
        '
        'chkRestorePermissions
        '
        resources.ApplyResources(Me.chkRestorePermissions, "chkRestorePermissions")
        Me.chkRestorePermissions.BackColor = System.Drawing.Color.Transparent
        Me.chkRestorePermissions.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkRestorePermissions.Name = "chkRestorePermissions"
        Me.chkRestorePermissions.UseMnemonics = True
        '
        'lblRestoreCaution
        '
        resources.ApplyResources(Me.lblRestoreCaution, "lblRestoreCaution")
        Me.lblRestoreCaution.BackColor = System.Drawing.Color.Transparent
        Me.lblRestoreCaution.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRestoreCaution.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRestoreCaution.Name = "lblRestoreCaution"
        '
        'FLayoutRuleRestoreOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.lblRestoreCaution)
        Me.Controls.Add(Me.chkRestorePermissions)
        Me.Controls.Add(Me.framePointInTime)
        Me.Controls.Add(Me.lblRestoreMethod)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutRuleRestoreOptions"
        Me.framePointInTime.ResumeLayout(False)
        Me.framePointInTime.PerformLayout()
        CType(Me.optsRestDates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpRestorePointTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpRestorePointDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkRestorePermissions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
