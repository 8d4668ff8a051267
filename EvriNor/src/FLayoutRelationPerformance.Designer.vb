Partial Class FLayoutRelationPerformance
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
	''NOTE: The following procedure is required by the Windows Form Designer
	''It can be modified using the Windows Form Designer.
	''Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationPerformance))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkDeltaLan = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkSaveMultiwayHistory = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblPriority = New System.Windows.Forms.Label
        Me.chkEncryption = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkCRCValidation = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkVerifyAllCopies = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.comboPriority = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.chkUseCompression = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        CType(Me.chkDeltaLan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSaveMultiwayHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEncryption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCRCValidation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkVerifyAllCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseCompression, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkDeltaLan
        '
        Me.chkDeltaLan.BackColor = System.Drawing.Color.Transparent
        Me.chkDeltaLan.BackColorInternal = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.chkDeltaLan, "chkDeltaLan")
        Me.chkDeltaLan.Name = "chkDeltaLan"
        Me.ToolTip.SetToolTip(Me.chkDeltaLan, resources.GetString("chkDeltaLan.ToolTip"))
        Me.chkDeltaLan.UseMnemonics = True
        '
        'chkSaveMultiwayHistory
        '
        Me.chkSaveMultiwayHistory.BackColor = System.Drawing.Color.Transparent
        Me.chkSaveMultiwayHistory.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkSaveMultiwayHistory.Checked = True
        Me.chkSaveMultiwayHistory.CheckState = System.Windows.Forms.CheckState.Checked
        resources.ApplyResources(Me.chkSaveMultiwayHistory, "chkSaveMultiwayHistory")
        Me.chkSaveMultiwayHistory.Name = "chkSaveMultiwayHistory"
        Me.ToolTip.SetToolTip(Me.chkSaveMultiwayHistory, resources.GetString("chkSaveMultiwayHistory.ToolTip"))
        Me.chkSaveMultiwayHistory.UseMnemonics = True
        '
        'lblPriority
        '
        Me.lblPriority.BackColor = System.Drawing.Color.Transparent
        Me.lblPriority.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPriority.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblPriority, "lblPriority")
        Me.lblPriority.Name = "lblPriority"
        '
        'chkEncryption
        '
        resources.ApplyResources(Me.chkEncryption, "chkEncryption")
        Me.chkEncryption.BackColor = System.Drawing.Color.Transparent
        Me.chkEncryption.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkEncryption.Name = "chkEncryption"
        Me.chkEncryption.UseMnemonics = True
        '
        'chkCRCValidation
        '
        resources.ApplyResources(Me.chkCRCValidation, "chkCRCValidation")
        Me.chkCRCValidation.BackColor = System.Drawing.Color.Transparent
        Me.chkCRCValidation.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkCRCValidation.Name = "chkCRCValidation"
        Me.chkCRCValidation.UseMnemonics = True
        '
        'chkVerifyAllCopies
        '
        resources.ApplyResources(Me.chkVerifyAllCopies, "chkVerifyAllCopies")
        Me.chkVerifyAllCopies.BackColor = System.Drawing.Color.Transparent
        Me.chkVerifyAllCopies.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkVerifyAllCopies.Name = "chkVerifyAllCopies"
        Me.chkVerifyAllCopies.UseMnemonics = True
        '
        'comboPriority
        '
        resources.ApplyResources(Me.comboPriority, "comboPriority")
        Me.comboPriority.DropDownListWidth = -1
        Me.comboPriority.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.comboPriority.Name = "comboPriority"
        Me.comboPriority.SortStyle = Infragistics.Win.ValueListSortStyle.Ascending
        '
        'chkUseCompression
        '
        resources.ApplyResources(Me.chkUseCompression, "chkUseCompression")
        Me.chkUseCompression.BackColor = System.Drawing.Color.Transparent
        Me.chkUseCompression.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkUseCompression.Name = "chkUseCompression"
        Me.chkUseCompression.UseMnemonics = True
        '
        'FLayoutRelationPerformance
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chkSaveMultiwayHistory)
        Me.Controls.Add(Me.chkUseCompression)
        Me.Controls.Add(Me.chkDeltaLan)
        Me.Controls.Add(Me.comboPriority)
        Me.Controls.Add(Me.chkVerifyAllCopies)
        Me.Controls.Add(Me.chkCRCValidation)
        Me.Controls.Add(Me.chkEncryption)
        Me.Controls.Add(Me.lblPriority)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationPerformance"
        CType(Me.chkDeltaLan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSaveMultiwayHistory, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEncryption, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCRCValidation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkVerifyAllCopies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.comboPriority, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseCompression, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblPriority As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkEncryption As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkCRCValidation As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkVerifyAllCopies As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents comboPriority As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents chkUseCompression As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkSaveMultiwayHistory As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkDeltaLan As Infragistics.Win.UltraWinEditors.UltraCheckEditor
#End Region 
End Class
