' Holds a shared default instance of this form, which DefInstance rebuilds on demand when it is
' missing or disposed; the flag raised around that construction makes the new form's constructor
' store itself as the default.
Partial Friend Class FLayoutRuleOptions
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
    Private Shared m_vb6FormDefInstance As FLayoutRuleOptions
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FLayoutRuleOptions
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag lets the constructor claim the default slot itself, and clearing it
                ' afterwards means later direct constructions leave the stored instance alone.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutRuleOptions()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutRuleOptions)
            ' Assigning Nothing makes the next read build a fresh form.
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region
End Class
