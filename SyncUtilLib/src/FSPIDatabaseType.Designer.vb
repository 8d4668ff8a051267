<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPIDatabaseType
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIDatabaseType))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblSQLServerName = New System.Windows.Forms.Label
        Me.lblSQLDBName = New System.Windows.Forms.Label
        Me.lblDBPath = New System.Windows.Forms.Label
        Me.lblInstrux = New System.Windows.Forms.Label
        Me.txtDBPath = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtSQLDBName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtSQLServerName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton
        Me.cmdBrowsePath = New Infragistics.Win.Misc.UltraButton
        Me.cmdContinue = New Infragistics.Win.Misc.UltraButton
        Me.optsDBType = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        CType(Me.txtDBPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLDBName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSQLServerName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optsDBType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSQLServerName
        '
        Me.lblSQLServerName.BackColor = System.Drawing.Color.Transparent
        Me.lblSQLServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSQLServerName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblSQLServerName, "lblSQLServerName")
        Me.lblSQLServerName.Name = "lblSQLServerName"
        '
        'lblSQLDBName
        '
        Me.lblSQLDBName.BackColor = System.Drawing.Color.Transparent
        Me.lblSQLDBName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSQLDBName.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.lblSQLDBName, "lblSQLDBName")
        Me.lblSQLDBName.Name = "lblSQLDBName"
        '
        'lblDBPath
        '
        resources.ApplyResources(Me.lblDBPath, "lblDBPath")
        Me.lblDBPath.BackColor = System.Drawing.Color.Transparent
        Me.lblDBPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDBPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDBPath.Name = "lblDBPath"
        '
        'lblInstrux
        '
        resources.ApplyResources(Me.lblInstrux, "lblInstrux")
        Me.lblInstrux.BackColor = System.Drawing.Color.Transparent
        Me.lblInstrux.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInstrux.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInstrux.Name = "lblInstrux"
        '
        'txtDBPath
        '
        resources.ApplyResources(Me.txtDBPath, "txtDBPath")
        Me.txtDBPath.Name = "txtDBPath"
        '
        'txtSQLDBName
        '
        resources.ApplyResources(Me.txtSQLDBName, "txtSQLDBName")
        Me.txtSQLDBName.Name = "txtSQLDBName"
        '
        'txtSQLServerName
        '
        resources.ApplyResources(Me.txtSQLServerName, "txtSQLServerName")
        Me.txtSQLServerName.Name = "txtSQLServerName"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdBrowsePath
        '
        resources.ApplyResources(Me.cmdBrowsePath, "cmdBrowsePath")
        Me.cmdBrowsePath.Name = "cmdBrowsePath"
        Me.cmdBrowsePath.UseHotTracking = Infragistics.Win.DefaultableBoolean.True
        '
        'cmdContinue
        '
        resources.ApplyResources(Me.cmdContinue, "cmdContinue")
        Me.cmdContinue.Name = "cmdContinue"
        '
        'optsDBType
        '
        resources.ApplyResources(Me.optsDBType, "optsDBType")
        Me.optsDBType.BackColor = System.Drawing.Color.Transparent
        Me.optsDBType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = 0
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = 1
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        Me.optsDBType.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.optsDBType.ItemSpacingVertical = 16
        Me.optsDBType.MaxColumnWidth = 2000
        Me.optsDBType.Name = "optsDBType"
        Me.optsDBType.TextIndentation = 4
        '
        'FSPIDatabaseType
        '
        Me.AcceptButton = Me.cmdContinue
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.optsDBType)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.cmdBrowsePath)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.txtSQLServerName)
        Me.Controls.Add(Me.txtSQLDBName)
        Me.Controls.Add(Me.txtDBPath)
        Me.Controls.Add(Me.lblSQLServerName)
        Me.Controls.Add(Me.lblSQLDBName)
        Me.Controls.Add(Me.lblDBPath)
        Me.Controls.Add(Me.lblInstrux)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.MaximizeBox = False
        Me.Name = "FSPIDatabaseType"
        Me.ShowInTaskbar = False
        CType(Me.txtDBPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLDBName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSQLServerName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optsDBType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblSQLServerName As System.Windows.Forms.Label
    Public WithEvents lblSQLDBName As System.Windows.Forms.Label
    Public WithEvents lblDBPath As System.Windows.Forms.Label
    Public WithEvents lblInstrux As System.Windows.Forms.Label
    Friend WithEvents txtDBPath As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSQLDBName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSQLServerName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdBrowsePath As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdContinue As Infragistics.Win.Misc.UltraButton
    Friend WithEvents optsDBType As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region
End Class
