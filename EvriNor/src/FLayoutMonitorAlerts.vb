Partial Friend Class FLayoutMonitorAlerts
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' EntryPoint is Nothing when this runs from a library, and the empty Catch lets
				' construction continue in that case.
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
	
	Private Shared m_vb6FormDefInstance As FLayoutMonitorAlerts
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutMonitorAlerts
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutMonitorAlerts
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutMonitorAlerts)
			' Setting Nothing discards the default, so the next read of DefInstance creates a
			' fresh form.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
