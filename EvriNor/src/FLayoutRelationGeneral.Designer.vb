Partial Class FLayoutRelationGeneral
	Inherits System.Windows.Forms.Form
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
	Public WithEvents listGenPaths As System.Windows.Forms.ListView
	Public WithEvents lblGenDescription As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    Friend WithEvents mtxtGenDescription As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdGenEditPath As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdGenRemovePath As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdGenAddPath As Infragistics.Win.Misc.UltraButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationGeneral))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.listGenPaths = New System.Windows.Forms.ListView
        Me.lblGenDescription = New System.Windows.Forms.Label
        Me.mtxtGenDescription = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdGenEditPath = New Infragistics.Win.Misc.UltraButton
        Me.cmdGenRemovePath = New Infragistics.Win.Misc.UltraButton
        Me.cmdGenAddPath = New Infragistics.Win.Misc.UltraButton
        CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'listGenPaths
        '
        resources.ApplyResources(Me.listGenPaths, "listGenPaths")
        Me.listGenPaths.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listGenPaths.FullRowSelect = True
        Me.listGenPaths.MultiSelect = False
        Me.listGenPaths.Name = "listGenPaths"
        Me.listGenPaths.UseCompatibleStateImageBehavior = False
        Me.listGenPaths.View = System.Windows.Forms.View.Details
        '
        'lblGenDescription
        '
        resources.ApplyResources(Me.lblGenDescription, "lblGenDescription")
        Me.lblGenDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblGenDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenDescription.Name = "lblGenDescription"
        '
        'mtxtGenDescription
        '
        resources.ApplyResources(Me.mtxtGenDescription, "mtxtGenDescription")
        Me.mtxtGenDescription.Name = "mtxtGenDescription"
        Me.mtxtGenDescription.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        '
        'cmdGenEditPath
        '
        resources.ApplyResources(Me.cmdGenEditPath, "cmdGenEditPath")
        Me.cmdGenEditPath.Name = "cmdGenEditPath"
        '
        'cmdGenRemovePath
        '
        resources.ApplyResources(Me.cmdGenRemovePath, "cmdGenRemovePath")
        Me.cmdGenRemovePath.Name = "cmdGenRemovePath"
        '
        'cmdGenAddPath
        '
        resources.ApplyResources(Me.cmdGenAddPath, "cmdGenAddPath")
        Me.cmdGenAddPath.Name = "cmdGenAddPath"
        '
        'FLayoutRelationGeneral
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdGenEditPath)
        Me.Controls.Add(Me.cmdGenRemovePath)
        Me.Controls.Add(Me.cmdGenAddPath)
        Me.Controls.Add(Me.mtxtGenDescription)
        Me.Controls.Add(Me.listGenPaths)
        Me.Controls.Add(Me.lblGenDescription)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationGeneral"
        CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
