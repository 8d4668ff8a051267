' Keeps one shared default instance of this form. DefInstance builds it on demand, and the
' constructor registers itself as that instance in two cases.
Option Strict Off
Option Explicit On

Friend Class FLayoutRelationPerformance
	Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutRelationPerformance
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' The flag is true only while DefInstance is constructing a form, so that new object
			' becomes the default.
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
	Public Shared Property DefInstance() As FLayoutRelationPerformance
		Get
			' A disposed form is replaced here, so a closed window is not handed back.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRelationPerformance()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRelationPerformance)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
