' Sends requests to remote agents through the shared cSyncAsyncMsgs object: it connects for
' status, unregisters, pings, and starts or stops traces. It also launches a sync job in one of
' two ways: by posting a shell request to a scheduler agent, or by starting another SyncStatusD
' process with command-line switches. DesignatedScheduler reads the AgentLogons table to choose a
' scheduler agent's GUID, port and access name. Every method pushes a trace routine handle and
' pops it in Finally. The message-sending methods set g_HaveSharedLocks while they work, and any
' payload buffer from SPI_MemoryAllocate is freed in Finally after the send returns.
Imports System.Text
Imports System.Runtime.InteropServices
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SPICommonLib.SPICommon

Friend Class StatusCommunication

    Private Const ModuleName As String = "StatusCommunication"

    ''' <summary>
    ''' Because Source is ByRef, the marshaler copies the structure into a native block, and
    ''' RtlMoveMemory then copies Length raw bytes of it to Destination.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> Private Shared Sub CopyMemoryAgentMsg_Shell(ByVal Destination As IntPtr, ByRef Source As AgentMsg_Shell, ByVal Length As Integer)
    End Sub

    ''' <summary>
    ''' The string is marshaled as a null-terminated UTF-16 buffer, so Length must be (characters +
    ''' 1) * 2 to include the terminator.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="RtlMoveMemory", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> Private Shared Sub CopyMemoryString(ByVal DestinationAddr As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)
    End Sub

    ''' -----------------------------------------------------------------
    ''' PROC:   StartStatus
    ''' PURPOSE - This routine will start the status communication.
    '''           It will send a srqStart Request and collect the
    '''           Available List information.
    '''
    ''' PARAMS: ServerName - Server containing bootstrap SQLdb.
    '''         AgentGUID  - GUID to use for finding the agent.
    '''
    ''' RETURNS: true - init done, false init failed.
    ''' -----------------------------------------------------------------
    Public Function StartStatus(ByVal ServerName As String, ByVal ServerId As Integer, ByVal AgentGUID As Guid, ByVal AgentPort As Integer, ByVal AgentAccessName As String) As Boolean
        Dim hParentRoutine As Integer
        ' Holds the caller's flag value so the Finally block can put it back.
        Dim HaveSharedLocks As Boolean
        Dim Temp As Boolean = False

        Try

            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.StartStatus")

            'So that connection processing will be directed either to active form or progress form
            HaveSharedLocks = g_HaveSharedLocks
            g_HaveSharedLocks = True

            ' Temp is returned as is, so if the call throws, the result stays False.
            Temp = MSyncStatusD.cSyncAsyncMsgs.ConnectToAgentForStatus(ServerName, ServerId, AgentGUID, AgentPort, AgentAccessName, MSyncStatusD.SecurityUserGroups)

        Catch ex As Exception

            SPIMsgManager.SPI_AssertErrAttach(ex, SPIMsgManager.SPI_Msg(3416))

        Finally

            ' Restoring the flag in Finally means an exception cannot leave it stuck at True.
            MSyncStatusD.g_HaveSharedLocks = HaveSharedLocks
            cSPI.SPI_RoutinePop(hParentRoutine)

        End Try

        Return Temp

    End Function

    ''' -----------------------------------------------------------------
    ''' PROC:   StopStatus
    ''' PURPOSE - This routine will stop the status comm.
    '''
    ''' PARAMS: AgentGUID  - GUID to find the agent.
    '''
    ''' -----------------------------------------------------------------
    Public Sub StopStatus(ByVal AgentGUID As Guid)
        Dim hParentRoutine As Integer
        Dim HaveSharedLocks As Boolean

        Try

            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.StopStatus")

            'So that connection processing will be directed either to active form or progress form
            HaveSharedLocks = g_HaveSharedLocks
            g_HaveSharedLocks = True

            ' The unregister request has no payload, so a zero pointer is passed. Failures are
            ' shown to the user in a critical message box rather than rethrown.
            MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.srqUnRegStatus, IntPtr.Zero, AgentGUID, Nothing)

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, SPIMsgManager.SPI_Msg(3417), "", MsgBoxStyle.Critical)

        Finally

            MSyncStatusD.g_HaveSharedLocks = HaveSharedLocks
            cSPI.SPI_RoutinePop(hParentRoutine)

        End Try

    End Sub
    ''' <summary>
    ''' Builds a SyncFiles command line, packs it after an AgentMsg_Shell header in one native
    ''' buffer, and sends it to the agent as an srqShell request. AgentPort and AgentAccessName go
    ''' through to both sends unchanged.
    ''' </summary>
    Public Sub LaunchJobViaSched(ByVal AgentGUID As Guid, _
                        Optional ByVal AgentPort As Integer = 0, Optional ByVal AgentAccessName As String = "", _
                        Optional ByVal JobName As String = "", Optional ByVal JobType As Short = 0, _
                        Optional ByVal CommandString As StringBuilder = Nothing)

        '---------------------------------------------------------------------
        'Launch SyncFiles immediately by sending it off to Scheduler
        '---------------------------------------------------------------------
        Dim UserIdPwd As String
        Dim TempMsgLength As Integer
        Dim Cmd28_Shell As AgentMsg_Shell
        Dim TempMsgPtr As IntPtr = IntPtr.Zero
        Dim StrPtr As IntPtr = IntPtr.Zero
        Dim hParentRoutine As Integer
        Dim SyncFilesCmdStr As New StringBuilder

        Try

            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.LaunchJobViaSched")
            ' Unlike StartStatus, this method does not save the earlier value: Finally clears the
            ' flag to False.
            g_HaveSharedLocks = True

            ' Default command line, for example with JobType 1 and job name Nightly: /Q
            ' /C"computer" /U"logon" /M"Nightly". Any quote inside the job name is doubled.
            If CommandString Is Nothing Then
                cSPI.cSPILog.InsertMsg("Command String is nothing.")

                SyncFilesCmdStr.Append("/Q")
                SyncFilesCmdStr.Append(" /C""")
                SyncFilesCmdStr.Append(cSPI.SPI_GetComputerName & """")
                SyncFilesCmdStr.Append(" /U""" & cSPI.SPI_GetLogonId & """")

                ' JobType 1 selects /M. Any other value, including the default 0, selects /S.
                If JobType = 1 Then
                    SyncFilesCmdStr.Append(" /M""")
                Else
                    SyncFilesCmdStr.Append(" /S""")
                End If
                SyncFilesCmdStr.Append(Replace(JobName, """", """""") & """")

            Else
                cSPI.cSPILog.InsertMsg("Command String is: " & CommandString.ToString)
                ' The caller's StringBuilder object itself is used, not a copy of it.
                SyncFilesCmdStr = CommandString
            End If

            'Get logon ID
            UserIdPwd = cSPI.SPI_GetLogonId

            With Cmd28_Shell
                .AgentPgmId = MSyncStatusD.cSyncCommon.ProgIdSyncFiles
                .Flags = 0
                ' Byte count of the UTF-16 command plus its null terminator. For example, a
                ' 20-character command gives (20 + 1) * 2 = 42.
                .LenCmdOperands = (Len(SyncFilesCmdStr.ToString) + 1) * 2
            End With

            'Send the 28 shell message to the agent with the
            TempMsgLength = Marshal.SizeOf(Cmd28_Shell) + Cmd28_Shell.LenCmdOperands
            ' The buffer holds the header followed directly by the command text. If the structure
            ' marshals to S bytes and the command is 20 characters, the buffer is S + 42 bytes.
            TempMsgPtr = cSPI.SPI_MemoryAllocate(TempMsgLength)

            'copy structure
            CopyMemoryAgentMsg_Shell(TempMsgPtr, Cmd28_Shell, Marshal.SizeOf(Cmd28_Shell))

            'We are going to put some extra stuff after the shell structure.
            '
            'We want to place some strings immediately after the shell structure on
            'TempMsgPtr and we can do so as below.
            StrPtr = CType(TempMsgPtr.ToInt64 + Marshal.SizeOf(Cmd28_Shell), IntPtr)

            ' Writes the command right after the header. It uses the same byte count as
            ' LenCmdOperands, so the text exactly fills the rest of the allocation.
            CopyMemoryString(StrPtr, SyncFilesCmdStr.ToString, (Len(SyncFilesCmdStr.ToString) + 1) * 2)

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(Cmd28_Shell.ToString)
                cSPI.cSPILog.InsertMsg("SyncFilesCmdStr=" & SyncFilesCmdStr.ToString)
            End If

            ' A msgGeneralVariable with no payload goes to the agent first, then the srqShell
            ' carrying the buffer and its total length.
            MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.msgGeneralVariable, IntPtr.Zero, AgentGUID, , , , , AgentPort, AgentAccessName)
            MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.srqShell, TempMsgPtr, AgentGUID, , , , , AgentPort, AgentAccessName, TempMsgLength)

        Catch ex As Exception

            ' Errors are reported rather than rethrown, and the Finally block still frees the
            ' buffer.
            SPIMsgManager.SPI_AssertNotify(ex, SPIMsgManager.SPI_Msg(3656), "", MsgBoxStyle.Critical)

        Finally
            'Free allocated memory
            If TempMsgPtr <> IntPtr.Zero Then
                ' The buffer is released as soon as the sends return, whether or not they
                ' succeeded.
                cSPI.SPI_MemoryFree(TempMsgPtr)
                TempMsgPtr = IntPtr.Zero
            End If

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(hParentRoutine)
        End Try


    End Sub

    ''' <summary>
    ''' Does not message an agent. Instead it starts a new local SyncStatusD.exe whose switches name
    ''' the job, the scheduler, the scheduler's GUID, address and port, the originating computer and
    ''' user, the log folder and the trace mode.
    ''' </summary>
    Public Sub LaunchJobViaStatusD(ByVal JobName As String _
                                     , ByVal JobType As Short _
                                     , ByVal SchedulerAgentGUID As Guid _
                                     , ByVal SchedulerName As String _
                                     , ByVal SchedulerAgentIPAddr As String _
                                     , ByVal SchedulerAgentPort As Integer)

        '---------------------------------------------------------------------
        'Launch SyncFiles immediately by sending it off to Scheduler
        '---------------------------------------------------------------------
        Dim hParentRoutine As Integer
        ' 512 is only the starting capacity; the builder grows if the switches are longer.
        Dim SyncFilesCmdStr As New StringBuilder(512)

        Try

            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.LaunchJobViaStatusD")

            With SyncFilesCmdStr

                'Process just this job
                If JobType = 0 Then
                    ' The leading space separates the switches from the exe path in the shell
                    ' call. Every value is quoted with inner quotes doubled, so job name A"B
                    ' becomes /S"A""B" followed by a space.
                    .Append(" /S""" & Replace(JobName, """", """""") & """ ")
                Else
                    .Append(" /M""" & Replace(JobName, """", """""") & """ ")
                End If

                'Process only this scheduler
                .Append("/L""" & Replace(SchedulerName, """", """""") & """ ")

                'Pass scheduler name and Agent GUID
                .Append("/2""")
                ' The GUID's default text form has no quote characters, so it needs no escaping.
                .Append(SchedulerAgentGUID.ToString)
                .Append(""" ")
                .Append("/3""")
                .Append(Replace(SchedulerName, """", """"""))
                .Append(""" ")

                'Pass scheduler ip address and port number
                .Append("/4""")
                .Append(Replace(SchedulerAgentIPAddr, """", """"""))
                .Append(""" ")
                .Append("/5""")
                ' The port is written in decimal, for example /5"8080".
                .Append(SchedulerAgentPort.ToString)
                .Append(""" ")

                'Origination computer and logonid
                .Append("/C""" & Replace(cSPI.SPI_GetComputerName, """", """""") & """ ")
                .Append("/U""" & Replace(cSPI.SPI_GetLogonId, """", """""") & """ ")

                'Data path
                If Len(cSPI.cSPILog.LogFolder) > 0 Then
                    .Append("/P""" & Replace(cSPI.cSPILog.LogFolder, """", """""") & """ ")
                End If


                ' /TW is added when logging is active but the log is not open, and /T when it is
                ' open. No trace switch is added when logging is inactive.
                If cSPI.cSPILog.LogIsActive Then
                    If Not cSPI.cSPILog.LogIsOpen() Then
                        .Append("/TW ")
                    Else
                        .Append("/T ")
                    End If
                End If


                ' The path and switches are joined into one command string and handed to
                ' AsyncShell.
                cSyncCommon.AsyncShell(SPIMsgManager.AppPath & "SyncStatusD.exe" & .ToString)

            End With

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally

            cSPI.SPI_RoutinePop(hParentRoutine)

        End Try

    End Sub


    ''' <summary>
    ''' Returns the scheduler agent's GUID as text, or an empty string when none is found. On
    ''' success it also sets the ByRef port and access name. When SchedulerName is empty, the first
    ''' registered scheduler is used.
    ''' </summary>
    Public Function DesignatedScheduler(ByVal JetDBName As String, ByVal SQLDBName As String, _
                ByVal SQLServer As String, ByVal SchedulerName As String, _
                ByVal JobName As String, ByRef SchedAgentPort As Integer, ByRef SchedAgentAccess As String) As String

        '---------------------------------------------------------------------
        ' Given a file path to the designated SyncDB or SQL db/server information,
        ' determine and return the designated scheduler agent
        '---------------------------------------------------------------------
        Dim Temp As String
        Dim hParentRoutine As Integer
        Dim AgentLogon As SyncDBLib.DBTables.AgentLogonsRow
        Dim LogonArray() As SyncDBLib.DBTables.AgentLogonsRow = Nothing
        Dim FoundScheduler As Boolean

        ' Trace entries for this method appear under the label DetermineScheduler.
        hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.DetermineScheduler")
        Temp = ""

        Try

            ' The connection object is created and configured only on the first call; later calls
            ' reuse its saved connection info. A SQL database name takes priority over a Jet path
            ' when both are given.
            If MSyncStatusD.cAdoNet Is Nothing Then
                MSyncStatusD.cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)

                If Len(SQLDBName) > 0 Then
                    cSPI.cSPILog.InsertMsg("saving connection info. SQLDB = " & SQLServer & ":" & SQLDBName)
                    MSyncStatusD.cAdoNet.SaveConnectionInfo("", SQLServer, SQLDBName)
                ElseIf Len(JetDBName) > 0 Then
                    cSPI.cSPILog.InsertMsg("saving connection info. Jet path = " & JetDBName)
                    MSyncStatusD.cAdoNet.SaveConnectionInfo(JetDBName, "", "")
                Else
                    cSPI.cSPILog.InsertMsg("saving connection info. No DB provided.")
                    MSyncStatusD.cAdoNet.SaveConnectionInfo("", "", "")
                End If

            End If
            ' The database is opened on every call and closed again in the Finally block.
            MSyncStatusD.cAdoNet.OpenDatabase("")

            If MSyncStatusD.cSyncDBAccess Is Nothing Then
                MSyncStatusD.cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, MSyncStatusD.cAdoNet)
            End If

            ' Load AgentLogons to find out what agents are available for this job
            MSyncStatusD.cSyncDBAccess.DataAdapterInit(DirectCast(MSyncStatusD.cSyncDBAccess.Tables.AgentLogons, DataTable), True)
            ' Clearing before the fill keeps rows from an earlier call from being duplicated.
            DirectCast(MSyncStatusD.cSyncDBAccess.Tables.AgentLogons, DataTable).Clear()
            MSyncStatusD.cSyncDBAccess.DataAdapterFill(DirectCast(MSyncStatusD.cSyncDBAccess.Tables.AgentLogons, DataTable))
            ' Keeps only current rows whose AgentPgmID is the scheduler program id. The empty sort
            ' string leaves them in table order.
            LogonArray = DirectCast(DirectCast(MSyncStatusD.cSyncDBAccess.Tables.AgentLogons, DataTable).Select("AgentPgmID = " & CStr(AgentPgmIDs.IdSyncSchedD), "", DataViewRowState.CurrentRows), SyncDBLib.DBTables.AgentLogonsRow())

            If Len(SchedulerName) > 0 Then

                cSPI.cSPILog.InsertMsg("Looping through DB sched rows looking for sched server " & SchedulerName)

                For Each AgentLogon In LogonArray

                    ' The computer name is compared case-insensitively, and the first matching row
                    ' wins.
                    If StrComp(AgentLogon.Computer, SchedulerName, CompareMethod.Text) = 0 Then
                        Temp = AgentLogon.AgentGUID
                        SchedAgentPort = AgentLogon.AgentPort
                        SchedAgentAccess = AgentLogon.AgentIPAddr
                        FoundScheduler = True
                        cSPI.cSPILog.InsertMsg("Agent GUID: " & AgentLogon.AgentGUID & ", Agent Port: " & AgentLogon.AgentPort & ", Agent Access Name: " & AgentLogon.AgentIPAddr)
                        Exit For
                    End If
                Next

                If FoundScheduler = True Then
                    ' Exit Try skips the not-found message and goes straight to Finally, which
                    ' closes the database.
                    Exit Try
                End If

                ' Didn't find the scheduler's AgentLogon record
                cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3704), JobName) & String.Format(SPIMsgManager.SPI_Msg(3361), SchedulerName))

                SchedulerName = "-"
                Temp = ""
            Else

                cSPI.cSPILog.InsertMsg("No sched server provided, choosing first scheduler in list.")

                'Return the first scheduler listed
                If LogonArray.Length > 0 Then
                    ' With no name given, the first filtered row in table order supplies the
                    ' computer, GUID, port and access name.
                    SchedulerName = LogonArray(0).Computer
                    Temp = LogonArray(0).AgentGUID
                    SchedAgentPort = LogonArray(0).AgentPort
                    SchedAgentAccess = LogonArray(0).AgentIPAddr
                Else

                    ' There were no schedulers registered in the AgentLogons file
                    cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3704), JobName) & SPIMsgManager.SPI_Msg(3362))

                    SchedulerName = "-"
                    Temp = ""
                End If

            End If

        Catch ex As Exception

            ' On an exception, Temp is returned as it stood, normally an empty string.
            SPIMsgManager.SPI_AssertErrAttach(ex, "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical)

        Finally
            MSyncStatusD.cAdoNet.CloseDB()
            cSPI.SPI_RoutinePop(hParentRoutine)

        End Try

        Return Temp

    End Function

    '''---------------------------------------------------------------------------
    ''' SPEC:
    ''' SendPingToAgent
    '''
    ''' PURPOSE:
    ''' Send a ping to an agent for purposes of determining status of agent and
    ''' for keeping TCP connection alive.
    '''
    ''' PARAMS:
    ''' AgentGUID - Agent
    '''
    ''' RETURN
    ''' True if ping sent, false if failed
    '''---------------------------------------------------------------------------
    Public Function SendPingToAgent(ByVal AgentGUID As Guid) As Boolean
        Dim hParentRoutine As Integer

        Try

            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.SendPingToAgent")
            g_HaveSharedLocks = True

            ' The function returns the result of ASyncMsgSend. If it throws, the function returns
            ' the default False.
            SendPingToAgent = MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.srqPing, IntPtr.Zero, AgentGUID, Nothing)

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, SPIMsgManager.SPI_Msg(3893), "", MsgBoxStyle.Critical)

        Finally

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(hParentRoutine)

        End Try

    End Function

    'Solely for the use of testing Trace.ExeMsgs
    Public Function StartTrace(ByVal AgentGUID As Guid, ByVal TraceTypes As AgentMsg_TraceTypes, ByVal UseWrapTrace As Boolean) As Boolean

        Dim Trace29_Trace As AgentMsg_Trace
        ' This local starts as IntPtr.Zero, so the Finally check also works when allocation never
        ' happened.
        Dim TempMsgPtr As IntPtr
        Dim TempMsgLength As Integer
        Dim hParentRoutine As Integer

        Try
            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.StartTrace")
            g_HaveSharedLocks = True

            With Trace29_Trace
                .Action = AgentMsg_TraceActions.StartTrace
                .TraceTypes = TraceTypes
                If UseWrapTrace Then
                    ' A wrap size of 1000 is sent when wrapping is requested, and 0 otherwise.
                    .WrapSize = 1000
                Else
                    .WrapSize = 0
                End If
            End With

            TempMsgLength = Marshal.SizeOf(Trace29_Trace)
            TempMsgPtr = cSPI.SPI_MemoryAllocate(TempMsgLength)
            ' fDeleteOld is False because the freshly allocated buffer holds no earlier structure
            ' to release.
            Marshal.StructureToPtr(Trace29_Trace, TempMsgPtr, False)

            MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.srqTrace, TempMsgPtr, AgentGUID, Nothing, , , , , , TempMsgLength)

            ' True means only that the send returned without throwing; the send's own return value
            ' is not checked.
            StartTrace = True

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "Unable to send Start Trace request. ", "", MsgBoxStyle.Critical)

        Finally

            'Free allocated memory
            If TempMsgPtr <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(TempMsgPtr)
                TempMsgPtr = IntPtr.Zero
            End If

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(hParentRoutine)
        End Try

    End Function

    'Solely for the use of testing Trace.ExeMsgs
    Public Function StopTrace(ByVal AgentGUID As Guid) As Boolean

        Dim Trace29_Trace As AgentMsg_Trace
        Dim TempMsgPtr As IntPtr
        Dim TempMsgLength As Integer
        Dim hParentRoutine As Integer

        Try
            hParentRoutine = cSPI.SPI_RoutinePush("StatusCommunication.StopTrace")
            g_HaveSharedLocks = True

            With Trace29_Trace
                .Action = AgentMsg_TraceActions.StopTrace
                ' Stops every trace type. WrapSize keeps its default of zero.
                .TraceTypes = AgentMsg_TraceTypes.fTraceTypesAll
            End With

            TempMsgLength = Marshal.SizeOf(Trace29_Trace)
            TempMsgPtr = cSPI.SPI_MemoryAllocate(TempMsgLength)
            Marshal.StructureToPtr(Trace29_Trace, TempMsgPtr, False)

            ' The structure is written to the log only when logging is active.
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(Trace29_Trace.ToString)
            MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.srqTrace, TempMsgPtr, AgentGUID, Nothing, , , , , , TempMsgLength)

            StopTrace = True

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "Unable to send Stop Trace request. ", "", MsgBoxStyle.Critical)

        Finally

            'Free allocated memory
            If TempMsgPtr <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(TempMsgPtr)
                TempMsgPtr = IntPtr.Zero
            End If

            g_HaveSharedLocks = False
            cSPI.SPI_RoutinePop(hParentRoutine)
        End Try

    End Function
End Class
