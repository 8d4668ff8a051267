' Keeps one shared table of VSS snapshots and hands their paths to WCF callers, creating each
' snapshot through a library assembly chosen for the operating system and loaded at run time.
' GetLatestSnapshotPath reuses the newest snapshot of a volume or falls through to
' ForceNewSnapshot, and SnapshotInUse extends a snapshot's life. A one-minute timer releases
' snapshots untouched for ten minutes. Every path that reads or changes m_Snapshots holds
' m_LockSnapshotList while doing so. When no snapshot can be had, the caller gets its own volume
' path back and can work on the live volume.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Timers
Imports System.ServiceModel

Imports TaskResultCode = SPICommonLib.SPICommon.TaskResultCode
Imports LogMsgTypes = SPICommonLib.SPILog.MsgTypes


''' <summary>
''' One SPIVss instance serves every client, so a snapshot created for one caller is reused by
''' others and outlives the call that made it.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)> _
Public Class SPIVss
    Implements ISPIVss
    Implements IDisposable
    Const ModuleName As String = "SPIVss"
    ''' <summary>
    ''' RelSnapshot takes no argument, so a snapshot is released through the same library object
    ''' that created it; each entry therefore keeps its own instance.
    ''' </summary>
    Private Class SnapshotInfo
        ''' <summary>
        ''' Also the key of this entry in m_Snapshots.
        ''' </summary>
        Public SnapshotPath As String
        ''' <summary>
        ''' Upper-cased path the snapshot was taken of; GetLatestSnapshotPath matches on it.
        ''' </summary>
        Public NativeVolumePath As String
        ''' <summary>
        ''' UTC time after which the purge timer releases the snapshot; each reuse or SnapshotInUse
        ''' call resets it to now plus 10 minutes.
        ''' </summary>
        Public ExpireDate As DateTime
        ''' <summary>
        ''' UTC creation time, used to pick the newest snapshot when a volume has several.
        ''' </summary>
        Public SnapshotStartDate As DateTime
        Public VSSFunctions As SPIVssLibInterface.ISPIVssLib
    End Class
    ''' <summary>
    ''' Stays Nothing on an unsupported OS or when loading fails; both path-returning calls then
    ''' return the volume path untouched.
    ''' </summary>
    Private m_VssLibAssembly As Assembly
    ''' <summary>
    ''' Ticks every 60,000 ms once the constructor enables it, so an idle snapshot lives between 10
    ''' and about 11 minutes after its last use.
    ''' </summary>
    Private WithEvents m_PurgeTimer As New Timers.Timer(60 * 1000)
    ''' <summary>
    ''' Keyed by snapshot path; several entries may share one NativeVolumePath.
    ''' </summary>
    Private m_Snapshots As New Dictionary(Of String, SnapshotInfo)
    ''' <summary>
    ''' Separates WCF calls from timer ticks, which run on other threads; a Mutex must be released
    ''' by the thread that took it, so each method takes and releases it within itself.
    ''' </summary>
    Private m_LockSnapshotList As New Mutex(False)

    ''' <summary>
    ''' Returns the newest recorded snapshot of VolumeName, or creates one if none exists; on any
    ''' failure VolumeName comes back as given.
    ''' </summary>
    Public Function GetLatestSnapshotPath(ByVal VolumeName As String) As String _
        Implements ISPIVss.GetLatestSnapshotPath
        Dim iStackCnt As Integer
        Dim ReturnPath As String
        ReturnPath = VolumeName
        Try
            iStackCnt = SPIMsgManager.cSPI.SPI_RoutinePush("SPIVss.GetLatestSnapshotPath", TraceLevel.Verbose)
            If m_VssLibAssembly Is Nothing Then Return ReturnPath
            ' Accepts a drive root such as "C:\" or a longer path ending in "\" such as
            ' "C:\MOUNT\"; "C:" fails this test and "AB\" fails the next.
            If Len(VolumeName) < 3 OrElse Not VolumeName.EndsWith("\") Then
                Throw New ApplicationException("Volume Path syntax is invalid. ")
            End If
            If Len(VolumeName) = 3 AndAlso Not VolumeName.EndsWith(":\") Then
                Throw New ApplicationException("Volume Path syntax is invalid. ")
            End If
            ' Stored paths are upper-case, so "c:\" must become "C:\" to match.
            VolumeName = VolumeName.ToUpper
            Dim snap As SnapshotInfo = Nothing
            m_LockSnapshotList.WaitOne()
            Dim sn As KeyValuePair(Of String, SnapshotInfo)
            ' ForceNewSnapshot adds a new entry on every success, so a volume can hold several;
            ' the latest SnapshotStartDate wins.
            For Each sn In m_Snapshots
                If sn.Value.NativeVolumePath = VolumeName Then
                    If snap Is Nothing OrElse sn.Value.SnapshotStartDate > snap.SnapshotStartDate Then
                        snap = sn.Value
                    End If
                End If
            Next
            If Not snap Is Nothing Then
                ReturnPath = snap.SnapshotPath
                snap.ExpireDate = Date.UtcNow.AddMinutes(10)
                m_LockSnapshotList.ReleaseMutex()
            Else
                ' Released before ForceNewSnapshot, which takes the mutex itself and holds it
                ' through its retries.
                m_LockSnapshotList.ReleaseMutex()
                ReturnPath = ForceNewSnapshot(VolumeName)
            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.cSPILog.DumpWrapTrace(False)
        Finally
            If cSPI.cSPILog.LogIsActive Then
                ' A result equal to the input means no snapshot was obtained.
                If VolumeName = ReturnPath Then
                    cSPI.cSPILog.InsertMsg(String.Format("Failed to get snapshot for Volume={0}", VolumeName), True)
                Else
                    cSPI.cSPILog.InsertMsg(String.Format("Snapshot path for Volume={0}, Path={1}", VolumeName, ReturnPath), True)
                End If
            End If
            cSPI.SPI_RoutinePop(iStackCnt)
        End Try
        Return ReturnPath
    End Function

    ''' <summary>
    ''' Tries to create a fresh snapshot of VolumeName and records it, returning its path or
    ''' VolumeName unchanged on failure. The mutex is held for the whole attempt, up to the 3-minute
    ''' retry window, so lookups and purges wait meanwhile.
    ''' </summary>
    Public Function ForceNewSnapshot(ByVal VolumeName As String) As String _
        Implements ISPIVss.ForceNewSnapshot
        Dim iStackCnt As Integer
        Dim ReturnPath As String
        ReturnPath = VolumeName
        Try
            iStackCnt = SPIMsgManager.cSPI.SPI_RoutinePush("SPIVss.ForceNewSnapshot", TraceLevel.Verbose)
            m_LockSnapshotList.WaitOne()
            ' The Finally below still releases the mutex taken just above.
            If m_VssLibAssembly Is Nothing Then Return ReturnPath
            If Len(VolumeName) < 3 OrElse Not VolumeName.EndsWith("\") Then
                Throw New ApplicationException("Volume Path syntax is invalid. ")
            End If
            If Len(VolumeName) = 3 AndAlso Not VolumeName.EndsWith(":\") Then
                Throw New ApplicationException("Volume Path syntax is invalid. ")
            End If

            Dim snap As New SnapshotInfo
            Dim EndWait As Date = Date.UtcNow.AddMinutes(3)
            With snap
                Do
                    .NativeVolumePath = VolumeName.ToUpper
                    ' A new library object is created for every attempt; only the one behind a
                    ' successful snapshot is kept.
                    .VSSFunctions = CType(m_VssLibAssembly.CreateInstance("SPIVssLib.SPIVssFunctions"), SPIVssLibInterface.ISPIVssLib)
                    .VSSFunctions.Initialize(cSPI)
                    Dim VssExcp As SPICommonLib.SPIException = Nothing
                    ' DoSnapShot returns the path and reports problems through VssExcp.
                    .SnapshotPath = .VSSFunctions.DoSnapShot(.NativeVolumePath, VssExcp)
                    ' Warning or worse ends the attempt with no path; Error or worse is also
                    ' logged first.
                    If Not VssExcp Is Nothing AndAlso VssExcp.EventSeverity > SPICommonLib.SPIException.Severities.Information Then
                        If VssExcp.EventSeverity >= SPICommonLib.SPIException.Severities.Error Then
                            cSPI.cSPILog.InsertMsg("Error creating snapshot. " & vbNewLine & SPICommonLib.SPIException.SPI_ExceptionMessage(VssExcp), True)
                        End If
                        If VssExcp.EventSeverity >= SPICommonLib.SPIException.Severities.Warning Then
                            .SnapshotPath = ""
                            Exit Do
                        End If
                    End If
                    ' Success means a non-empty path that differs from the volume path itself.
                    If Len(.SnapshotPath) > 0 AndAlso .SnapshotPath <> .NativeVolumePath Then
                        Exit Do
                    End If
                    ' Only a snapshot set already in progress is retried: wait 15 s and try again
                    ' until EndWait, which allows roughly a dozen tries in 3 minutes, fewer when
                    ' DoSnapShot is slow. Any other outcome gives up.
                    If Not VssExcp Is Nothing AndAlso VssExcp.Message.Contains("VSS_E_SNAPSHOT_SET_IN_PROGRESS") Then
                        cSPI.SPI_Sleep(15 * 1000)
                    Else
                        .SnapshotPath = ""
                        Exit Do
                    End If
                Loop While Date.UtcNow < EndWait
            End With

            If Len(snap.SnapshotPath) > 0 AndAlso snap.SnapshotPath <> snap.NativeVolumePath Then
                With snap
                    ' The lifetime starts only once the snapshot exists, so the first user gets
                    ' the full 10 minutes.
                    .SnapshotStartDate = Date.UtcNow
                    .ExpireDate = Date.UtcNow.AddMinutes(10)

                    ' A snapshot path already in the table makes Add throw; the Catch logs it and
                    ' VolumeName is returned.
                    m_Snapshots.Add(.SnapshotPath, snap)
                    ReturnPath = .SnapshotPath
                End With

            End If
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.cSPILog.DumpWrapTrace(False)
        Finally
            m_LockSnapshotList.ReleaseMutex()
            If cSPI.cSPILog.LogIsActive Then
                If VolumeName = ReturnPath Then
                    cSPI.cSPILog.InsertMsg(String.Format("Failed to get snapshot for Volume={0}", VolumeName), True)
                Else
                    cSPI.cSPILog.InsertMsg(String.Format("Snapshot forced for Volume={0}, Path={1}", VolumeName, ReturnPath), True)
                End If
            End If
            cSPI.SPI_RoutinePop(iStackCnt)
        End Try
        Return ReturnPath
    End Function


    ''' <summary>
    ''' One-way call that extends the life of a snapshot a client is still reading; an unknown path
    ''' is only logged, since a one-way caller gets no reply.
    ''' </summary>
    Public Sub SnapshotInUse(ByVal SnapshotPath As String) _
        Implements ISPIVss.SnapshotInUse
        Dim iStackCnt As Integer
        Try
            iStackCnt = SPIMsgManager.cSPI.SPI_RoutinePush("SPIVssSnapshotInUse.", TraceLevel.Verbose)
            m_LockSnapshotList.WaitOne()
            Dim snap As SnapshotInfo = Nothing
            If Not m_Snapshots.TryGetValue(SnapshotPath, snap) Then
                Throw New ApplicationException("Snapshot not found for " & SnapshotPath)
            End If
            snap.ExpireDate = Date.UtcNow.AddMinutes(10)
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.cSPILog.DumpWrapTrace(False)
        Finally
            m_LockSnapshotList.ReleaseMutex()
            cSPI.SPI_RoutinePop(iStackCnt)
        End Try
    End Sub


    ''' <summary>
    ''' Picks the VSS library build from OS version and bitness and loads it. For example, 64-bit
    ''' Vista loads "SPIVssLib_2003x64", 32-bit XP "SPIVssLib_XP", and a 64-bit workstation on the
    ''' 2003 branch "SPIVssLib_XPx64".
    ''' </summary>
    Public Sub New()
        Dim iStackCnt As Integer
        Try
            Thread.CurrentThread.Name = "SPIVSS WCF"
            iStackCnt = cSPI.SPI_RoutinePush("SPIVss.New", TraceLevel.Verbose)
            ' Load the VSS functions assembly.
            Dim strAssemblySuffix As String = ""
            If cSPI.SPI_IsVista Then
                cSPI.cSPILog.InsertMsg("SPI_IsVista=True", True, True)
                strAssemblySuffix = "2003"
            ElseIf cSPI.SPI_IsWin2003 Then
                Dim IsWorkstation As Boolean = cSPI.IsWorkstation
                cSPI.cSPILog.InsertMsg("SPI_IsWin2003=True, IsWorkstation=" & IsWorkstation, True, True)
                If cSPI.Is_x64Mode AndAlso IsWorkstation Then
                    strAssemblySuffix = "XP"
                Else
                    strAssemblySuffix = "2003"
                End If
            ElseIf cSPI.SPI_IsWinXP Then
                cSPI.cSPILog.InsertMsg("SPI_IsWinXP=True", True, True)
                strAssemblySuffix = "XP"
            Else
                cSPI.cSPILog.InsertMsg("Unsupported operating system. VSS support suppressed. ", True, True)
                ' Leaves m_VssLibAssembly Nothing and the timer off; the Finally still pops the
                ' trace.
                Exit Sub
            End If
            If cSPI.Is_x64Mode Then strAssemblySuffix &= "x64"
            cSPI.cSPILog.InsertMsg("Loading SPIVssLib_" & strAssemblySuffix, True, True)

            ' If loading throws, the Catch logs it and the timer stays off, giving the same
            ' pass-through behaviour as an unsupported OS.
            m_VssLibAssembly = System.Reflection.Assembly.Load(New System.Reflection.AssemblyName("SPIVssLib_" & strAssemblySuffix & ", Version=6.0.4.0, Culture=neutral, PublicKeyToken=1628949f085560bc"))
            m_PurgeTimer.AutoReset = True
            m_PurgeTimer.Enabled = True

        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.cSPILog.DumpWrapTrace(False)
        Finally
            cSPI.SPI_RoutinePop(iStackCnt)
        End Try
    End Sub

    ''' <summary>
    ''' Releases and removes each snapshot whose ExpireDate has passed, or every one when PurgeAll
    ''' is True.
    ''' </summary>
    Private Sub DeleteObsoleteSnapshots(Optional ByVal PurgeAll As Boolean = False)
        Dim iStackCnt As Integer
        Try
            iStackCnt = cSPI.SPI_RoutinePush("SPIVss.DeleteObsoleteSnapshots", TraceLevel.Normal)
            m_LockSnapshotList.WaitOne()
            ' Walks indexes from the end instead of using For Each, since removing from a
            ' Dictionary while For Each enumerates it throws.
            For i As Integer = m_Snapshots.Count - 1 To 0 Step -1
                Dim sn As KeyValuePair(Of String, SnapshotInfo) = m_Snapshots.ElementAt(i)
                If sn.Value.ExpireDate < Date.UtcNow OrElse PurgeAll Then
                    cSPI.cSPILog.InsertMsg(String.Format("Releasing snapshot '{0}' for native path '{1}'. ", sn.Value.SnapshotPath, sn.Value.NativeVolumePath), True)
                    ' Released before removal; if RelSnapshot throws, the entry stays and the
                    ' lower indexes wait for the next tick.
                    sn.Value.VSSFunctions.RelSnapshot()
                    m_Snapshots.Remove(sn.Key)
                End If
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex)
            cSPI.cSPILog.DumpWrapTrace(False)
        Finally
            m_LockSnapshotList.ReleaseMutex()
            cSPI.SPI_RoutinePop(iStackCnt)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread each minute; the mutex keeps it apart from service calls.
    ''' </summary>
    Private Sub m_PurgeTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_PurgeTimer.Elapsed
        DeleteObsoleteSnapshots()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is done once disposed or when cSPI is not initialized, since every step logs
        ' through it; the flag is set either way, so cleanup runs at most once.
        If Not Me.disposedValue AndAlso IsSPICommonInitialized Then
            Dim iStackCnt As Integer
            Try
                iStackCnt = cSPI.SPI_RoutinePush("SPIVss.Dispose", TraceLevel.Verbose)
                ' The timer is stopped first so no new tick starts during the final purge, which
                ' then releases every remaining snapshot.
                If Not m_PurgeTimer Is Nothing Then
                    m_PurgeTimer.Enabled = False
                    m_PurgeTimer.Dispose()
                    m_PurgeTimer = Nothing
                End If
                DeleteObsoleteSnapshots(True)
            Catch ex As Exception
                SPI_AssertErrAttach(ex)
            Finally
                cSPI.SPI_RoutinePop(iStackCnt)
            End Try
        End If
        Me.disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
