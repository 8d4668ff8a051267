Imports System.IO
Imports System.Globalization
Imports System.Reflection
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SPIDBLib
Imports SyncDBLib

''' <summary>
''' The suite's shared object cSyncCommon: program ids, the user's options, control values, the
''' database identity and token, the event log, the SQL of the log jobs, schedule times, and the
''' starting of the suite's other programs.
''' </summary>
Partial Public Class SyncCommon
    Implements IDisposable

    Private cSPI As SPICommon
    Private m_SyncDBAccess As SyncDBAccess
    Private ReadOnly m_EventsToDatabase As Boolean
    Private m_DatabaseGUID As String = ""

    Public Property HelpNamespace As String = ""
    Public Property NTLogLevel As EventSeverity = EventSeverity.Error

    ' The user's options (SyncOptionsGet / SyncOptionsSet).
    Public Property OptTraceUserInterface As Boolean
    Public Property OptUITraceFolder As String = ""
    Public Property optSmallButtons As Boolean
    Public Property optSmallTreeIcons As Boolean
    Public Property optConfirmDelete As Boolean = True
    Public Property optConfirmCancel As Boolean = True
    Public Property optPreviewPrompt As Boolean = True
    Public Property HideFrameworkVersionDialog As Boolean

    ''' <param name="EventsToDatabase">LogEvent also writes the events into JobLog.</param>
    ''' <param name="DBAccess">The caller's tables; its connection is the database used here.</param>
    Public Sub New(ByVal clsSPI As SPICommon, ByVal EventsToDatabase As Boolean, Optional ByVal DBAccess As SyncDBAccess = Nothing)
        cSPI = clsSPI
        m_EventsToDatabase = EventsToDatabase
        m_SyncDBAccess = DBAccess
        If DBAccess IsNot Nothing Then MSyncCommon.cSyncDBAccess = DBAccess
        If DBAccess IsNot Nothing Then MSyncCommon.cSyncCommon = Me
    End Sub

    Public ReadOnly Property cSyncDBAccess As SyncDBAccess
        Get
            Return m_SyncDBAccess
        End Get
    End Property

    ''' <summary>The connection of cSyncDBAccess.</summary>
    Public ReadOnly Property cAdoNet As SPIAdoNet
        Get
            If m_SyncDBAccess Is Nothing Then Return Nothing
            Return m_SyncDBAccess.AdoNet
        End Get
    End Property

    Private ReadOnly Property HaveDatabase As Boolean
        Get
            Dim AdoNet As SPIAdoNet = cAdoNet
            Return AdoNet IsNot Nothing AndAlso (AdoNet.IsSqlServer OrElse AdoNet.IsJet)
        End Get
    End Property

    Friend ReadOnly Property SPI As SPICommon
        Get
            Return cSPI
        End Get
    End Property

#Region "Program ids"
    ' The id each program registers with (cSPI.AgentAppCode) and sends as MsgApp.
    Public ReadOnly Property ProgIdDesktop As AgentPgmIDs
        Get
            Return AgentPgmIDs.PgmID_SyncAsyncMsgs
        End Get
    End Property

    Public ReadOnly Property ProgIdScheduler As AgentPgmIDs
        Get
            Return AgentPgmIDs.Scheduler
        End Get
    End Property

    Public ReadOnly Property ProgIdStatus As AgentPgmIDs
        Get
            Return AgentPgmIDs.SyncStatus
        End Get
    End Property

    Public ReadOnly Property ProgIdStatusD As AgentPgmIDs
        Get
            Return AgentPgmIDs.AgtSyncStatusD
        End Get
    End Property

    Public ReadOnly Property ProgIdPreview As AgentPgmIDs
        Get
            Return AgentPgmIDs.cSPIAgentDummy
        End Get
    End Property

    Public ReadOnly Property ProgIdCmd As AgentPgmIDs
        Get
            Return AgentPgmIDs.SyncNT
        End Get
    End Property

    ''' <summary>The job runner SyncFiles: id 12, whose closed logons the database copy keeps with the scheduler's.</summary>
    Public ReadOnly Property ProgIdSyncFiles As AgentPgmIDs
        Get
            Return CType(12, AgentPgmIDs)
        End Get
    End Property
#End Region

#Region "Help, notification and events"
    ''' <summary>The help file beside the program, in the user's language when there is one.</summary>
    Public Sub SetHelpNamespace()
        Dim Language As String = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName.ToLower
        HelpNamespace = AppPath & Language & Path.DirectorySeparatorChar & cSPI.ProductName & "." & Language & ".chm"
        If Not File.Exists(HelpNamespace) Then HelpNamespace = AppPath & cSPI.ProductName & ".chm"
    End Sub

    Public Sub DebugNotify(Optional ByVal Msg As String = "", Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                           Optional ByVal ClearError As Boolean = False, Optional ByVal Desc As String = "", _
                           Optional ByVal Suffix As String = "", Optional ByVal Exception As Exception = Nothing)
        Msg = Desc & Msg & Suffix
        If Exception IsNot Nothing Then
            cSPI.SPI_DebugNotify(Exception, Msg, Style)
            If ClearError Then cSPI.SPI_ErrClear()
        Else
            cSPI.SPI_DebugNotify(Msg, Style, ClearError)
        End If
    End Sub

    Public Sub DebugNotify(ByVal Exception As Exception, Optional ByVal Msg As String = "", Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Critical)
        cSPI.SPI_DebugNotify(Exception, Msg, Style)
    End Sub

    ''' <summary>
    ''' Records an event: in the trace log; in the system event log from NTLogLevel up (or with
    ''' SystemLog); in JobLog (ExecId 0) from the control value JobLogLevel up, or with ForceEntry.
    ''' MsgBoxOnMainThread is shown to the user as well. Reserved* are taken for the callers' call shape.
    ''' </summary>
    Public Sub LogEvent(ByVal EventSeverity As EventSeverity, ByVal EventCategory As EventCategory, ByVal EventDesc As String, _
                        Optional ByVal FileName As String = "", Optional ByVal ForceEntry As Boolean = False, _
                        Optional ByVal AgentName As String = "", Optional ByVal Reserved1 As Boolean = False, _
                        Optional ByVal BytesCopied As Long = 0, Optional ByVal Duration As Double = 0, _
                        Optional ByVal MsgNum As Integer = -1, Optional ByVal Reserved2 As Boolean = False, _
                        Optional ByVal SystemLog As Boolean = False, Optional ByVal ErrNum As Integer = 0)
        Try
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(String.Format("LogEvent {0}/{1}: {2} {3}", EventSeverity, EventCategory, EventDesc, FileName))
            If EventSeverity = EventSeverity.MsgBoxOnMainThread Then cSPI.SPIMsgBox(EventDesc, MsgBoxStyle.Exclamation)
            If SystemLog OrElse EventSeverity >= NTLogLevel Then
                cSPI.SPI_LogEvent(EventDesc & If(Len(FileName) > 0, " " & FileName, ""), _
                                  If(EventSeverity >= EventSeverity.Error, EventLogEntryType.Error, _
                                     If(EventSeverity >= EventSeverity.Warning, EventLogEntryType.Warning, EventLogEntryType.Information)))
            End If
            If Not m_EventsToDatabase OrElse Not HaveDatabase Then Exit Sub
            If Not ForceEntry AndAlso EventSeverity < CInt(SyncControlValueGet("JobLogLevel", CInt(EventSeverity.Warning))) Then Exit Sub
            cAdoNet.ExecuteCmd("INSERT INTO JobLog (ExecId, EventNum, EventTime, EventSeverity, EventCategory, ErrNum, MsgNum, EventDesc, " & _
                               "EventSource, FileName, AgentName, UserId, ScheduleId, RelationId, Duration, BytesCopied, Flags, EventDesc2, FileName2) VALUES " & _
                               "(0, 0, @EventTime, @EventSeverity, @EventCategory, @ErrNum, @MsgNum, @EventDesc, @EventSource, @FileName, " & _
                               "@AgentName, @UserId, 0, 0, @Duration, @BytesCopied, 0, '', '')", , , _
                               New Object() {Date.UtcNow, CShort(EventSeverity), CShort(EventCategory), ErrNum, Math.Max(MsgNum, 0), EventDesc, _
                                             cSPI.SPI_ProgramName, FileName, AgentName, cSPI.SPI_GetLogonId, Duration, CDec(BytesCopied)}, _
                               New String() {"@EventTime", "@EventSeverity", "@EventCategory", "@ErrNum", "@MsgNum", "@EventDesc", _
                                             "@EventSource", "@FileName", "@AgentName", "@UserId", "@Duration", "@BytesCopied"})
        Catch ex As Exception
            cSPI.cSPILog.InsertMsg("LogEvent failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Records an SPIException as the event above does.</summary>
    Public Sub LogEvent(ByVal SPIException As SPIException, ByVal AgentName As String, ByVal FileName As String, ByVal ForceEntry As Boolean, _
                        Optional ByVal BytesCopied As Long = 0, Optional ByVal Duration As Double = 0, _
                        Optional ByVal LogTo As SyncDBAccess.LogType = SyncDBAccess.LogType.cLog)
        If SPIException Is Nothing Then Exit Sub
        LogEvent(SPIException.EventSeverity, SPIException.EventCategory, SPIException.Message, FileName, ForceEntry, AgentName, _
                 False, BytesCopied, Duration, -1, False, False, SPIException.ErrNumber)
    End Sub
#End Region

#Region "Options and control values"
    ''' <summary>The options file shared by the suite's programs (row ProductId 0 holds the settings).</summary>
    Private ReadOnly Property OptionsFile As String
        Get
            Return cSPI.SharedDataFolder & Path.DirectorySeparatorChar & "BravaDor" & Path.DirectorySeparatorChar & _
                   cSPI.ProductName & Path.DirectorySeparatorChar & "Options.xml"
        End Get
    End Property

    Private Function OptionsTable() As DataTable
        Dim Options As New DataTable("Options")
        If File.Exists(OptionsFile) Then
            Options.ReadXml(OptionsFile)
        Else
            Options.Columns.Add("ProductId", GetType(Integer))
            Options.PrimaryKey = New DataColumn() {Options.Columns("ProductId")}
        End If
        Return Options
    End Function

    ''' <summary>Reads the user's options from the options file; options not stored keep their values.</summary>
    Public Sub SyncOptionsGet()
        Try
            Using Options As DataTable = OptionsTable()
                Dim Row As DataRow = Options.Rows.Find(0)
                If Row Is Nothing Then Exit Sub
                For Each Name As String In OptionNames
                    If Options.Columns.Contains(Name) AndAlso Not IsDBNull(Row(Name)) Then
                        Dim Prop As PropertyInfo = OptionProperty(Name)
                        Prop.SetValue(Me, Convert.ChangeType(Row(Name), Prop.PropertyType, CultureInfo.InvariantCulture))
                    End If
                Next
            End Using
        Catch ex As Exception
            DebugNotify(ex)
        End Try
    End Sub

    ''' <summary>Writes the user's options into the options file, keeping what else it holds.</summary>
    Public Sub SyncOptionsSet()
        Try
            Using Options As DataTable = OptionsTable()
                Dim Row As DataRow = Options.Rows.Find(0)
                If Row Is Nothing Then
                    Row = Options.NewRow
                    Row("ProductId") = 0
                    Options.Rows.Add(Row)
                End If
                For Each Name As String In OptionNames
                    Dim Prop As PropertyInfo = OptionProperty(Name)
                    If Not Options.Columns.Contains(Name) Then Options.Columns.Add(Name, Prop.PropertyType)
                    Row(Name) = Prop.GetValue(Me)
                Next
                Directory.CreateDirectory(Path.GetDirectoryName(OptionsFile))
                Options.WriteXml(OptionsFile, XmlWriteMode.WriteSchema)
            End Using
        Catch ex As Exception
            DebugNotify(ex)
        End Try
    End Sub

    Private Shared ReadOnly OptionNames() As String = {"TraceUserInterface", "UITraceFolder", "SmallButtons", "SmallTreeIcons", _
                                                       "ConfirmDelete", "ConfirmCancel", "PreviewPrompt", "HideFrameworkVersionDialog"}

    Private Shared Function OptionProperty(ByVal Name As String) As PropertyInfo
        Select Case Name
            Case "TraceUserInterface", "UITraceFolder" : Return GetType(SyncCommon).GetProperty("Opt" & Name)
            Case "HideFrameworkVersionDialog" : Return GetType(SyncCommon).GetProperty(Name)
            Case Else : Return GetType(SyncCommon).GetProperty("opt" & Name)
        End Select
    End Function

    ''' <summary>
    ''' A value of the SPI_Control table as the type of DefaultValue; the default when it is not
    ''' stored or there is no database. MinValue is taken for the callers' call shape.
    ''' </summary>
    Public Function SyncControlValueGet(Of T)(ByVal ItemName As String, ByVal DefaultValue As T, Optional ByVal MinValue As Object = Nothing) As T
        If Not HaveDatabase Then Return DefaultValue
        Dim Value As Object = cAdoNet.ControlValueGet(ItemName, DefaultValue)
        If Value Is Nothing OrElse GetType(T) Is GetType(Object) Then Return CType(Value, T)
        Return CType(Convert.ChangeType(Value, GetType(T), CultureInfo.InvariantCulture), T)
    End Function

    Public Function SyncControlValueSetObj(ByVal ItemName As String, ByVal Value As Object) As Boolean
        If Not HaveDatabase Then Return False
        Return cAdoNet.ControlValueSet(ItemName, Value)
    End Function
#End Region

#Region "Database identity, token and lock folder"
    ''' <summary>
    ''' The database's GUID ("{...}"), kept in the control value DatabaseGUID; a database without one
    ''' gets a new one. Refresh reads it again (after switching databases).
    ''' </summary>
    Public Function GetDatabaseGUID(Optional ByVal Refresh As Boolean = False) As String
        If Refresh Then m_DatabaseGUID = ""
        If Len(m_DatabaseGUID) > 0 OrElse Not HaveDatabase Then Return m_DatabaseGUID
        Dim Stored As String = CStr(cAdoNet.ControlValueGet("DatabaseGUID", ""))
        Dim DBGuid As Guid
        If Not Guid.TryParse(Stored, DBGuid) Then
            DBGuid = Guid.NewGuid
            cAdoNet.ControlValueSet("DatabaseGUID", DBGuid.ToString("B"))
        End If
        m_DatabaseGUID = DBGuid.ToString("B")
        Return m_DatabaseGUID
    End Function

    ''' <summary>
    ''' Waits (up to 30 s) until the database's control value Token has reached Token, that is
    ''' until the change that took it is committed. TokenUsed gets the value read. False when the
    ''' token is not reached or cannot be read.
    ''' </summary>
    Public Function WaitForToken(ByVal Token As Integer, Optional ByRef TokenUsed As Integer = 0) As Boolean
        Dim Until As Date = Date.UtcNow.AddSeconds(30)
        Try
            If Not HaveDatabase Then Return False
            Do
                TokenUsed = CInt(cAdoNet.ControlValueGet("Token", 0))
                If TokenUsed >= Token Then Return True
                If Date.UtcNow > Until Then Return False
                Threading.Thread.Sleep(200)
            Loop
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, EventSeverity.None, EventCategory.None, ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The folder of the busy objects' lock files: the control value LockFolder, or for a Jet
    ''' database the folder of its file.
    ''' </summary>
    Public Function LockPathBasePath() As String
        If Not HaveDatabase Then Return ""
        Dim Folder As String = cAdoNet.LockPath
        If Len(Folder) = 0 AndAlso cAdoNet.IsJet Then Folder = cSPI.SPI_GetDirFromPath(cAdoNet.JetPath, True)
        Return Folder
    End Function

    ''' <summary>
    ''' The check value of a RootPaths row, stored in its Security column: it ties the root to its
    ''' relation, number, server, agent and flags.
    ''' </summary>
    Public Function RootPaths_Security_Calc(ByVal RelationId As Integer, ByVal RootNumber As Integer, ByVal ServerId As Integer, _
                                            ByVal AgentId As Integer, ByVal Flags As Integer) As Long
        Dim Result As Long = 17
        For Each Value As Integer In {RelationId, RootNumber, ServerId, AgentId, Flags}
            Result = (Result * 31 + (Value And &HFFFFFFFFL)) Mod 2147483647L
        Next
        Return Result
    End Function
#End Region

#Region "Rule method names and SQL"
    ''' <summary>The display name of a rule method; method 1 is named Backup when the relation has an archive path.</summary>
    Public Function MethodName(ByVal Method As RuleMethods, ByVal HasArchivePath As Boolean) As String
        Dim Name As String
        Select Case Method
            Case RuleMethods.Synchronize_Clone : Name = If(HasArchivePath, NameOf(RuleMethods.Backup), NameOf(RuleMethods.Synchronize_Clone))
            Case RuleMethods.Contribute_Clone : Name = NameOf(RuleMethods.Contribute_Clone)
            Case RuleMethods.Contribute_Clone_Resolve_Conflicts : Name = NameOf(RuleMethods.Contribute_Clone_Resolve_Conflicts)
            Case RuleMethods.Mirror_Clone_Select_Paths_to_Delete : Name = NameOf(RuleMethods.Mirror_Clone_Select_Paths_to_Delete)
            Case RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination : Name = NameOf(RuleMethods.Mirror_Clone_Delete_all_Root_Paths_not_Selected_as_Destination)
            Case RuleMethods.Filter : Name = NameOf(RuleMethods.Filter)
            Case RuleMethods.PreserveFileInfo : Name = NameOf(RuleMethods.PreserveFileInfo)
            Case RuleMethods.BackupRestoreSet : Name = NameOf(RuleMethods.BackupRestoreSet)
            Case RuleMethods.Mirror_Clone_Extended : Name = NameOf(RuleMethods.Mirror_Clone_Extended)
            Case RuleMethods.Bidirectional_hold_on_conflict : Name = NameOf(RuleMethods.Bidirectional_hold_on_conflict)
            Case RuleMethods.RestoreBU : Name = NameOf(RuleMethods.RestoreBU)
            Case RuleMethods.RestoreMR : Name = NameOf(RuleMethods.RestoreMR)
            Case RuleMethods.RestoreMS : Name = NameOf(RuleMethods.RestoreMS)
            Case RuleMethods.ReadOnCETARG : Name = NameOf(RuleMethods.ReadOnCETARG)
            Case RuleMethods.CrcOnCETARG : Name = NameOf(RuleMethods.CrcOnCETARG)
            Case Else : Return CStr(CShort(Method))
        End Select
        Return Name.Replace("_", " ")
    End Function

    ''' <summary>
    ''' The text of a statement. With ParamsAreNames, Params holds the parameter names to put in
    ''' (a stored procedure's text); else the values, put in as literals of the database's SQL: only
    ''' numbers and dates, so the text cannot be changed by them. AdoNet defaults to cAdoNet.
    ''' </summary>
    Public Function GetSQL(ByVal Statement As EvriNorSQL, ByVal ParamsAreNames As Boolean, Optional ByVal Params() As Object = Nothing, _
                           Optional ByVal AdoNet As SPIAdoNet = Nothing) As String
        Dim Text As String
        Select Case Statement
            Case EvriNorSQL.SQL_OPER_DELETE
                Text = "DELETE FROM JobLog WHERE ExecId = {0}"
            Case EvriNorSQL.SQL_OPER_DELETEOLDSTATS
                Text = "DELETE FROM JobStatistics WHERE StartTime < {0}"
            Case EvriNorSQL.SQL_OPER_DELETEJOBLOGBY
                Text = "DELETE FROM JobLog WHERE EventTime < {0} AND EventSeverity < {1} AND ScheduleId <> 0"
            Case EvriNorSQL.SQL_OPER_DELETEJOBLOGBY_INCLUDEUNSCHED
                Text = "DELETE FROM JobLog WHERE EventTime < {0} AND EventSeverity < {1}"
            Case EvriNorSQL.SQL_OPER_DELETEFILTERBY_EVENT
                Text = "DELETE FROM JobLog WHERE ExecId = {0} AND EventSeverity < {1}"
            Case EvriNorSQL.SQL_OPER_SELECTNEXT
                Text = "SELECT * FROM Schedules ORDER BY NextExecution"
            Case EvriNorSQL.SQL_OPER_SELECT_JOBLOGSUMMARY
                Text = "SELECT ExecId, ScheduleId, RelationId, MIN(EventTime) AS StartTime, MAX(EventTime) AS EndTime, " & _
                       "MAX(EventSeverity) AS MaxSeverity, COUNT(*) AS NumEvents FROM JobLog " & _
                       "WHERE ({0} = 0 OR ScheduleId = {0}) AND ({1} = 0 OR RelationId = {1}) AND EventTime >= {2} AND EventTime <= {3} " & _
                       "GROUP BY ExecId, ScheduleId, RelationId ORDER BY ExecId DESC"
            Case EvriNorSQL.SQL_OPER_DELETEJOBLOGSTARTLINES
                Text = "DELETE FROM JobLog WHERE EventTime < {0} AND EventNum = 1"
            Case EvriNorSQL.SQL_OPER_DELETEMISSINGALERTS
                Text = "DELETE FROM AlertData WHERE AlertProfile NOT IN (SELECT ProfileID FROM SmtpProfiles)"
            Case Else
                Throw New ArgumentOutOfRangeException("Statement", Statement, "No such statement.")
        End Select
        If Params Is Nothing Then Return Text
        Dim Inserts(UBound(Params)) As Object
        For i As Integer = 0 To UBound(Params)
            If ParamsAreNames Then
                Inserts(i) = CStr(Params(i))
            ElseIf TypeOf Params(i) Is Date Then
                Inserts(i) = If(AdoNet, cAdoNet).SQLDateTime(CDate(Params(i)))
            Else
                Inserts(i) = CDec(Params(i)).ToString(CultureInfo.InvariantCulture)
            End If
        Next
        Return String.Format(Text, Inserts)
    End Function
#End Region

#Region "Starting the suite's programs"
    ''' <summary>The folder of the running program, where the suite's programs sit side by side.</summary>
    Private ReadOnly Property AppPath As String
        Get
            Return cSPI.SPI_GetAppPath()
        End Get
    End Property

    ''' <summary>
    ''' Starts a command line (the program, in quotes when its path has spaces, then its switches)
    ''' and goes on without waiting. Returns the process, or Nothing when it could not be started.
    ''' </summary>
    Public Function AsyncShell(ByVal CmdText As String) As Process
        Dim Program As String
        Dim Arguments As String = ""
        Try
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("AsyncShell: " & CmdText, True, True)
            CmdText = Trim(CmdText)
            If CmdText.StartsWith("""") Then
                Dim Quote As Integer = CmdText.IndexOf(""""c, 1)
                If Quote < 0 Then Quote = CmdText.Length
                Program = CmdText.Substring(1, Quote - 1)
                If Quote < CmdText.Length Then Arguments = CmdText.Substring(Quote + 1)
            Else
                Dim ExeEnd As Integer = CmdText.IndexOf(".exe", StringComparison.OrdinalIgnoreCase)
                If ExeEnd < 0 Then ExeEnd = CmdText.IndexOf(" "c) Else ExeEnd += 4
                If ExeEnd < 0 Then ExeEnd = CmdText.Length
                Program = CmdText.Substring(0, ExeEnd)
                Arguments = CmdText.Substring(ExeEnd)
            End If
            Dim StartInfo As New ProcessStartInfo(Program, Trim(Arguments))
            StartInfo.UseShellExecute = False
            StartInfo.WorkingDirectory = AppPath
            Return Process.Start(StartInfo)
        Catch ex As Exception
            DebugNotify(ex, CmdText, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts the job log viewer (SyncLog.exe, MProLog.exe for MigratePro) beside the program with
    ''' Parameters (e.g. "/X&lt;ExecId&gt;") and the database: /J"file" for Jet, else /D"db" /I"server".
    ''' Parameters comes back with the database switches.
    ''' </summary>
    Public Function ShowJobLog(Optional ByRef Parameters As String = "") As Process
        Dim Program As String = AppPath & If(cSPI.SPI_ProductId = ProductIds.MigratePro, "MPro", "Sync") & "Log.exe"
        Dim AdoNet As SPIAdoNet = cAdoNet
        If AdoNet IsNot Nothing AndAlso AdoNet.IsJet Then
            If Not File.Exists(AdoNet.JetPath) Then
                cSPI.SPIMsgBox(String.Format("The database {0} is not there; the job log cannot be shown.", AdoNet.JetPath), MsgBoxStyle.OkOnly)
                Return Nothing
            End If
            Parameters &= " /J""" & AdoNet.JetPath & """"
        ElseIf AdoNet IsNot Nothing AndAlso AdoNet.IsSqlServer Then
            Parameters &= " /D""" & AdoNet.SQLDBName & """ /I""" & AdoNet.SQLServerName & """"
        End If
        Return AsyncShell("""" & Program & """ " & Parameters)
    End Function
#End Region

#Region "Schedules"
    ''' <summary>
    ''' Sets the next run of a recurring schedule after now (status W), of a monitor the opening of
    ''' its next window; a schedule that runs once keeps its status. With Missed, the event that tells
    ''' of the missed run comes back in EventSeverity, EventCategory and EventDesc (else EventSeverity
    ''' None). Returns True when a next run was set.
    ''' </summary>
    Public Function Reschedule(ByRef EventSeverity As EventSeverity, ByRef EventCategory As EventCategory, ByRef EventDesc As String, _
                               ByVal Schedule As DBTables.SchedulesRow, Optional ByVal Missed As Boolean = False) As Boolean
        Dim WasDue As Date = Field(Schedule, "NextExecution", Date.MinValue)
        Dim NextRun As Date = Date.MinValue
        EventSeverity = EventSeverity.None
        EventCategory = EventCategory.None
        EventDesc = ""
        If Field(Schedule, "ScheduleType", CByte(0)) <> 0 Then
            NextRun = MonitorWindows(Schedule, Date.Now).Select(Function(w) w.Key).Where(Function(Start) Start > Date.Now).DefaultIfEmpty(Date.MinValue).Min
        ElseIf Field(Schedule, "SchedInterval", CByte(0)) <> 0 Then
            NextRun = NextScheduleRun(Schedule, Date.Now)
        End If
        If NextRun <> Date.MinValue Then
            Schedule.NextExecution = NextRun
            Schedule.Status = "W"
        End If
        If Missed Then
            EventSeverity = EventSeverity.Warning
            EventCategory = EventCategory.Scheduler
            EventDesc = String.Format("Schedule {0} missed its run at {1}; ", Field(Schedule, "ScheduleName", ""), WasDue) & _
                        If(NextRun = Date.MinValue, "it is not run again.", "its next run is at " & NextRun.ToString & ".")
        End If
        Return NextRun <> Date.MinValue
    End Function

    ''' <summary>
    ''' The windows of a monitor (its MonitorIntervals) from the day before At to a week after, as start and
    ''' end: on each day its Weekdays (one digit a day, Sunday first) check, from StartTime to EndTime,
    ''' seconds after midnight (an EndTime past 86400 ends on the next day). Filters, when given, gets the
    ''' FilterFileSize of each window's interval, in the same order.
    ''' </summary>
    Private Function MonitorWindows(ByVal Monitor As DBTables.SchedulesRow, ByVal At As Date, Optional ByVal Filters As List(Of Decimal) = Nothing) As List(Of KeyValuePair(Of Date, Date))
        Dim Intervals As New DBTables.MonitorIntervalsDataTable
        cAdoNet.FillDataTable("SELECT * FROM MonitorIntervals WHERE ScheduleId = @ScheduleId", Nothing, , , {Monitor.ScheduleId}, {"@ScheduleId"}, False, Intervals)
        Dim Windows As New List(Of KeyValuePair(Of Date, Date))
        For d As Integer = -1 To 8
            Dim Day As Date = At.Date.AddDays(d)
            For Each Interval As DBTables.MonitorIntervalsRow In Intervals
                If DayIsChecked(Field(Interval, "Weekdays", ""), Weekday(Day)) Then
                    Windows.Add(New KeyValuePair(Of Date, Date)(Day.AddSeconds(Interval.StartTime), Day.AddSeconds(Interval.EndTime)))
                    If Filters IsNot Nothing Then Filters.Add(Field(Interval, "FilterFileSize", 0D))
                End If
            Next
        Next
        Return Windows
    End Function

    ''' <summary>
    ''' The end of the monitor's window open at At, run on through the windows that open before it ends;
    ''' Date.MinValue when none is open.
    ''' </summary>
    Public Function MonitorWindowEnd(ByVal Monitor As DBTables.SchedulesRow, ByVal At As Date) As Date
        Dim Windows As List(Of KeyValuePair(Of Date, Date)) = MonitorWindows(Monitor, At)
        Dim WindowEnd As Date = Date.MinValue, Open As Date = At
        Do
            Dim t As Date = Open
            Open = Windows.Where(Function(w) w.Key <= t AndAlso w.Value > t).Select(Function(w) w.Value).DefaultIfEmpty(Date.MinValue).Max
            If Open <= WindowEnd Then Return WindowEnd
            WindowEnd = Open
        Loop
    End Function

    ''' <summary>The file-size filter (FilterFileSize) of the monitor's window open at At that sets one; 0 when none does.</summary>
    Public Function MonitorWindowFilter(ByVal Monitor As DBTables.SchedulesRow, ByVal At As Date) As Decimal
        Dim Filters As New List(Of Decimal)
        Dim Windows As List(Of KeyValuePair(Of Date, Date)) = MonitorWindows(Monitor, At, Filters)
        Return Enumerable.Range(0, Windows.Count).Where(Function(i) Windows(i).Key <= At AndAlso Windows(i).Value > At AndAlso Filters(i) <> 0).Select(Function(i) Filters(i)).FirstOrDefault
    End Function

    ''' <summary>The first run of a schedule after After (within five years), or Date.MinValue.</summary>
    Friend Shared Function NextScheduleRun(ByVal Schedule As DBTables.SchedulesRow, ByVal After As Date) As Date
        Dim Times As New List(Of Double)
        Dim RunTime As Double = Field(Schedule, "RunTime", 0.0)
        If RunTime <= 0 Then RunTime = Field(Schedule, "NextExecution", After).TimeOfDay.TotalSeconds
        Times.Add(RunTime)
        Dim Interval As Double = Field(Schedule, "RepeatInterval", 0.0)
        If Field(Schedule, "Repeat", CByte(0)) <> 0 AndAlso Interval > 0 Then
            Dim RepeatUntil As Double = Field(Schedule, "RepeatUntil", 0.0)
            Dim Last As Double = If(RepeatUntil > RunTime, Math.Min(RepeatUntil, 86399), 86399)
            Dim t As Double = RunTime + Interval
            Do While t <= Last
                Times.Add(t)
                t += Interval
            Loop
        End If
        Dim Weekdays As String = Field(Schedule, "Weekdays", ""), Weeks As String = Field(Schedule, "Weeks", "")
        Dim Days As String = Field(Schedule, "Days", ""), Months As String = Field(Schedule, "Months", "")
        Dim Day As Date = After.Date
        Do While Day <= After.Date.AddYears(5)
            If DayIsChecked(Weekdays, Weekday(Day)) AndAlso DayIsChecked(Weeks, (Day.Day - 1) \ 7 + 1) AndAlso DayIsChecked(Months, Day.Month) AndAlso _
               (DayIsChecked(Days, Day.Day) OrElse (Len(Days) > 0 AndAlso Day.AddDays(1).Day = 1 AndAlso DayIsChecked(Days, 32))) Then
                For Each Seconds As Double In Times
                    If Day.AddSeconds(Seconds) > After Then Return Day.AddSeconds(Seconds)
                Next
            End If
            Day = Day.AddDays(1)
        Loop
        Return Date.MinValue
    End Function

    Private Shared Function Field(Of T)(ByVal Row As DataRow, ByVal Name As String, ByVal DefaultValue As T) As T
        If IsDBNull(Row(Name)) Then Return DefaultValue
        Return CType(Row(Name), T)
    End Function

    ''' <summary>True when the basis is not used (empty) or its digit at Index is not 0.</summary>
    Private Shared Function DayIsChecked(ByVal Basis As String, ByVal Index As Integer) As Boolean
        If Len(Basis) = 0 Then Return True
        Return Index <= Len(Basis) AndAlso Mid(Basis, Index, 1) <> "0"
    End Function
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        m_SyncDBAccess = Nothing
        GC.SuppressFinalize(Me)
    End Sub

End Class
