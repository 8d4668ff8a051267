' Holds a shared default instance of this form, set by the constructor and rebuilt by DefInstance
' once it is Nothing or disposed.
Option Strict Off
Option Explicit On
Friend Class FLayoutRuleMethod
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
	Private Shared m_vb6FormDefInstance As FLayoutRuleMethod
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutRuleMethod
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' Raising the flag first lets the constructor claim the default during New, before
				' the assignment below.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRuleMethod
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRuleMethod)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
