<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FLayoutRelationOptions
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
    Public WithEvents lblMaxDelCancel As System.Windows.Forms.Label
    Public WithEvents lblMaxDelWarning As System.Windows.Forms.Label
    Public WithEvents lblRetryFileWait As System.Windows.Forms.Label
    Public WithEvents lblRetryFileCount As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents chkMaxDeletedWarn As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkMaxDelCancel As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkFirstLevelFolder As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkAlternateStreams As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents nudRetryFileCount As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents dtpRetryFileWait As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents nudMaxDelWarning As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents chkUseChangeJournals As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkAllowFolderTrunc As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents nudMaxDelCancel As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationOptions))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkUseChangeJournals = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.lblMaxDelCancel = New System.Windows.Forms.Label()
        Me.lblMaxDelWarning = New System.Windows.Forms.Label()
        Me.lblRetryFileWait = New System.Windows.Forms.Label()
        Me.lblRetryFileCount = New System.Windows.Forms.Label()
        Me.chkMaxDeletedWarn = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkMaxDelCancel = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkFirstLevelFolder = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkAlternateStreams = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.nudRetryFileCount = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.dtpRetryFileWait = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.nudMaxDelWarning = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.nudMaxDelCancel = New Infragistics.Win.UltraWinEditors.UltraNumericEditor()
        Me.chkAllowFolderTrunc = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        CType(Me.chkUseChangeJournals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMaxDeletedWarn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkMaxDelCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkFirstLevelFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAlternateStreams, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRetryFileCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dtpRetryFileWait, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxDelWarning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxDelCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkAllowFolderTrunc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkUseChangeJournals
        '
        resources.ApplyResources(Me.chkUseChangeJournals, "chkUseChangeJournals")
        Me.chkUseChangeJournals.BackColor = System.Drawing.Color.Transparent
        Me.chkUseChangeJournals.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkUseChangeJournals.Checked = True
        Me.chkUseChangeJournals.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseChangeJournals.Name = "chkUseChangeJournals"
        Me.ToolTip.SetToolTip(Me.chkUseChangeJournals, resources.GetString("chkUseChangeJournals.ToolTip"))
        Me.chkUseChangeJournals.UseMnemonics = True
        '
        'lblMaxDelCancel
        '
        resources.ApplyResources(Me.lblMaxDelCancel, "lblMaxDelCancel")
        Me.lblMaxDelCancel.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxDelCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxDelCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxDelCancel.Name = "lblMaxDelCancel"
        '
        'lblMaxDelWarning
        '
        resources.ApplyResources(Me.lblMaxDelWarning, "lblMaxDelWarning")
        Me.lblMaxDelWarning.BackColor = System.Drawing.Color.Transparent
        Me.lblMaxDelWarning.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMaxDelWarning.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMaxDelWarning.Name = "lblMaxDelWarning"
        '
        'lblRetryFileWait
        '
        resources.ApplyResources(Me.lblRetryFileWait, "lblRetryFileWait")
        Me.lblRetryFileWait.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryFileWait.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRetryFileWait.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRetryFileWait.Name = "lblRetryFileWait"
        '
        'lblRetryFileCount
        '
        resources.ApplyResources(Me.lblRetryFileCount, "lblRetryFileCount")
        Me.lblRetryFileCount.BackColor = System.Drawing.Color.Transparent
        Me.lblRetryFileCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRetryFileCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRetryFileCount.Name = "lblRetryFileCount"
        Me.lblRetryFileCount.Tag = "Times to retry file"
        '
        'chkMaxDeletedWarn
        '
        resources.ApplyResources(Me.chkMaxDeletedWarn, "chkMaxDeletedWarn")
        Me.chkMaxDeletedWarn.BackColor = System.Drawing.Color.Transparent
        Me.chkMaxDeletedWarn.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkMaxDeletedWarn.Name = "chkMaxDeletedWarn"
        Me.chkMaxDeletedWarn.UseMnemonics = True
        '
        'chkMaxDelCancel
        '
        resources.ApplyResources(Me.chkMaxDelCancel, "chkMaxDelCancel")
        Me.chkMaxDelCancel.BackColor = System.Drawing.Color.Transparent
        Me.chkMaxDelCancel.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkMaxDelCancel.Name = "chkMaxDelCancel"
        Me.chkMaxDelCancel.UseMnemonics = True
        '
        'chkFirstLevelFolder
        '
        resources.ApplyResources(Me.chkFirstLevelFolder, "chkFirstLevelFolder")
        Me.chkFirstLevelFolder.BackColor = System.Drawing.Color.Transparent
        Me.chkFirstLevelFolder.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkFirstLevelFolder.Name = "chkFirstLevelFolder"
        Me.chkFirstLevelFolder.UseMnemonics = True
        '
        'chkAlternateStreams
        '
        resources.ApplyResources(Me.chkAlternateStreams, "chkAlternateStreams")
        Me.chkAlternateStreams.BackColor = System.Drawing.Color.Transparent
        Me.chkAlternateStreams.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAlternateStreams.Name = "chkAlternateStreams"
        Me.chkAlternateStreams.UseMnemonics = True
        '
        'nudRetryFileCount
        '
        resources.ApplyResources(Me.nudRetryFileCount, "nudRetryFileCount")
        Me.nudRetryFileCount.MaskInput = "{LOC}nn,nnn,nnn"
        Me.nudRetryFileCount.MinValue = 0
        Me.nudRetryFileCount.Name = "nudRetryFileCount"
        Me.nudRetryFileCount.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudRetryFileCount.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'dtpRetryFileWait
        '
        resources.ApplyResources(Me.dtpRetryFileWait, "dtpRetryFileWait")
        Me.dtpRetryFileWait.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.dtpRetryFileWait.MaskInput = "{LOC}hh:mm:ss"
        Me.dtpRetryFileWait.Name = "dtpRetryFileWait"
        Me.dtpRetryFileWait.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.dtpRetryFileWait.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        Me.dtpRetryFileWait.SpinWrap = True
        '
        'nudMaxDelWarning
        '
        resources.ApplyResources(Me.nudMaxDelWarning, "nudMaxDelWarning")
        Me.nudMaxDelWarning.MaskInput = "{LOC}nn,nnn,nnn"
        Me.nudMaxDelWarning.MinValue = 0
        Me.nudMaxDelWarning.Name = "nudMaxDelWarning"
        Me.nudMaxDelWarning.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxDelWarning.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'nudMaxDelCancel
        '
        resources.ApplyResources(Me.nudMaxDelCancel, "nudMaxDelCancel")
        Me.nudMaxDelCancel.MaskInput = "{LOC}nn,nnn,nnn"
        Me.nudMaxDelCancel.MinValue = 0
        Me.nudMaxDelCancel.Name = "nudMaxDelCancel"
        Me.nudMaxDelCancel.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudMaxDelCancel.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Always
        '
        'chkAllowFolderTrunc
        '
        resources.ApplyResources(Me.chkAllowFolderTrunc, "chkAllowFolderTrunc")
        Me.chkAllowFolderTrunc.BackColor = System.Drawing.Color.Transparent
        Me.chkAllowFolderTrunc.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkAllowFolderTrunc.Checked = True
        Me.chkAllowFolderTrunc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllowFolderTrunc.Name = "chkAllowFolderTrunc"
        Me.ToolTip.SetToolTip(Me.chkAllowFolderTrunc, resources.GetString("chkAllowFolderTrunc.ToolTip"))
        Me.chkAllowFolderTrunc.UseMnemonics = True
        '
        'FLayoutRelationOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkAllowFolderTrunc)
        Me.Controls.Add(Me.chkUseChangeJournals)
        Me.Controls.Add(Me.nudMaxDelCancel)
        Me.Controls.Add(Me.nudMaxDelWarning)
        Me.Controls.Add(Me.dtpRetryFileWait)
        Me.Controls.Add(Me.nudRetryFileCount)
        Me.Controls.Add(Me.chkAlternateStreams)
        Me.Controls.Add(Me.chkFirstLevelFolder)
        Me.Controls.Add(Me.chkMaxDelCancel)
        Me.Controls.Add(Me.chkMaxDeletedWarn)
        Me.Controls.Add(Me.lblMaxDelCancel)
        Me.Controls.Add(Me.lblMaxDelWarning)
        Me.Controls.Add(Me.lblRetryFileWait)
        Me.Controls.Add(Me.lblRetryFileCount)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationOptions"
        CType(Me.chkUseChangeJournals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMaxDeletedWarn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkMaxDelCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkFirstLevelFolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAlternateStreams, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRetryFileCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dtpRetryFileWait, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxDelWarning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxDelCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkAllowFolderTrunc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
