Partial Friend Class FLayoutMonitorIntervalList
	Inherits System.Windows.Forms.Form
#Region "General Form Code"
	#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutMonitorIntervalList
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		' Once a default exists, later New calls leave it unchanged.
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
	
	'Used for scripting scenarios. Accesses the singleton for the default form.
	Public Shared Property DefInstance() As FLayoutMonitorIntervalList
		Get
			' A disposed form is replaced by a newly built one rather than handed back.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' True only during this construction, so the constructor stores itself as the
				' default.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutMonitorIntervalList()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
	#End Region
#End Region
	
End Class
