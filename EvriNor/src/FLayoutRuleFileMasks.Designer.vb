Partial Class FLayoutRuleFileMasks
#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing AndAlso Not components Is Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleFileMasks))
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblFileMaskDirections = New System.Windows.Forms.Label
		Me.lblFileMasks = New System.Windows.Forms.Label
		Me.mtxtFileMasks = New Infragistics.Win.UltraWinEditors.UltraTextEditor
		CType(Me.mtxtFileMasks, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		resources.ApplyResources(Me.lblFileMaskDirections, "lblFileMaskDirections")
		Me.lblFileMaskDirections.BackColor = System.Drawing.Color.Transparent
		Me.lblFileMaskDirections.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFileMaskDirections.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFileMaskDirections.Name = "lblFileMaskDirections"
		resources.ApplyResources(Me.lblFileMasks, "lblFileMasks")
		Me.lblFileMasks.BackColor = System.Drawing.Color.Transparent
		Me.lblFileMasks.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblFileMasks.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblFileMasks.Name = "lblFileMasks"
		resources.ApplyResources(Me.mtxtFileMasks, "mtxtFileMasks")
		Me.mtxtFileMasks.Name = "mtxtFileMasks"
		Me.mtxtFileMasks.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.mtxtFileMasks)
		Me.Controls.Add(Me.lblFileMaskDirections)
		Me.Controls.Add(Me.lblFileMasks)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutRuleFileMasks"
		CType(Me.mtxtFileMasks, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Public WithEvents lblFileMaskDirections As System.Windows.Forms.Label
	Public WithEvents lblFileMasks As System.Windows.Forms.Label
	Friend WithEvents mtxtFileMasks As Infragistics.Win.UltraWinEditors.UltraTextEditor
#End Region 
End Class
