<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FLayoutRuleOptions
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

    Public WithEvents frameSizeDiffDateSame As System.Windows.Forms.GroupBox
    Public WithEvents lblDeleteFileSize As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents chkFileMustExist As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkFolderMustExist As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkOptDeleteFiles As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkNetwareExtendAttr As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents nudDeleteFileSize As Infragistics.Win.UltraWinEditors.UltraNumericEditor
    Friend WithEvents chkCopyStreams As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents chkCopyReparsePoints As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents optsFileDiff As Infragistics.Win.UltraWinEditors.UltraOptionSet
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleOptions))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkCopyStreams = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkFolderMustExist = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkCopyReparsePoints = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.frameSizeDiffDateSame = New System.Windows.Forms.GroupBox
        Me.optsFileDiff = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.lblDeleteFileSize = New System.Windows.Forms.Label
        Me.chkFileMustExist = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkOptDeleteFiles = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkNetwareExtendAttr = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.nudDeleteFileSize = New Infragistics.Win.UltraWinEditors.UltraNumericEditor
        Me.frameSizeDiffDateSame.SuspendLayout()
        CType(Me.optsFileDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDeleteFileSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkCopyStreams
        '
        resources.ApplyResources(Me.chkCopyStreams, "chkCopyStreams")
        Me.chkCopyStreams.BackColor = System.Drawing.Color.Transparent
        Me.chkCopyStreams.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCopyStreams.Checked = True
        Me.chkCopyStreams.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkCopyStreams.Name = "chkCopyStreams"
		Me.ToolTip.SetToolTip(Me.chkCopyStreams, resources.GetString("chkCopyStreams.ToolTip"))
		Me.chkCopyStreams.UseMnemonics = True
		'
		'chkFolderMustExist
		'
		resources.ApplyResources(Me.chkFolderMustExist, "chkFolderMustExist")
		Me.chkFolderMustExist.BackColor = System.Drawing.Color.Transparent
		Me.chkFolderMustExist.BackColorInternal = System.Drawing.Color.Transparent
		Me.chkFolderMustExist.Name = "chkFolderMustExist"
		Me.ToolTip.SetToolTip(Me.chkFolderMustExist, resources.GetString("chkFolderMustExist.ToolTip"))
		Me.chkFolderMustExist.UseMnemonics = True
		'
		'chkCopyReparsePoints
		'
		resources.ApplyResources(Me.chkCopyReparsePoints, "chkCopyReparsePoints")
		Me.chkCopyReparsePoints.BackColor = System.Drawing.Color.Transparent
		Me.chkCopyReparsePoints.BackColorInternal = System.Drawing.Color.Transparent
		Me.chkCopyReparsePoints.Name = "chkCopyReparsePoints"
		Me.ToolTip.SetToolTip(Me.chkCopyReparsePoints, resources.GetString("chkCopyReparsePoints.ToolTip"))
		Me.chkCopyReparsePoints.UseMnemonics = True
		'
		'frameSizeDiffDateSame
		'
		resources.ApplyResources(Me.frameSizeDiffDateSame, "frameSizeDiffDateSame")
        Me.frameSizeDiffDateSame.BackColor = System.Drawing.Color.Transparent
        Me.frameSizeDiffDateSame.Controls.Add(Me.optsFileDiff)
        Me.frameSizeDiffDateSame.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameSizeDiffDateSame.Name = "frameSizeDiffDateSame"
        Me.frameSizeDiffDateSame.TabStop = False
        '
        'optsFileDiff
        '
        resources.ApplyResources(Me.optsFileDiff, "optsFileDiff")
        Me.optsFileDiff.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        ValueListItem1.DataValue = 0
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem1.ForceApplyResources = ""
        ValueListItem2.DataValue = 1
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        ValueListItem2.ForceApplyResources = ""
        ValueListItem3.DataValue = 2
        resources.ApplyResources(ValueListItem3, "ValueListItem3")
        ValueListItem3.ForceApplyResources = ""
        ValueListItem4.DataValue = 3
        resources.ApplyResources(ValueListItem4, "ValueListItem4")
        ValueListItem4.ForceApplyResources = ""
        Me.optsFileDiff.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4})
        Me.optsFileDiff.ItemSpacingVertical = 8
        Me.optsFileDiff.MaxColumnWidth = 2000
        Me.optsFileDiff.MinColumnWidth = 176
        Me.optsFileDiff.Name = "optsFileDiff"
        Me.optsFileDiff.TextIndentation = 4
        Me.optsFileDiff.UseMnemonics = True
        '
        'lblDeleteFileSize
        '
        resources.ApplyResources(Me.lblDeleteFileSize, "lblDeleteFileSize")
        Me.lblDeleteFileSize.BackColor = System.Drawing.Color.Transparent
        Me.lblDeleteFileSize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDeleteFileSize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDeleteFileSize.Name = "lblDeleteFileSize"
        Me.lblDeleteFileSize.Tag = ""
        '
        'chkFileMustExist
        '
        resources.ApplyResources(Me.chkFileMustExist, "chkFileMustExist")
        Me.chkFileMustExist.BackColor = System.Drawing.Color.Transparent
        Me.chkFileMustExist.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkFileMustExist.Name = "chkFileMustExist"
        Me.chkFileMustExist.UseMnemonics = True
        '
        'chkOptDeleteFiles
        '
        resources.ApplyResources(Me.chkOptDeleteFiles, "chkOptDeleteFiles")
        Me.chkOptDeleteFiles.BackColor = System.Drawing.Color.Transparent
        Me.chkOptDeleteFiles.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkOptDeleteFiles.Name = "chkOptDeleteFiles"
        Me.chkOptDeleteFiles.UseMnemonics = True
        '
        'chkNetwareExtendAttr
        '
        resources.ApplyResources(Me.chkNetwareExtendAttr, "chkNetwareExtendAttr")
        Me.chkNetwareExtendAttr.BackColor = System.Drawing.Color.Transparent
        Me.chkNetwareExtendAttr.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkNetwareExtendAttr.Name = "chkNetwareExtendAttr"
        Me.chkNetwareExtendAttr.UseMnemonics = True
        '
        'nudDeleteFileSize
        '
        resources.ApplyResources(Me.nudDeleteFileSize, "nudDeleteFileSize")
        Me.nudDeleteFileSize.MaskInput = "{LOC}nn,nnn,nnnKB"
        Me.nudDeleteFileSize.MinValue = 0
        Me.nudDeleteFileSize.Name = "nudDeleteFileSize"
        Me.nudDeleteFileSize.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.nudDeleteFileSize.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnRight
        '
        'FLayoutRuleOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkCopyReparsePoints)
        Me.Controls.Add(Me.chkCopyStreams)
        Me.Controls.Add(Me.nudDeleteFileSize)
        Me.Controls.Add(Me.chkNetwareExtendAttr)
        Me.Controls.Add(Me.chkOptDeleteFiles)
        Me.Controls.Add(Me.chkFolderMustExist)
        Me.Controls.Add(Me.chkFileMustExist)
        Me.Controls.Add(Me.frameSizeDiffDateSame)
        Me.Controls.Add(Me.lblDeleteFileSize)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRuleOptions"
        Me.frameSizeDiffDateSame.ResumeLayout(False)
        CType(Me.optsFileDiff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDeleteFileSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
