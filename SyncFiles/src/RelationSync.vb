Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgentItem
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib
Imports SyncFileTaskLib

''' <summary>
''' One relation of a job: reads its root paths and rules, lists the roots through their agents (an FTP
''' root through what the last run recorded of it), works out each item's action on each root from the
''' first rule that takes it, and hands the actions to the queue manager (a trial run only logs them).
''' The results go to the job log, the relation's node, file action and file history rows, and its
''' statistics. A file's archived versions lie beside it as "name~NNNNX.~~A" (FileTask's ArchiveBuildName):
''' an archive root (RootPaths.Flags 512) keeps the prior version of a file it replaces or deletes, the
''' methods ARCHIVE and ARCHIVESELECT add one for each file that changed, the restore methods copy the
''' version current at the rule's RestoreDate, and the rule's archive rule thins them.
''' </summary>
Friend Class RelationSync

    Friend Class Root
        Public Row As DBTables.RootPathsRow
        Public Path As String
        Public AgentIdx As Integer
        Public ServerName As String = ""
        Public Ftp As SPIFtpProperties
        Public Online As Boolean
        Public IsArchive As Boolean
    End Class

    ''' <summary>An archived version of a file on a root (Number 0: the file itself).</summary>
    Friend Class Version
        Public Number As Integer
        Public Letter As Char
        Public FileName As String
        Public Root As Integer
        Public State As FileState
    End Class

    ''' <summary>A file or folder as a root holds it: size, last write time (FILETIME, UTC) and attributes.</summary>
    Friend Class FileState
        Public Size As Long
        Public Time As Long
        Public Attributes As Integer
    End Class

    Friend Class Item
        Public Subfolder As String
        Public Name As String
        Public IsFolder As Boolean
        Public State() As FileState
        Public Prior() As FileState
        Public Action() As SyncActions
        Public Rule As Rule
        Public Source As Integer = -1
        ''' <summary>The action each root takes in the preview the job runs from (with the user's overrides).</summary>
        Public Saved() As SyncActions
        Public InPreview As Boolean
        ''' <summary>The source goes once its copies are made.</summary>
        Public Moved As Boolean
        Public Versions As New List(Of Version)
        ''' <summary>The version of the source that is copied (Nothing: the file itself); PickedVersion is the preview's pick.</summary>
        Public Version As Version
        Public PickedVersion As Integer
    End Class

    Friend Class Rule
        Public Row As DBTables.RelationRulesRow
        Public Masks As New SPIRuleMasks
        ''' <summary>The root the rule copies from; -1 when all its roots are peers.</summary>
        Public Source As Integer = -1
        Public Paths As New List(Of Integer)
        Public DateLow As Date = Date.MinValue
        Public DateHigh As Date = Date.MaxValue
    End Class

    Private ReadOnly m_Relation As DBTables.RelationRootsRow
    Private ReadOnly m_IdxRel As Integer
    Private ReadOnly m_Roots As New List(Of Root)
    Private ReadOnly m_Rules As New List(Of Rule)
    Private ReadOnly m_Items As New SortedDictionary(Of String, Item)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Requests under way at most: what a stop finds done but not yet taken back stays few.</summary>
    Private Const QueueWindow As Integer = 100
    Private m_Started As DateTime
    ''' <summary>The job's file-size filter in bytes (0: none; positive: larger files are skipped; negative: smaller ones).</summary>
    Private m_SizeFilter As Decimal

    Public FilesDone As Integer, FilesScanned As Integer, NumErrors As Integer, BytesCopied As Long
    Private m_Added As Integer, m_Replaced As Integer, m_Removed As Integer, m_FoldersAdded As Integer, m_FoldersRemoved As Integer, m_FoldersScanned As Integer

    Public Sub New(ByVal Relation As DBTables.RelationRootsRow, ByVal IdxRel As Integer)
        m_Relation = Relation
        m_IdxRel = IdxRel
    End Sub

    Private ReadOnly Property RelationId() As Integer
        Get
            Return m_Relation.RelationId
        End Get
    End Property

    Public Sub Run()
        m_Started = DateTime.UtcNow
        Try
            MarkBusy(True)
            If Not Load() Then Exit Try
            For r As Integer = 0 To m_Roots.Count - 1
                If m_Roots(r).Online Then ScanRoot(r, "")
            Next
            ' Stopped while listing: nothing was done, the history of the last run stays.
            If CancelRequested OrElse SkipRelationId = RelationId Then
                LogStop()
                Exit Try
            End If
            For Each it As Item In m_Items.Values
                If it.InPreview Then TakePreview(it) Else Decide(it)
            Next
            If TrialRun Then
                LogPlanned()
            Else
                CarryOut()
                ThinArchives()
            End If
            SaveHistory()
        Catch ex As Exception
            NumErrors += 1
            LogJob(EventSeverity.SeriousError, EventCategory.UnexpectedException, SPIException.SPI_ExceptionMessage(ex), , RelationId)
        Finally
            MarkBusy(False)
        End Try
    End Sub

    Private Shared Function Col(Of T)(ByVal Row As DataRow, ByVal Name As String, ByVal DefaultValue As T) As T
        If IsDBNull(Row(Name)) Then Return DefaultValue
        Return CType(Row(Name), T)
    End Function

#Region "Loading"
    Private Function Load() As Boolean
        Dim Tables As DBTables = cSyncDBAccess.Tables
        Dim Id As Object() = {RelationId}, IdName As String() = {"@RelationId"}
        For Each t As DataTable In {Tables.RootPaths, Tables.RelationRules, Tables.RelationRulePaths, Tables.FileHistory, Tables.FileActions, Tables.Nodes, Tables.Queue, Tables.ArchiveRules}
            t.Clear()
        Next
        cAdoNet.FillDataTable("SELECT * FROM ArchiveRules", Nothing, , , , , False, Tables.ArchiveRules)
        cAdoNet.FillDataTable("SELECT * FROM RootPaths WHERE RelationId = @RelationId ORDER BY RootNumber", Nothing, , , Id, IdName, False, Tables.RootPaths)
        cAdoNet.FillDataTable("SELECT * FROM RelationRules WHERE RelationId = @RelationId ORDER BY RuleNumber", Nothing, , , Id, IdName, False, Tables.RelationRules)
        cAdoNet.FillDataTable("SELECT * FROM RelationRulePaths WHERE RelationId = @RelationId", Nothing, , , Id, IdName, False, Tables.RelationRulePaths)
        cAdoNet.FillDataTable("SELECT * FROM Nodes WHERE RelationId = @RelationId", Nothing, , , Id, IdName, False, Tables.Nodes)
        cAdoNet.FillDataTable("SELECT * FROM FileActions WHERE RelationId = @RelationId", Nothing, , , Id, IdName, False, Tables.FileActions)
        cAdoNet.FillDataTable("SELECT * FROM FileHistory WHERE RelationId = @RelationId", Nothing, , , Id, IdName, False, Tables.FileHistory)
        If ScheduleId <> 0 Then
            cAdoNet.FillDataTable("SELECT * FROM Queue WHERE RelationId = @RelationId AND MonitorId = @MonitorId", Nothing, , ,
                                  {RelationId, ScheduleId}, {"@RelationId", "@MonitorId"}, False, Tables.Queue)
        End If
        For Each Row As DBTables.RootPathsRow In Tables.RootPaths
            m_Roots.Add(OpenRoot(Row))
        Next
        If m_Roots.Count = 0 OrElse Tables.RelationRules.Count = 0 Then
            LogJob(EventSeverity.Error, EventCategory.UserInput, "The relation " & m_Relation.RelationName & " has no root paths or no rules.", , RelationId)
            NumErrors += 1
            Return False
        End If
        For Each RuleRow As DBTables.RelationRulesRow In Tables.RelationRules
            Dim r As New Rule With {.Row = RuleRow}
            Dim Masks As String = Col(RuleRow, "FileMask", "")
            r.Masks.Initialize(Col(RuleRow, "SubDir", ""), If(Len(Masks) = 0, "*.*", Masks), Col(RuleRow, "DoSubs", True), True)
            For Each PathRow As DBTables.RelationRulePathsRow In Tables.RelationRulePaths.Where(Function(p) p.RuleNumber = RuleRow.RuleNumber).OrderBy(Function(p) p.RootNumber)
                Dim Idx As Integer = m_Roots.FindIndex(Function(x) x.Row.RootNumber = PathRow.RootNumber)
                If Idx < 0 Then Continue For
                r.Paths.Add(Idx)
                If (Col(PathRow, "Flags", 0) And 1) = 0 AndAlso r.Source < 0 Then r.Source = Idx
            Next
            If r.Paths.Count = 0 Then r.Paths.AddRange(Enumerable.Range(0, m_Roots.Count))
            If r.Source < 0 Then r.Source = r.Paths(0)
            If IsPeerMethod(RuleRow.Method) Then r.Source = -1
            SetDateRange(r)
            m_Rules.Add(r)
        Next
        ' The schedule's (or monitor's) filter; a monitor's open window overrides it with its own, where set.
        Dim Job As DBTables.SchedulesRow = Tables.Schedules.FirstOrDefault(Function(s) s.ScheduleId = ScheduleId)
        If Job IsNot Nothing Then m_SizeFilter = If(Job.ScheduleType <> 0, cSyncCommon.MonitorWindowFilter(Job, Date.Now), 0D)
        If Job IsNot Nothing AndAlso m_SizeFilter = 0 Then m_SizeFilter = Col(Job, "FilterFileSize", 0D)
        LoadHistory()
        Return True
    End Function

    Private Shared Function IsPeerMethod(ByVal Method As Short) As Boolean
        Return Method = RuleMethods.MERGE_NEWERWINS OrElse Method = RuleMethods.MERGE_OLDERWINS OrElse Method = RuleMethods.REPLICATE
    End Function

    ''' <summary>Dates bound the last write time; relative ones are offsets (days and time) from 1/1/1900 back from now.</summary>
    Private Shared Sub SetDateRange(ByVal r As Rule)
        Dim NoDate As Date = #1/1/1900#
        Dim Low As Date = Col(r.Row, "DateLow", NoDate), High As Date = Col(r.Row, "DateHigh", NoDate)
        If Col(r.Row, "DateRelative", False) Then
            If Low <> NoDate Then r.DateLow = DateTime.UtcNow - (Low - NoDate)
            If High <> NoDate AndAlso High <> #12/30/9999# Then r.DateHigh = DateTime.UtcNow - (High - NoDate)
        Else
            If Low <> NoDate Then r.DateLow = Low
            If High <> NoDate AndAlso High <> #12/30/9999# Then r.DateHigh = High
        End If
    End Sub

    ''' <summary>An FTP root gets its connection from its profile (or its path); any other root the agent of its server.</summary>
    Private Function OpenRoot(ByVal Row As DBTables.RootPathsRow) As Root
        Dim r As New Root With {.Row = Row, .Path = Row.RootPath, .IsArchive = (Col(Row, "Flags", 0) And 512) <> 0}
        If Not r.Path.EndsWith("\") AndAlso Not r.Path.EndsWith("/") Then r.Path &= "\"
        Try
            If r.Path.StartsWith("ftp:", StringComparison.OrdinalIgnoreCase) Then
                r.Ftp = New SPIFtpProperties
                r.Ftp.HostName = r.Path.Substring(r.Path.IndexOf("//") + 2).Split("/"c, "\"c)(0)
                If Col(Row, "FtpProfileID", 0) <> 0 Then
                    cAdoNet.FillDataTable("SELECT * FROM FtpProfiles WHERE FtpProfileID = @Id", Nothing, , , {Row.FtpProfileID}, {"@Id"}, False, cSyncDBAccess.Tables.FtpProfiles)
                    Dim Profile As DBTables.FtpProfilesRow = cSyncDBAccess.Tables.FtpProfiles.FindByFtpProfileID(Row.FtpProfileID)
                    If Profile IsNot Nothing Then
                        r.Ftp.FtpConnectionType = CType(Col(Profile, "ConnectionType", 1), SPIFtpProperties.ConnectionType)
                        r.Ftp.PortNumber = Col(Profile, "Port", r.Ftp.PortNumber)
                        r.Ftp.UsePassive = Col(Profile, "Passive", True)
                        r.Ftp.FtpSecurityType = CType(Col(Profile, "FtpSecurity", 0), Rebex.Net.FtpSecurity)
                    End If
                End If
                r.Ftp.UserName = Col(Row, "FtpRegister1", "")
                r.Ftp.UserPassword = Col(Row, "FtpRegister2", "")
                r.ServerName = r.Ftp.HostName
                r.Online = True
                Return r
            End If
            Dim Server As DBTables.ServersRow = Nothing
            If Col(Row, "ServerId", 0) <> 0 Then
                cAdoNet.FillDataTable("SELECT * FROM Servers WHERE ServerId = @Id", Nothing, , , {Row.ServerId}, {"@Id"}, False, cSyncDBAccess.Tables.Servers)
                Server = cSyncDBAccess.Tables.Servers.FindByServerId(Row.ServerId)
            End If
            Dim Agent As SPIAgentItem = AgentSet.LocalAgent
            If Server IsNot Nothing AndAlso AgentSet.MapToLocalMachine(Server.ServerName) <> Environment.MachineName Then
                Agent = AgentSet.FindAgentByServerId(Server.ServerId)
                If Agent Is Nothing OrElse Not Agent.Attached Then
                    Agent = AgentSet.AttachAgent(Server.ServerName, Col(Server, "AgentAccessName", ""), Col(Server, "PortNumber", 0), Server.ServerId, Guid.Empty, Nothing)
                End If
            End If
            If Agent IsNot Nothing Then
                r.AgentIdx = Agent.AgentIndex
                r.ServerName = Agent.AgentName
                r.Online = Agent.SPIAgent_DirExists(r.Path)
            End If
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, , , ex)
        End Try
        If Not r.Online Then
            NumErrors += 1
            LogJob(EventSeverity.Error, EventCategory.UnableToAccessCategory, "The root path can't be reached. " & cSPI.SPIErr_Description, r.Path, RelationId)
        End If
        Return r
    End Function

    ''' <summary>
    ''' What the last run left on each root (FileHistory), by the item's path: OrigDate and OrigAttr hold the
    ''' state the last run that synchronised left (Prior); AlterDate, FileSize and Attributes the state last seen.
    ''' </summary>
    Private Sub LoadHistory()
        Dim Folders As New Dictionary(Of Integer, String)
        Dim Nodes As DBTables.NodesDataTable = cSyncDBAccess.Tables.Nodes
        Dim NodePath As Func(Of Integer, String) = Nothing
        NodePath = Function(Id As Integer) As String
                       If Folders.ContainsKey(Id) Then Return Folders(Id)
                       Dim n As DBTables.NodesRow = Nodes.FindByRelationIdNodeId(RelationId, Id)
                       Dim p As String = If(n Is Nothing OrElse n.ParentNodeId = 0, "", NodePath(n.ParentNodeId) & n.NodeName)
                       Folders(Id) = p
                       Return p
                   End Function
        Dim History As ILookup(Of Integer, DBTables.FileHistoryRow) = cSyncDBAccess.Tables.FileHistory.ToLookup(Function(h) h.FileId)
        For Each Action As DBTables.FileActionsRow In cSyncDBAccess.Tables.FileActions
            Dim Key As String = NodePath(Action.NodeId) & Action.FileName & If((Col(Action, "Flags", 0) And FileTaskRequest.FileActionsFlags.Folder) <> 0, "\", "")
            For Each Hist As DBTables.FileHistoryRow In History(Action.FileId)
                Dim Idx As Integer = m_Roots.FindIndex(Function(x) x.Row.RootNumber = Hist.RootNumber)
                If Idx < 0 Then Continue For
                If RunFromPreview Then
                    GetItem(Key).Saved(Idx) = CType(If(Key.EndsWith("\"), Hist.DirAction, Hist.FileAction), SyncActions)
                    GetItem(Key).InPreview = True
                    GetItem(Key).PickedVersion = Col(Action, "ArchiveVersion", 0)
                End If
                Dim Size As Long = CLng(Col(Hist, "FileSize", 0D))
                If Col(Hist, "OrigDate", 0D) <> 0 Then
                    GetItem(Key).Prior(Idx) = New FileState With {.Size = Size, .Time = CLng(Hist.OrigDate * 1000), .Attributes = Col(Hist, "OrigAttr", 0)}
                End If
                If m_Roots(Idx).Ftp IsNot Nothing AndAlso Col(Hist, "AlterDate", 0D) <> 0 Then
                    GetItem(Key).State(Idx) = New FileState With {.Size = Size, .Time = CLng(Hist.AlterDate * 1000), .Attributes = Col(Hist, "Attributes", 0)}
                End If
            Next
        Next
    End Sub

    ''' <summary>The item of a path: "sub\name" for a file, "sub\name\" for a folder.</summary>
    Private Function GetItem(ByVal Key As String) As Item
        Dim it As Item = Nothing
        If m_Items.TryGetValue(Key, it) Then Return it
        Dim IsFolder As Boolean = Key.EndsWith("\")
        Dim Trimmed As String = Key.TrimEnd("\"c)
        Dim Cut As Integer = Trimmed.LastIndexOf("\"c)
        it = New Item With {.IsFolder = IsFolder, .Subfolder = Trimmed.Substring(0, Cut + 1), .Name = Trimmed.Substring(Cut + 1)}
        ReDim it.State(m_Roots.Count - 1), it.Prior(m_Roots.Count - 1), it.Action(m_Roots.Count - 1), it.Saved(m_Roots.Count - 1)
        m_Items.Add(Key, it)
        Return it
    End Function
#End Region

#Region "Listing"
    ''' <summary>
    ''' An FTP root is known from what the last run left on it; an item no longer listed in its folder on
    ''' the server is taken as gone.
    ''' </summary>
    Private Sub CheckFtpRoot(ByVal Idx As Integer)
        Dim Props As SPIFtpProperties = m_Roots(Idx).Ftp
        Dim Client As Object
        If Props.IsSftp Then
            Client = New Rebex.Net.Sftp
            Client.Connect(Props.HostName, Props.PortNumber)
        Else
            Client = New Rebex.Net.Ftp
            Client.Connect(Props.HostName, Props.PortNumber, Nothing, Props.FtpSecurityType)
        End If
        Try
            Client.Login(SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(Props.UserName, 1), SPILicenseLib.SPICrypto.Symmetric.TranslateFrom(Props.UserPassword, 2))
            Dim Base As String = m_Roots(Idx).Path.Substring(m_Roots(Idx).Path.IndexOf("//") + 2)
            Base = Base.Substring(Base.IndexOfAny({"/"c, "\"c}) + 1).Replace("\", "/")
            For Each Folder As IGrouping(Of String, Item) In m_Items.Values.Where(Function(x) x.State(Idx) IsNot Nothing).GroupBy(Function(x) x.Subfolder).ToList
                Dim Names As String() = {}
                Try
                    Names = Client.GetNameList((Base & Folder.Key.Replace("\", "/")).TrimEnd("/"c))
                Catch ex As Exception
                End Try
                For Each it As Item In Folder
                    If Not Names.Contains(it.Name, StringComparer.OrdinalIgnoreCase) Then it.State(Idx) = Nothing
                Next
            Next
        Finally
            Client.Disconnect()
            Client.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Lists the entries of a folder of an agent root that fit Pattern into the items (an archived version
    ''' into the versions of its file) and returns its subfolders.
    ''' </summary>
    Private Function ListFolder(ByVal Idx As Integer, ByVal Subfolder As String, ByVal Pattern As String) As List(Of String)
        Dim Agent As SPIAgentItem = AgentSet(m_Roots(Idx).AgentIdx)
        Dim Folders As New List(Of String)
        Dim ReleasePtr As IntPtr, Size As Integer
        Dim Entry As IntPtr = Agent.SPIAgent_FindFirstFile(m_Roots(Idx).Path & Subfolder & Pattern, ReleasePtr, 0, Size)
        Do While Entry <> IntPtr.Zero
            Dim Head As SPI_FIND_DATA = CType(Runtime.InteropServices.Marshal.PtrToStructure(ReleasePtr, GetType(SPI_FIND_DATA)), SPI_FIND_DATA)
            Dim EntrySize As Integer = Runtime.InteropServices.Marshal.SizeOf(GetType(SPI_FIND_DATA_MEMBER))
            For i As Integer = 0 To Head.NumEntries - 1
                Dim fd As SPI_FIND_DATA_MEMBER = CType(Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(Entry.ToInt64 + i * EntrySize), GetType(SPI_FIND_DATA_MEMBER)), SPI_FIND_DATA_MEMBER)
                If fd.cFileName = "." OrElse fd.cFileName = ".." Then Continue For
                Dim IsFolder As Boolean = (fd.dwFileAttributes And &H10) <> 0
                Dim State As New FileState With {.Size = SPICommon.SPI_IntegersToLong(fd.nFileSizeHigh, fd.nFileSizeLow), .Time = fd.ftLastWriteTime, .Attributes = fd.dwFileAttributes}
                Dim BaseName As String = ""
                Dim v As Version = If(IsFolder, Nothing, ParseVersion(fd.cFileName, BaseName))
                If v IsNot Nothing Then
                    v.Root = Idx : v.State = State
                    GetItem(Subfolder & BaseName).Versions.Add(v)
                    Continue For
                End If
                GetItem(Subfolder & fd.cFileName & If(IsFolder, "\", "")).State(Idx) = State
                If IsFolder Then Folders.Add(Subfolder & fd.cFileName & "\") Else FilesScanned += 1
            Next
            Entry = Agent.SPIAgent_FindNextFile(ReleasePtr, Size)
        Loop
        Return Folders
    End Function

    ''' <summary>The version an archived file's name ("name~NNNNX.~~A") stands for, or Nothing; BaseName gets the file's name.</summary>
    Friend Shared Function ParseVersion(ByVal FileName As String, ByRef BaseName As String) As Version
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(FileName, "^(.+)~(\d{4,})([A-Z]?)\.~~A$")
        If Not m.Success Then Return Nothing
        BaseName = m.Groups(1).Value
        Return New Version With {.Number = CInt(m.Groups(2).Value), .Letter = If(m.Groups(3).Value = "", " "c, m.Groups(3).Value(0)), .FileName = FileName}
    End Function

    ''' <summary>
    ''' The versions of a file (FilePath below the root) on one of the relation's roots, for the preview's
    ''' version list: the file itself as version 0 ("P"), then its archived versions.
    ''' </summary>
    Friend Function ListVersions(ByVal RootNumber As Integer, ByVal FilePath As String) As List(Of Version)
        Dim Paths As New DBTables.RootPathsDataTable
        cAdoNet.FillDataTable("SELECT * FROM RootPaths WHERE RelationId = @RelationId AND RootNumber = @RootNumber", Nothing, , ,
                              {RelationId, RootNumber}, {"@RelationId", "@RootNumber"}, False, Paths)
        If Paths.Count > 0 Then m_Roots.Add(OpenRoot(Paths(0)))
        Dim it As Item = GetItem(FilePath.TrimStart("\"c))
        If m_Roots.Count > 0 AndAlso m_Roots(0).Online AndAlso m_Roots(0).Ftp Is Nothing Then ListFolder(0, it.Subfolder, it.Name & "*")
        Dim List As List(Of Version) = it.Versions.OrderBy(Function(v) v.Number).ToList
        List.Insert(0, New Version With {.Letter = "P"c, .State = If(it.State.FirstOrDefault, New FileState)})
        Return List
    End Function

    ''' <summary>The relation's root paths, each opened through its agent (for a monitor to watch them).</summary>
    Friend Function OpenRoots() As List(Of Root)
        Dim Paths As New DBTables.RootPathsDataTable
        cAdoNet.FillDataTable("SELECT * FROM RootPaths WHERE RelationId = @RelationId ORDER BY RootNumber", Nothing, , , {RelationId}, {"@RelationId"}, False, Paths)
        For Each Row As DBTables.RootPathsRow In Paths
            m_Roots.Add(OpenRoot(Row))
        Next
        Return m_Roots
    End Function

    ''' <summary>Lists a folder of an agent root and, where a rule takes its subfolders, those too.</summary>
    Private Sub ScanRoot(ByVal Idx As Integer, ByVal Subfolder As String)
        If CancelRequested OrElse SkipRelationId = RelationId Then Exit Sub
        Dim r As Root = m_Roots(Idx)
        If r.Ftp IsNot Nothing Then
            Try
                CheckFtpRoot(Idx)
            Catch ex As Exception
                r.Online = False
                NumErrors += 1
                LogJob(EventSeverity.Error, EventCategory.FtpConnection, SPIException.SPI_ExceptionMessage(ex), r.Path, RelationId)
            End Try
            Exit Sub
        End If
        SendProgress(0, 0, "\" & Subfolder, m_Relation.RelationName, 0, m_Started, 0)
        For Each Folder As String In ListFolder(Idx, Subfolder, "*")
            m_FoldersScanned += 1
            Dim Lower As String = ("\" & Folder).ToLower
            If m_Rules.Any(Function(x) x.Masks.MaskIncludesSubfolder(Lower) OrElse x.Masks.AnySubfolderMasks(Lower)) Then ScanRoot(Idx, Folder)
        Next
    End Sub
#End Region

#Region "Rules and methods"
    ''' <summary>The first rule (by number) whose folders, masks, size, dates and attributes take the item; none for a file outside the job's size filter.</summary>
    Private Function FindRule(ByVal it As Item) As Rule
        For Each r As Rule In m_Rules
            If it.IsFolder Then
                If r.Masks.MaskIncludesSubfolder(("\" & it.Subfolder & it.Name & "\").ToLower) Then Return r
                Continue For
            End If
            If Not r.Masks.MaskIncludesSubfolder(("\" & it.Subfolder).ToLower) OrElse Not r.Masks.TestFileMasks(it.Name) Then Continue For
            Dim s As FileState = If(r.Source >= 0 AndAlso it.State(r.Source) IsNot Nothing, it.State(r.Source), it.State.FirstOrDefault(Function(x) x IsNot Nothing))
            If s IsNot Nothing Then
                If (m_SizeFilter > 0 AndAlso s.Size > m_SizeFilter) OrElse (m_SizeFilter < 0 AndAlso s.Size < -m_SizeFilter) Then Return Nothing
                Dim Limit As Decimal = Col(r.Row, "FilterFileSize", 0D)
                If Limit > 0 AndAlso s.Size > Limit Then Continue For
                Dim Written As Date = DateTime.FromFileTimeUtc(s.Time)
                If Written < r.DateLow OrElse Written > r.DateHigh Then Continue For
                Dim Include As Integer = Col(r.Row, "IncludeAttr", 0)
                If Include <> 0 AndAlso (s.Attributes And Include) = 0 Then Continue For
                If (s.Attributes And Col(r.Row, "ExcludeAttr", 0)) <> 0 Then Continue For
                If (Col(r.Row, "Flags", 0) And TSRecordFlags.rrT_ExcludeSysHidden) <> 0 AndAlso (s.Attributes And 6) <> 0 Then Continue For
            End If
            Return r
        Next
        Return Nothing
    End Function

    Private Shared Function Differs(ByVal a As FileState, ByVal b As FileState) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return a IsNot b
        Return a.Size <> b.Size OrElse FileTask.CompareFileTimes(a.Time, b.Time, True) <> 0
    End Function

    ''' <summary>True when a folder above the item is being deleted on the root, so the item goes with it.</summary>
    Private Function UnderDeletedFolder(ByVal it As Item, ByVal Idx As Integer) As Boolean
        Dim p As String = it.Subfolder
        Do While p.Length > 0
            Dim Parent As Item = Nothing
            If m_Items.TryGetValue(p, Parent) AndAlso Parent.Action(Idx) = SyncActions.cDelete Then Return True
            p = p.Substring(0, p.TrimEnd("\"c).LastIndexOf("\"c) + 1)
        Loop
        Return False
    End Function

    ''' <summary>Sets the item's action on each root from its rule's method.</summary>
    Private Sub Decide(ByVal it As Item)
        For i As Integer = 0 To it.Action.Length - 1
            it.Action(i) = SyncActions.cNoFileAction
        Next
        Dim Queue As DBTables.QueueDataTable = cSyncDBAccess.Tables.Queue
        If Queue.Count > 0 AndAlso Not Queue.Any(Function(q) (it.Subfolder & it.Name).StartsWith(Col(q, "QItemSubPath", "").TrimStart("\"c), StringComparison.OrdinalIgnoreCase)) Then Exit Sub
        it.Rule = FindRule(it)
        If it.Rule Is Nothing Then Exit Sub
        Dim Paths As List(Of Integer) = it.Rule.Paths.Where(Function(p) m_Roots(p).Online AndAlso Not UnderDeletedFolder(it, p)).ToList
        Dim Method As Short = it.Rule.Row.Method
        Select Case Method
            Case RuleMethods.Filter
                For Each p As Integer In Paths
                    it.Action(p) = SyncActions.cExcludeFile
                Next
                Exit Sub
            Case RuleMethods.ARCHIVE, RuleMethods.ARCHIVESELECT
                ' Each root of the rule keeps a version of every file that is new or changed since the last run.
                For Each p As Integer In Paths
                    If Not it.IsFolder AndAlso Differs(it.State(p), it.Prior(p)) AndAlso it.State(p) IsNot Nothing Then it.Action(p) = SyncActions.cArchiveCopy
                Next
                Exit Sub
            Case RuleMethods.RestoreBU, RuleMethods.RestoreMR, RuleMethods.RestoreMS
                If Not it.IsFolder Then
                    DecideRestore(it, Paths, Method)
                    Exit Sub
                End If
        End Select
        If IsPeerMethod(Method) Then DecidePeers(it, Paths, Method) Else DecideOneWay(it, Paths, Method)
        ' An archive root keeps the files of a folder deleted elsewhere (each as its deleted version).
        For Each p As Integer In Paths
            If m_Roots(p).IsArchive AndAlso it.IsFolder AndAlso it.Action(p) = SyncActions.cDelete Then it.Action(p) = SyncActions.cArchiveIgnoredDelete
        Next
    End Sub

    ''' <summary>
    ''' Restores from the rule's source (an archive root) the version current at the rule's RestoreDate (none
    ''' set: the newest), the file itself or an archived one. A root that lacks the file gets it; one whose
    ''' copy differs gets it when the version is newer or smaller (RestoreBU), older or larger (RestoreMR), or
    ''' always (RestoreMS).
    ''' </summary>
    Private Sub DecideRestore(ByVal it As Item, ByVal Paths As List(Of Integer), ByVal Method As Short)
        Dim Src As Integer = it.Rule.Source
        If Not Paths.Contains(Src) Then Exit Sub
        Dim RestoreDate As Date = Col(it.Rule.Row, "RestoreDate", #1/1/1900#)
        Dim Latest As Long = If(RestoreDate <= #1/1/1900#, Long.MaxValue, RestoreDate.ToFileTimeUtc)
        Dim Candidates As List(Of Version) = it.Versions.Where(Function(v) v.Root = Src).ToList
        If it.State(Src) IsNot Nothing Then Candidates.Add(New Version With {.Root = Src, .State = it.State(Src)})
        Dim Pick As Version = Candidates.Where(Function(v) v.State.Time <= Latest).OrderByDescending(Function(v) v.State.Time).ThenBy(Function(v) v.Number).FirstOrDefault
        If Pick Is Nothing Then Exit Sub
        it.Source = Src
        it.Version = If(Pick.Number = 0, Nothing, Pick)
        Dim s As FileState = Pick.State
        For Each p As Integer In Paths
            If p = Src Then Continue For
            Dim d As FileState = it.State(p)
            If d Is Nothing Then
                it.Action(p) = SyncActions.cCopy
            ElseIf Differs(s, d) AndAlso (Method = RuleMethods.RestoreMS OrElse
                    If(Method = RuleMethods.RestoreBU, s.Time > d.Time OrElse s.Size < d.Size, s.Time < d.Time OrElse s.Size > d.Size)) Then
                it.Action(p) = SyncActions.cSyncFileToOlder
            End If
        Next
    End Sub

    ''' <summary>
    ''' The actions of the preview the job runs from, as the preview records them: the root marked to copy (or
    ''' move) from is the source (of the version picked, if one was), cSyncFileToNewer and cSyncFileToOlder
    ''' take a copy, a compared file one when its contents differ from the source's, cDelete is deleted, an
    ''' archive root's actions are those of the others; the other roots are left as they are.
    ''' </summary>
    Private Sub TakePreview(ByVal it As Item)
        it.Rule = FindRule(it)
        For p As Integer = 0 To it.Action.Length - 1
            it.Action(p) = SyncActions.cNoFileAction
            Select Case it.Saved(p)
                Case SyncActions.cCopy, SyncActions.cArchive
                    it.Source = p
                    it.Version = it.Versions.FirstOrDefault(Function(v) v.Root = p AndAlso v.Number = it.PickedVersion AndAlso it.PickedVersion <> 0)
                Case SyncActions.cMove : it.Source = p : it.Moved = True
                Case SyncActions.cSyncFileToNewer : it.Action(p) = SyncActions.cCopy
                Case SyncActions.cSyncFileToOlder, SyncActions.cArchiveOverwritten : it.Action(p) = SyncActions.cSyncFileToOlder
                Case SyncActions.cDelete, SyncActions.cDeleteToArchive : it.Action(p) = SyncActions.cDelete
                Case SyncActions.cArchiveCopy : it.Action(p) = it.Saved(p)
            End Select
        Next
        For p As Integer = 0 To it.Action.Length - 1
            If it.Saved(p) = SyncActions.cOverrideCompare AndAlso it.Source >= 0 Then it.Action(p) = If(it.State(p) Is Nothing, SyncActions.cCopy, SyncActions.cOverrideCompare)
        Next
        it.Moved = it.Moved AndAlso it.Action.Any(AddressOf IsCopy)
    End Sub

    ''' <summary>
    ''' From the source to each other root: new items are copied, differing files replaced (Mirror
    ''' Clone Extended only by a newer or larger source); the Mirror methods delete what the source lacks.
    ''' </summary>
    Private Sub DecideOneWay(ByVal it As Item, ByVal Paths As List(Of Integer), ByVal Method As Short)
        Dim Src As Integer = it.Rule.Source
        If Not Paths.Contains(Src) Then Exit Sub
        it.Source = Src
        Dim s As FileState = it.State(Src)
        Dim RuleFlags As Integer = Col(it.Rule.Row, "Flags", 0)
        For Each p As Integer In Paths
            If p = Src Then Continue For
            Dim d As FileState = it.State(p)
            If s IsNot Nothing Then
                If d Is Nothing Then
                    If (RuleFlags And RelRuleFlags.MustExist) <> 0 AndAlso Not it.IsFolder Then Continue For
                    If (RuleFlags And RelRuleFlags.FoldersMustExist) <> 0 AndAlso it.Subfolder.Length > 0 AndAlso
                        (Not m_Items.ContainsKey(it.Subfolder) OrElse m_Items(it.Subfolder).State(p) Is Nothing) Then Continue For
                    it.Action(p) = SyncActions.cCopy
                ElseIf Not it.IsFolder AndAlso Differs(s, d) Then
                    If Method = RuleMethods.REPLICATE_IFNEWERLARGER AndAlso s.Time <= d.Time AndAlso s.Size <= d.Size Then Continue For
                    it.Action(p) = SyncActions.cSyncFileToOlder
                End If
            ElseIf d IsNot Nothing AndAlso (Method = RuleMethods.MERGE_LARGERWINS OrElse Method = RuleMethods.MERGE_SMALLERWINS) Then
                it.Action(p) = SyncActions.cDelete
            End If
        Next
    End Sub

    ''' <summary>
    ''' All roots are peers: the newest (Contribute) or oldest (Resolve Conflicts) copy goes to the others.
    ''' Bidirectional takes the one root that changed since the last run, deletions too, and holds an
    ''' item that changed on more than one root.
    ''' </summary>
    Private Sub DecidePeers(ByVal it As Item, ByVal Paths As List(Of Integer), ByVal Method As Short)
        Dim Existing As List(Of Integer) = Paths.Where(Function(p) it.State(p) IsNot Nothing).ToList
        Dim Winner As Integer = -1
        If Method = RuleMethods.REPLICATE AndAlso Paths.Any(Function(p) it.Prior(p) IsNot Nothing) Then
            Dim Changed As List(Of Integer) = Paths.Where(Function(p) Differs(it.State(p), it.Prior(p))).ToList
            If Changed.Count = 1 Then
                Winner = Changed(0)
                If it.State(Winner) Is Nothing Then
                    For Each p As Integer In Existing
                        it.Action(p) = SyncActions.cDelete
                    Next
                    Exit Sub
                End If
            ElseIf Changed.Count > 1 Then
                If Changed.All(Function(p) Not Differs(it.State(p), it.State(Changed(0)))) Then Exit Sub
                For Each p As Integer In Paths
                    it.Action(p) = SyncActions.cSkip
                Next
                LogJob(EventSeverity.Warning, EventCategory.Synchronization, "Changed on more than one root path since the last run; held.", it.Subfolder & it.Name, RelationId)
                Exit Sub
            End If
        End If
        If Winner < 0 AndAlso Existing.Count > 0 Then
            Winner = Existing(0)
            For Each p As Integer In Existing
                Dim Cmp As Integer = it.State(p).Time.CompareTo(it.State(Winner).Time)
                If (Method = RuleMethods.MERGE_OLDERWINS AndAlso Cmp < 0) OrElse (Method <> RuleMethods.MERGE_OLDERWINS AndAlso Cmp > 0) Then Winner = p
            Next
        End If
        If Winner < 0 Then Exit Sub
        it.Source = Winner
        For Each p As Integer In Paths
            If p = Winner Then Continue For
            If it.State(p) Is Nothing Then
                it.Action(p) = SyncActions.cCopy
            ElseIf Not it.IsFolder AndAlso Differs(it.State(Winner), it.State(p)) Then
                it.Action(p) = SyncActions.cSyncFileToOlder
            End If
        Next
    End Sub
#End Region

#Region "Carrying out"
    ''' <summary>The request that carries out an action on a root: 1 a copy, 2 a delete, 3 a copy where the contents differ, 4 an archive copy in place; 0 none.</summary>
    Private Shared Function Kind(ByVal a As SyncActions) As Integer
        Select Case a
            Case SyncActions.cCopy, SyncActions.cSyncFileToOlder : Return 1
            Case SyncActions.cDelete : Return 2
            Case SyncActions.cOverrideCompare : Return 3
            Case SyncActions.cArchiveCopy : Return 4
        End Select
        Return 0
    End Function

    Private Shared Function KindOf(ByVal Req As FileTaskRequest) As Integer
        If Req.FileAction = ActionRequests.DeleteFile Then Return 2
        If (Req.Flags And FileTaskRequest.RequestFlags.CompareOneCRC) <> 0 Then Return 3
        Return If(Req.ActionPaths.Any(Function(ap) ap.DestinationTypeFlag = FileTaskRequest.DestinationTypeFlags.IsArchive), 4, 1)
    End Function

    Private Shared Function IsCopy(ByVal a As SyncActions) As Boolean
        Return Kind(a) = 1 OrElse Kind(a) = 3
    End Function

    Private Shared Function Category(ByVal it As Item, ByVal a As SyncActions) As EventCategory
        Select Case Kind(a)
            Case 2 : Return EventCategory.ecRemoveFile
            Case 4 : Return EventCategory.ecArchiveFile
        End Select
        If a <> SyncActions.cCopy Then Return EventCategory.ecReplaceFile
        Return If(it.IsFolder, EventCategory.CreateDirectory, EventCategory.ecAddFile)
    End Function

    Private Function ActionText(ByVal a As SyncActions) As String
        Select Case a
            Case SyncActions.cDelete : Return If(TrialRun, "Would delete", "Deleted")
            Case SyncActions.cCopy : Return If(TrialRun, "Would add", "Added")
            Case SyncActions.cArchiveCopy : Return If(TrialRun, "Would archive", "Archived")
            Case Else : Return If(TrialRun, "Would replace", "Replaced")
        End Select
    End Function

    Private Function FullName(ByVal it As Item, ByVal Idx As Integer) As String
        Return m_Roots(Idx).Path & it.Subfolder & it.Name
    End Function

    ''' <summary>Where a copy of the item comes from: its source, or the version of it being restored.</summary>
    Private Function SourceText(ByVal it As Item) As String
        If it.Source < 0 Then Return ""
        Return " from " & m_Roots(it.Source).Path & it.Subfolder & If(it.Version Is Nothing, it.Name, it.Version.FileName)
    End Function

    Private Shared Function SourceState(ByVal it As Item) As FileState
        If it.Version IsNot Nothing Then Return it.Version.State
        Return If(it.Source >= 0, it.State(it.Source), Nothing)
    End Function

    ''' <summary>Counts an action done (or, in a trial run, to be done) by its kind.</summary>
    Private Sub Tally(ByVal it As Item, ByVal p As Integer)
        FilesDone += 1
        Select Case True
            Case it.Action(p) = SyncActions.cDelete AndAlso it.IsFolder : m_FoldersRemoved += 1
            Case it.Action(p) = SyncActions.cDelete : m_Removed += 1
            Case it.IsFolder : m_FoldersAdded += 1
            Case it.Action(p) = SyncActions.cArchiveCopy
            Case it.Action(p) <> SyncActions.cCopy : m_Replaced += 1
            Case Else : m_Added += 1
        End Select
    End Sub

    ''' <summary>The counts of the relation by kind (added, replaced, removed, altered, scanned), of files or of folders.</summary>
    Friend Function Counts(ByVal Folders As Boolean) As Integer()
        If Folders Then Return {m_FoldersAdded, 0, m_FoldersRemoved, 0, m_FoldersScanned}
        Return {m_Added, m_Replaced, m_Removed, 0, FilesScanned}
    End Function

    ''' <summary>Logs every action a trial run found, without carrying it out; BytesCopied adds up what would be copied.</summary>
    Private Sub LogPlanned()
        For Each it As Item In m_Items.Values
            For p As Integer = 0 To m_Roots.Count - 1
                If Kind(it.Action(p)) <> 0 Then
                    Tally(it, p)
                    If IsCopy(it.Action(p)) AndAlso SourceState(it) IsNot Nothing Then BytesCopied += SourceState(it).Size
                    LogJob(EventSeverity.Information, Category(it, it.Action(p)), ActionText(it.Action(p)) & If(IsCopy(it.Action(p)), SourceText(it), ""),
                           FullName(it, p), RelationId)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A request of one kind (see Kind) for the item, to the roots whose action it carries out: from its
    ''' source (a copy), or, for an archive copy in place, from root InPlace to a new version beside it.
    ''' On an archive root the file replaced or deleted is kept as a version.
    ''' </summary>
    Private Function NewRequest(ByVal it As Item, ByVal RequestKind As Integer, Optional ByVal InPlace As Integer = -1) As FileTaskRequest
        Dim Roots As Integer() = If(InPlace < 0, Enumerable.Range(0, m_Roots.Count).ToArray, {InPlace, InPlace})
        Dim Req As New FileTaskRequest(cSPI, Roots.Length)
        For i As Integer = 0 To Roots.Length - 1
            Dim p As Integer = Roots(i)
            With Req.ActionPaths(i)
                .IdxPath = i
                .RootIndex = m_Roots(p).Row.RootNumber
                .RootPath = m_Roots(p).Path
                .AgentIdx = m_Roots(p).AgentIdx
                .ServerName = m_Roots(p).ServerName
                .IsFTP = m_Roots(p).Ftp IsNot Nothing
                .FtpProperties = m_Roots(p).Ftp
                .IsSourcePath = RequestKind <> 2 AndAlso If(InPlace < 0, p = it.Source, i = 0)
                If .IsSourcePath OrElse Kind(it.Action(p)) = RequestKind Then .ActionResult = FileTaskRequest.ActionResults.Busy
                .ArchiveVersion = it.Versions.Where(Function(v) v.Root = p).Select(Function(v) v.Number).DefaultIfEmpty(0).Max
                .ArchiveVersionPrior = .ArchiveVersion
                If InPlace >= 0 AndAlso i = 1 Then
                    .DestinationTypeFlag = FileTaskRequest.DestinationTypeFlags.IsArchive
                ElseIf m_Roots(p).IsArchive Then
                    .Flags = FileTaskRequest.ActionPathFlags.IsArchivePath
                End If
                If RequestKind = 2 AndAlso it.IsFolder Then .Flags = .Flags Or FileTaskRequest.ActionPathFlags.DeleteContents
                Dim s As FileState = If(InPlace < 0, SourceState(it), it.State(p))
                If .IsSourcePath AndAlso s IsNot Nothing Then
                    .SuperOpenParams.CurFileSize = s.Size
                    .SuperOpenParams.CurLastWriteTime = s.Time
                    .SuperOpenParams.CurAttributes = s.Attributes
                End If
                Req.HasFtpActionPath = Req.HasFtpActionPath OrElse (.IsFTP AndAlso .ActionResult = FileTaskRequest.ActionResults.Busy)
            End With
        Next
        With Req
            .FileAction = If(RequestKind = 2, ActionRequests.DeleteFile, ActionRequests.CopyFile)
            .IsFolder = it.IsFolder
            .Subfolder = it.Subfolder
            .PrimaryFileName = it.Name
            .SourcePathIdx = If(RequestKind = 2, -1, If(InPlace < 0, it.Source, 0))
            If RequestKind = 3 Then .Flags = .Flags Or FileTaskRequest.RequestFlags.CompareOneCRC
            .IdxRel = m_IdxRel
            .NodeItemId = m_IdxRel & "|" & it.Subfolder.ToUpper
            .RuleNum = If(it.Rule Is Nothing, 0S, it.Rule.Row.RuleNumber)
            .WhenToProcess = DateTime.UtcNow
        End With
        If it.Version IsNot Nothing AndAlso InPlace < 0 AndAlso RequestKind <> 2 Then Req.ActionPaths(it.Source).FileName = it.Version.FileName
        Return Req
    End Function

    ''' <summary>
    ''' Queues the requests, QueueWindow at most under way at a time, and takes back their results until all are done,
    ''' the job is cancelled or the relation skipped; a stop takes back the results of what was done before it.
    ''' </summary>
    Private Sub CarryOut()
        Dim Items As New Dictionary(Of FileTaskRequest, Item)
        For Each it As Item In m_Items.Values
            For Each RequestKind As Integer In it.Action.Select(AddressOf Kind).Where(Function(k) k <> 0 AndAlso k <> 4).Distinct
                Items.Add(NewRequest(it, RequestKind), it)
            Next
            For p As Integer = 0 To m_Roots.Count - 1
                If Kind(it.Action(p)) = 4 Then Items.Add(NewRequest(it, 4, p), it)
            Next
        Next
        Dim Waiting As New Queue(Of FileTaskRequest)(Items.Keys)
        Dim LastProgress As DateTime = DateTime.MinValue
        Dim Done As Integer
        Do While Done < Items.Count
            Dim Stopping As Boolean = CancelRequested OrElse SkipRelationId = RelationId
            If Stopping Then QMgr.CancelJob(Not CancelRequested)
            Do While Not Stopping AndAlso Waiting.Count > 0 AndAlso Items.Count - Waiting.Count - Done < QueueWindow
                QMgr.QueueFileTaskRequest(Waiting.Dequeue)
            Loop
            QMgr.CompletedRequestReady.WaitOne(If(Stopping, 0, 500))
            Do
                Dim Req As FileTaskRequest = QMgr.GetCompletedFileTskReq()
                If Req Is Nothing Then Exit Do
                If Items.ContainsKey(Req) Then
                    Done += 1
                    Completed(Req, Items(Req))
                    Dim it As Item = Items(Req)
                    If it.Moved AndAlso Not Stopping AndAlso KindOf(Req) = 1 AndAlso
                        Req.ActionPaths.All(Function(ap) ap.IsSourcePath OrElse ap.ActionResult <> FileTaskRequest.ActionResults.Failure) Then
                        it.Moved = False
                        it.Action(it.Source) = SyncActions.cDelete
                        Dim Delete As FileTaskRequest = NewRequest(it, 2)
                        Items.Add(Delete, it)
                        QMgr.QueueFileTaskRequest(Delete)
                    End If
                End If
                Req.Dispose()
            Loop
            If Stopping Then LogStop() : Exit Do
            If (DateTime.UtcNow - LastProgress).TotalSeconds >= 2 Then
                LastProgress = DateTime.UtcNow
                SendProgress(QMgr.BusyActionCount, QMgr.RequestQueueCount, m_Relation.RelationName, "", CInt(100 * Done / Math.Max(Items.Count, 1)), m_Started, BytesCopied)
            End If
            If Waiting.Count = 0 AndAlso QMgr.AllRequestsComplete AndAlso Not QMgr.CompletedRequestAvailable Then Exit Do
        Loop
    End Sub

    ''' <summary>Logs that the job was cancelled or the relation skipped (the skip is then done with).</summary>
    Private Sub LogStop()
        LogJob(EventSeverity.Warning, EventCategory.Synchronization, If(CancelRequested, "The job was cancelled.", "The relation was skipped."), , RelationId)
        If SkipRelationId = RelationId Then SkipRelationId = 0
    End Sub

    ''' <summary>
    ''' Records the result of each path of a finished request, the version an archive root now keeps, and
    ''' what the root now holds. A compared file found to hold the source's data is left as it is.
    ''' </summary>
    Private Sub Completed(ByVal Req As FileTaskRequest, ByVal it As Item)
        Dim RequestKind As Integer = KindOf(Req)
        For Each ap As FileTaskRequest.ActionPath In Req.ActionPaths
            Dim p As Integer = m_Roots.FindIndex(Function(x) x.Row.RootNumber = ap.RootIndex)
            If ap.IsSourcePath OrElse Kind(it.Action(p)) <> RequestKind Then Continue For
            If ap.ActionResult = FileTaskRequest.ActionResults.NoAction Then
                it.Action(p) = SyncActions.cNoFileAction
                Continue For
            End If
            Dim BaseName As String = ""
            Dim Kept As Version = If(ap.ArchiveVersion = ap.ArchiveVersionPrior, Nothing, ParseVersion(If(ap.ArchAttrFileName, ""), BaseName))
            If Kept IsNot Nothing Then
                Kept.Root = p : Kept.State = it.State(p)
                it.Versions.Add(Kept)
            End If
            If ap.ActionResult = FileTaskRequest.ActionResults.Success Then
                Tally(it, p)
                BytesCopied += ap.BytesCopied
                If it.Action(p) = SyncActions.cDelete Then
                    it.State(p) = Nothing
                ElseIf it.IsFolder Then
                    it.State(p) = New FileState With {.Time = DateTime.UtcNow.ToFileTimeUtc, .Attributes = &H10}
                ElseIf RequestKind <> 4 Then
                    it.State(p) = SourceState(it)
                End If
                LogJob(EventSeverity.Information, Category(it, it.Action(p)), ActionText(it.Action(p)) & If(RequestKind = 4, " as " & ap.FileName, If(IsCopy(it.Action(p)), SourceText(it), "")),
                       FullName(it, p), RelationId, , ap.BytesCopied, (Req.TaskFinishTime - Req.TaskStartTime).TotalSeconds, m_Roots(p).ServerName)
            Else
                NumErrors += 1
                it.Action(p) = If(RequestKind = 2, SyncActions.SyncAction_Delete_Error, SyncActions.SyncAction_Add_Error)
                Dim ex As SPIException = If(ap.ResultEx, Req.ex)
                LogJob(If(ex IsNot Nothing AndAlso ex.EventSeverity > EventSeverity.Error, ex.EventSeverity, EventSeverity.Error),
                       If(ex IsNot Nothing AndAlso ex.EventCategory <> EventCategory.None, ex.EventCategory, EventCategory.OpenFileAccess),
                       If(ex IsNot Nothing, ex.Message, ap.ActionResult.ToString), FullName(it, p), RelationId, If(ex IsNot Nothing, ex.ErrNumber, 0), , , m_Roots(p).ServerName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Thins the versions of each file under its rule's archive rule (ArchiveRules, one row an interval): the
    ''' newest, as many as the first interval's MaxDailyVersions (the recent versions), are kept; of the
    ''' others each interval keeps its newest MaxVersions whose data is at most IntervalEnd seconds old (and
    ''' older than the interval before allows); none older than the last interval is kept.
    ''' </summary>
    Private Sub ThinArchives()
        For Each it As Item In m_Items.Values
            If it.Versions.Count = 0 OrElse it.Rule Is Nothing Then Continue For
            Dim RuleId As Integer = Col(it.Rule.Row, "ArchiveRuleId", 0)
            Dim Intervals As List(Of DBTables.ArchiveRulesRow) = cSyncDBAccess.Tables.ArchiveRules.Where(Function(r) r.ArchiveRuleId = RuleId).OrderBy(Function(r) r.IntervalEnd).ToList
            If Intervals.Count = 0 Then Continue For
            For Each OnRoot As IGrouping(Of Integer, Version) In it.Versions.GroupBy(Function(v) v.Root).ToList
                If m_Roots(OnRoot.Key).Ftp IsNot Nothing Then Continue For
                Dim Kept(Intervals.Count - 1) As Integer
                Dim Newest As List(Of Version) = OnRoot.OrderByDescending(Function(v) v.State.Time).ThenByDescending(Function(v) v.Number).ToList
                For i As Integer = Math.Max(Col(Intervals(0), "MaxDailyVersions", 0), 0) To Newest.Count - 1
                    Dim Age As Double = (DateTime.UtcNow - DateTime.FromFileTimeUtc(Newest(i).State.Time)).TotalSeconds
                    Dim n As Integer = Intervals.FindIndex(Function(r) Age <= r.IntervalEnd)
                    If n >= 0 AndAlso Kept(n) < Col(Intervals(n), "MaxVersions", 0) Then
                        Kept(n) += 1
                        Continue For
                    End If
                    Dim Name As String = m_Roots(OnRoot.Key).Path & it.Subfolder & Newest(i).FileName
                    If AgentSet(m_Roots(OnRoot.Key).AgentIdx).SPIAgent_DeleteFile(Name) Then
                        it.Versions.Remove(Newest(i))
                        LogJob(EventSeverity.Information, EventCategory.ecUnarchiveFile, "Removed by the archive rule", Name, RelationId)
                    Else
                        NumErrors += 1
                        LogJob(EventSeverity.Error, EventCategory.ecUnarchiveFile, cSPI.SPIErr_Description, Name, RelationId)
                    End If
                Next
            Next
        Next
    End Sub
#End Region

#Region "Recording"
    ''' <summary>
    ''' An action as the preview reads it: the source of a copy records cCopy, a root that gets a new copy
    ''' cSyncFileToNewer; an archive root's replaced file cArchiveOverwritten, its deleted one cDeleteToArchive.
    ''' </summary>
    Private Function Recorded(ByVal it As Item, ByVal p As Integer) As SyncActions
        If p = it.Source AndAlso it.Action.Any(AddressOf IsCopy) Then Return SyncActions.cCopy
        If it.Action(p) = SyncActions.cCopy Then Return SyncActions.cSyncFileToNewer
        If m_Roots(p).IsArchive AndAlso it.Action(p) = SyncActions.cSyncFileToOlder Then Return SyncActions.cArchiveOverwritten
        If m_Roots(p).IsArchive AndAlso it.Action(p) = SyncActions.cDelete Then Return SyncActions.cDeleteToArchive
        Return it.Action(p)
    End Function

    Private Shared Sub AddRow(ByVal Table As DataTable, ByVal ParamArray NameValues() As Object)
        Dim Row As DataRow = Table.NewRow
        For i As Integer = 0 To UBound(NameValues) Step 2
            Row(CStr(NameValues(i))) = NameValues(i + 1)
        Next
        Table.Rows.Add(Row)
    End Sub

    ''' <summary>
    ''' Replaces the relation's nodes, file actions and file history with this run's: each item (with the
    ''' version it copies from) and, per root, its action and what the root holds after the run (AlterDate 0
    ''' where it is absent). OrigDate and OrigAttr keep what the last run that synchronised left: a trial run
    ''' or preview changes nothing, so it hands on the prior state it found.
    ''' </summary>
    Private Sub SaveHistory()
        Dim Tables As DBTables = cSyncDBAccess.Tables
        For Each t As String In {"FileHistory", "FileActions", "Nodes"}
            cAdoNet.ExecuteCmd("DELETE FROM " & t & " WHERE RelationId = @RelationId", , , {RelationId}, {"@RelationId"})
            Tables.Tables(t).Clear()
        Next
        Dim NodeIds As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {{"", 1}}
        AddRow(Tables.Nodes, "RelationId", RelationId, "NodeId", 1, "ParentNodeId", 0, "NodeName", "", "Flags", 0)
        Dim NodeOf As Func(Of String, Integer) = Nothing
        NodeOf = Function(Folder As String) As Integer
                     If Not NodeIds.ContainsKey(Folder) Then
                         Dim Cut As Integer = Folder.TrimEnd("\"c).LastIndexOf("\"c) + 1
                         Dim Parent As Integer = NodeOf(Folder.Substring(0, Cut))
                         NodeIds(Folder) = NodeIds.Count + 1
                         AddRow(Tables.Nodes, "RelationId", RelationId, "NodeId", NodeIds(Folder), "ParentNodeId", Parent, "NodeName", Folder.Substring(Cut), "Flags", 0)
                     End If
                     Return NodeIds(Folder)
                 End Function
        Dim FileId As Integer = 0
        For Each it As Item In m_Items.Values
            If it.State.All(Function(s) s Is Nothing) AndAlso it.Versions.Count = 0 AndAlso it.Action.All(Function(a) a <> SyncActions.cDelete AndAlso a < SyncActions.cError) Then Continue For
            If it.IsFolder Then NodeOf(it.Subfolder & it.Name & "\")
            Dim NodeId As Integer = NodeOf(it.Subfolder)
            FileId += 1
            Dim HasActions As Boolean = it.Action.Any(Function(a) Kind(a) <> 0 OrElse a >= SyncActions.cError)
            AddRow(Tables.FileActions, "RelationId", RelationId, "FileId", FileId, "NodeId", NodeId, "FileName", it.Name,
                   "Method", CByte(If(it.Rule Is Nothing, 0, it.Rule.Row.Method)), "RuleNumber", CShort(If(it.Rule Is Nothing, 0, it.Rule.Row.RuleNumber)),
                   "SaveHistory", it.Rule IsNot Nothing AndAlso Col(it.Rule.Row, "SaveHistory", False), "ArchiveVersion", If(it.Version Is Nothing, 0, it.Version.Number), "ExecId", ExecId,
                   "Flags", If(it.IsFolder, FileTaskRequest.FileActionsFlags.Folder, 0) Or If(HasActions, FileTaskRequest.FileActionsFlags.Actions, 0))
            For p As Integer = 0 To m_Roots.Count - 1
                Dim s As FileState = it.State(p), o As FileState = If(TrialRun, it.Prior(p), s)
                Dim Action As Byte = CByte(Recorded(it, p))
                AddRow(Tables.FileHistory, "RelationId", RelationId, "FileId", FileId, "RootNumber", m_Roots(p).Row.RootNumber, "NodeId", NodeId,
                       "FileName", it.Name, "FileAction", If(it.IsFolder, CByte(0), Action), "OrigFileAction", CByte(0), "DirAction", If(it.IsFolder, Action, CByte(0)),
                       "OrigDirAction", CByte(0), "Attributes", If(s Is Nothing, If(it.IsFolder, &H10, 0), s.Attributes), "OrigAttr", If(o Is Nothing, 0, o.Attributes),
                       "FileSize", If(s Is Nothing, 0D, CDec(s.Size)), "AlterDate", If(s Is Nothing, 0D, CDec(s.Time) / 1000), "OrigDate", If(o Is Nothing, 0D, CDec(o.Time) / 1000),
                       "CreateDate", 0D, "Flags", 0)
            Next
        Next
        For Each t As DataTable In {Tables.Nodes, Tables.FileActions, Tables.FileHistory}
            cSyncDBAccess.DataAdapterInit(t)
            cSyncDBAccess.DataAdapterUpdate(t)
        Next
        If Not TrialRun AndAlso Tables.Queue.Count > 0 Then
            cAdoNet.ExecuteCmd("DELETE FROM Queue WHERE RelationId = @RelationId AND MonitorId = @MonitorId", , , {RelationId, ScheduleId}, {"@RelationId", "@MonitorId"})
        End If
        cAdoNet.ExecuteCmd("UPDATE RelationRoots SET NextNodeId = @NextNodeId, NextFileId = @NextFileId WHERE RelationId = @RelationId", , ,
                           {NodeIds.Count + 1, FileId + 1, RelationId}, {"@NextNodeId", "@NextFileId", "@RelationId"})
    End Sub

    ''' <summary>The relation is busy with this ExecId while it runs; afterwards its last run and statistics are recorded.</summary>
    Private Sub MarkBusy(ByVal Busy As Boolean)
        If TrialRun Then Exit Sub
        If Busy Then
            cAdoNet.ExecuteCmd("UPDATE RelationRoots SET BusyScheduleId = @ScheduleId, BusyExecId = @ExecId, BusyMachine = @Machine, BusyProcessId = @ProcessId, " &
                               "BusyAgentId = @AgentId, LastExecuted = @Now WHERE RelationId = @RelationId", , ,
                               {If(ScheduleId = 0, -1, ScheduleId), ExecId, cSPI.SPI_GetComputerName, Process.GetCurrentProcess.Id,
                                cSyncAsyncMsgs.LocalAgentId.ToString("B"), m_Started, RelationId},
                               {"@ScheduleId", "@ExecId", "@Machine", "@ProcessId", "@AgentId", "@Now", "@RelationId"})
            Exit Sub
        End If
        Dim Duration As Double = (DateTime.UtcNow - m_Started).TotalSeconds
        cAdoNet.ExecuteCmd("UPDATE RelationRoots SET BusyScheduleId = 0, BusyExecId = 0, BusyMachine = '', BusyProcessId = 0, BusyAgentId = '', " &
                           "LastCompleted = @Now, LastDuration = @Duration, LastNumFiles = @Files, LastNumScanned = @Scanned, " &
                           "LastBytesPerSecond = @Bps, LastScheduleId = @ScheduleId WHERE RelationId = @RelationId", , ,
                           {DateTime.UtcNow, Duration, FilesDone, FilesScanned, If(Duration > 0, BytesCopied / Duration, 0), ScheduleId, RelationId},
                           {"@Now", "@Duration", "@Files", "@Scanned", "@Bps", "@ScheduleId", "@RelationId"})
        cAdoNet.ExecuteCmd("INSERT INTO JobStatistics (ExecId, EventNum, RelationId, ScheduleId, RootNum, Subfolder, FileName, FileAction, IsSource, UsedDeltas, " &
                           "StartTime, CompletionTime, Duration, BytesCopied, BytesDeleted, BytesTransmitted, SourceBytes, SourceBytesForDelta, LocalDeltaBytes, " &
                           "DeltaEfficiency, FoldersAdded, FoldersAltered, FoldersRemoved, FoldersScanned, FilesAdded, FilesReplaced, FilesAltered, FilesRemoved, " &
                           "FilesScanned, NumErrors, NumExceptions, Server, UserId, Flags) VALUES (@ExecId, @EventNum, @RelationId, @ScheduleId, 0, '', '', 0, 0, 0, " &
                           "@Start, @Now, @Duration, @Bytes, 0, @Bytes, @Bytes, 0, 0, 0, @FoldersAdded, 0, @FoldersRemoved, @FoldersScanned, @Added, @Replaced, 0, " &
                           "@Removed, @Scanned, @Errors, 0, @Server, @UserId, 0)", , ,
                           {ExecId, m_IdxRel + 1, RelationId, ScheduleId, m_Started, DateTime.UtcNow, Duration, CDec(BytesCopied), m_FoldersAdded, m_FoldersRemoved,
                            m_FoldersScanned, m_Added, m_Replaced, m_Removed, FilesScanned, NumErrors, cSPI.SPI_GetComputerName, cSPI.SPI_GetLogonId},
                           {"@ExecId", "@EventNum", "@RelationId", "@ScheduleId", "@Start", "@Now", "@Duration", "@Bytes", "@FoldersAdded", "@FoldersRemoved",
                            "@FoldersScanned", "@Added", "@Replaced", "@Removed", "@Scanned", "@Errors", "@Server", "@UserId"})
    End Sub
#End Region

End Class
