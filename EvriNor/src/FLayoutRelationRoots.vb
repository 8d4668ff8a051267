' Holds a shared default instance of this form. The instance is created when DefInstance is first
' read or when this form's type starts the program.
Option Strict Off
Option Explicit On

Friend Class FLayoutRelationRoots
	Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutRelationRoots
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		' A new form claims the default only while no default is held; every later instance stays
		' independent.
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
	Public Shared Property DefInstance() As FLayoutRelationRoots
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRelationRoots()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRelationRoots)
			' The setter stores the value without checking disposal; assigning Nothing makes the
			' next read build a fresh form.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
