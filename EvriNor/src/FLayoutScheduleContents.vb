Friend Class FLayoutScheduleContents
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Unlike the other layout pages, this form keeps no default instance.
	''' </summary>
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
End Class
