<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutRuleRoots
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
	Public WithEvents lvwDestinationPaths As System.Windows.Forms.ListView
	Public WithEvents lvwSourcePaths As System.Windows.Forms.ListView
	Public WithEvents lblRootsDirections As System.Windows.Forms.Label
	Friend WithEvents layoutRoots As System.Windows.Forms.TableLayoutPanel
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleRoots))
		Me.ToolTip = New System.Windows.Forms.ToolTip(components)
		Me.lvwDestinationPaths = New System.Windows.Forms.ListView
		Me.lvwSourcePaths = New System.Windows.Forms.ListView
		Me.lblRootsDirections = New System.Windows.Forms.Label
		Me.layoutRoots = New System.Windows.Forms.TableLayoutPanel
		Me.layoutRoots.SuspendLayout()
		Me.SuspendLayout()
		'
		'lvwDestinationPaths
		'
		resources.ApplyResources(Me.lvwDestinationPaths, "lvwDestinationPaths")
		Me.lvwDestinationPaths.Activation = System.Windows.Forms.ItemActivation.OneClick
		Me.lvwDestinationPaths.CheckBoxes = True
		Me.lvwDestinationPaths.FullRowSelect = True
		Me.lvwDestinationPaths.MultiSelect = False
		Me.lvwDestinationPaths.Name = "lvwDestinationPaths"
		Me.lvwDestinationPaths.UseCompatibleStateImageBehavior = False
		Me.lvwDestinationPaths.View = System.Windows.Forms.View.Details
		'
		'lvwSourcePaths
		'
		resources.ApplyResources(Me.lvwSourcePaths, "lvwSourcePaths")
		Me.lvwSourcePaths.Activation = System.Windows.Forms.ItemActivation.OneClick
		Me.lvwSourcePaths.CheckBoxes = True
		Me.lvwSourcePaths.FullRowSelect = True
		Me.lvwSourcePaths.MultiSelect = False
		Me.lvwSourcePaths.Name = "lvwSourcePaths"
		Me.lvwSourcePaths.UseCompatibleStateImageBehavior = False
		Me.lvwSourcePaths.View = System.Windows.Forms.View.Details
		'
		'lblRootsDirections
		'
		resources.ApplyResources(Me.lblRootsDirections, "lblRootsDirections")
		Me.lblRootsDirections.BackColor = System.Drawing.Color.Transparent
		Me.lblRootsDirections.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRootsDirections.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRootsDirections.Name = "lblRootsDirections"
		'
		'layoutRoots
		'
		resources.ApplyResources(Me.layoutRoots, "layoutRoots")
		Me.layoutRoots.BackColor = System.Drawing.Color.Transparent
		Me.layoutRoots.Controls.Add(Me.lvwSourcePaths, 0, 0)
		Me.layoutRoots.Controls.Add(Me.lvwDestinationPaths, 0, 1)
		Me.layoutRoots.Name = "layoutRoots"
		'
		'FLayoutRuleRoots
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.layoutRoots)
		Me.Controls.Add(Me.lblRootsDirections)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutRuleRoots"
		Me.layoutRoots.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
