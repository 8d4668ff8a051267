Imports Infragistics.Win.UltraWinEditors
Partial Class FLayoutScheduleGeneral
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
    Public WithEvents lblGenNextRunDate As System.Windows.Forms.Label
    Public WithEvents lblGenDescription As System.Windows.Forms.Label
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents chkRunOnce As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkGenHold As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents pickNextRunTime As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents pickNextRunDate As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents mtxtGenDescription As Infragistics.Win.UltraWinEditors.UltraTextEditor
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutScheduleGeneral))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblGenNextRunDate = New System.Windows.Forms.Label()
        Me.lblGenDescription = New System.Windows.Forms.Label()
        Me.chkRunOnce = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkGenHold = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.pickNextRunTime = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.pickNextRunDate = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.mtxtGenDescription = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        CType(Me.chkRunOnce, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkGenHold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pickNextRunTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pickNextRunDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblGenNextRunDate
        '
        resources.ApplyResources(Me.lblGenNextRunDate, "lblGenNextRunDate")
        Me.lblGenNextRunDate.BackColor = System.Drawing.Color.Transparent
        Me.lblGenNextRunDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenNextRunDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenNextRunDate.Name = "lblGenNextRunDate"
        '
        'lblGenDescription
        '
        resources.ApplyResources(Me.lblGenDescription, "lblGenDescription")
        Me.lblGenDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblGenDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblGenDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblGenDescription.Name = "lblGenDescription"
        '
        'chkRunOnce
        '
        resources.ApplyResources(Me.chkRunOnce, "chkRunOnce")
        Me.chkRunOnce.BackColor = System.Drawing.Color.Transparent
        Me.chkRunOnce.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkRunOnce.Name = "chkRunOnce"
        Me.chkRunOnce.UseMnemonics = True
        '
        'chkGenHold
        '
        resources.ApplyResources(Me.chkGenHold, "chkGenHold")
        Me.chkGenHold.BackColor = System.Drawing.Color.Transparent
        Me.chkGenHold.BackColorInternal = System.Drawing.Color.Transparent
        Me.chkGenHold.Name = "chkGenHold"
        Me.chkGenHold.UseMnemonics = True
        '
        'pickNextRunTime
        '
        resources.ApplyResources(Me.pickNextRunTime, "pickNextRunTime")
        Me.pickNextRunTime.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
        Me.pickNextRunTime.MaskInput = "{time}"
        Me.pickNextRunTime.Name = "pickNextRunTime"
        Me.pickNextRunTime.SpinButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
        Me.pickNextRunTime.SpinWrap = True
        '
        'pickNextRunDate
        '
        resources.ApplyResources(Me.pickNextRunDate, "pickNextRunDate")
        Me.pickNextRunDate.MaskInput = "{date}"
        Me.pickNextRunDate.Name = "pickNextRunDate"
        Me.pickNextRunDate.SpinWrap = True
        '
        'mtxtGenDescription
        '
        resources.ApplyResources(Me.mtxtGenDescription, "mtxtGenDescription")
        Me.mtxtGenDescription.Name = "mtxtGenDescription"
        Me.mtxtGenDescription.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        '
        'FLayoutScheduleGeneral
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.mtxtGenDescription)
        Me.Controls.Add(Me.pickNextRunTime)
        Me.Controls.Add(Me.pickNextRunDate)
        Me.Controls.Add(Me.chkGenHold)
        Me.Controls.Add(Me.chkRunOnce)
        Me.Controls.Add(Me.lblGenNextRunDate)
        Me.Controls.Add(Me.lblGenDescription)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutScheduleGeneral"
        CType(Me.chkRunOnce, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkGenHold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pickNextRunTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pickNextRunDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mtxtGenDescription, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class
