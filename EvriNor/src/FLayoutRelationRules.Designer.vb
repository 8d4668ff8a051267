<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FLayoutRelationRules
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationRules))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.listRules = New System.Windows.Forms.ListView
        Me.lblRuleOrder = New System.Windows.Forms.Label
        Me.gcmdUp = New Infragistics.Win.Misc.UltraButton
        Me.gcmdDown = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'listRules
        '
        resources.ApplyResources(Me.listRules, "listRules")
        Me.listRules.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listRules.FullRowSelect = True
        Me.listRules.HideSelection = False
        Me.listRules.MultiSelect = False
        Me.listRules.Name = "listRules"
        Me.listRules.UseCompatibleStateImageBehavior = False
        Me.listRules.View = System.Windows.Forms.View.Details
        '
        'lblRuleOrder
        '
        resources.ApplyResources(Me.lblRuleOrder, "lblRuleOrder")
        Me.lblRuleOrder.BackColor = System.Drawing.Color.Transparent
        Me.lblRuleOrder.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRuleOrder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRuleOrder.Name = "lblRuleOrder"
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
        'FLayoutRelationRules
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.gcmdDown)
        Me.Controls.Add(Me.gcmdUp)
        Me.Controls.Add(Me.listRules)
        Me.Controls.Add(Me.lblRuleOrder)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationRules"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents listRules As System.Windows.Forms.ListView
    Public WithEvents lblRuleOrder As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents gcmdUp As Infragistics.Win.Misc.UltraButton
    Friend WithEvents gcmdDown As Infragistics.Win.Misc.UltraButton
#End Region
End Class
