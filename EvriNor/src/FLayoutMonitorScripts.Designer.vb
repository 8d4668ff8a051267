Partial Class FLayoutMonitorScripts
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutMonitorScripts))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.frameStartScript = New System.Windows.Forms.GroupBox
        Me.optsScriptWait = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.txtScriptOnStart = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdScriptOnStart = New Infragistics.Win.Misc.UltraButton
        Me.dtpScriptWait = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.lblScriptHoursMin = New System.Windows.Forms.Label
        Me.frameEndScript = New System.Windows.Forms.GroupBox
        Me.txtScriptOnFinish = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdScriptOnFinish = New Infragistics.Win.Misc.UltraButton
        Me.frameStartScript.SuspendLayout()
        CType(Me.optsScriptWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtScriptOnStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpScriptWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameEndScript.SuspendLayout()
        CType(Me.txtScriptOnFinish, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        'frameEndScript
        '
        resources.ApplyResources(Me.frameEndScript, "frameEndScript")
        Me.frameEndScript.BackColor = System.Drawing.Color.Transparent
        Me.frameEndScript.Controls.Add(Me.txtScriptOnFinish)
        Me.frameEndScript.Controls.Add(Me.cmdScriptOnFinish)
        Me.frameEndScript.Name = "frameEndScript"
        Me.frameEndScript.TabStop = False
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
        'FLayoutMonitorScripts
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.frameEndScript)
        Me.Controls.Add(Me.frameStartScript)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutMonitorScripts"
        Me.frameStartScript.ResumeLayout(False)
        Me.frameStartScript.PerformLayout()
        CType(Me.optsScriptWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtScriptOnStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpScriptWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameEndScript.ResumeLayout(False)
        Me.frameEndScript.PerformLayout()
        CType(Me.txtScriptOnFinish, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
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
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents frameStartScript As System.Windows.Forms.GroupBox
    Friend WithEvents frameEndScript As System.Windows.Forms.GroupBox
    Public WithEvents lblScriptHoursMin As System.Windows.Forms.Label
    Friend WithEvents dtpScriptWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents cmdScriptOnStart As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdScriptOnFinish As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtScriptOnStart As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtScriptOnFinish As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents optsScriptWait As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region 
End Class
