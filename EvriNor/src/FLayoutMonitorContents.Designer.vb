<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutMonitorContents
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
	Public WithEvents lstRelations As System.Windows.Forms.CheckedListBox
	Public WithEvents lblRelations As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutMonitorContents))
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.lstRelations = New System.Windows.Forms.CheckedListBox
		Me.lblRelations = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'lstRelations
		'
		resources.ApplyResources(Me.lstRelations, "lstRelations")
		Me.lstRelations.BackColor = System.Drawing.SystemColors.Window
		Me.lstRelations.CheckOnClick = True
		Me.lstRelations.Cursor = System.Windows.Forms.Cursors.Default
		Me.lstRelations.ForeColor = System.Drawing.SystemColors.WindowText
		Me.lstRelations.Name = "lstRelations"
		'
		'lblRelations
		'
		resources.ApplyResources(Me.lblRelations, "lblRelations")
		Me.lblRelations.BackColor = System.Drawing.Color.Transparent
		Me.lblRelations.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRelations.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRelations.Name = "lblRelations"
		'
		'FLayoutMonitorContents
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.lstRelations)
		Me.Controls.Add(Me.lblRelations)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutMonitorContents"
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
