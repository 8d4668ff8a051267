''' <summary>
''' Holds a shared default instance of this form: the DefInstance getter creates one when none is
''' stored or the stored one is disposed, and the constructor registers itself as the default only
''' in the two cases it checks.
''' </summary>
Friend Class FLayoutScheduleRepeat
    Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As FLayoutScheduleRepeat
    Private Shared m_InitializingDefInstance As Boolean
    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            ' This flag is true only while the getter runs New, so that instance stores itself
            ' here, and the getter then stores it again.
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

    Public Shared Property DefInstance() As FLayoutScheduleRepeat
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutScheduleRepeat()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutScheduleRepeat)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region 
End Class
