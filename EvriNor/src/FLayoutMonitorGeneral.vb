Imports EvriNor.DebugTrace
Imports System.Windows.Forms
Imports EvriNor.ErrorHandler
Imports EvriNor.ApplicationConstants

Partial Friend Class FLayoutMonitorGeneral
	Inherits System.Windows.Forms.Form
#Region "General Form Code"
	#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutMonitorGeneral
	Private Shared m_InitializingDefInstance As Boolean
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				' EntryPoint is Nothing for an assembly without one; the resulting exception is
				' swallowed and the form is not made the default.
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
	
	'Used for scripting scenarios. Accesses the singleton for the default form.
	Public Shared Property DefInstance() As FLayoutMonitorGeneral
		Get
			' A disposed default form is never returned; a fresh instance replaces it.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' Tells the constructor to register the new instance as the default.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutMonitorGeneral()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set
			m_vb6FormDefInstance = Value
		End Set
	End Property
	#End Region
#End Region
End Class
