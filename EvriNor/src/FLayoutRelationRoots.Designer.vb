<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FLayoutRelationRoots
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationRoots))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.listPaths = New System.Windows.Forms.ListView
        Me.lblRootDirections = New System.Windows.Forms.Label
        Me.cmdEditPath = New Infragistics.Win.Misc.UltraButton
        Me.cmdRemovePath = New Infragistics.Win.Misc.UltraButton
        Me.cmdAddPath = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'listPaths
        '
        resources.ApplyResources(Me.listPaths, "listPaths")
        Me.listPaths.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listPaths.FullRowSelect = True
        Me.listPaths.MultiSelect = False
        Me.listPaths.Name = "listPaths"
        Me.listPaths.UseCompatibleStateImageBehavior = False
        Me.listPaths.View = System.Windows.Forms.View.Details
        '
        'lblRootDirections
        '
        resources.ApplyResources(Me.lblRootDirections, "lblRootDirections")
        Me.lblRootDirections.BackColor = System.Drawing.Color.Transparent
        Me.lblRootDirections.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblRootDirections.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblRootDirections.Name = "lblRootDirections"
        '
        'cmdEditPath
        '
        resources.ApplyResources(Me.cmdEditPath, "cmdEditPath")
        Me.cmdEditPath.Name = "cmdEditPath"
        '
        'cmdRemovePath
        '
        resources.ApplyResources(Me.cmdRemovePath, "cmdRemovePath")
        Me.cmdRemovePath.Name = "cmdRemovePath"
        '
        'cmdAddPath
        '
        resources.ApplyResources(Me.cmdAddPath, "cmdAddPath")
        Me.cmdAddPath.Name = "cmdAddPath"
        '
        'FLayoutRelationRoots
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdEditPath)
        Me.Controls.Add(Me.cmdRemovePath)
        Me.Controls.Add(Me.cmdAddPath)
        Me.Controls.Add(Me.listPaths)
        Me.Controls.Add(Me.lblRootDirections)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationRoots"
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents listPaths As System.Windows.Forms.ListView
    Public WithEvents lblRootDirections As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdEditPath As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdRemovePath As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdAddPath As Infragistics.Win.Misc.UltraButton
#End Region
End Class
