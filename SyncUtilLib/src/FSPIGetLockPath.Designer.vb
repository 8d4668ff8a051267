<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPIGetLockPath
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIGetLockPath))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblLockFolderInstrux = New System.Windows.Forms.Label
        Me.lblLockFolder = New System.Windows.Forms.Label
        Me.cmdContinue = New Infragistics.Win.Misc.UltraButton
        Me.cmdBrowsePath = New Infragistics.Win.Misc.UltraButton
        Me.txtLockFolder = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        CType(Me.txtLockFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblLockFolderInstrux
        '
        resources.ApplyResources(Me.lblLockFolderInstrux, "lblLockFolderInstrux")
        Me.lblLockFolderInstrux.BackColor = System.Drawing.SystemColors.Control
        Me.lblLockFolderInstrux.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLockFolderInstrux.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLockFolderInstrux.Name = "lblLockFolderInstrux"
        '
        'lblLockFolder
        '
        resources.ApplyResources(Me.lblLockFolder, "lblLockFolder")
        Me.lblLockFolder.BackColor = System.Drawing.SystemColors.Control
        Me.lblLockFolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLockFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLockFolder.Name = "lblLockFolder"
        '
        'cmdContinue
        '
        resources.ApplyResources(Me.cmdContinue, "cmdContinue")
        Me.cmdContinue.Name = "cmdContinue"
        '
        'cmdBrowsePath
        '
        resources.ApplyResources(Me.cmdBrowsePath, "cmdBrowsePath")
        Me.cmdBrowsePath.Name = "cmdBrowsePath"
        Me.cmdBrowsePath.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'txtLockFolder
        '
        resources.ApplyResources(Me.txtLockFolder, "txtLockFolder")
        Me.txtLockFolder.Name = "txtLockFolder"
        '
        'FSPIGetLockPath
        '
        Me.AcceptButton = Me.cmdContinue
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.txtLockFolder)
        Me.Controls.Add(Me.cmdBrowsePath)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.lblLockFolderInstrux)
        Me.Controls.Add(Me.lblLockFolder)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FSPIGetLockPath"
        CType(Me.txtLockFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

	End Sub
	Public WithEvents lblLockFolderInstrux As System.Windows.Forms.Label
	Public WithEvents lblLockFolder As System.Windows.Forms.Label
	Friend WithEvents cmdContinue As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdBrowsePath As Infragistics.Win.Misc.UltraButton
	Friend WithEvents txtLockFolder As Infragistics.Win.UltraWinEditors.UltraTextEditor
#End Region 
End Class
