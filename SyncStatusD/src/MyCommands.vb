' Defines six WPF routed UI commands, each with one Ctrl-key shortcut, created once in the shared
' constructor and exposed through read-only shared properties, so that every binding that reads a
' property gets the same command instance.
Imports System.Windows.Input

Public Class MyCommands

    Private Shared m_CmdStop As RoutedUICommand
    Private Shared m_CmdEntStatus As RoutedUICommand
    Private Shared m_CmdJobLog As RoutedUICommand
    Private Shared m_CmdTrace As RoutedUICommand
    Private Shared m_CmdForceScan As RoutedUICommand
    Private Shared m_CmdFreeze As RoutedUICommand

    ''' <summary>
    ''' Runs once, before the first access to any shared property, so all six fields are set before
    ''' any property can return them.
    ''' </summary>
    Shared Sub New()
        ' Create the input bindings.
        Dim inputsStop As New InputGestureCollection()
        ' Each command gets its own gesture collection. The third argument is only the display
        ' text shown beside the command, while Key and ModifierKeys decide what actually triggers
        ' it.
        inputsStop.Add(New KeyGesture(Key.P, ModifierKeys.Control, "Ctrl+P"))

        Dim inputsEntStatus As New InputGestureCollection()
        inputsEntStatus.Add(New KeyGesture(Key.E, ModifierKeys.Control, "Ctrl+E"))

        Dim inputsJobLog As New InputGestureCollection()
        inputsJobLog.Add(New KeyGesture(Key.J, ModifierKeys.Control, "Ctrl+J"))

        Dim inputsFreeze As New InputGestureCollection()
        inputsFreeze.Add(New KeyGesture(Key.F, ModifierKeys.Control, "Ctrl+F"))

        Dim inputsTrace As New InputGestureCollection()
        inputsTrace.Add(New KeyGesture(Key.T, ModifierKeys.Control, "Ctrl+T"))

        Dim inputsForceScan As New InputGestureCollection()
        inputsForceScan.Add(New KeyGesture(Key.R, ModifierKeys.Control, "Ctrl+R"))

        ' Register the commands with localizable string identifiers.
        m_CmdStop = New RoutedUICommand("Stop Job...", "StopJob", GetType(MyCommands), inputsStop)
        ' The first argument is the display text and the second is the command's name. Using
        ' MyCommands as the owner type ties each command to this class.
        m_CmdEntStatus = New RoutedUICommand("Display Enterprise Status", "ShowEntStatus", GetType(MyCommands), inputsEntStatus)
        m_CmdJobLog = New RoutedUICommand("Display Job Log", "ShowJobLog", GetType(MyCommands), inputsJobLog)
        m_CmdFreeze = New RoutedUICommand("Freeze/Thaw Display", "Freeze/Thaw", GetType(MyCommands), inputsFreeze)
        m_CmdTrace = New RoutedUICommand("Tracing...", "StartTrace", GetType(MyCommands), inputsTrace)
        m_CmdForceScan = New RoutedUICommand("Force Re-Scan", "ForceScan", GetType(MyCommands), inputsForceScan)

    End Sub

    ''' <summary>
    ''' Returns the instance built in the shared constructor. It is not Nothing, because the
    ''' constructor assigns all six fields.
    ''' </summary>
    Public Shared ReadOnly Property CmdStop() As RoutedUICommand
        Get
            Return m_CmdStop
        End Get
    End Property

    Public Shared ReadOnly Property CmdEntStatus() As RoutedUICommand
        Get
            Return m_CmdEntStatus
        End Get
    End Property

    Public Shared ReadOnly Property CmdJobLog() As RoutedUICommand
        Get
            Return m_CmdJobLog
        End Get
    End Property

    Public Shared ReadOnly Property CmdFreeze() As RoutedUICommand
        Get
            Return m_CmdFreeze
        End Get
    End Property

    Public Shared ReadOnly Property CmdTrace() As RoutedUICommand
        Get
            Return m_CmdTrace
        End Get
    End Property

    Public Shared ReadOnly Property CmdForceScan() As RoutedUICommand
        Get
            Return m_CmdForceScan
        End Get
    End Property

End Class
