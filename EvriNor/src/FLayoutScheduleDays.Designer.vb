Partial Class FLayoutScheduleDays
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
	Public WithEvents lblDaysOfMonth As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chklistSchedDaysOfMth As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmdDaysInvert As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdDaysSelectAll As Infragistics.Win.Misc.UltraButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleDays))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblDaysOfMonth = New System.Windows.Forms.Label()
        Me.chklistSchedDaysOfMth = New System.Windows.Forms.CheckedListBox()
        Me.cmdDaysInvert = New Infragistics.Win.Misc.UltraButton()
        Me.cmdDaysSelectAll = New Infragistics.Win.Misc.UltraButton()
        Me.SuspendLayout()
        '
        'lblDaysOfMonth
        '
        resources.ApplyResources(Me.lblDaysOfMonth, "lblDaysOfMonth")
        Me.lblDaysOfMonth.BackColor = System.Drawing.Color.Transparent
        Me.lblDaysOfMonth.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDaysOfMonth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDaysOfMonth.Name = "lblDaysOfMonth"
        '
        'chklistSchedDaysOfMth
        '
        resources.ApplyResources(Me.chklistSchedDaysOfMth, "chklistSchedDaysOfMth")
        Me.chklistSchedDaysOfMth.BackColor = System.Drawing.SystemColors.Control
        Me.chklistSchedDaysOfMth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.chklistSchedDaysOfMth.CheckOnClick = True
        Me.chklistSchedDaysOfMth.Items.AddRange(New Object() {resources.GetString("chklistSchedDaysOfMth.Items"), resources.GetString("chklistSchedDaysOfMth.Items1"), resources.GetString("chklistSchedDaysOfMth.Items2"), resources.GetString("chklistSchedDaysOfMth.Items3"), resources.GetString("chklistSchedDaysOfMth.Items4"), resources.GetString("chklistSchedDaysOfMth.Items5"), resources.GetString("chklistSchedDaysOfMth.Items6"), resources.GetString("chklistSchedDaysOfMth.Items7"), resources.GetString("chklistSchedDaysOfMth.Items8"), resources.GetString("chklistSchedDaysOfMth.Items9"), resources.GetString("chklistSchedDaysOfMth.Items10"), resources.GetString("chklistSchedDaysOfMth.Items11"), resources.GetString("chklistSchedDaysOfMth.Items12"), resources.GetString("chklistSchedDaysOfMth.Items13"), resources.GetString("chklistSchedDaysOfMth.Items14"), resources.GetString("chklistSchedDaysOfMth.Items15"), resources.GetString("chklistSchedDaysOfMth.Items16"), resources.GetString("chklistSchedDaysOfMth.Items17"), resources.GetString("chklistSchedDaysOfMth.Items18"), resources.GetString("chklistSchedDaysOfMth.Items19"), resources.GetString("chklistSchedDaysOfMth.Items20"), resources.GetString("chklistSchedDaysOfMth.Items21"), resources.GetString("chklistSchedDaysOfMth.Items22"), resources.GetString("chklistSchedDaysOfMth.Items23"), resources.GetString("chklistSchedDaysOfMth.Items24"), resources.GetString("chklistSchedDaysOfMth.Items25"), resources.GetString("chklistSchedDaysOfMth.Items26"), resources.GetString("chklistSchedDaysOfMth.Items27"), resources.GetString("chklistSchedDaysOfMth.Items28"), resources.GetString("chklistSchedDaysOfMth.Items29"), resources.GetString("chklistSchedDaysOfMth.Items30"), resources.GetString("chklistSchedDaysOfMth.Items31")})
        Me.chklistSchedDaysOfMth.MultiColumn = True
        Me.chklistSchedDaysOfMth.Name = "chklistSchedDaysOfMth"
        '
        'cmdDaysInvert
        '
        resources.ApplyResources(Me.cmdDaysInvert, "cmdDaysInvert")
        Me.cmdDaysInvert.Name = "cmdDaysInvert"
        '
        'cmdDaysSelectAll
        '
        resources.ApplyResources(Me.cmdDaysSelectAll, "cmdDaysSelectAll")
        Me.cmdDaysSelectAll.Name = "cmdDaysSelectAll"
        '
        'FLayoutScheduleDays
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdDaysSelectAll)
        Me.Controls.Add(Me.cmdDaysInvert)
        Me.Controls.Add(Me.chklistSchedDaysOfMth)
        Me.Controls.Add(Me.lblDaysOfMonth)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutScheduleDays"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
