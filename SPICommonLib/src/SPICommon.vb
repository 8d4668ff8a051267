Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading

''' <summary>
''' The product's common object (cSPI): product identity, a routine stack and the error state of
''' each thread, the trace log cSPILog, message boxes that respect NoUserInterface, and the path,
''' string and memory helpers every part uses.
''' </summary>
Public Class SPICommon
    Implements IDisposable

    Public Const SPI_NOFLAGS As Integer = 0

#Region "Enums and structures"
    ''' <summary>
    ''' Product ids. Several vocabularies name the same product; those members share one value.
    ''' </summary>
    Public Enum ProductIds
        None = 0
        cNone = None
        Unknown = None
        EvriNor = 18
        cEvriNor = EvriNor
        SPIEvriNor = EvriNor
        EvriNorV5 = EvriNor
        SPISync = EvriNor
        SyncAll = EvriNor
        SyncStatusD = EvriNor
        cProdSSPreview = EvriNor
        cEvriNorAgent = EvriNor
        cEvriNorService = EvriNor
        cEvriNorPreview = EvriNor
        MigratePro = 19
        cMigratePro = MigratePro
        SPI_MigratePro = MigratePro
        SPI_PRODID_MIGRATEPRO = MigratePro
        Migration_Pro = MigratePro
        P_DeskMigratePro = MigratePro
        MigrateProfessional = MigratePro
        MigrateProApp = MigratePro
        MPro = MigratePro
        MProSyncStatD = MigratePro
        SyncStatusDMig = MigratePro
        cProdMProPreview = MigratePro
        SPIMigrate = MigratePro
        ProMonitorD = MigratePro
        SPI_Archive = 20
        FILE_ARCHIVER = SPI_Archive
        SPI_BlockLevel = 21
        SureVault = 22
        SureLock = 23
        idOpenFile = 24
        SureMigrate = 25
        SureMigrateMailClient = 26
        SMCConnector = 27
        SureMigratePlus = 28
        SPI_ProductId_EvriNor_Lite = 29
        DataProtector = 30
        SPA = 31
        spidExchange = 32
        SPISqlBridge = 33
        eProDriveProduct = 34
        SyncLockStatus = 35
        cSyncLockStatus = SyncLockStatus
        cSyncLockStatusService = 36
    End Enum

    ''' <summary>
    ''' Program ids carried in agent messages (MsgApp) and agent logons.
    ''' </summary>
    Public Enum AgentPgmIDs
        None = 0
        cNone = None
        Unknown = None
        EvriNor = 1
        PgmID_SyncAsyncMsgs = EvriNor
        Admin = 2
        SyncSched = 3
        Scheduler = SyncSched
        SPIScheduler = SyncSched
        IdSyncSchedD = SyncSched
        SyncStatus = 4
        AgtSyncStatusD = SyncStatus
        SyncNT = 5
        SPIAgent = 6
        DorriLix = 7
        MigratePro = 8
        Plus = 9
        SureArchive = 10
        cSPIAgentDummy = 11
    End Enum

    ''' <summary>
    ''' Event severities, higher is more severe; stored in JobLog.EventSeverity. The detail
    ''' levels 6/10/20/30/50/70 of the log viewer are the Severity_* members.
    ''' </summary>
    Public Enum EventSeverity
        None = 0
        cNone = None
        Severity_Dbg = 6
        miDebug = Severity_Dbg
        Information = 10
        edsInfo = Information
        miBasic = Information
        Severity_Lev1 = Information
        Severity_Lev2 = 20
        miNotice = Severity_Lev2
        Warning = 30
        edsWarning = Warning
        miWarning = Warning
        Severity_Lev3 = Warning
        Severity_Stat = 50
        ErrorsOccurred = 60
        [Error] = 70
        edsError = [Error]
        miError = [Error]
        Severity_Err = [Error]
        Failure = 72
        edsOperationError = Failure
        SeriousError = 75
        miCritcal = SeriousError
        edsException = 80
        Fatal = 90
        miCatastrophic = Fatal
        DatabaseCorruption = 95
        MsgBoxOnMainThread = 100
    End Enum

    ''' <summary>
    ''' Event categories; stored in JobLog.EventCategory. 2 to 8 are the file actions the log
    ''' viewer filters on (adds 5,6; alters 4,8; deletes 3,7; replaces 2).
    ''' </summary>
    Public Enum EventCategory
        None = 0
        cNone = None
        ecGeneric = None
        Synchronization = 1
        ecReplaceFile = 2
        ecRemoveFile = 3
        DeleteCategory = ecRemoveFile
        ecAlterFile = 4
        AlterCategory = ecAlterFile
        ecAddFile = 5
        ecArchiveFile = 6
        ecUnarchiveFile = 7
        ecAlterArchFile = 8
        UnknownCategory = 9
        UnexpectedException = 10
        UserInput = 11
        Database = 12
        ServerSet = 13
        Scheduler = 14
        Schedule_BusyRetryLimit = 15
        Backup = 16
        DirectoryCategory = 17
        CreateDirectory = 18
        InitializingDirectory = 19
        RenameFileCategory = 20
        BadSourceCategory = 21
        InvalidRequestCategory = 22
        UnableToAccessCategory = 23
        OpenFileAccess = 24
        OpenFileErrorCategory = 25
        FileLookup = 26
        CRCCalculation = 27
        CRCFailure = 28
        FtpConnection = 29
        SftpConnection = 30
        No_Priv_Manage_Volume = 31
    End Enum

    ''' <summary>
    ''' Values for the second argument of SPI_RoutinePush (kept with the entry; every routine is
    ''' stacked and traced alike).
    ''' </summary>
    Public Enum SPI_RoutinePush_Flags
        SPI_RoutinePush_BasicRoutine = 1
    End Enum
    Public Enum SPIDebugFlags
        SPI_DB_GENERAL1 = 1
    End Enum
    Public Enum SPILogLevels
        EnterLeave2 = 2
    End Enum
    Public Enum SPI_DebugLevels
        debug_interface = 1
    End Enum
    Public Enum TraceLevel
        Normal = 2
        ttDetail = 4
        Verbose = ttDetail
    End Enum
    Public Enum SPIErrors
        SPIErr_Success = 0
    End Enum

    ''' <summary>
    ''' Server type bits (SV_TYPE_*) as agents report them.
    ''' </summary>
    <Flags()> Public Enum SPI_Type_Flags
        SV_TYPE_NT = &H1000
    End Enum

    ''' <summary>
    ''' Network provider types in the high word of a net type (the low word is a sub type).
    ''' </summary>
    Public Enum NetworkTypes
        Windows_NT = &H20000
        NT_Netware = &H30000
        NT_Banyan = &H40000
        NT_NFS_0 = &H70000
        NT_NFS_1 = &H80000
        NT_NFS_2 = &H90000
        NT_Mask = &HFFFF0000
    End Enum

    ''' <summary>
    ''' Message numbers of the texts SPICommon's callers show for its own errors.
    ''' </summary>
    Public Enum cSPIMsgCodes
        ErrRegistryRead = 2872
    End Enum

    ''' <summary>
    ''' A path split into its parts (SPI_SplitPath, and agents' ParsePath).
    ''' </summary>
    Public Structure SPIPathParts
        Public ServerName As String
        Public ShareName As String
        Public Drive As String
        Public Path As String
        Public IsUNC As Boolean
        Public IsFTP As Boolean
    End Structure
#End Region

    Private Class RoutineEntry
        Public Id As Integer
        Public Name As String
    End Class

    Private Shared s_NextRoutineId As Integer
    Private Shared ReadOnly s_Timer As Stopwatch = Stopwatch.StartNew()

    Private m_ProductName As String
    Private m_ProductRegBaseKey As String
    Private m_ProductId As ProductIds
    Private ReadOnly m_ProductVersion As String
    Private ReadOnly m_AssemblyVersion As String
    Private ReadOnly m_AgentAppCode As AgentPgmIDs
    Private ReadOnly m_Stack As New ThreadLocal(Of List(Of RoutineEntry))(Function() New List(Of RoutineEntry))
    Private ReadOnly m_Error As New ThreadLocal(Of SPIException)()
    Private ReadOnly m_Log As SPILog

    Public Property NoUserInterface As Boolean
    Public Property DebugMode As Boolean
    Public Property SPI_TerminateProgram As Boolean
    Public Property ThreadLog As Boolean

    ''' <param name="UserInterface">False for services and command-line runs: message boxes are
    ''' not shown (NoUserInterface).</param>
    Public Sub New(ByVal ProductName As String, ByVal ProductId As ProductIds, ByVal ProductVersion As String, _
                   ByVal AssemblyVersion As String, ByVal UserInterface As Boolean, ByVal AgentAppCode As AgentPgmIDs)
        m_ProductName = ProductName
        m_ProductId = ProductId
        m_ProductVersion = ProductVersion
        m_AssemblyVersion = AssemblyVersion
        m_AgentAppCode = AgentAppCode
        NoUserInterface = Not UserInterface
        m_Log = New SPILog(Me)
    End Sub

#Region "Product"
    Public Property ProductName As String
        Get
            Return m_ProductName
        End Get
        Set(ByVal value As String)
            m_ProductName = value
        End Set
    End Property

    Public Property SPI_ProductId As ProductIds
        Get
            Return m_ProductId
        End Get
        Set(ByVal value As ProductIds)
            m_ProductId = value
        End Set
    End Property

    Friend ReadOnly Property ProductVersion As String
        Get
            Return m_ProductVersion
        End Get
    End Property

    Public ReadOnly Property AssemblyVersion As String
        Get
            Return m_AssemblyVersion
        End Get
    End Property

    Public ReadOnly Property AgentAppCode As AgentPgmIDs
        Get
            Return m_AgentAppCode
        End Get
    End Property

    ''' <summary>
    ''' The product's key under HKEY_CURRENT_USER / HKEY_LOCAL_MACHINE; "Software\BravaDor\"
    ''' and the product name until a program sets its own.
    ''' </summary>
    Public Property ProductRegBaseKey As String
        Get
            If Len(m_ProductRegBaseKey) = 0 Then Return "Software\BravaDor\" & m_ProductName
            Return m_ProductRegBaseKey
        End Get
        Set(ByVal value As String)
            m_ProductRegBaseKey = value
        End Set
    End Property

    ''' <summary>
    ''' Name and version of a product, e.g. for licence lines; the running product shows its
    ''' own version.
    ''' </summary>
    Public Function SPI_ProductNameAndVersionFromId(ByVal ProductId As ProductIds) As String
        Dim Name As String
        Select Case ProductId
            Case ProductIds.EvriNor : Name = "EvriNor"
            Case ProductIds.MigratePro : Name = "MigratePro"
            Case ProductIds.SPI_Archive : Name = "ArchiveSync"
            Case Else : Name = [Enum].GetName(GetType(ProductIds), ProductId)
        End Select
        If Name Is Nothing Then Name = CStr(CInt(ProductId))
        If ProductId = m_ProductId AndAlso Len(m_ProductVersion) > 0 Then Name &= " " & m_ProductVersion
        Return Name
    End Function

    Public ReadOnly Property SPI_ProgramName As String
        Get
            Dim Entry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            If Entry Is Nothing Then Return m_ProductName
            Return Entry.GetName().Name
        End Get
    End Property

    ''' <summary>
    ''' Folder of the running program, ending with a directory separator.
    ''' </summary>
    Public Function SPI_GetAppPath(Optional ByVal Refresh As Boolean = False) As String
        Dim Entry As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
        Dim Folder As String = If(Entry Is Nothing, AppDomain.CurrentDomain.BaseDirectory, Path.GetDirectoryName(Entry.Location))
        Return SPI_BackslashAtEnd(Folder, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' The all-users application data folder (no trailing separator).
    ''' </summary>
    Public ReadOnly Property SharedDataFolder As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        End Get
    End Property

    Public ReadOnly Property cSPILog As SPILog
        Get
            Return m_Log
        End Get
    End Property
#End Region

#Region "Routine stack"
    ''' <summary>
    ''' Puts Name on this thread's routine stack and returns its id for SPI_RoutinePop. While
    ''' the log is active the entry is traced.
    ''' </summary>
    Public Function SPI_RoutinePush(ByVal Name As String, Optional ByVal Flags As Integer = -2) As Integer
        Dim Entry As New RoutineEntry
        Entry.Id = Interlocked.Increment(s_NextRoutineId)
        Entry.Name = Name
        m_Stack.Value.Add(Entry)
        If m_Log.LogIsActive Then m_Log.InsertMsg("Enter " & Name)
        Return Entry.Id
    End Function

    ''' <summary>
    ''' Takes the routine pushed with RoutineId off the stack, with any routines pushed after it
    ''' and never popped (left by an exception). An unknown id (0 when the push never ran)
    ''' leaves the stack as it is.
    ''' </summary>
    Public Sub SPI_RoutinePop(ByVal RoutineId As Integer)
        Dim Stack As List(Of RoutineEntry) = m_Stack.Value
        For i As Integer = Stack.Count - 1 To 0 Step -1
            If Stack(i).Id = RoutineId Then
                If m_Log.LogIsActive Then m_Log.InsertMsg("Leave " & Stack(i).Name)
                Stack.RemoveRange(i, Stack.Count - i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Number of routines on this thread's stack.
    ''' </summary>
    Public ReadOnly Property SPI_StackEntries As Integer
        Get
            Return m_Stack.Value.Count
        End Get
    End Property
#End Region

#Region "Error state"
    ''' <summary>
    ''' Attaches an error to this thread's error state. The number is ErrNumber, else APIError
    ''' (a Windows error code, -1 for none), else the exception's number. Desc, the API error
    ''' text, the exception's message and Suffix make up the description. With ClearFirst
    ''' False the new text follows the error already attached. A SPIException passed alone
    ''' becomes the error state as it is.
    ''' </summary>
    Public Sub SPI_ErrAttach(Optional ByVal ErrNumber As Integer = 0, Optional ByVal Desc As String = "", _
                             Optional ByVal ClearFirst As Boolean = True, Optional ByVal NoLog As Boolean = False, _
                             Optional ByVal APIError As Integer = -1, Optional ByVal RaiseNow As Boolean = False, _
                             Optional ByVal Severity As EventSeverity = EventSeverity.None, _
                             Optional ByVal Category As EventCategory = EventCategory.None, _
                             Optional ByVal Exception As Exception = Nothing, Optional ByVal Suffix As String = "")
        Dim Prior As SPIException = If(ClearFirst, Nothing, m_Error.Value)
        Dim NewErr As SPIException
        If TypeOf Exception Is SPIException AndAlso ErrNumber = 0 AndAlso APIError = -1 AndAlso Len(Desc) = 0 AndAlso Len(Suffix) = 0 AndAlso Prior Is Nothing Then
            NewErr = DirectCast(Exception, SPIException)
        Else
            Dim Text As New StringBuilder
            If Prior IsNot Nothing Then Text.Append(Prior.Message).Append(" ")
            Text.Append(Desc)
            If APIError <> -1 Then
                If ErrNumber = 0 Then ErrNumber = APIError
                Text.Append(SPI_DecodeAPIError(APIError)).Append(" ")
            End If
            If Exception IsNot Nothing Then Text.Append(SPIException.SPI_ExceptionMessage(Exception))
            If ErrNumber = 0 AndAlso Exception IsNot Nothing Then
                ErrNumber = If(TypeOf Exception Is SPIException, DirectCast(Exception, SPIException).ErrNumber, Exception.HResult)
            End If
            If ErrNumber = 0 AndAlso Prior IsNot Nothing Then ErrNumber = Prior.ErrNumber
            If ErrNumber = 0 Then ErrNumber = -1
            NewErr = New SPIException(Me, Exception, ErrNumber, Text.ToString(), Severity, Category, Suffix)
        End If
        m_Error.Value = NewErr
        If Not NoLog AndAlso m_Log.LogIsActive Then m_Log.InsertMsg("Error " & NewErr.ErrNumber & ": " & NewErr.Message)
        If RaiseNow Then Throw NewErr
    End Sub

    ''' <summary>
    ''' Throws the error attached on this thread.
    ''' </summary>
    Public Sub SPI_ErrRaise()
        Throw SPI_ThreadException
    End Sub

    Public Sub SPI_ErrClear()
        m_Error.Value = Nothing
    End Sub

    ''' <summary>
    ''' The error attached on this thread, or one with ErrNumber 0 when there is none.
    ''' </summary>
    Public ReadOnly Property SPI_ThreadException As SPIException
        Get
            If m_Error.Value Is Nothing Then Return New SPIException(Me, Nothing, 0, "")
            Return m_Error.Value
        End Get
    End Property

    ''' <summary>
    ''' The error attached on this thread; Nothing when there is none.
    ''' </summary>
    Public ReadOnly Property SPIErr_LastException As SPIException
        Get
            Return m_Error.Value
        End Get
    End Property

    Public Property SPIErr_Number As Integer
        Get
            Return If(m_Error.Value Is Nothing, 0, m_Error.Value.ErrNumber)
        End Get
        Set(ByVal value As Integer)
            If m_Error.Value Is Nothing Then m_Error.Value = New SPIException(Me, Nothing, value, "") Else m_Error.Value.ErrNumber = value
        End Set
    End Property

    Public Property SPIErr_Description As String
        Get
            Return If(m_Error.Value Is Nothing, "", m_Error.Value.Message)
        End Get
        Set(ByVal value As String)
            Dim Number As Integer = SPIErr_Number
            m_Error.Value = New SPIException(Me, If(m_Error.Value Is Nothing, Nothing, m_Error.Value.InnerException), Number, value)
        End Set
    End Property

    Public Function SPI_DecodeAPIError(ByVal APIError As Integer) As String
        Return New Win32Exception(APIError).Message
    End Function
#End Region

#Region "User notification"
    ''' <summary>
    ''' Shows Msg followed by the error attached on this thread (and logs it). ClearError then
    ''' clears the error state.
    ''' </summary>
    Public Sub SPI_DebugNotify(Optional ByVal Msg As String = "", Optional ByVal MsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Critical, _
                               Optional ByVal ClearError As Boolean = False)
        Dim Text As String = Msg
        If m_Error.Value IsNot Nothing Then
            If Len(Text) > 0 Then Text &= vbNewLine
            Text &= "Error " & m_Error.Value.ErrNumber & ": " & m_Error.Value.Message
        End If
        If Len(Text) > 0 Then SPIMsgBox(Text, MsgBoxStyle, "", MsgBoxResult.Ok)
        If ClearError Then SPI_ErrClear()
    End Sub

    ''' <summary>
    ''' Attaches Exception, then shows it as the overload above does.
    ''' </summary>
    Public Sub SPI_DebugNotify(ByVal Exception As Exception, Optional ByVal Msg As String = "", _
                               Optional ByVal MsgBoxStyle As MsgBoxStyle = MsgBoxStyle.Critical)
        SPI_ErrAttach(0, "", True, False, -1, False, EventSeverity.None, EventCategory.None, Exception, "")
        SPI_DebugNotify(Msg, MsgBoxStyle, False)
    End Sub

    ''' <summary>
    ''' MsgBox titled with the product name. The text is logged; with NoUserInterface nothing is
    ''' shown and NoUIResult is returned.
    ''' </summary>
    Public Function SPIMsgBox(ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                              Optional ByVal Title As String = "", Optional ByVal NoUIResult As MsgBoxResult = MsgBoxResult.Ok) As MsgBoxResult
        If m_Log.LogIsActive Then m_Log.InsertMsg("MsgBox: " & Prompt)
        If NoUserInterface Then Return NoUIResult
        Return MsgBox(Prompt, Buttons, If(Len(Title) = 0, m_ProductName, Title))
    End Function

    Public Function SPI_InputBox(ByVal Prompt As String, Optional ByVal Title As String = "", Optional ByVal DefaultResponse As String = "", _
                                 Optional ByVal XPos As Integer = -1, Optional ByVal YPos As Integer = -1) As String
        If NoUserInterface Then Return DefaultResponse
        Return InputBox(Prompt, If(Len(Title) = 0, m_ProductName, Title), DefaultResponse, XPos, YPos)
    End Function

    ''' <summary>
    ''' Writes Msg to the system event log under the product name (and to the trace log).
    ''' </summary>
    Public Sub SPI_LogEvent(ByVal Msg As String, Optional ByVal EntryType As EventLogEntryType = EventLogEntryType.Information, _
                            Optional ByVal EventId As Integer = 0)
        If m_Log.LogIsActive Then m_Log.InsertMsg("Event " & EntryType.ToString() & ": " & Msg)
        Try
            EventLog.WriteEntry(m_ProductName, Msg, EntryType, EventId)
        Catch ex As Exception
            Trace.WriteLine(m_ProductName & ": " & Msg)
        End Try
    End Sub
#End Region

#Region "Machine and process"
    Public Function SPI_GetLogonId() As String
        Return Environment.UserName
    End Function

    Public Function SPI_GetComputerName() As String
        Return Environment.MachineName
    End Function

    ''' <summary>
    ''' "process_thread", used to give each log file its own name.
    ''' </summary>
    Public Function ProcessAndThreadId() As String
        Return Process.GetCurrentProcess().Id & "_" & Thread.CurrentThread.ManagedThreadId
    End Function

    ''' <summary>
    ''' Milliseconds since the library was loaded.
    ''' </summary>
    Public ReadOnly Property SPI_TimerValue As Double
        Get
            Return s_Timer.Elapsed.TotalMilliseconds
        End Get
    End Property

    ''' <summary>
    ''' Waits Milliseconds; with ProcessMessages (and a user interface) window messages are
    ''' handled meanwhile.
    ''' </summary>
    Public Sub SPI_Sleep(ByVal Milliseconds As Integer, Optional ByVal ProcessMessages As Boolean = True)
        If Not ProcessMessages OrElse NoUserInterface Then
            Thread.Sleep(Math.Max(0, Milliseconds))
            Exit Sub
        End If
        Dim Until As Double = SPI_TimerValue + Milliseconds
        Do
            Windows.Forms.Application.DoEvents()
            Thread.Sleep(CInt(Math.Max(0, Math.Min(50, Until - SPI_TimerValue))))
        Loop While SPI_TimerValue < Until
    End Sub

    Public ReadOnly Property Is_x64Mode As Boolean
        Get
            Return Environment.Is64BitProcess
        End Get
    End Property

    Public ReadOnly Property IsWorkstation As Boolean
        Get
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return True
            Return CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\ProductOptions", "ProductType", "WinNT")) = "WinNT"
        End Get
    End Property

    Private Function IsWindowsVersion(ByVal Major As Integer, ByVal Minor As Integer) As Boolean
        With Environment.OSVersion
            Return .Platform = PlatformID.Win32NT AndAlso .Version.Major = Major AndAlso .Version.Minor = Minor
        End With
    End Function

    Public ReadOnly Property SPI_IsWinXP As Boolean
        Get
            Return IsWindowsVersion(5, 1)
        End Get
    End Property

    Public ReadOnly Property SPI_IsWin2003 As Boolean
        Get
            Return IsWindowsVersion(5, 2)
        End Get
    End Property

    ''' <summary>
    ''' Vista or a later Windows.
    ''' </summary>
    Public ReadOnly Property SPI_IsVista As Boolean
        Get
            ' A Unix system (Mono) counts as a current one.
            Return (Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso Environment.OSVersion.Version.Major >= 6) OrElse Environment.OSVersion.Platform = PlatformID.Unix
        End Get
    End Property
#End Region

#Region "Memory"
    ''' <summary>
    ''' Zeroed unmanaged memory; free with SPI_MemoryFree.
    ''' </summary>
    Public Function SPI_MemoryAllocate(ByVal Size As Integer) As IntPtr
        Dim Ptr As IntPtr = Marshal.AllocHGlobal(Size)
        For i As Integer = 0 To Size - 1
            Marshal.WriteByte(Ptr, i, 0)
        Next
        Return Ptr
    End Function

    Public Sub SPI_MemoryFree(ByVal Ptr As IntPtr)
        If Ptr <> IntPtr.Zero Then Marshal.FreeHGlobal(Ptr)
    End Sub

    ''' <summary>
    ''' The strings as Unicode, each ending in a null, the list ending in an empty string;
    ''' Length receives the size in bytes.
    ''' </summary>
    Public Function SPI_MemoryAllocateStringArray(ByVal Strings() As String, ByRef Length As Integer) As IntPtr
        Dim Text As New StringBuilder
        For Each s As String In Strings
            Text.Append(s).Append(ChrW(0))
        Next
        Text.Append(ChrW(0))
        If Strings.Length = 0 Then Text.Append(ChrW(0))
        Length = Text.Length * 2
        Dim Ptr As IntPtr = SPI_MemoryAllocate(Length)
        Marshal.Copy(Text.ToString().ToCharArray(), 0, Ptr, Text.Length)
        Return Ptr
    End Function

    ''' <summary>
    ''' The null-terminated Unicode string at Address.
    ''' </summary>
    Public Function SPI_MarshalString(ByVal Address As Long) As String
        Return Marshal.PtrToStringUni(New IntPtr(Address))
    End Function

    Public Function SPI_ValidHandle(ByVal Handle As IntPtr) As Boolean
        Return Handle <> IntPtr.Zero AndAlso Handle <> New IntPtr(-1)
    End Function

    Public Shared Function SPI_IntegersToLong(ByVal High As Integer, ByVal Low As Integer) As Long
        Return (CLng(High) << 32) Or (CLng(Low) And &HFFFFFFFFL)
    End Function

    ''' <summary>
    ''' The text up to the first null character.
    ''' </summary>
    Public Shared Function SPI_CstrToVBstr(ByVal Text As String) As String
        If Text Is Nothing Then Return ""
        Dim p As Integer = Text.IndexOf(ChrW(0))
        Return If(p < 0, Text, Text.Substring(0, p))
    End Function
#End Region

#Region "Strings and paths"
    ''' <summary>
    ''' Returns the first item of List up to a delimiter (default space or tab) and removes it
    ''' and the delimiter from List; "" once List is used up. Double quotes group text holding
    ''' delimiters and are removed ("" inside quotes stands for one quote).
    ''' </summary>
    Public Function SPI_ParseDelimitedString(ByRef List As String, Optional ByVal Delimiters As String = " " & vbTab) As String
        Dim Item As New StringBuilder
        Dim InQuotes As Boolean
        Dim i As Integer = 0
        If List Is Nothing Then List = ""
        Do While i < List.Length
            Dim c As Char = List(i)
            If c = """"c Then
                If InQuotes AndAlso i + 1 < List.Length AndAlso List(i + 1) = """"c Then
                    Item.Append(c)
                    i += 1
                Else
                    InQuotes = Not InQuotes
                    Item.Append(c)
                End If
            ElseIf Not InQuotes AndAlso Delimiters.IndexOf(c) >= 0 Then
                Exit Do
            Else
                Item.Append(c)
            End If
            i += 1
        Loop
        List = If(i + 1 < List.Length, List.Substring(i + 1), "")
        ' Quotes stay inside an item (/U"a b" parses again later); they go only where they enclose it.
        If Item.Length < 2 OrElse Item(0) <> """"c OrElse Item(Item.Length - 1) <> """"c Then Return Item.ToString()
        Dim Inner As String = Item.ToString(1, Item.Length - 2)
        ' Mono's Command() hands an argument holding a space back enclosed as a whole ("/RRel One"), where
        ' Windows gives /R"Rel One": a switch that is one of the program's arguments gets its value quoted
        ' again, so the second parse of the value yields all of it.
        If Inner.Length > 2 AndAlso Inner(0) = "/"c AndAlso Array.IndexOf(Environment.GetCommandLineArgs(), Inner, 1) > 0 Then
            Return Inner.Substring(0, 2) & """" & Inner.Substring(2).Replace("""", """""") & """"
        End If
        Return Inner
    End Function

    ''' <summary>
    ''' Path with Separator at its end (an empty path stays empty).
    ''' </summary>
    Public Function SPI_BackslashAtEnd(ByVal Path As String, Optional ByVal Separator As String = "\") As String
        If Len(Path) = 0 OrElse Path.EndsWith(Separator) Then Return If(Path, "")
        Return Path & Separator
    End Function

    ''' <summary>
    ''' Path without trailing separators (Separator "" means backslash).
    ''' </summary>
    Public Function SPI_NoBackslashAtEnd(ByVal Path As String, Optional ByVal Separator As String = "") As String
        If Len(Separator) = 0 Then Separator = "\"
        If Path Is Nothing Then Return ""
        Do While Path.Length > 0 AndAlso Path.EndsWith(Separator)
            Path = Path.Substring(0, Path.Length - Separator.Length)
        Loop
        Return Path
    End Function

    Private Shared Function LastSeparator(ByVal Path As String) As Integer
        Return Path.LastIndexOfAny(New Char() {"\"c, "/"c})
    End Function

    ''' <summary>
    ''' The folder part of a file path, with or without its trailing separator.
    ''' </summary>
    Public Function SPI_GetDirFromPath(ByVal Path As String, Optional ByVal WithSeparator As Boolean = False) As String
        If Path Is Nothing Then Return ""
        Dim p As Integer = LastSeparator(Path)
        If p < 0 Then Return ""
        Return Path.Substring(0, If(WithSeparator, p + 1, p))
    End Function

    Public Function SPI_GetFileFromPath(ByVal Path As String) As String
        If Path Is Nothing Then Return ""
        Return Path.Substring(LastSeparator(Path) + 1)
    End Function

    ''' <summary>
    ''' The UNC form of a path. Without mapped network drives, a path is its own UNC form.
    ''' </summary>
    Public Function SPI_UNCPath(ByVal Path As String) As String
        Return If(Path, "")
    End Function

    ''' <summary>
    ''' Splits "\\server\share\path", "ftp://server/path" or "C:\path" into PathParts; a local
    ''' path gets this computer's name.
    ''' </summary>
    Public Sub SPI_SplitPath(ByVal Path As String, ByRef PathParts As SPIPathParts)
        PathParts = New SPIPathParts With {.ServerName = "", .ShareName = "", .Drive = "", .Path = ""}
        If Path Is Nothing Then Exit Sub
        If Path.StartsWith("\\") Then
            Dim Parts() As String = Path.Substring(2).Split(New Char() {"\"c}, 3)
            PathParts.IsUNC = True
            PathParts.ServerName = Parts(0)
            If Parts.Length > 1 Then PathParts.ShareName = Parts(1)
            PathParts.Path = If(Parts.Length > 2, "\" & Parts(2), "\")
        ElseIf Path.StartsWith("ftp://", StringComparison.OrdinalIgnoreCase) OrElse Path.StartsWith("sftp://", StringComparison.OrdinalIgnoreCase) Then
            Dim Rest As String = Path.Substring(Path.IndexOf("//") + 2)
            Dim p As Integer = Rest.IndexOf("/"c)
            PathParts.IsFTP = True
            PathParts.ServerName = If(p < 0, Rest, Rest.Substring(0, p))
            PathParts.Path = If(p < 0, "/", Rest.Substring(p))
        Else
            PathParts.ServerName = SPI_GetComputerName()
            If Path.Length >= 2 AndAlso Path(1) = ":"c Then
                PathParts.Drive = Path.Substring(0, 2)
                PathParts.Path = Path.Substring(2)
            Else
                PathParts.Path = Path
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text with the Like pattern characters that occur in names ([ #) bracketed; the mask
    ''' wildcards * and ? keep their meaning.
    ''' </summary>
    Public Function SPI_RemoveLikeCharacters(ByVal Text As String) As String
        Dim Result As New StringBuilder
        For Each c As Char In If(Text, "")
            If "[#".IndexOf(c) >= 0 Then Result.Append("[").Append(c).Append("]") Else Result.Append(c)
        Next
        Return Result.ToString()
    End Function

    ''' <summary>
    ''' A database value as a string; Nothing and DBNull give "".
    ''' </summary>
    Public Function SPI_StringFromObj(ByVal Value As Object) As String
        If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
        Return CStr(Value)
    End Function

    Private Shared ReadOnly s_ByteUnits() As String = {"bytes", "KB", "MB", "GB", "TB"}

    ''' <summary>
    ''' A byte count as "1.5 MB"; ExactBytes adds the count in bytes, NoFraction drops the
    ''' decimals and PadLeft right-aligns the number for lists.
    ''' </summary>
    Public Function SPI_FormatByteCount(ByVal ByteCount As Decimal, Optional ByVal ExactBytes As Boolean = False, _
                                        Optional ByVal NoFraction As Boolean = False, Optional ByVal PadLeft As Boolean = False) As String
        Dim Value As Decimal = ByteCount
        Dim Unit As Integer = 0
        Do While Math.Abs(Value) >= 1024 AndAlso Unit < s_ByteUnits.Length - 1
            Value /= 1024
            Unit += 1
        Loop
        Dim Number As String = If(Unit = 0 OrElse NoFraction, Math.Round(Value).ToString("#,##0"), Value.ToString("#,##0.0#"))
        If PadLeft Then Number = Number.PadLeft(8)
        Dim Text As String = Number & " " & s_ByteUnits(Unit)
        If ExactBytes AndAlso Unit > 0 Then Text &= " (" & ByteCount.ToString("#,##0") & " bytes)"
        Return Text
    End Function

    Public Function SPI_ByteCountToString(ByVal ByteCount As Decimal) As String
        Return SPI_FormatByteCount(ByteCount, False, False, False)
    End Function

    ''' <summary>
    ''' Reads a count written by SPI_FormatByteCount back into ByteCount; False if Text is not one.
    ''' </summary>
    Public Function SPI_StringToByteCount(ByVal Text As String, ByRef ByteCount As Long) As Boolean
        Dim Parts() As String = Trim(If(Text, "")).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Value As Decimal
        If Parts.Length = 0 OrElse Not Decimal.TryParse(Parts(0), Value) Then Return False
        Dim Unit As Integer = If(Parts.Length > 1, Array.IndexOf(s_ByteUnits, Parts(1)), 0)
        If Unit < 0 Then Return False
        ByteCount = CLng(Value * CDec(Math.Pow(1024, Unit)))
        Return True
    End Function

    ''' <summary>
    ''' File attributes as letters: R read-only, H hidden, S system, D directory, A archive,
    ''' T temporary, C compressed, O offline, E encrypted.
    ''' </summary>
    Public Function SPI_FormatFileAttr(ByVal Attributes As Integer) As String
        Dim Result As New StringBuilder
        Dim Letters() As Char = {"R"c, "H"c, "S"c, "D"c, "A"c, "T"c, "C"c, "O"c, "E"c}
        Dim Bits() As FileAttributes = {FileAttributes.ReadOnly, FileAttributes.Hidden, FileAttributes.System, _
            FileAttributes.Directory, FileAttributes.Archive, FileAttributes.Temporary, FileAttributes.Compressed, _
            FileAttributes.Offline, FileAttributes.Encrypted}
        For i As Integer = 0 To Bits.Length - 1
            If (Attributes And Bits(i)) <> 0 Then Result.Append(Letters(i))
        Next
        Return Result.ToString()
    End Function

    ''' <summary>
    ''' A duration stored as a date/time (databases before level 50: days from 30 Dec 1899) in
    ''' seconds, as later levels store it.
    ''' </summary>
    Public Function SPI_DBDuration(ByVal Duration As Date) As Double
        Return (Duration - Date.FromOADate(0)).TotalSeconds
    End Function
#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Log.LogStop()
    End Sub

End Class
