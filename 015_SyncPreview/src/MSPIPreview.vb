Option Strict On
Option Explicit On

Imports SPICommonLib.SPIException

Friend Module MSPIPreview

       Private Const ModuleName As String = "MSPIPreview"

       Friend cSyncCommon As SyncCommonLib.SyncCommon
       Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
       Friend cAdoNet As SPIDBLib.SPIAdoNet

       ''' <summary>
       ''' The Handles clauses bind to whatever instance is assigned to these fields, so events
       ''' only arrive after assignment.
       ''' </summary>
       Friend WithEvents AgentSet As SPIAgentSetLib.SPIAgentSet
       Friend WithEvents ServerSet As QuaroTo.SPIServerSet
       Friend WithEvents cSyncAsyncMsgs As SyncAsyncMsgsLib.SyncAsyncMsgs

       Public frmSyncPreview As FSyncPreview
       Public ExecId As Integer
       Public ScheduleId As Integer
       Public ScheduleName As String
       Public RelationName As String
       Public paramTrace As Boolean
       Public paramTraceWrap As Boolean
       Public RunningArchive As Boolean

       ''' <summary>
       ''' Values are explicit, so inserting a member does not renumber the rest.
       ''' </summary>
       Public Enum OverrideMethods
           cCopy = 1
           cSkip = 2
           cDelete = 3
           cMove = 4
           cCompare = 5
           cUndoOverride = 6
           cIgnoreOverride = 7
           cArchiveVersion = 8
       End Enum

       ''' <summary>
       ''' Maps a planned action to its archive counterpart. Skip becomes cSkipArchive for files
       ''' and folders alike, and actions not listed here come back unchanged. Neither ByRef
       ''' argument is written.
       ''' </summary>
       Public Function ArchiveAction(ByRef ActionCode As SyncCommonLib.SyncCommon.SyncActions, ByRef IsFolder As Boolean) As SyncCommonLib.SyncCommon.SyncActions

           Select Case ActionCode
               Case SyncCommonLib.SyncCommon.SyncActions.cSkip
                   ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cSkipArchive
               Case SyncCommonLib.SyncCommon.SyncActions.cCopy
                   ' For folders, copy and move both map to cCopyIgnored and delete maps to
                   ' cArchiveIgnoredDelete; only files get cArchiveOverwritten, cDeleteToArchive
                   ' or cMoveToArchive.
                   If IsFolder = True Then
                       ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cCopyIgnored
                   Else
                       ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cArchiveOverwritten
                   End If
               Case SyncCommonLib.SyncCommon.SyncActions.cDelete
                   If IsFolder = True Then
                       ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cArchiveIgnoredDelete
                   Else
                       ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cDeleteToArchive
                   End If
               Case SyncCommonLib.SyncCommon.SyncActions.cMove
                   If IsFolder = True Then
                       ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cCopyIgnored
                   Else
                       ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cMoveToArchive
                   End If
               Case Else
                   ArchiveAction = ActionCode
           End Select

       End Function

       Private Sub AgentSet_AgentConnectionLost(Agent As SPIAgentSetLib.SPIAgentItem) Handles AgentSet.AgentConnectionLost
           Dim lCallProcId As Integer

           Try
               lCallProcId = SPIMsgManager.cSPI.SPI_RoutinePush("MSPIPreview.AgentSet_AgentConnectionLost", -2)

           Catch ex As Exception
               SPIMsgManager.cSPI.SPI_DebugNotify(ex, "", MsgBoxStyle.Critical)
           Finally
               ' Pops even when the push threw, in which case lCallProcId is still 0.
               SPIMsgManager.cSPI.SPI_RoutinePop(lCallProcId)
           End Try
       End Sub

       ''' <summary>
       ''' Merges the event into one exception before logging. Severity only ever rises to the
       ''' higher of the two, category is filled only while it is cNone, and an empty description
       ''' adds no message. An exception passed in is updated in place, so the raiser sees the
       ''' changes.
       ''' </summary>
       Private Sub AgentSet_AgentSet_LogEvent(EventSeverity As SPICommonLib.SPICommon.EventSeverity, EventCategory As SPICommonLib.SPICommon.EventCategory, _
                                         EventDesc As String, FileName As String, ForceEntry As Boolean, AgentName As String, SPIException As SPICommonLib.SPIException) _
                                         Handles AgentSet.AgentSet_LogEvent
           If SPIException Is Nothing Then
               SPIException = New SPICommonLib.SPIException(SPIMsgManager.cSPI, Nothing, 0, EventDesc, EventSeverity, EventCategory, "")
           Else
               If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
               If SPIException.EventCategory = SPICommonLib.SPICommon.EventCategory.cNone Then SPIException.EventCategory = EventCategory
               If Len(EventDesc) > 0 Then
                   SPIException.AddMessage(EventDesc)
               End If
           End If
           ' Goes through cSyncCommon, so that field must be assigned before either set raises
           ' events.
           cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry, 0, 0.0, SyncDBLib.SyncDBAccess.LogType.cLog)
       End Sub

       ''' <summary>
       ''' Same merge as the agent handler; keep the two in step.
       ''' </summary>
       Private Sub ServerSet_ServerSet_LogEvent(EventSeverity As SPICommonLib.SPICommon.EventSeverity, EventCategory As SPICommonLib.SPICommon.EventCategory, _
                                         EventDesc As String, FileName As String, ForceEntry As Boolean, AgentName As String, SPIException As SPICommonLib.SPIException) _
                                         Handles ServerSet.ServerSet_LogEvent
           If SPIException Is Nothing Then
               SPIException = New SPICommonLib.SPIException(SPIMsgManager.cSPI, Nothing, 0, EventDesc, EventSeverity, EventCategory, "")
           Else
               If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
               If SPIException.EventCategory = SPICommonLib.SPICommon.EventCategory.cNone Then SPIException.EventCategory = EventCategory
               If Len(EventDesc) > 0 Then
                   SPIException.AddMessage(EventDesc)
               End If
           End If
           cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry, 0, 0.0, SyncDBLib.SyncDBAccess.LogType.cLog)
       End Sub

   End Module
