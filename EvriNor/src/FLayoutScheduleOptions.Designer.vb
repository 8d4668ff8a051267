Partial Class FLayoutScheduleOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public WithEvents lblSchedServer As System.Windows.Forms.Label
    Public WithEvents lblPriority As System.Windows.Forms.Label
    Public WithEvents lblFilterFileSize As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkAnyServer As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboFilterFileSize As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboPriority As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents comboSchedServer As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents nudFilterFileSize As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents dtpTerminate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents chkTerminate As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkTermTime As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkCancelFileCopy As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents dtpTermTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleOptions))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSchedServer = New System.Windows.Forms.Label()
        Me.lblPriority = New System.Windows.Forms.Label()
        Me.lblFilterFileSize = New System.Windows.Forms.Label()
        Me.chkAnyServer = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.comboFilterFileSize = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.comboPriority = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.comboSchedServer = New Infragistics.Win.UltraWinEditors.UltraComboEditor()
        Me.nudFilterFileSize = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.dtpTerminate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.chkTerminate = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkTermTime = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.dtpTermTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.chkCancelFileCopy = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        CType(Me.chkAnyServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboFilterFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboSchedServer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudFilterFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpTerminate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTerminate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTermTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpTermTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCancelFileCopy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSchedServer
        '
        Me.lblSchedServer.BackColor = System.Drawing.Color.Transparent
        Me.lblSchedServer.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSchedServer.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblSchedServer, "lblSchedServer")
        Me.lblSchedServer.Name = "lblSchedServer"
        '
        'lblPriority
        '
        Me.lblPriority.BackColor = System.Drawing.Color.Transparent
        Me.lblPriority.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPriority.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblPriority, "lblPriority")
        Me.lblPriority.Name = "lblPriority"
        '
        'lblFilterFileSize
        '
        Me.lblFilterFileSize.BackColor = System.Drawing.Color.Transparent
        Me.lblFilterFileSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFilterFileSize.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblFilterFileSize, "lblFilterFileSize")
        Me.lblFilterFileSize.Name = "lblFilterFileSize"
        '
        'chkAnyServer
        '
        resources.ApplyResources(Me.chkAnyServer, "chkAnyServer")
        Me.chkAnyServer.BackColor = System.Drawing.Color.Transparent
        Me.chkAnyServer.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAnyServer.Name = "chkAnyServer"
        Me.chkAnyServer.UseMnemonics = true
        '
        'comboFilterFileSize
        '
        resources.ApplyResources(Me.comboFilterFileSize, "comboFilterFileSize")
        Me.comboFilterFileSize.DropDownListWidth = -1
        Me.comboFilterFileSize.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comboFilterFileSize.Name = "comboFilterFileSize"
        '
        'comboPriority
        '
        resources.ApplyResources(Me.comboPriority, "comboPriority")
        Me.comboPriority.DropDownListWidth = -1
        Me.comboPriority.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comboPriority.Name = "comboPriority"
        Me.comboPriority.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        '
        'comboSchedServer
        '
        resources.ApplyResources(Me.comboSchedServer, "comboSchedServer")
        Me.comboSchedServer.DropDownListWidth = -1
        Me.comboSchedServer.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comboSchedServer.Name = "comboSchedServer"
        '
        'nudFilterFileSize
        '
        resources.ApplyResources(Me.nudFilterFileSize, "nudFilterFileSize")
        Me.nudFilterFileSize.MaskInput = "{LOC}nn,nnn,nnnKB"
        Me.nudFilterFileSize.MinValue = 0
        Me.nudFilterFileSize.Name = "nudFilterFileSize"
        Me.nudFilterFileSize.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudFilterFileSize.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        '
        'dtpTerminate
        '
        resources.ApplyResources(Me.dtpTerminate, "dtpTerminate")
        Me.dtpTerminate.MaskInput = "{date}"
        Me.dtpTerminate.Name = "dtpTerminate"
        Me.dtpTerminate.SpinWrap = true
        '
        'chkTerminate
        '
        resources.ApplyResources(Me.chkTerminate, "chkTerminate")
        Me.chkTerminate.BackColor = System.Drawing.Color.Transparent
        Me.chkTerminate.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTerminate.Name = "chkTerminate"
        Me.chkTerminate.UseMnemonics = true
        '
        'chkTermTime
        '
        resources.ApplyResources(Me.chkTermTime, "chkTermTime")
        Me.chkTermTime.BackColor = System.Drawing.Color.Transparent
        Me.chkTermTime.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkTermTime.Name = "chkTermTime"
        Me.chkTermTime.UseMnemonics = true
        '
        'dtpTermTime
        '
        resources.ApplyResources(Me.dtpTermTime, "dtpTermTime")
        Me.dtpTermTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpTermTime.MaskInput = "{time}"
        Me.dtpTermTime.Name = "dtpTermTime"
        Me.dtpTermTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        Me.dtpTermTime.SpinWrap = true
        '
        'chkCancelFileCopy
        '
        resources.ApplyResources(Me.chkCancelFileCopy, "chkCancelFileCopy")
        Me.chkCancelFileCopy.BackColor = System.Drawing.Color.Transparent
        Me.chkCancelFileCopy.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCancelFileCopy.Name = "chkCancelFileCopy"
        Me.chkCancelFileCopy.UseMnemonics = true
        '
        'FLayoutScheduleOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkCancelFileCopy)
        Me.Controls.Add(Me.dtpTermTime)
        Me.Controls.Add(Me.chkTermTime)
        Me.Controls.Add(Me.chkTerminate)
        Me.Controls.Add(Me.dtpTerminate)
        Me.Controls.Add(Me.nudFilterFileSize)
        Me.Controls.Add(Me.comboSchedServer)
        Me.Controls.Add(Me.comboPriority)
        Me.Controls.Add(Me.comboFilterFileSize)
        Me.Controls.Add(Me.chkAnyServer)
        Me.Controls.Add(Me.lblSchedServer)
        Me.Controls.Add(Me.lblPriority)
        Me.Controls.Add(Me.lblFilterFileSize)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutScheduleOptions"
        CType(Me.chkAnyServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboFilterFileSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboSchedServer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudFilterFileSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpTerminate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTerminate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTermTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpTermTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCancelFileCopy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
End Class
