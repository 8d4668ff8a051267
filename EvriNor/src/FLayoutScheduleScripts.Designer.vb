Partial Friend Class FLayoutScheduleScripts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents frameEndScript As System.Windows.Forms.GroupBox
    Friend WithEvents frameStartScript As System.Windows.Forms.GroupBox
    Public WithEvents lblScriptHoursMin As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblScriptThreshold As System.Windows.Forms.Label
    Friend WithEvents txtScriptOnStart As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdScriptOnStart As Infragistics.Win.Misc.UltraButton
    Friend WithEvents dtpScriptWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents txtScriptOnFinish As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdScriptOnFinish As Infragistics.Win.Misc.UltraButton
    Friend WithEvents comboScriptThreshold As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents optsScriptWait As Infragistics.Win.UltraWinEditors.UltraOptionSet

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleScripts))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.frameEndScript = New System.Windows.Forms.GroupBox()
        Me.comboScriptThreshold = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.txtScriptOnFinish = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.cmdScriptOnFinish = New Infragistics.Win.Misc.UltraButton()
        Me.lblScriptThreshold = New System.Windows.Forms.Label()
        Me.frameStartScript = New System.Windows.Forms.GroupBox()
        Me.optsScriptWait = New Infragistics.Win.UltraWinEditors.UltraOptionSet()
        Me.txtScriptOnStart = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.cmdScriptOnStart = New Infragistics.Win.Misc.UltraButton()
        Me.dtpScriptWait = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.lblScriptHoursMin = New System.Windows.Forms.Label()
        Me.frameEndScript.SuspendLayout()
        CType(Me.comboScriptThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScriptOnFinish, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameStartScript.SuspendLayout()
        CType(Me.optsScriptWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScriptOnStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpScriptWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'frameEndScript
        '
        resources.ApplyResources(Me.frameEndScript, "frameEndScript")
        Me.frameEndScript.BackColor = System.Drawing.Color.Transparent
        Me.frameEndScript.Controls.Add(Me.comboScriptThreshold)
        Me.frameEndScript.Controls.Add(Me.txtScriptOnFinish)
        Me.frameEndScript.Controls.Add(Me.cmdScriptOnFinish)
        Me.frameEndScript.Controls.Add(Me.lblScriptThreshold)
        Me.frameEndScript.Name = "frameEndScript"
        Me.frameEndScript.TabStop = False
        '
        'comboScriptThreshold
        '
        resources.ApplyResources(Me.comboScriptThreshold, "comboScriptThreshold")
        Me.comboScriptThreshold.DropDownListWidth = -1
        Me.comboScriptThreshold.DropDownStyle = CType(1, Infragistics.Win.DropDownStyle)
        Me.comboScriptThreshold.Name = "comboScriptThreshold"
        Me.comboScriptThreshold.SyncWithCurrencyManager = False
        '
        'txtScriptOnFinish
        '
        resources.ApplyResources(Me.txtScriptOnFinish, "txtScriptOnFinish")
        Me.txtScriptOnFinish.Name = "txtScriptOnFinish"
        '
        'cmdScriptOnFinish
        '
        resources.ApplyResources(Me.cmdScriptOnFinish, "cmdScriptOnFinish")
        Me.cmdScriptOnFinish.Name = "cmdScriptOnFinish"
        '
        'lblScriptThreshold
        '
        Me.lblScriptThreshold.BackColor = System.Drawing.Color.Transparent
        Me.lblScriptThreshold.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScriptThreshold.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblScriptThreshold, "lblScriptThreshold")
        Me.lblScriptThreshold.Name = "lblScriptThreshold"
        '
        'frameStartScript
        '
        resources.ApplyResources(Me.frameStartScript, "frameStartScript")
        Me.frameStartScript.BackColor = System.Drawing.Color.Transparent
        Me.frameStartScript.Controls.Add(Me.optsScriptWait)
        Me.frameStartScript.Controls.Add(Me.txtScriptOnStart)
        Me.frameStartScript.Controls.Add(Me.cmdScriptOnStart)
        Me.frameStartScript.Controls.Add(Me.dtpScriptWait)
        Me.frameStartScript.Controls.Add(Me.lblScriptHoursMin)
        Me.frameStartScript.Name = "frameStartScript"
        Me.frameStartScript.TabStop = False
        '
        'optsScriptWait
        '
        resources.ApplyResources(Me.optsScriptWait, "optsScriptWait")
        Me.optsScriptWait.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = CType(0, Short)
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = CType(1, Short)
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        Me.optsScriptWait.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.optsScriptWait.ItemSpacingVertical = 8
        Me.optsScriptWait.MaxColumnWidth = 2000
        Me.optsScriptWait.Name = "optsScriptWait"
        Me.optsScriptWait.TextIndentation = 4
        Me.optsScriptWait.UseMnemonics = True
        '
        'txtScriptOnStart
        '
        resources.ApplyResources(Me.txtScriptOnStart, "txtScriptOnStart")
        Me.txtScriptOnStart.Name = "txtScriptOnStart"
        '
        'cmdScriptOnStart
        '
        resources.ApplyResources(Me.cmdScriptOnStart, "cmdScriptOnStart")
        Me.cmdScriptOnStart.Name = "cmdScriptOnStart"
        '
        'dtpScriptWait
        '
        resources.ApplyResources(Me.dtpScriptWait, "dtpScriptWait")
        Me.dtpScriptWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpScriptWait.MaskInput = "{LOC}hh:mm"
        Me.dtpScriptWait.Name = "dtpScriptWait"
        Me.dtpScriptWait.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.dtpScriptWait.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.dtpScriptWait.SpinWrap = True
        '
        'lblScriptHoursMin
        '
        resources.ApplyResources(Me.lblScriptHoursMin, "lblScriptHoursMin")
        Me.lblScriptHoursMin.BackColor = System.Drawing.Color.Transparent
        Me.lblScriptHoursMin.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblScriptHoursMin.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblScriptHoursMin.Name = "lblScriptHoursMin"
        '
        'FLayoutScheduleScripts
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.frameEndScript)
        Me.Controls.Add(Me.frameStartScript)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutScheduleScripts"
        Me.frameEndScript.ResumeLayout(False)
        Me.frameEndScript.PerformLayout()
        CType(Me.comboScriptThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScriptOnFinish, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameStartScript.ResumeLayout(False)
        Me.frameStartScript.PerformLayout()
        CType(Me.optsScriptWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScriptOnStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpScriptWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
