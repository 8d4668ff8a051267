' Keeps one shared default instance of this form, created on demand by DefInstance and reused
' until it is disposed. The constructor adopts itself as that instance either while DefInstance is
' building it, or when no default exists yet and this form's type declares the assembly entry
' point.
Partial Friend Class FLayoutMigrateUsers
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' The flag is true only during the getter's New call, so the object registers itself
			' before the getter assigns it again.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' Any exception here is swallowed, for example when EntryPoint is Nothing because
				' the assembly has no entry point, and no default instance is set.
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
	
	Private Shared m_vb6FormDefInstance As FLayoutMigrateUsers
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutMigrateUsers
		Get
			' A disposed form, such as one that was closed, is replaced by a new instance on the
			' next access instead of being returned.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutMigrateUsers
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutMigrateUsers)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
