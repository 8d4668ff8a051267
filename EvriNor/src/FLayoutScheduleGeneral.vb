''' <summary>
''' Holds a shared default instance of this form that the DefInstance getter recreates after
''' disposal or when empty, and that its setter can replace outright. The getter raises
''' m_InitializingDefInstance around construction so the constructor saves itself as the default.
''' Direct construction saves itself only when nothing is stored and this form's type owns the
''' assembly entry point.
''' </summary>
Friend Class FLayoutScheduleGeneral
	Inherits System.Windows.Forms.Form
	Private Shared m_vb6FormDefInstance As FLayoutScheduleGeneral
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					If System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType Is Me.GetType() Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    Public Shared Property DefInstance() As FLayoutScheduleGeneral
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutScheduleGeneral()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutScheduleGeneral)
            m_vb6FormDefInstance = Value
        End Set
    End Property
End Class
