Partial Friend Class FLayoutMonitorContents
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		' Only while no default exists can an instance become the default; once set, instances
		' built with New stay independent.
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
	
	Private Shared m_vb6FormDefInstance As FLayoutMonitorContents
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutMonitorContents
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutMonitorContents
				' Cleared at once so that later New calls are not mistaken for the default
				' instance.
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutMonitorContents)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
