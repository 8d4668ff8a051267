''' <summary>
''' Windows Forms form whose constructor does nothing beyond calling InitializeComponent.
''' </summary>
Friend Class FLayoutOptionsPriorities
	Inherits System.Windows.Forms.Form

	Public Sub New()
		InitializeComponent()
	End Sub

End Class
