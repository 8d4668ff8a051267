Friend Class FLayoutRuleRoots
	Inherits System.Windows.Forms.Form
	Public Shared Property DefInstance() As FLayoutRuleRoots
		Get
			' Rebuilds the default instance when none exists or the last one was disposed.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' While set, this flag makes the constructor store the new form as the default
				' instance.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRuleRoots
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRuleRoots)
			' Assigning Nothing makes the next read build a fresh form.
			m_vb6FormDefInstance = Value
		End Set
	End Property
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
	Private Shared m_vb6FormDefInstance As FLayoutRuleRoots
	Private Shared m_InitializingDefInstance As Boolean
End Class
