Imports SPICommonLib.SPICommon
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgentItem
Imports SyncDBLib
Imports SyncFileTaskLib

''' <summary>
''' A monitor (/M): the agents watch the root paths of its relations from before its first scan on. After
''' the scan, while its window lasts (MonitorIntervals) and until it is cancelled, it stays in monitor mode
''' (status M): each change reported goes to the queue manager's journal work (QueueJrnlWork merges a
''' rename's two names and repeated changes; the changes this job made itself are filtered out), and the
''' changes that come due are acted on: their paths go into the Queue table, and the relation runs on them.
''' </summary>
Friend Class MonitorJob
    Implements IDisposable

    ''' <summary>A watched root path: its relation (index in the job), the relation's roots and its place among them.</summary>
    Private Class Watched
        Public IdxRel As Integer
        Public Roots As List(Of RelationSync.Root)
        Public Idx As Integer
    End Class

    Private ReadOnly m_Monitor As DBTables.SchedulesRow
    Private ReadOnly m_Relations As List(Of DBTables.RelationRootsRow)
    Private ReadOnly m_Watched As New List(Of Watched)
    Private WithEvents m_AgentSet As SPIAgentSet

    Public Sub New(ByVal Monitor As DBTables.SchedulesRow, ByVal Relations As List(Of DBTables.RelationRootsRow))
        m_Monitor = Monitor
        m_Relations = Relations
        m_AgentSet = AgentSet
        For IdxRel As Integer = 0 To Relations.Count - 1
            Dim Roots As List(Of RelationSync.Root) = New RelationSync(Relations(IdxRel), IdxRel).OpenRoots
            For i As Integer = 0 To Roots.Count - 1
                If Not Roots(i).Online OrElse Roots(i).Ftp IsNot Nothing Then Continue For
                If AgentSet(Roots(i).AgentIdx).SPIAgent_MonitorPath(Roots(i).Path, True) Then
                    m_Watched.Add(New Watched With {.IdxRel = IdxRel, .Roots = Roots, .Idx = i})
                Else
                    LogJob(EventSeverity.Error, EventCategory.UnableToAccessCategory, "The root path can't be monitored. " & cSPI.SPIErr_Description,
                           Roots(i).Path, Relations(IdxRel).RelationId)
                End If
            Next
        Next
    End Sub

    ''' <summary>Monitor mode, after the first scan; the counts of the runs on the changes are added to those given.</summary>
    Public Sub Run(ByRef Files As Integer, ByRef Scanned As Integer, ByRef Errors As Integer, ByRef Bytes As Long)
        Dim WindowEnd As Date = cSyncCommon.MonitorWindowEnd(m_Monitor, Date.Now)
        If CancelRequested OrElse WindowEnd <= Date.Now Then Exit Sub
        m_Monitor.Status = "M"
        cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.Schedules)
        LogJob(EventSeverity.Severity_Lev2, EventCategory.Synchronization, String.Format("{0} monitors its relations until {1}.", m_Monitor.ScheduleName, WindowEnd))
        Do While Not CancelRequested AndAlso Date.Now < WindowEnd
            QMgr.JrnlWorkQueued.WaitOne(500)
            Dim Due As New List(Of FileTaskRequest)
            Do
                Dim NextTime As Date
                Dim Item As FileTaskRequest = QMgr.GetJrnlWork(NextTime)
                If Item Is Nothing Then Exit Do
                Due.Add(Item)
            Loop
            For Each Rel As IGrouping(Of Integer, FileTaskRequest) In Due.GroupBy(Function(Item) Item.IdxRel)
                For Each Item As FileTaskRequest In Rel
                    AddToQueueTable(Item, Item.QID, Item.Subfolder & Item.PrimaryFileName)
                    Dim NewName As String = Item.ActionPaths(Item.TriggerPathIdx).NewFileName
                    If Len(NewName) > 0 Then AddToQueueTable(Item, Guid.NewGuid, NewName)
                Next
                Dim Sync As New RelationSync(m_Relations(Rel.Key), Rel.Key)
                Sync.Run()
                Files += Sync.FilesDone : Scanned += Sync.FilesScanned : Errors += Sync.NumErrors : Bytes += Sync.BytesCopied
            Next
            For Each Item As FileTaskRequest In Due
                QMgr.ReleaseJrnlWorkItem(Item)
            Next
        Loop
    End Sub

    ''' <summary>A changed path (below the root) of a journal item for the relation's run: a row of the Queue table.</summary>
    Private Sub AddToQueueTable(ByVal Item As FileTaskRequest, ByVal QID As Guid, ByVal SubPath As String)
        cAdoNet.ExecuteCmd("INSERT INTO Queue (QID, QRunTime, EventType, RelationId, RootIdx, MonitorId, QItemSubPath, QItemSubPath2, QItemSubPath3, QItemSubPath4, Flags) " &
                           "VALUES (@QID, @QRunTime, @EventType, @RelationId, @RootIdx, @MonitorId, @QItemSubPath, '', '', '', 0)", , ,
                           {QID.ToString("B"), DateTime.UtcNow, CShort(Item.ChangeEvent), m_Relations(Item.IdxRel).RelationId,
                            CShort(Item.ActionPaths(Item.TriggerPathIdx).RootIndex), m_Monitor.ScheduleId, Left("\" & SubPath, 255)},
                           {"@QID", "@QRunTime", "@EventType", "@RelationId", "@RootIdx", "@MonitorId", "@QItemSubPath"})
        Item.InQueueTable = True
    End Sub

    ''' <summary>A change below a watched root becomes journal work, unless this job made it.</summary>
    Private Sub m_AgentSet_MonitorChanged(ByVal Agent As SPIAgentItem, ByVal Change As MonitorChange) Handles m_AgentSet.MonitorChanged
        For Each w As Watched In m_Watched
            Dim Root As RelationSync.Root = w.Roots(w.Idx)
            If Root.AgentIdx <> Agent.AgentIndex OrElse Root.Path <> Change.RootPath Then Continue For
            Try
                If QMgr.SearchEventFilter(w.IdxRel, Change.SubPath & If(Change.IsFolder, "\", ""), Root.AgentIdx, Change.EventTime) Then
                    cSPI.cSPILog.InsertMsg("Change made by the job itself: " & Root.Path & Change.SubPath, True, True)
                    Continue For
                End If
                Dim Cut As Integer = Change.SubPath.LastIndexOf("\"c) + 1
                Dim Req As New FileTaskRequest(cSPI, w.Roots.Count)
                For i As Integer = 0 To w.Roots.Count - 1
                    With Req.ActionPaths(i)
                        .IdxPath = i
                        .RootIndex = w.Roots(i).Row.RootNumber
                        .RootPath = w.Roots(i).Path
                        .AgentIdx = w.Roots(i).AgentIdx
                        .ServerName = w.Roots(i).ServerName
                    End With
                Next
                With Req
                    .TriggerPathIdx = w.Idx
                    .ActionPaths(w.Idx).FRN = Change.FRN
                    .ActionPaths(w.Idx).VolumeKey = Root.Path
                    .ChangeEvent = Change.ChangeEvent
                    .MonReason = Change.Reason
                    .EventTime = Change.EventTime
                    .IsFolder = Change.IsFolder
                    .IdxRel = w.IdxRel
                    .Subfolder = Change.SubPath.Substring(0, Cut)
                    .PrimaryFileName = Change.SubPath.Substring(Cut)
                    .NodeItemId = w.IdxRel & "|" & .Subfolder.ToUpper
                    .QID = Guid.NewGuid
                    ' A moment for the changes that come with it (the new name of a rename, further writes) to join it.
                    .WhenToProcess = DateTime.UtcNow.AddSeconds(1)
                End With
                If Not QMgr.QueueJrnlWork(Req) Then Req.Dispose()
            Catch ex As Exception
                cSPI.cSPILog.InsertMsg("Change not queued: " & Root.Path & Change.SubPath & ": " & ex.Message, True, True)
            End Try
        Next
    End Sub

    ''' <summary>The agents stop watching the roots.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_AgentSet = Nothing
        For Each w As Watched In m_Watched
            AgentSet(w.Roots(w.Idx).AgentIdx).SPIAgent_MonitorPath(w.Roots(w.Idx).Path, False)
        Next
    End Sub
End Class
