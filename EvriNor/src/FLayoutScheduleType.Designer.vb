Partial Class FLayoutScheduleType
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	Public WithEvents lblOnceMany As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents optsRun As Infragistics.Win.UltraWinEditors.UltraOptionSet

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleType))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblOnceMany = New System.Windows.Forms.Label()
        Me.optsRun = New Infragistics.Win.UltraWinEditors.UltraOptionSet()
        CType(Me.optsRun, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblOnceMany
        '
        resources.ApplyResources(Me.lblOnceMany, "lblOnceMany")
        Me.lblOnceMany.BackColor = System.Drawing.Color.Transparent
        Me.lblOnceMany.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblOnceMany.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOnceMany.Name = "lblOnceMany"
        '
        'optsRun
        '
        resources.ApplyResources(Me.optsRun, "optsRun")
        Me.optsRun.BackColor = System.Drawing.Color.Transparent
        Me.optsRun.BackColorInternal = System.Drawing.Color.Transparent
        Me.optsRun.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = 1
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = 2
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        Me.optsRun.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.optsRun.ItemSpacingVertical = 32
        Me.optsRun.MaxColumnWidth = 2000
        Me.optsRun.Name = "optsRun"
        Me.optsRun.TextIndentation = 4
        Me.optsRun.UseMnemonics = True
        '
        'FLayoutScheduleType
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.optsRun)
        Me.Controls.Add(Me.lblOnceMany)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutScheduleType"
        CType(Me.optsRun, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
