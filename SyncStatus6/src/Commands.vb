Imports System.Windows.Input

''' <summary>The commands of the Enterprise Status window (toolbar, menu and the grid's context menu).</summary>
Public Class Commands
   ''' <summary>
   ''' Each field is a shared, read-only RoutedUICommand. Its first argument is the text shown for
   ''' the command, and its second is the command's name.
   ''' </summary>
   Public Shared ReadOnly cmdStart As New RoutedUICommand("Start Job", "cmdStart", GetType(Commands))
   Public Shared ReadOnly cmdStop As New RoutedUICommand("Stop Job", "cmdStop", GetType(Commands))
   Public Shared ReadOnly cmdDetails As New RoutedUICommand("Detailed Status", "cmdDetails", GetType(Commands))
   Public Shared ReadOnly cmdJobLog As New RoutedUICommand("View Job Log", "cmdJobLog", GetType(Commands))
   Public Shared ReadOnly cmdSchedulerList As New RoutedUICommand("Server List", "cmdSchedulerList", GetType(Commands))
   ''' <summary>
   ''' Only Help carries an input gesture, so pressing F1 raises it wherever a binding for it
   ''' applies.
   ''' </summary>
   Public Shared ReadOnly cmdHelp As New RoutedUICommand("Help", "cmdHelp", GetType(Commands), New InputGestureCollection({New KeyGesture(Key.F1)}))
   Public Shared ReadOnly cmdTraceStartAll As New RoutedUICommand("Start Trace", "cmdTraceStartAll", GetType(Commands))
End Class
