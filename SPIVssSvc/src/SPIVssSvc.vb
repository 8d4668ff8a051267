' Runs as a Windows service that hosts the SPIVss WCF contract. OnStart creates the shared cSPI
' object, applies command-line log options, then opens a ServiceHost for SPIVss; this order
' matters because each later step, the SPIVss constructor included, logs through cSPI. OnStop and
' OnShutdown close the host with a 10-second limit before disposing cSPI, so the host's event
' handlers and the service object's own cleanup can still log. The host's Closing, Faulted and
' UnknownMessageReceived events are only written to the log.
Imports System.ServiceProcess
Imports System.ServiceModel
Imports System.Threading
Imports System.Text
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class SPIVssSvc
    Inherits System.ServiceProcess.ServiceBase

    'Service overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SPIVssSvc}

        ' Blocks until the service stops; the service control manager drives OnStart and OnStop in
        ' between.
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

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        ' SPIVssSvc
        '
        Me.CanHandlePowerEvent = True
        Me.CanPauseAndContinue = True
        Me.CanShutdown = True
        Me.ServiceName = ModuleName

    End Sub

    ''' <summary>
    ''' Also used as the ServiceName, which must match the name the service was installed under.
    ''' </summary>
    Private Const ModuleName As String = "SPIVssSvc"
    ''' <summary>
    ''' WithEvents lets the host's Closing, Faulted and UnknownMessageReceived events reach the
    ''' handlers below.
    ''' </summary>
    Private WithEvents m_WCFHost As ServiceHost

    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim iStackCnt As Integer
        Try
            ' Give ourselves some extra time for outstanding shutdown or standby to completed before continuing
            Me.RequestAdditionalTime(4000)

            ' Must come first: everything after it uses cSPI.
            cSPI = New SPICommonLib.SPICommon("EvriNor", SPICommonLib.SPICommon.ProductIds.SPIEvriNor, SPI_ProductVersion(), SPI_AssemblyVersion, False, SPICommonLib.SPICommon.AgentPgmIDs.EvriNor)
            cSPI.cSPILog.LogFileNamePrefix = "SPIVSS"
            ' Logging starts with default settings here; ProcessCommandLine may start it again
            ' with settings chosen by switches.
            cSPI.cSPILog.LogStart(True, True, 65536)
            cSPI.ProductRegBaseKey = "Software\BravaDor\EvriNor"
            iStackCnt = cSPI.SPI_RoutinePush("SPIVssSvc.OnStart", TraceLevel.Verbose)
            ' Join rebuilds one space-separated string from the arguments for ProcessCommandLine.
            Dim CmdOperands As String = Join(args)
            ' Its False result for bad switches is ignored; those are reported inside it and the
            ' service still starts.
            ProcessCommandLine(CmdOperands)

            ' Start the service.
            AutoLog = True
            ' Given only a type, the host takes its endpoints from the configuration file and
            ' creates the single SPIVss instance itself.
            m_WCFHost = New ServiceHost(GetType(SPIVss))
            m_WCFHost.Open()
            ' Endpoints(0) throws when the configuration defines none; the Catch then stops the
            ' service.
            With m_WCFHost.Description.Endpoints(0)
                cSPI.cSPILog.InsertMsg(String.Format("{0} started listening on {1} ({2})", .Contract.Name, .Address, .Binding.Name), True)
            End With

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            ' Stopping keeps the service from running without a listening host.
            Me.Stop()
        Finally
            ' Guarded because the failure may have come while cSPI was being created.
            If IsSPICommonInitialized Then cSPI.SPI_RoutinePop(iStackCnt)
        End Try
    End Sub


    '*********************************************************************************
    '*
    '* Process the command line.  Return TRUE if successful, FALSE if not.
    '*
    '*********************************************************************************
    Private Function ProcessCommandLine(ByVal CmdOperands As String) As Boolean
        Dim iStackCnt As Integer
        Dim GoodCmd As Boolean

        Dim errCmdLine As New StringBuilder(512)
        Dim LogFolder As String = ""

        Dim CommandLine As String = CmdOperands
        Try
            Dim CmdSwitch As String
            Dim CmdArgs As String
            Dim OneCmd As String

            iStackCnt = cSPI.SPI_RoutinePush("SPIVssSvc.ProcessCommandLine", TraceLevel.Verbose)

            Dim DumpLogImmediate As Boolean
            Dim TraceWrap As Boolean
            ' The loop ends only when CmdOperands becomes empty, so it depends on
            ' SPI_ParseDelimitedString shortening it each pass; empty tokens are skipped.
            While Len(CmdOperands) <> 0
                OneCmd = Trim(cSPI.SPI_ParseDelimitedString(CmdOperands, " "))
                If Len(OneCmd) = 0 Then Continue While

                ' The first two characters, upper-cased, are the switch and the rest is its
                ' argument: "/tw" gives "/T" and "w", "/PC:\Logs" gives "/P" and "C:\Logs".
                CmdSwitch = UCase(Left(OneCmd, 2))
                If Len(OneCmd) > 2 Then
                    CmdArgs = Trim(cSPI.SPI_ParseDelimitedString(Mid(OneCmd, 3), " "))
                Else
                    CmdArgs = ""
                End If

                Select Case CmdSwitch
                    Case "/T"
                        ' /TW wraps the trace, a bare /T dumps the log immediately, and any other
                        ' argument is an error.
                        If UCase(CmdArgs) = "W" Then
                            TraceWrap = True
                        ElseIf Len(CmdArgs) = 0 Then
                            DumpLogImmediate = True
                        Else
                            errCmdLine.Append(String.Format(SPI_Msg(SPIMsg.eInvalidCmdLineArg), CmdSwitch, CmdArgs))
                            errCmdLine.Append(vbNewLine)
                        End If
                    Case "/P"
                        ' A second /P after a non-empty one is reported as a duplicate and the
                        ' first folder is kept; an empty first /P does not count.
                        If Len(LogFolder) > 0 Then
                            errCmdLine.Append(String.Format(SPI_Msg(SPIMsg.eDuplicateCmdLineArg), CmdSwitch))
                            errCmdLine.Append(vbNewLine)
                        Else
                            LogFolder = CmdArgs
                        End If

                    ' Errors accumulate so all bad switches are reported together.
                    Case Else
                        errCmdLine.Append(String.Format(SPI_Msg(SPIMsg.eInvalidSwitch), OneCmd))
                        errCmdLine.Append(vbNewLine)
                End Select
            End While

            ' Set even when no /P was given, in which case it is an empty string.
            cSPI.cSPILog.LogFolder = LogFolder
            ' If both /T forms appear, the wrap setting wins.
            If TraceWrap Then
                cSPI.cSPILog.LogStart(True, True, 1000)
            ElseIf DumpLogImmediate Then
                cSPI.cSPILog.LogStart(True, True, 0)
            End If
            cSPI.cSPILog.InsertMsg("Command Line: " & CommandLine, True)

            If errCmdLine.Length > 0 Then
                Err.Clear()
                ' Reported through cSPI but not thrown, so the caller only sees False.
                cSPI.SPI_DebugNotify(errCmdLine.ToString, MsgBoxStyle.Exclamation)
            Else
                GoodCmd = True
            End If

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)

        End Try

        ' Outside the Try but still reached, since the Catch swallows the exception.
        cSPI.SPI_RoutinePop(iStackCnt)
        Return GoodCmd
    End Function

    '*********************************************************************************
    '*
    '* Cleanup processing.
    '*
    '*********************************************************************************
    Protected Overrides Sub OnStop()
        Dim iStackCnt As Integer
        Try
            If IsSPICommonInitialized Then
                iStackCnt = cSPI.SPI_RoutinePush("SPIVssSvc.OnStop", TraceLevel.Verbose)
                cSPI.SPI_TerminateProgram = True
            End If

            ' Asks for 4 more seconds; closing the host below may alone take up to 10.
            Me.RequestAdditionalTime(4000)
            Me.ExitCode = 0

            If Not m_WCFHost Is Nothing Then
                ' Closing the host ends the singleton SPIVss, whose Dispose releases remaining
                ' snapshots; this must happen before cSPI is disposed below, since both the
                ' handlers and that cleanup log through cSPI.
                m_WCFHost.Close(New TimeSpan(0, 0, 10))
                m_WCFHost = Nothing
            End If

        Catch ex As Exception
            If IsSPICommonInitialized Then SPI_AssertErrAttach(ex)

        Finally
            If IsSPICommonInitialized Then
                cSPI.SPI_RoutinePop(iStackCnt)
                ' Disposed last, after everything that logs has finished.
                cSPI.Dispose()
                cSPI = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Like the two handlers below, it only logs and checks LogIsActive first; a faulted host is
    ''' not reopened.
    ''' </summary>
    Private Sub m_WCFHost_Closing(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_WCFHost.Closing
        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("WCF host is closing."), True)
    End Sub

    Private Sub m_WCFHost_Faulted(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_WCFHost.Faulted
        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("WCF host faulted."), True)
    End Sub

    Private Sub m_WCFHost_UnknownMessageReceived(ByVal sender As Object, ByVal e As System.ServiceModel.UnknownMessageReceivedEventArgs) Handles m_WCFHost.UnknownMessageReceived
        If cSPI.cSPILog.LogIsActive Then
            cSPI.cSPILog.InsertMsg(String.Format("m_WCFHost_UnknownMessageReceived"), True)
        End If
    End Sub

    ''' <summary>
    ''' Called at system shutdown in place of OnStop, so it repeats the same teardown in the same
    ''' order.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        MyBase.OnShutdown()
        Dim iStackCnt As Integer
        Try
            Thread.CurrentThread.Name = "Service Thread"
            If IsSPICommonInitialized Then
                iStackCnt = cSPI.SPI_RoutinePush("SPIVssSvc.OnShutdown", TraceLevel.Verbose)
                cSPI.SPI_TerminateProgram = True
            End If
            If Not m_WCFHost Is Nothing Then
                m_WCFHost.Close(New TimeSpan(0, 0, 10))
                m_WCFHost = Nothing
            End If

        Catch ex As Exception
            If IsSPICommonInitialized Then SPI_AssertErrAttach(ex)

        Finally
            If IsSPICommonInitialized Then
                cSPI.SPI_RoutinePop(iStackCnt)
                cSPI.Dispose()
                cSPI = Nothing
            End If
        End Try
    End Sub
End Class
