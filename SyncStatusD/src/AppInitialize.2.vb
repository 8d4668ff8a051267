Partial Friend Class AppInitialize

    ''' <summary>
    ''' The switches of the command line. /S, /M or /R name the job; /L names the scheduler that is to run it,
    ''' and then /2 /3 /4 /5 are that scheduler's agent (GUID, name, access name, port); without /L they are the
    ''' agent of the job to follow. /XP: the job was started from the preview. /J, /I, /D: the job's database.
    ''' /P: log folder; /T, /TW: trace (wrapped). Every switch but /L and /2 to /5 is handed on to SyncFiles
    ''' in g_StartCmdOperands.
    ''' </summary>
    Private Function ProcessCommandLine(Optional ByVal CmdOperands As String = Nothing) As Boolean
        If CmdOperands Is Nothing Then CmdOperands = Command()
        Dim AgentGuid As Guid, AgentName As String = "", AgentAccess As String = "", AgentPort As Integer
        Dim ViaScheduler As Boolean

        cSPI.cSPILog.InsertMsg("CmdOperands = " & CmdOperands, True, True)
        Do While Len(CmdOperands) <> 0
            Dim Switch As String = Trim(cSPI.SPI_ParseDelimitedString(CmdOperands, " "))
            If Len(Switch) = 0 Then Continue Do
            Dim SwitchCode As String = UCase(Left(Switch, 2))
            Dim Arguments As String = If(Len(Switch) > 2, Trim(cSPI.SPI_ParseDelimitedString(Mid(Switch, 3), " ")), "")
            Select Case SwitchCode
                Case "/L" : ViaScheduler = True : SchedulerName = Arguments
                Case "/2" : Guid.TryParse(Arguments, AgentGuid)
                Case "/3" : AgentName = Arguments
                Case "/4" : AgentAccess = Arguments
                Case "/5" : Integer.TryParse(Arguments, AgentPort)
                Case Else
                    Select Case SwitchCode
                        Case "/S", "/M", "/R" : JobName = Arguments
                        Case "/X" : If UCase(Arguments) = "P" Then FromPreview = True
                        Case "/J" : JetDBName = Arguments
                        Case "/I" : SQLDBServer = Arguments
                        Case "/D" : SQLDBName = Arguments
                        Case "/P" : cSPI.cSPILog.LogFolder = Arguments
                        Case "/T"
                            WrapTracingOn = (UCase(Arguments) = "W")
                            AgentTracingOn = True
                            cSPI.cSPILog.LogStart(False, WrapTracingOn, If(WrapTracingOn, 1000, 0))
                    End Select
                    g_StartCmdOperands.Append(" " & SwitchCode)
                    If Len(Arguments) > 0 Then g_StartCmdOperands.Append("""" & Replace(Arguments, """", """""") & """")
            End Select
        Loop

        If ViaScheduler Then
            g_ViaScheduler = True
            g_SchedGuid = AgentGuid
            g_SchedAgentAccessName = AgentAccess
            g_SchedPort = AgentPort
            If Len(AgentName) > 0 Then SchedulerName = AgentName
        Else
            JobAgentGUID = AgentGuid
            JobServerName = AgentName
            g_JobAgentAccessName = AgentAccess
            JobAgentPort = AgentPort
        End If
        Return True
    End Function

End Class

''' <summary>Message numbers of the status window's texts (SPI_Msg).</summary>
Public Enum cSyncStatMsgs
    NotActive = 4401
    CloseMsg
    ClosingMsg
    CommFault
    Timeout
    StopRmtAgent
    StopAgtTitle
    StopSyncCancel
    ErrDisplayLog
    Error1
    Error2
End Enum

''' <summary>The command object of ICommon (it has no member that the program calls).</summary>
Public Class SyncCommand
End Class
