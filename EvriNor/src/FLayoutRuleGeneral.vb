' Keeps one shared default instance of this form, which the constructor registers and DefInstance
' recreates whenever it is missing or disposed.
Option Strict Off
Option Explicit On
Friend Class FLayoutRuleGeneral
#Region "Windows Form Designer generated code "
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
#End Region
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutRuleGeneral
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutRuleGeneral
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' The flag makes the constructor store the new form itself.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRuleGeneral
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRuleGeneral)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
