Imports System.IO
Imports System.ServiceModel
Imports System.Xml.Linq
Imports SPICommonLib
Imports Xunit

Public Class VssServiceUpdateTests
	Private Shared ReadOnly Bin As String = Path.GetDirectoryName(GetType(VssServiceUpdateTests).Assembly.Location)

	<Fact>
	Public Sub VssService_UnderMonoService_GivesAndReusesSnapshots()
		Dim Address As String = XDocument.Load(Path.Combine(Bin, "SPIVssSvc.exe.config")).Descendants("endpoint").First().@address
		Dim LockFile As String = Path.GetTempFileName()
		File.Delete(LockFile)
		Process.Start("mono-service", String.Format("-l:{0} -d:{1} {1}/SPIVssSvc.exe", LockFile, Bin)).WaitForExit()
		Try
			Dim Vss As SPIVssSvc.ISPIVss = New ChannelFactory(Of SPIVssSvc.ISPIVss)(New BasicHttpBinding(), New EndpointAddress(Address)).CreateChannel()
			Dim First As String = Nothing
			For i As Integer = 1 To 40
				Try
					First = Vss.GetLatestSnapshotPath("C:\")
					Exit For
				Catch ex As CommunicationException
					Threading.Thread.Sleep(500)
				End Try
			Next
			Assert.NotNull(First)
			Assert.NotEqual("C:\", First)
			Vss.SnapshotInUse(First)
			Assert.Equal(First, Vss.GetLatestSnapshotPath("C:\"))
			Dim Forced As String = Vss.ForceNewSnapshot("C:\")
			Assert.NotEqual(First, Forced)
			Assert.NotEqual("C:\", Forced)
			' The newest snapshot of a volume is the one handed out, whatever case the volume is written in.
			Assert.Equal(Forced, Vss.GetLatestSnapshotPath("c:\"))
		Finally
			If File.Exists(LockFile) Then Process.Start("kill", File.ReadAllText(LockFile).Trim()).WaitForExit()
		End Try
	End Sub

	<Fact>
	Public Sub VssService_ReleasesItsSnapshotsWhenDisposed()
		Dim Vss As SPIVssSvc.SPIVss = NewVss()
		Dim Snapshot As String = Vss.GetLatestSnapshotPath("D:\")
		Assert.NotEqual("D:\", Snapshot)
		Vss.Dispose()
		' The library names each live snapshot apart; a released one's name is free for the next.
		Dim Vss2 As SPIVssSvc.SPIVss = NewVss()
		Try
			Assert.Equal(Snapshot, Vss2.ForceNewSnapshot("D:\"))
		Finally
			Vss2.Dispose()
		End Try
	End Sub

	' A volume of this machine, written as the service takes it (ending in "\"): the snapshot handed back
	' reaches the volume's files, though the service upper-cases the volume's name.
	<Fact>
	Public Sub VssService_SnapshotReachesTheVolumesFiles()
		Dim Volume As String = Path.Combine(Path.GetTempPath(), "Vol" & Guid.NewGuid().ToString("N"))
		Directory.CreateDirectory(Path.Combine(Volume, "Data"))
		File.WriteAllText(Path.Combine(Volume, "Data", "a.txt"), "on the volume")
		Dim Vss As SPIVssSvc.SPIVss = NewVss()
		Try
			Dim Snapshot As String = Vss.GetLatestSnapshotPath(Volume & "\")
			Assert.NotEqual(Volume & "\", Snapshot)
			Assert.Equal("on the volume", File.ReadAllText(Snapshot & "Data\a.txt"))
		Finally
			Vss.Dispose()
			Directory.Delete(Volume, True)
		End Try
	End Sub

	<Fact>
	Public Sub VssService_InvalidVolumePath_ReturnsThePathGiven()
		Dim Vss As SPIVssSvc.SPIVss = NewVss()
		Try
			Assert.Equal("D:", Vss.GetLatestSnapshotPath("D:"))
			Assert.Equal("DE\", Vss.ForceNewSnapshot("DE\"))
		Finally
			Vss.Dispose()
		End Try
	End Sub

	''' <summary>
	''' As WCF does, on a thread of its own: SPIVss names the thread that creates it (once only).
	''' </summary>
	Private Shared Function NewVss() As SPIVssSvc.SPIVss
		If Not IsSPICommonInitialized Then cSPI = New SPICommon("EvriNor", SPICommon.ProductIds.SPIEvriNor, "", "", False, SPICommon.AgentPgmIDs.EvriNor)
		Dim Vss As SPIVssSvc.SPIVss = Nothing
		Dim Creator As New Threading.Thread(Sub() Vss = New SPIVssSvc.SPIVss)
		Creator.Start()
		Creator.Join()
		Return Vss
	End Function

	<Fact>
	Public Sub ServiceUpdate_StopsTheAgentCopiesTheUpdateAndStartsItAgain()
		Dim Work As String = Path.Combine(Path.GetTempPath(), "spiupdate_" & Guid.NewGuid().ToString("N"))
		Dim Upd As String = Path.Combine(Work, "upd")
		Dim Dst As String = Path.Combine(Work, "dst")
		Directory.CreateDirectory(Path.Combine(Upd, "lang"))
		Directory.CreateDirectory(Dst)
		File.WriteAllText(Path.Combine(Upd, "a.dll"), "new")
		File.WriteAllText(Path.Combine(Upd, "lang", "b.dll"), "new in a new folder")
		File.WriteAllText(Path.Combine(Upd, "same.dll"), "update")
		File.WriteAllText(Path.Combine(Dst, "a.dll"), "old")
		File.WriteAllText(Path.Combine(Dst, "same.dll"), "installed")
		File.WriteAllText(Path.Combine(Dst, "keep.cfg"), "kept")
		' Same relative path and write time: the update skips the file.
		File.SetLastWriteTimeUtc(Path.Combine(Upd, "same.dll"), New Date(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc))
		File.SetLastWriteTimeUtc(Path.Combine(Dst, "same.dll"), New Date(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc))
		Try
			' The agent service runs here, beside the programs, and is stopped for the copy and started again; the
			' other services that /N"spiagent6" names are not registered here and are skipped.
			Using Agent As New RegisteredService(SchedulerFixture.Bin, "SPIAgent6", "SPIAgentService.exe")
				Dim Port As Integer = SchedulerFixture.FreePort()
				Agent.Run(Port)
				Dim Pid As Integer = Agent.Pid()
				Assert.NotEqual(0, Pid)
				Dim Start As New ProcessStartInfo("mono", String.Format("""{0}"" /U""{1}"" /D""{2}"" /N""spiagent6""", Path.Combine(SchedulerFixture.Bin, "SPIServiceUpdate.exe"), Upd, Dst)) With {.UseShellExecute = False}
				Start.EnvironmentVariables("SPI_AGENT_PORT") = CStr(Port)
				Assert.True(Process.Start(Start).WaitForExit(60000))
				Assert.True(RegisteredService.Ended(Pid))
				Assert.False(RegisteredService.Ended(Agent.Pid()))
			End Using
			Assert.Equal("new", File.ReadAllText(Path.Combine(Dst, "a.dll")))
			Assert.Equal("new in a new folder", File.ReadAllText(Path.Combine(Dst, "lang", "b.dll")))
			Assert.Equal("installed", File.ReadAllText(Path.Combine(Dst, "same.dll")))
			Assert.Equal("kept", File.ReadAllText(Path.Combine(Dst, "keep.cfg")))
		Finally
			Directory.Delete(Work, True)
		End Try
	End Sub

	<Fact>
	Public Sub ServiceUpdate_RelativeUpdatePath_CopiesIntoTheDestination()
		Dim Work As String = Path.Combine(Path.GetTempPath(), "spiupdate_" & Guid.NewGuid().ToString("N"))
		Directory.CreateDirectory(Path.Combine(Work, "upd", "lang"))
		Directory.CreateDirectory(Path.Combine(Work, "dst"))
		File.WriteAllText(Path.Combine(Work, "upd", "lang", "b.dll"), "new")
		Try
			' No /N: no service is stopped; the update folder is given relative to the working folder.
			Dim Start As New ProcessStartInfo("mono", String.Format("""{0}"" /U""upd"" /D""{1}""", Path.Combine(SchedulerFixture.Bin, "SPIServiceUpdate.exe"), Path.Combine(Work, "dst"))) With {.UseShellExecute = False, .WorkingDirectory = Work}
			Assert.True(Process.Start(Start).WaitForExit(60000))
			Assert.Equal("new", File.ReadAllText(Path.Combine(Work, "dst", "lang", "b.dll")))
		Finally
			Directory.Delete(Work, True)
		End Try
	End Sub
End Class
