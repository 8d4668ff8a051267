<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutMonitorIntervalList
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutMonitorIntervalList))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lvwIntervals = New System.Windows.Forms.ListView
        Me.lblIntervalDirections = New System.Windows.Forms.Label
        Me.cmdAddInterval = New Infragistics.Win.Misc.UltraButton
        Me.cmdRemoveInterval = New Infragistics.Win.Misc.UltraButton
        Me.cmdEditInterval = New Infragistics.Win.Misc.UltraButton
        Me.SuspendLayout()
        '
        'lvwIntervals
        '
        resources.ApplyResources(Me.lvwIntervals, "lvwIntervals")
        Me.lvwIntervals.FullRowSelect = True
        Me.lvwIntervals.MultiSelect = False
        Me.lvwIntervals.Name = "lvwIntervals"
        Me.lvwIntervals.UseCompatibleStateImageBehavior = False
        Me.lvwIntervals.View = System.Windows.Forms.View.Details
        '
        'lblIntervalDirections
        '
        resources.ApplyResources(Me.lblIntervalDirections, "lblIntervalDirections")
        Me.lblIntervalDirections.BackColor = System.Drawing.Color.Transparent
        Me.lblIntervalDirections.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblIntervalDirections.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblIntervalDirections.Name = "lblIntervalDirections"
        '
        'cmdAddInterval
        '
        resources.ApplyResources(Me.cmdAddInterval, "cmdAddInterval")
        Me.cmdAddInterval.Name = "cmdAddInterval"
        '
        'cmdRemoveInterval
        '
        resources.ApplyResources(Me.cmdRemoveInterval, "cmdRemoveInterval")
        Me.cmdRemoveInterval.Name = "cmdRemoveInterval"
        '
        'cmdEditInterval
        '
        resources.ApplyResources(Me.cmdEditInterval, "cmdEditInterval")
        Me.cmdEditInterval.Name = "cmdEditInterval"
        '
        'FLayoutMonitorIntervalList
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdEditInterval)
        Me.Controls.Add(Me.cmdRemoveInterval)
        Me.Controls.Add(Me.cmdAddInterval)
        Me.Controls.Add(Me.lvwIntervals)
        Me.Controls.Add(Me.lblIntervalDirections)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutMonitorIntervalList"
        Me.ResumeLayout(False)

    End Sub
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
    Public WithEvents lvwIntervals As System.Windows.Forms.ListView
    Public WithEvents lblIntervalDirections As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents cmdAddInterval As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdRemoveInterval As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdEditInterval As Infragistics.Win.Misc.UltraButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
#End Region 
End Class
