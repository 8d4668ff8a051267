' Holds a single shared instance of this form, handed out by DefInstance and recreated once the
' previous one is Nothing or disposed; a plain New registers itself only if nothing is stored yet.
Option Strict Off
Option Explicit On
Friend Class FLayoutScheduleName
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		InitializeComponent()
	End Sub

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutScheduleName
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutScheduleName
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' Raising the flag makes the constructor store itself directly, skipping the
				' entry-point check.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutScheduleName()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutScheduleName)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
