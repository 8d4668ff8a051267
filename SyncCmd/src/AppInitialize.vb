' Prepares the command-line tool's shared services and turns its command-line switches into
' settings for the rest of the program. AppInit builds the database and sync objects in dependency
' order, then calls ProcessCommandLine. ProcessCommandLine validates the switches, starts logging,
' optionally waits and opens the database. Only when that succeeds does AppInit create the agent
' set, server set and async message objects. Parsed values go into shared module-level fields such
' as m_StartJob, m_RelationName and parmWaitSeconds, which later code reads. Errors are reported
' through cSPI notifications rather than thrown to the caller.
Option Strict Off
Option Explicit On

Imports SPIDBLib
Imports SPICommonLib
Imports System.Text
Imports System.Globalization
Imports System.Threading

'Added June 19, 2003
Imports SPIAgentSetLib
Imports QuaroTo
Imports SyncAsyncMsgsLib
Imports SyncCommonLib
Imports SyncDBLib
Friend Class AppInitialize
	Const ModuleName As String = "AppInitialize"

	Private Declare Function RegisterWindowMessage Lib "user32" Alias "RegisterWindowMessageA" (ByVal lpString As String) As Integer

	''' <summary>
	''' Set only by the /TA switch and passed as both trace flags when the agent set is created, so
	''' it must be parsed before that object is built.
	''' </summary>
	Private m_TraceAgents As Boolean


	''' <summary>
	''' Returns True only when the switches validate, the database opens and the agent, server and
	''' message objects are built; the caller should stop when it gets False.
	''' </summary>
	Public Function AppInit() As Boolean
		'Object to access registry entries
		Dim reg As Microsoft.Win32.RegistryKey = Nothing
		
		Dim RoutineId As Integer
		Dim ProductGUID As System.Guid
		
		' Starts as False so that a help request, a validation failure or an exception raised
		' before the success assignment all report failure.
		AppInit = False
		
		Try
			' Pushes the routine name onto cSPI's routine tracking; the matching pop comes after
			' the cleanup checks.
			RoutineId = cSPI.SPI_RoutinePush("AppInitialize.AppInit")
			
			' Construction order matters: SyncDBAccess takes the ADO.NET wrapper, and SyncCommon
			' takes SyncDBAccess, so each must exist before the next is built.
			cAdoNet = New SPIAdoNet(cSPI)
			
			cSyncDBAccess = New SyncDBLib.SyncDBAccess(cSPI, cAdoNet)
			cSyncCommon = New SyncCommonLib.SyncCommon(cSPI, True, cSyncDBAccess)
			cSyncDBAccess.ReadOEMxml()
			' Set after the OEM file is read, so the registry base key uses whatever ProductName
			' holds at that point.
			cSPI.ProductRegBaseKey = "Software\BravaDor\" & cSPI.ProductName
			
			' ProcessCommandLine also opens the database, so the objects below are created only
			' when a connection exists.
			If ProcessCommandLine() Then
				'UPGRADE_WARNING: SPIAgentSet has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
				AgentSet = New SPIAgentSetLib.SPIAgentSet(cSPI, True, ProductGUID, False, Nothing, m_TraceAgents, m_TraceAgents) 'allow second session for scan
				
				' The server set is built from the agent set and the shared ADO.NET wrapper, so it
				' must follow AgentSet.
				ServerSet = New QuaroTo.SPIServerSet(cSPI, AgentSet, cAdoNet)
				ServerSet.Initialize(Nothing)
				
				cSyncAsyncMsgs = New SyncAsyncMsgsLib.SyncAsyncMsgs(cSPI, cSyncCommon)
				
				AppInit = True
			End If
			
			'Cannot exit from inside a Try Catch block. Let it finish. 
			
			
			If Not AppInit Then
				' Any connection opened during command-line processing is closed when
				' initialization did not complete.
				If Not cAdoNet Is Nothing Then cAdoNet.CloseDB()
			End If
			If Not (reg Is Nothing) Then
				reg.Close()
				'UPGRADE_NOTE: Object reg may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				reg = Nothing
			End If
			cSPI.SPI_RoutinePop((RoutineId))
			
		Catch ex As Exception
			' Attaches the exception to cSPI's error state so that the critical notification can
			' report it, then closes the database.
			SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify(, MsgBoxStyle.Critical, False)
			If Not cAdoNet Is Nothing Then cAdoNet.CloseDB()
			
		Finally
			If Not (reg Is Nothing) Then
				reg.Close()
				'UPGRADE_NOTE: Object reg may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
				reg = Nothing
			End If
		End Try
		
	End Function
	
	
	''' <summary>
	''' Parses every switch, collecting all problems in one buffer so the user sees them together.
	''' It then checks that at least one action was requested, starts logging, optionally sleeps,
	''' and opens the database. Returns True only after the database opens.
	''' </summary>
	Private Function ProcessCommandLine() As Boolean
		
		'EvriNor commands
		
		Dim RelationName As String
		Dim ScheduleName As String
		Dim MonitorName As String
		Dim LogsDir As String
		Dim CmdElement As String
        Dim RestOfCmd As String
        Dim CmdKeywordValue As String
        Dim ErrMsg As New StringBuilder(512)
		Dim parmJetPath As String = ""
        Dim parmDatabaseName As String = ""
        Dim parmInstanceName As String = ""
        Dim CmdKeyword As String

        Dim RoutineId As Integer
		
		' False covers /?, any validation error, a failed database open and any exception.
		ProcessCommandLine = False
		
		parmJetPath = ""
		RelationName = ""
		ScheduleName = ""
		MonitorName = ""
		parmInstanceName = ""
		LogsDir = ""
		
		Try
			' The pop is in Finally, so it runs on every Exit Function inside the Try and the
			' routine stack stays balanced.
			RoutineId = cSPI.SPI_RoutinePush((ModuleName & "." & "ProcessCommandLine"))
			
			' Command() gives the argument text without the program name; it is consumed element
			' by element below.
			RestOfCmd = Command()
			
			' The loop relies on SPI_ParseDelimitedString removing the element it returns from
			' RestOfCmd; otherwise the loop would not end.
			Do While Len(RestOfCmd) <> 0
				
				CmdElement = Trim(cSPI.SPI_ParseDelimitedString(RestOfCmd))
				If Len(CmdElement) <> 0 Then
					' Only the first two characters pick the case, compared in upper case. For
					' example "/XStart" gives keyword "/X" and value "Start", and "/tw" gives "/T"
					' with value "w".
					CmdKeyword = UCase(Left(CmdElement, 2))
					If Len(CmdElement) > 2 Then
						' The remainder goes through the delimiter parser again, so a quoted value
						' after the two-character keyword is taken as one value.
						CmdKeywordValue = Trim(cSPI.SPI_ParseDelimitedString(Mid(CmdElement, 3)))
					Else
						CmdKeywordValue = ""
					End If
					
					Select Case CmdKeyword
                        Case "/?"
                            ' Interface output is enabled so the help box can appear. The buffer
                            ' is shared, so errors from switches earlier on the line are shown
                            ' above the help text.
                            cSPI.NoUserInterface = False
                            'UPGRADE_WARNING: Couldn't resolve default property of object ErrMsg. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            With ErrMsg
                                .Append(String.Format(SPI_Msg(2810), cSPI.SPI_ProgramName))
                                .Append(vbCrLf)
                                .Append(SPI_Msg(2831))
                                .Append(SPI_Msg(2811))
                                .Append(SPI_Msg(2812))
                                .Append(SPI_Msg(2813))
                                .Append(SPI_Msg(2814))
                                .Append(vbCrLf)

                                .Append(vbCrLf)
                                .Append("/?")
                                .Append(vbTab)
                                .Append(SPI_Msg(2815))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2816))
                                .Append(vbCrLf)
                                .Append("/T")
                                .Append(vbTab)
                                .Append(SPI_Msg(2817))
                                .Append(vbCrLf)
                                .Append("/TW")
                                .Append(vbTab)
                                .Append(SPI_Msg(2820))
                                .Append(vbCrLf)
                                .Append("/V")
                                .Append(vbTab)
                                .Append(SPI_Msg(3344) & SPI_Msg(3345))
                                .Append(vbCrLf)

                                .Append("/Wn")
                                .Append(vbTab)
                                .Append("Wait for ""n"" seconds. May be used without other operands.")
                                .Append(vbCrLf)

                                .Append(vbCrLf)
                                .Append(vbCrLf)

                                .Append("/XStart")
                                .Append(vbTab)
                                .Append(SPI_Msg(3346))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append("If a wait is requested, it is performed before starting the job. ")
                                .Append(vbCrLf)
                                .Append(vbCrLf)

                                .Append("/XStop")
                                .Append(vbTab)
                                .Append("To request that the named job be stopped immediately, if running. ")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append("If a wait is requested, it is performed after stopping the job. ")
                                .Append(vbCrLf)
                                .Append(vbCrLf)

                                .Append("/XStopAll")
                                .Append(vbTab)
                                .Append("To request that all jobs be stopped immediately on the specified database. ")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append("If a wait is requested, it is performed after stopping the jobs. ")
                                .Append(vbCrLf)
                                .Append(vbCrLf)

                                .Append("/R")
                                .Append(SPI_Msg(3348))
                                .Append(vbCrLf)
                                .Append("/S")
                                .Append(SPI_Msg(3349))
                                .Append(vbCrLf)
                                .Append("/M")
                                .Append(SPI_Msg(3350))
                                .Append(vbCrLf)

                                .Append(vbCrLf)
                                .Append(SPI_Msg(3351))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2822))
                                .Append(vbCrLf)

                                .Append(vbCrLf)
                                .Append(SPI_Msg(2829))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2833))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2834))
                                .Append(vbCrLf)

                                .Append(SPI_Msg(2830))
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2835))
                                .Append(vbCrLf)

                                .Append("/I""Sql Server Name\Instance Name"" used only if /D is specified. ")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append(SPI_Msg(2837))
                                .Append(vbCrLf)
                                .Append(vbCrLf)


                                .Append("/A""server"" to start all EvriNor services on the named server")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append("Omit server name for current machine. May combine with other operands. ")
                                .Append(vbCrLf)
                                .Append("/B""server"" to stop all EvriNor services on the named server")
                                .Append(vbCrLf)
                                .Append(vbTab)
                                .Append("Omit server name for current machine. May combine with other operands. ")
                                .Append(vbCrLf)

                                .Append(vbCrLf)
                                .Append(SPI_Msg(3924))
                                .Append(vbCrLf)
                                .Append(SPI_Msg(3925))
                                .Append(SPI_Msg(3926))
                                .Append(vbCrLf)
                                .Append("/Licenses")
                                .Append(vbTab)
                                .Append(SPI_Msg(3374))
                                .Append(vbCrLf)

                                .Append(vbCrLf)
                                .Append(vbCrLf)

                            End With
                            'UPGRADE_WARNING: Couldn't resolve default property of object ErrMsg. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            cSPI.SPIMsgBox(ErrMsg.ToString(), MsgBoxStyle.OkOnly)
                            ' Returns False straight away, so switches after /? are ignored, the
                            ' database is not opened and AppInit reports failure.
                            Exit Function
                        Case "/C"
                            Try
                                ' An unknown culture name makes the constructor throw. That is
                                ' caught here, so it becomes a collected error and parsing carries
                                ' on.
                                Dim cultureInfo As New CultureInfo(CmdKeywordValue)
                                Thread.CurrentThread.CurrentUICulture = cultureInfo
                            Catch ex As Exception
                                ErrMsg.Append(String.Format(SPI_Msg(2865), CmdKeywordValue))
                                ErrMsg.Append(SPIException.SPI_ExceptionMessage(ex))
                            End Try
                        Case "/T" 'Trace
                            ' "/TW" selects wrapping trace and starts the log at once with a 1000
                            ' limit, "/TA" also traces the agent set, and a bare "/T" traces
                            ' plainly. Any other suffix is rejected with message 2825.
                            If UCase(CmdKeywordValue) = "W" Then
                                paramTraceWrap = True
                                cSPI.cSPILog.LogStart(True, True, 1000)
                            ElseIf UCase(CmdKeywordValue) = "A" Then
                                paramTrace = True
                                m_TraceAgents = True
                            ElseIf Len(CmdKeywordValue) = 0 Then
                                paramTrace = True
                            Else
                                ErrMsg.Append(String.Format(SPI_Msg(2825), CmdKeyword, CmdKeywordValue))
                                ErrMsg.Append(vbCrLf)
                            End If
                        Case "/V"
                            ' /V only turns the interface back on; giving it a value is an error.
                            cSPI.NoUserInterface = False
                            If Len(CmdKeywordValue) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2825), CmdKeyword, CmdKeywordValue))
                                ErrMsg.Append(vbCrLf)
                            End If

                        Case "/W" 'Wait
                            If (Len(CmdKeywordValue) = 0) Then
                                ErrMsg.Append(String.Format("{0} keyword must be followed by a numeric value. ", CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            ElseIf Not Integer.TryParse(CmdKeywordValue, parmWaitSeconds) Then
                                ErrMsg.Append(String.Format("{0} keyword must be followed by a numeric value. ", CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            End If

                        Case "/J"
                            ' /J and /D exclude each other. A second /J gets the repeated-switch
                            ' message 2838, and /J after /D gets message 2839.
                            If Len(parmJetPath) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            ElseIf Len(parmDatabaseName) > 0 Then
                                ErrMsg.Append(SPI_Msg(2839))
                                ErrMsg.Append(vbCrLf)
                            Else
                                ' The Jet path is converted to UNC form before it is stored.
                                parmJetPath = cSPI.SPI_UNCPath(CmdKeywordValue)
                            End If

                        Case "/D"
                            If Len(parmDatabaseName) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            ElseIf Len(parmJetPath) > 0 Then
                                ErrMsg.Append(SPI_Msg(2839))
                                ErrMsg.Append(vbCrLf)
                            ElseIf Len(CmdKeywordValue) = 0 Then
                                ErrMsg.Append(SPI_Msg(2840))
                                ErrMsg.Append(vbCrLf)
                            Else
                                parmDatabaseName = CmdKeywordValue
                            End If


                        Case "/I"
                            If Len(parmInstanceName) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            Else
                                parmInstanceName = CmdKeywordValue
                            End If
                        ' The log folder is only stored here and handed to the logger after
                        ' parsing ends.
                        Case "/P"
                            If Len(LogsDir) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            Else
                                LogsDir = CmdKeywordValue
                            End If
                        ' /R, /S and /M exclude each other. Only one job name can be given, and a
                        ' second name of any kind gets message 3352.
                        Case "/R" 'Relation
                            If Len(RelationName) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            ElseIf Len(ScheduleName) > 0 Or Len(MonitorName) > 0 Then
                                ErrMsg.Append(SPI_Msg(3352))
                                ErrMsg.Append(vbCrLf)
                            Else
                                RelationName = CmdKeywordValue
                            End If
                        Case "/S" 'Schedule
                            If Len(ScheduleName) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            ElseIf (Len(RelationName) > 0 Or Len(MonitorName) > 0) Then
                                ErrMsg.Append(SPI_Msg(3352))
                                ErrMsg.Append(vbCrLf)
                            Else
                                ScheduleName = CmdKeywordValue
                            End If
                        Case "/M" 'Monitor
                            If Len(MonitorName) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            ElseIf Len(RelationName) > 0 Or Len(ScheduleName) > 0 Then
                                ErrMsg.Append(SPI_Msg(3352))
                                ErrMsg.Append(vbCrLf)
                            Else
                                MonitorName = CmdKeywordValue
                            End If

                        Case "/G"
                            ' /G and /K enable interface output and accept only one use each.
                            cSPI.NoUserInterface = False
                            If Len(m_ClearKey) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            Else
                                m_ClearKey = CmdKeywordValue
                            End If
                        Case "/K"
                            cSPI.NoUserInterface = False
                            If Len(m_SecurityAddKey) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            Else
                                m_SecurityAddKey = CmdKeywordValue
                                ' A bare /K stores "SPI", so the switch still counts as given for
                                ' the repeat check and for the action check below.
                                If Len(m_SecurityAddKey) = 0 Then m_SecurityAddKey = "SPI"
                            End If
                        Case "/X"
                            ' Values are compared in upper case, so "/XStart" and "/xstart" are
                            ' the same. Start and stop forms conflict with each other, but START
                            ' and STARTALL can be combined, and so can STOP and STOPALL.
                            If UCase(CmdKeywordValue) = "START" Then
                                If m_StopJob = True Or m_StopAll = True Then
                                    ErrMsg.Append(SPI_Msg(3353))
                                    ErrMsg.Append(vbCrLf)
                                Else
                                    m_StartJob = True
                                End If
                            ElseIf UCase(CmdKeywordValue) = "STARTALL" Then
                                If m_StopJob = True Or m_StopAll = True Then
                                    ErrMsg.Append(SPI_Msg(3353))
                                    ErrMsg.Append(vbCrLf)
                                Else
                                    m_StartAll = True
                                End If
                            ElseIf UCase(CmdKeywordValue) = "STOPALL" Then
                                If m_StartJob = True Or m_StartAll = True Then
                                    ErrMsg.Append(SPI_Msg(3353))
                                    ErrMsg.Append(vbCrLf)
                                Else
                                    m_StopAll = True
                                End If
                            ElseIf UCase(CmdKeywordValue) = "STOP" Then
                                If m_StartJob = True Or m_StartAll = True Then
                                    ErrMsg.Append(SPI_Msg(3353))
                                    ErrMsg.Append(vbCrLf)
                                Else
                                    m_StopJob = True
                                End If
                            Else
                                ErrMsg.Append(String.Format(SPI_Msg(2825), CmdKeyword, CmdKeywordValue))
                                ErrMsg.Append(vbCrLf)
                            End If

                        Case "/A"   'start services on the indicated server
                            ' /A and /B may appear only once between them, whether repeated or
                            ' mixed.
                            If m_ServicesStart OrElse m_ServicesStop Then
                                ErrMsg.Append("Conflicting operand specified for /A")
                                ErrMsg.Append(vbCrLf)
                            Else
                                m_ServicesStart = True
                                ' An empty server name means the local computer, which also fills
                                ' m_ServiceServer for the action check below.
                                If Len(CmdKeywordValue) = 0 Then
                                    m_ServiceServer = cSPI.SPI_GetComputerName
                                Else
                                    m_ServiceServer = CmdKeywordValue
                                End If
                            End If

                        Case "/B"   'stop services on the indicated server
                            If m_ServicesStart OrElse m_ServicesStop Then
                                ErrMsg.Append("Conflicting operand specified for /B")
                                ErrMsg.Append(vbCrLf)
                            Else
                                m_ServicesStop = True
                                If Len(CmdKeywordValue) = 0 Then
                                    m_ServiceServer = cSPI.SPI_GetComputerName
                                Else
                                    m_ServiceServer = CmdKeywordValue
                                End If
                            End If

                        Case "/U"
                            If m_UpdateAgent Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            Else
                                ' The flag is set even when the value is empty, so a bare /U
                                ' counts as an update request.
                                m_UpdateAgent = True
                                m_UpdateDestAgent = CmdKeywordValue
                            End If
                        Case "/O"
                            ' The repeat check looks at the stored text, so a first /O with an
                            ' empty value does not block a second /O.
                            If Len(m_UpdateSourceAgent) > 0 Then
                                ErrMsg.Append(String.Format(SPI_Msg(2838), CmdKeyword))
                                ErrMsg.Append(vbCrLf)
                            Else
                                m_UpdateSourceAgent = CmdKeywordValue
                            End If


                        Case Else
                            ' The whole element is reported, not just its two-character prefix.
                            ' For example "/Zfoo" is reported as "/Zfoo".
                            ErrMsg.Append(String.Format(SPI_Msg(2841), CmdElement))
                            ErrMsg.Append(vbCrLf)
                    End Select
                End If
			Loop 
			
			'We need one of...
			If Not m_StartAll AndAlso _
                Not m_StopAll AndAlso _
                Len(m_ServiceServer) = 0 AndAlso _
                Len(RelationName) = 0 AndAlso _
                Len(ScheduleName) = 0 AndAlso _
                Len(MonitorName) = 0 AndAlso _
                Not m_UpdateAgent AndAlso _
                Len(m_ClearKey) = 0 AndAlso _
                Len(m_SecurityAddKey) = 0 AndAlso _
                parmWaitSeconds = 0 Then

                ' Reached when no action switch was given. A single-job /XStart or /XStop passes
                ' only with a /R, /S or /M name, because m_StartJob and m_StopJob are not part of
                ' this test. Switches such as /T, /P, /C or /I on their own also fail here.
                ErrMsg.Append(SPI_Msg(3354) & SPI_Msg(3355))
                ErrMsg.Append(vbCrLf)
                    
            End If
			
			' The shared names are assigned only when non-empty, so a blank value leaves the
			' module field unchanged.
			If Len(RelationName) > 0 Then m_RelationName = RelationName
			If Len(ScheduleName) > 0 Then m_ScheduleName = ScheduleName
			If Len(MonitorName) > 0 Then m_MonitorName = MonitorName
			
			' The folder is set before LogStart below, so plain and wrapping traces write to the
			' /P folder, or to an empty folder value when /P was not given.
			cSPI.cSPILog.LogFolder = LogsDir
			If paramTraceWrap Then
				cSPI.cSPILog.LogStart(True, True, 1000)
			ElseIf paramTrace Then 
				cSPI.cSPILog.LogStart(True, True, 0)
			End If
			' The raw command line is recorded after logging has been set up, including runs that
			' fail validation just below.
			cSPI.cSPILog.InsertMsg("Command Line: " & Command(), True, True)
			
			' All collected errors are shown as one exclamation notice, and nothing is opened.
			If ErrMsg.Length > 0 Then
				Err.Clear()
				cSPI.SPI_DebugNotify(ErrMsg.ToString(), MsgBoxStyle.Exclamation)
				Exit Function
			End If

            ' The value is seconds, so /W30 sleeps 30000 ms. Values above 2147483 overflow the
            ' Integer product and end up in the Catch below. The wait happens after validation and
            ' before the database is opened, unless a job start or stop waits for itself in Main.
            If parmWaitSeconds > 0 AndAlso Not (m_StartJob OrElse m_StartAll OrElse m_StopJob OrElse m_StopAll) Then
                cSPI.SPI_Sleep(parmWaitSeconds * 1000)
            End If

			' /D without /I uses the local computer name as the server instance.
			If Len(parmDatabaseName) > 0 And Len(parmInstanceName) = 0 Then
                parmInstanceName = cSPI.SPI_GetComputerName
            End If

            ' The parsed Jet path, or instance and database name, are stored first; OpenDatabase
            ' is then called with an empty argument, and any non-zero status counts as failure.
            cAdoNet.SaveConnectionInfo(parmJetPath, parmInstanceName, parmDatabaseName)
            Dim aStatus As Integer = cAdoNet.OpenDatabase("")
			If aStatus <> 0 Then
                cSPI.SPI_ErrClear()
                cSPI.SPI_DebugNotify(String.Format(SPI_Msg(2827), cSPI.ProductName), MsgBoxStyle.Exclamation)
                Exit Function
            End If

            ProcessCommandLine = True
            
        Catch ex As Exception
            ' Exceptions, including the overflow from a very large /W value, are attached and
            ' reported as critical, and the method returns False.
            SPI_AssertErrAttach(ex)
            cSPI.SPI_DebugNotify(, MsgBoxStyle.Critical, False)
			
		Finally
			cSPI.SPI_RoutinePop((RoutineId))
		End Try
		
	End Function
	
End Class
