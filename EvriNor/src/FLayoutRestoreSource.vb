' Keeps one shared default instance of this form, built on demand by DefInstance and registered by
' the constructor. A new form claims the shared slot only while DefInstance is building it, or
' when this form's type declares the program's entry point.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class FLayoutRestoreSource
	Inherits System.Windows.Forms.Form
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					' Any exception, such as EntryPoint being Nothing, is swallowed and the form
					' stays unregistered.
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
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FLayoutRestoreSource
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutRestoreSource
		Get
			' A disposed form is replaced, so the getter never hands back a closed form.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRestoreSource
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRestoreSource)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
