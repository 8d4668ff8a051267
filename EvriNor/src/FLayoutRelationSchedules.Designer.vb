<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLayoutRelationSchedules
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
    Public WithEvents listSchedulesUsing As System.Windows.Forms.ListView
    Public WithEvents ToolTip As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLayoutRelationSchedules))
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.listSchedulesUsing = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'listSchedulesUsing
        '
        resources.ApplyResources(Me.listSchedulesUsing, "listSchedulesUsing")
        Me.listSchedulesUsing.MultiSelect = False
        Me.listSchedulesUsing.Name = "listSchedulesUsing"
        Me.listSchedulesUsing.UseCompatibleStateImageBehavior = False
        '
        'FLayoutRelationSchedules
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.listSchedulesUsing)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Name = "FLayoutRelationSchedules"
        Me.ResumeLayout(False)

    End Sub
#End Region
#Region "Upgrade Support "

    Private Shared m_vb6FormDefInstance As FLayoutRelationSchedules
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRelationSchedules
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRelationSchedules
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRelationSchedules)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

End Class
