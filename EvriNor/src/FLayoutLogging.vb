''' <summary>
''' Windows Forms form that adds no members to the base Form.
''' </summary>
Friend Class FLayoutLogging
	Inherits System.Windows.Forms.Form
	
End Class
