' Declares a Windows Forms window type visible only within its own assembly.
Option Strict Off
Option Explicit On

Friend Class FLayoutRelationSchedules
    Inherits System.Windows.Forms.Form
End Class
