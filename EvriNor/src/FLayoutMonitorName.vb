Imports EvriNor.DebugTrace
Imports System.Windows.Forms
Imports EvriNor.ErrorHandler
Imports EvriNor.ApplicationConstants

Partial Friend Class FLayoutMonitorName
	Inherits System.Windows.Forms.Form
End Class
