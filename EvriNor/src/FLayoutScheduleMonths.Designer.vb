Partial Class FLayoutScheduleMonths
#Region "Windows Form Designer generated code "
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
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
	Public WithEvents lblMonthsOfYear As System.Windows.Forms.Label
	Friend WithEvents chklistSchedMonths As System.Windows.Forms.CheckedListBox
    Friend WithEvents cmdMonthsSelectAll As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdMonthsInvert As Infragistics.Win.Misc.UltraButton
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleMonths))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblMonthsOfYear = New System.Windows.Forms.Label()
        Me.chklistSchedMonths = New System.Windows.Forms.CheckedListBox()
        Me.cmdMonthsSelectAll = New Infragistics.Win.Misc.UltraButton()
        Me.cmdMonthsInvert = New Infragistics.Win.Misc.UltraButton()
        Me.SuspendLayout()
        '
        'lblMonthsOfYear
        '
        resources.ApplyResources(Me.lblMonthsOfYear, "lblMonthsOfYear")
        Me.lblMonthsOfYear.BackColor = System.Drawing.Color.Transparent
        Me.lblMonthsOfYear.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMonthsOfYear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMonthsOfYear.Name = "lblMonthsOfYear"
        '
        'chklistSchedMonths
        '
        resources.ApplyResources(Me.chklistSchedMonths, "chklistSchedMonths")
        Me.chklistSchedMonths.BackColor = System.Drawing.SystemColors.Control
        Me.chklistSchedMonths.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.chklistSchedMonths.CheckOnClick = True
        Me.chklistSchedMonths.Items.AddRange(New Object() {resources.GetString("chklistSchedMonths.Items"), resources.GetString("chklistSchedMonths.Items1"), resources.GetString("chklistSchedMonths.Items2"), resources.GetString("chklistSchedMonths.Items3"), resources.GetString("chklistSchedMonths.Items4"), resources.GetString("chklistSchedMonths.Items5"), resources.GetString("chklistSchedMonths.Items6"), resources.GetString("chklistSchedMonths.Items7"), resources.GetString("chklistSchedMonths.Items8"), resources.GetString("chklistSchedMonths.Items9"), resources.GetString("chklistSchedMonths.Items10"), resources.GetString("chklistSchedMonths.Items11")})
        Me.chklistSchedMonths.MultiColumn = True
        Me.chklistSchedMonths.Name = "chklistSchedMonths"
        '
        'cmdMonthsSelectAll
        '
        resources.ApplyResources(Me.cmdMonthsSelectAll, "cmdMonthsSelectAll")
        Me.cmdMonthsSelectAll.Name = "cmdMonthsSelectAll"
        '
        'cmdMonthsInvert
        '
        resources.ApplyResources(Me.cmdMonthsInvert, "cmdMonthsInvert")
        Me.cmdMonthsInvert.Name = "cmdMonthsInvert"
        '
        'FLayoutScheduleMonths
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.cmdMonthsSelectAll)
        Me.Controls.Add(Me.cmdMonthsInvert)
        Me.Controls.Add(Me.chklistSchedMonths)
        Me.Controls.Add(Me.lblMonthsOfYear)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FLayoutScheduleMonths"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
