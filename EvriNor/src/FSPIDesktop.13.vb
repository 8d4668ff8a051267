Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports SPICommonLib.SPICommon
Imports SyncCommonLib.SyncCommon
Imports SPIDBLib.SPIDB
Imports SPIAgentSetLib.SPIAgentSet
Imports QuaroTo.SPIServerSet
Imports SyncDBLib.SyncDB
Imports SyncOptionsLib.SyncOptions
Imports SyncLicenseLib.SyncLicense
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncObjSecurityLib.SyncObjSecurity
Imports Infragistics.Win.UltraWinTree
Imports ObteLix
Imports SyncUtilLib.SyncUtil
Imports System.Threading
Imports System.Runtime.InteropServices
Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form

#Region "Refresh after Tasks, Schedulers, and Directories are changed"

    ' Use a queue to store a list of pending PropertyChange messages

    Private Function NodeToSchedulerWanted(ByVal Node As UltraTreeNode, Optional ByRef OnlyServer As Boolean = False) As String
        ' Returns the scheduler server name stored on the schedule row for a schedule or agent
        ' node, or an empty string for any other node type or on any error. OnlyServer reports
        ' whether only that server may run it: it is set only when a server name is found or the
        ' name is blank, and otherwise keeps the caller's value.
        Dim DBTag As TreeViewTag
        Dim DBScheduleRow As SyncDBLib.DBTables.SchedulesRow
        Dim Data As String = ""

        Try
            ' A Nothing node or a tag that cannot convert to TreeViewTag throws here, and the
            ' catch below leaves Data empty.
            DBTag = Node.Tag
            ' Node types other than schedule and agent skip the lookup, so Data stays "" and
            ' OnlyServer is not touched.
            Select Case DBTag.PropPageType
                Case PropertyPageTypes.ptSchedule, PropertyPageTypes.ptAgent
                    '   For schedules and agents, need to find what scheduler the schedule is running on
                    DBScheduleRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(DBTag.ScheduleId)
                    ' If FindByScheduleId finds no row, this access throws, and the catch returns
                    ' "" with OnlyServer unchanged.
                    Data = DBScheduleRow.SchedServer
                    ' Len is used as a Boolean here, so any non-zero length counts as True.
                    If Len(Data) Then
                        ' OnlyServer is True only when bit 64 of Flags is clear. For example,
                        ' Flags = 65 gives 65 And 64 = 64, so OnlyServer is False. Flags = 1 gives
                        ' 0, so OnlyServer is True.
                        OnlyServer = ((DBScheduleRow.Flags And 64) = 0)
                    Else
                        OnlyServer = False
                    End If
            End Select
        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try

        ' Data is still "" if the node type did not match or if anything in the Try threw.
        NodeToSchedulerWanted = Data
    End Function
    ''' <summary>
    ''' Decodes one asynchronous record at ptrRec, choosing the layout by RecPrefix.RecType.
    ''' Connect, property-change and job-change records carry a DBGuid that is compared with the
    ''' local database GUID. On a match the agent is marked verified; otherwise a disconnect is
    ''' sent. Property changes are not applied here; they are queued for later processing. Agent is
    ''' passed ByVal, so setting it to Nothing below clears only this routine's reference.
    ''' </summary>
    Friend Sub ProcessStatusUpdate(ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal ptrRec As System.IntPtr)

        Dim DebugRoutineId As Integer
        Dim AgentConnect As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Connect
        Dim AgentPropertyChange As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_PropertyChange
        Dim AgentJobChange As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_JobChange
        Dim UserId As String
        Dim FileName As String

        Try
            ' The routine id pushed here is popped after the Try block. Because the catch swallows
            ' exceptions, the pop runs on every path.
            DebugRoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.ProcessStatusUpdate", DebugRoutineLevelNumGlobal)
            Select Case RecPrefix.RecType
                Case AgentMsg_RecType.amRecStatusUpdateFile
                    ' NOP at this time

                Case AgentMsg_RecType.amRecConnect
                    ' Connect records from the status program are skipped entirely, so
                    ' DBGUIDVerified is not set for that sender here.
                    If BlkPrefix.MsgApp <> cSyncCommon.ProgIdStatus Then
                        ' The fixed-size structure is followed in the same buffer by the user id
                        ' as UTF-16 text.
                        AgentConnect = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_Connect)), AgentMsg_Connect)
                        ' LenUserId is a byte count that includes a terminating null. Halving it
                        ' gives characters, and subtracting 1 drops the null. For example, "abc"
                        ' has LenUserId = 8, and 8 \ 2 - 1 = 3 characters are read.
                        UserId = Runtime.InteropServices.Marshal.PtrToStringUni((ptrRec.ToInt64 + Runtime.InteropServices.Marshal.SizeOf(AgentConnect)), AgentConnect.LenUserId \ 2 - 1)

                        If cSPI.cSPILog.LogIsActive Then
                            cSPI.cSPILog.InsertMsg(AgentConnect.ToString _
                                                   & ", " & "User=" & UserId, True, True)
                        End If
                        ' Now make sure the DBGUIDs match the task manager's
                        If AgentConnect.DBGuid.ToString("B") = cSyncCommon.GetDatabaseGUID() Then
                            ' Only a record whose GUID, formatted with braces ("B"), matches
                            ' GetDatabaseGUID marks the agent as verified.
                            Agent.DBGUIDVerified = True
                        Else
                            ' This is the wrong database. Agent is NOT for scheduler to take responsibility for. Disconnect from Agent!
                            cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID)
                            ' Only the local parameter is cleared; the caller's agent object is
                            ' unaffected.
                            Agent = Nothing
                        End If
                    End If

                Case AgentMsg_RecType.amRecPropertyChange
                    ' This uses the same layout that SendChangeRec builds: the structure followed
                    ' by the object name, with LenObjName holding its byte length including the
                    ' null.
                    AgentPropertyChange = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_PropertyChange)), AgentMsg_PropertyChange)
                    FileName = Runtime.InteropServices.Marshal.PtrToStringUni((ptrRec.ToInt64 + Runtime.InteropServices.Marshal.SizeOf(AgentPropertyChange)), AgentPropertyChange.LenObjName \ 2 - 1)

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(AgentPropertyChange.ToString _
                                               & vbNewLine _
                                               & "NewObjName=" & FileName, True, True)
                    End If
                    ' Now make sure the DBGUIDs match the our schedulers and Desktop's
                    If AgentPropertyChange.DBGuid.ToString("B") = cSyncCommon.GetDatabaseGUID() Then
                        Agent.DBGUIDVerified = True
                        ' Both queues are filled inside one lock so that entries stay paired by
                        ' position. The Nth change record belongs to the Nth name, and any reader
                        ' must dequeue them together under the same lock.
                        SyncLock (m_QueueLock)
                            m_PendingObjChanges.Enqueue(AgentPropertyChange)
                            m_PendingNameChanges.Enqueue(FileName)
                        End SyncLock

                    Else
                        ' This is the wrong database. Agent is NOT for scheduler to take responsibility for. Disconnect from Agent!
                        cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID)
                        Agent = Nothing
                    End If

                Case AgentMsg_RecType.amRecJobChange

                    ' Validate the DBGUIDs here.   They need to match our schedulers or the desktop's
                    AgentJobChange = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_JobChange)), AgentMsg_JobChange)
                    ' The job-change record has no trailing string, so only the structure is
                    ' logged.
                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(AgentJobChange.ToString, True, True)
                    End If
                    ' Now make sure the DBGUIDs match the our schedulers and Desktop's
                    If AgentJobChange.DBGuid.ToString("B") = cSyncCommon.GetDatabaseGUID() Then
                        ' After verification, the routine blocks until the record's DBToken is
                        ' reached, via WaitForToken.
                        Agent.DBGUIDVerified = True
                        ' Warning: processing this immediately while the agent is waiting for a reply 
                        ' can cause things to hang
                        cSyncCommon.WaitForToken(AgentJobChange.DBToken)
                    Else
                        ' This is the wrong database. Agent is NOT for scheduler to take responsibility for. Disconnect from Agent!
                        cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID)
                        Agent = Nothing
                    End If

                ' Trace and rescan status records are accepted silently, so they do not reach the
                ' "unexpected" log below.
                Case AgentMsg_RecType.amRecTraceStatus, AgentMsg_RecType.amRecReScanStatus
                    ' Do nothing

                Case Else
                    ' Unknown record types are only logged; no exception is raised and no reply is
                    ' sent.
                    cSPI.cSPILog.InsertMsg("Unexpected Asynchronous Record received and ignored. ", True, True)
            End Select

        Catch ex As Exception
            AssertDebugNotify(ex)
        End Try

        ' This pops the id pushed at the start. If the push itself threw, DebugRoutineId is still
        ' 0 when popped.
        cSPI.SPI_RoutinePop(DebugRoutineId)
    End Sub

    ''' <summary>
    ''' Sends a rescan request for one relation to the agent running ExecId. It returns True only
    ''' when ASyncMsgSend reports success, and False when no agent is found or an exception occurs.
    ''' </summary>
    Public Function SendRecReScan(ByVal ExecId As Integer, ByVal RelationId As Integer) As Boolean
        Dim DebugRoutineId As Integer
        Dim ptrRec As IntPtr
        Dim RecReScan As AgentMsg_ReScanFiles
        Dim AgentGuid As Guid
        Dim RecLen As Integer
        Dim MsgSent As Boolean

        Try
            DebugRoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.SendRecReScan", DebugRoutineLevelNumGlobal)

            ' A first lookup miss triggers one refresh of the active-agent list from the database
            ' before a second try; a second miss gives up.
            AgentGuid = cSyncAsyncMsgs.AgentGuidFromExecId(ExecId)
            If AgentGuid = System.Guid.Empty Then
                cSyncAsyncMsgs.FindActiveAgentsInDB()
                AgentGuid = cSyncAsyncMsgs.AgentGuidFromExecId(ExecId)
                If AgentGuid = System.Guid.Empty Then
                    cSPI.cSPILog.InsertMsg("Unable to find agent by ExecId. ", True, True)
                    ' Exit Try jumps to Finally. ptrRec is still IntPtr.Zero there, so nothing is
                    ' freed.
                    Exit Try
                End If
            End If

            With RecReScan
                ' The rescan record carries no flags; only the RelationId identifies what to
                ' rescan.
                .Flags = 0
                .RelationId = RelationId
            End With

            ' The record is fixed-size with no trailing string, so the buffer length is just the
            ' marshaled structure size.
            RecLen = Marshal.SizeOf(RecReScan)
            ptrRec = cSPI.SPI_MemoryAllocate(RecLen)
            ' The third argument is False because the buffer is newly allocated and holds no
            ' earlier structure to release.
            Marshal.StructureToPtr(RecReScan, ptrRec, False)
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(RecReScan.ToString, True, True)
            End If


            ' The buffer is freed in Finally right after this call returns, whether or not the
            ' send succeeded.
            MsgSent = cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.amRecReScanFiles, ptrRec, AgentGuid, Nothing, 0, "", 0, 0, "", RecLen)

        Catch ex As Exception
            ' Errors are reported with message 3843 in an informational style, and MsgSent stays
            ' False.
            AssertDebugNotify(ex, SPI_Msg(3843), MsgBoxStyle.Information)
        Finally
            ' This check covers exits that happen before allocation, such as an unknown agent or
            ' an exception in the lookup.
            If ptrRec <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(ptrRec)
                ptrRec = IntPtr.Zero
            End If
            cSPI.SPI_RoutinePop(DebugRoutineId)
        End Try

        ' The result is False unless the send line completed and returned True.
        SendRecReScan = MsgSent
    End Function

    ''' <summary>
    ''' Follows the same lookup, allocate, send and free sequence as SendRecReScan, but the caller
    ''' supplies the trace record. The record is copied into the buffer with
    ''' CopyMemoryAgentMsgRecordTrace instead of Marshal.StructureToPtr.
    ''' </summary>
    Public Function SendRecTrace(ByVal ExecId As Integer, ByVal TraceRec As AgentMsg_Trace) As Boolean
        Dim DebugRoutineId As Integer
        Dim ptrRec As IntPtr
        Dim AgentGuid As Guid
        Dim RecLen As Integer
        Dim MsgSent As Boolean

        Try
            DebugRoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.SendRecTrace", DebugRoutineLevelNumGlobal)

            AgentGuid = cSyncAsyncMsgs.AgentGuidFromExecId(ExecId)
            If AgentGuid = System.Guid.Empty Then
                cSyncAsyncMsgs.FindActiveAgentsInDB()
                AgentGuid = cSyncAsyncMsgs.AgentGuidFromExecId(ExecId)
                If AgentGuid = System.Guid.Empty Then
                    cSPI.cSPILog.InsertMsg("Unable to find agent by ExecId. ", True, True)
                    Exit Try
                End If
            End If

            RecLen = Marshal.SizeOf(TraceRec)
            ptrRec = cSPI.SPI_MemoryAllocate(RecLen)
            ' The copy length equals the allocation size, so the whole buffer is filled by the
            ' record.
            CopyMemoryAgentMsgRecordTrace(ptrRec, TraceRec, Marshal.SizeOf(TraceRec))
            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(TraceRec.ToString, True, True)
            End If

            MsgSent = cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.amRecTrace, ptrRec, AgentGuid, Nothing, 0, "", 0, 0, "", RecLen)
        Catch ex As Exception
            AssertDebugNotify(ex, SPI_Msg(3843), MsgBoxStyle.Information)
        Finally
            If ptrRec <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(ptrRec)
                ptrRec = IntPtr.Zero
            End If
            cSPI.SPI_RoutinePop(DebugRoutineId)
        End Try

        ' MsgSent is False when no agent matches ExecId or when any step throws.
        Return MsgSent
    End Function
    ''' <summary>
    ''' Sends a disconnect to every attached agent in AgentSet except the local one. Empty slots and
    ''' detached agents are skipped. A missing AgentSet, or one with Count = 0, sends nothing.
    ''' </summary>
    Private Sub DisconnectFromAllAgents()
        Dim DebugRoutineId As Integer

        Try
            Dim Agent As SPIAgentSetLib.SPIAgentItem
            Dim Item As Integer

            DebugRoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.DisconnectFromAllAgents", DebugRoutineLevelNumGlobal)

            ' Exit Try still runs Finally, so the debug routine id is popped.
            If AgentSet Is Nothing Then Exit Try
            For Item = 0 To AgentSet.Count - 1
                Agent = AgentSet(Item)
                If Agent IsNot Nothing Then
                    If Agent.Attached Then
                        ' This is a reference comparison: only the exact LocalAgent instance is
                        ' excluded.
                        If Agent IsNot AgentSet.LocalAgent Then
                            cSyncAsyncMsgs.SendDisconnect(Agent.AgentConnect.AgentId.TargetGUID)
                        End If
                    End If
                End If
            Next Item

        Catch ex As Exception
            ' Unlike the other routines here, errors go through SPI_AssertNotify, and the loop
            ' stops at the first exception.
            SPI_AssertNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(DebugRoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Broadcasts a property-change record to the scheduler and desktop programs by program id
    ''' rather than to one agent GUID. The record is stamped with a fresh database token and
    ''' followed by the UTF-16 object name.
    ''' </summary>
    Private Sub SendChangeRec(ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String)
        Dim ptrRec As IntPtr
        Dim ptrNewObjName As IntPtr
        Dim DebugRoutineId As Integer
        Dim MsgLen As Integer

        Try
            DebugRoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.SendChangeRec", DebugRoutineLevelNumGlobal)

            ' The active-agent list is refreshed from the database before broadcasting.
            cSyncAsyncMsgs.FindActiveAgentsInDB()

            ' Tell Synchronization manager to not rescan the ObjName that we are changing
            ' Note: This is done in sync misynchronizelib in scheduler

            ' Tell synchronization manager what token we used to update the info
            ' try adding dbtoken at the time of status update because 
            'the agent takes awhile to get the status update and if we rescan, we end up resaning file when we shouldn't

            ' Notify surestatus of database tasks changing
            ObjChanges.DBToken = cAdoNet.ControlNumIncrement("Token")
            ' spNoUpdates is OR-ed in, so all flags set by the caller are kept.
            ObjChanges.Flags = ObjChanges.Flags Or SyncPropFlags.spNoUpdates
            ' This is the UTF-16 byte length including the terminating null. For example, "Job1"
            ' gives (4 + 1) * 2 = 10, which matches the \ 2 - 1 decoding in ProcessStatusUpdate.
            ObjChanges.LenObjName = (Len(NewObjName) + 1) * 2
            ' For the example above, the message is the structure size plus 10 bytes.
            MsgLen = Marshal.SizeOf(ObjChanges) + ObjChanges.LenObjName
            ptrRec = cSPI.SPI_MemoryAllocate(MsgLen)
            CopyMemoryAgentMsg_PropertyChange(ptrRec, ObjChanges, Marshal.SizeOf(ObjChanges))
            ' The name starts immediately after the structure bytes. With Option Strict Off, the
            ' Long address converts implicitly to IntPtr.
            ptrNewObjName = ptrRec.ToInt64 + Marshal.SizeOf(ObjChanges)
            ' Exactly LenObjName bytes are copied, which includes room for the null.
            CopyMemoryString(ptrNewObjName, NewObjName, ObjChanges.LenObjName)

            If cSPI.cSPILog.LogIsActive Then
                cSPI.cSPILog.InsertMsg(ObjChanges.ToString _
                                        & vbNewLine _
                                        & "NewObjName=" & NewObjName, True, True)
            End If

            ' Always send to EvriNor Service
            cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.amRecPropertyChange, ptrRec, Guid.Empty, Nothing, cSyncCommon.ProgIdScheduler, "", 0, 0, "", MsgLen)
            ' Always send to EvriNor Desktop
            cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.amRecPropertyChange, ptrRec, Guid.Empty, Nothing, cSyncCommon.ProgIdDesktop, "", 0, 0, "", MsgLen)


        Catch ex As Exception
            ' If the token increment or the allocation throws, nothing is sent. Finally frees only
            ' a buffer that was actually allocated.
            AssertDebugNotify(ex)
        Finally
            ' One buffer serves both sends and is freed once, after the second send.
            If ptrRec <> IntPtr.Zero Then cSPI.SPI_MemoryFree(ptrRec)
            cSPI.SPI_RoutinePop(DebugRoutineId)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a property change made in this desktop. It builds a tag describing the object and
    ''' refreshes or patches the tree depending on the flags. It may then offer a preview or test
    ''' run, or make sure a scheduler is available for an enable request, and finally broadcasts the
    ''' change through SendChangeRec. Every Exit Try below skips that broadcast: the run-now
    ''' branches, spEnable, and the unknown-scheduler message.
    ''' </summary>
    Public Sub PropertyUpdated(ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String, ByVal SysPropPageType As PropertyPageTypes, ByVal FolderId As Integer, ByVal ScheduleId As Integer)
        Dim ThisTreeViewTag As TreeViewTag
        Dim DebugRoutineId As Integer
        Dim RunNowSelect As FPreviewRestore
        Dim PromptRes As Integer
        Dim ChangeNode As UltraTreeNode

        Try
            DebugRoutineId = cSPI.SPI_RoutinePush("FSPIDesktop.PropertyUpdated", DebugRoutineLevelNumGlobal)
            ' This length is set here as well as in SendChangeRec, from the same NewObjName, so
            ' both agree.
            ObjChanges.LenObjName = (Len(NewObjName) + 1) * 2

            ' The tag is used to reselect the object after a tree rebuild, and its DesktopFolderId
            ' is used to match plain folder renames.
            ThisTreeViewTag = New TreeViewTag
            With ThisTreeViewTag
                .DesktopFolderId = FolderId
                .Name = NewObjName
                .PropPageType = ObjChanges.PropertyType
                .PropFlags = ObjChanges.Flags
                .PropTab = LastPropGroup
                .RelationId = ObjChanges.RelationId
                .RuleNumber = ObjChanges.RuleNumber
                .ScheduleId = ScheduleId
                .SysPropPageType = SysPropPageType
                ' With Option Strict Off, a non-zero And result counts as True, as in all the flag
                ' tests below. A deleted project gets ScheduleId 0 and a folder page type, so
                ' reselection targets its containing folder.
                If (ObjChanges.Flags And SyncPropFlags.spDeletedFile) Then
                    If .PropPageType = PropertyPageTypes.ptProject Then
                        .ScheduleId = 0
                        .SysPropPageType = PropertyPageTypes.ptFolder
                    End If
                End If
            End With

            'Before adding the new record into the table, check if the create new object was cancel
            If ObjChanges.Flags And SyncPropFlags.spNewFile Then
                ' For a new object, the active node moves to the next sibling, or to the parent if
                ' there is none, before the tree is refreshed.
                ChangeNode = TreeView.ActiveNode.GetSibling(NodePosition.Next)
                If ChangeNode Is Nothing Then
                    'If there are no siblings, attempt to get the parent
                    ChangeNode = TreeView.ActiveNode.Parent
                End If

                ' The property class for the current page is dropped before the active node moves.
                PropClass = Nothing

                ' The value returned by NewFormEnabled(True) is passed back to NewFormEnabled once
                ' ActiveNode has changed, so the node switch happens between the two calls.
                Dim isEnabled As Boolean = NewFormEnabled(True)

                TreeView.ActiveNode = ChangeNode

                NewFormEnabled(isEnabled)

            End If
            'Refresh screen if a schedule or task was added or removed
            'or name was changed or if clicked item was enabled/disabled.
            If ObjChanges.Flags And _
               (SyncPropFlags.spNewFile Or _
                SyncPropFlags.spDeletedFile Or _
                SyncPropFlags.spFlagsChanged Or _
                SyncPropFlags.spNameChanged) Then

                'Turn of Active tool because we might be refreshing the settings
                'and there is no way to activate a tool if we are switching back to
                'an active settings tool
                ToolActive = False

                ' Structural changes rebuild the tree instead of patching individual nodes.
                RefreshTree(True, True, False)

                If ObjChanges.Flags And (SyncPropFlags.spNewFile Or SyncPropFlags.spDeletedFile) Then
                    ' Only new or deleted objects are reselected by tag. Renames and flag changes
                    ' keep whatever selection the refresh leaves.
                    SelectTreeNodeByTag(ThisTreeViewTag)
                End If

            Else

                'Update name of schedule or task
                Select Case ObjChanges.PropertyType
                    ' Schedules and rules take the same call as Case Else below.
                    Case PropertyPageTypes.ptSchedule, PropertyPageTypes.ptRule
                        UpdateNodesForObject(ObjChanges, NewObjName)
                    Case PropertyPageTypes.ptNone
                        ' A plain folder rename is applied only to the first selected node, and
                        ' only when it is a ptNone node with the same DesktopFolderId. Otherwise
                        ' nothing is renamed.
                        If TreeView.SelectedNodes.Count > 0 Then
                            Dim SelectedTag As TreeViewTag
                            SelectedTag = TreeView.SelectedNodes(0).Tag
                            If SelectedTag.PropPageType = PropertyPageTypes.ptNone Then
                                If SelectedTag.DesktopFolderId = ThisTreeViewTag.DesktopFolderId Then
                                    SelectedTag.Name = NewObjName
                                    TreeView.SelectedNodes(0).Text = NewObjName
                                End If
                            End If
                        End If
                    Case Else
                        UpdateNodesForObject(ObjChanges, NewObjName)
                End Select


            End If

            'Determine if there is a need to do a preview restore
            If ObjChanges.Flags And SyncPropFlags.spTestRun Then
                ' While PreventRefresh is set, no test-run prompt is shown, and processing goes on
                ' to the enable checks.
                If Not PreventRefresh Then
                    If (ObjChanges.Flags And SyncPropFlags.spNoPrompt) Then
                        'No prompt just perform action be performing the run and with simulate turned on.

                        RunNowSelect = New FPreviewRestore
                        ' A result of 1 means a simulated run and 2 means a real run. Any other
                        ' value falls through to the enable checks and the broadcast.
                        PromptRes = RunNowSelect.PreviewRestore()
                        RunNowSelect.Dispose()
                        If PromptRes = 1 Then
                            'Yes
                            'Run now with Simulate

                            If ObjChanges.PropertyType = PropertyPageTypes.ptRule Then
                                'Run now with simulate for rules aren't enabled
                                Dim ThisTag As TreeViewTag = Me.TreeView.ActiveNode.Parent.Tag
                                ' Rules are run through their parent node, using the parent tag's
                                ' name, with the simulate argument True.
                                Me.RunJobNow(Me.TreeView.ActiveNode.Parent, False, 0, ObjChanges.RelationId, PropertyPageTypes.ptRelation, ThisTag.Name, True, False)
                            Else
                                Me.RunJobNow(Me.TreeView.ActiveNode, False, 0, ObjChanges.RelationId, PropertyPageTypes.ptRelation, NewObjName, True, False)
                            End If
                            ' After a run is started, the change is not broadcast from here.
                            Exit Try
                        ElseIf PromptRes = 2 Then
                            'Run now with no simulate for rules aren't enabled
                            ' Display dialog results
                            If ObjChanges.PropertyType = PropertyPageTypes.ptRule Then
                                'Run Now with no simulate for rules aren't enabled
                                Dim ThisTag As TreeViewTag = Me.TreeView.ActiveNode.Parent.Tag
                                RunJobNow(Me.TreeView.ActiveNode.Parent, False, 0, ObjChanges.RelationId, PropertyPageTypes.ptRelation, ThisTag.Name, False, False)
                            Else
                                'Run now with no simulate for rules aren't enabled
                                RunJobNow(Me.TreeView.ActiveNode, False, 0, ObjChanges.RelationId, PropertyPageTypes.ptRelation, NewObjName, False, False)
                            End If
                            Exit Try

                        Else
                            RunNowSelect = Nothing
                        End If
                    Else
                        ' For this case Optionally Test Run now
                        If cSyncCommon.optPreviewPrompt Then
                            ' The Yes/No prompt defaults to No (DefaultButton2). Only Yes starts a
                            ' simulated run, and it passes ptProject rather than ptRelation.
                            PromptRes = cSPI.SPIMsgBox(SPI_Msg(707), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, SPI_Msg(708), MsgBoxResult.Cancel)

                            If PromptRes = MsgBoxResult.Yes Then
                                If ObjChanges.PropertyType = PropertyPageTypes.ptRule Then
                                    Dim ThisTag As TreeViewTag = Me.TreeView.ActiveNode.Parent.Tag
                                    'Run project enabled with simulate now
                                    RunJobNow(Me.TreeView.ActiveNode.Parent, False, 0, ObjChanges.RelationId, PropertyPageTypes.ptProject, ThisTag.Name, True, False)
                                Else
                                    'Run project enabled with simulate now
                                    RunJobNow(Me.TreeView.ActiveNode, False, 0, ObjChanges.RelationId, PropertyPageTypes.ptProject, NewObjName, True, False)
                                End If
                                ' Declining, or having optPreviewPrompt off, continues to the
                                ' enable checks and the broadcast.
                                Exit Try
                            End If
                        End If
                    End If
                End If
            End If

            'Enable the schedule if it needs it.
            If ObjChanges.Flags And SyncPropFlags.spEnable Then
                ' spEnable runs the active node with no relation or name and skips the broadcast.
                ' spRequestEnabled is checked only when spEnable is clear.
                RunJobNow(Me.TreeView.ActiveNode, False, 0, 0, PropertyPageTypes.ptNone, "", False, False)
                Exit Try
            ElseIf ObjChanges.Flags And SyncPropFlags.spRequestEnabled Then
                ' The scheduler check applies only to agent and schedule objects.
                If ObjChanges.PropertyType = PropertyPageTypes.ptAgent Or _
                    ObjChanges.PropertyType = PropertyPageTypes.ptSchedule Then
                    'Ensure there are enabled schedulers to tell the user what to do...
                    'Look for first enabled scheduler record.
                    Dim i As Integer
                    ' SchedulerRows is reloaded first, so the scans below see current database
                    ' rows.
                    SchedulersLoadRows()
                    Dim SchedulerName As String
                    Dim OnlyServer As Boolean
                    ' This finds which server, if any, the active node's schedule is tied to, and
                    ' whether only that server may run it.
                    SchedulerName = NodeToSchedulerWanted(TreeView.ActiveNode, OnlyServer)
                    ' When no server is named, or the schedule is not limited to one server, any
                    ' scheduler row with a non-empty AgentGUID counts as running, and no prompt is
                    ' needed.
                    If Len(SchedulerName) = 0 OrElse Not OnlyServer Then
                        Dim FoundFirstEnabledSched As Boolean = False
                        For i = 0 To SchedulerRows.Length - 1
                            If SchedulerRows(i).AgentGUID <> "" Then
                                FoundFirstEnabledSched = True
                                Exit For
                            End If
                        Next
                        ' With none running, ActivateScheduler is tried, possibly with an empty
                        ' name. Only if it fails is a message chosen, based on the object type,
                        ' spAdmin, and whether any scheduler rows exist.
                        If Not FoundFirstEnabledSched Then
                            'No Schedulers are enabled, try to launch only one scheduler based on what 
                            'is newly checked.
                            If Not ActivateScheduler(LoadSchedPrompt.firstprompt, SchedulerName) Then
                                'Try again without an selection changes
                                If ObjChanges.PropertyType = PropertyPageTypes.ptSchedule Then
                                    'Schedule
                                    If ObjChanges.Flags And SyncPropFlags.spAdmin Then
                                        ' Admin schedule requests get message 3737 regardless of
                                        ' how many scheduler rows exist.
                                        PromptRes = cSPI.SPIMsgBox( _
                                            SPI_Msg(3737), _
                                            MsgBoxStyle.OkOnly, _
                                            "", _
                                            MsgBoxResult.Cancel)
                                    ElseIf SchedulerRows.Length > 0 Then
                                        'There are schedulers but they are not running locally.
                                        PromptRes = cSPI.SPIMsgBox( _
                                            SPI_Msg(710), _
                                            MsgBoxStyle.Information, _
                                            "", _
                                            MsgBoxResult.Cancel)
                                    Else
                                        ' No scheduler rows at all: two messages are joined with a
                                        ' space.
                                        PromptRes = cSPI.SPIMsgBox( _
                                            SPI_Msg(3746) _
                                            & " " _
                                            & SPI_Msg(3747), _
                                            MsgBoxStyle.Information, _
                                            "", _
                                            MsgBoxResult.Cancel)
                                    End If
                                Else
                                    ' For agents the same split is made, with no separate admin
                                    ' case.
                                    If SchedulerRows.Length > 0 Then
                                        'Agents
                                        'There are schedulers but they are not running locally.
                                        PromptRes = cSPI.SPIMsgBox( _
                                            SPI_Msg(712), _
                                            MsgBoxStyle.Information, _
                                            "", _
                                            MsgBoxResult.Cancel)
                                    Else
                                        ' This mirrors the schedule case but uses message 3748 as
                                        ' its first part.
                                        PromptRes = cSPI.SPIMsgBox( _
                                            SPI_Msg(3748) _
                                            & " " _
                                            & SPI_Msg(3747), _
                                            MsgBoxStyle.Information, _
                                            "", _
                                            MsgBoxResult.Cancel)

                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' The required server must match a row's Computer name, compared
                        ' case-insensitively.
                        Dim Found As Boolean = False
                        For i = 0 To SchedulerRows.Length - 1
                            If StrComp(SchedulerRows(i).Computer, SchedulerName, CompareMethod.Text) = 0 Then
                                Found = True
                                Exit For
                            End If
                        Next
                        If Found Then
                            ' The return value is ignored here; the change is still broadcast
                            ' afterwards.
                            ActivateScheduler(LoadSchedPrompt.firstprompt, SchedulerName)
                        Else
                            ' The server name is inserted into message 3195, and message 3196 is
                            ' appended.
                            PromptRes = cSPI.SPIMsgBox(String.Format(SPI_Msg(3195), SchedulerName) _
                                                       & SPI_Msg(3196), _
                                                       MsgBoxStyle.OkOnly, _
                                                       "", _
                                                       MsgBoxResult.Cancel)
                            ' An unknown required server stops processing before SendChangeRec.
                            Exit Try
                        End If
                    End If

                End If
            End If

            'Send change msg to ss
            SendChangeRec(ObjChanges, NewObjName)

        Catch ex As Exception
            ' Any exception is reported and swallowed, so the change is then not broadcast.
            AssertDebugNotify(ex)
        End Try

        ' This is reached on every path, including each Exit Try, because the pop sits after End
        ' Try.
        cSPI.SPI_RoutinePop(DebugRoutineId)

    End Sub
#End Region

#Region "Form Controls"

    ''' <summary>
    ''' This clears ToolActive, which PropertyUpdated also clears before a tree refresh.
    ''' </summary>
    Private Sub ToolBarMgr_AfterToolDeactivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs) Handles ToolBarMgr.AfterToolDeactivate
        ToolActive = False
    End Sub

    ''' <summary>
    ''' ToolActive is set before activation proceeds, so it is already True while the tool is
    ''' activating.
    ''' </summary>
    Private Sub ToolBarMgr_BeforeToolActivate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.CancelableToolEventArgs) Handles ToolBarMgr.BeforeToolActivate
        ToolActive = True
    End Sub
#End Region

End Class
