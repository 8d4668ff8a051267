' Keeps one shared default form instance behind DefInstance, which rebuilds it when missing or
' disposed; constructors register themselves only during that rebuild or when this type declares
' the entry point.
Option Strict Off
Option Explicit On
Friend Class FLayoutScheduleMonths
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					' EntryPoint is Nothing when the running assembly is a library, and the empty
					' Catch then swallows the failure, leaving the shared field unset.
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
	Private Shared m_vb6FormDefInstance As FLayoutScheduleMonths
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutScheduleMonths
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutScheduleMonths()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutScheduleMonths)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
