Partial Class FLayoutScheduleWeekdays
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
	Public WithEvents lblDaysOfWeek As System.Windows.Forms.Label
	Public WithEvents lblWeeksOfMonth As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chklistWeekdays As System.Windows.Forms.CheckedListBox
    Friend WithEvents chklistWeek As System.Windows.Forms.CheckedListBox

	'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleWeekdays))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblDaysOfWeek = New System.Windows.Forms.Label()
        Me.lblWeeksOfMonth = New System.Windows.Forms.Label()
        Me.chklistWeekdays = New System.Windows.Forms.CheckedListBox()
        Me.chklistWeek = New System.Windows.Forms.CheckedListBox()
        Me.SuspendLayout()
        '
        'lblDaysOfWeek
        '
        resources.ApplyResources(Me.lblDaysOfWeek, "lblDaysOfWeek")
        Me.lblDaysOfWeek.BackColor = System.Drawing.Color.Transparent
        Me.lblDaysOfWeek.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDaysOfWeek.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDaysOfWeek.Name = "lblDaysOfWeek"
        '
        'lblWeeksOfMonth
        '
        resources.ApplyResources(Me.lblWeeksOfMonth, "lblWeeksOfMonth")
        Me.lblWeeksOfMonth.BackColor = System.Drawing.Color.Transparent
        Me.lblWeeksOfMonth.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWeeksOfMonth.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWeeksOfMonth.Name = "lblWeeksOfMonth"
        '
        'chklistWeekdays
        '
        resources.ApplyResources(Me.chklistWeekdays, "chklistWeekdays")
        Me.chklistWeekdays.BackColor = System.Drawing.SystemColors.Control
        Me.chklistWeekdays.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.chklistWeekdays.CheckOnClick = True
        Me.chklistWeekdays.Items.AddRange(New Object() {resources.GetString("chklistWeekdays.Items"), resources.GetString("chklistWeekdays.Items1"), resources.GetString("chklistWeekdays.Items2"), resources.GetString("chklistWeekdays.Items3"), resources.GetString("chklistWeekdays.Items4"), resources.GetString("chklistWeekdays.Items5"), resources.GetString("chklistWeekdays.Items6")})
        Me.chklistWeekdays.Name = "chklistWeekdays"
        '
        'chklistWeek
        '
        resources.ApplyResources(Me.chklistWeek, "chklistWeek")
        Me.chklistWeek.BackColor = System.Drawing.SystemColors.Control
        Me.chklistWeek.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.chklistWeek.CheckOnClick = True
        Me.chklistWeek.Items.AddRange(New Object() {resources.GetString("chklistWeek.Items"), resources.GetString("chklistWeek.Items1"), resources.GetString("chklistWeek.Items2"), resources.GetString("chklistWeek.Items3"), resources.GetString("chklistWeek.Items4")})
        Me.chklistWeek.Name = "chklistWeek"
        '
        'FLayoutScheduleWeekdays
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.chklistWeek)
        Me.Controls.Add(Me.chklistWeekdays)
        Me.Controls.Add(Me.lblDaysOfWeek)
        Me.Controls.Add(Me.lblWeeksOfMonth)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutScheduleWeekdays"
        Me.ResumeLayout(False)

    End Sub
End Class
