<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FSPILogDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPILogDetails))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Band1 = New System.Windows.Forms.GroupBox
        Me.txtErrorSource = New System.Windows.Forms.TextBox
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.txtFileName = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtAgent = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtRelation = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtSchedule = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtUser = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.txtDate = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me._lblLog_6 = New System.Windows.Forms.Label
        Me._lblLog_10 = New System.Windows.Forms.Label
        Me._lblLog_3 = New System.Windows.Forms.Label
        Me._lblLog_1 = New System.Windows.Forms.Label
        Me._lblLog_2 = New System.Windows.Forms.Label
        Me._lblLog_7 = New System.Windows.Forms.Label
        Me._lblLog_4 = New System.Windows.Forms.Label
        Me._lblLog_5 = New System.Windows.Forms.Label
        Me.btnLast = New Infragistics.Win.Misc.UltraButton
        Me.btnFirst = New Infragistics.Win.Misc.UltraButton
        Me.btnPrev = New Infragistics.Win.Misc.UltraButton
        Me.btnNext = New Infragistics.Win.Misc.UltraButton
        Me.Band1.SuspendLayout()
        CType(Me.txtFileName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAgent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRelation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSchedule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Band1
        '
        resources.ApplyResources(Me.Band1, "Band1")
        Me.Band1.BackColor = System.Drawing.SystemColors.Control
        Me.Band1.Controls.Add(Me.txtErrorSource)
        Me.Band1.Controls.Add(Me.txtDesc)
        Me.Band1.Controls.Add(Me.txtFileName)
        Me.Band1.Controls.Add(Me.txtAgent)
        Me.Band1.Controls.Add(Me.txtRelation)
        Me.Band1.Controls.Add(Me.txtSchedule)
        Me.Band1.Controls.Add(Me.txtUser)
        Me.Band1.Controls.Add(Me.txtDate)
        Me.Band1.Controls.Add(Me._lblLog_6)
        Me.Band1.Controls.Add(Me._lblLog_10)
        Me.Band1.Controls.Add(Me._lblLog_3)
        Me.Band1.Controls.Add(Me._lblLog_1)
        Me.Band1.Controls.Add(Me._lblLog_2)
        Me.Band1.Controls.Add(Me._lblLog_7)
        Me.Band1.Controls.Add(Me._lblLog_4)
        Me.Band1.Controls.Add(Me._lblLog_5)
        Me.Band1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Band1.Name = "Band1"
        Me.Band1.TabStop = False
        '
        'txtErrorSource
        '
        resources.ApplyResources(Me.txtErrorSource, "txtErrorSource")
        Me.txtErrorSource.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtErrorSource.Name = "txtErrorSource"
        Me.txtErrorSource.ReadOnly = True
        '
        'txtDesc
        '
        resources.ApplyResources(Me.txtDesc, "txtDesc")
        Me.txtDesc.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.ReadOnly = True
        '
        'txtFileName
        '
        resources.ApplyResources(Me.txtFileName, "txtFileName")
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.ReadOnly = True
        '
        'txtAgent
        '
        resources.ApplyResources(Me.txtAgent, "txtAgent")
        Me.txtAgent.Name = "txtAgent"
        Me.txtAgent.ReadOnly = True
        '
        'txtRelation
        '
        resources.ApplyResources(Me.txtRelation, "txtRelation")
        Me.txtRelation.Name = "txtRelation"
        Me.txtRelation.ReadOnly = True
        '
        'txtSchedule
        '
        resources.ApplyResources(Me.txtSchedule, "txtSchedule")
        Me.txtSchedule.Name = "txtSchedule"
        Me.txtSchedule.ReadOnly = True
        '
        'txtUser
        '
        resources.ApplyResources(Me.txtUser, "txtUser")
        Me.txtUser.Name = "txtUser"
        Me.txtUser.ReadOnly = True
        '
        'txtDate
        '
        resources.ApplyResources(Me.txtDate, "txtDate")
        Me.txtDate.Name = "txtDate"
        Me.txtDate.ReadOnly = True
        '
        '_lblLog_6
        '
        resources.ApplyResources(Me._lblLog_6, "_lblLog_6")
        Me._lblLog_6.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_6.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_6.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblLog_6.Name = "_lblLog_6"
        '
        '_lblLog_10
        '
        resources.ApplyResources(Me._lblLog_10, "_lblLog_10")
        Me._lblLog_10.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_10.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_10.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblLog_10.Name = "_lblLog_10"
        '
        '_lblLog_3
        '
        Me._lblLog_3.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_3.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_3.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._lblLog_3, "_lblLog_3")
        Me._lblLog_3.Name = "_lblLog_3"
        '
        '_lblLog_1
        '
        Me._lblLog_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_1.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._lblLog_1, "_lblLog_1")
        Me._lblLog_1.Name = "_lblLog_1"
        '
        '_lblLog_2
        '
        Me._lblLog_2.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_2.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me._lblLog_2, "_lblLog_2")
        Me._lblLog_2.Name = "_lblLog_2"
        '
        '_lblLog_7
        '
        resources.ApplyResources(Me._lblLog_7, "_lblLog_7")
        Me._lblLog_7.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_7.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_7.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblLog_7.Name = "_lblLog_7"
        '
        '_lblLog_4
        '
        resources.ApplyResources(Me._lblLog_4, "_lblLog_4")
        Me._lblLog_4.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_4.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_4.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblLog_4.Name = "_lblLog_4"
        '
        '_lblLog_5
        '
        resources.ApplyResources(Me._lblLog_5, "_lblLog_5")
        Me._lblLog_5.BackColor = System.Drawing.SystemColors.Control
        Me._lblLog_5.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblLog_5.ForeColor = System.Drawing.SystemColors.ControlText
        Me._lblLog_5.Name = "_lblLog_5"
        '
        'btnLast
        '
        resources.ApplyResources(Me.btnLast, "btnLast")
        Me.btnLast.Name = "btnLast"
        '
        'btnFirst
        '
        resources.ApplyResources(Me.btnFirst, "btnFirst")
        Me.btnFirst.Name = "btnFirst"
        '
        'btnPrev
        '
        resources.ApplyResources(Me.btnPrev, "btnPrev")
        Me.btnPrev.Name = "btnPrev"
        '
        'btnNext
        '
        resources.ApplyResources(Me.btnNext, "btnNext")
        Me.btnNext.Name = "btnNext"
        '
        'FSPILogDetails
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnPrev)
        Me.Controls.Add(Me.btnFirst)
        Me.Controls.Add(Me.btnLast)
        Me.Controls.Add(Me.Band1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Name = "FSPILogDetails"
        Me.ShowInTaskbar = False
        Me.Band1.ResumeLayout(False)
        Me.Band1.PerformLayout()
        CType(Me.txtFileName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAgent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRelation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSchedule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents _lblLog_6 As System.Windows.Forms.Label
    Public WithEvents _lblLog_10 As System.Windows.Forms.Label
    Public WithEvents _lblLog_3 As System.Windows.Forms.Label
    Public WithEvents _lblLog_1 As System.Windows.Forms.Label
    Public WithEvents _lblLog_2 As System.Windows.Forms.Label
    Public WithEvents _lblLog_7 As System.Windows.Forms.Label
    Public WithEvents _lblLog_4 As System.Windows.Forms.Label
    Public WithEvents _lblLog_5 As System.Windows.Forms.Label
    Public WithEvents Band1 As System.Windows.Forms.GroupBox
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnLast As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnFirst As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnPrev As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnNext As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtDate As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtUser As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtSchedule As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtRelation As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtAgent As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtFileName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtErrorSource As System.Windows.Forms.TextBox
End Class
