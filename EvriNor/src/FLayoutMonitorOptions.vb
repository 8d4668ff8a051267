' Keeps one shared default instance of the form, built lazily when DefInstance is read and rebuilt
' after disposal; a shared flag lets the constructor tell that instance apart from others.
Option Strict Off
Option Explicit On
	
Friend Class FLayoutMonitorOptions
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutMonitorOptions
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutMonitorOptions
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' After a disposal, the constructor's Nothing check fails and it skips
				' registration, so the assignment below is what replaces the old instance.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutMonitorOptions
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutMonitorOptions)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
	Public Sub New()
		MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' If the entry-point lookup throws, the error is ignored and the form is built
                ' without becoming the default.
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
#End Region 
End Class
