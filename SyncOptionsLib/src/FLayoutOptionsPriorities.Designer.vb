<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutOptionsPriorities
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents lblMaxNetLoad As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents Line1 As System.Windows.Forms.Label
    Public WithEvents lblPriorityInstrux As System.Windows.Forms.Label
    Public WithEvents lblPriorityName As System.Windows.Forms.Label
    Public WithEvents lblEventDelay As System.Windows.Forms.Label
    Public WithEvents lblTaskPriority As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdRemove As Infragistics.Win.Misc.UltraButton
    Friend WithEvents chkDefaultPriority As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboPriorityList As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents txtPriorityName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents comboTaskPriority As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents dtpEventDelay As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Public WithEvents lblWorkerThreads As System.Windows.Forms.Label
    Friend WithEvents nudMaxBPS As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Public WithEvents lblMaxBPS As System.Windows.Forms.Label
    Friend WithEvents nudMaxBlksize As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Public WithEvents lblMaxBlksize As System.Windows.Forms.Label
    Friend WithEvents nudWorkerThreads As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents nudMaxNetLoad As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutOptionsPriorities))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.nudMaxNetLoad = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.nudMaxBPS = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.nudMaxBlksize = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.nudWorkerThreads = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.lblMaxNetLoad = New System.Windows.Forms.Label
        Me.Line2 = New System.Windows.Forms.Label
        Me.Line1 = New System.Windows.Forms.Label
        Me.lblPriorityInstrux = New System.Windows.Forms.Label
        Me.lblPriorityName = New System.Windows.Forms.Label
        Me.lblEventDelay = New System.Windows.Forms.Label
        Me.lblTaskPriority = New System.Windows.Forms.Label
        Me.cmdRemove = New Infragistics.Win.Misc.UltraButton
        Me.chkDefaultPriority = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboPriorityList = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.txtPriorityName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.comboTaskPriority = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.dtpEventDelay = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.lblWorkerThreads = New System.Windows.Forms.Label
        Me.lblMaxBPS = New System.Windows.Forms.Label
        Me.lblMaxBlksize = New System.Windows.Forms.Label
        CType(Me.nudMaxNetLoad, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxBPS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxBlksize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudWorkerThreads, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDefaultPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboPriorityList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPriorityName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboTaskPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpEventDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'nudMaxNetLoad
        '
        resources.ApplyResources(Me.nudMaxNetLoad, "nudMaxNetLoad")
        Me.nudMaxNetLoad.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudMaxNetLoad.MaskInput = "nnnnnnnnn%"
        Me.nudMaxNetLoad.MaxValue = 100
        Me.nudMaxNetLoad.MinValue = 1
        Me.nudMaxNetLoad.Name = "nudMaxNetLoad"
        Me.nudMaxNetLoad.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxNetLoad.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.ToolTip.SetToolTip(Me.nudMaxNetLoad, resources.GetString("nudMaxNetLoad.ToolTip"))
        Me.nudMaxNetLoad.Value = 100
        '
        'nudMaxBPS
        '
        resources.ApplyResources(Me.nudMaxBPS, "nudMaxBPS")
        Me.nudMaxBPS.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudMaxBPS.MaskInput = "{LOC}nn,nnn,nnn.n"
        Me.nudMaxBPS.MaxValue = New Decimal(New Integer() {200000, 0, 0, 0})
        Me.nudMaxBPS.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudMaxBPS.Name = "nudMaxBPS"
        Me.nudMaxBPS.NumericType = Infragistics.Win.UltraWinEditors.NumericType.[Decimal]
        Me.nudMaxBPS.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxBPS.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.ToolTip.SetToolTip(Me.nudMaxBPS, resources.GetString("nudMaxBPS.ToolTip"))
        '
        'nudMaxBlksize
        '
        resources.ApplyResources(Me.nudMaxBlksize, "nudMaxBlksize")
        Me.nudMaxBlksize.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudMaxBlksize.MaskInput = "nnnnnnnnnKB"
        Me.nudMaxBlksize.MaxValue = 128
        Me.nudMaxBlksize.MinValue = 0
        Me.nudMaxBlksize.Name = "nudMaxBlksize"
        Me.nudMaxBlksize.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxBlksize.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.ToolTip.SetToolTip(Me.nudMaxBlksize, resources.GetString("nudMaxBlksize.ToolTip"))
        Me.nudMaxBlksize.Value = 100
        '
        'nudWorkerThreads
        '
        resources.ApplyResources(Me.nudWorkerThreads, "nudWorkerThreads")
        Me.nudWorkerThreads.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiteralsWithPadding
        Me.nudWorkerThreads.MaskInput = "nnnnnnnnn"
        Me.nudWorkerThreads.MaxValue = 10
        Me.nudWorkerThreads.MinValue = 0
        Me.nudWorkerThreads.Name = "nudWorkerThreads"
        Me.nudWorkerThreads.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudWorkerThreads.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.ToolTip.SetToolTip(Me.nudWorkerThreads, resources.GetString("nudWorkerThreads.ToolTip"))
        '
        'lblMaxNetLoad
        '
        resources.ApplyResources(Me.lblMaxNetLoad, "lblMaxNetLoad")
        Me.lblMaxNetLoad.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxNetLoad.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxNetLoad.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxNetLoad.Name = "lblMaxNetLoad"
        '
        'Line2
        '
        resources.ApplyResources(Me.Line2, "Line2")
        Me.Line2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.Line2.Name = "Line2"
        '
        'Line1
        '
        resources.ApplyResources(Me.Line1, "Line1")
        Me.Line1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Line1.Name = "Line1"
        '
        'lblPriorityInstrux
        '
        resources.ApplyResources(Me.lblPriorityInstrux, "lblPriorityInstrux")
        Me.lblPriorityInstrux.BackColor = System.Drawing.Color.Transparent
        Me.lblPriorityInstrux.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPriorityInstrux.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPriorityInstrux.Name = "lblPriorityInstrux"
        '
        'lblPriorityName
        '
        Me.lblPriorityName.BackColor = System.Drawing.Color.Transparent
        Me.lblPriorityName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPriorityName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblPriorityName, "lblPriorityName")
        Me.lblPriorityName.Name = "lblPriorityName"
        '
        'lblEventDelay
        '
        resources.ApplyResources(Me.lblEventDelay, "lblEventDelay")
        Me.lblEventDelay.BackColor = System.Drawing.Color.Transparent
        Me.lblEventDelay.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEventDelay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEventDelay.Name = "lblEventDelay"
        '
        'lblTaskPriority
        '
        Me.lblTaskPriority.BackColor = System.Drawing.Color.Transparent
        Me.lblTaskPriority.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTaskPriority.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblTaskPriority, "lblTaskPriority")
        Me.lblTaskPriority.Name = "lblTaskPriority"
        '
        'cmdRemove
        '
        resources.ApplyResources(Me.cmdRemove, "cmdRemove")
        Me.cmdRemove.Name = "cmdRemove"
        '
        'chkDefaultPriority
        '
        resources.ApplyResources(Me.chkDefaultPriority, "chkDefaultPriority")
        Me.chkDefaultPriority.BackColor = System.Drawing.Color.Transparent
        Me.chkDefaultPriority.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkDefaultPriority.Name = "chkDefaultPriority"
        '
        'comboPriorityList
        '
        resources.ApplyResources(Me.comboPriorityList, "comboPriorityList")
        Me.comboPriorityList.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboPriorityList.Name = "comboPriorityList"
        Me.comboPriorityList.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        '
        'txtPriorityName
        '
        resources.ApplyResources(Me.txtPriorityName, "txtPriorityName")
        Me.txtPriorityName.Name = "txtPriorityName"
        '
        'comboTaskPriority
        '
        resources.ApplyResources(Me.comboTaskPriority, "comboTaskPriority")
        Me.comboTaskPriority.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.comboTaskPriority.Name = "comboTaskPriority"
        '
        'dtpEventDelay
        '
        resources.ApplyResources(Me.dtpEventDelay, "dtpEventDelay")
        Me.dtpEventDelay.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpEventDelay.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeLiterals
        Me.dtpEventDelay.MaskInput = "{LOC}hh:mm:ss"
        Me.dtpEventDelay.Name = "dtpEventDelay"
        Me.dtpEventDelay.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.dtpEventDelay.SpinWrap = True
        '
        'lblWorkerThreads
        '
        resources.ApplyResources(Me.lblWorkerThreads, "lblWorkerThreads")
        Me.lblWorkerThreads.BackColor = System.Drawing.Color.Transparent
        Me.lblWorkerThreads.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWorkerThreads.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWorkerThreads.Name = "lblWorkerThreads"
        '
        'lblMaxBPS
        '
        resources.ApplyResources(Me.lblMaxBPS, "lblMaxBPS")
        Me.lblMaxBPS.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxBPS.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxBPS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxBPS.Name = "lblMaxBPS"
        '
        'lblMaxBlksize
        '
        resources.ApplyResources(Me.lblMaxBlksize, "lblMaxBlksize")
        Me.lblMaxBlksize.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxBlksize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxBlksize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxBlksize.Name = "lblMaxBlksize"
        '
        'FLayoutOptionsPriorities
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.nudWorkerThreads)
        Me.Controls.Add(Me.nudMaxBlksize)
        Me.Controls.Add(Me.lblMaxBlksize)
        Me.Controls.Add(Me.nudMaxBPS)
        Me.Controls.Add(Me.lblMaxBPS)
        Me.Controls.Add(Me.lblWorkerThreads)
        Me.Controls.Add(Me.nudMaxNetLoad)
        Me.Controls.Add(Me.dtpEventDelay)
        Me.Controls.Add(Me.comboTaskPriority)
        Me.Controls.Add(Me.txtPriorityName)
        Me.Controls.Add(Me.comboPriorityList)
        Me.Controls.Add(Me.chkDefaultPriority)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.lblMaxNetLoad)
        Me.Controls.Add(Me.Line2)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.lblPriorityInstrux)
        Me.Controls.Add(Me.lblPriorityName)
        Me.Controls.Add(Me.lblEventDelay)
        Me.Controls.Add(Me.lblTaskPriority)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutOptionsPriorities"
        CType(Me.nudMaxNetLoad, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxBPS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxBlksize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudWorkerThreads, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDefaultPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboPriorityList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPriorityName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboTaskPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpEventDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
