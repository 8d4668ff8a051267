Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports SPIAgentSetLib
Imports SPICommonLib
Imports SPIDBLib
Imports SyncAsyncMsgsLib
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib
Imports SyncDBLib
Imports Xunit

''' <summary>
''' Agents and messages: programs find each other in AgentLogons and talk over TCP on 127.0.0.1 (SQL Server
''' stand-in at 127.0.0.1, port SPI_SQL_PORT, default 14333).
''' </summary>
Public Class AgentTests

	''' <summary>
	''' Each program in these tests is built with the same product and version strings, so PgmId
	''' alone decides which program a SPICommon identifies as.
	''' </summary>
	Private Shared Function NewSPI(ByVal PgmId As SPICommon.AgentPgmIDs) As SPICommon
		Return New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, PgmId)
	End Function

	' A program's cSyncCommon on the database DBName.
	Private Shared Function NewCommon(ByVal cSPI As SPICommon, ByVal DBName As String) As SyncCommon
		Dim AdoNet As New SPIAdoNet(cSPI)
		AdoNet.SaveConnectionInfo("", "127.0.0.1," & If(Environment.GetEnvironmentVariable("SPI_SQL_PORT"), "14333"), DBName)
		' A failed open stops the test here instead of at a later query.
		Assert.Equal(0, AdoNet.OpenDatabase("", False, True))
		Return New SyncCommon(cSPI, False, New SyncDBAccess(cSPI, AdoNet))
	End Function

	' A new database with the tables AgentLogons and SPI_Control.
	Private Shared Function NewDB(ByVal cSPI As SPICommon) As String
		' A fresh GUID in "N" form (32 hex digits, no dashes) gives every call its own database,
		' so tests never read each other's logon rows.
		Dim Name As String = "agents" & Guid.NewGuid.ToString("N")
		Dim Common As SyncCommon = NewCommon(cSPI, Name)
		Dim Schema As New DBTables
		' The tests rely on IdentifySelfInDB writing a program's address into this table, and on
		' LogonRow reading it back.
		Common.cAdoNet.ExecuteCmd(DBTables.CreateTableDDL(Schema.AgentLogons, False))
		Common.cAdoNet.ExecuteCmd(DBTables.CreateTableDDL(Schema.Tables("SPI_Control"), False))
		Return Name
	End Function

	' The AgentLogons row of the program PgmId, as the callers read it.
	Private Shared Function LogonRow(ByVal Common As SyncCommon, ByVal PgmId As SPICommon.AgentPgmIDs) As DBTables.AgentLogonsRow
		Dim Table As DBTables.AgentLogonsDataTable = Common.cSyncDBAccess.Tables.AgentLogons
		Common.cSyncDBAccess.DataAdapterInit(Table, False)
		' The DataTable belongs to the shared cSyncDBAccess, so rows from an earlier fill are
		' cleared first; otherwise repeated calls would pile up duplicate rows.
		Table.Clear()
		Common.cSyncDBAccess.DataAdapterFill(Table)
		' CInt puts the enum's number into the filter. Single throws unless exactly one row
		' matches, so a missing IdentifySelfInDB or a duplicate logon fails the test here.
		Return CType(Table.Select("AgentPgmID = " & CInt(PgmId)), DBTables.AgentLogonsRow()).Single
	End Function

	' The names a folder listing through Agent returns, read as SyncCmd reads the find buffers.
	Private Shared Function ListFolder(ByVal Agent As SPIAgentItem, ByVal Folder As String) As List(Of SPIAgentItem.SPI_FIND_DATA_MEMBER)
		Dim Found As New List(Of SPIAgentItem.SPI_FIND_DATA_MEMBER)
		Dim ReleasePtr As IntPtr, BuffSize As Integer
		' Returns a pointer to the first member record and sets ReleasePtr to the start of the
		' buffer, which begins with an SPI_FIND_DATA header. IntPtr.Zero means nothing was found,
		' so a missing folder gives an empty list.
		Dim Member As IntPtr = Agent.SPIAgent_FindFirstFile(Path.Combine(Folder, "*"), ReleasePtr, 0, BuffSize)
		Do While Member <> IntPtr.Zero
			' The header is read again for each buffer, because every buffer has its own BufSize.
			Dim Head As SPIAgentItem.SPI_FIND_DATA = CType(Marshal.PtrToStructure(ReleasePtr, GetType(SPIAgentItem.SPI_FIND_DATA)), SPIAgentItem.SPI_FIND_DATA)
			' Members are packed back to back and each one's StructSize steps to the next. For
			' example, with Member at ReleasePtr+100, 300-byte members and a BufSize of 1000,
			' members at offsets 100, 400 and 700 are read, and the walk stops at 1000.
			Do While Member.ToInt64 < ReleasePtr.ToInt64 + Head.BufSize
				Dim m As SPIAgentItem.SPI_FIND_DATA_MEMBER = CType(Marshal.PtrToStructure(Member, GetType(SPIAgentItem.SPI_FIND_DATA_MEMBER)), SPIAgentItem.SPI_FIND_DATA_MEMBER)
				Found.Add(m)
				Member = New IntPtr(Member.ToInt64 + m.StructSize)
			Loop
			' Fetches the next buffer for the same search. IntPtr.Zero ends the outer loop.
			Member = Agent.SPIAgent_FindNextFile(ReleasePtr, BuffSize)
		Loop
		Return Found
	End Function

	''' <summary>
	''' Each call makes a unique temp folder; every caller deletes it in its Finally block.
	''' </summary>
	Private Shared Function NewFolder() As String
		Dim Folder As String = Path.Combine(Path.GetTempPath, "agenttest" & Guid.NewGuid.ToString("N"))
		Directory.CreateDirectory(Folder)
		Return Folder
	End Function

	<Fact>
	Public Sub AttachByAgentLogonsRow_ListsFolderAndCopiesFile()
		Dim Folder As String = NewFolder()
		' 200000 bytes of 0..250 repeating. A period of 251 never lines up with power-of-two block
		' sizes, so a repeated or misplaced block would change the bytes compared at the end.
		File.WriteAllBytes(Path.Combine(Folder, "a.bin"), Enumerable.Range(0, 200000).Select(Function(i) CByte(i Mod 251)).ToArray)
		' A fixed write time that must reach the copy, through Request.CurLastWriteTime and
		' DestRequest.NewLastWriteTime.
		File.SetLastWriteTimeUtc(Path.Combine(Folder, "a.bin"), New Date(2020, 5, 6, 7, 8, 10, DateTimeKind.Utc))
		File.WriteAllText(Path.Combine(Folder, "b.txt"), "bee")
		Dim ServerSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.Scheduler)
		Dim DBName As String = NewDB(ServerSPI)
		Dim Server As New SyncAsyncMsgs(ServerSPI, NewCommon(ServerSPI, DBName))
		' Registers the scheduler's agent in AgentLogons, which is the only way the client side
		' finds its address, port and GUID.
		Server.IdentifySelfInDB()
		Dim cSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.SyncNT)
		Dim AgentSet As New SPIAgentSet(cSPI, True, Guid.Empty, False, Nothing, False, False)
		Try
			' Read through a connection of the client's own, as a separate program would read it.
			Dim Row As DBTables.AgentLogonsRow = LogonRow(NewCommon(cSPI, DBName), SPICommon.AgentPgmIDs.Scheduler)
			Dim OtherGuid As Guid
			' The GUID from the row matches the agent at that port, so OtherGuid stays empty; the
			' AgentErrors test shows the mismatched case.
			Dim Agent As SPIAgentItem = AgentSet.AttachAgent(Row.Computer, Row.AgentIPAddr, Row.AgentPort, 0, New Guid(Row.AgentGUID), OtherGuid, True)
			Assert.True(Agent.Attached)
			Assert.Equal(Guid.Empty, OtherGuid)
			Assert.Equal(Server.LocalAgentId, Agent.AgentConnect.AgentId.TargetGUID)
			' The set keeps the attached agent under the target's GUID, so lookups return the very
			' same object.
			Assert.Same(Agent, AgentSet.FindAgentByGUID(Server.LocalAgentId))

			Dim Listed As List(Of SPIAgentItem.SPI_FIND_DATA_MEMBER) = ListFolder(Agent, Folder)
			Assert.Equal({"a.bin", "b.txt"}, Listed.Select(Function(m) m.cFileName).OrderBy(Function(n) n).ToArray)
			Dim Source As SPIAgentItem.SPI_FIND_DATA_MEMBER = Listed.First(Function(m) m.cFileName = "a.bin")
			' The size comes in two 32-bit halves. Here the high half is 0 and the low half is
			' 200000, which join to 200000.
			Assert.Equal(200000L, SPICommon.SPI_IntegersToLong(Source.nFileSizeHigh, Source.nFileSizeLow))

			' The copy as SyncCmd's agent update does it: source slot 0 on the agent, destination slot 1 here.
			Dim Request As New SPIAgentItem.SPI_FILE_REQUEST2
			' Slot 0 on the remote agent holds the source. The open fills Request with the file's
			' current write time.
			Dim h As IntPtr = Agent.SPIAgent_OpenFile(0, Row.Computer, Path.Combine(Folder, "a.bin"), "", SPIAgentItem.AccessFlags.genericread, SPIAgentItem.ShareFlags.Read,
				SPIAgentItem.CreationFlags.Open_Existing, SPIAgentItem.FileFlags.BackupRestore, IntPtr.Zero, SPIAgentItem.SPI_File_Request_Flags.DoCopy, Request, IntPtr.Zero)
			Assert.True(cSPI.SPI_ValidHandle(h))
			Assert.Equal(Source.ftLastWriteTime, Request.CurLastWriteTime)
			' Passing the source's time as NewLastWriteTime is what gives the copy the source's
			' write time, which is checked at the end.
			Dim DestRequest As New SPIAgentItem.SPI_FILE_REQUEST2 With {.NewLastWriteTime = Request.CurLastWriteTime}
			' The test never creates the "copy" subfolder, so the destination open below must
			' succeed without it.
			Dim Copy As String = Path.Combine(Folder, "copy", "a.bin")
			h = AgentSet.LocalAgent.SPIAgent_OpenFile(1, "", Copy, "", SPIAgentItem.AccessFlags.genericwrite, SPIAgentItem.ShareFlags.None, SPIAgentItem.CreationFlags.Create_Always,
				SPIAgentItem.FileFlags.BackupRestore, IntPtr.Zero, SPIAgentItem.SPI_File_Request_Flags.DoCopy Or SPIAgentItem.SPI_File_Request_Flags.DestinationFile, DestRequest, IntPtr.Zero)
			Assert.True(cSPI.SPI_ValidHandle(h))
			Dim Errors As SortedList(Of Integer, SPIException) = Nothing
			' Errors stays Nothing when no part of the copy failed, which the next assertion
			' requires.
			Assert.True(Agent.SPIAgent_CopyFile(0, 100, 0, , Nothing, Errors, 0, 200000))
			Assert.Null(Errors)
			Dim BytesRead As Long, BytesWritten As Long
			' Closing each slot reports its byte count: bytes read on the source side, bytes
			' written here. Both must equal the file size.
			Assert.True(Agent.SPIAgent_CloseFile(0, False, True, , BytesRead))
			Assert.True(AgentSet.LocalAgent.SPIAgent_CloseFile(1, False, True, , , , BytesWritten))
			Assert.Equal(200000L, BytesRead)
			Assert.Equal(200000L, BytesWritten)
			Assert.Equal(File.ReadAllBytes(Path.Combine(Folder, "a.bin")), File.ReadAllBytes(Copy))
			Assert.Equal(New Date(2020, 5, 6, 7, 8, 10, DateTimeKind.Utc), File.GetLastWriteTimeUtc(Copy))
		Finally
			' The agent set is disposed before the logon row and the server go away, and the
			' folder is deleted last.
			AgentSet.Dispose()
			Server.DeleteSelfFromDB()
			Server.Dispose()
			Directory.Delete(Folder, True)
		End Try
	End Sub

	<Fact>
	Public Sub AgentService_UnderMonoService_ServesFileWork()
		' The service executable is expected in a bin folder two levels above the test assembly's
		' folder.
		Dim Exe As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(AgentTests).Assembly.Location), "..", "..", "bin", "SPIAgentService.exe"))
		' Port 0 lets the system pick a free port. The listener is stopped at once, so the service
		' can bind that port.
		Dim Probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
		Probe.Start()
		Dim Port As Integer = CType(Probe.LocalEndpoint, Net.IPEndPoint).Port
		Probe.Stop()
		' Named by port so parallel runs do not collide. mono-service's -l option writes the
		' service's process id into this file, and the kills read it from there.
		Dim Lock As String = Path.Combine(Path.GetTempPath, "agenttest" & Port & ".lock")
		Dim Start As New ProcessStartInfo("mono-service", "-d:""" & Path.GetDirectoryName(Exe) & """ -l:" & Lock & " SPIAgentService.exe") With {.UseShellExecute = False}
		Start.EnvironmentVariables("SPI_AGENT_PORT") = CStr(Port)
		' Only the mono-service launcher is waited for; the service itself keeps running in the
		' background.
		Process.Start(Start).WaitForExit()
		Dim cSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.SyncNT)
		Dim AgentSet As New SPIAgentSet(cSPI, True)
		Dim Lost As New ManualResetEvent(False)
		AddHandler AgentSet.AgentConnectionLost, Sub(a) Lost.Set()
		Try
			' The service sleeps 1 s and waits 2 s (/W) before its agent set listens.
			Dim OtherGuid As Guid, Agent As SPIAgentItem = Nothing
			Dim Until As Date = Date.UtcNow.AddSeconds(30)
			' Attach returns Nothing until the service listens, so it is retried every 500 ms for
			' up to 30 s, about 60 attempts.
			Do While Agent Is Nothing AndAlso Date.UtcNow < Until
				Thread.Sleep(500)
				Agent = AgentSet.AttachAgent(Environment.MachineName, "", Port, 1, Guid.Empty, OtherGuid, True)
			Loop
			Assert.NotNull(Agent)
			Assert.Equal(SPICommon.AgentPgmIDs.SPIAgent, Agent.agPgmID)
			Dim Info As New SPIAgentItem.SPI_AGENT_INFO
			Assert.True(Agent.SPIAgent_GetAgentInfo(Info))
			' TrimEnd keeps a trailing separator in AgentPath from failing the comparison.
			Assert.Equal(Path.GetDirectoryName(Exe), Info.AgentPath.TrimEnd(Path.DirectorySeparatorChar))
			Assert.Contains("SPIAgentService.exe", ListFolder(Agent, Path.GetDirectoryName(Exe)).Select(Function(m) m.cFileName))
			' Stopped as mono-service is stopped: the service closes its sessions.
			Process.Start("kill", File.ReadAllText(Lock).Trim).WaitForExit()
			' Lost is set by AgentConnectionLost, which proves the service closed its session when
			' it was stopped.
			Assert.True(Lost.WaitOne(30000))
		Finally
			AgentSet.Dispose()
			' Runs only if the lock file is still there, so a test that failed before the kill
			' still stops the service.
			If File.Exists(Lock) Then Process.Start("kill", File.ReadAllText(Lock).Trim).WaitForExit()
		End Try
	End Sub

	' A stop in the service's first second, before its thread made the program's cSPI: the stop
	' makes no stand-in cSPI, which would keep the thread's own from being set.
	<Fact>
	Public Sub AgentService_StopBeforeItsThreadStarted_LeavesCSPIToTheThread()
		Dim Exe As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(AgentTests).Assembly.Location), "..", "..", "bin", "SPIAgentService.exe"))
		' SPIMsgManager.cSPI is shared state, so any existing value is saved and restored
		' afterwards.
		Dim Saved As SPICommon = If(SPIMsgManager.IsSPICommonInitialized, SPIMsgManager.cSPI, Nothing)
		' Cleared so that the assertion sees only what OnStop does.
		SPIMsgManager.cSPI = Nothing
		Try
			' The True argument allows a non-public constructor. The service object is made but
			' never started, so its thread never runs.
			Dim Service As Object = Activator.CreateInstance(Reflection.Assembly.LoadFrom(Exe).GetType("SPIAgentService.SPIAgentService"), True)
			' OnStop is not public, so it is called by reflection.
			Service.GetType.GetMethod("OnStop", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Service, Nothing)
			Assert.False(SPIMsgManager.IsSPICommonInitialized)
		Finally
			' Cleared first and then restored, so Saved replaces any value OnStop left, whichever
			' way the setter treats an existing value.
			SPIMsgManager.cSPI = Nothing
			SPIMsgManager.cSPI = Saved
		End Try
	End Sub

	<Fact>
	Public Sub AgentErrors_ReachTheCaller()
		Dim Folder As String = NewFolder()
		' A second agent set with no database plays the program the client attaches to.
		Dim Host As New SPIAgentSet(NewSPI(SPICommon.AgentPgmIDs.Scheduler), True)
		Dim cSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.SyncNT)
		Dim AgentSet As New SPIAgentSet(cSPI, True)
		Dim Lost As New ManualResetEvent(False)
		AddHandler AgentSet.AgentConnectionLost, Sub(a) Lost.Set()
		Try
			' A logon row whose GUID is not the agent now at its port: the attach names the other agent.
			Dim OtherGuid As Guid
			' A new GUID never matches the Host, so the attach hands back the GUID of the agent
			' actually at that port.
			AgentSet.AttachAgent(Environment.MachineName, Host.ListenAddress, Host.LocalAgent.AgentConnect.AgentPort, 0, Guid.NewGuid, OtherGuid, True)
			Assert.Equal(Host.LocalAgent.AgentConnect.AgentId.TargetGUID, OtherGuid)
			' The attach's return value is ignored; the agent is fetched under its real GUID
			' instead.
			Dim Agent As SPIAgentItem = AgentSet.FindAgentByGUID(OtherGuid)

			' A missing folder lists nothing; a file that cannot be opened gives an invalid handle and error 2.
			Assert.Empty(ListFolder(Agent, Path.Combine(Folder, "none")))
			Dim Err As Integer, Request As New SPIAgentItem.SPI_FILE_REQUEST2
			Dim h As IntPtr = Agent.SPIAgent_OpenFile(0, "", Path.Combine(Folder, "none.bin"), "", SPIAgentItem.AccessFlags.genericread, SPIAgentItem.ShareFlags.Read,
				SPIAgentItem.CreationFlags.Open_Existing, 0, IntPtr.Zero, 0, Request, IntPtr.Zero, , , , , Err)
			Assert.False(cSPI.SPI_ValidHandle(h))
			Assert.Equal(2, Err)
			Assert.False(Agent.SPIAgent_RenameFile(Path.Combine(Folder, "none.bin"), Path.Combine(Folder, "x.bin"), 1))

			' The agent goes away: the set is told, and its calls fail instead of waiting.
			Host.Dispose()
			' Waits up to 10 s for AgentConnectionLost after the Host is gone.
			Assert.True(Lost.WaitOne(10000))
			Assert.False(Agent.Attached)
			' After the loss the agent is not attached, so the call returns False at once instead
			' of waiting.
			Assert.False(Agent.SPIAgent_DirExists(Folder))
		Finally
			AgentSet.Dispose()
			Host.Dispose()
			Directory.Delete(Folder, True)
		End Try
	End Sub

	' The scheduler's side of a Shell request, as SyncScheduler handles it: a Shell is run only for a
	' program whose Connect carried this database's GUID, and a CmdProcessed record answers it.
	Private Class SchedulerSide
		''' <summary>
		''' WithEvents is what lets the Handles clause below receive the records.
		''' </summary>
		Public WithEvents Msgs As SyncAsyncMsgs
		Public Common As SyncCommon
		Public ShellBytes As Byte()
		Public Sub New(ByVal Msgs As SyncAsyncMsgs, ByVal Common As SyncCommon)
			Me.Msgs = Msgs
			Me.Common = Common
		End Sub
		Private Sub Msgs_AsyncEventRecord(ByVal Sender As SyncAsyncMsgs, ByVal Agent As SPIAgentItem, ByVal BlkPrefix As AgentMsgBlockPrefix, ByVal RecPrefix As AgentMsgRecordPrefix, ByVal ptrRec As IntPtr) Handles Msgs.AsyncEventRecord
			Select Case RecPrefix.RecType
				Case AgentMsg_RecType.recConnect
					Dim c As AgentMsg_Connect = CType(Marshal.PtrToStructure(ptrRec, GetType(AgentMsg_Connect)), AgentMsg_Connect)
					' The GUID is compared in "B" form (with braces), and only for blocks from
					' ProgIdCmd. The verified flag stays on that agent for the records that
					' follow.
					If c.DBGuid.ToString("B") = Common.GetDatabaseGUID(False) AndAlso BlkPrefix.MsgApp = Common.ProgIdCmd Then Agent.DBGUIDVerified = True
				Case AgentMsg_RecType.recShell
					' The payload is the record length minus the prefix; the -1 is there because
					' VB arrays take an upper bound. A RecLength of 120 with a 16-byte prefix
					' gives a 104-byte array.
					ShellBytes = New Byte(RecPrefix.RecLength - Marshal.SizeOf(RecPrefix) - 1) {}
					Marshal.Copy(ptrRec, ShellBytes, 0, ShellBytes.Length)
					Dim Text As String = If(Agent.DBGUIDVerified, "started", "not verified")
					' UTF-16 characters plus a terminating null, two bytes each: "started" gives
					' 16 bytes and "not verified" gives 26.
					Dim Rec As New AgentMsg_CmdProcessed With {.Success = Agent.DBGUIDVerified, .MsgLength = (Text.Length + 1) * 2}
					' One buffer holds the structure followed directly by the text.
					Dim p As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(Rec) + Rec.MsgLength)
					Marshal.StructureToPtr(Rec, p, False)
					Marshal.Copy((Text & ChrW(0)).ToCharArray, 0, New IntPtr(p.ToInt64 + Marshal.SizeOf(Rec)), Text.Length + 1)
					' The reply goes to the sender's agent GUID, with the full length of structure
					' plus text.
					Msgs.ASyncMsgSend(AgentMsg_RecType.recCmdProcessed, p, Agent.AgentConnect.AgentId.TargetGUID, Nothing, 0, "", 0, 0, "", Marshal.SizeOf(Rec) + Rec.MsgLength)
					Marshal.FreeHGlobal(p)
			End Select
		End Sub
	End Class

	<Fact>
	Public Sub ConnectAndShell_ReachTheSchedulerAndTheReplyComesBack()
		Dim SchedSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.Scheduler)
		Dim DBName As String = NewDB(SchedSPI)
		Dim SchedCommon As SyncCommon = NewCommon(SchedSPI, DBName)
		Dim Scheduler As New SchedulerSide(New SyncAsyncMsgs(SchedSPI, SchedCommon), SchedCommon)
		Scheduler.Msgs.IdentifySelfInDB()
		Dim cSPI As SPICommon = NewSPI(SPICommon.AgentPgmIDs.SyncNT)
		Dim Common As SyncCommon = NewCommon(cSPI, DBName)
		Dim Msgs As New SyncAsyncMsgs(cSPI, Common)
		Dim AgentSet As New SPIAgentSet(cSPI, True)
		Dim Replies As New List(Of Object())
		Dim Replied As New ManualResetEvent(False)
		AddHandler Msgs.AsyncEventRecord, Sub(s, a, b, r, p)
											  ' Only CmdProcessedStatus records are kept. Each
											  ' reply is stored as success, the text that follows
											  ' the structure, and the sending program from the
											  ' block prefix.
											  If r.RecType <> AgentMsg_RecType.CmdProcessedStatus Then Exit Sub
											  Dim c As AgentMsg_CmdProcessed = CType(Marshal.PtrToStructure(p, GetType(AgentMsg_CmdProcessed)), AgentMsg_CmdProcessed)
											  Replies.Add(New Object() {c.Success, Marshal.PtrToStringUni(New IntPtr(p.ToInt64 + Marshal.SizeOf(c))), b.MsgApp})
											  Replied.Set()
										  End Sub
		Try
			' SyncCmd: attach to the scheduler's logon, then Shell (no Connect yet), then Connect and Shell again.
			Dim Row As DBTables.AgentLogonsRow = LogonRow(Common, SPICommon.AgentPgmIDs.Scheduler)
			Dim OtherGuid As Guid
			Dim SchedAgent As SPIAgentItem = AgentSet.AttachAgent(Row.Computer, Row.AgentIPAddr, Row.AgentPort, 0, New Guid(Row.AgentGUID), OtherGuid, True)
			Dim Operands As String = " /C""pc"" /U""me"" /S""Nightly"" /I""127.0.0.1"" /D""" & DBName & """"
			' LenCmdOperands is in bytes, two per character.
			Dim Shell As New AgentMsg_Shell With {.AgentPgmId = CInt(Common.ProgIdSyncFiles), .Flags = 0, .LenCmdOperands = Operands.Length * 2}
			Dim Sent(Marshal.SizeOf(Shell) + Shell.LenCmdOperands - 1) As Byte
			Dim p As IntPtr = Marshal.AllocHGlobal(Sent.Length)
			Marshal.StructureToPtr(Shell, p, False)
			Marshal.Copy(Operands.ToCharArray, 0, New IntPtr(p.ToInt64 + Marshal.SizeOf(Shell)), Operands.Length)
			' Sent keeps the exact bytes sent, to compare with what the scheduler received.
			Marshal.Copy(p, Sent, 0, Sent.Length)
			' No Connect has been sent yet, so the scheduler answers False with "not verified".
			Assert.True(Msgs.ASyncMsgSend(AgentMsg_RecType.Shell, p, , SchedAgent, , , 0, 0, , Sent.Length))
			Assert.True(Replied.WaitOne(10000))
			Assert.Equal(New Object() {False, "not verified", SPICommon.AgentPgmIDs.Scheduler}, Replies(0))
			Assert.Equal(Sent, Scheduler.ShellBytes)

			' Reset so the next wait sees only the second reply.
			Replied.Reset()
			' The Connect carries the database GUID, which marks this agent as verified on the
			' scheduler side; "Users" is recorded as its user groups.
			Assert.True(Msgs.ConnectToAgentForStatus(SchedAgent.AgentName, 0, SchedAgent.AgentConnect.AgentId.TargetGUID, SchedAgent.AgentConnect.AgentPort, SchedAgent.AgentAccessName, "Users"))
			Assert.True(Msgs.ASyncMsgSend(AgentMsg_RecType.Shell, p, , SchedAgent, , , 0, 0, , Sent.Length))
			' The same buffer served both sends and is freed after the second.
			Marshal.FreeHGlobal(p)
			Assert.True(Replied.WaitOne(10000))
			Assert.Equal(New Object() {True, "started", SPICommon.AgentPgmIDs.Scheduler}, Replies(1))
			' Single over the non-Nothing entries requires the scheduler to monitor exactly one
			' agent, this client.
			Dim Monitored As MonitoredAgent = Scheduler.Msgs.MonitoredAgents.Single(Function(m) m IsNot Nothing)
			Assert.Equal(Msgs.LocalAgentId, Monitored.Agent.AgentConnect.AgentId.TargetGUID)
			Assert.Equal("Users", Monitored.UserGroups)
		Finally
			AgentSet.Dispose()
			Msgs.Dispose()
			' The scheduler's logon row is removed before its message object is disposed.
			Scheduler.Msgs.DeleteSelfFromDB()
			Scheduler.Msgs.Dispose()
		End Try
	End Sub
End Class
