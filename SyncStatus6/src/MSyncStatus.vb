Imports System.Runtime.InteropServices
Imports SPIAgentSetLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs

''' <summary>
''' State of the Enterprise Status program and the records it takes in: the scheduler records become rows of
''' AsyncTables.Jobs (on the messages' thread, under LockTables), which UpdateDisplay merges into GridTables,
''' the table the grid shows. Nothing here needs WPF.
''' </summary>
Friend Module MSyncStatus
   Private Const ModuleName As String = "MSyncStatus"

   Public cSyncCommon As SyncCommonLib.SyncCommon
   Public cSyncDBAccess As SyncDBLib.SyncDBAccess
   Public cAdoNet As SPIDBLib.SPIAdoNet
   ''' <summary>
   ''' WithEvents lets the Handles clauses below receive each record and each dropped connection
   ''' from this agent set.
   ''' </summary>
   Public WithEvents cSyncAsyncMsgs As SyncAsyncMsgsLib.SyncAsyncMsgs
   Public ServerSet As QuaroTo.SPIServerSet
   ''' <summary>The servers written to ServersData.xml and read from it at the next start.</summary>
   Public g_StatusServers As New XMLServers
   Public GridTables As New DBGridData
   ''' <summary>
   ''' AsyncTables is written from the messages' thread, so every read or change of its Jobs rows in
   ''' this module happens inside SyncLock LockTables.
   ''' </summary>
   Public AsyncTables As New DBGridData
   ''' <summary>
   ''' The one lock shared by the record handlers here and the merge into GridTables. Hold it for
   ''' any change to AsyncTables, because row removal and DataTable.Merge must not overlap.
   ''' </summary>
   Public LockTables As New Object
   Public GridView As DataView
   ''' <summary>
   ''' StatusCommunication sets this True around each send. StartStatus and StopStatus restore the
   ''' value it had on entry, and the other senders set it back to False.
   ''' </summary>
   Public g_HaveSharedLocks As Boolean

   Public Enum SyncCancelChoices As Integer
      IgnoreRequest = 0
      CancelSkipStep = 2
      CancelSkipJob = 3
   End Enum

   ''' <summary>Results of StrComp.</summary>
   Public Enum StrCmpResults As Integer
      ''' <summary>
      ''' StrComp returns 0 when the strings are equal, and DesignatedScheduler tests for that
      ''' value.
      ''' </summary>
      Match = 0
   End Enum

   ''' <summary>
   ''' The groups are fetched once and kept in a Static. An empty result is fetched again on the
   ''' next read, because Len is 0 both for an empty string and for Nothing.
   ''' </summary>
   Public ReadOnly Property SecurityUserGroups() As String
      Get
         Static strGroups As String
         If Len(strGroups) = 0 Then strGroups = New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon).GetUserGroups()
         Return strGroups
      End Get
   End Property

   ''' <summary>Starts the job log viewer on the job's database: /J"file" for Jet, else /D"db" /I"server".</summary>
   Public Sub ShowJobLog(ByVal JetDBName As String, ByVal SQLDBName As String, ByVal SQLServer As String, ByVal MoreSelect As String)
      ' A non-empty JetDBName selects /J. Otherwise /D and /I are appended, even when the SQL
      ' names are empty.
      If Len(JetDBName) > 0 Then
         MoreSelect &= " /J""" & JetDBName & """"
      Else
         MoreSelect &= " /D""" & SQLDBName & """ /I""" & SQLServer & """"
      End If
      ' The program path is quoted so that a folder containing spaces stays one argument. AppPath
      ' must already end with a separator, because it is joined directly to the file name.
      cSyncCommon.AsyncShell("""" & AppPath & "SyncLog.exe"" " & MoreSelect)
   End Sub

   ''' <summary>
   ''' Every record is passed straight on, and all the table changes it leads to happen under
   ''' LockTables.
   ''' </summary>
   Private Sub cSyncAsyncMsgs_AsyncEventRecord(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal BlkPrefix As AgentMsgBlockPrefix,
                                               ByVal RecPrefix As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
      ProcessSchedulerUpdate(ptrRec, BlkPrefix, RecPrefix, Agent)
   End Sub

   Private Sub cSyncAsyncMsgs_ConnectionDropped(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal IsPreview As Boolean) Handles cSyncAsyncMsgs.ConnectionDropped
      ' A lost scheduler has its idle rows removed. A lost job agent only has its row marked as no
      ' longer running.
      If Agent.agPgmID = cSyncCommon.ProgIdScheduler Then
         SchedulerDropped(Agent)
      Else
         AgentDropped(Agent)
      End If
   End Sub

   ''' <summary>
   ''' Keyed by database GUID and filled from DatabaseInfo records. A later record for the same GUID
   ''' replaces the earlier one, so the last one wins.
   ''' </summary>
   Friend m_DBLocations As New Dictionary(Of Guid, DBLocation)

   ''' <summary>
   ''' Decodes one record according to RecType. JobOpenStatus adds or updates the Jobs row for a
   ''' (DBGUID, ScheduleId) pair and opens a status link to the job's agent. DatabaseInfo records
   ''' where the job's database lives. StatusReady and ResetDisplay are ignored, and any other type
   ''' is only logged. Exceptions are reported and not rethrown.
   ''' </summary>
   Friend Sub ProcessSchedulerUpdate(ByRef DataPtr As IntPtr, ByRef BlkPrefix As AgentMsgBlockPrefix, _
                ByVal RecPrefix As AgentMsgRecordPrefix, ByRef Agent As SPIAgentItem)
      Const RoutineName As String = "ProcessSchedulerUpdate"
      Dim SPINdx As Integer
      Dim JobRow As DBGridData.JobsRow
      Dim AgentMsgSchedule As AgentMsg_Schedule
      ' Only slots 1 to 3 are used: 1 holds the agent access name, 2 the agent name and 3 the
      ' schedule name.
      Dim Items(10) As String
      Dim JobsRowArray() As DBGridData.JobsRow
      Dim DBItem As AgentMsg_DatabaseInfo
      Dim DBLocation As DBLocation
      Dim cStatusCommunication As StatusCommunication = Nothing
      Dim CurrentPtr As IntPtr

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         Select Case RecPrefix.RecType
            Case AgentMsg_RecType.StatusReady
               ' Ignore this record because it is not unique to the schedule.

            Case AgentMsg_RecType.ResetDisplay
               ' The scheduler is restarting so mark everything removed and wait for new information.
               ' There is no DBGuid and no ScheduleId so leave everything alone for now.

            Case AgentMsg_RecType.JobOpenStatus
               ' The fixed structure comes first. Three strings follow it in this order: schedule
               ' name, agent name, agent access name.
               AgentMsgSchedule = CType(Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_Schedule)), AgentMsg_Schedule)
               CurrentPtr = CType(DataPtr.ToInt64 + Marshal.SizeOf(AgentMsgSchedule), IntPtr)

               ' Each Len is a byte count that includes the terminating null, so the character
               ' count is Len \ 2 - 1. For example, Len 12 reads 5 characters, and the pointer
               ' then moves on by 12 bytes, past the null, to the start of the next string.
               Items(3) = Marshal.PtrToStringUni(CurrentPtr, AgentMsgSchedule.LenSchedName \ 2 - 1)
               CurrentPtr = CType(CurrentPtr.ToInt64 + AgentMsgSchedule.LenSchedName, IntPtr)

               Items(2) = Marshal.PtrToStringUni(CurrentPtr, AgentMsgSchedule.LenAgentName \ 2 - 1)
               CurrentPtr = CType(CurrentPtr.ToInt64 + AgentMsgSchedule.LenAgentName, IntPtr)

               Items(1) = Marshal.PtrToStringUni(CurrentPtr, AgentMsgSchedule.LenAgentAccess \ 2 - 1)
               CurrentPtr = CType(CurrentPtr.ToInt64 + AgentMsgSchedule.LenAgentAccess, IntPtr)

               ' Checked first so that the message text is built only when the log is on.
               If cSPI.cSPILog.LogIsActive Then
                  cSPI.cSPILog.InsertMsg(AgentMsgSchedule.ToString & _
                                            "ScheduleName=" & Items(3) & _
                                            ", AgentName=" & Items(2) & _
                                            ", AgentAccessName=" & Items(1), True)
               End If

               ' Update the display grid

               SyncLock LockTables
                  ' Check if row already exists
                  JobRow = Nothing
                  ' A job is identified by its database GUID together with its schedule id, so a
                  ' later JobOpenStatus for the same pair updates the existing row instead of
                  ' adding another. Select without a row-state argument returns current rows only,
                  ' so a row already marked Deleted is not found here.
                  JobsRowArray = CType(AsyncTables.Jobs.Select("DBGUID='" & AgentMsgSchedule.DBGuid.ToString & _
                                        "' and ScheduleId=" & AgentMsgSchedule.ScheduleId), DBGridData.JobsRow())

                  ' When more than one row matches, only the first is used.
                  If JobsRowArray.Length > 0 Then
                     ' Reopen an existing closed job until it is closed again.
                     ' Do this because even if the related job is running you get a JobOpen for each schedule associated with that relation.
                     JobRow = JobsRowArray(0)
                  End If

                  ' A new row starts from InitializeJobsRow and then takes the last run's totals.
                  ' This matters when the status is B or M, because the later block that copies
                  ' the same totals is skipped in that case.
                  If JobRow Is Nothing Then
                     ' Not found so add it
                     JobRow = AsyncTables.Jobs.NewJobsRow
                     InitializeJobsRow(JobRow)

                     ' Initialize the data from the History table
                     With JobRow
                        .BytesCopied = AgentMsgSchedule.LastBytesCopied
                        .Duration = TimeSpan.FromSeconds(AgentMsgSchedule.LastDuration)
                        .ItemsAdded = AgentMsgSchedule.LastItemsAdded
                        .ItemsAltered = AgentMsgSchedule.LastItemsAltered
                        .ItemsDeleted = AgentMsgSchedule.LastItemsDeleted
                        .ItemsReplaced = AgentMsgSchedule.LastItemsReplaced
                        .ItemsScanned = AgentMsgSchedule.LastItemsScanned
                        .NumErrors = AgentMsgSchedule.LastNumErrors
                        .NumExceptions = AgentMsgSchedule.LastNumExceptions
                     End With
                  End If

                  ' These fields are refreshed on every JobOpenStatus, for new and existing rows
                  ' alike.
                  With JobRow
                     ' Initialize the data that remains the same between schedule "name" / id entries
                     .AgentGUID = AgentMsgSchedule.AgentGUID
                     .AgentPort = AgentMsgSchedule.AgentPort
                     .AgentName = Items(2)
                     .AgentAccessName = Items(1)
                     .DBGUID = AgentMsgSchedule.DBGuid
                     .ExecId = AgentMsgSchedule.LastExecId
                     .JobStatus = CStr(AgentMsgSchedule.Status)
                     ' Only subscriber schedules become Schedule rows; every other schedule type
                     ' is shown as a Monitor.
                     If AgentMsgSchedule.SchedType = ScheduleTypes.SchedSubscriber Then
                        .JobType = SyncObjectTypes.SyncObjectSchedule
                     Else
                        .JobType = SyncObjectTypes.SyncObjectMonitor
                     End If
                     .JobIconType = FindJobIconType(.JobType, .JobStatus)
                     ' Times arrive as seconds counted from a fixed base date; for example,
                     ' LastCompleted 3600 gives one hour after that base. The finish and start
                     ' times are converted to local time, but NextStartTime is not.
                     .LastFinished = New DateTime(2004, 1, 1).AddSeconds(AgentMsgSchedule.LastCompleted).ToLocalTime
                     .LastStarted = New DateTime(2004, 1, 1).AddSeconds(AgentMsgSchedule.LastStarted).ToLocalTime
                     .NextStartTime = New DateTime(2004, 1, 1).AddSeconds(AgentMsgSchedule.NextExecution)
                     .ScheduleId = AgentMsgSchedule.ScheduleId
                     .ScheduleName = Items(3)
                     .SchedulerAccessName = Agent.AgentAccessName
                     .SchedulerGuid = Agent.AgentConnect.AgentId.TargetGUID
                     .SchedulerName = Agent.AgentName
                     .SchedulerPort = Agent.AgentConnect.AgentPort
                     .SecGranted = CInt(AgentMsgSchedule.SecGranted)
                     ' With status B (shown as Running) or M, the live counters, step counters and
                     ' status lines are left alone. Any other status resets the row to the last
                     ' run's totals and clears the per-step values, the relation and the messages.
                     If AgentMsgSchedule.Status <> "B"c AndAlso _
                                 AgentMsgSchedule.Status <> "M"c Then
                        .BytesCopied = AgentMsgSchedule.LastBytesCopied
                        .BytesCopiedStep = 0L
                        .Duration = TimeSpan.FromSeconds(AgentMsgSchedule.LastDuration)
                        .ErrorMessage = ""
                        .ItemsAdded = AgentMsgSchedule.LastItemsAdded
                        .ItemsAddedStep = 0
                        .ItemsAltered = AgentMsgSchedule.LastItemsAltered
                        .ItemsAlteredStep = 0
                        .ItemsDeleted = AgentMsgSchedule.LastItemsDeleted
                        .ItemsDeletedStep = 0
                        .ItemsReplaced = AgentMsgSchedule.LastItemsReplaced
                        .ItemsReplacedStep = 0
                        .ItemsScanned = AgentMsgSchedule.LastItemsScanned
                        .ItemsScannedStep = 0
                        .NumErrors = AgentMsgSchedule.LastNumErrors
                        .NumErrorsStep = 0
                        .NumExceptions = AgentMsgSchedule.LastNumExceptions
                        .NumExceptionsStep = 0
                        .NumJrnlEvents = 0L
                        .NumLocks = 0
                        .RelationId = 0
                        .RelationName = ""
                        .StatusLine1 = ""
                        .StatusLine2 = ""
                     End If

                     ' A row from NewJobsRow stays Detached until it is added, so only new rows
                     ' are added here; existing rows are already in the table.
                     If .RowState = DataRowState.Detached Then
                        AsyncTables.Jobs.AddJobsRow(JobRow)
                     End If

                     ' A status link is tried only for a row that has an agent GUID and no error.
                     ' A failed StartStatus leaves a message on the row. While the status stays B
                     ' or M, ErrorMessage is not cleared, so later records do not try again. This
                     ' call runs while LockTables is held.
                     If .AgentGUID <> Guid.Empty AndAlso _
                                 Len(.ErrorMessage) = 0 Then
                        ' A single StatusCommunication is created for this call, and only when a
                        ' link is needed.
                        If cStatusCommunication Is Nothing Then
                           cStatusCommunication = New StatusCommunication
                        End If
                        If Not cStatusCommunication.StartStatus(Items(2), 0, .AgentGUID, .AgentPort, _
                                                                Items(1)) Then
                           .ErrorMessage = "Unable to communicate with job. "
                        End If
                     End If

                  End With
               End SyncLock

            ' Three strings follow the structure, sized as in JobOpenStatus: the Jet path, the SQL
            ' server and the SQL database name.
            Case AgentMsg_RecType.DatabaseInfo
               ' Store DBGuid and DB locations in DBLocation dictionary for creating MDB and SQM Database links
               DBLocation = New DBLocation
               DBItem = CType(Marshal.PtrToStructure(DataPtr, GetType(AgentMsg_DatabaseInfo)), AgentMsg_DatabaseInfo)
               CurrentPtr = CType(DataPtr.ToInt64 + Marshal.SizeOf(DBItem), IntPtr)

               ' The setter keeps the raw path. The getter returns it only when it ends in .mdb,
               ' so the log line below shows an empty Jet path for any other name.
               DBLocation.JetPath = Marshal.PtrToStringUni(CurrentPtr, DBItem.JetPathLen \ 2 - 1)
               CurrentPtr = CType(CurrentPtr.ToInt64 + DBItem.JetPathLen, IntPtr)

               DBLocation.SQLServer = Marshal.PtrToStringUni(CurrentPtr, DBItem.SQLServerLen \ 2 - 1)
               CurrentPtr = CType(CurrentPtr.ToInt64 + DBItem.SQLServerLen, IntPtr)

               ' The pointer is not advanced after this last string because nothing more is read.
               DBLocation.SQLDBName = Marshal.PtrToStringUni(CurrentPtr, DBItem.SQLDBNameLen \ 2 - 1)

               If cSPI.cSPILog.LogIsActive Then
                  cSPI.cSPILog.InsertMsg(DBItem.ToString & _
                                         vbCrLf & "JetDBName=" & DBLocation.JetPath & _
                                         ", SQLDBName=" & DBLocation.SQLDBName & _
                                         ", SQLDBServer=" & DBLocation.SQLServer, True)
               End If

               ' A repeated DatabaseInfo for the same GUID replaces the stored location instead of
               ' adding a duplicate key.
               If m_DBLocations.ContainsKey(DBItem.DBGuid) Then
                  m_DBLocations(DBItem.DBGuid) = DBLocation
               Else
                  m_DBLocations.Add(DBItem.DBGuid, DBLocation)
               End If

            ' Unknown record types are logged and dropped. This log call does not check
            ' LogIsActive, unlike the ones above.
            Case Else
               cSPI.cSPILog.InsertMsg("Unexpected Asynchronous Record received and ignored. " & _
                        "MsgApp=" & CStr(BlkPrefix.MsgApp) & ", RecType=" & CStr(RecPrefix.RecType), True)
         End Select

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Gives every column a value so that a new row holds no nulls before it is added. The defaults
   ''' describe a waiting (W) relation with empty names and GUIDs and all counters at zero.
   ''' </summary>
   Friend Sub InitializeJobsRow(ByVal JobsRow As DBGridData.JobsRow)
      '----------------------------------------------------------------------------------------------------
      ' PURPOSE: Initialize all fields in a jobs row to the expected initial state.
      '----------------------------------------------------------------------------------------------------
      With JobsRow
         .AgentAccessName = ""
         .AgentGUID = Guid.Empty
         .AgentName = ""
         .AgentPort = 0
         .BytesCopied = 0L
         .BytesCopiedStep = 0L
         .DBGUID = Guid.Empty
         .Duration = TimeSpan.FromSeconds(0.0)
         .ErrorMessage = ""
         .ExecId = 0
         .ItemsAdded = 0
         .ItemsAddedStep = 0
         .ItemsAltered = 0
         .ItemsAlteredStep = 0
         .ItemsDeleted = 0
         .ItemsDeletedStep = 0
         .ItemsReplaced = 0
         .ItemsReplacedStep = 0
         .ItemsScanned = 0
         .ItemsScannedStep = 0
         ' All three times get the same fixed placeholder, so an unset time is a known constant
         ' and not null.
         .LastFinished = New Date(1900, 1, 1)
         .LastStarted = New Date(1900, 1, 1)
         .NextStartTime = New Date(1900, 1, 1)
         .NumErrors = 0
         .NumErrorsStep = 0
         .NumExceptions = 0
         .NumExceptionsStep = 0
         .NumJrnlEvents = 0L
         .NumLocks = 0
         .NumSteps = 0
         .RelationId = 0
         .RelationName = ""
         .ScheduleId = 0
         .ScheduleName = ""
         .SchedulerAccessName = ""
         .SchedulerGuid = Guid.Empty
         .SchedulerName = ""
         .SchedulerPort = 0
         .SecGranted = 0
         .StatusLine1 = ""
         .StatusLine2 = ""
         .StepNum = 0
         .JobType = SyncObjectTypes.SyncObjectRelation
         .JobStatus = "W"
         ' Computed last so that it sees the JobType and JobStatus set just above. With these
         ' defaults the result is Relation Finished.
         .JobIconType = FindJobIconType(JobsRow.JobType, JobsRow.JobStatus)
      End With

   End Sub

   ''' <summary>
   ''' Maps a type and status to an icon key. For example, Schedule with H gives Schedule Held,
   ''' Relation with any status but B gives Relation Finished, and an unlisted JobType gives
   ''' Unknown. Monitor with M and Monitor with any other unlisted status both give Monitor Waiting.
   ''' </summary>
   Private Function FindJobIconType(ByVal JobType As Integer, ByVal JobStatus As String) As String
      '----------------------------------------------------------------------------------------------------
      ' PURPOSE: Return a text string indication the type of icon to display for each job.
      '----------------------------------------------------------------------------------------------------
      If JobType = SyncObjectTypes.SyncObjectSchedule Then
         If JobStatus = "B" Then
            Return "Schedule Running"
         ElseIf JobStatus = "H" Then
            Return "Schedule Held"
         ElseIf JobStatus = "D" Then
            Return "Schedule Finished"
         Else
            Return "Schedule Waiting"
         End If
      ElseIf JobType = SyncObjectTypes.SyncObjectRelation Then
         If JobStatus = "B" Then
            Return "Relation Running"
         Else
            Return "Relation Finished"
         End If
      ElseIf JobType = SyncObjectTypes.SyncObjectMonitor Then
         If JobStatus = "B" Then
            Return "Monitor Running"
         ElseIf JobStatus = "H" Then
            Return "Monitor Held"
         ElseIf JobStatus = "M" Then
            Return "Monitor Waiting"
         Else
            Return "Monitor Waiting"
         End If
      Else
         Return "Unknown"
      End If
   End Function

   ''' <summary>
   ''' Finds the first current row whose AgentGUID belongs to the dropped agent and detaches it from
   ''' that agent. The GUID is cleared, a B status goes back to W, and LastFinished becomes now.
   ''' Only that first row changes, and if nothing matches, nothing changes.
   ''' </summary>
   Friend Sub AgentDropped(ByVal Agent As SPIAgentItem)
      Const RoutineName As String = "AgentDropped"
      Dim SPINdx As Integer
      Dim JobRow As DBGridData.JobsRow = Nothing
      Dim CheckedRow As DBGridData.JobsRow

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         SyncLock LockTables
            For Each CheckedRow In AsyncTables.Jobs
               ' Deleted rows are skipped because reading their current field values would throw
               ' DeletedRowInaccessibleException.
               If CheckedRow.RowState <> DataRowState.Deleted Then
                  If CheckedRow.AgentGUID = Agent.AgentConnect.AgentId.TargetGUID Then
                     JobRow = CheckedRow
                     Exit For
                  End If
               End If
            Next
            If JobRow IsNot Nothing Then
               ' With its AgentGUID empty, this row can later be picked by SchedulerDropped, whose
               ' filter requires an empty AgentGUID.
               JobRow.AgentGUID = Guid.Empty
               If JobRow.JobStatus = "B" Then
                  JobRow.JobStatus = "W"
                  JobRow.JobIconType = FindJobIconType(JobRow.JobType, JobRow.JobStatus)
               End If
               ' Now() is local time, matching the LastFinished values set from records.
               JobRow.LastFinished = Now()
            End If
         End SyncLock

      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try

   End Sub

   ''' <summary>
   ''' Deletes every row of the dropped scheduler that has no job agent and whose status is neither
   ''' B nor M. Rows still tied to an agent, or in B or M, stay.
   ''' </summary>
   Friend Sub SchedulerDropped(ByVal Agent As SPIAgentItem)
      Const RoutineName As String = "SchedulerDropped"
      Dim SPINdx As Integer

      Try
         SPINdx = cSPI.SPI_RoutinePush(ModuleName & "." & RoutineName)

         ' Sync-Lock: .Rows.Remove and DataTable.Merge() cannot run at the same time
         SyncLock LockTables
            Dim DataRows() As DataRow
            Dim JobRow As DBGridData.JobsRow
            ' Select returns its own array of rows, so deleting rows in the loop below does not
            ' disturb the iteration.
            DataRows = AsyncTables.Jobs.Select("SchedulerGuid='" & _
                  Agent.AgentConnect.AgentId.TargetGUID.ToString _
                  & "' and AgentGUID='" & _
                  Guid.Empty.ToString _
                  & "' and JobStatus<>'B' and JobStatus<>'M'")

            For Each dRow As DataRow In DataRows
               JobRow = CType(dRow, DBGridData.JobsRow)
               ' Delete marks a row Deleted, or removes it at once if it was added and never
               ' accepted.
               JobRow.Delete()
            Next
         End SyncLock
      Catch ex As Exception
         SPI_AssertNotify(ex, , , MsgBoxStyle.Critical)
      Finally
         cSPI.SPI_RoutinePop(SPINdx)
      End Try
   End Sub

   ''' <summary>
   ''' Where one job database lives: either a Jet file path, or a SQL server and database name.
   ''' </summary>
   Friend Class DBLocation
      ' Storage for each DB location that we are available to open the job log for.
      Private m_JetPath As String
      Public SQLServer As String
      Public SQLDBName As String

      Public Property JetPath As String
         Get
            ' Returns the path only when it ends in .mdb, compared without case; any other name
            ' reads as empty. The setter must run before the first read, because ToLower on
            ' Nothing throws.
            If m_JetPath.ToLower.EndsWith(".mdb") Then
               Return m_JetPath
            End If
            Return ""
         End Get
         Set(value As String)
            m_JetPath = value
         End Set
      End Property
   End Class
End Module
