Friend Class FLayoutRelationOptions

    Public Sub New()
        MyBase.New()
        ' Only a constructor running while the slot is empty can claim it. Later instances never
        ' replace the default.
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

    '<VBPorter Allows a form to use the default form instance variable> 
    Private Shared m_vb6FormDefInstance As FLayoutRelationOptions
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRelationOptions
        Get
            ' A closed form is disposed, so the next access builds a fresh one with the designer
            ' defaults.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag tells the constructor to store itself as the default instance. It is
                ' cleared right after construction.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRelationOptions()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRelationOptions)
            m_vb6FormDefInstance = Value
        End Set
    End Property
End Class
