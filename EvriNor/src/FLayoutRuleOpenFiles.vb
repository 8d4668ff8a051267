' Keeps one shared default instance of this form: DefInstance builds a new form whenever none is
' stored or the stored one is disposed, and the constructor stores itself as that instance while
' the getter is building it.
Partial Friend Class FLayoutRuleOpenFiles
	Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    'For the start-up form, the first instance created is the default instance.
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

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As FLayoutRuleOpenFiles
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRuleOpenFiles
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRuleOpenFiles()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRuleOpenFiles)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region
End Class
