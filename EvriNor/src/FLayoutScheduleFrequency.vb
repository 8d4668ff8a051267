''' <summary>
''' Shares one default instance of this form through DefInstance, which creates a fresh form
''' whenever the stored one is missing or disposed. While that creation runs,
''' m_InitializingDefInstance is True, so the constructor records the new form before
''' InitializeComponent. A form built any other way becomes the default only if none exists and its
''' type declares the entry point.
''' </summary>
Friend Class FLayoutScheduleFrequency
	Inherits System.Windows.Forms.Form
	Private Shared m_vb6FormDefInstance As FLayoutScheduleFrequency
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
    Public Shared Property DefInstance() As FLayoutScheduleFrequency
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutScheduleFrequency()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutScheduleFrequency)
            m_vb6FormDefInstance = Value
        End Set
    End Property
End Class
