Imports System.IO
Imports System.Threading
Imports SPIAgentSetLib.SPIAgentItem

''' <summary>
''' Stands in for the file-system monitoring of an agent on Windows (the NTFS change journal and the agent's
''' driver), which isn't here: a FileSystemWatcher on a monitored folder reports the changes below it as that
''' monitoring reports them. A rename gives ReNameOld and ReNameNew, one file reference number (FRN) for both
''' names; a file or folder created, written or deleted gives FileClose once it has been quiet for QuietMs
''' (the watcher sees no close). A change is timed when it was seen, a moment after it happened; one that
''' left an item as the file work of this program last left it (RecordOwnChange) is timed when
''' that work was done, as the journal times it. The changes go to the agent set of this machine (Conn
''' Nothing) or over the session that asked for them.
''' </summary>
Friend Class AgentMonitor
    Implements IDisposable

    Private Const QuietMs As Integer = 1000
    Private Shared s_LastFRN As Long
    Private Shared s_Live As Integer
    ''' <summary>Where the file work of this program (its agent sets) changed something lately: when, and what it left (State).</summary>
    Private Shared ReadOnly s_OwnChanges As New Dictionary(Of String, KeyValuePair(Of Date, String))

    Private ReadOnly m_Set As SPIAgentSet
    Friend ReadOnly Conn As AgentConnection
    Friend ReadOnly RootPath As String
    Private ReadOnly m_Folder As String
    Private ReadOnly m_Watcher As FileSystemWatcher
    Private ReadOnly m_Timer As Timer
    ''' <summary>Changes waiting for their close, by item below the root.</summary>
    Private ReadOnly m_Pending As New Dictionary(Of String, MonitorChange)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal AgentSet As SPIAgentSet, ByVal Conn As AgentConnection, ByVal RootPath As String, ByVal Folder As String)
        m_Set = AgentSet
        Me.Conn = Conn
        Me.RootPath = RootPath
        m_Folder = Folder
        m_Watcher = New FileSystemWatcher(Folder) With {.IncludeSubdirectories = True,
            .NotifyFilter = NotifyFilters.FileName Or NotifyFilters.DirectoryName Or NotifyFilters.LastWrite Or NotifyFilters.Size}
        AddHandler m_Watcher.Created, Sub(s, e) Seen(e.Name, USN_ReasonCodes.USN_REASON_FILE_CREATE)
        AddHandler m_Watcher.Changed, Sub(s, e) Seen(e.Name, USN_ReasonCodes.USN_REASON_DATA_OVERWRITE)
        AddHandler m_Watcher.Deleted, Sub(s, e) Seen(e.Name, USN_ReasonCodes.USN_REASON_FILE_DELETE)
        AddHandler m_Watcher.Renamed, AddressOf Renamed
        m_Timer = New Timer(AddressOf Flush, Nothing, QuietMs \ 4, QuietMs \ 4)
        m_Watcher.EnableRaisingEvents = True
        Interlocked.Increment(s_Live)
    End Sub

    ''' <summary>While folders are monitored, the file work records what it leaves at each path it changes; a minute on, the record goes.</summary>
    Friend Shared Sub RecordOwnChange(ByVal FullPath As String)
        If s_Live = 0 Then Exit Sub
        SyncLock s_OwnChanges
            For Each Old As String In s_OwnChanges.Where(Function(c) c.Value.Key < DateTime.UtcNow.AddMinutes(-1)).Select(Function(c) c.Key).ToList
                s_OwnChanges.Remove(Old)
            Next
            s_OwnChanges(Path.GetFullPath(FullPath)) = New KeyValuePair(Of Date, String)(DateTime.UtcNow, State(FullPath))
        End SyncLock
    End Sub

    Private Function NewChange(ByVal Name As String, ByVal ChangeEvent As MonitorChangeEvents, ByVal Reason As USN_ReasonCodes, ByVal FRN As Long) As MonitorChange
        Return New MonitorChange With {.RootPath = RootPath, .SubPath = Name.Replace("/"c, "\"c), .ChangeEvent = ChangeEvent, .Reason = Reason, .FRN = FRN,
                                       .IsFolder = Directory.Exists(Path.Combine(m_Folder, Name)), .EventTime = DateTime.UtcNow}
    End Function

    Private Sub Seen(ByVal Name As String, ByVal Reason As USN_ReasonCodes)
        SyncLock m_Pending
            Dim Change As MonitorChange = Nothing
            If m_Pending.TryGetValue(Name, Change) Then Reason = Reason Or Change.Reason
            m_Pending(Name) = NewChange(Name, MonitorChangeEvents.FileClose, Reason Or USN_ReasonCodes.USN_REASON_CLOSE, 0)
        End SyncLock
    End Sub

    ''' <summary>The old name's waiting changes go first, then the two names of the rename.</summary>
    Private Sub Renamed(ByVal Sender As Object, ByVal e As RenamedEventArgs)
        SyncLock m_Pending
            Dim Waiting As MonitorChange = Nothing
            If m_Pending.TryGetValue(e.OldName, Waiting) Then
                m_Pending.Remove(e.OldName)
                Send(Waiting)
            End If
            Dim FRN As Long = Interlocked.Increment(s_LastFRN)
            Dim OldName As MonitorChange = NewChange(e.OldName, MonitorChangeEvents.ReNameOld, USN_ReasonCodes.USN_REASON_RENAME_OLD_NAME, FRN)
            OldName.IsFolder = Directory.Exists(e.FullPath)
            Send(OldName)
            Send(NewChange(e.Name, MonitorChangeEvents.ReNameNew, USN_ReasonCodes.USN_REASON_RENAME_NEW_NAME Or USN_ReasonCodes.USN_REASON_CLOSE, FRN))
        End SyncLock
    End Sub

    Private Sub Flush(ByVal Timer As Object)
        SyncLock m_Pending
            For Each Change As KeyValuePair(Of String, MonitorChange) In m_Pending.ToArray
                If (DateTime.UtcNow - Change.Value.EventTime).TotalMilliseconds < QuietMs Then Continue For
                m_Pending.Remove(Change.Key)
                Dim Own As KeyValuePair(Of Date, String) = Nothing
                SyncLock s_OwnChanges
                    s_OwnChanges.TryGetValue(Path.GetFullPath(Path.Combine(m_Folder, Change.Key)), Own)
                End SyncLock
                If Own.Value IsNot Nothing AndAlso Own.Value = State(Path.Combine(m_Folder, Change.Key)) Then Change.Value.EventTime = Own.Key
                Send(Change.Value)
            Next
        End SyncLock
    End Sub

    ''' <summary>What is at a path: a folder, a file of its size, last write time and attributes, or nothing.</summary>
    Friend Shared Function State(ByVal FullPath As String) As String
        If Directory.Exists(FullPath) Then Return "D"
        Dim fi As New FileInfo(FullPath)
        If Not fi.Exists Then Return "-"
        Return String.Format("F{0}|{1}|{2}", fi.Length, fi.LastWriteTimeUtc.Ticks, CInt(fi.Attributes))
    End Function

    Private Sub Send(ByVal Change As MonitorChange)
        Try
            If Conn Is Nothing Then
                m_Set.OnMonitorChange(m_Set.LocalAgent, Change)
            Else
                Conn.SendFrame(AgentConnection.KindChange, 0, AgentFileOps.PackChange(Change))
            End If
        Catch ex As Exception
            m_Set.RaiseLogEvent(ex, Nothing)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Interlocked.Decrement(s_Live)
        m_Watcher.EnableRaisingEvents = False
        m_Watcher.Dispose()
        m_Timer.Dispose()
    End Sub
End Class
