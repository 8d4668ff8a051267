''' <summary>
''' Startup work done before the main form: command line switches, trace start, then the database
''' check and open, with progress shown on the splash screen.
''' </summary>
Friend Class AppInitialize
    Private Const ModuleName As String = "AppInitialize"
    Private m_frmSplash As FSPISplash
    Private m_frmMProSplash As MigrateProSplash

    'Command line flags
    Private m_TraceAgent As Boolean
    Private m_paramTraceWrap As Boolean

    ''' <summary>
    ''' Only the splash matching the product id is touched, and that splash must already exist.
    ''' DoEvents lets the label repaint while startup holds the UI thread.
    ''' </summary>
    Public Sub DisplayStatus(ByVal Message As String)
        'Display status on Splash screen
        If SPIMsgManager.cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.Migration_Pro Then
            m_frmMProSplash.LoadStatus.Text = Message
        Else
            m_frmSplash.LoadStatus.Text = Message
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Only a full pass that opens the database sets the result to True. Help, any collected switch
    ''' message, a database failure or an exception all end at CmdErrorExit with the result left
    ''' False.
    ''' </summary>
    Private Function ProcessCommandLine() As Boolean
        'A Return value of true is Success, False is a SysTray fail
        'Process any CommandLine options 
        'Returns False if Any detected issues or MsgBoxes shown
        Dim Rtn As Integer
        Dim Result As Integer
        Dim paramTraceAgent As Boolean
        Dim CmdLine As String
        Dim CmdParam As String
        Dim ParamFlag As String
        Dim ParamValue As String
        Dim paramJobName As String = ""
        Dim paramDatabaseName As String = ""
        Dim paramInstance As String = ""
        Dim paramLogPath As String = ""
        Dim StatusMsg As New System.Text.StringBuilder(512)

        Try
            Rtn = cSPI.SPI_RoutinePush("AppInitialize.ProcessCommandLine", -2)
            ' The loop below ends only when the parse calls have consumed CmdLine down to empty.
            CmdLine = Command()

            'Loop until all Commands Processed
            Do While Len(CmdLine) <> 0
                'Parse next command into Flag and Value
                CmdParam = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(CmdLine, " "))
                If Len(CmdParam) <> 0 Then
                    ' The flag is the first two characters, upper-cased, so "/t" matches "/T". Any
                    ' remaining characters are parsed again for the value. Example: "/TA" gives
                    ' flag "/T", with "A" passed on for the value.
                    ParamFlag = UCase(Left(CmdParam, 2))
                    If Len(CmdParam) > 2 Then
                        ParamValue = Trim(SPIMsgManager.cSPI.SPI_ParseDelimitedString(Mid(CmdParam, 3), " "))
                    Else
                        ParamValue = ""
                    End If

                    Select Case ParamFlag
                        Case "/?"
                            'Command line options

                            With StatusMsg
                                .Append(String.Format(SPIMsgManager.SPI_Msg(2810), SPIMsgManager.cSPI.SPI_ProgramName)) '"The valid Command Line parameters for running {0} are:"))
                                .Append(vbCrLf)
                                .Append(SPIMsgManager.SPI_Msg(2831)) '  Start the Desktop GUI and Optionally specify which Database to access"))
                                .Append(SPIMsgManager.SPI_Msg(2811)) '  ""Name of Job File (Not Profile sfi file)"" is used to detail which "))
                                .Append(SPIMsgManager.SPI_Msg(2812)) '  specific ""Sql Server Name\Instance Name"" is used to specify the SQL "))
                                .Append(SPIMsgManager.SPI_Msg(2813)) '  Instance of SQL Server hosting the EvriNor Database.  If not located"))
                                .Append(SPIMsgManager.SPI_Msg(2814)) '  ""Database Name"" is used to detail the specific Database within the SQL Instance that contains the EvriNor Database. "))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                                .Append("/?")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2815)) '"Display valid command line options"))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2816)) '"""Help disabled"" if the Help Menu and F1 are disabled"))
                                .Append(vbCrLf)
                                .Append("/T")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2817)) '"Trace logging options:  TA for Agent, TM for Memory, TW for Trace Wrap"))
                                .Append(vbCrLf)
                                .Append("/TA")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2818)) '"Starts the Desktop GUI and automatically starts Windows Agent Trace"))
                                .Append(SPIMsgManager.SPI_Msg(3738)) '" and Login Windows Events trace logging (Premium Licensees only)."))
                                .Append(vbCrLf)

                                .Append("/TM")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(3730)) '"Automatically starts Desktop GUI Memory Trace logging."))
                                .Append(vbCrLf)
                                .Append("/TW")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2820)) '"Automatically starts Agent Power Trace Wrap logging"))
                                .Append(vbCrLf)
                                .Append(SPIMsgManager.SPI_Msg(2828)) '  If 2 or more trace flags are declared together, then the trace logging that ends "))
                                .Append(SPIMsgManager.SPI_Msg(2821)) '  "earlier takes precedence.  The traces are stopped when the Desktop GUI is ended.  "))
                                .Append(SPIMsgManager.SPI_Msg(2822)) '  "The logging generated is placed in the Log Folder as specified on the Preferences properties page."))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                                .Append(SPIMsgManager.SPI_Msg(2829)) '  "If a new database is to be specified the /J and /D flags are used with parameters"))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2833)) '  JJob File Name.sfj - Specify the job file being used."))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2834)) '  DSql Server Name - Name of Sql Instance where database is located.  "))
                                .Append(vbCrLf)
                                .Append(SPIMsgManager.SPI_Msg(2830)) '  Set /J and then /D as a pair.  If /D is to be located on the local machine then first set /I"))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2835)) '  I(Optional) - sets the Intance to be used to locate the Database.  ""Sql Server Name\Instance Name"""))
                                .Append(vbCrLf)
                                .Append("/I""Sql Server Name\Instance Name"" used only if /D is specified. ")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2837)) '  "ZLogFolderName used to change the Log Folder used when actions are being performed."))
                                .Append(vbCrLf)
                                .Append(vbCrLf)

                                .Append("/AA")
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2823)) '"Deprecated option for legacy support."))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPIMsgManager.SPI_Msg(2824)) '"Optionally, specify the Name of the Report to be printed (Delimited if Name includes a space)"))
                                .Append(vbCrLf)
                                .Append(vbCrLf)
                            End With

                            SPIMsgManager.cSPI.SPIMsgBox(StatusMsg.ToString, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                            ' Help stops startup at once: later switches are not read and no trace
                            ' is started.
                            GoTo CmdErrorExit
                        Case "/Z"
                            Try
                                ' An unknown culture name does not stop parsing. However, the
                                ' appended message makes StatusMsg non-empty, so startup halts
                                ' after the loop.
                                System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(ParamValue)
                            Catch ex As Exception
                                StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2865), ParamValue)) 'Invalid language {0}"))
                                StatusMsg.Append(SPICommonLib.SPIException.SPI_ExceptionMessage(ex))
                                'Assume English and continue
                            End Try
                        Case "/T"
                            'Trace Option
                            If UCase(ParamValue) = "W" Then
                                m_paramTraceWrap = True
                            ElseIf UCase(ParamValue) = "A" Then
                                m_TraceAgent = True
                                paramTraceAgent = True
                            ElseIf UCase(ParamValue) = "M" Then
                                ' Memory stats start immediately during parsing, before the log
                                ' folder from /P is applied.
                                cSPI.cSPILog.MemoryStatsStart()
                            ElseIf Len(ParamValue) = 0 Then
                                paramTraceAgent = True
                            Else
                                StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2825), ParamFlag, ParamValue)) '"The {0} command parameter {1} is invalid."))
                                StatusMsg.Append(vbCrLf)
                            End If
                        Case "/J"
                            ' The first value given wins. A repeat is reported, and that report
                            ' halts startup after the loop.
                            If Len(paramJobName) > 0 Then
                                StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2838), ParamFlag)) '"Duplicate {0} command was ignored."))
                                StatusMsg.Append(vbCrLf)
                            ElseIf Len(paramDatabaseName) > 0 Then
                                StatusMsg.Append(SPIMsgManager.SPI_Msg(2839)) '"/D command must follow the /J command."))
                                StatusMsg.Append(vbCrLf)
                            Else
                                paramJobName = ParamValue
                            End If
                        Case "/D"
                            If Len(paramDatabaseName) > 0 Then
                                StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2838), ParamFlag)) '"Duplicate {0} command was ignored."))
                                StatusMsg.Append(vbCrLf)
                            ElseIf Len(paramJobName) > 0 Then
                                StatusMsg.Append(SPIMsgManager.SPI_Msg(2839)) '"/D command must follow the /J command."))
                                StatusMsg.Append(vbCrLf)
                            ElseIf Len(ParamValue) = 0 Then
                                StatusMsg.Append(SPIMsgManager.SPI_Msg(2840)) '"/D Database command invalid without a database name"))
                                StatusMsg.Append(vbCrLf)
                            Else
                                paramDatabaseName = ParamValue
                            End If
                        Case "/I"
                            If Len(paramInstance) > 0 Then
                                StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2838), ParamFlag)) '"Duplicate {0} command was ignored."))
                                StatusMsg.Append(vbCrLf)
                            Else
                                ' An empty /I value leaves paramInstance empty, so a later /I is
                                ' accepted instead of being reported as a duplicate.
                                paramInstance = ParamValue
                            End If
                        Case "/P"
                            If Len(paramLogPath) > 0 Then
                                StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2838), ParamFlag)) '"Duplicate {0} command was ignored."))
                                StatusMsg.Append(vbCrLf)
                            Else
                                paramLogPath = ParamValue
                            End If
                        Case Else
                            StatusMsg.Append(String.Format(SPIMsgManager.SPI_Msg(2841), CmdParam)) '"The command flag {0} is invalid."))
                            StatusMsg.Append(vbCrLf)
                    End Select
                End If
            Loop

            ' This is set on every start; with no /P the folder is set to an empty string.
            cSPI.cSPILog.LogFolder = paramLogPath

            ' Wrap tracing takes precedence when both wrap and agent tracing were requested.
            ' Tracing starts before the message check below, so it keeps running even when startup
            ' then stops.
            If m_paramTraceWrap Then
                cSPI.cSPILog.LogStart(True, True, 1000)
            ElseIf paramTraceAgent Then
                cSPI.cSPILog.LogStart(True, True, 0)
            End If

            ' All collected switch messages are shown together once, and startup stops.
            If StatusMsg.Length > 0 Then
                Err.Clear()
                cSPI.SPI_DebugNotify(StatusMsg.ToString, MsgBoxStyle.Exclamation, True)
                GoTo CmdErrorExit
            End If

            DisplayStatus(SPIMsgManager.SPI_Msg(92)) '"Checking Database..."))
            System.Windows.Forms.Application.DoEvents()

            'Before loading form, validate Database
            Dim SPISyncUtil As New SyncUtilLib.SPISyncUtil(SPIMsgManager.cSPI)

            Dim DBUserPrompt As SyncUtilLib.SPISyncUtil.PromptOptions = SyncUtilLib.SPISyncUtil.PromptOptions.NoPrompt
            Dim DBLocation As String = ""
            ' A nonzero Result means validation failed.
            Result = SPISyncUtil.ValidateDB(DBLocation, paramJobName, paramInstance, paramDatabaseName, 0, DBUserPrompt)

            ' Disposed before the result is checked, so the utility is released on both paths.
            SPISyncUtil.Dispose()
            SPISyncUtil = Nothing
            If Result Then
                SPIMsgManager.cSPI.SPI_ErrClear()
                SPIMsgManager.cSPI.SPI_DebugNotify(String.Format(SPIMsgManager.SPI_Msg(2827), SPIMsgManager.cSPI.ProductName), MsgBoxStyle.Exclamation, True) '"There is a problem with the database location.  Either update the database location using the Preferences screen or restart {0}."),
                GoTo CmdErrorExit
            End If

            cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
            ' The switch values are handed over here; OpenDatabase itself is given no database
            ' name.
            cAdoNet.SaveConnectionInfo(paramJobName, paramInstance, paramDatabaseName)
            Result = cAdoNet.OpenDatabase("", False, False)
            ' The data access layer receives the connection even when opening failed; the failure
            ' is handled just below.
            cSyncDBAccess.SetAdoNet(cAdoNet)
            If Result Then
                SPIMsgManager.cSPI.SPI_ErrClear()
                SPIMsgManager.cSPI.SPI_DebugNotify(String.Format(SPIMsgManager.SPI_Msg(2827), SPIMsgManager.cSPI.ProductName), MsgBoxStyle.Exclamation, True) '"There is a problem with the database location.  Either update the database location using the Preferences screen or restart {0}."),
                GoTo CmdErrorExit
            End If

            ' Connection info is written back only after the database has opened.
            cAdoNet.WriteConnectionInfo("", "")
            ProcessCommandLine = True
        Catch ex As Exception
            ' Any exception leaves the result False, and CmdErrorExit below pops the routine on
            ' this path as well.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try

CmdErrorExit:
        cSPI.SPI_RoutinePop(Rtn)
    End Function

    ''' <summary>
    ''' Shows the splash, reads the command line, checks and opens the database, then creates the
    ''' desktop's shared objects and checks the licence. False when the desktop must not start.
    ''' </summary>
    Public Function AppInit() As Boolean
        Dim Rtn As Integer
        Try
            Rtn = cSPI.SPI_RoutinePush("AppInitialize.AppInit", -2)
            Dim Asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
            ResourceMgr = New System.Resources.ResourceManager(Asm.GetName.Name & ".SPIResources", Asm)
            cForms = New ObteLix.SPIForms(cSPI)
            cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, Nothing)
            cSyncDBAccess.ReadOEMxml()
            ' The OEM row is read from a file, not the database: it is no pending change to save.
            cSyncDBAccess.Tables.OEMInfo.AcceptChanges()

            If cSPI.SPI_ProductId = SPICommonLib.SPICommon.ProductIds.Migration_Pro Then
                m_frmMProSplash = New MigrateProSplash
                m_frmMProSplash.Show()
            Else
                m_frmSplash = New FSPISplash
                m_frmSplash.Show()
            End If
            System.Windows.Forms.Application.DoEvents()

            If Not ProcessCommandLine() Then Exit Try

            cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)
            cSyncCommon.SyncOptionsGet()
            AgentSet = New SPIAgentSetLib.SPIAgentSet(cSPI, True)
            ServerSet = New QuaroTo.SPIServerSet(cSPI, AgentSet, cAdoNet)
            ServerSet.Initialize()
            cSyncAsyncMsgs = New SyncAsyncMsgsLib.SyncAsyncMsgs(cSPI, cSyncCommon, AddressOf fDesktop.cSyncAsyncMsgs_MainThreadCallback, AgentSet, m_TraceAgent)
            cObjSecurity = New SyncObjSecurityLib.SyncObjSecurity(cSPI, cSyncCommon)
            CurUserSecurityGroups = cObjSecurity.GetUserGroups()

            DisplayStatus(SPIMsgManager.SPI_Msg(93)) '"Checking License..."
            cSyncLicense = New SyncLicenseLib.SyncLicense(cSPI, cSyncCommon, AgentSet)
            cSPILicense = cSyncLicense.cSPILicense
            AddHandler cSyncLicense.GettingServerInfo, AddressOf SyncLicense_GettingServerInfo
            Dim ServersUpdated As Boolean
            If Not cSyncLicense.VerifyLicense(ServersUpdated) Then Exit Try
            If ServersUpdated Then ServerSet.Initialize()

            cSyncCommon.GetDatabaseGUID(True)
            cSyncCommon.LockPathBasePath()
            cSyncAsyncMsgs.FindActiveAgentsInDB()
            cSyncAsyncMsgs.IdentifySelfInDB()
            AppInit = True
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            SPIMsgManager.cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        Finally
            If m_frmSplash IsNot Nothing Then m_frmSplash.Close()
            If m_frmMProSplash IsNot Nothing Then m_frmMProSplash.Close()
            m_frmSplash = Nothing
            m_frmMProSplash = Nothing
            cSPI.SPI_RoutinePop(Rtn)
        End Try
    End Function

    Private Sub SyncLicense_GettingServerInfo(ByVal ServerName As String)
        'Indicate the Server name being checked
        DisplayStatus(String.Format("Verifying License for {0}...", ServerName))
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
