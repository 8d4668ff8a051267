Imports System.Runtime.InteropServices
Imports System.Text
Imports SyncDBLib.DBTables
Imports SPIMsgManager
Imports SyncAsyncMsgsLib
Imports SyncCommonLib

''' <summary>
''' Sends status, job-launch, ping and trace messages to agents, and starts the local status
''' helper program. Every public method pushes its routine name and pops it in Finally. Messages
''' are sent with g_HaveSharedLocks set to True.
''' </summary>
Class StatusCommunication
    Const ModuleName = "StatusCommunication"

#Region "Private Methods"

    ''' <summary>
    ''' RtlMoveMemory gets the marshaled copy of the ByRef structure and copies Length bytes of
    ''' it to Destination.
    ''' </summary>
    Private Declare Sub CopyMemoryAgentMsg_Shell Lib "kernel32" Alias "RtlMoveMemory" _
         (ByVal Destination As IntPtr, ByRef Source As SyncAsyncMsgs.AgentMsg_Shell, ByVal Length As Integer)

    ''' <summary>
    ''' The LPWStr marshaling passes the string as UTF-16 with a terminating null. Length is a
    ''' byte count, so callers pass (characters + 1) * 2.
    ''' </summary>
    Private Declare Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" _
       (ByVal DestinationAddr As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, _
       ByVal Length As Integer)

#End Region

#Region "Public Methods"

    '---- StartStatus ----------------------------------------------------------
    ' Initial communication with the agent.  Tell agent who is going to be 
    ' receiving messages from it.
    '
    ' Inputs:
    '   ServerName   - assigned server name (track by tcp/ip address)
    '   ServerId     - unique server id
    '   AgentGuid    - agent's guid
    '   AgentPort    - agent's port number (optional)
    '   AgentAccessName  - agent's ip address (optional)
    '
    ' Outputs:
    '   True/False   - returns whether or not the connection was made.
    '
    ' called by: AgentNetConnect
    '-------------------------------------------------------------------------

    Public Function StartStatus(ByVal ServerName As String, ByVal ServerId As Integer, _
             ByVal AgentGUID As Guid, ByVal AgentPort As Integer, ByVal AgentAccessName As String) As Boolean

        Dim SPIRoutineId As Integer
        Dim SaveHaveSharedLocks As Boolean
        Dim ConnectionMade As Boolean

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.StartStatus")

            ' The caller's flag value is saved here and restored in Finally, so a nested call
            ' leaves the outer state unchanged.
            SaveHaveSharedLocks = g_HaveSharedLocks
            g_HaveSharedLocks = True
            '
            ' Put them into a list,  in a real scenario this would be done in mgmt gui
            ' Normally we wait for something from the agent first,  but we will 
            ' not know the agent guid until they bring themselves up.
            '
            ConnectionMade = _
                cSyncAsyncMsgs.ConnectToAgentForStatus(ServerName, ServerId, AgentGUID, AgentPort, _
                                             AgentAccessName, SecurityUserGroups)

        Catch Ex As Exception
            SPI_AssertErrAttach(Ex, _
             SPI_Msg(3416)) 'SPIMsg: 3416, 'Unable to connect to agent'

        Finally
            g_HaveSharedLocks = SaveHaveSharedLocks
            cSPI.SPI_RoutinePop(SPIRoutineId)

        End Try

        ' This is False when the connection attempt threw, because the exception is reported
        ' and not rethrown.
        Return ConnectionMade

    End Function

    '---- StopStatus --------------------------------------------------------
    '
    '            'Send the all done message to hang up the status line
    '----------------------------------------------------------------------

    Public Sub StopStatus(ByVal AgentGuid As Guid)

        Dim SPIRoutineId As Integer
        Dim SaveHaveSharedLocks As Boolean

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.StopStatus")

            SaveHaveSharedLocks = g_HaveSharedLocks
            g_HaveSharedLocks = True

            ' The all-done message carries no payload and only the agent GUID.
            cSyncAsyncMsgs.ASyncMsgSend( _
                                   SyncAsyncMsgs.AgentMsg_RecType.AgentMsg_FromAllDone, _
                                   Nothing, AgentGuid)

        Catch Ex As Exception
            SPI_AssertNotify(Ex, _
            SPI_Msg(3417), "", MsgBoxStyle.Critical) 'SPIMsg: 3417, 'Error sending All Done message to agent'

        Finally
            g_HaveSharedLocks = SaveHaveSharedLocks
            cSPI.SPI_RoutinePop(SPIRoutineId)

        End Try

    End Sub

    '---Launch Job Via Sched -----------------------------------------------
    ' Started a job through sched.
    '-----------------------------------------------------------------------

    Public Sub LaunchJobViaSched(ByVal AgentGUID As Guid, Optional ByVal AgentPort As Integer = Nothing, Optional _
                              ByVal AgentAccessName As String = "", _
                            Optional ByVal JobName As String = "", _
                            Optional ByVal JobType As Short = Nothing, _
                            Optional ByVal CommandString As StringBuilder = Nothing)

        Dim Pointer As IntPtr
        Dim CmdShell As SyncAsyncMsgs.AgentMsg_Shell
        Dim MsgLength As Integer
        Dim SPIRoutineId As Integer
        Dim StrPtr As IntPtr

        Dim ActualUserName As String
        Dim CmdString As New StringBuilder

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.LaunchJobViaSched")

            ' Unlike StartStatus, the previous value is not saved. Finally sets the flag to
            ' False whatever it was on entry.
            g_HaveSharedLocks = True


            If CommandString Is Nothing Then
                cSPI.cSPILog.InsertMsg("Command String is nothing.")
                CmdString.Append("/Q")
                CmdString.Append(" /C""" + cSPI.SPI_GetComputerName + """")
                CmdString.Append(" /U""" + cSPI.SPI_GetLogonId + """")

                ' Only MultiLogic gets /M. Every other type gets /S, including the default of
                ' 0 when JobType is omitted.
                If JobType = SyncCommon.JobTypes.MultiLogic Then
                    CmdString.Append(" /M""")
                Else
                    CmdString.Append(" /S""")
                End If

                ' Embedded quotes are doubled so the job name stays one quoted argument. For
                ' example, a"b becomes "a""b".
                CmdString.Append(Replace(JobName, """", """""") + """")
            Else
                cSPI.cSPILog.InsertMsg("Command String is: " + CommandString.ToString)
                ' A caller-supplied command is sent as given. No /Q, /C or /U switches are
                ' added and no quoting is applied.
                CmdString = CommandString
            End If


            ActualUserName = cSPI.SPI_GetLogonId

            '
            '+++ Set prog id that we want to run in agent (SyncFiles)
            '
            CmdShell.AgentPgmId = cSyncCommon.ProgIdSyncFiles
            CmdShell.Flags = 0
            ' sent to agent in bytes, SyncFiles passes in characters.
            CmdShell.LenCmdOperands = (Len(CmdString.ToString) + 1) * 2

            ' The buffer holds the structure header followed by the command text. For example,
            ' a 20-character command gives 42 operand bytes, so the total is the header size +
            ' 42.
            MsgLength = Marshal.SizeOf(CmdShell) + CmdShell.LenCmdOperands
            ' Pointer starts as IntPtr.Zero, so the check in Finally skips the free if
            ' allocation or an earlier step throws.
            Pointer = cSPI.SPI_MemoryAllocate(MsgLength)

            '
            '+++ Copy 1) message to shared memory (operation name)
            '    2) name of program to run
            '    3) params to program
            '
            CopyMemoryAgentMsg_Shell(Pointer, CmdShell, Marshal.SizeOf(CmdShell))

            ' The command text starts right after the header, at the same offset the agent
            ' gets from the header size. ToInt64 keeps the address arithmetic correct for
            ' 64-bit pointers.
            StrPtr = New IntPtr(Pointer.ToInt64 + Marshal.SizeOf(CmdShell))
            'copy string to StrPtr address .
            CopyMemoryString(StrPtr, CmdString.ToString, (Len(CmdString.ToString) + 1) * 2)

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(CmdShell.ToString)
                cSPI.cSPILog.InsertMsg("SyncFilesCmdStr=" + CmdString.ToString)
            End If

            ' This message is sent before the shell message, and both sends carry the same
            ' port and access name.
            cSyncAsyncMsgs.ASyncMsgSend( _
                         SyncAsyncMsgs.AgentMsg_RecType.AgentMsg_GetToStrt, _
                         Nothing, AgentGUID, Nothing, Nothing, "", Nothing, AgentPort, AgentAccessName)

            '
            '+++ Spawn the new command (SyncFiles)
            '
            cSyncAsyncMsgs.ASyncMsgSend( _
                SyncAsyncMsgs.AgentMsg_RecType.AgentMsg_Shell, Pointer, AgentGUID, _
                Nothing, Nothing, "", Nothing, AgentPort, AgentAccessName, MsgLength)

        Catch Ex As Exception
            SPI_AssertNotify(Ex, SPI_Msg(3656), , MsgBoxStyle.Critical) 'SPIMsg: 3656='Error trying to start job '

        Finally
            '
            '++ Free the memory.
            '
            If Pointer <> IntPtr.Zero Then
                ' Runs on success and on failure. Pointer stays IntPtr.Zero if allocation
                ' never happened, so nothing is freed in that case.
                cSPI.SPI_MemoryFree(Pointer)
                Pointer = IntPtr.Zero
            End If

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(SPIRoutineId)

        End Try

    End Sub

    '--- LaunchJob Via StatusD -----------------------------------------------
    ' Can be used to launch a job in status through StatusD.  eliminated use of
    ' sched.
    '-------------------------------------------------------------------------

    Public Sub LaunchJobViaStatusD(ByVal JobName As String, _
                                   ByVal JobType As Short, _
                                   ByVal SchedulerAgentGUID As Guid, _
                                   ByVal SchedulerName As String, _
                                   ByVal SchedulerAgentIPAddr As String, _
                                   ByVal SchedulerAgentPort As Integer)

        Dim SPIRoutineId As Integer
        Dim StatusDParams As New StringBuilder(512)

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.LaunchJobViaStatusD")
            ' This is the reverse of LaunchJobViaSched: only SimpleJob gets /S and every other
            ' type gets /M. Each switch value is quoted, has its quotes doubled, and is
            ' followed by a space.
            With StatusDParams
                '
                '+++ Job from launch parameters
                '
                If JobType = SyncCommon.JobTypes.SimpleJob Then
                    .Append(" /S""" + Replace(JobName, """", """""") + """ ")
                Else
                    .Append(" /M""" + Replace(JobName, """", """""") + """ ")
                End If

                '
                '+++ Various SyncStatusD Params
                '
                .Append("/L""" + Replace(SchedulerName, """", """""") + """ ")
                .Append("/2""")
                .Append(SchedulerAgentGUID.ToString)
                .Append(""" ")
                .Append("/3""")
                .Append(Replace(SchedulerName, """", """"""))
                .Append(""" ")
                .Append("/4""")
                .Append(Replace(SchedulerAgentIPAddr, """", """"""))
                .Append(""" ")
                .Append("/5""")
                .Append(SchedulerAgentPort.ToString)
                .Append(""" ")

                .Append("/C""" + Replace(cSPI.SPI_GetComputerName, """", """""") + """ ")
                .Append("/U""" + Replace(cSPI.SPI_GetLogonId, """", """""") + """ ")
                ' /P is added only for a non-empty log folder.
                If Len(cSPI.cSPILog.LogFolder) > 0 Then
                    .Append("/P""" + Replace(cSPI.cSPILog.LogFolder, """", """""") + """ ")
                End If

                ' When the log is active, /TW is sent if it is not yet open and /T if it is.
                ' When the log is inactive, neither switch is sent.
                If cSPI.cSPILog.LogIsActive Then
                    If Not cSPI.cSPILog.LogIsOpen Then
                        .Append("/TW ")
                    Else
                        .Append("/T ")
                    End If
                End If

                ' The parameter string begins with a space, which separates it from the
                ' program path. AppPath is joined directly to the file name, so it must
                ' already end with a path separator.
                cSyncCommon.AsyncShell(AppPath & "SyncStatusD.exe" & StatusDParams.ToString)


            End With

        Catch Ex As Exception
            ' Errors here are reported with an empty message.
            SPI_AssertNotify(Ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(SPIRoutineId)

        End Try

    End Sub

    '---- DesignatedScheduler ------------------------------------------------------
    ' This is called if a job was started from a scheduled job that was being monitored.
    ' if this is called it will try to find a scheduler that was identified in the 
    ' scheduledjobs table.  It determines the agent, port and access name for the
    ' desired scheduler.  If not found, the user is notified.
    '-------------------------------------------------------------------------------

    Public Function DesignatedScheduler(ByVal JetDBName As String, ByVal SQLDBName As String, _
                                        ByVal SQLServer As String, ByVal SchedulerName As String, ByVal JobName As String, _
                                        ByRef SchedAgentPort As Integer, ByRef SchedAgentAccess As String) As String

        ' Rows whose AgentPgmID equals this value are the ones treated as scheduler agents.
        Const SQLActAgentPgmId As Integer = 5
        Dim SPIRoutineId As Integer
        Dim CurrentAgentLogonRow As AgentLogonsRow
        Dim AgentLogonsRows() As AgentLogonsRow = Nothing
        Dim FoundDesignatedSched As Boolean

        ' The push happens before Try, so the pop in Finally always balances it, even if setup
        ' throws.
        SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.DetermineScheduler")
        Dim LocalSchedulerId As String = ""

        Try
            ' The connection is set up only when cAdoNet is first created. Later calls reuse
            ' that connection info even if they pass different database arguments. A SQL
            ' database name takes precedence over a Jet path.
            If cAdoNet Is Nothing Then
                cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
                If Len(SQLDBName) > 0 Then
                    cSPI.cSPILog.InsertMsg("saving connection info. SQLDB = " & SQLServer & ":" & SQLDBName)
                    cAdoNet.SaveConnectionInfo("", SQLServer, SQLDBName)
                ElseIf Len(JetDBName) > 0 Then
                    cSPI.cSPILog.InsertMsg("saving connection info. Jet path = " & JetDBName)
                    cAdoNet.SaveConnectionInfo(JetDBName)
                Else
                    cSPI.cSPILog.InsertMsg("saving connection info. No DB provided.")
                    cAdoNet.SaveConnectionInfo("", , "")
                End If
            End If
            ' The database is opened on every call and closed in Finally.
            cAdoNet.OpenDatabase()

            If cSyncDBAccess Is Nothing Then
                cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, cAdoNet)
            End If

            cSyncDBAccess.DataAdapterInit(cSyncDBAccess.Tables.AgentLogons)
            ' Cleared before the fill so rows from an earlier call do not pile up.
            cSyncDBAccess.Tables.AgentLogons.Clear()

            cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)

            '
            '++ Look for Scheduler Agents in the database and build a list.
            '
            AgentLogonsRows = cSyncDBAccess.Tables.AgentLogons.Select("AgentPgmID = " & SQLActAgentPgmId, "", DataViewRowState.CurrentRows)

            '
            '++ Now Loop Through list to find the job.
            '
            If Len(SchedulerName) > 0 Then     'Is this being called from sched?
                '
                '+++ Populating list from DB instead...
                '
                cSPI.cSPILog.InsertMsg("Looping through DB sched rows looking for sched server " & SchedulerName)
                For Each CurrentAgentLogonRow In AgentLogonsRows
                    ' The computer name is compared case-insensitively, and the first matching
                    ' row wins.
                    If StrComp(CurrentAgentLogonRow.Computer, SchedulerName, vbTextCompare) = StrCmpResults.Match Then
                        LocalSchedulerId = CurrentAgentLogonRow.AgentGUID
                        SchedAgentPort = CurrentAgentLogonRow.AgentPort
                        SchedAgentAccess = CurrentAgentLogonRow.AgentIPAddr
                        FoundDesignatedSched = True
                        cSPI.cSPILog.InsertMsg("Agent GUID: " & CurrentAgentLogonRow.AgentGUID & _
                                               ", Agent Port: " & CurrentAgentLogonRow.AgentPort & _
                                               ", Agent Access Name: " & CurrentAgentLogonRow.AgentIPAddr)
                        Exit For
                    End If
                Next

                If Not FoundDesignatedSched Then
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3704), JobName) & _
                                   String.Format(SPI_Msg(3361), SchedulerName)) 'SPIMsg: 3704='Job '{0}': ', 'Desired Scheduler: {0} not detected. If the designated Scheduler is installed on a different network, port forwarding must be enabled. Attempted to run through local scheduler, if any.'
                    SchedulerName = "-"    'Client List displays this with 3 dashes, as unable to determine Scheduler.
                    LocalSchedulerId = ""
                End If
            Else
                cSPI.cSPILog.InsertMsg("No sched server provided, choosing first scheduler in list.")

                ' With no scheduler name given, the first row returned by Select is used.
                ' Select is called with no sort order.
                If AgentLogonsRows.Length > 0 Then
                    SchedulerName = AgentLogonsRows(0).Computer
                    LocalSchedulerId = AgentLogonsRows(0).AgentGUID
                    SchedAgentPort = AgentLogonsRows(0).AgentPort
                    SchedAgentAccess = AgentLogonsRows(0).AgentIPAddr
                Else 'No Scheduler Agents were detected.
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(3704), JobName) & _
                                   SPI_Msg(3362))
                    SchedulerName = "-"    'Client List displays this with 3 dashes, as unable to determine Scheduler.
                    LocalSchedulerId = ""
                End If
            End If

        Catch Ex As Exception
            SPI_AssertErrAttach(Ex)
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)

        Finally
            'Disconnect from the DB
            cAdoNet.CloseDB()
            cSPI.SPI_RoutinePop(SPIRoutineId)

        End Try
        ' An empty string is returned when no scheduler was found or an exception was caught.
        ' SchedAgentPort and SchedAgentAccess are assigned only when a row is chosen.
        Return LocalSchedulerId

    End Function


    '---- SendPingToAgent ----------------------------------------------------------
    ' Sends a ping message to the agent.
    ' called by pingagent procedure from Status menu
    '------------------------------------------------------------------------------
    Public Function SendPingToAgent(ByVal AgentGUID As Guid) As Boolean
        Dim SPIRoutineId As Integer
        Dim bPingOkay As Boolean

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.SendPingToAgent")

            g_HaveSharedLocks = True

            bPingOkay = _
                cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.AgentMsg_Ping, _
                        Nothing, AgentGUID)

        Catch Ex As Exception
            SPI_AssertNotify(Ex, SPI_Msg(3893), , _
                             MsgBoxStyle.Critical) 'SPIMsg: 3893,  'Unable to communicate with agent, please try again.'

        Finally
            ' Set to False rather than restored to its value on entry.
            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(SPIRoutineId)

        End Try

        ' This is the result of the send, or False if it threw.
        SendPingToAgent = bPingOkay
    End Function

    '--------------------------------------------------------------------------
    ' Start Trace Messsage
    '   UseWrapTrace: true is trace to wraptrace
    '                 false is log to log
    '--------------------------------------------------------------------------
    Public Function StartTrace(
       ByVal AgentGuid As Guid,
       ByVal TraceTypes As SyncAsyncMsgs.AgentMsg_TraceTypes,
       ByVal UseWrapTrace As Boolean) As Boolean

        Dim MsgLength As Integer
        Dim Pointer As IntPtr
        Dim SPIRoutineId As Integer
        Dim StartTraceMsg As SyncAsyncMsgs.AgentMsg_Trace
        Dim SentMsg As Boolean

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.StartTrace")

            g_HaveSharedLocks = True

            StartTraceMsg.Action = SyncAsyncMsgs.AgentMsg_TraceActions.AgentMsg_TraceStart
            StartTraceMsg.TraceTypes = TraceTypes

            If UseWrapTrace Then
                ' Any nonzero WrapSize selects wrap tracing, and 0 selects the log.
                StartTraceMsg.WrapSize = 1000
            Else
                StartTraceMsg.WrapSize = 0
            End If

            MsgLength = Marshal.SizeOf(StartTraceMsg)
            Pointer = cSPI.SPI_MemoryAllocate(MsgLength)

            ' fDeleteOld is False because the freshly allocated block holds no earlier
            ' structure to release. True would try to free whatever the uninitialized memory
            ' happens to point at.
            Marshal.StructureToPtr(StartTraceMsg, Pointer, False)

            cSyncAsyncMsgs.ASyncMsgSend( _
                SyncAsyncMsgs.AgentMsg_RecType.AgentMsg_Trace, Pointer, AgentGuid, _
                    Nothing, Nothing, "", Nothing, Nothing, "", MsgLength)
            ' True means only that the send returned without throwing; the send's return value
            ' is not checked.
            SentMsg = True

        Catch Ex As Exception
            SPI_AssertNotify(Ex, "Unable to send Start Trace request. ", , MsgBoxStyle.Critical)
        Finally
            '
            '++ Free the memory.
            '
            If Pointer <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(Pointer)
                Pointer = IntPtr.Zero
            End If

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(SPIRoutineId)
        End Try

        Return SentMsg

    End Function

    '--------------------------------------------------------------------------
    ' Stop Trace Message
    '--------------------------------------------------------------------------

    Public Function StopTrace(ByVal AgentGuid As Guid) As Boolean
        '
        '+++ stop trace message
        '
        Dim MsgLength As Integer
        Dim Pointer As IntPtr
        Dim SentMsg As Boolean
        Dim SPIRoutineId As Integer
        Dim StopTraceMsg As SyncAsyncMsgs.AgentMsg_Trace

        Try
            SPIRoutineId = cSPI.SPI_RoutinePush("StatusCommunication.StopTrace")

            g_HaveSharedLocks = True

            ' New zeroes any field not set below, so WrapSize is 0.
            StopTraceMsg = New SyncAsyncMsgs.AgentMsg_Trace

            StopTraceMsg.Action = SyncAsyncMsgs.AgentMsg_TraceActions.AgentMsg_TraceStop
            ' Stop clears the file, DB, rest and scanned trace types together, whichever ones
            ' were started.
            StopTraceMsg.TraceTypes = SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceFile + _
                                      SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceDB + _
                                      SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceRest + _
                                      SyncAsyncMsgs.AgentMsg_TraceTypes.AgentMsg_TraceScanned

            MsgLength = Marshal.SizeOf(StopTraceMsg)
            Pointer = cSPI.SPI_MemoryAllocate(MsgLength)
            Marshal.StructureToPtr(StopTraceMsg, Pointer, False)

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(StopTraceMsg.ToString)
            End If

            cSyncAsyncMsgs.ASyncMsgSend( _
                SyncAsyncMsgs.AgentMsg_RecType.AgentMsg_Trace, Pointer, AgentGuid, _
                    Nothing, Nothing, "", Nothing, Nothing, "", MsgLength)

            ' Set only if the send did not throw; the send's return value is not checked.
            SentMsg = True

        Catch Ex As Exception
            SPI_AssertNotify(Ex, "Unable to send Stop Trace request. ", , MsgBoxStyle.Critical)
        Finally
            '
            '++ Free the memory.
            '
            If Pointer <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(Pointer)
                Pointer = IntPtr.Zero
            End If

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(SPIRoutineId)
        End Try

        Return SentMsg

    End Function

#End Region

End Class
