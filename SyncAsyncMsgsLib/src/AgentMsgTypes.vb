Imports System.Runtime.InteropServices
Imports SPICommonLib

''' <summary>
''' The message records. A block is SPIAsyncInfo, AgentMsgBlockPrefix, then records: AgentMsgRecordPrefix
''' (RecLength counts the prefix, the record structure and the strings after it), the record structure,
''' its UTF-16 strings.
''' </summary>
Partial Public Class SyncAsyncMsgs

    ''' <summary>
    ''' Record types. Callers name the same record several ways (rec*, srq*, amRec*, SPIAgtMsg*, AgentMsg_*);
    ''' names that mean the same record share one value.
    ''' </summary>
    Public Enum AgentMsg_RecType As Integer
        ''' <summary>
        ''' Lays out the binary records that agents exchange. A block starts with
        ''' AgentMsgBlockPrefix, and each record in it starts with AgentMsgRecordPrefix, whose
        ''' RecType picks the body structure that follows and whose RecLength covers prefix, body
        ''' and trailing strings. Each body structure uses sequential layout, so the marshaller
        ''' copies its fields in declaration order, and its Len* fields give byte counts of the
        ''' UTF-16 text placed after it. The flag enums name the bits carried in the prefix and body
        ''' Flags fields. StatusRec pairs a prefix with a pointer to its marshalled body until it is
        ''' sent, and the classes at the end are plain reference types that hold lock lists in
        ''' memory rather than wire records.
        ''' </summary>
        Unknown = 0
        ''' <summary>
        ''' Several names share one value here, so Enum.ToString (used by
        ''' AgentMsgRecordPrefix.ToString) may print any alias of a value, not the name the sender
        ''' used.
        ''' </summary>
        Connect = 1
        recConnect = 1
        amRecConnect = 1
        SPIAgtMsgStartStatus = 1
        Disconnect = 2
        recDisconnect = 2
        CmdProcessedStatus = 3
        recCmdProcessed = 3
        SPIAgtMsgCmdProcessed = 3
        CancelJob = 4
        recJobCanceled = 4
        ProgressInfo = 5
        recJobInf = 5
        SPIAgtMsgProgress = 5
        recAlterObject = 6
        amRecPropertyChange = 6
        amRecJobChange = 7
        recSecurityUser = 8
        recRequestLockStatus = 9
        recLockStatus = 10
        AgentMsg_Ping = 11
        srqPing = 11
        SPIAgtMsgPing = 11
        amRecTraceStatus = 12
        amRecReScanFiles = 13
        SPIAgtMsgReScanFiles = 13
        amRecReScanStatus = 14
        amRecStatusUpdateFile = 15
        msgGeneralVariable = 16
        ''' <summary>
        ''' msgGeneralVariable and AgentMsg_GetToStrt are the same record type 16; a receiver cannot
        ''' tell them apart by RecType.
        ''' </summary>
        AgentMsg_GetToStrt = 16
        srqUnRegStatus = 17
        AgentMsg_FromAllDone = 17
        recTaskHdr = 18
        SPIAgtMsgTaskName = 18
        recJobHdr = 19
        SPIAgtMsgJob = 19
        recStepHdr = 20
        SPIAgtMsgSynchStep = 20
        SPIAgtMsgSynchRelation = 21
        recPreviewReady = 22
        recJobCounts = 23
        SPIAgtMsgCounters = 23
        recVersionsList = 24
        recRequestVersions = 25
        recRunFromPreview = 26
        recPreviewUpdatedCounts = 27
        Shell = 28
        recShell = 28
        srqShell = 28
        AgentMsg_Shell = 28
        PREVIEW_REPORT_INIT = 28                    ' the preview's request to a scheduler to start SyncFiles
        AgentMsg_Trace = 29
        srqTrace = 29
        amRecTrace = 29
        ''' <summary>
        ''' No name takes the value 30; numbering jumps from trace (29) to 31.
        ''' </summary>
        SyncQMgr_Status_FileCopy = 31
        SPIAgtMsgLockInfo = 31
        SyncQMgr_Event_Queued = 32
        SPIAgtMsgQueuedEvents = 32
        SPIAgtMsgQueuedRetries = 33
        SPIAgtMsgSecurity = 34
        SPIAgtMsgFileStatus = 35
        SPIAgtMsgFileSummary = 36
        SPIAgtMsgSuspended = 37
        SPIAgtMsgDriverStats = 38
        SPIAgtMsgDriverLockedFile = 39
        SPIAgtMsgDriverLockedFileSet = 40
        DatabaseInfo = 41
        SPIAgtMsgDatabaseInfo = 41
        JobOpenStatus = 42
        SPIAgtMsgSchedule = 42
        StatusReady = 43
        ResetDisplay = 44
    End Enum

    ''' <summary>
    ''' These are bits, so both can be set: a Flags value of 3 has start and end structure together.
    ''' </summary>
    <Flags()> Public Enum MsgRecordPrefixFlags As Integer
        None = 0
        MsgFlagStartStructure = 1
        MsgFlagEndStructure = 2
    End Enum

    ''' <summary>
    ''' Both named flags are bit 1, so a set bit carries no name of its own; its meaning depends on
    ''' the record it travels with.
    ''' </summary>
    <Flags()> Public Enum AgentRecPrefixFlags As Integer
        None = 0
        AgentRecFlagRecLockInfoNewJob = 1
        AgentRecFlagRecQueuedEventsClear = 1
    End Enum

    <Flags()> Public Enum AgentMsgRecordPrefix_Flags As Integer
        None = 0
        IsFirstRecord = 1
    End Enum

    ''' <summary>
    ''' Field order and types fix the wire format, so reordering, inserting or retyping a field
    ''' changes every block's layout for both sender and receiver.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsgBlockPrefix
        Public MsgApp As SPICommon.AgentPgmIDs
        Public MsgVersion As Integer
        ''' <summary>Bytes from this prefix to the end of the block.</summary>
        Public MsgLength As Integer
        ''' <summary>
        ''' MsgApp is cast to Integer so the log shows the program number rather than an enum name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "MsgApp=" & CInt(MsgApp) & ", MsgVersion=" & MsgVersion & ", MsgLength=" & MsgLength
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsgRecordPrefix
        Public RecType As AgentMsg_RecType
        ''' <summary>
        ''' Counts the whole record. For example, a Shell record carrying operands "ab" has a
        ''' 12-byte prefix (three Integers), a 12-byte AgentMsg_Shell body and LenCmdOperands = 4
        ''' bytes of UTF-16, so RecLength = 28.
        ''' </summary>
        Public RecLength As Integer
        ''' <summary>
        ''' Declared as plain Integer, so values from MsgRecordPrefixFlags, AgentRecPrefixFlags or
        ''' AgentMsgRecordPrefix_Flags all fit without conversion.
        ''' </summary>
        Public Flags As Integer
        Public Overrides Function ToString() As String
            Return "RecType=" & RecType.ToString & ", RecLength=" & RecLength & ", Flags=" & Flags
        End Function
    End Structure

    ''' <summary>Followed by LenCmdOperands bytes of UTF-16 command operands.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_Shell
        Public AgentPgmId As Integer
        Public Flags As Integer
        ''' <summary>
        ''' A byte count, not a character count: each UTF-16 character takes two bytes, so divide by
        ''' 2 to get the string's length.
        ''' </summary>
        Public LenCmdOperands As Integer
        Public Overrides Function ToString() As String
            Return "AgentPgmId=" & AgentPgmId & ", Flags=" & Flags & ", LenCmdOperands=" & LenCmdOperands
        End Function
    End Structure

    ''' <summary>Followed by MsgLength bytes of UTF-16 text.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_CmdProcessed
        ''' <summary>
        ''' UnmanagedType.Bool marshals the Boolean as a four-byte value, so the body is 8 bytes,
        ''' not 5.
        ''' </summary>
        <MarshalAs(UnmanagedType.Bool)> Public Success As Boolean
        Public MsgLength As Integer
        Public Overrides Function ToString() As String
            Return "Success=" & Success & ", MsgLength=" & MsgLength
        End Function
    End Structure

    ''' <summary>Followed by the user id (LenUserId bytes) and the user's groups (LenUserGroups bytes), UTF-16 with terminators.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_Connect
        ''' <summary>
        ''' A Guid marshals as 16 bytes, so with the two lengths this body is 24 bytes.
        ''' </summary>
        Public DBGuid As Guid
        Public LenUserId As Integer
        Public LenUserGroups As Integer
        Public Overrides Function ToString() As String
            Return "DBGuid=" & DBGuid.ToString("B") & ", LenUserId=" & LenUserId & ", LenUserGroups=" & LenUserGroups
        End Function
    End Structure

    ''' <summary>Body of a CancelJob sent by SendCancel: RelationId 0 cancels the whole job ExecId. SyncCmd's CancelJob has no body.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_CancelJob
        Public RelationId As Integer
        Public ExecId As Integer
    End Structure

    ''' <summary>Followed by LenUserGroups bytes of UTF-16 group names.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_SecurityUser
        Public ExecId As Integer
        Public LenUserGroups As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_SecurityGranted
        ''' <summary>
        ''' A combination of AgentMsg_SecurityGrantedFlags bits, which may mix granted and denied
        ''' bits.
        ''' </summary>
        Public Flags As AgentMsg_SecurityGrantedFlags
        Public Overrides Function ToString() As String
            Return "Flags=" & Flags.ToString
        End Function
    End Structure

    ''' <summary>Followed by LenObjName bytes of the object's new name.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_PropertyChange
        Public DBToken As Integer
        Public DBGuid As Guid
        Public PropertyType As PropertyPageTypes
        Public Flags As SyncPropFlags
        Public FolderId As Integer
        Public RelationId As Integer
        Public RuleNumber As Integer
        Public ScheduleId As Integer
        ''' <summary>
        ''' Private, yet still a marshalled field: it occupies the slot between ScheduleId and
        ''' LenObjName, while the NextExecution property adds nothing to the layout.
        ''' </summary>
        Private NextExecutionOADate As Double
        Public LenObjName As Integer
        ''' <summary>Carried as an OLE date: Mono's marshaller takes no Date field.</summary>
        Public Property NextExecution As Date
            Get
                ' A zeroed structure reads back as the OLE base date, not Date.MinValue, so a
                ' receiver cannot use MinValue to spot an unset time.
                Return Date.FromOADate(NextExecutionOADate)
            End Get
            Set(ByVal value As Date)
                ' An OLE date has no Kind, so whether the Date was local or UTC is lost and the
                ' receiver gets an unspecified Kind.
                NextExecutionOADate = value.ToOADate
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return "DBToken=" & DBToken & ", DBGuid=" & DBGuid.ToString("B") & ", PropertyType=" & PropertyType.ToString & ", Flags=" & Flags.ToString &
                ", FolderId=" & FolderId & ", RelationId=" & RelationId & ", RuleNumber=" & RuleNumber & ", ScheduleId=" & ScheduleId & ", LenObjName=" & LenObjName
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_JobChange
        Public DBToken As Integer
        Public DBGuid As Guid
        Public Overrides Function ToString() As String
            Return "DBToken=" & DBToken & ", DBGuid=" & DBGuid.ToString("B")
        End Function
    End Structure

    ''' <summary>Followed by the file path, the locking user and the locked-out user (UTF-16, terminated).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_LockStatus
        ''' <summary>
        ''' Byte counts of the three strings, which follow in this order: path, locking user,
        ''' locked-out user.
        ''' </summary>
        Public LenFilePath As Integer
        Public LenLockingUserId As Integer
        Public LenLockedUserId As Integer
    End Structure

    ''' <summary>Followed by the schedule name, agent name and agent access name (UTF-16, terminated).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_Schedule
        Public DBGuid As Guid
        Public ScheduleId As Integer
        Public SchedType As Integer
        ''' <summary>
        ''' With no CharSet on the layout, a Char marshals as one ANSI byte, and padding follows so
        ''' the Integer SecGranted starts on a four-byte boundary.
        ''' </summary>
        Public Status As Char
        Public SecGranted As AgentMsg_SecurityGrantedFlags
        Public AgentGUID As Guid
        Public AgentPort As Integer
        Public LastExecId As Integer
        ''' <summary>Seconds since 1 Jan 2004: LastStarted and LastCompleted in UTC, NextExecution in local time.</summary>
        Public LastStarted As Integer
        Public LastCompleted As Integer
        Public NextExecution As Integer
        Public LastDuration As Double
        Public LastBytesCopied As Long
        Public LastItemsScanned As Integer
        Public LastItemsAdded As Integer
        Public LastItemsReplaced As Integer
        Public LastItemsAltered As Integer
        Public LastItemsDeleted As Integer
        Public LastNumErrors As Integer
        Public LastNumExceptions As Integer
        ''' <summary>
        ''' The strings start right after the structure: the agent name begins LenSchedName bytes
        ''' in, and the access name begins LenSchedName + LenAgentName bytes in.
        ''' </summary>
        Public LenSchedName As Integer
        Public LenAgentName As Integer
        Public LenAgentAccess As Integer
        Public Overrides Function ToString() As String
            ' Prints only the identifying fields; counts and times are left out of the log text.
            Return "ScheduleId=" & ScheduleId & ", Status=" & Status & ", AgentGUID=" & AgentGUID.ToString("B") & ", AgentPort=" & AgentPort & ", LastExecId=" & LastExecId
        End Function
    End Structure

    ''' <summary>AgentMsg_Schedule.SchedType: Schedules.ScheduleType of a schedule (a monitor is 1).</summary>
    Public Enum ScheduleTypes As Integer
        ''' <summary>
        ''' Only the subscriber type is named; SchedType is a plain Integer, so other
        ''' Schedules.ScheduleType values pass through unnamed.
        ''' </summary>
        SchedSubscriber = SyncCommonLib.SyncCommon.SyncObjType.SyncSched
    End Enum

    ''' <summary>
    ''' The kind of job in AgentMsg_JobHdr.JobType and in the status windows: a schedule (/S), a monitor (/M) or
    ''' a relation (/R). A schedule's job syncs its relations step by step; a monitor's copies blocks as they change.
    ''' </summary>
    Public Enum SyncObjectTypes As Integer
        SyncObjectSchedule = SyncCommonLib.SyncCommon.SyncObjType.SyncSched
        ''' <summary>
        ''' Sync and BlockCopy are aliases that share values with the schedule and monitor entries,
        ''' so comparing against either name gives the same result.
        ''' </summary>
        Sync = SyncObjectSchedule
        SyncObjectMonitor = SyncCommonLib.SyncCommon.SyncObjType.SyncMon
        BlockCopy = SyncObjectMonitor
        ''' <summary>
        ''' Fixed at 2 while the other two follow SyncObjType, so the three stay distinct only while
        ''' those values differ from 2.
        ''' </summary>
        SyncObjectRelation = 2
    End Enum

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_Trace
        Public Action As AgentMsg_TraceActions
        Public TraceTypes As AgentMsg_TraceTypes
        Public WrapSize As Integer
        Public Overrides Function ToString() As String
            Return "Action=" & Action.ToString & ", TraceTypes=" & TraceTypes.ToString & ", WrapSize=" & WrapSize
        End Function
    End Structure

    Public Enum AgentMsg_TraceActions As Integer
        ''' <summary>
        ''' Each action has two names with the same value; either can be sent.
        ''' </summary>
        AgentMsg_TraceStart = 1
        StartTrace = 1
        AgentMsg_TraceStop = 2
        StopTrace = 2
    End Enum

    <Flags()> Public Enum AgentMsg_TraceTypes As Integer
        None = 0
        AgentMsg_TraceTypes_Jobs = &H1
        AgentMsg_TraceDB = &H2
        AgentMsg_TraceFile = &H4
        AgentMsg_TraceScanned = &H8
        AgentMsg_TraceRest = &H10
        TraceUserInterface = &H20
        AgentMsg_TraceTypes_Control = &H100
        AgentMsg_TraceTypes_Sockets = &H200
        AgentMsg_TraceTypes_Sessions = &H400
        AgentMsg_TraceTypes_Memory = &H800
        ''' <summary>
        ''' &amp;HF3F is exactly the OR of every named bit: &amp;H3F for the low six plus &amp;HF00
        ''' for the four high ones. Bits &amp;H40 and &amp;H80 stay clear.
        ''' </summary>
        fTraceTypesAll = &HF3F
    End Enum

    ''' <summary>Followed by LenJobName bytes. Times are seconds since 1 Jan 2004.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_JobHdr
        Public ExecId As Integer
        ''' <summary>
        ''' Holds a SyncObjectTypes value as a plain Integer, so a cast is needed to compare it with
        ''' that enum.
        ''' </summary>
        Public JobType As Integer
        Public NumSteps As Integer
        Public StartTime As Integer
        Public CurTime As Integer
        Public LenJobName As Integer
        Public Overrides Function ToString() As String
            Return "ExecId=" & ExecId & ", JobType=" & JobType & ", NumSteps=" & NumSteps & ", StartTime=" & StartTime & ", CurTime=" & CurTime
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_RelationHdr
        Public IdxRel As Integer
        Public LenRelName As Integer
        Public Overrides Function ToString() As String
            Return "IdxRel=" & IdxRel & ", LenRelName=" & LenRelName
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_StepHdr
        Public ExecId As Integer
        Public RelationId As Integer
        Public StepNum As Integer
        Public LenStepName As Integer
        Public Overrides Function ToString() As String
            Return "ExecId=" & ExecId & ", RelationId=" & RelationId & ", StepNum=" & StepNum
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_TaskHdr
        Public NumActiveTasks As Integer
        Public NumItemsQueued As Integer
        Public LenStatus1 As Integer
        Public LenStatus2 As Integer
        Public Overrides Function ToString() As String
            Return "NumActiveTasks=" & NumActiveTasks & ", NumItemsQueued=" & NumItemsQueued
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_Progress
        Public PctComplete As Integer
        Public Duration As Integer
        ''' <summary>
        ''' Long fields marshal as 8 bytes, so this body is 24 bytes: two Integers and two Longs.
        ''' </summary>
        Public BytesCopied As Long
        Public BytesTransmitted As Long
        Public Overrides Function ToString() As String
            Return "PctComplete=" & PctComplete & ", BytesCopied=" & BytesCopied & ", BytesTransmitted=" & BytesTransmitted
        End Function
    End Structure

    ''' <summary>Files and folders by action: 0 added, 1 replaced, 2 removed, 3 altered, 4 scanned.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_Counters
        ''' <summary>
        ''' ByValArray with SizeConst 5 places the array inline. With NumDirs and the eight Integers
        ''' the body is 5*4*2 + 8*4 = 72 bytes. A default structure holds Nothing arrays, so call
        ''' Initialize before filling counts.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)> Public NumFiles() As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=5)> Public NumDirs() As Integer
        Public NumErrors As Integer
        Public NumExceptions As Integer
        Public NumJrnlProcessed As Integer
        Public NumJrnlSkipped As Integer
        Public NumQueuedForRetry As Integer
        Public NumFolderScans As Integer
        Public NumSubfolderScans As Integer
        Public NumFullScans As Integer
        ''' <summary>All counts zero, with room for the five actions.</summary>
        Public Sub Initialize()
            ' Integer(4) declares an upper bound of 4, giving the five slots that SizeConst
            ' expects.
            NumFiles = New Integer(4) {} : NumDirs = New Integer(4) {} : NumErrors = 0 : NumExceptions = 0
            NumJrnlProcessed = 0 : NumJrnlSkipped = 0 : NumQueuedForRetry = 0 : NumFolderScans = 0 : NumSubfolderScans = 0 : NumFullScans = 0
        End Sub
        Public Overrides Function ToString() As String
            ' Handles a structure whose arrays were never allocated by printing an empty list.
            ' NumDirs is not shown.
            Return "NumFiles=" & If(NumFiles Is Nothing, "", String.Join(",", NumFiles)) & ", NumErrors=" & NumErrors & ", NumExceptions=" & NumExceptions
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_PreviewReady
        Public DBToken As Integer
        Public Overrides Function ToString() As String
            Return "DBToken=" & DBToken
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_PreviewUpdatedCounts
        Public NumFiles As Integer
        Public NumBytes As Long
    End Structure

    ''' <summary>Followed by LenFilePath bytes of the file's path.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_RequestVersions
        Public RelationId As Integer
        Public RootNumber As Integer
        ''' <summary>
        ''' Byte count of the UTF-16 path that follows the structure.
        ''' </summary>
        Public LenFilePath As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_VersionsListHdr
        Public RecCnt As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_VersionsListRec
        Public VersionNumber As Integer
        ''' <summary>The archive event: P, A, B, D or R.</summary>
        Public EntryType As Char
        Public Attributes As Integer
        Public FileSize As Long
        ''' <summary>FILETIMEs.</summary>
        Public CreateDate As Long
        ''' <summary>
        ''' Windows FILETIME values, so DateTime.FromFileTimeUtc or FromFileTime converts them.
        ''' </summary>
        Public ModDate As Long
        Public Overrides Function ToString() As String
            Return "VersionNumber=" & VersionNumber & ", EntryType=" & EntryType & ", FileSize=" & FileSize & ", ModDate=" & ModDate
        End Function
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_ReScanFiles
        Public RelationId As Integer
        Public Flags As Integer
        Public Overrides Function ToString() As String
            Return "RelationId=" & RelationId & ", Flags=" & Flags
        End Function
    End Structure

    ''' <summary>Followed by the Jet path, SQL server and SQL database names (UTF-16, terminated).</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_DatabaseInfo
        Public DBGuid As Guid
        ''' <summary>
        ''' Byte counts of the three strings, in the same order as the summary lists them.
        ''' </summary>
        Public JetPathLen As Integer
        Public SQLServerLen As Integer
        Public SQLDBNameLen As Integer
        Public Overrides Function ToString() As String
            Return "DBGuid=" & DBGuid.ToString("B") & ", JetPathLen=" & JetPathLen & ", SQLServerLen=" & SQLServerLen & ", SQLDBNameLen=" & SQLDBNameLen
        End Function
    End Structure

    ''' <summary>Copy status of one file set; the source path and destination paths follow at offSrcPath and offDestPaths.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_StatusFileSet
        ''' <summary>
        ''' The structure states its own size, so a reader can tell how much of the record the fixed
        ''' part takes before the paths.
        ''' </summary>
        Public StructLen As Integer
        Public FileAction As ActionRequests
        Public FileSetIdx As Integer
        Public Flags As Integer
        Public NumDests As Integer
        Public DurationSecs As Integer
        Public SrcFileSize As Long
        Public BytesTransmitted As Long
        Public DestDataBytesWrtn As Long
        Public offSrcPath As Integer
        Public offDestPaths As Integer
        Public Reserved1 As Integer
        Public Overrides Function ToString() As String
            Return "FileAction=" & FileAction.ToString & ", FileSetIdx=" & FileSetIdx & ", NumDests=" & NumDests & ", SrcFileSize=" & SrcFileSize &
                ", BytesTransmitted=" & BytesTransmitted & ", DestDataBytesWrtn=" & DestDataBytesWrtn & ", DurationSecs=" & DurationSecs
        End Function
    End Structure

    ''' <summary>Followed by LenMsg bytes of the event text.</summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure AgentMsg_QueuedEvent
        ''' <summary>
        ''' Its own size again, before LenMsg bytes of event text.
        ''' </summary>
        Public StructLen As Integer
        Public LenMsg As Integer
        Public IdxRel As Integer
        Public Reserved1 As Integer
        Public Overrides Function ToString() As String
            Return "IdxRel=" & IdxRel & ", LenMsg=" & LenMsg
        End Function
    End Structure

    <Flags()> Public Enum AgentMsg_SecurityGrantedFlags As Integer
        None = 0
        ''' <summary>
        ''' Granted rights take the low 16 bits. Each denied bit is the granted bit shifted left 16:
        ''' ReadData &amp;H1 becomes &amp;H10000 and SAT_StopJob &amp;H20 becomes &amp;H200000.
        ''' </summary>
        SecurityGranted_ReadData = &H1
        ''' <summary>
        ''' Read and CanViewJobLog equal ReadData, CanListActive equals SAT_ViewStatus, and _Run,
        ''' Flag_Run and CanStartJob equal FileOrFolderExec; testing any alias tests the same bit.
        ''' </summary>
        Read = &H1
        SecurityGranted_WriteData = &H2
        SecurityGranted_FileOrFolderExec = &H4
        SecurityGranted_ControlPerms = &H8
        SecurityGranted_SAT_ViewStatus = &H10
        CanListActive = &H10
        SecurityGranted_SAT_StopJob = &H20
        CanAbortJob = &H20
        _Run = &H4
        Flag_Run = &H4
        CanStartJob = &H4
        CanViewJobLog = &H1
        SecurityDenied_ReadData = &H10000
        SecurityDenied_WriteData = &H20000
        SecurityDenied_FileOrFolderExec = &H40000
        SecurityDenied_ControlPerms = &H80000
        SecurityDenied_SAT_ViewStatus = &H100000
        SecurityDenied_SAT_StopJob = &H200000
    End Enum

    ''' <summary>A record waiting to be sent: its prefix and its body (RecPrefix.RecLength less the prefix) at ptrRecord.</summary>
    Public Structure StatusRec
        ''' <summary>
        ''' RecLength still counts the prefix itself, so the body at ptrRecord is RecLength - 12
        ''' bytes. A Progress record has RecLength 36 and a 24-byte body.
        ''' </summary>
        Public RecPrefix As AgentMsgRecordPrefix
        ''' <summary>
        ''' Points to unmanaged memory that holds the marshalled body, not a managed object.
        ''' </summary>
        Public ptrRecord As IntPtr
    End Structure

#Region "Lock lists kept for the scheduler"
    Public Class InternalLockUserId
        ''' <summary>
        ''' Locks are grouped by user id, and each user carries its own UpdateCounter.
        ''' </summary>
        Public UserId As String
        Public UpdateCounter As Integer
    End Class

    Public Class InternalLockStatus
        Public AgentGuid As Guid
        Public FilePath As String
        Public LockingUserId As String
        ''' <summary>
        ''' Nothing until a list is assigned; code that adds users must create it first.
        ''' </summary>
        Public BlockedUsers As List(Of InternalLockUserId)
        Public UpdateCounter As Integer
    End Class

    Public Class InternalLockStatuses
        Public StatusList As List(Of InternalLockStatus)
        ''' <summary>
        ''' Marks that the list changed and still has to be sent.
        ''' </summary>
        Public NeedToSend As Boolean
    End Class

    ''' <summary>A program that sent us a Connect record: its agent, its user's groups and, for Admin programs, the users whose locks it follows.</summary>
    Public Class MonitoredAgent
        ''' <summary>
        ''' The agent the Connect record came from, used to reach the program again.
        ''' </summary>
        Public Agent As SPIAgentSetLib.SPIAgentItem
        Public UserId As String
        Public UserGroups As String
        Public UpdateCounter As Integer
        ''' <summary>
        ''' Nothing until assigned, so only programs that set it up have a lock map; each key maps
        ''' to that user's lock statuses.
        ''' </summary>
        Public LockUserIds As Dictionary(Of String, InternalLockStatuses)
    End Class
#End Region
End Class
