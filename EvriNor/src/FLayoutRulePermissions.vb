' Holds one shared default instance of this form, built lazily through DefInstance and rebuilt
' once the held form is disposed.
Imports Microsoft.VisualBasic.Compatibility
Friend Class FLayoutRulePermissions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                Try
                    ' A form whose type declares the program's entry point becomes the default; if
                    ' that lookup throws, the empty catch leaves the default unset.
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
    Private Shared m_vb6FormDefInstance As FLayoutRulePermissions
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRulePermissions
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag makes the constructor adopt the new form as the default; it is cleared
                ' afterwards, so other constructions rely only on the entry-point check.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRulePermissions()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRulePermissions)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

End Class
