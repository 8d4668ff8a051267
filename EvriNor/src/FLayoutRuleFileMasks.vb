''' <summary>
''' Keeps one shared default form: DefInstance builds a new one when none is stored or the stored
''' one is disposed, and the constructor claims the default slot during that build or when this type
''' holds the application's entry point.
''' </summary>
Friend Class FLayoutRuleFileMasks
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' Any failure while reading the entry point is swallowed, leaving no default set.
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
	Private Shared m_vb6FormDefInstance As FLayoutRuleFileMasks
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutRuleFileMasks
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRuleFileMasks()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRuleFileMasks)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
