<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutScheduleContents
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
	Friend WithEvents gcmdUp As Infragistics.Win.Misc.UltraButton
	Friend WithEvents gcmdDown As Infragistics.Win.Misc.UltraButton
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleContents))
		Me.ToolTip = New System.Windows.Forms.ToolTip(components)
		Me.lstRelations = New System.Windows.Forms.CheckedListBox
		Me.lblRelations = New System.Windows.Forms.Label
		Me.gcmdUp = New Infragistics.Win.Misc.UltraButton
		Me.gcmdDown = New Infragistics.Win.Misc.UltraButton
		Me.SuspendLayout()
		'
		'lstRelations
		'
		resources.ApplyResources(Me.lstRelations, "lstRelations")
		Me.lstRelations.BackColor = System.Drawing.SystemColors.Window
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
		'gcmdUp
		'
		resources.ApplyResources(Me.gcmdUp, "gcmdUp")
		Me.gcmdUp.Name = "gcmdUp"
		'
		'gcmdDown
		'
		resources.ApplyResources(Me.gcmdDown, "gcmdDown")
		Me.gcmdDown.Name = "gcmdDown"
		'
		'FLayoutScheduleContents
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.gcmdDown)
		Me.Controls.Add(Me.gcmdUp)
		Me.Controls.Add(Me.lstRelations)
		Me.Controls.Add(Me.lblRelations)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutScheduleContents"
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
