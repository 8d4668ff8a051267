Option Strict Off
Option Explicit On 
Imports SPICommonLib
Imports SPIDBLib
Imports SyncUtilLib
Imports SyncDBLib
Imports SyncCommonLib

''' <summary>
''' Holds state built while the scheduling manager starts up, including the database switches
''' rebuilt from the command line.
''' </summary>
Friend Class C_AppInitialize
	Const ModuleName As String = "AppInitialize"

	Dim m_OutputCmd As System.Text.StringBuilder
	'
	'    This class defines any information created at the app initialize level that is
	'    needed by Forms or classes to carry out the program work.
	'

	Public Sub New()
		MyBase.New()
		' Collects the database switches rebuilt after parsing, each value wrapped in double
		' quotes.
		m_OutputCmd = New System.Text.StringBuilder(512)
	End Sub

	''' <summary>
	''' Returns True whenever the command line is accepted, even if database validation then fails.
	''' Returns False after /?, a rejected switch, or an exception.
	''' </summary>
	Function AppInit() As Boolean
		'---------------------------------------------------------------------
		' Routine:  AppInit
		' Purpose:  All steps needed to initialize the application
		' Input: None
		' Output:   None
		' Notes: Same AppInit function is used for the application that runs
		'		 as a forms runtime or the Win32 runtime
		' Revisions:
		'	21 Aug 2007 - Created
		'---------------------------------------------------------------------
		Dim ValidateError As Boolean
		Dim KeyTrace As Integer

		Dim cSyncUtil As SPISyncUtil
		Dim RetMsg As String
		Dim DBMode As SyncUtilLib.SPISyncUtil.PromptOptions

		' Runtime Initialization steps
		Try

			KeyTrace = cSPI.SPI_RoutinePush(ModuleName & ".AppInit", vbUseDefault)

			'   Instance ADONET first
			cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)

			' Instance the SPI COMMON, DBAccess and common data
			cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, cAdoNet)
			' Order matters: each object is passed to the next constructor, so cAdoNet and
			' cSyncDBAccess must exist first.
			cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)

			'   Read the OEM.xml file to obtain our customized instance information
			cSyncDBAccess.ReadOEMxml()

			'   Set the private registry base key for setting VB readable values
			cSPI.ProductRegBaseKey = "Software\Northwind Labs\" & cSPI.ProductName

			'   Connect the resource file to the resource manager
			ResourceMgr = New System.Resources.ResourceManager(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ".SchedMgrResources", System.Reflection.Assembly.GetExecutingAssembly)

			'   Set the path to the help file
			cSyncCommon.SetHelpNamespace()

			' Note that ProcessCommandLine may turn on the call tracers and write log header
			' if called from the sync dialog
			If Not ProcessCommandLine() Then
				cSPI.cSPILog.InsertMsg("Command line not valid", True, True)
			Else

				cSyncUtil = New SyncUtilLib.SPISyncUtil(cSPI)

				' Validate the database to be accessed
				DBMode = SyncUtilLib.SPISyncUtil.PromptOptions.OptionDefault
				cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)

				RetMsg = ""
				cSPI.SPIErr_Number = cSyncUtil.ValidateDB(RetMsg, JetDBName, SQLDBServer, SQLDBName, SyncUtilLib.SPISyncUtil.SyncUtilOptions.OpenExistingDB, DBMode)
				If cSPI.SPIErr_Number <> 0 Then
					cSPI.SPIErr_Description = RetMsg
					' Note: expected numbers 1001 user choose another, and -2147217842 zero records (empty database)
					' and are treated as valid errors - likely when the ValidateDB
					' created a new JET database
					If cSPI.SPIErr_Number <> 1001 And cSPI.SPIErr_Number <> -2147217842 Then
						cSPI.SPIMsgBox(SPI_Msg(784, CStr(cSPI.SPIErr_Number), cSPI.SPIErr_Description), MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
					End If
					' Set for every nonzero result, including 1001 and -2147217842, so no nonzero
					' result saves the connection details.
					ValidateError = True
				End If

				If Not ValidateError Then
					' write changes to the OEM file so they are available for next session
					cAdoNet.SaveConnectionInfo(JetDBName, SQLDBServer, SQLDBName)
					cSyncDBAccess.SetAdoNet(cAdoNet)
				End If

				AppInit = True
			End If
			cSPI.SPI_RoutinePop(KeyTrace)
		Catch exSys As Exception
			SPI_AssertErrAttach(exSys, "", "")
			cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
		End Try
	End Function

	''' <summary>
	''' Returns True for an empty command line, leaving the database names as they were. Returns
	''' False for /?, for any collected switch error, or on an exception.
	''' </summary>
	Private Function ProcessCommandLine() As Boolean
		'---------------------------------------------------------------------
		' Routine:  ProcessCommandLine
		' Purpose:  Handles reading and processing of the command line
		'			parameters, which passes information to the scheduling program
		' Input: None
		' Output:   None
		' Notes: Valid command line switches are:
		'		/J"Jet database spec"
		'		/D"SQL database name"
		'		/I"Sql server instance"
		'		/P"LogFile Path"
		'		/T"W"
		' Revisions:
		'	21 Aug 2007 Created
		'---------------------------------------------------------------------

		Dim CmdOperands As String
		Dim CmdCopy As String
		Dim Switch As String
		Dim SwitchCode As String
		Dim Arguments As String
		Dim TraceOn As Boolean
		Dim UserHelp As System.Text.StringBuilder
		Dim CmdJetDBName As String
		Dim CmdSQLDBName As String
		Dim CmdSQLDBServer As String
		Dim LogPath As String

		CmdJetDBName = ""
		CmdSQLDBName = ""
		CmdSQLDBServer = ""
		LogPath = ""
		UserHelp = New System.Text.StringBuilder(512)

		Try

			CmdOperands = Command()
			CmdCopy = CmdOperands

			cSPI.cSPILog.InsertMsg("CmdOperands = " & CmdOperands, True, True)
			If Len(Trim(CmdOperands)) = 0 Then
				' Note: when Command() returns an empty string the form is run normally without params
				Return True
			End If

			' The loop ends only when CmdOperands becomes empty, so each parse call must consume
			' text from it.
			Do Until Not (Len(CmdOperands) <> 0)
				Switch = Trim(cSPI.SPI_ParseDelimitedString(CmdOperands, " "))
				If Len(Switch) <> 0 Then
					' Only the first two characters select the switch, compared without regard to
					' case, so "/t" matches "/T" and "/TW" splits into code "/T" and argument "W".
					SwitchCode = UCase(Left(Switch, 2))
					If Len(Switch) > 2 Then
						Arguments = Trim(cSPI.SPI_ParseDelimitedString(Mid(Switch, 3), " "))
					Else
						Arguments = ""
					End If
					' Switch errors are collected in UserHelp rather than raised, so every bad
					' switch is reported together below.
					Select Case SwitchCode
						Case "/?"
							With UserHelp
								.Append(String.Format(SPI_Msg(2810), cSPI.SPI_ProgramName))
								.Append(vbNewLine)
								.Append(SPI_Msg(2831))
								.Append(SPI_Msg(2811))
								.Append(SPI_Msg(2812))
								.Append(SPI_Msg(2813))
								.Append(SPI_Msg(2814))
								.Append(vbNewLine)
								.Append(vbNewLine)
								.Append("/?") ' - Display Command Line Instructions
								.Append(vbTab)
								.Append(SPI_Msg(2815))
								.Append(vbNewLine)
								.Append(vbTab)
								.Append(SPI_Msg(2816))
								.Append(vbNewLine)
								.Append(SPI_Msg(2829))
								.Append(vbNewLine)
								.Append(vbTab)
								.Append(SPI_Msg(3430))
								.Append(vbNewLine)
								.Append(vbTab)
								.Append(SPI_Msg(3431))
								.Append(vbNewLine)
								.Append(SPI_Msg(2830))
								.Append(vbNewLine)
								.Append(vbTab)
								.Append(SPI_Msg(3431))
								.Append(vbNewLine)
								.Append("/I""Sql Server Name\Instance Name"" used only if /D is specified. ")
								.Append(vbNewLine)
								.Append(vbTab)
								.Append(SPI_Msg(2837))
								.Append(vbNewLine)
								.Append(vbNewLine)
							End With
							cSPI.SPIMsgBox(UserHelp.ToString(), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
							' Stops at /? without reading any later switches.
							Return False
						Case "/T"
							If UCase(Arguments) = "W" Then
								WrapTracingOn = True
							ElseIf Len(Arguments) = 0 Then
								' If both /T and /TW are given, full tracing below takes
								' precedence.
								TraceOn = True
							Else
								UserHelp.Append(String.Format(SPI_Msg(2825), SwitchCode, Arguments))
								UserHelp.Append(vbNewLine)
							End If
							Exit Select
						Case "/P"
							If Len(LogPath) > 0 Then
								UserHelp.Append(String.Format(SPI_Msg(2838), SwitchCode))
								UserHelp.Append(vbNewLine)
							Else
								LogPath = Arguments
							End If
							Exit Select
						' /J and /D are mutually exclusive; whichever comes first wins and the
						' other is reported.
						Case "/J"
							If Len(CmdJetDBName) > 0 Then
								UserHelp.Append(String.Format(SPI_Msg(2838), SwitchCode))
								UserHelp.Append(vbNewLine)
							ElseIf Len(CmdSQLDBName) > 0 Then
								UserHelp.Append(SPI_Msg(2839))
								UserHelp.Append(vbNewLine)
							Else
								' An empty /J argument leaves CmdJetDBName empty, so a second /J
								' is then accepted.
								CmdJetDBName = Arguments
								' The global is set at once, even if a later switch is rejected.
								JetDBName = CmdJetDBName
							End If
							Exit Select
						Case "/D"
							If Len(CmdSQLDBName) > 0 Then
								UserHelp.Append(String.Format(SPI_Msg(2838), SwitchCode))
								UserHelp.Append(vbNewLine)
							ElseIf Len(CmdJetDBName) > 0 Then
								UserHelp.Append(SPI_Msg(2839))
								UserHelp.Append(vbNewLine)
							ElseIf Len(Arguments) = 0 Then
								UserHelp.Append(SPI_Msg(2840))
								UserHelp.Append(vbNewLine)
							Else
								CmdSQLDBName = Arguments
								SQLDBName = CmdSQLDBName
							End If
							Exit Select
						Case "/I"
							If Len(CmdSQLDBServer) > 0 Then
								UserHelp.Append(String.Format(SPI_Msg(2838), SwitchCode))
								UserHelp.Append(vbNewLine)
							Else
								CmdSQLDBServer = Arguments
								SQLDBServer = CmdSQLDBServer
							End If
							Exit Select
						Case "/H"
							' Zero marks CallerWindow as unset, so a second /H is accepted after
							' /H0 or a negative value.
							If CallerWindow > 0 Then
								UserHelp.Append(String.Format(SPI_Msg(2838), SwitchCode))
								UserHelp.Append(vbNewLine)
							Else
								' A non-numeric or empty argument makes CInt throw; the Catch then
								' makes this function return False.
								CallerWindow = CInt(Arguments)
							End If
						Case Else
							UserHelp.Append(String.Format(SPI_Msg(2841), Switch))
							UserHelp.Append(vbNewLine)
					End Select
				End If
			Loop

			If UserHelp.Length > 0 Then
				Err.Clear()
				cSPI.SPI_DebugNotify(UserHelp.ToString(), MsgBoxStyle.Exclamation, True)
				Return False
			End If

			'   Opening the app directly will result in no JetDBName nor SQLDBName being specified
			'   In that case we add no arguments to the command line
			If Len(CmdJetDBName) > 0 Then
				m_OutputCmd.Append(" /J""")
				m_OutputCmd.Append(CmdJetDBName)
				m_OutputCmd.Append("""")
			ElseIf Len(CmdSQLDBName) > 0 Then
				m_OutputCmd.Append(" /D""")
				m_OutputCmd.Append(CmdSQLDBName)
				m_OutputCmd.Append("""")
				' /I is written whenever /D is, even with an empty server name.
				m_OutputCmd.Append(" /I""")
				m_OutputCmd.Append(CmdSQLDBServer)
				m_OutputCmd.Append("""")
			End If
			If Len(LogPath) > 0 Then
				' The folder is set before LogStart below, so a log started there uses it.
				cSPI.cSPILog.LogFolder = cSPI.SPI_BackslashAtEnd(LogPath, "\")
			End If

			If TraceOn Then
				cSPI.cSPILog.LogStart(True, True, 0) ' All methods write log entries
				' Repeats the command line once the log has been started.
				cSPI.cSPILog.InsertMsg("CmdOperands = " & CmdCopy, True, True)
			Else
				If WrapTracingOn Then
					cSPI.cSPILog.LogStart(True, True, 1000)   ' Tracing started with /TW rather than /T
				End If
			End If

			If Len(CmdSQLDBName) > 0 Then
				SQLDBName = CmdSQLDBName
				SQLDBServer = CmdSQLDBServer
			Else
				' With switches given but neither /J nor /D, this sets JetDBName to an empty
				' string.
				JetDBName = CmdJetDBName
			End If

			Return True

		Catch exSys As Exception
			SPI_AssertErrAttach(exSys, "", "")
			cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
		End Try
	End Function
End Class
