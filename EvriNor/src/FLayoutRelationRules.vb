' Keeps a shared default instance of this form. DefInstance rebuilds it when it is absent or
' disposed, and the constructor decides when a new form becomes that default.
Option Strict Off
Option Explicit On

Friend Class FLayoutRelationRules
	Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutRelationRules
	Private Shared m_InitializingDefInstance As Boolean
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
		InitializeComponent()
	End Sub
	Public Shared Property DefInstance() As FLayoutRelationRules
		Get
			' For example, after the default form is closed, IsDisposed is true. The getter then
			' sets the flag and builds a new form, which stores itself as the default, and clears
			' the flag again.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRelationRules()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRelationRules)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
