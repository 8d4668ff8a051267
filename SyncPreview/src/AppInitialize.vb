' Starts a preview run. AppInit builds the shared database, common and agent objects and has
' ProcessCommandLine parse the switches and load the named schedule or relation. It then either
' starts a separate preview process with a command line, or sends that command line as an
' asynchronous message to an agent found in the scheduler's logon rows. The two methods share
' m_OutputCmd: ProcessCommandLine fills it with database, relation or schedule, computer and user
' switches, and AppInit adds the local agent's GUID, name, access name and port.
' ProcessCommandLine must run before the agent set is created and before those agent switches are
' added, and it replaces MSPIPreview.cAdoNet with a connection built from the parsed options, so
' every object created afterwards uses that one. Failures are reported through the SPI message
' manager and reach the caller only as a False result.
Imports System
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32
Imports SPIAgentSetLib.SPIAgentItem

''' <summary>
''' Holds the switch string and the /L and /TA results that ProcessCommandLine records and AppInit
''' reads later. One instance serves one startup, since m_OutputCmd is only ever appended to.
''' </summary>
Friend Class AppInitialize

#Region "Local Class Constants"
    ''' <summary>
    ''' Prefix for the routine name pushed onto the SPI routine stack, giving
    ''' "AppInitialize.AppInit".
    ''' </summary>
    Private Const ModuleName As String = "AppInitialize"
#End Region

#Region "Local Class Variables"
    ''' <summary>
    ''' Switch string handed on to the preview program. Each switch is written as a space, the
    ''' switch, then its value in double quotes, e.g. ` /C"PC1"`. ProcessCommandLine fills it first
    ''' and AppInit then adds the agent switches /2 to /5; 512 is only the starting capacity.
    ''' </summary>
    Private m_OutputCmd As New StringBuilder(512)
    ''' <summary>
    ''' Set by the /L switch. It selects the agent-message path in AppInit instead of starting a
    ''' local process.
    ''' </summary>
    Private m_ViaScheduler As Boolean
    ''' <summary>
    ''' Set only by /TA, which also turns on local tracing. It is passed twice to the SPIAgentSet
    ''' constructor.
    ''' </summary>
    Private m_paramTraceAgent As Boolean    'Controls whether AGENT is traced
    ''' <summary>
    ''' Holds the /L value, or the schedule's SchedServer when /L was not given. A bare /L leaves an
    ''' empty string rather than Nothing, so it is not replaced later and means no computer filter
    ''' in AppInit's logon query.
    ''' </summary>
    Private m_SchedulerName As String
#End Region

    '- Win32 Extern Definitions.
    Private Declare Function RegisterWindowMessage Lib "User32.dll" Alias "RegisterWindowMessageA" (ByVal lpsz As String) As Integer
    ''' <summary>
    ''' RtlMoveMemory overloads, each typed for one source, so the marshaller passes a pointer to
    ''' that value's unmanaged layout; AppInit uses them to pack one contiguous message buffer. The
    ''' string is marshalled as null-terminated UTF-16, so Length counts bytes, and AppInit passes a
    ''' length that covers the terminator.
    ''' </summary>
    Private Declare Sub CopyMemoryString Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal Source As String, ByVal Length As Integer)
    Private Declare Sub CopyMemorySPIAsyncInfo Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SPIAsyncInfo, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgBlockPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgRecordPrefix Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal Length As Integer)
    Private Declare Sub CopyMemoryAgentMsgShell Lib "kernel32" Alias "RtlMoveMemory" (ByVal DestinationAddr As IntPtr, ByRef Source As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Shell, ByVal Length As Integer)


    ''' <summary>
    ''' Builds the shared objects in dependency order, runs ProcessCommandLine, checks the per-user
    ''' registry key, creates the agent, server and message objects, then launches or signals the
    ''' preview. Returns True only if every step completes. /?, a bad argument, an unknown schedule
    ''' or relation, or no usable scheduler logon all return False, most of them after a message to
    ''' the user.
    ''' </summary>
    Public Function AppInit() As Boolean
        'AppInit Purpose:
        '---------------------------------------------------------------------------------------------------
        '      Initialize the operating environment:  databases, startup processes,
        '            and recovery from a previouisly abnornal termination.
        '
        'AppInit Returns:
        '---------------------------------------------------------------------------------------------------
        '   TRUE - successfully initialized
        '   FALSE - error occured or if already initialized
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Dim ReturnCode As Boolean
        ' Stack depth returned by SPI_RoutinePush. The Finally pops back to it even when Exit Try
        ' or an exception leaves early.
        Dim RPCount As Integer

        Try
            RPCount = SPIMsgManager.cSPI.SPI_RoutinePush(ModuleName & ".AppInit", STACK_ONLY)

            ' Order matters: SyncDBAccess takes this AdoNet object, and SyncCommon takes the
            ' SyncDBAccess. ProcessCommandLine later replaces cAdoNet and hands the new instance
            ' to SyncDBAccess.
            MSPIPreview.cAdoNet = New SPIDBLib.SPIAdoNet(SPIMsgManager.cSPI)
            MSPIPreview.cSyncDBAccess = New SyncDBLib.SyncDBAccess(SPIMsgManager.cSPI, MSPIPreview.cAdoNet)

            MSPIPreview.cSyncCommon = New SyncCommonLib.SyncCommon(SPIMsgManager.cSPI, True, MSPIPreview.cSyncDBAccess)

            '- Read Custom or OEM specific modifications
            MSPIPreview.cSyncDBAccess.ReadOEMxml()

            ' Registry base path under which the Preview subkey is checked below. It must be set
            ' before that check.
            SPIMsgManager.cSPI.ProductRegBaseKey = "Software\BravaDor\" & SPIMsgManager.cSPI.ProductName
            '+ Set help file to current language
            MSPIPreview.cSyncCommon.SetHelpNamespace()

            '- Process the runtime arguements
            If Not ProcessCommandLine() Then Exit Try

            'Get options
            MSPIPreview.cSyncCommon.SyncOptionsGet()

            '- Verify and Initialize the agent
            Dim TmpKey As RegistryKey = Registry.CurrentUser.OpenSubKey(SPIMsgManager.cSPI.ProductRegBaseKey & "\Preview", False)
            ' The key is opened read-only just to test that it exists. When it is missing, it is
            ' created under HKEY_CURRENT_USER.
            If TmpKey Is Nothing Then
                'Try to create the key under HKEY_CURRENT_USER
                TmpKey = Registry.CurrentUser.CreateSubKey(SPIMsgManager.cSPI.ProductRegBaseKey & "\Preview")
                ' If creation still yields Nothing, an error naming the full key path is attached
                ' and raised through SPI.
                If TmpKey Is Nothing Then
                    SPIMsgManager.cSPI.SPI_ErrAttach(1010, SPIMsgManager.SPI_Msg(2872) & SPIMsgManager.cSPI.ProductRegBaseKey & "\Preview", True, False, -1, False, 0, 0, Nothing, "")
                    SPIMsgManager.cSPI.SPI_ErrRaise()
                End If
            End If
            ' Only the key's existence matters here, so the handle is closed at once.
            If TmpKey IsNot Nothing Then
                TmpKey.Close()
                TmpKey = Nothing
            End If

            ' Created after ProcessCommandLine so that the /TA choice reaches it through
            ' m_paramTraceAgent.
            MSPIPreview.AgentSet = New SPIAgentSetLib.SPIAgentSet(SPIMsgManager.cSPI, False, Nothing, False, SPIAgentSetLib.SPIAgentItem.SPIAgentRequestFlags.NONE, m_paramTraceAgent, m_paramTraceAgent, False, Nothing, False, False, False)
            ' Adds the local agent's identity to the switches ProcessCommandLine already wrote,
            ' each value in quotes: /2 is the target GUID in brace form ("B", e.g. {…}), /3 the
            ' agent name, /4 the access name and /5 the port.
            m_OutputCmd.Append(" /2""")
            m_OutputCmd.Append(MSPIPreview.AgentSet.LocalAgent.AgentConnect.AgentId.TargetGUID.ToString("B"))
            m_OutputCmd.Append("""")
            m_OutputCmd.Append(" /3""")
            m_OutputCmd.Append(MSPIPreview.AgentSet.LocalAgent.AgentName)
            m_OutputCmd.Append("""")
            m_OutputCmd.Append(" /4""")
            m_OutputCmd.Append(MSPIPreview.AgentSet.LocalAgent.AgentAccessName)
            m_OutputCmd.Append("""")
            m_OutputCmd.Append(" /5""")
            m_OutputCmd.Append(MSPIPreview.AgentSet.LocalAgent.AgentConnect.AgentPort)
            m_OutputCmd.Append("""")

            ' Receives MSPIPreview.cAdoNet as it stands now, which is the instance
            ' ProcessCommandLine built from the parsed options and then closed.
            MSPIPreview.ServerSet = New QuaroTo.SPIServerSet(SPIMsgManager.cSPI, MSPIPreview.AgentSet, MSPIPreview.cAdoNet)
            MSPIPreview.ServerSet.Initialize(Nothing)

            MSPIPreview.cSyncAsyncMsgs = New SyncAsyncMsgsLib.SyncAsyncMsgs(SPIMsgManager.cSPI, MSPIPreview.cSyncCommon, Nothing, MSPIPreview.AgentSet, False)

            ' With /L, the preview is requested as a message through a scheduler's agent.
            ' Otherwise a local process is started with the same switch string.
            If m_ViaScheduler Then
                '?Need agent session ID to come from scheduler in case its alias name is modified by user
                Dim LogonsRow As SyncDBLib.DBTables.AgentLogonsRow = Nothing

                'The agent can come from the Notify List on the /L command.
                Dim sqlStmt As String = "SELECT * From AgentLogons Where AgentPgmId = " & MSPIPreview.cSyncCommon.ProgIdScheduler & " AND AgentGUID IS NOT NULL"
                ' The computer filter is added only for a non-empty /L value, with single quotes
                ' doubled so the name stays inside its SQL literal. Without it, any scheduler
                ' logon that has a GUID qualifies.
                If m_SchedulerName IsNot Nothing AndAlso m_SchedulerName.Length > 0 Then
                    sqlStmt &= " AND Computer = '" & Replace(m_SchedulerName, "'", "''") & "'"
                End If
                MSPIPreview.cAdoNet.FillDataTable(sqlStmt, Nothing, CommandType.Text, 600, Nothing, Nothing, False, CType(MSPIPreview.cSyncDBAccess.Tables.AgentLogons, System.Data.DataTable), 0, Nothing, Nothing, False)

                ' The loop stops at the first row with a non-empty AgentGUID and leaves LogonsRow
                ' on that row, which is the agent used for the send below. If no row qualifies,
                ' the user gets a message formatted with the scheduler name and AppInit returns
                ' False.
                Dim ValidGUID As Boolean = False
                For Each LogonsRow In MSPIPreview.cSyncDBAccess.Tables.AgentLogons
                    If LogonsRow.AgentGUID.Length > 0 Then
                        ValidGUID = True
                        Exit For
                    End If
                Next
                If Not ValidGUID Then
                    Err.Clear()
                    SPIMsgManager.cSPI.SPI_DebugNotify(String.Format(SPIMsgManager.SPI_Msg(3698), m_SchedulerName), MsgBoxStyle.Exclamation, True)
                    Exit Try
                End If

                ' These four values, followed by the switch string as UTF-16 text, are packed in
                ' this order into one buffer: SPIAsyncInfo, AgentMsgBlockPrefix,
                ' AgentMsgRecordPrefix, AgentMsg_Shell.
                Dim MsgShell As New SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_Shell
                Dim MsgHead As New SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix
                Dim MsgBlockHead As New SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix
                Dim AsyncInfo As New SPIAsyncInfo

                'Populate Agent Async Completion Message
                MsgShell.AgentPgmId = MSPIPreview.cSyncCommon.ProgIdSyncFiles
                ' Byte length of the switch string as UTF-16 plus its null terminator. A
                ' 60-character string gives (60 + 1) * 2 = 122.
                MsgShell.LenCmdOperands = (m_OutputCmd.ToString.Length + 1) * 2
                MsgHead.RecType = SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_RecType.PREVIEW_REPORT_INIT
                ' Each length wraps the ones inside it: RecLength covers the record prefix, shell
                ' and text, MsgLength adds the block prefix, and StructSize adds SPIAsyncInfo.
                ' With the 122-byte text, StructSize is the size of all four structures plus 122,
                ' exactly the bytes written below.
                MsgHead.RecLength = System.Runtime.InteropServices.Marshal.SizeOf(MsgHead) + System.Runtime.InteropServices.Marshal.SizeOf(MsgShell) + MsgShell.LenCmdOperands
                MsgBlockHead.MsgApp = SPIMsgManager.cSPI.AgentAppCode
                MsgBlockHead.MsgVersion = 1
                MsgBlockHead.MsgLength = System.Runtime.InteropServices.Marshal.SizeOf(MsgBlockHead) + MsgHead.RecLength
                AsyncInfo.StructVersion = -5535
                AsyncInfo.StructSize = System.Runtime.InteropServices.Marshal.SizeOf(AsyncInfo) + MsgBlockHead.MsgLength
                AsyncInfo.Action = SPIAsyncInfo_Action.SendOnly

                ' One unmanaged block holds the whole message. The inner Finally frees it whether
                ' or not the send succeeds.
                Dim ptrMemory As IntPtr = SPIMsgManager.cSPI.SPI_MemoryAllocate(AsyncInfo.StructSize)
                ' ptrTemp walks forward through the block. Each copy is followed by an advance of
                ' the same size, so the pieces sit back to back with no gaps.
                Dim ptrTemp As IntPtr = ptrMemory

                'Copy AsyncInfo area
                CopyMemorySPIAsyncInfo(ptrTemp, AsyncInfo, System.Runtime.InteropServices.Marshal.SizeOf(AsyncInfo))
                ' The address arithmetic goes through Int64 so the pointer is not truncated in a
                ' 64-bit process.
                ptrTemp = CType(ptrTemp.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(AsyncInfo), IntPtr)
                'Copy Message block prefix
                CopyMemoryAgentMsgBlockPrefix(ptrTemp, MsgBlockHead, System.Runtime.InteropServices.Marshal.SizeOf(MsgBlockHead))
                ptrTemp = CType(ptrTemp.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(MsgBlockHead), IntPtr)
                'Copy Message type
                CopyMemoryAgentMsgRecordPrefix(ptrTemp, MsgHead, System.Runtime.InteropServices.Marshal.SizeOf(MsgHead))
                ptrTemp = CType(ptrTemp.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(MsgHead), IntPtr)
                'Copy AgentMsg_Shell type
                CopyMemoryAgentMsgShell(ptrTemp, MsgShell, System.Runtime.InteropServices.Marshal.SizeOf(MsgShell))
                ptrTemp = CType(ptrTemp.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(MsgShell), IntPtr)
                ' Copies LenCmdOperands bytes, which covers every character plus the terminating
                ' null of the marshalled string.
                CopyMemoryString(ptrTemp, m_OutputCmd.ToString(), MsgShell.LenCmdOperands)
                ' After this advance, ptrTemp equals ptrMemory + StructSize, matching the lengths
                ' computed above.
                ptrTemp = CType(ptrTemp.ToInt64() + MsgShell.LenCmdOperands, IntPtr)

                'The agent can come from the Notify List on the /L command.
                Try
                    ' Uses the logon row chosen by the GUID loop. A GUID string that does not
                    ' parse throws here and goes to the Catch below.
                    Dim LogonGUID As New Guid(LogonsRow.AgentGUID)

                    'Normal transfer case
                    Dim SPIAgent As SPIAgentSetLib.SPIAgentItem = MSPIPreview.AgentSet.AttachAgent(LogonsRow.Computer, LogonsRow.AgentIPAddr, LogonsRow.AgentPort, 0, LogonGUID, Nothing, True, "", "", -1, Nothing)
                    ' AttachAgent gets the logon's computer, IP address, port and GUID. A result
                    ' of Nothing means no agent was attached, and it becomes an exception carrying
                    ' message 3592.
                    If SPIAgent IsNot Nothing Then
                        Dim SPIException As SPICommonLib.SPIException
                        ' The send reports failure by returning an SPIException rather than
                        ' throwing, so a non-Nothing result is thrown here to share the Catch
                        ' path.
                        SPIException = SPIAgent.SPIAgent_AsyncMsgSend(ptrMemory, AsyncInfo.StructSize, True, False)
                        If SPIException IsNot Nothing Then Throw SPIException
                    Else
                        Throw New Exception(SPIMsgManager.SPI_Msg(3592))
                    End If
                Catch exAll As Exception
                    ' Error details are attached and the exception is rethrown, so the outer Catch
                    ' attaches again and shows a critical notice. AppInit then returns False.
                    SPIMsgManager.SPI_AssertErrAttach(exAll, "", "")
                    Throw
                Finally
                    ' Runs after a successful send, a failed attach or a bad GUID alike, so the
                    ' block is released exactly once.
                    SPIMsgManager.cSPI.SPI_MemoryFree(ptrMemory)
                End Try

            Else
                'Start the preview process
                Dim PreviewAppPath As String = SPIMsgManager.AppPath & "SyncFiles.exe"
                ' Starts the preview executable in AppPath, with AppPath as the working directory
                ' and the whole switch string as its arguments. The exact command line is logged
                ' first.
                Dim PreviewStartInfo As New ProcessStartInfo
                PreviewStartInfo.Arguments = m_OutputCmd.ToString
                PreviewStartInfo.FileName = PreviewAppPath
                PreviewStartInfo.WindowStyle = ProcessWindowStyle.Normal
                PreviewStartInfo.WorkingDirectory = SPIMsgManager.AppPath

                SPIMsgManager.cSPI.cSPILog.InsertMsg("Starting Process: " & PreviewAppPath & " " & m_OutputCmd.ToString, True, True)
                ' The started process is not waited on; AppInit returns as soon as it is launched.
                Process.Start(PreviewStartInfo)
            End If

            ' Reached only when no step exited early or threw.
            ReturnCode = True

        Catch exAll As Exception
            SPIMsgManager.SPI_AssertErrAttach(exAll, "", "")
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        Finally
            SPIMsgManager.cSPI.SPI_RoutinePop(RPCount)
        End Try
        Return ReturnCode
    End Function


    ''' <summary>
    ''' Parses the switches, checks how they combine, starts tracing and opens the database chosen
    ''' by /J or by /D and /I. It then loads the one schedule or relation named by /S or /R, sets
    ''' RunningArchive from its root paths and writes the closing switches into m_OutputCmd. Switch
    ''' errors are collected and shown together; any such error, /?, or a missing schedule or
    ''' relation returns False.
    ''' </summary>
    Private Function ProcessCommandLine() As Boolean
        'ProcessCommandLine Purpose:
        '---------------------------------------------------------------------------------------------------
        '   Recover Command arguments and process.
        '      /?  brief help
        '      /T  controls logging of trace
        '      /J  database path and file name, or database name if /C specifies the Agent computer
        '      /I  server and instance name of the SQL Server database
        '      /D  database name
        '      /R  relation name.  This is only used if a single RelationRoots table is needed.
        '      /S  schedule name.  Used to load schedule and list of associated relations.
        '      /C  agent computer name.  Use or instance name to indicate remote agent
        '      /U  UserId, if not specified, the default UserId is used
        '      /P  Log file folder.  Default is AppPath
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Dim ReturnCode As Boolean
        Dim CmdArguements As String
        Dim CmdArgument As String
        Dim CmdArgName As String
        Dim CmdArgValue As String
        ' Each param starts empty, and the duplicate checks below read an empty value as "not yet
        ' given". A switch given with no value therefore leaves it empty and can be repeated
        ' without complaint.
        Dim paramDatabasePath As String = ""            'Alternative database path
        Dim paramComputerName As String = ""            'Computer name (Agent to communicate with)
        Dim paramDatabaseName As String = ""            'Database Name
        Dim paramInstance As String = ""                'Instance Name
        Dim paramRelationName As String = ""            'Relation Name
        Dim paramScheduleName As String = ""            'Schedule Name
        Dim paramLogFolder As String = ""               'Folder to place the log file
        Dim paramUserId As String = ""                  'Alternate UserId
        ' Collects all argument errors, or the help text, so they appear together in one message.
        Dim OutputMessage As New StringBuilder(512)
        Dim DesktopFolderId As Integer
        Dim RelationId As Integer
        Dim OptionFlagSet As Boolean

        Try

            ' Command() returns the raw argument text after the program name.
            CmdArguements = Command()

            ' The loop only ends when CmdArguements becomes empty (or through Exit Try). Each pass
            ' therefore relies on SPI_ParseDelimitedString removing the token it returns.
            Do While Len(CmdArguements) <> 0
                '- Get the operator part of the Comand Arguement
                CmdArgument = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(CmdArguements, " "))

                ' Runs of spaces produce empty tokens, which are skipped.
                If Len(CmdArgument) = 0 Then
                    '- Additional empty string should be ignored
                Else
                    '- Extract the operator part of the Comand Arguement
                    '+ Get the first 2 characters of the command, anything beyond are keywords.
                    CmdArgName = UCase(Left(CmdArgument, 2))

                    '- Get the operant part of the Comand Arguement
                    If Len(CmdArgument) > 2 Then
                        ' The value is everything after the two-character switch, cut at the next
                        ' space. For example, "/tw" gives name "/T" and value "w", and "/DSales"
                        ' gives "/D" and "Sales".
                        CmdArgValue = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(Mid(CmdArgument, 3), " "))
                    Else
                        '- When the operant is omitted
                        CmdArgValue = ""
                    End If

                    '- Process the command Arguement
                    Select Case CmdArgName

                        ' Builds the help text from message resources and shows it. Exit Try skips
                        ' the remaining arguments and all database work, so /? always returns
                        ' False.
                        Case "/?"
                            '- Get Command line syntax help
                            With OutputMessage
                                .Append(String.Format(SPIMsgManager.SPI_Msg(2810), SPIMsgManager.cSPI.SPI_ProgramName))
                                .Append(vbNewLine)
                                .Append(SPIMsgManager.SPI_Msg(2831))
                                .Append(SPIMsgManager.SPI_Msg(2811))
                                .Append(SPIMsgManager.SPI_Msg(2812))
                                .Append(SPIMsgManager.SPI_Msg(2813))
                                .Append(SPIMsgManager.SPI_Msg(2814))
                                .Append(vbNewLine)
                                .Append(vbNewLine)

                                '---------------- START  HELP ----------------------
                                .Append("/?")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2815))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3425))
                                .Append(vbNewLine)
                                '---------------- END    HELP ----------------------

                                '---------------- START  TRACE -----------------------
                                .Append("/T")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3426))
                                .Append(vbNewLine)
                                .Append("/TW")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3427))
                                .Append(vbNewLine)
                                .Append("/TM")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3730))
                                .Append(vbNewLine)
                                '---------------- END    TRACE -----------------------

                                .Append(SPIMsgManager.SPI_Msg(3593))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3429))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2822))
                                .Append(vbNewLine)
                                .Append(vbNewLine)
                                .Append(SPIMsgManager.SPI_Msg(2829))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3430))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3431))
                                .Append(vbNewLine)
                                .Append(SPIMsgManager.SPI_Msg(2830))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3431))
                                .Append(vbNewLine)
                                .Append("/I""" & "Sql Server Name\Instance Name"" used only if /D is specified. ")
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2837))
                                .Append(vbNewLine)
                                .Append(vbNewLine)
                                .Append(SPIMsgManager.SPI_Msg(3556))
                                .Append(vbNewLine)
                                .Append(SPIMsgManager.SPI_Msg(3558))
                                .Append(vbNewLine)
                                .Append(SPIMsgManager.SPI_Msg(3594))
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3441))
                                .Append(vbNewLine)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3442))
                                .Append(vbNewLine)
                                .Append(vbNewLine)
                            End With

                            SPIMsgManager.cSPI.SPIMsgBox(OutputMessage.ToString, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            Exit Try

                        ' The value is compared without regard to case. W turns on only wrap mode;
                        ' A turns on tracing for both this program and the agent; M starts memory
                        ' statistics without turning on tracing; an empty value starts plain
                        ' tracing; anything else is recorded as an error.
                        Case "/T"
                            '- Collect tracing request
                            If UCase(CmdArgValue) = "W" Then
                                '- Trace is active with Wrap=True
                                MSPIPreview.paramTraceWrap = True
                            ElseIf UCase(CmdArgValue) = "A" Then
                                '- Trace the Agent as well
                                m_paramTraceAgent = True
                                MSPIPreview.paramTrace = True
                            ElseIf UCase(CmdArgValue) = "M" Then
                                '- Collect Memory statistics
                                SPIMsgManager.cSPI.cSPILog.MemoryStatsStart()
                            ElseIf Len(CmdArgValue) = 0 Then
                                '- Trace is active with Wrap=False
                                MSPIPreview.paramTrace = True
                            Else
                                '- Collect error condition
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2825), CmdArgName, CmdArgValue))
                                OutputMessage.Append(vbNewLine)
                            End If

                        ' A bare /L sets m_SchedulerName to an empty string, not Nothing, so a
                        ' schedule's SchedServer will not overwrite it later.
                        Case "/L"
                            '- Specifies the command is initiated from a Scheduler program
                            m_ViaScheduler = True
                            m_SchedulerName = CmdArgValue

                        ' /J and /D exclude each other, and a second /J after a stored value is
                        ' reported as a duplicate. Either error is only recorded, and parsing goes
                        ' on.
                        Case "/J"
                            '- Database path specefied
                            If Len(paramDatabasePath) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            ElseIf Len(paramDatabaseName) > 0 Then
                                OutputMessage.Append(SPIMsgManager.SPI_Msg(2839))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramDatabasePath = CmdArgValue
                            End If

                        ' Unlike /J, /D also rejects an empty value.
                        Case "/D"
                            '- Database name specefied
                            If Len(paramDatabaseName) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            ElseIf Len(paramDatabasePath) > 0 Then
                                OutputMessage.Append(SPIMsgManager.SPI_Msg(2839))
                                OutputMessage.Append(vbNewLine)
                            ElseIf Len(CmdArgValue) = 0 Then
                                OutputMessage.Append(SPIMsgManager.SPI_Msg(2840))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramDatabaseName = CmdArgValue
                            End If

                        ' /I is stored without checking /D. It only takes effect through
                        ' SaveConnectionInfo, and it defaults to this computer when /D is given
                        ' alone.
                        Case "/I"
                            '- Instance name specefied
                            If Len(paramInstance) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramInstance = CmdArgValue
                            End If

                        ' /R and /S exclude each other, and the check after the loop requires at
                        ' least one of them.
                        Case "/R"
                            '- Relation name specefied
                            If Len(paramRelationName) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            ElseIf Len(paramScheduleName) > 0 Then
                                OutputMessage.Append(SPIMsgManager.SPI_Msg(3595))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramRelationName = CmdArgValue
                            End If

                        Case "/S"
                            '- Schedule name specefied
                            If Len(paramScheduleName) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            ElseIf Len(paramRelationName) > 0 Then
                                OutputMessage.Append(SPIMsgManager.SPI_Msg(3595))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramScheduleName = CmdArgValue
                            End If

                        ' Only the first non-empty value is kept. It is assigned to
                        ' cSPILog.LogFolder before tracing starts, so the trace log opens in that
                        ' folder.
                        Case "/P"
                            '- Log file path
                            If paramLogFolder.Length > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramLogFolder = CmdArgValue
                            End If

                        Case "/U"
                            '- UserId name specefied
                            If Len(paramUserId) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramUserId = CmdArgValue
                            End If

                        Case "/C"
                            '- Computer name specefied
                            If Len(paramComputerName) > 0 Then
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2838), CmdArgName))
                                OutputMessage.Append(vbNewLine)
                            Else
                                paramComputerName = CmdArgValue
                            End If

                        ' An unknown culture name makes the CultureInfo constructor throw, and the
                        ' error text goes into OutputMessage, so startup stops after parsing. Only
                        ' CurrentUICulture changes; the formatting culture is left as it was.
                        Case "/Z"
                            '- Ower-ride the current locale culture with a new one.  Specification consists of a two part name:
                            '   language identifier (required) and region (optional).  The language con prefix character
                            '   indicates a custom language ide.
                            Try
                                Dim cultureInfo As New System.Globalization.CultureInfo(CmdArgValue)
                                System.Threading.Thread.CurrentThread.CurrentUICulture = cultureInfo

                            Catch ex As Exception
                                '- Invalid <Culture Name>
                                OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2865), CmdArgValue))
                                OutputMessage.Append(SPICommonLib.SPIException.SPI_ExceptionMessage(ex))
                            End Try

                        ' Any other two-character prefix, including a token without a leading
                        ' slash, is reported with the whole token.
                        Case Else
                            '- Invalid command
                            OutputMessage.Append(String.Format(SPIMsgManager.SPI_Msg(2841), CmdArgument))
                            OutputMessage.Append(vbNewLine)
                    End Select

                End If

            Loop

            '- Save specified log file path otherwise defaults to AppPath
            SPIMsgManager.cSPI.cSPILog.LogFolder = paramLogFolder

            '- Check for use of the trace command
            If MSPIPreview.paramTraceWrap Then
                '- Trace is active with Wrap=True
                SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 1000)
            ElseIf MSPIPreview.paramTrace Then
                '- Trace is active with Wrap=False
                SPIMsgManager.cSPI.cSPILog.LogStart(True, True, 0)
            End If

            ' Neither /R nor /S was given. This error is added to any others rather than reported
            ' alone.
            If Len(paramRelationName) = 0 _
                    AndAlso Len(paramScheduleName) = 0 Then
                OutputMessage.Append(SPIMsgManager.SPI_Msg(3354))
                OutputMessage.Append(SPIMsgManager.SPI_Msg(3596))
                OutputMessage.Append(vbNewLine)
            End If

            ' Any collected text, from the loop or the check above, stops here with one
            ' exclamation notice and a False result, before the database is touched.
            If OutputMessage.Length > 0 Then
                Err.Clear()
                SPIMsgManager.cSPI.SPI_DebugNotify(OutputMessage.ToString, MsgBoxStyle.Exclamation, True)
                Exit Try
            End If

            ' With /D but no /I, the SQL Server is assumed to run on this computer. /I without /D
            ' is still passed on unchanged.
            If Len(paramDatabaseName) > 0 Then
                If Len(paramInstance) = 0 Then
                    '- Default the current computer if no instance name is specified
                    paramInstance = SPIMsgManager.cSPI.SPI_GetComputerName()
                End If
            End If

            ' Replaces the SPIAdoNet instance created in AppInit with one built from the parsed
            ' options, for the data adapters too.
            MSPIPreview.cAdoNet = New SPIDBLib.SPIAdoNet(SPIMsgManager.cSPI)
            MSPIPreview.cAdoNet.SaveConnectionInfo(paramDatabasePath, paramInstance, paramDatabaseName)
            MSPIPreview.cSyncDBAccess.SetAdoNet(MSPIPreview.cAdoNet)
            ' If the open fails, a message naming the product is shown and False is returned
            ' directly from inside the outer Try.
            Try
                MSPIPreview.cAdoNet.OpenDatabase("", False, True)
            Catch ExAll2 As Exception
                SPIMsgManager.cSPI.SPI_DebugNotify(ExAll2, String.Format(SPIMsgManager.SPI_Msg(2827), SPIMsgManager.cSPI.ProductName), MsgBoxStyle.Exclamation)
                Return ReturnCode
            End Try

            ' Constraints are switched off so that tables can be filled one at a time without the
            ' dataset checking the relations between them.
            MSPIPreview.cSyncDBAccess.Tables.EnforceConstraints = False
            ' Servers is read in full. RelationRoots, Schedules and RootPaths get their adapters
            ' now but are filled only after their select commands are narrowed below.
            MSPIPreview.cSyncDBAccess.DataAdapterInit(MSPIPreview.cSyncDBAccess.Tables.Servers, False, False, "")
            MSPIPreview.cSyncDBAccess.DataAdapterFill(MSPIPreview.cSyncDBAccess.Tables.Servers, False, 0)

            MSPIPreview.cSyncDBAccess.DataAdapterInit(MSPIPreview.cSyncDBAccess.Tables.RelationRoots, False, False, "")
            MSPIPreview.cSyncDBAccess.DataAdapterInit(MSPIPreview.cSyncDBAccess.Tables.Schedules, False, False, "")
            MSPIPreview.cSyncDBAccess.DataAdapterInit(MSPIPreview.cSyncDBAccess.Tables.RootPaths, False, False, "")

            MSPIPreview.RunningArchive = False

            ' The schedule is looked up with a parameter appended to the adapter's select text: a
            ' positional ? for OleDb when the database is Jet, or a named @ScheduleName for
            ' SqlClient otherwise.
            If paramScheduleName.Length > 0 Then
                'Load schedule and output the relations associated with the schedule.
                If MSPIPreview.cAdoNet.IsJet Then
                    With MSPIPreview.cSyncDBAccess.daOleSchedules.SelectCommand
                        .CommandText &= " Where ScheduleName=? "
                        Dim Parameter As New OleDb.OleDbParameter
                        With Parameter
                            .DbType = DbType.String
                            .Direction = ParameterDirection.Input
                            .ParameterName = "@ScheduleName"
                            .SourceColumn = "ScheduleName"
                            .Size = 255
                            .SourceVersion = DataRowVersion.Current
                            .Value = paramScheduleName
                        End With
                        MSPIPreview.cSyncDBAccess.daOleSchedules.SelectCommand.Parameters.Add(Parameter)
                    End With
                Else
                    With MSPIPreview.cSyncDBAccess.daSQLSchedules.SelectCommand
                        .CommandText &= " Where ScheduleName=@ScheduleName "
                        Dim Parameter As New SqlClient.SqlParameter
                        With Parameter
                            .DbType = DbType.String
                            .Direction = ParameterDirection.Input
                            .ParameterName = "@ScheduleName"
                            .SourceColumn = "ScheduleName"
                            .Size = 255
                            .SourceVersion = DataRowVersion.Current
                            .Value = paramScheduleName
                        End With
                        MSPIPreview.cSyncDBAccess.daSQLSchedules.SelectCommand.Parameters.Add(Parameter)
                    End With
                End If

                MSPIPreview.cSyncDBAccess.DataAdapterFill(MSPIPreview.cSyncDBAccess.Tables.Schedules, False, 0)

                ' The name must match exactly one schedule, and that schedule's ScheduleType must
                ' be 0. Any other row count or type shows a message and returns False.
                If (MSPIPreview.cSyncDBAccess.Tables.Schedules.Rows.Count = 1) Then
                    Dim ScheduleRow As SyncDBLib.DBTables.SchedulesRow = MSPIPreview.cSyncDBAccess.Tables.Schedules.Item(0)
                    If ScheduleRow.ScheduleType <> 0 Then
                        SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3597), paramScheduleName) & SPIMsgManager.SPI_Msg(3466), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                        Exit Try
                    Else
                        'Schedule name is correct; use it to filter RelationRoots.
                        MSPIPreview.ScheduleId = ScheduleRow.ScheduleId
                        ' The schedule's server is taken as the scheduler name only when /L was
                        ' absent.
                        If m_SchedulerName Is Nothing Then
                            m_SchedulerName = ScheduleRow.SchedServer
                        End If
                        RelationId = 0
                        DesktopFolderId = ScheduleRow.DesktopFolderId
                        OptionFlagSet = (ScheduleRow.Flags And 8) <> 0
                    End If
                Else
                    SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3497), paramScheduleName) & SPIMsgManager.SPI_Msg(3466), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                    Exit Try
                End If

                ' ScheduleId is an integer taken from the row, so it is concatenated directly.
                ' JobDefinitions is loaded first, then the schedule's relations through the join
                ' on RelationID.
                Dim sqlStmt As String = "Select * From JobDefinitions Where ScheduleId = " & MSPIPreview.ScheduleId
                MSPIPreview.cAdoNet.FillDataTable(sqlStmt, Nothing, CommandType.Text, 600, Nothing, Nothing, False, MSPIPreview.cSyncDBAccess.Tables.JobDefinitions, 0, Nothing, Nothing, False)

                sqlStmt = "Select R.* From RelationRoots As R INNER JOIN JobDefinitions as J ON J.RelationID = R.RelationID WHERE J.ScheduleID = " & MSPIPreview.ScheduleId
                MSPIPreview.cAdoNet.FillDataTable(sqlStmt, Nothing, CommandType.Text, 600, Nothing, Nothing, False, MSPIPreview.cSyncDBAccess.Tables.RelationRoots, 0, Nothing, Nothing, False)

            Else
                'Process one Relation
                If MSPIPreview.cAdoNet.IsJet Then
                    ' Same parameter pattern as the schedule lookup, here filtering RelationRoots
                    ' by RelationName.
                    With MSPIPreview.cSyncDBAccess.daOleRelationRoots.SelectCommand
                        .CommandText &= " Where RelationName=? "
                        Dim Parameter As New OleDb.OleDbParameter
                        With Parameter
                            .DbType = DbType.String
                            .Direction = ParameterDirection.Input
                            .ParameterName = "@RelationName"
                            .SourceColumn = "RelationName"
                            .Size = 255
                            .SourceVersion = DataRowVersion.Current
                            .Value = paramRelationName
                        End With
                        MSPIPreview.cSyncDBAccess.daOleRelationRoots.SelectCommand.Parameters.Add(Parameter)
                    End With
                Else
                    With MSPIPreview.cSyncDBAccess.daSQLRelationRoots.SelectCommand
                        .CommandText &= " Where RelationName=@RelationName "
                        Dim Parameter As New SqlClient.SqlParameter
                        With Parameter
                            .DbType = DbType.String
                            .Direction = ParameterDirection.Input
                            .ParameterName = "@RelationName"
                            .SourceColumn = "RelationName"
                            .Size = 255
                            .SourceVersion = DataRowVersion.Current
                            .Value = paramRelationName
                        End With
                        MSPIPreview.cSyncDBAccess.daSQLRelationRoots.SelectCommand.Parameters.Add(Parameter)
                    End With
                End If

                MSPIPreview.cSyncDBAccess.DataAdapterFill(MSPIPreview.cSyncDBAccess.Tables.RelationRoots, False, 0)

                ' Exactly one relation row is required. A ScheduleId of 0 marks a run for a single
                ' relation rather than a schedule.
                If MSPIPreview.cSyncDBAccess.Tables.RelationRoots.Rows.Count = 1 Then
                    Dim RelationRow As SyncDBLib.DBTables.RelationRootsRow = MSPIPreview.cSyncDBAccess.Tables.RelationRoots(0)
                    MSPIPreview.ScheduleId = 0
                    RelationId = RelationRow.RelationId
                    DesktopFolderId = RelationRow.DesktopFolderId
                    OptionFlagSet = (RelationRow.Flags And 2048) > 0
                Else
                    SPIMsgManager.cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(3493), paramRelationName) & SPIMsgManager.SPI_Msg(3466), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
                    Exit Try
                End If
            End If

            '- Attempt to find an active Agent that is attached to the Archive Location
            Dim ListRelIDs As New StringBuilder(128)
            ' Builds a comma list of the loaded relation IDs: IDs 3 and 7 give "3,7,", which
            ' becomes "IN (3,7)" once the trailing comma is removed. If a schedule has no
            ' relations, the builder is empty, Remove is called with -1 and throws, and the outer
            ' Catch returns False.
            Dim RelationsRow As SyncDBLib.DBTables.RelationRootsRow
            For Each RelationsRow In MSPIPreview.cSyncDBAccess.Tables.RelationRoots.Rows
                ListRelIDs.Append(RelationsRow.RelationId)
                ListRelIDs.Append(",")
            Next
            ListRelIDs.Remove(ListRelIDs.Length - 1, 1)
            Dim sqlStatement As String = "Select * From RootPaths Where RelationId IN (" & ListRelIDs.ToString & ") "

            ' The RootPaths select text is replaced outright, not appended to, on whichever
            ' adapter matches the database type.
            If MSPIPreview.cAdoNet.IsJet Then
                MSPIPreview.cSyncDBAccess.daOleRootPaths.SelectCommand.CommandText = sqlStatement
            Else
                MSPIPreview.cSyncDBAccess.daSQLRootPaths.SelectCommand.CommandText = sqlStatement
            End If
            MSPIPreview.cSyncDBAccess.DataAdapterFill(MSPIPreview.cSyncDBAccess.Tables.RootPaths, False, 0)

            ' RunningArchive, cleared before the lookups, becomes True if any root path of these
            ' relations carries the archive flag. The first match ends the loop.
            For Each RootPathsRow As SyncDBLib.DBTables.RootPathsRow In MSPIPreview.cSyncDBAccess.Tables.RootPaths.Rows
                If (RootPathsRow.Flags And RootPathFlag.cIsArchive) <> 0 Then
                    MSPIPreview.RunningArchive = True
                    Exit For
                End If
            Next

            'Close the database to start the re-scan for an alternative Server to talk to.
            MSPIPreview.cAdoNet.CloseDB(False)

            '- Add closing required parameters
            m_OutputCmd.Append(" /XP")
            ' The closing switches start with /XP. For Jet the database goes out as /J, using the
            ' AdoNet's own DatabasePath when /J was not given. Otherwise /D and /I carry the name
            ' and server the AdoNet actually resolved, not the raw arguments.
            If MSPIPreview.cAdoNet.IsJet Then
                m_OutputCmd.Append(" /J""")
                If Len(paramDatabasePath) = 0 Then paramDatabasePath = MSPIPreview.cAdoNet.DatabasePath
                m_OutputCmd.Append(paramDatabasePath)
                m_OutputCmd.Append("""")
            Else
                m_OutputCmd.Append(" /D""")
                m_OutputCmd.Append(MSPIPreview.cAdoNet.DatabaseName)
                m_OutputCmd.Append("""")
                m_OutputCmd.Append(" /I""")
                m_OutputCmd.Append(MSPIPreview.cAdoNet.SQLServerName)
                m_OutputCmd.Append("""")
            End If
            ' Because /R and /S exclude each other and one is required, exactly one of these
            ' branches applies. The chosen name is stored in MSPIPreview and the other name is
            ' cleared.
            If paramRelationName.Length > 0 Then
                MSPIPreview.RelationName = paramRelationName
                MSPIPreview.ScheduleName = ""
                m_OutputCmd.Append(" /R""")
                m_OutputCmd.Append(paramRelationName)
                m_OutputCmd.Append("""")
            Else
                MSPIPreview.ScheduleName = paramScheduleName
                MSPIPreview.RelationName = ""
                m_OutputCmd.Append(" /S""")
                m_OutputCmd.Append(paramScheduleName)
                m_OutputCmd.Append("""")
            End If
            ' /C and /U fall back to this computer's name and the current logon ID, so the preview
            ' program always receives both.
            m_OutputCmd.Append(" /C""")
            If Len(paramComputerName) > 0 Then
                m_OutputCmd.Append(paramComputerName)
            Else
                m_OutputCmd.Append(SPIMsgManager.cSPI.SPI_GetComputerName)
            End If
            m_OutputCmd.Append("""")
            m_OutputCmd.Append(" /U""")
            If Len(paramUserId) > 0 Then
                m_OutputCmd.Append(paramUserId)
            Else
                m_OutputCmd.Append(SPIMsgManager.cSPI.SPI_GetLogonId)
            End If
            m_OutputCmd.Append("""")

            '- Exit with success
            ReturnCode = True

        Catch exAll As Exception
            ' Unexpected errors are attached and shown as a critical notice, and ReturnCode stays
            ' False.
            SPIMsgManager.SPI_AssertErrAttach(exAll, "", "")
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
        Return ReturnCode
    End Function


End Class
