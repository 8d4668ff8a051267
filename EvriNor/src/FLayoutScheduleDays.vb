''' <summary>
''' Keeps one shared default window of this form, created on demand. Reading DefInstance builds a
''' new form when none is stored or the stored one is disposed, and sets m_InitializingDefInstance
''' during construction so the constructor stores itself. Otherwise a constructor stores itself only
''' when this form's type declares the assembly entry point, and any reflection exception is
''' ignored.
''' </summary>
Friend Class FLayoutScheduleDays
	Inherits System.Windows.Forms.Form
	Private Shared m_vb6FormDefInstance As FLayoutScheduleDays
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
    Public Shared Property DefInstance() As FLayoutScheduleDays
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutScheduleDays()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutScheduleDays)
            m_vb6FormDefInstance = Value
        End Set
    End Property
End Class
