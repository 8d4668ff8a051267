''' <summary>
''' Construction runs the base constructor first, then InitializeComponent on the
''' already-initialized instance.
''' </summary>
Friend Class FLayoutOptionsGeneral

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
End Class
