''' <summary>
''' Keeps a shared default instance of this form: DefInstance builds a new one whenever none is
''' stored or the stored one is disposed, and the setter can replace it with any form, including
''' Nothing, which the next read then replaces.
''' </summary>
Friend Class FLayoutScheduleRunDate
	Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutScheduleRunDate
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
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Public Shared Property DefInstance() As FLayoutScheduleRunDate
		Get
			' A disposed stored form is discarded here, so a form that was closed is never handed
			' back.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutScheduleRunDate()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutScheduleRunDate)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
