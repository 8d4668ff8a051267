Partial Class FLayoutRestoreSource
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
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Public WithEvents listSourcePath As System.Windows.Forms.ListView
	Friend WithEvents cmdEditSourcePath As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdRemoveSourcePath As Infragistics.Win.Misc.UltraButton
	Friend WithEvents cmdAddSourcePath As Infragistics.Win.Misc.UltraButton
    Public WithEvents lblSourceDirections As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRestoreSource))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSourceDirections = New System.Windows.Forms.Label
        Me.listSourcePath = New System.Windows.Forms.ListView
        Me.cmdEditSourcePath = New Infragistics.Win.Misc.UltraButton
        Me.cmdRemoveSourcePath = New Infragistics.Win.Misc.UltraButton
        Me.cmdAddSourcePath = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'lblSourceDirections
        '
        resources.ApplyResources(Me.lblSourceDirections, "lblSourceDirections")
        Me.lblSourceDirections.BackColor = System.Drawing.Color.Transparent
        Me.lblSourceDirections.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSourceDirections.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSourceDirections.Name = "lblSourceDirections"
        '
        'listSourcePath
        '
        resources.ApplyResources(Me.listSourcePath, "listSourcePath")
        Me.listSourcePath.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.listSourcePath.FullRowSelect = True
        Me.listSourcePath.MultiSelect = False
        Me.listSourcePath.Name = "listSourcePath"
        Me.listSourcePath.UseCompatibleStateImageBehavior = False
        Me.listSourcePath.View = System.Windows.Forms.View.Details
        '
        'cmdEditSourcePath
        '
        resources.ApplyResources(Me.cmdEditSourcePath, "cmdEditSourcePath")
        Me.cmdEditSourcePath.Name = "cmdEditSourcePath"
        '
        'cmdRemoveSourcePath
        '
        resources.ApplyResources(Me.cmdRemoveSourcePath, "cmdRemoveSourcePath")
        Me.cmdRemoveSourcePath.Name = "cmdRemoveSourcePath"
        '
        'cmdAddSourcePath
        '
        resources.ApplyResources(Me.cmdAddSourcePath, "cmdAddSourcePath")
        Me.cmdAddSourcePath.Name = "cmdAddSourcePath"
        '
        'FLayoutRestoreSource
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdEditSourcePath)
        Me.Controls.Add(Me.cmdRemoveSourcePath)
        Me.Controls.Add(Me.cmdAddSourcePath)
        Me.Controls.Add(Me.listSourcePath)
        Me.Controls.Add(Me.lblSourceDirections)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutRestoreSource"
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
