' Provides a lazily created shared default instance of this form through DefInstance, which the
' constructor fills in. A newly constructed form registers itself only while DefInstance is
' creating it or when its type declares the entry point.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class FLayoutRuleArchive
    Inherits System.Windows.Forms.Form
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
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
	Private Shared m_vb6FormDefInstance As FLayoutRuleArchive
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As FLayoutRuleArchive
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				' The flag tells the constructor to store Me as the shared instance.
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FLayoutRuleArchive
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FLayoutRuleArchive)
			' Assigning Nothing makes the next Get create a fresh form.
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region
End Class
