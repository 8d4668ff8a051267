Imports System.IO
Imports SPICommonLib
Imports Xunit

''' <summary>
''' SPICommonLib: the routine stack, the error state, the trace log and the parsing the callers'
''' command-line and list loops rest on.
''' </summary>
Public Class CommonTests

	Private Shared Function NewCommon() As SPICommon
		Return New SPICommon("EvriNor", SPICommon.ProductIds.EvriNor, "1.0", "1.0", False, SPICommon.AgentPgmIDs.EvriNor)
	End Function

	<Fact>
	Public Sub RoutinePop_UnwindsRoutinesLeftByAnException()
		Dim cSPI As SPICommon = NewCommon()
		' Each push returns an id for its entry, and a later pop by that id is what unwinds the
		' stack, so the id of the outermost routine is kept for the Finally block.
		Dim Outer As Integer = cSPI.SPI_RoutinePush("Outer", -2)
		Try
			Dim Inner As Integer = cSPI.SPI_RoutinePush("Inner", -2)
			Assert.NotEqual(Outer, Inner)
			Assert.Equal(2, cSPI.SPI_StackEntries)
			' The throw skips any pop of Inner, so Inner is still on the stack when control
			' reaches Finally.
			Throw New InvalidOperationException()
		Catch ex As InvalidOperationException
		Finally
			' Only the outer id is popped, yet the count drops from 2 to 0: popping an id also
			' removes every entry pushed after it.
			cSPI.SPI_RoutinePop(Outer)
		End Try
		Assert.Equal(0, cSPI.SPI_StackEntries)
		' An id that was never pushed (the push threw first) leaves the stack alone.
		cSPI.SPI_RoutinePush("Again")
		cSPI.SPI_RoutinePop(0)
		Assert.Equal(1, cSPI.SPI_StackEntries)
	End Sub

	<Fact>
	Public Sub ErrAttach_KeepsTheErrorUntilRaisedOrCleared()
		Dim cSPI As SPICommon = NewCommon()
		Assert.Equal(0, cSPI.SPIErr_Number)
		' The error number comes out non-zero although the first argument is 0, and the
		' description carries the attached exception's message.
		cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, New IOException("disk gone"), "")
		Assert.NotEqual(0, cSPI.SPIErr_Number)
		Assert.Contains("disk gone", cSPI.SPIErr_Description)
		' SPI_ErrRaise throws the same exception object that SPIErr_LastException holds, not a
		' copy or a wrapper.
		Dim Raised As SPIException = Assert.Throws(Of SPIException)(Sub() cSPI.SPI_ErrRaise())
		Assert.Same(cSPI.SPIErr_LastException, Raised)
		' Clearing resets all three views of the error: the number, the last exception and the
		' thread exception's number.
		cSPI.SPI_ErrClear()
		Assert.Equal(0, cSPI.SPIErr_Number)
		Assert.Null(cSPI.SPIErr_LastException)
		Assert.Equal(0, cSPI.SPI_ThreadException.ErrNumber)
	End Sub

	<Fact>
	Public Sub ErrAttach_ApiCodeBecomesTheErrorNumberAndReattachKeepsIt()
		Dim cSPI As SPICommon = NewCommon()
		' The fifth argument, 3, becomes the ErrNumber even though the first argument is 0.
		cSPI.SPI_ErrAttach(0, "", , , 3)
		Dim Saved As SPIException = cSPI.SPIErr_LastException
		Assert.Equal(3, Saved.ErrNumber)
		cSPI.SPI_ErrClear()
		' Re-attaching with code -1 and the saved exception keeps that very object as the last
		' exception.
		cSPI.SPI_ErrAttach(0, "", , , -1, , , , Saved)
		Assert.Same(Saved, cSPI.SPIErr_LastException)
		' The error state belongs to the thread that attached it.
		Dim OtherThreadNumber As Integer = -99
		' The variable starts at -99 so the assertion fails if the thread never ran; the thread
		' reads the number from a thread that attached nothing.
		Dim T As New Threading.Thread(Sub() OtherThreadNumber = cSPI.SPIErr_Number)
		T.Start()
		T.Join()
		Assert.Equal(0, OtherThreadNumber)
	End Sub

	<Fact>
	Public Sub LogStart_WritesTimestampedLinesToTheLogFolder()
		Dim cSPI As SPICommon = NewCommon()
		' A fresh folder name per run means the folder starts absent and holds only this test's
		' file.
		Dim Folder As String = Path.Combine(Path.GetTempPath(), "CommonTests" & Guid.NewGuid().ToString("N"))
		cSPI.cSPILog.LogFolder = Folder
		cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId() & " Test"
		Assert.False(cSPI.cSPILog.LogIsActive)
		' A wrap count of 0 writes to the file at once; compare the wrap test below, where 2 keeps
		' lines in memory.
		cSPI.cSPILog.LogStart(True, True, 0)
		Assert.True(cSPI.cSPILog.LogIsActive)
		cSPI.cSPILog.InsertMsg("hello log", True, True)
		cSPI.cSPILog.LogStop()
		' Single() also asserts that exactly one log file was created.
		Dim Lines() As String = File.ReadAllLines(Directory.GetFiles(Folder).Single())
		' The last line must start with a yyyy-MM-dd HH:mm:ss.fff timestamp and end with the
		' message text.
		Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\.\d{3} .*hello log$", Lines.Last())
		Directory.Delete(Folder, True)
	End Sub

	<Fact>
	Public Sub LogStart_WithWrapKeepsLinesInMemoryUntilDumped()
		Dim cSPI As SPICommon = NewCommon()
		Dim Folder As String = Path.Combine(Path.GetTempPath(), "CommonTests" & Guid.NewGuid().ToString("N"))
		cSPI.cSPILog.LogFolder = Folder
		' With a wrap count of 2 the log is active but no file is open; of the five lines inserted
		' below, only the last two survive.
		cSPI.cSPILog.LogStart(True, True, 2)
		Assert.True(cSPI.cSPILog.LogIsActive)
		Assert.False(cSPI.cSPILog.LogIsOpen)
		For i As Integer = 1 To 5
			cSPI.cSPILog.InsertMsg("line " & i)
		Next
		Assert.False(Directory.Exists(Folder))
		' The dump writes the buffered lines to a new file in the folder and leaves the log
		' inactive.
		cSPI.cSPILog.DumpWrapTrace(True)
		Dim Lines() As String = File.ReadAllLines(Directory.GetFiles(Folder).Single())
		Assert.Equal(2, Lines.Length)
		Assert.EndsWith("line 5", Lines(1))
		Assert.False(cSPI.cSPILog.LogIsActive)
		Directory.Delete(Folder, True)
	End Sub

	<Fact>
	Public Sub ParseDelimitedString_ConsumesTheListAndKeepsQuotedText()
		Dim cSPI As SPICommon = NewCommon()
		' The VB doubled quotes give the text /T /P"C:\My Logs" "x y". Each call removes its token
		' and delimiter from the ByRef string, and spaces inside quotes do not split.
		Dim CmdLine As String = "/T /P""C:\My Logs"" ""x y"""
		Assert.Equal("/T", cSPI.SPI_ParseDelimitedString(CmdLine, " "))
		Dim Arg As String = cSPI.SPI_ParseDelimitedString(CmdLine, " ")
		Assert.Equal("/P""C:\My Logs""", Arg)
		' Mid drops the two-character switch, so the quoted path comes back without its quotes.
		Assert.Equal("C:\My Logs", cSPI.SPI_ParseDelimitedString(Mid(Arg, 3), " "))
		Assert.Equal("x y", cSPI.SPI_ParseDelimitedString(CmdLine, " "))
		Assert.Equal("", CmdLine)
		Dim List As String = "a@x.com,,b@y.com"
		Assert.Equal("a@x.com", cSPI.SPI_ParseDelimitedString(List, ","))
		' An empty item between two commas returns "" instead of being skipped.
		Assert.Equal("", cSPI.SPI_ParseDelimitedString(List, ","))
		Assert.Equal("b@y.com", cSPI.SPI_ParseDelimitedString(List, ","))
		Assert.Equal("", List)
	End Sub

	<Fact>
	Public Sub SPI_Msg_FallsBackWithoutAttachingAnError()
		Dim cSPI As SPICommon = NewCommon()
		' SPIMsgManager.cSPI is shared, so it is set only if no earlier test set it, and its error
		' state is cleared first.
		If Not SPIMsgManager.IsSPICommonInitialized Then SPIMsgManager.cSPI = cSPI
		SPIMsgManager.cSPI.SPI_ErrClear()
		' An id with no message text comes back as "Undefined Msg:" followed by the id and the
		' arguments.
		Assert.Equal("Undefined Msg: 2810 x", SPIMsgManager.SPI_Msg(2810, "x"))
		Assert.Equal(0, SPIMsgManager.cSPI.SPIErr_Number)
	End Sub

End Class
