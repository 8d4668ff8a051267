''' <summary>
''' Creating an instance initializes the base class, then calls InitializeComponent to set up this
''' class.
''' </summary>
Friend Class FLayoutOptionsLogging
	
	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub
	
End Class
