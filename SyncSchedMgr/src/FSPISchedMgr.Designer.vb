<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSPISchedMgr
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.grdSchedulers = New System.Windows.Forms.DataGridView
        Me.colComputer = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colAddress = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colPort = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pnlCommands = New System.Windows.Forms.FlowLayoutPanel
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdStart = New System.Windows.Forms.Button
        Me.cmdStop = New System.Windows.Forms.Button
        Me.cmdStatus = New System.Windows.Forms.Button
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.cmdLogon = New System.Windows.Forms.Button
        CType(Me.grdSchedulers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCommands.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdSchedulers
        '
        Me.grdSchedulers.AllowUserToAddRows = False
        Me.grdSchedulers.AllowUserToDeleteRows = False
        Me.grdSchedulers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.grdSchedulers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colComputer, Me.colAddress, Me.colPort, Me.colStatus})
        Me.grdSchedulers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdSchedulers.MultiSelect = False
        Me.grdSchedulers.Name = "grdSchedulers"
        Me.grdSchedulers.TabIndex = 0
        '
        'colComputer, colAddress, colPort, colStatus
        '
        Me.colComputer.DataPropertyName = "Computer"
        Me.colComputer.HeaderText = "Computer"
        Me.colComputer.Name = "colComputer"
        Me.colAddress.DataPropertyName = "AgentIPAddr"
        Me.colAddress.HeaderText = "Address"
        Me.colAddress.Name = "colAddress"
        Me.colPort.DataPropertyName = "AgentPort"
        Me.colPort.HeaderText = "Port"
        Me.colPort.Name = "colPort"
        Me.colPort.ValueType = GetType(Integer)
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        '
        'pnlCommands
        '
        Me.pnlCommands.AutoSize = True
        Me.pnlCommands.Controls.AddRange(New System.Windows.Forms.Control() {Me.cmdRefresh, Me.cmdSave, Me.cmdStart, Me.cmdStop, Me.cmdStatus, Me.cmdBrowse, Me.cmdLogon})
        Me.pnlCommands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlCommands.Name = "pnlCommands"
        Me.pnlCommands.TabIndex = 1
        '
        'cmdRefresh ... cmdLogon
        '
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Text = "Refresh"
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Text = "Save"
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Text = "Start"
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Text = "Stop"
        Me.cmdStatus.Name = "cmdStatus"
        Me.cmdStatus.Text = "Status"
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Text = "Browse..."
        Me.cmdLogon.Name = "cmdLogon"
        Me.cmdLogon.Text = "Logon..."
        '
        'FSPISchedMgr
        '
        Me.ClientSize = New System.Drawing.Size(640, 320)
        Me.Controls.Add(Me.grdSchedulers)
        Me.Controls.Add(Me.pnlCommands)
        Me.Name = "FSPISchedMgr"
        Me.Text = "Schedulers"
        CType(Me.grdSchedulers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCommands.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdSchedulers As System.Windows.Forms.DataGridView
    Friend WithEvents colComputer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdStatus As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdLogon As System.Windows.Forms.Button
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
