Option Strict On
Option Explicit On

Imports SPICommonLib
Imports System.Threading
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgentSet
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Class SPIAgentService

    Inherits System.ServiceProcess.ServiceBase
    Const ModuleName = "SPIAgentService"
    Dim RetryCount As Integer
    Dim threadService As Thread
    Dim paramTrace As Boolean
    Dim paramTraceWrap As Boolean
    Dim paramTraceAgent As Boolean
    ''' <summary>
    ''' Pause in milliseconds before logging is configured. A /W switch such as "/W5000" overrides
    ''' the default of 2000.
    ''' </summary>
    Dim paramInitialWait As Integer = 2000
    ''' <summary>
    ''' Set by OnStop and OnShutdown. ServiceThread blocks on it, so it must stay manual-reset and
    ''' start unsignalled.
    ''' </summary>
    Dim m_ServiceWait As New ManualResetEvent(False)
    ''' <summary>
    ''' WithEvents is required for the Handles clauses on the agent event handlers below.
    ''' </summary>
    WithEvents m_AgentSet As SPIAgentSetLib.SPIAgentSet
    ''' <summary>
    ''' ServiceThread reads these later, so they must be stored before that thread starts.
    ''' </summary>
    Dim OnStartArgs() As String
#Region "Some win32 constants and structures"
    ''' <summary>
    ''' The values match the Win32 SERVICE_* state codes passed to SetServiceStatus.
    ''' </summary>
    Private Enum ServiceState As Integer
        SERVICE_STOPPED = 1
        SERVICE_START_PENDING = 2
        SERVICE_STOP_PENDING = 3
        SERVICE_RUNNING = 4
        SERVICE_CONTINUE_PENDING = 5
        SERVICE_PAUSE_PENDING = 6
        SERVICE_PAUSED = 7
    End Enum

    ''' <summary>
    ''' Sequential layout keeps the seven 32-bit fields in the Win32 SERVICE_STATUS order. Do not
    ''' reorder or retype them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SERVICE_STATUS
        Public serviceType As Integer
        Public currentState As Integer
        Public controlsAccepted As Integer
        Public win32ExitCode As Integer
        Public serviceSpecificExitCode As Integer
        Public checkPoint As Integer
        Public waitHint As Integer
    End Structure
    ''' <summary>
    ''' Only currentState is ever assigned, so every other field is sent as zero.
    ''' </summary>
    Private myServiceStatus As SERVICE_STATUS
#End Region
    Private Declare Auto Function QueryServiceStatus Lib "ADVAPI32.DLL" (ByVal hServiceStatus As IntPtr, ByRef lpServiceStatus As SERVICE_STATUS) As Boolean

    Private Declare Auto Function SetServiceStatus Lib "ADVAPI32.DLL" (ByVal hServiceStatus As IntPtr, ByRef lpServiceStatus As SERVICE_STATUS) As Boolean

    'UserService overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' This process hosts exactly one service.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SPIAgentService}

        ' Run blocks until the service has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ''' <summary>
    ''' mono-service keeps no start or stop timeout and its ServiceBase does not implement this request,
    ''' so there it is dropped.
    ''' </summary>
    Private Shadows Sub RequestAdditionalTime(ByVal milliseconds As Integer)
        Try
            MyBase.RequestAdditionalTime(milliseconds)
        Catch ex As NotImplementedException
        End Try
    End Sub

    ' Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'SPIAgentService
        '
        Me.ServiceName = "SPIAgentService"

    End Sub

    ''' <summary>
    ''' All real work runs on ServiceThread, so the 1000 ms sleep and the /W wait (about 3000 ms by
    ''' default) never count against the start timeout.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)

        Try
            ' Specify the number of milliseconds that the pending operation requires to
            ' complete. If the operation requires more time, the service must periodically
            ' increment the dwCheckPoint member of SERVICE_STATUS and call SetServiceStatus.
            RequestAdditionalTime(4000)
            ' need to get the service in Start_Pending
            Dim hWND As IntPtr = Me.ServiceHandle
            ' Start-pending is reported before the worker thread exists.
            myServiceStatus.currentState = ServiceState.SERVICE_START_PENDING
            SetServiceStatus(hWND, myServiceStatus)


            ' store the Args so we can send up to SPI later
            ' when we init SPI and process the command line
            OnStartArgs = args

            ' start the main service thread
            threadService = New Thread(AddressOf ServiceThread)
            threadService.Name = "SPIAgentService Service Thread"
            threadService.Start()

            ' need to update the service status back
            ' to SERVICE_RUNNING
            myServiceStatus.currentState = ServiceState.SERVICE_RUNNING
            ' Running is reported as soon as the thread starts, before the command line is parsed
            ' or the agent is created.
            SetServiceStatus(hWND, myServiceStatus)
        Catch exp As Exception
            ' assume the latest error points to where we have failed
            SPIMsgManager.SPI_AssertNotify(exp, "", "", MsgBoxStyle.Critical)
            ' On failure the service is asked to stop, so it does not stay half started.
            Me.Stop()
        End Try
    End Sub
    ''' <summary>
    ''' The 30000 ms requested below must stay larger than the 25000 ms join, or the control manager
    ''' may give up first.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Dim hRtn As Integer
        Try
            ' A stop in the first second comes before ServiceThread creates cSPI; as in OnShutdown,
            ' every use here is guarded so no default instance is made in its place.
            If SPIMsgManager.IsSPICommonInitialized Then hRtn = SPIMsgManager.cSPI.SPI_RoutinePush("SPIAgentService.OnStop", -2)

            ' I don't think we should ever need this long, but we're being really careful
            ' and want to be sure we don't give back control to the SCM before we are ready
            '
            ' Specify the number of milliseconds that the pending operation requires to
            ' complete. If the operation requires more time, the service must periodically
            ' increment the dwCheckPoint member of SERVICE_STATUS and call SetServiceStatus.
            RequestAdditionalTime(30000)
            ' we don't need to call SetServiceStatus because callers will get SERVICE_STOP_PENDING automatically

            ' tell these worker threads to exit as soon as possible (well within the RequestTime we just requested)
            ' this is a signal based system, and its really not safe to call kill or terminate on .NET threads much
            ' under the CLR like that, so we set flags that the threads respect
            If SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI.SPI_TerminateProgram = True

            ' signal the service thread that the service should stop
            If Not threadService Is Nothing Then
                ' allow the service thread 25 seconds or so to wrap things and exit
                m_ServiceWait.Set()
                ' Join gives up after 25 s even if the thread is still closing agents. The exit
                ' code is then set to 0 anyway.
                threadService.Join(25000)
            End If

            ' set a good exit code
            ExitCode() = 0
        Catch exp As Exception
            If SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.SPI_AssertNotify(exp, "", "", MsgBoxStyle.Critical)
        Finally
            ' Pop runs in Finally so it is balanced with the push even when stopping throws.
            If SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI.SPI_RoutinePop(hRtn)

        End Try

    End Sub
    ''' <summary>
    ''' At system shutdown OnShutdown is called instead of OnStop, so it repeats the signal-and-join
    ''' sequence.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        MyBase.OnShutdown()
        Dim hRtn As Integer
        Try
            System.Threading.Thread.CurrentThread.Name = "Service Thread"
            ' cSPI is created only on ServiceThread and disposed here. Every use in this method is
            ' guarded in case it does not exist.
            If SPIMsgManager.IsSPICommonInitialized Then
                hRtn = SPIMsgManager.cSPI.SPI_RoutinePush("SPIAgentService.OnShutdown", -2)
                SPIMsgManager.cSPI.SPI_TerminateProgram = True
            End If

            ' if we got to here, maybe it should have already exited
            If Not threadService Is Nothing Then
                ' allow the service thread 25 seconds or so to wrap things and exit
                m_ServiceWait.Set()
                threadService.Join(25000)
                ' Clearing the reference stops a second join on a thread that is already finished.
                threadService = Nothing
            End If

            ' not a perfect system, there will always be a small window where we could collide
            ' with a restart of the service 

        Catch exp As Exception
            If SPIMsgManager.IsSPICommonInitialized Then
                SPIMsgManager.SPI_AssertErrAttach(exp, "", "")
            End If
        Finally
            If SPIMsgManager.IsSPICommonInitialized Then
                SPIMsgManager.cSPI.SPI_RoutinePop(hRtn)
                ' This is the only place the common object is disposed. OnStop leaves it alive.
                SPIMsgManager.cSPI.Dispose()
                SPIMsgManager.cSPI = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only if every switch parsed. Example: "/TA /W5000" turns on agent tracing and
    ''' waits 5000 ms. Values follow the switch with no space, because tokens split on spaces.
    ''' </summary>
    Private Function ProcessCommandLine(ByVal CmdOperands As String) As Boolean
        Dim hRtn As Integer
        Dim CmdOperand As String
        Dim sArg As String
        Dim UCSArg As String
        Dim ErrMsgs As New Text.StringBuilder(512)
        Dim paramCmdLine As String
        Dim paramCheckMode As String = ""
        Dim paramLogFunctions As String
        Dim paramLogParameters As String
        Dim paramLogfile As String
        Dim paramTempLogFolder As String = ""
        Dim paramTempDBFolder As String = ""
        Dim paramTempJobFolder As String = ""

        ' set some defaults
        paramLogfile = ""
        paramLogFunctions = ""
        paramLogParameters = ""
        paramCheckMode = ""
        paramTempDBFolder = ""
        paramTempJobFolder = ""
        paramTempLogFolder = ""

        '  Save command line argument for logging
        paramCmdLine = CmdOperands
        Try
            hRtn = SPIMsgManager.cSPI.SPI_RoutinePush("SPIAgentService.ProcessCommandLine", -2)

            Do While Len(CmdOperands) <> 0
                ' get the next parameter
                CmdOperand = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(CmdOperands, " "))
                ' Empty tokens from repeated spaces are skipped.
                If Len(CmdOperand) <> 0 Then
                    ' check this parameter
                    sArg = UCase(Left(CmdOperand, 2))
                    If Len(CmdOperand) > 2 Then
                        UCSArg = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(Mid$(CmdOperand, 3), " "))
                    Else
                        UCSArg = ""
                    End If
                    ' Bad switches are collected rather than stopping the loop, so all errors are
                    ' reported together.
                    Select Case sArg
                        Case "/T"
                            ' Trace
                            If UCase(UCSArg) = "W" Then
                                paramTraceWrap = True
                            ElseIf UCase(UCSArg) = "M" Then
                                SPIMsgManager.cSPI.DebugMode = True
                                SPIMsgManager.cSPI.cSPILog.MemoryStatsStart()
                            ElseIf UCase(UCSArg) = "A" Then
                                paramTrace = True
                                paramTraceAgent = True
                            ElseIf Len(UCSArg) = 0 Then
                                paramTrace = True
                            Else
                                ' Invalid Trace Keyword = %s
                                ErrMsgs.Append(String.Format(SPIMsgManager.SPI_Msg(2825), sArg, UCSArg))
                                ErrMsgs.Append(vbNewLine)
                            End If
                        Case "/P"
                            ' Only one non-empty /P is accepted. A later one is an error, and the
                            ' first value is kept.
                            If Len(paramTempLogFolder) > 0 Then
                                ' already set it, error
                                ErrMsgs.Append(String.Format(SPIMsgManager.SPI_Msg(2838), sArg))
                                ErrMsgs.Append(vbNewLine)
                            Else
                                paramTempLogFolder = UCSArg
                            End If
                        Case "/W"
                            ' A numeric value too large for Integer throws in CType. The Catch
                            ' below then leaves the result False.
                            If Len(UCSArg) = 0 OrElse Not IsNumeric(UCSArg) Then
                                ' No value specified for %s
                                ErrMsgs.Append(String.Format(SPIMsgManager.SPI_Msg(3813), sArg))
                                ErrMsgs.Append(vbNewLine)
                            Else
                                paramInitialWait = CType(UCSArg, Integer)
                            End If
                        Case Else
                            ' Invalid parameter = %s
                            ErrMsgs.Append(String.Format(SPIMsgManager.SPI_Msg(2841), CmdOperand))
                            ErrMsgs.Append(vbNewLine)

                    End Select
                End If
            Loop

            ' be sure we wait a bit, sometimes the Windows Service Manager takes a while to init itself up
            SPIMsgManager.cSPI.SPI_Sleep(paramInitialWait, False)

            SPIMsgManager.cSPI.cSPILog.LogFolder = paramTempLogFolder ' do this before trying to start logging in case of error on logmsg
            ' Wrap tracing takes precedence over plain tracing when both are given.
            If paramTraceWrap Then
                SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 1000)
            ElseIf paramTrace Then
                SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 0)
            End If
            ' The command line is logged even when it has errors, after the log folder is set.
            SPIMsgManager.cSPI.cSPILog.InsertMsg("Command Line: " & paramCmdLine, True, True)

            ' Log any errors
            If ErrMsgs.Length > 0 Then
                Err.Clear()
                SPIMsgManager.cSPI.SPI_DebugNotify(ErrMsgs.ToString, vbExclamation, True)

            Else
                ' The result stays False unless this line runs.
                ProcessCommandLine = True
            End If
        Catch exp As Exception
            SPIMsgManager.SPI_AssertErrAttach(exp, "", "")
            SPIMsgManager.cSPI.SPI_DebugNotify("", vbCritical, False)
        End Try

        SPIMsgManager.cSPI.SPI_RoutinePop(hRtn)
    End Function
    ' service thread for the service
    Private Sub ServiceThread()
        Dim CmdLine As String
        Dim hRtn As Integer
        Dim agentID As Guid
        Try
            ' artif just a small pause, sometimes MS Service Manager bombs on restarts
            ' it does not wait long enough for the service to fully shutdown
            Thread.Sleep(1000)

            ' Initialize common code and enable error handling
            SPIMsgManager.cSPI = New SPICommonLib.SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, SPIMsgManager.SPI_ProductVersion(), SPIMsgManager.SPI_AssemblyVersion(), False, SPICommon.AgentPgmIDs.SPIAgent)
            ' Logging starts before the command line is parsed, so parse errors have somewhere to
            ' go. The folder is applied later.
            SPIMsgManager.cSPI.cSPILog.LogFileNamePrefix = "SPIAgentServ"
            SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 65536)

            ' need to set the proper SPI reg key so in case of error and prompt we can read the text file from the regkey
            SPIMsgManager.cSPI.ProductRegBaseKey = "Software\Contoso\EvriNor"


            ' The push must follow creation of the common object it is called on.
            hRtn = SPIMsgManager.cSPI.SPI_RoutinePush("SPIAgentService.ServiceThread", -2)
            '  Process command line
            CmdLine = Join(OnStartArgs, " ")

            ' On a bad command line the thread exits without calling Stop. The service keeps
            ' running with no agent until it is stopped.
            If Not ProcessCommandLine(CmdLine) Then
                SPIMsgManager.cSPI.SPI_LogEvent(SPIMsgManager.SPI_Msg(3814), EventLogEntryType.Error, 0)
                Exit Sub
            End If

            ' kick off the main service object (will kick off its own threads to run)
            m_AgentSet = New SPIAgentSetLib.SPIAgentSet(SPIMsgManager.cSPI, True, agentID, False, SPIAgentItem.SPIAgentRequestFlags.None, paramTraceAgent, paramTraceAgent, False, Nothing, SPIMsgManager.cSPI.cSPILog.MemoryStatsActive, False, False)

            ' We're basically just going to wait here and let m_AgentSet do all the work
            ' Service control manager still assumes we're not ready until EndStart event reports
            ' I will wait here indefinitely as a process until OnStop is called. 
            ' There is a bit of a problem that SPIAgentSet will do some file moves when it shuts down
            ' if that takes too long, OnStop on SCM expects return in 30 seconds or it aborts us,
            ' which we need some consideration here.
            ' Also, we currently miss tapedrive release and unload if that occurs. Pretty hard to do anything about that
            ' and perhaps I moved that to the wrong place, I can't remember really, I think I should.
            m_ServiceWait.WaitOne()
            ' The terminate flag is raised before CloseAll so agent threads see it while closing.
            SPIMsgManager.cSPI.SPI_TerminateProgram = True
            ' Connections are closed before the agent set is disposed, then the reference is
            ' cleared.
            m_AgentSet.LocalAgent.SPIAgent_CloseAll()
            m_AgentSet.Dispose()
            m_AgentSet = Nothing

            ' It shouldn't take 25 seconds for all the transfer threads to exit, 
            ' 20 seconds however suggests that EvriNor as a whole should be waited on before this service
            ' and post just a warning if that 25 seconds expires.
            SPIMsgManager.cSPI.SPI_Sleep(1000, False)
            ' Exit Sub inside Try still runs the Finally pop.
            Exit Sub

        Catch exp As Exception
            SPIMsgManager.cSPI.SPI_DebugNotify(exp, "", MsgBoxStyle.Critical)
            Try
                Me.Stop()
            Catch eu As Exception
                SPIMsgManager.SPI_AssertNotify(exp, "", "", MsgBoxStyle.Critical)
            End Try
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(hRtn)
        End Try

    End Sub

    Private Sub m_AgentSet_AgentConnectionLost(ByVal Agent As SPIAgentItem) Handles m_AgentSet.AgentConnectionLost

    End Sub

    ''' <summary>
    ''' Error and DatabaseCorruption both become Error entries, Warning stays Warning, and all other
    ''' severities become Information.
    ''' </summary>
    Private Sub m_AgentSet_AgentSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles m_AgentSet.AgentSet_LogEvent
        Dim WinEventType As System.Diagnostics.EventLogEntryType
        Select Case EventSeverity
            Case SPICommon.EventSeverity.Error, SPICommon.EventSeverity.DatabaseCorruption
                WinEventType = EventLogEntryType.Error
            Case SPICommon.EventSeverity.Warning
                WinEventType = EventLogEntryType.Warning
            Case Else
                WinEventType = EventLogEntryType.Information
        End Select
        SPIMsgManager.cSPI.SPI_LogEvent(EventDesc, WinEventType, 0)
    End Sub

End Class
