' Provides a single shared default instance of this form, which DefInstance creates on demand and
' replaces when the stored one is Nothing or disposed.
Imports Microsoft.VisualBasic.Compatibility
Friend Class FLayoutRuleRestoreOptions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        ' An existing default is never displaced here; a new form is adopted only while
        ' DefInstance is constructing it or when its type holds the entry point.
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

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As FLayoutRuleRestoreOptions
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRuleRestoreOptions
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRuleRestoreOptions()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRuleRestoreOptions)
            ' Assigning Nothing clears the default, so the next read of DefInstance constructs a
            ' new form.
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

End Class
