' Holds the preview's shared state in one module: the library objects it calls, the event sources
' it listens to, the form and the identifiers of the current run. ArchiveAction turns a sync
' action into its archive counterpart. The two log-event handlers merge each event into one
' SPIException and pass it to cSyncCommon.LogEvent. The async-record handler hands each agent
' record to the form's thread. The extension methods find a typed row's parent or related rows by
' key within the same DBTables data set. The small types and enums after the module name flag
' bits, tree-node tags and list icons.
Option Strict On
Option Explicit On

Imports SPICommonLib.SPIException

Friend Module MSPIPreview

       Private Const ModuleName As String = "MSPIPreview"

       ''' <summary>
       ''' cSyncCommon must be assigned before either log-event handler runs, because both log
       ''' through it.
       ''' </summary>
       Friend cSyncCommon As SyncCommonLib.SyncCommon
       Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
       Friend cAdoNet As SPIDBLib.SPIAdoNet

       ''' <summary>
       ''' Because these fields are WithEvents, the Handles clauses below are attached only while a
       ''' value is assigned, and assigning Nothing detaches them.
       ''' </summary>
       Friend WithEvents AgentSet As SPIAgentSetLib.SPIAgentSet
       Friend WithEvents ServerSet As QuaroTo.SPIServerSet
       Friend WithEvents cSyncAsyncMsgs As SyncAsyncMsgsLib.SyncAsyncMsgs

       ''' <summary>
       ''' The async-record handler reads this field on each record, so while it is Nothing the
       ''' records are dropped.
       ''' </summary>
       Public frmSyncPreview As FSyncPreview
       Public ExecId As Integer
       Public ScheduleId As Integer
       Public ScheduleName As String
       Public RelationName As String
       Public paramTrace As Boolean
       Public paramTraceWrap As Boolean
       Public RunningArchive As Boolean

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
       ''' Neither argument is changed even though both are ByRef. For example, cCopy gives
       ''' cArchiveOverwritten for a file and cCopyIgnored for a folder.
       ''' </summary>
       Public Function ArchiveAction(ByRef ActionCode As SyncCommonLib.SyncCommon.SyncActions, ByRef IsFolder As Boolean) As SyncCommonLib.SyncCommon.SyncActions

           ' For folders, copy and move both become cCopyIgnored and delete becomes
           ' cArchiveIgnoredDelete. Skip becomes cSkipArchive whether or not the item is a folder.
           Select Case ActionCode
               Case SyncCommonLib.SyncCommon.SyncActions.cSkip
                   ArchiveAction = SyncCommonLib.SyncCommon.SyncActions.cSkipArchive
               Case SyncCommonLib.SyncCommon.SyncActions.cCopy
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
               ' Any action not listed above passes through unchanged.
               Case Else
                   ArchiveAction = ActionCode
           End Select

       End Function

       ''' <summary>
       ''' Only pushes and pops this routine name with STACK_ONLY. If the push throws, lCallProcId
       ''' keeps its default of 0, and the pop in Finally still runs.
       ''' </summary>
       Private Sub AgentSet_AgentConnectionLost(Agent As SPIAgentSetLib.SPIAgentItem) Handles AgentSet.AgentConnectionLost
           Dim lCallProcId As Integer

           Try
               lCallProcId = SPIMsgManager.cSPI.SPI_RoutinePush("MSPIPreview.AgentSet_AgentConnectionLost", STACK_ONLY)

           Catch ex As Exception
               SPIMsgManager.cSPI.SPI_DebugNotify(ex, "", MsgBoxStyle.Critical)
           Finally
               SPIMsgManager.cSPI.SPI_RoutinePop(lCallProcId)
           End Try
       End Sub

       ''' <summary>
       ''' Builds or enriches one exception. A new one is made when the event carries none.
       ''' Otherwise the existing one's severity is raised to the event's if the event's is higher
       ''' (it never falls), a cNone category is filled in, and a non-empty description is appended
       ''' as a further message.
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
           cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry, 0, 0.0, SyncDBLib.SyncDBAccess.LogType.cLog)
       End Sub

       ''' <summary>
       ''' Same merge as the agent-set handler, applied to events from the server set.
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

       ''' <summary>
       ''' The agent records arrive on the agent set's thread and point into its buffer, so they are
       ''' handed to the form's thread and processed before the buffer is released.
       ''' </summary>
       Private Sub cSyncAsyncMsgs_AsyncEventRecord(Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, Agent As SPIAgentSetLib.SPIAgentItem, BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix,
                                                   RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ptrRec As IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
           ' The field is read once, so the checks and the Invoke use the same form even if the
           ' field changes on another thread meanwhile.
           Dim Form As FSyncPreview = frmSyncPreview
           ' Invoke on a control without a window handle throws, so records that arrive before the
           ' form's handle exists, or when no form is set, are dropped.
           If Form Is Nothing OrElse Not Form.IsHandleCreated Then Exit Sub
           ' Invoke, unlike BeginInvoke, blocks until ProcessAsyncMsg returns on the form's
           ' thread, so ptrRec is not used after this handler returns.
           Form.Invoke(New FSyncPreview.ProcessAsyncMsgDelegate(AddressOf Form.ProcessAsyncMsg), Agent, BlkPrefix, RecPrefix, ptrRec)
       End Sub

       Friend Const STACK_ONLY As Integer = -2
       Friend Const ERR_UNABLE_TO_OPEN_REGISTRY_KEY As Integer = 1010

       ''' <summary>Every row of every table of the data set, one line a row, for the log.</summary>
       Friend Function DisplayDatasetRows(ByVal Data As DataSet, ByVal WithErrors As Boolean) As String
           ' Writes one line per row. For example, a row of table Nodes holding 3, DBNull and "a"
           ' gives "Nodes: 3, , a", because Convert.ToString turns DBNull and Nothing into empty
           ' text. With WithErrors, " <- " and the row error follow.
           Dim Text As New System.Text.StringBuilder
           For Each Table As DataTable In Data.Tables
               For Each Row As DataRow In Table.Rows
                   Text.Append(Table.TableName).Append(": ").Append(String.Join(", ", Row.ItemArray.Select(Function(v) Convert.ToString(v))))
                   If WithErrors AndAlso Row.HasErrors Then Text.Append(" <- ").Append(Row.RowError)
                   Text.AppendLine()
               Next
           Next
           Return Text.ToString
       End Function

#Region "Parent and child rows of the preview's tables"
       ''' <summary>
       ''' Each of these helpers requires the row to sit in a table of a DBTables data set;
       ''' otherwise the CType or the member access throws. The FindBy lookups return Nothing when
       ''' no row has the key.
       ''' </summary>
       <System.Runtime.CompilerServices.Extension()>
       Friend Function FileActionsRowParent(ByVal Row As SyncDBLib.DBTables.FileHistoryRow) As SyncDBLib.DBTables.FileActionsRow
           ' A FileHistory row's FileActions row is the one with the same RelationId and FileId.
           Return CType(Row.Table.DataSet, SyncDBLib.DBTables).FileActions.FindByRelationIdFileId(Row.RelationId, Row.FileId)
       End Function

       <System.Runtime.CompilerServices.Extension()>
       Friend Function RootPathsRowParent(ByVal Row As SyncDBLib.DBTables.FileHistoryRow) As SyncDBLib.DBTables.RootPathsRow
           Return CType(Row.Table.DataSet, SyncDBLib.DBTables).RootPaths.FindByRelationIdRootNumber(Row.RelationId, Row.RootNumber)
       End Function

       <System.Runtime.CompilerServices.Extension()>
       Friend Function NodesRowParent(ByVal Row As SyncDBLib.DBTables.FileActionsRow) As SyncDBLib.DBTables.NodesRow
           Return CType(Row.Table.DataSet, SyncDBLib.DBTables).Nodes.FindByRelationIdNodeId(Row.RelationId, Row.NodeId)
       End Function

       ''' <summary>
       ''' This overload and the next share a name but start from different row types; both find the
       ''' RelationRoots row by RelationId alone.
       ''' </summary>
       <System.Runtime.CompilerServices.Extension()>
       Friend Function RelationRootsRow(ByVal Row As SyncDBLib.DBTables.NodesRow) As SyncDBLib.DBTables.RelationRootsRow
           Return CType(Row.Table.DataSet, SyncDBLib.DBTables).RelationRoots.FindByRelationId(Row.RelationId)
       End Function

       <System.Runtime.CompilerServices.Extension()>
       Friend Function RelationRootsRow(ByVal Row As SyncDBLib.DBTables.RootPathsRow) As SyncDBLib.DBTables.RelationRootsRow
           Return CType(Row.Table.DataSet, SyncDBLib.DBTables).RelationRoots.FindByRelationId(Row.RelationId)
       End Function

       <System.Runtime.CompilerServices.Extension()>
       Friend Function GetRootPathsRows(ByVal Row As SyncDBLib.DBTables.RelationRootsRow) As SyncDBLib.DBTables.RootPathsRow()
           ' Scans every RootPaths row for a matching RelationId rather than using a key lookup,
           ' and returns an empty array when none match.
           Return CType(Row.Table.DataSet, SyncDBLib.DBTables).RootPaths.Where(Function(r) r.RelationId = Row.RelationId).ToArray
       End Function
#End Region

   End Module

''' <summary>What a node of the folder tree stands for.</summary>
Friend Class CTreeViewTag
    ''' <summary>
    ''' RelationId and NodeId together form the key that NodesRowParent passes to
    ''' FindByRelationIdNodeId.
    ''' </summary>
    Public RelationId As Integer
    Public NodeId As Integer
End Class

''' <summary>
''' FileActions.Flags as the job runner writes them (SyncFileTaskLib's FileActionsFlags); the preview's
''' files also name this enum FileActionFlags and SyncActionFlags.
''' </summary>
<Flags()> Public Enum FileActionsFlag
    ''' <summary>
    ''' Several names share one bit: 4, 16 and &amp;H1000 each have aliases. So testing Overridden
    ''' also tests SyncFlag_DiffSubfolder, and the two cannot be told apart.
    ''' </summary>
    cIsAdsZeroBit = 4                       ' a folder
    SyncFlag_IsFolder = 4
    cModified = 16                          ' an action on at least one root path
    Subtree = 16
    FLAGS_ROWVISIBLE = 32
    cOverridden = &H1000
    Overridden = &H1000
    SyncFlag_DiffSubfolder = &H1000
    SyncFlag_ReadOnly = &H2000              ' no rule takes the item
End Enum

''' <summary>The flags of RelationRoots, RootPaths and FileActions rows that the preview tests.</summary>
Friend Module SyncDB
    ''' <summary>
    ''' &amp;H40 is 64 and &amp;H400 is 1024, which are bits distinct from the FileActions bits
    ''' above.
    ''' </summary>
    Public Const FLAGS_NORUN As Integer = &H40       ' RelationRoots: the relation is not run; only actions and errors are shown
    Public Const FLAGS_MIRROR As Integer = &H400     ' RootPaths: a mirror archive path
    ''' <summary>
    ''' Taken from the enum so that both names keep the same value, 32.
    ''' </summary>
    Public Const FLAGS_ROWVISIBLE As Integer = FileActionsFlag.FLAGS_ROWVISIBLE
End Module

Public Enum RelationRootsFlag
    ''' <summary>
    ''' 512 is the same bit as RootPathFlag.cIsArchive, tested here on RelationRoots flags.
    ''' </summary>
    cArchive_RootBit = 512
End Enum

Public Enum RootPathFlag
    cIsArchive = 512
End Enum

Public Enum SyncMethods
    ''' <summary>
    ''' Aliases the library's Synchronize_Clone value, so the two compare equal directly.
    ''' </summary>
    cSyncKeepFilesInSync = SyncCommonLib.SyncCommon.RuleMethods.Synchronize_Clone
End Enum

''' <summary>The images of the version list.</summary>
Public Enum ListViewIcons
    ''' <summary>
    ''' Zero-based positions in the version list's image list.
    ''' </summary>
    SPILISTVIEW_FILE = 0
    SPILISTVIEW_ERROR = 1
    SPILISTVIEW_REMOVE = 2
End Enum
