<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutRelationStatistics
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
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
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    Public WithEvents lblLastDurationHdr As System.Windows.Forms.Label
    Public WithEvents lblLastScheduleIdHdr As System.Windows.Forms.Label
    Public WithEvents lblLastModifiedHdr As System.Windows.Forms.Label
    Public WithEvents lblLastRunHdr As System.Windows.Forms.Label
    Public WithEvents lblLastNumScannedHdr As System.Windows.Forms.Label
    Public WithEvents lblLastNumFilesHdr As System.Windows.Forms.Label
    Public WithEvents lblLastModified As System.Windows.Forms.Label
    Public WithEvents lblLastNumScanned As System.Windows.Forms.Label
    Public WithEvents lblLastRun As System.Windows.Forms.Label
    Public WithEvents lblLastDuration As System.Windows.Forms.Label
    Public WithEvents lblLastScheduleId As System.Windows.Forms.Label
    Public WithEvents lblLastAlterUser As System.Windows.Forms.Label
    Friend WithEvents layoutRelStats As System.Windows.Forms.TableLayoutPanel
    Public WithEvents lblBytesCopied As System.Windows.Forms.Label
    Public WithEvents lblBytesCopiedHdr As System.Windows.Forms.Label
    Public WithEvents lblLastAlterUserHdr As System.Windows.Forms.Label
    Friend WithEvents lblDeltaBytes As System.Windows.Forms.Label
    Friend WithEvents lblDeltaBytesHdr As System.Windows.Forms.Label
    Public WithEvents lblLastNumFiles As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationStatistics))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblLastDurationHdr = New System.Windows.Forms.Label
        Me.lblLastScheduleIdHdr = New System.Windows.Forms.Label
        Me.lblLastModifiedHdr = New System.Windows.Forms.Label
        Me.lblLastRunHdr = New System.Windows.Forms.Label
        Me.lblLastNumScannedHdr = New System.Windows.Forms.Label
        Me.lblLastNumFilesHdr = New System.Windows.Forms.Label
        Me.lblLastModified = New System.Windows.Forms.Label
        Me.lblLastNumScanned = New System.Windows.Forms.Label
        Me.lblLastRun = New System.Windows.Forms.Label
        Me.lblLastDuration = New System.Windows.Forms.Label
        Me.lblLastScheduleId = New System.Windows.Forms.Label
        Me.lblLastAlterUser = New System.Windows.Forms.Label
        Me.lblLastNumFiles = New System.Windows.Forms.Label
        Me.layoutRelStats = New System.Windows.Forms.TableLayoutPanel
        Me.lblLastAlterUserHdr = New System.Windows.Forms.Label
        Me.lblBytesCopied = New System.Windows.Forms.Label
        Me.lblBytesCopiedHdr = New System.Windows.Forms.Label
        Me.lblDeltaBytes = New System.Windows.Forms.Label
        Me.lblDeltaBytesHdr = New System.Windows.Forms.Label
        Me.layoutRelStats.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLastDurationHdr
        '
        resources.ApplyResources(Me.lblLastDurationHdr, "lblLastDurationHdr")
        Me.lblLastDurationHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastDurationHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastDurationHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastDurationHdr.Name = "lblLastDurationHdr"
        '
        'lblLastScheduleIdHdr
        '
        resources.ApplyResources(Me.lblLastScheduleIdHdr, "lblLastScheduleIdHdr")
        Me.lblLastScheduleIdHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastScheduleIdHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastScheduleIdHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastScheduleIdHdr.Name = "lblLastScheduleIdHdr"
        '
        'lblLastModifiedHdr
        '
        resources.ApplyResources(Me.lblLastModifiedHdr, "lblLastModifiedHdr")
        Me.lblLastModifiedHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastModifiedHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastModifiedHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastModifiedHdr.Name = "lblLastModifiedHdr"
        '
        'lblLastRunHdr
        '
        resources.ApplyResources(Me.lblLastRunHdr, "lblLastRunHdr")
        Me.lblLastRunHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastRunHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastRunHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastRunHdr.Name = "lblLastRunHdr"
        '
        'lblLastNumScannedHdr
        '
        resources.ApplyResources(Me.lblLastNumScannedHdr, "lblLastNumScannedHdr")
        Me.lblLastNumScannedHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastNumScannedHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastNumScannedHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastNumScannedHdr.Name = "lblLastNumScannedHdr"
        '
        'lblLastNumFilesHdr
        '
        resources.ApplyResources(Me.lblLastNumFilesHdr, "lblLastNumFilesHdr")
        Me.lblLastNumFilesHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastNumFilesHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastNumFilesHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastNumFilesHdr.Name = "lblLastNumFilesHdr"
        '
        'lblLastModified
        '
        resources.ApplyResources(Me.lblLastModified, "lblLastModified")
        Me.lblLastModified.BackColor = System.Drawing.Color.Transparent
        Me.lblLastModified.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastModified.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastModified.Name = "lblLastModified"
        '
        'lblLastNumScanned
        '
        resources.ApplyResources(Me.lblLastNumScanned, "lblLastNumScanned")
        Me.lblLastNumScanned.BackColor = System.Drawing.Color.Transparent
        Me.lblLastNumScanned.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastNumScanned.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastNumScanned.Name = "lblLastNumScanned"
        '
        'lblLastRun
        '
        resources.ApplyResources(Me.lblLastRun, "lblLastRun")
        Me.lblLastRun.BackColor = System.Drawing.Color.Transparent
        Me.lblLastRun.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastRun.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastRun.Name = "lblLastRun"
        '
        'lblLastDuration
        '
        resources.ApplyResources(Me.lblLastDuration, "lblLastDuration")
        Me.lblLastDuration.BackColor = System.Drawing.Color.Transparent
        Me.lblLastDuration.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastDuration.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastDuration.Name = "lblLastDuration"
        '
        'lblLastScheduleId
        '
        resources.ApplyResources(Me.lblLastScheduleId, "lblLastScheduleId")
        Me.lblLastScheduleId.BackColor = System.Drawing.Color.Transparent
        Me.lblLastScheduleId.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastScheduleId.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastScheduleId.Name = "lblLastScheduleId"
        '
        'lblLastAlterUser
        '
        resources.ApplyResources(Me.lblLastAlterUser, "lblLastAlterUser")
        Me.lblLastAlterUser.BackColor = System.Drawing.Color.Transparent
        Me.lblLastAlterUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastAlterUser.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastAlterUser.Name = "lblLastAlterUser"
        '
        'lblLastNumFiles
        '
        resources.ApplyResources(Me.lblLastNumFiles, "lblLastNumFiles")
        Me.lblLastNumFiles.BackColor = System.Drawing.Color.Transparent
        Me.lblLastNumFiles.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastNumFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastNumFiles.Name = "lblLastNumFiles"
        '
        'layoutRelStats
        '
        resources.ApplyResources(Me.layoutRelStats, "layoutRelStats")
        Me.layoutRelStats.BackColor = System.Drawing.Color.Transparent
        Me.layoutRelStats.Controls.Add(Me.lblLastAlterUserHdr, 0, 9)
        Me.layoutRelStats.Controls.Add(Me.lblBytesCopied, 1, 5)
        Me.layoutRelStats.Controls.Add(Me.lblBytesCopiedHdr, 0, 5)
        Me.layoutRelStats.Controls.Add(Me.lblLastAlterUser, 1, 9)
        Me.layoutRelStats.Controls.Add(Me.lblLastModified, 1, 8)
        Me.layoutRelStats.Controls.Add(Me.lblLastScheduleIdHdr, 0, 1)
        Me.layoutRelStats.Controls.Add(Me.lblLastRunHdr, 0, 0)
        Me.layoutRelStats.Controls.Add(Me.lblLastNumFiles, 1, 4)
        Me.layoutRelStats.Controls.Add(Me.lblLastNumFilesHdr, 0, 4)
        Me.layoutRelStats.Controls.Add(Me.lblLastDuration, 1, 2)
        Me.layoutRelStats.Controls.Add(Me.lblLastRun, 1, 0)
        Me.layoutRelStats.Controls.Add(Me.lblLastScheduleId, 1, 1)
        Me.layoutRelStats.Controls.Add(Me.lblLastNumScannedHdr, 0, 3)
        Me.layoutRelStats.Controls.Add(Me.lblLastNumScanned, 1, 3)
        Me.layoutRelStats.Controls.Add(Me.lblLastDurationHdr, 0, 2)
        Me.layoutRelStats.Controls.Add(Me.lblLastModifiedHdr, 0, 8)
        Me.layoutRelStats.Controls.Add(Me.lblDeltaBytes, 1, 6)
        Me.layoutRelStats.Controls.Add(Me.lblDeltaBytesHdr, 0, 6)
        Me.layoutRelStats.Name = "layoutRelStats"
        '
        'lblLastAlterUserHdr
        '
        resources.ApplyResources(Me.lblLastAlterUserHdr, "lblLastAlterUserHdr")
        Me.lblLastAlterUserHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblLastAlterUserHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLastAlterUserHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLastAlterUserHdr.Name = "lblLastAlterUserHdr"
        '
        'lblBytesCopied
        '
        resources.ApplyResources(Me.lblBytesCopied, "lblBytesCopied")
        Me.lblBytesCopied.BackColor = System.Drawing.Color.Transparent
        Me.lblBytesCopied.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBytesCopied.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBytesCopied.Name = "lblBytesCopied"
        '
        'lblBytesCopiedHdr
        '
        resources.ApplyResources(Me.lblBytesCopiedHdr, "lblBytesCopiedHdr")
        Me.lblBytesCopiedHdr.BackColor = System.Drawing.Color.Transparent
        Me.lblBytesCopiedHdr.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBytesCopiedHdr.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBytesCopiedHdr.Name = "lblBytesCopiedHdr"
        '
        'lblDeltaBytes
        '
        resources.ApplyResources(Me.lblDeltaBytes, "lblDeltaBytes")
        Me.lblDeltaBytes.Name = "lblDeltaBytes"
        '
        'lblDeltaBytesHdr
        '
        resources.ApplyResources(Me.lblDeltaBytesHdr, "lblDeltaBytesHdr")
        Me.lblDeltaBytesHdr.Name = "lblDeltaBytesHdr"
        '
        'FLayoutRelationStatistics
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.layoutRelStats)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationStatistics"
        Me.layoutRelStats.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
#Region "Upgrade Support "

    Private Shared m_vb6FormDefInstance As FLayoutRelationStatistics
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRelationStatistics
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRelationStatistics
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRelationStatistics)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

End Class
