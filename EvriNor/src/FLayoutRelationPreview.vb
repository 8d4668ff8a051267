' Stores a lazily built default instance of this form in shared fields. The constructor and
' DefInstance work together to fill those fields.
Option Strict Off
Option Explicit On

Friend Class FLayoutRelationPreview
	Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutRelationPreview
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' If the entry point cannot be read, for example because the assembly has none,
				' the exception is swallowed and no default is set.
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If 
				Catch
				End Try
			End If 
		End If 
		InitializeComponent()
	End Sub
	Public Shared Property DefInstance() As FLayoutRelationPreview
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRelationPreview()
				' The flag is cleared after construction, so later New calls make separate forms
				' that leave the default alone.
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRelationPreview)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
