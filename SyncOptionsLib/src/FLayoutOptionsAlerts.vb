Imports Infragistics.Win

Friend Class FLayoutOptionsAlerts
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Controls are created by InitializeComponent, so none exist before it runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
