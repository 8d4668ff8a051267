''' <summary>
''' Windows Forms form that keeps one shared default instance, built lazily on first read of
''' DefInstance and rebuilt whenever the cached form is missing or has been disposed.
''' </summary>
Friend Class FLayoutFolder
	Inherits System.Windows.Forms.Form
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutFolder
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutFolder
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutFolder
                m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutFolder)
			' Assigning Nothing here makes the next read create a fresh form.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
	
End Class
