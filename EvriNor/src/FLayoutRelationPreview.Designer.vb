<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FLayoutRelationPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationPreview))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.framePreviewOptions = New System.Windows.Forms.GroupBox
        Me.optsPreview = New Infragistics.Win.UltraWinEditors.UltraOptionSet
        Me.framePreviewOptions.SuspendLayout()
        CType(Me.optsPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'framePreviewOptions
        '
        resources.ApplyResources(Me.framePreviewOptions, "framePreviewOptions")
        Me.framePreviewOptions.BackColor = System.Drawing.Color.Transparent
        Me.framePreviewOptions.Controls.Add(Me.optsPreview)
        Me.framePreviewOptions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.framePreviewOptions.Name = "framePreviewOptions"
        Me.framePreviewOptions.TabStop = False
        '
        'optsPreview
        '
        resources.ApplyResources(Me.optsPreview, "optsPreview")
        Me.optsPreview.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = CType(0, Short)
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = CType(1, Short)
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        ValueListItem3.DataValue = 2
        resources.ApplyResources(ValueListItem3, "ValueListItem3")
        Me.optsPreview.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3})
        Me.optsPreview.ItemSpacingVertical = 16
        Me.optsPreview.MaxColumnWidth = 2000
        Me.optsPreview.Name = "optsPreview"
        Me.optsPreview.TextIndentation = 4
        Me.optsPreview.UseMnemonics = True
        '
        'FLayoutRelationPreview
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.framePreviewOptions)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationPreview"
        Me.framePreviewOptions.ResumeLayout(False)
        CType(Me.optsPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents framePreviewOptions As System.Windows.Forms.GroupBox
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents optsPreview As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region
End Class
