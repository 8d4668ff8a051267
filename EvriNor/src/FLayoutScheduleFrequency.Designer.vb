Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Infragistics.Shared

Partial Class FLayoutScheduleFrequency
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
	Public WithEvents lblWhenToRun As System.Windows.Forms.Label
	Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkRunByWeekday As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkRunByWeek As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkRunByDay As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkRunByMonth As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents optsFrequency As Infragistics.Win.UltraWinEditors.UltraOptionSet
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleFrequency))
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblWhenToRun = New System.Windows.Forms.Label()
        Me.chkRunByWeekday = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkRunByWeek = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkRunByDay = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkRunByMonth = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.optsFrequency = New Infragistics.Win.UltraWinEditors.UltraOptionSet()
        CType(Me.optsFrequency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblWhenToRun
        '
        resources.ApplyResources(Me.lblWhenToRun, "lblWhenToRun")
        Me.lblWhenToRun.BackColor = System.Drawing.Color.Transparent
        Me.lblWhenToRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblWhenToRun.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblWhenToRun.Name = "lblWhenToRun"
        '
        'chkRunByWeekday
        '
        resources.ApplyResources(Me.chkRunByWeekday, "chkRunByWeekday")
        Me.chkRunByWeekday.BackColor = System.Drawing.Color.Transparent
        Me.chkRunByWeekday.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkRunByWeekday.Name = "chkRunByWeekday"
        Me.chkRunByWeekday.UseMnemonics = True
        '
        'chkRunByWeek
        '
        resources.ApplyResources(Me.chkRunByWeek, "chkRunByWeek")
        Me.chkRunByWeek.BackColor = System.Drawing.Color.Transparent
        Me.chkRunByWeek.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkRunByWeek.Name = "chkRunByWeek"
        Me.chkRunByWeek.UseMnemonics = True
        '
        'chkRunByDay
        '
        resources.ApplyResources(Me.chkRunByDay, "chkRunByDay")
        Me.chkRunByDay.BackColor = System.Drawing.Color.Transparent
        Me.chkRunByDay.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkRunByDay.Name = "chkRunByDay"
        Me.chkRunByDay.UseMnemonics = True
        '
        'chkRunByMonth
        '
        resources.ApplyResources(Me.chkRunByMonth, "chkRunByMonth")
        Me.chkRunByMonth.BackColor = System.Drawing.Color.Transparent
        Me.chkRunByMonth.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkRunByMonth.Name = "chkRunByMonth"
        Me.chkRunByMonth.UseMnemonics = True
        '
        'optsFrequency
        '
        resources.ApplyResources(Me.optsFrequency, "optsFrequency")
        Me.optsFrequency.BackColor = System.Drawing.Color.Transparent
        Me.optsFrequency.BackColorInternal = System.Drawing.Color.Transparent
        Me.optsFrequency.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        ValueListItem1.DataValue = CType(0, Short)
        resources.ApplyResources(ValueListItem1, "ValueListItem1")
        ValueListItem2.DataValue = CType(1, Short)
        resources.ApplyResources(ValueListItem2, "ValueListItem2")
        Me.optsFrequency.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2})
        Me.optsFrequency.ItemSpacingVertical = 8
        Me.optsFrequency.MaxColumnWidth = 2000
        Me.optsFrequency.Name = "optsFrequency"
        Me.optsFrequency.TextIndentation = 4
        Me.optsFrequency.UseMnemonics = True
        '
        'FLayoutScheduleFrequency
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.optsFrequency)
        Me.Controls.Add(Me.chkRunByMonth)
        Me.Controls.Add(Me.chkRunByDay)
        Me.Controls.Add(Me.chkRunByWeek)
        Me.Controls.Add(Me.chkRunByWeekday)
        Me.Controls.Add(Me.lblWhenToRun)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutScheduleFrequency"
        Me.Tag = "1920"
        CType(Me.optsFrequency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
