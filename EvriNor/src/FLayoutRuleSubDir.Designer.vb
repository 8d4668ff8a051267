<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutRuleSubDir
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
	Public WithEvents lblRuleSubDir As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents chkDoSubs As Infragistics.Win.UltraWinEditors.UltraCheckEditor
	Friend WithEvents treeSubDir As Infragistics.Win.UltraWinTree.UltraTree
	Friend WithEvents txtSubDir As Infragistics.Win.UltraWinEditors.UltraTextEditor
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRuleSubDir))
		Dim Override1 As Infragistics.Win.UltraWinTree.Override = New Infragistics.Win.UltraWinTree.Override
		Me.ToolTip = New System.Windows.Forms.ToolTip(components)
		Me.lblRuleSubDir = New System.Windows.Forms.Label
		Me.chkDoSubs = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
		Me.treeSubDir = New Infragistics.Win.UltraWinTree.UltraTree
		Me.txtSubDir = New Infragistics.Win.UltraWinEditors.UltraTextEditor
		CType(Me.treeSubDir, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtSubDir, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lblRuleSubDir
		'
		resources.ApplyResources(Me.lblRuleSubDir, "lblRuleSubDir")
		Me.lblRuleSubDir.BackColor = System.Drawing.Color.Transparent
		Me.lblRuleSubDir.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRuleSubDir.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblRuleSubDir.Name = "lblRuleSubDir"
		'
		'chkDoSubs
		'
		resources.ApplyResources(Me.chkDoSubs, "chkDoSubs")
		Me.chkDoSubs.BackColor = System.Drawing.Color.Transparent
		Me.chkDoSubs.BackColorInternal = System.Drawing.Color.Transparent
		Me.chkDoSubs.Name = "chkDoSubs"
		Me.chkDoSubs.UseMnemonics = True
		'
		'treeSubDir
		'
		resources.ApplyResources(Me.treeSubDir, "treeSubDir")
		Me.treeSubDir.HideSelection = False
		Me.treeSubDir.Name = "treeSubDir"
		Override1.HotTracking = Infragistics.Win.DefaultableBoolean.True
		Override1.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.Standard
		Override1.Sort = Infragistics.Win.UltraWinTree.SortType.None
		Me.treeSubDir.Override = Override1
		'
		'txtSubDir
		'
		resources.ApplyResources(Me.txtSubDir, "txtSubDir")
		Me.txtSubDir.Name = "txtSubDir"
		'
		'FLayoutRuleSubDir
		'
		resources.ApplyResources(Me, "$this")
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.txtSubDir)
		Me.Controls.Add(Me.treeSubDir)
		Me.Controls.Add(Me.chkDoSubs)
		Me.Controls.Add(Me.lblRuleSubDir)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.HelpButton = True
		Me.Name = "FLayoutRuleSubDir"
		CType(Me.treeSubDir, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtSubDir, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
