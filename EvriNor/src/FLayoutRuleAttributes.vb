Friend Class FLayoutRuleAttributes
    Inherits System.Windows.Forms.Form

    ''' <summary>
    '''   Defines the default instance for FLayoutRuleAttributes
    ''' </summary>
    Private Shared m_vb6FormDefInstance As FLayoutRuleAttributes
    Private Shared m_InitializingDefInstance As Boolean

    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' EntryPoint is Nothing in an assembly without one; the exception is swallowed and
                ' no default is set.
                Try
                    'For the start-up form, the first instance created is the default instance.
                    If System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType Is Me.GetType() Then
                        m_vb6FormDefInstance = Me
                    End If
                Catch
                End Try
            End If
        End If
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    '''   Creates, Destroys, or Returns the default instance of FLayoutRuleAttributes
    ''' </summary>
    Public Shared Property DefInstance() As FLayoutRuleAttributes
        Get
            ' A closed form is disposed, so a fresh instance is created instead of returning the
            ' dead one.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The constructor reads this flag to register the new form as the default
                ' instance.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRuleAttributes()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRuleAttributes)
            ' Setting Nothing makes the next Get create a new form.
            m_vb6FormDefInstance = Value
        End Set
    End Property
End Class
