Friend Class FLayoutRuleDates
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' Set only while DefInstance builds a form, so that new form becomes the default
			' instance.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' Any failure here is swallowed and leaves the form as an ordinary,
				' non-default instance.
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
	Private Shared m_vb6FormDefInstance As FLayoutRuleDates
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutRuleDates
		Get
			' A disposed default instance is replaced, so a closed form is never returned.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRuleDates()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRuleDates)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
