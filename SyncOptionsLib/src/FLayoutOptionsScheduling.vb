''' <summary>
''' A Windows Forms form whose constructor builds its controls through InitializeComponent.
''' </summary>
Friend Class FLayoutOptionsScheduling
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
