Partial Class FLayoutOptionsGeneral
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutOptionsGeneral))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.chk1HrDiffEqual = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkConfirmDeletes = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkPreviewPrompt = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.chkConvertToUNC = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.txtTrialRunFolder = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.lblTrialRunFolder = New System.Windows.Forms.Label
        CType(Me.chk1HrDiffEqual, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkConfirmDeletes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkPreviewPrompt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkConvertToUNC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTrialRunFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chk1HrDiffEqual
        '
        resources.ApplyResources(Me.chk1HrDiffEqual, "chk1HrDiffEqual")
        Me.chk1HrDiffEqual.BackColor = System.Drawing.Color.Transparent
        Me.chk1HrDiffEqual.BackColorInternal = System.Drawing.Color.Transparent
        Me.chk1HrDiffEqual.Name = "chk1HrDiffEqual"
        '
        'chkConfirmDeletes
        '
        resources.ApplyResources(Me.chkConfirmDeletes, "chkConfirmDeletes")
        Me.chkConfirmDeletes.BackColor = System.Drawing.Color.Transparent
        Me.chkConfirmDeletes.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkConfirmDeletes.Name = "chkConfirmDeletes"
        '
        'chkPreviewPrompt
        '
        resources.ApplyResources(Me.chkPreviewPrompt, "chkPreviewPrompt")
        Me.chkPreviewPrompt.BackColor = System.Drawing.Color.Transparent
        Me.chkPreviewPrompt.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkPreviewPrompt.Name = "chkPreviewPrompt"
        '
        'chkConvertToUNC
        '
        resources.ApplyResources(Me.chkConvertToUNC, "chkConvertToUNC")
        Me.chkConvertToUNC.BackColor = System.Drawing.Color.Transparent
        Me.chkConvertToUNC.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkConvertToUNC.Name = "chkConvertToUNC"
        '
        'txtTrialRunFolder
        '
        resources.ApplyResources(Me.txtTrialRunFolder, "txtTrialRunFolder")
        Me.txtTrialRunFolder.Name = "txtTrialRunFolder"
        Me.ToolTip.SetToolTip(Me.txtTrialRunFolder, resources.GetString("txtTrialRunFolder.ToolTip"))
        '
        'lblTrialRunFolder
        '
        resources.ApplyResources(Me.lblTrialRunFolder, "lblTrialRunFolder")
        Me.lblTrialRunFolder.Name = "lblTrialRunFolder"
        '
        'FLayoutOptionsGeneral
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.txtTrialRunFolder)
        Me.Controls.Add(Me.lblTrialRunFolder)
        Me.Controls.Add(Me.chkConvertToUNC)
        Me.Controls.Add(Me.chkPreviewPrompt)
        Me.Controls.Add(Me.chkConfirmDeletes)
        Me.Controls.Add(Me.chk1HrDiffEqual)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutOptionsGeneral"
        CType(Me.chk1HrDiffEqual, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkConfirmDeletes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkPreviewPrompt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkConvertToUNC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTrialRunFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chk1HrDiffEqual As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkConfirmDeletes As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkPreviewPrompt As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents txtTrialRunFolder As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblTrialRunFolder As System.Windows.Forms.Label
    Friend WithEvents chkConvertToUNC As Infragistics.Win.UltraWinEditors.UltraCheckEditor

End Class
