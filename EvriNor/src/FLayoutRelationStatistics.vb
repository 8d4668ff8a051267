' Declares another Windows Forms window type, likewise visible only within its assembly.
Option Strict Off
Option Explicit On

Friend Class FLayoutRelationStatistics
    Inherits System.Windows.Forms.Form
End Class
