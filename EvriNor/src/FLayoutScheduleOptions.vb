' Keeps one shared default form, created lazily by DefInstance or claimed by the constructor, and
' recreated once disposed.
Option Strict Off
Option Explicit On

Partial Friend Class FLayoutScheduleOptions
	Inherits System.Windows.Forms.Form

    Private Shared m_vb6FormDefInstance As FLayoutScheduleOptions
    Private Shared m_InitializingDefInstance As Boolean
    Public Sub New()
        MyBase.New()
        If m_vb6FormDefInstance Is Nothing Then
            ' True only while DefInstance is building a form, so that new form becomes the
            ' default.
            If m_InitializingDefInstance Then
                m_vb6FormDefInstance = Me
            Else
                ' Any failure while reading the entry point is swallowed, leaving the default
                ' unset.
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
    ''' <summary>
    ''' Used for VB6 compatibility. 
    ''' </summary>
    Public Shared Property DefInstance() As FLayoutScheduleOptions
        Get
            ' A disposed form is replaced, so callers never get a closed instance back.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FLayoutScheduleOptions()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FLayoutScheduleOptions)
            ' Assigning Nothing makes the next Get create a fresh form.
            m_vb6FormDefInstance = Value
        End Set
    End Property
End Class
