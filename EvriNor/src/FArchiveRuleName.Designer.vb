<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FArchiveRuleName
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
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FArchiveRuleName))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblRuleName = New System.Windows.Forms.Label
        Me.cmdSave = New Infragistics.Win.Misc.UltraButton
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.txtRuleName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        CType(Me.txtRuleName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip
        '
        Me.ToolTip.AutoPopDelay = 10000
        Me.ToolTip.InitialDelay = 500
        Me.ToolTip.ReshowDelay = 100
        '
        'lblRuleName
        '
        Me.lblRuleName.BackColor = System.Drawing.Color.Transparent
        Me.lblRuleName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRuleName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblRuleName, "lblRuleName")
        Me.lblRuleName.Name = "lblRuleName"
        '
        'cmdSave
        '
        resources.ApplyResources(Me.cmdSave, "cmdSave")
        Me.cmdSave.Name = "cmdSave"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'txtRuleName
        '
        resources.ApplyResources(Me.txtRuleName, "txtRuleName")
        Me.txtRuleName.Name = "txtRuleName"
        '
        'FArchiveRuleName
        '
        Me.AcceptButton = Me.cmdSave
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.txtRuleName)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblRuleName)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FArchiveRuleName"
        CType(Me.txtRuleName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Public WithEvents lblRuleName As System.Windows.Forms.Label
	Friend WithEvents cmdSave As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtRuleName As Infragistics.Win.UltraWinEditors.UltraTextEditor
#End Region 
End Class
