' Holds one queued sync request for a single item: its timings, retry counters, throughput totals
' and an ActionPaths array with one entry per storage path. The PrimaryFileName setter keeps the
' FolderScan bit of Flags and every ActionPath.FileName in step with the name, so it needs
' ActionPaths to exist; the constructor allocates them, and Dispose sets the array to Nothing.
' Clone builds a fresh request for requeueing or retry: it resets the counters, chooses each
' path's starting result, and copies each path's security descriptor into a new buffer so that the
' original and the copy can each be disposed. FullPath builds a path from a root, Subfolder and a
' file name, and returns empty text once the request is disposed. The nested enums define the flag
' and result codes stored in the fields.
Imports SPICommonLib
Imports SPIAgentSetLib
Imports SyncAsyncMsgsLib
Imports Rebex.Net
Imports System.IO
Imports System.Threading
Imports Rebex.IO.FileSystem
Imports System.Text

''' <summary>
''' One sync task for one item across several storage paths. ActionPaths holds one entry per
''' path. Clone and Dispose go through the shared SPIMsgManager.cSPI, and each
''' SecurityDescriptor buffer is owned by the request holding it and freed by its Dispose.
''' </summary>
Public Class FileTaskRequest : Implements IDisposable

   ''' <summary>
   ''' Binds kernel32 RtlMoveMemory to copy Length raw bytes from one unmanaged address to another.
   ''' Clone uses it to duplicate security descriptor bytes into a freshly allocated buffer.
   ''' </summary>
   Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal lpDest As IntPtr, ByVal lpSource As IntPtr, ByVal Length As Integer)

   Public WhenToProcess As DateTime
   Public EventTime As DateTime
   Public JrnlItemNumber As Integer
   Public FileAction As SyncAsyncMsgs.ActionRequests
   Public IsFolder As Boolean
   Public Subfolder As String
   Public ActionPaths() As ActionPath
   ''' <summary>
   ''' Index into ActionPaths. The constructor starts it at -1, which is outside every valid array
   ''' index.
   ''' </summary>
   Public SourcePathIdx As Integer
   Public FileRetriesAllowed As Integer
   Public FileRetryDelay As Integer
   Public FileRetriesAttempted As Integer
   Public OpenRetriesAllowed As Integer
   Public OpenRetriesAttempted As Integer
   Public OpenRetryDelay As Integer
   ''' <summary>
   ''' Request-level exception. Clone does not carry it over, Dispose clears it, and ToString prints
   ''' it only when it is set.
   ''' </summary>
   Public ex As SPIException
   Public JrnlStartTime As DateTime
   Public TaskQueueTime As DateTime
   Public TaskStartTime As DateTime
   Public TaskFinishTime As DateTime
   Public Flags As RequestFlags
   Public AgentCompressLevel As Integer
   ''' <summary>
   ''' Clone recomputes this flag instead of copying it. It is True only when some copied path is
   ''' FTP and starts out Busy.
   ''' </summary>
   Public HasFtpActionPath As Boolean
   Public ThreadPriority As ThreadPriority
   Public MaxNetLoad As Integer
   Public PeakBandwidth As Integer
   Public MaxDataBlocksize As Integer

   ''' <summary>
   ''' Throughput totals. Clone starts them at zero in the copy, so each retry counts only its own
   ''' traffic.
   ''' </summary>
   Public BlocksTransmitted As Integer
   Public BytesTransmitted As Long
   Public BytesCopied As Long
   Public TransmissionTime As Double

   Private _PrimaryFileName As String
   ''' <summary>
   ''' Setting the name also fixes the FolderScan bit. "." or any name ending in "*" sets it (for
   ''' example "*" or "log*"), and any other name such as "a.txt" clears it. The value must not be
   ''' Nothing, because EndsWith is called on it. ActionPaths must also exist, so assigning this
   ''' after Dispose fails.
   ''' </summary>
   Public Property PrimaryFileName() As String
      Get
         Return _PrimaryFileName
      End Get
      Set
         _PrimaryFileName = Value
         If _PrimaryFileName = "." OrElse _PrimaryFileName.EndsWith("*") Then
            Flags = Flags Or RequestFlags.FolderScan
         Else
            Flags = Flags And Not RequestFlags.FolderScan
         End If

         ' propigate the name into the action paths
         For Each ap As ActionPath In ActionPaths
            ap.FileName = _PrimaryFileName
         Next
      End Set
   End Property

   ' FileActionsTable info
   Public IdxRel As Integer
   Public NodeItemId As String
   Public FileId As Integer
   Public RuleNum As Integer
   Public FileActnFlags As FileActionsFlags
   Public ChangeEvent As SPIAgentItem.MonitorChangeEvents
   Public MonReason As SPIAgentItem.USN_ReasonCodes
   Public RetryReason As SPICommon.EventCategory
   Public TriggerPathIdx As Integer
   Public MonFileId As Long
   Public QID As Guid
   ''' <summary>The FileTask that works on the request (0 while it is queued).</summary>
   Public TaskId As Integer
   Public InQueueTable As Boolean


   ''' <summary>
   ''' Reads the bit that the PrimaryFileName setter maintains. Flags can also be changed directly,
   ''' so the two can disagree if someone writes Flags after setting the name.
   ''' </summary>
   Public ReadOnly Property IsFolderScan() As Boolean
      Get
         Return ((Flags And RequestFlags.FolderScan) <> 0)
      End Get
   End Property

   Public ReadOnly Property WhenCreated() As Date
      Get
         Return m_WhenCreated
      End Get
   End Property
   Private m_WhenCreated As Date

   ''' <summary>
   ''' Every new request overwrites the shared SPIMsgManager.cSPI. Clone and Dispose on any request
   ''' therefore use the SPICommon passed to the most recently constructed one. With NumPaths = 0
   ''' the array becomes empty and no ActionPath is created.
   ''' </summary>
   Public Sub New(ByVal clsSPI As SPICommon, ByVal NumPaths As Integer)
      SPIMsgManager.cSPI = clsSPI
      m_WhenCreated = Date.UtcNow
      SourcePathIdx = -1
      TriggerPathIdx = -1
      ReDim ActionPaths(NumPaths - 1)
      ' All five timestamps start at the same fixed tick value rather than the DateTime default.
      ' Clone copies these values across unchanged.
      JrnlStartTime = New DateTime(599266080000000000)
      TaskStartTime = New DateTime(599266080000000000)
      TaskFinishTime = New DateTime(599266080000000000)
      TaskQueueTime = New DateTime(599266080000000000)
      EventTime = New DateTime(599266080000000000)
      For i As Integer = 0 To UBound(ActionPaths)
         ActionPaths(i) = New ActionPath
      Next
   End Sub

   ''' <summary>
   ''' Builds a multi-line diagnostic dump: request fields grouped into lines, then the exception if
   ''' any, then each ActionPath's own dump. It still works after Dispose because it checks
   ''' ActionPaths for Nothing and reports the disposed flag.
   ''' </summary>
   Public Overrides Function ToString() As String
      Dim sbText As New StringBuilder(1024)
      With sbText
         .Append("FileTaskRequest ")
         .Append("FileAction=")
         .Append(FileAction.ToString)
         .Append(", IdxRel=")
         .Append(IdxRel.ToString)
         .Append(", Subfolder=")
         .Append(Subfolder)
         .Append(", PrimaryFileName=")
         .Append(PrimaryFileName)
         .Append(vbCrLf)
         .Append("IsFolder=")
         .Append(IsFolder.ToString)
         .Append(", NodeItemId=")
         .Append(NodeItemId)
         .Append(", AgentCompressLevel=")
         .Append(AgentCompressLevel.ToString)
         .Append(", HasFtpActionPath=")
         .Append(HasFtpActionPath.ToString)
         .Append(", JrnlItemNumber=")
         .Append(JrnlItemNumber.ToString)
         .Append(vbCrLf)
         .Append("ChangeEvent=")
         .Append(ChangeEvent.ToString)
         .Append(", MonReason=")
         .Append(MonReason.ToString)
         .Append(", TriggerPathIdx=")
         .Append(TriggerPathIdx)
         .Append(", QID=")
         .Append(QID.ToString)
         .Append(", InQueueTable=")
         .Append(InQueueTable.ToString)
         .AppendFormat(", RetryReason={0}", RetryReason.ToString)
         .Append(vbCrLf)
         .Append("FileRetriesAllowed=")
         .Append(FileRetriesAllowed.ToString)
         .Append(", FileRetriesAttempted=")
         .Append(FileRetriesAttempted.ToString)
         .Append(", FileRetryDelay=")
         .Append(FileRetryDelay.ToString)
         .Append(", OpenRetriesAllowed=")
         .Append(OpenRetriesAllowed.ToString)
         .Append(", OpenRetriesAttempted=")
         .Append(OpenRetriesAttempted.ToString)
         .Append(", OpenRetryDelay=")
         .Append(OpenRetryDelay.ToString)
         .Append(vbCrLf)
         .Append("WhenToProcess=")
         .Append(WhenToProcess.ToString)
         .Append(", EventTime=")
         .Append(EventTime.ToString)
         .Append(", WhenCreated=")
         .Append(WhenCreated.ToString)
         .Append(", JrnlStartTime=")
         .Append(JrnlStartTime.ToString)
         .Append(", TaskQueueTime=")
         .Append(TaskQueueTime.ToString)
         .Append(", TaskStartTime=")
         .Append(TaskStartTime.ToString)
         .Append(", TaskFinishTime=")
         .Append(TaskFinishTime.ToString)
         .Append(vbCrLf)
         .Append("RuleNum=")
         .Append(RuleNum.ToString)
         .Append(", SourcePathIdx=")
         .Append(SourcePathIdx.ToString)
         .Append(", FileId=")
         .Append(FileId.ToString)
         .Append(", FileActnFlags=")
         .Append(FileActnFlags.ToString)
         .Append(", Flags=")
         .Append(Flags.ToString)
         .Append(", MonFileId=")
         .Append(MonFileId.ToString)
         .Append(vbCrLf)
         .Append("MaxNetLoad=")
         .Append(MaxNetLoad.ToString)
         .Append(", MaxDataBlocksize=")
         .Append(MaxDataBlocksize.ToString)
         .Append(", PeakBandwidth=")
         .Append(PeakBandwidth.ToString)
         .Append(", ThreadPriority=")
         .Append(ThreadPriority.ToString)
         .Append(vbCrLf)
         .Append("BlocksTransmitted=")
         .Append(BlocksTransmitted.ToString)
         .Append(", BytesTransmitted=")
         .Append(BytesTransmitted.ToString)
         .Append(", BytesCopied=")
         .Append(BytesCopied.ToString)
         .Append(", TransmissionTime=")
         .Append(TransmissionTime.ToString)
         .Append(vbCrLf)
         .AppendFormat("Disposed={0}", disposed.ToString)
         .Append(vbCrLf)
         If ex IsNot Nothing Then
            .Append(vbCrLf)
            .Append("ex=")
            .Append(ex.ToString)
            .Append(vbCrLf)
         End If
         If ActionPaths IsNot Nothing Then
            For Each ap As ActionPath In ActionPaths
               .Append(vbCrLf)
               .Append(ap.ToString)
            Next
         End If
         .Append(vbCrLf)
      End With
      Return sbText.ToString
   End Function

   ''' <summary>
   ''' Returns a new request for the same item. Identity, rule, retry and timing fields are copied.
   ''' Statistics, the exception and FileLockHeld are reset. Each path's starting ActionResult is
   ''' chosen from ForRetry and KeepActionResults. Per-path counters restart at zero, and security
   ''' descriptors are copied into new buffers.
   ''' </summary>
   Public Function Clone(Optional ByVal ForRetry As Boolean = False, Optional ByVal KeepActionResults As Boolean = False) As FileTaskRequest

      Dim FTR As New FileTaskRequest(SPIMsgManager.cSPI, ActionPaths.Length)
      Dim i As Integer, j As Integer

      With FTR

         ReDim .ActionPaths(UBound(ActionPaths))
         For i = 0 To UBound(.ActionPaths)
            .ActionPaths(i) = New ActionPath
         Next

         .AgentCompressLevel = AgentCompressLevel
         .BlocksTransmitted = 0
         .BytesCopied = 0
         .BytesTransmitted = 0
         .ChangeEvent = ChangeEvent
         .MonReason = MonReason
         .EventTime = EventTime
         .ex = Nothing
         .FileAction = FileAction
         .FileActnFlags = FileActnFlags
         .FileId = FileId
         .FileRetriesAllowed = FileRetriesAllowed
         .FileRetriesAttempted = FileRetriesAttempted
         .FileRetryDelay = FileRetryDelay
         ' Copies every flag bit except FileLockHeld. For example, &H120 (FolderScan Or
         ' FileLockHeld) becomes &H20 in the copy.
         .Flags = Flags And Not RequestFlags.FileLockHeld
         .HasFtpActionPath = False
         .IdxRel = IdxRel
         .InQueueTable = False
         .IsFolder = IsFolder
         .JrnlItemNumber = JrnlItemNumber
         .JrnlStartTime = JrnlStartTime
         .MaxDataBlocksize = MaxDataBlocksize
         .MaxNetLoad = MaxNetLoad
         .MonFileId = MonFileId
         .MonReason = MonReason
         .NodeItemId = NodeItemId
         .OpenRetriesAllowed = OpenRetriesAllowed
         .OpenRetriesAttempted = OpenRetriesAttempted
         .OpenRetryDelay = OpenRetryDelay
         .PeakBandwidth = PeakBandwidth
         ' Goes through the property setter, so FolderScan is recomputed from the same name and
         ' every new ActionPath gets this FileName. The per-path FileName copied later in the loop
         ' then replaces it.
         .PrimaryFileName = PrimaryFileName
         .QID = QID
         .InQueueTable = InQueueTable
         .RuleNum = RuleNum
         .SourcePathIdx = SourcePathIdx
         .Subfolder = Subfolder
         .TaskFinishTime = TaskFinishTime
         .TaskQueueTime = TaskQueueTime
         .TaskStartTime = TaskStartTime
         .ThreadPriority = ThreadPriority
         .TransmissionTime = 0
         .TriggerPathIdx = TriggerPathIdx
         .ThreadPriority = ThreadPriority
         .WhenToProcess = WhenToProcess

         For j = 0 To UBound(.ActionPaths)
            With .ActionPaths(j)
               ' With ForRetry, any path that needs a retry or an open retry, and the source path,
               ' restarts as Busy. Other paths keep their result if KeepActionResults is set, and
               ' otherwise go back to NoAction. Example: results [Success, NeedsRetry] become
               ' [NoAction, Busy], or [Success, Busy] when results are kept.
               If ForRetry Then
                  If ActionPaths(j).ActionResult = FileTaskRequest.ActionResults.NeedsRetry OrElse
                        ActionPaths(j).ActionResult = FileTaskRequest.ActionResults.NeedsOpenRetry OrElse
                        ActionPaths(j).IsSourcePath Then
                     .ActionResult = ActionResults.Busy
                     .ResultEx = Nothing
                  Else
                     If KeepActionResults Then
                        .ActionResult = ActionPaths(j).ActionResult
                        .ResultEx = Nothing
                     Else
                        .ActionResult = ActionResults.NoAction
                        .ResultEx = Nothing
                     End If
                  End If
               Else
                  ' Without ForRetry no path is forced to Busy. Each path either keeps its old
                  ' result or restarts at NoAction, and ResultEx is always cleared.
                  If KeepActionResults Then
                     .ActionResult = ActionPaths(j).ActionResult
                     .ResultEx = Nothing
                  Else
                     .ActionResult = ActionResults.NoAction
                     .ResultEx = Nothing
                  End If
               End If

               .AgentIdx = ActionPaths(j).AgentIdx
               .AgentTimeDiff = ActionPaths(j).AgentTimeDiff
               .ArchAttrFileName = ActionPaths(j).ArchAttrFileName
               .ArchiveVersion = ActionPaths(j).ArchiveVersion
               .ArchiveVersionPrior = ActionPaths(j).ArchiveVersionPrior
               ' Per-path counters restart at zero. The copy reports only what its own run
               ' transfers, not the totals of the attempt it came from.
               .BlocksCopied = 0
               .BytesCopied = 0
               .BytesDeleted = 0
               .BytesFromLocal = 0
               .CopySecurityFlags = ActionPaths(j).CopySecurityFlags
               .DataBlocks = 0
               .DataBytes = 0
               .DeltaBytes = 0
               .DeltaReSyncs = 0
               .DestinationTypeFlag = ActionPaths(j).DestinationTypeFlag
               .FileHistFlags = ActionPaths(j).FileHistFlags
               .FileName = ActionPaths(j).FileName
               .Flags = ActionPaths(j).Flags
               .FRN = ActionPaths(j).FRN
               .FtpProperties = ActionPaths(j).FtpProperties
               .IdxDirRec = ActionPaths(j).IdxDirRec
               ' Set to the array position rather than copied, so IdxPath always matches the
               ' path's index in the clone.
               .IdxPath = j
               .IsFTP = ActionPaths(j).IsFTP
               .IsSourcePath = ActionPaths(j).IsSourcePath
               ' A rename target survives only when results are kept. Otherwise the copy starts
               ' with an empty NewFileName.
               If KeepActionResults Then .NewFileName = ActionPaths(j).NewFileName Else .NewFileName = ""
               .OpenFlags = ActionPaths(j).OpenFlags
               .RootIndex = ActionPaths(j).RootIndex
               .RootPath = ActionPaths(j).RootPath
               ' The copy gets its own buffer of SuperOpenParams.LenSecurity bytes from cSPI,
               ' filled from the source buffer. Disposing either request therefore frees only its
               ' own memory. This relies on LenSecurity being the size of the source descriptor.
               .SecurityDescriptor = IntPtr.Zero
               If ActionPaths(j).SecurityDescriptor <> IntPtr.Zero Then
                  .SecurityDescriptor = SPIMsgManager.cSPI.SPI_MemoryAllocate(ActionPaths(j).SuperOpenParams.LenSecurity)
                  CopyMemory(.SecurityDescriptor, ActionPaths(j).SecurityDescriptor, ActionPaths(j).SuperOpenParams.LenSecurity)
               End If
               .ServerName = ActionPaths(j).ServerName
               .SuperOpenParams = ActionPaths(j).SuperOpenParams
               .USN = ActionPaths(j).USN
               .USNDate = ActionPaths(j).USNDate
               ' The VolumeKey setter calls ToUpper on the value, so a Nothing key is skipped here
               ' and the copy's key stays Nothing.
               If ActionPaths(j).VolumeKey IsNot Nothing Then .VolumeKey = ActionPaths(j).VolumeKey

               ' Accumulates across the loop with Or. One FTP path starting Busy is enough to mark
               ' the whole clone.
               FTR.HasFtpActionPath = FTR.HasFtpActionPath Or (.IsFTP And .ActionResult = ActionResults.Busy)
            End With
         Next j

      End With
      Return FTR
   End Function

   ''' <summary>
   ''' Default indexer, so req(i) returns path i. The root and Subfolder are joined with no
   ''' separator added, so both must carry their own. When ForPath is set or the root is empty, the
   ''' path's own FileName is used; otherwise PrimaryFileName is used. Example: root "D:\data\",
   ''' Subfolder "docs\", PrimaryFileName "a.txt" gives "D:\data\docs\a.txt". After Dispose the
   ''' result is "".
   ''' </summary>
   Default Public ReadOnly Property FullPath(ByVal PathIndex As Integer, Optional ByVal ForPath As Boolean = False) As String
      Get
         If Not disposed Then
            If ForPath OrElse Len(ActionPaths(PathIndex).RootPath) = 0 Then
               Return ActionPaths(PathIndex).RootPath & Subfolder & ActionPaths(PathIndex).FileName
            Else
               Return ActionPaths(PathIndex).RootPath & Subfolder & PrimaryFileName
            End If
         Else
            Return ""
         End If
      End Get
   End Property

   Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

   ''' <summary>
   ''' Read by FullPath and ToString so that they do not touch ActionPaths after it has been
   ''' released.
   ''' </summary>
   Private disposed As Boolean = False

   ''' <summary>
   ''' Runs its cleanup once. A second call finds disposed already True and does nothing. When
   ''' disposing is False, only the flag is set and no buffers are freed.
   ''' </summary>
   Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me.disposed Then
         If disposing Then
            ' When logging is active, writes one line naming the request before its paths are
            ' released, so the log shows which item was freed.
            If SPIMsgManager.cSPI.cSPILog.LogIsActive Then SPIMsgManager.cSPI.cSPILog.InsertMsg(String.Format("FileTaskRequest Disposing JrnlItemNumber={0}, IdxRel={1}, QID={2}, Path={3}", JrnlItemNumber, IdxRel, QID.ToString, NodeItemId & PrimaryFileName), True, True)
            For Each ap As ActionPath In ActionPaths
               With ap
                  .ResultEx = Nothing
                  .FtpProperties = Nothing
                  ' Frees each path's security descriptor through the shared cSPI. This is the
                  ' counterpart of the allocation Clone makes for each copy.
                  If .SecurityDescriptor <> IntPtr.Zero Then SPIMsgManager.cSPI.SPI_MemoryFree(ap.SecurityDescriptor)
               End With
            Next
            ' After this, ActionPaths is Nothing. FullPath and ToString handle that, but setting
            ' PrimaryFileName or calling Clone would fail.
            ActionPaths = Nothing
            ex = Nothing
         End If
      End If
      Me.disposed = True
   End Sub


   ''' <summary>
   ''' State for one storage path: where the path is (server, root, file name), how it is to be
   ''' opened and secured, the outcome of its action, per-path transfer counters, and journal
   ''' identifiers (volume key, USN, FRN).
   ''' </summary>
   Public Class ActionPath
      Public IdxPath As Integer
      Public ActionResult As ActionResults
      Public ArchiveVersion As Integer
      Public ArchiveVersionPrior As Integer
      Public IsSourcePath As Boolean
      Public IsFTP As Boolean
      Public DestinationTypeFlag As DestinationTypeFlags
      Public ResultEx As SPIException
      Public AgentIdx As Integer
      Public ServerName As String
      Public RootPath As String
      Public FileName As String
      Public ArchAttrFileName As String
      Public NewFileName As String
      Public Flags As ActionPathFlags
      Public SecurityDescriptor As IntPtr
      Public FileHistFlags As FileHistoryFlags
      Public CopySecurityFlags As SPIAgentItem.CopySecFlags
      Public OpenFlags As SPIAgentItem.SPI_File_Request_Flags
      Public SuperOpenParams As SPIAgentItem.SPI_FILE_REQUEST2
      Public BytesCopied As Long
      Public BytesDeleted As Long
      Public BlocksCopied As Integer
      Public DeltaBlocks As Integer
      Public DataBlocks As Integer
      Public DeltaReSyncs As Integer
      Public DeltaBytes As Long
      Public DataBytes As Long
      Public BytesFromLocal As Long
      Public AgentTimeDiff As TimeSpan
      Public FtpProperties As SPIFtpProperties
      Public IdxDirRec As Integer
      Public RootIndex As Integer
      Private _VolumeKey As String
      ''' <summary>
      ''' Stored upper-cased, so "c:" and "C:" compare equal as keys. Assigning Nothing throws,
      ''' because ToUpper is called on the value.
      ''' </summary>
      Public Property VolumeKey As String
         Get
            Return _VolumeKey
         End Get
         Set(value As String)
            _VolumeKey = value.ToUpper
         End Set
      End Property
      Public USN As Long
      Public USNDate As DateTime
      Public FRN As Long

      Public Overrides Function ToString() As String
         Return ToString(0)
      End Function

      ''' <summary>
      ''' Indent is the number of leading spaces, and zero or less means none. Continuation lines
      ''' add 11 spaces to line up under the text after "ActionPath ". Optional sections appear only
      ''' when useful: file names when either is set, journal identifiers when USN or FRN is
      ''' nonzero, and open parameters unless the result is NoAction. Nested dumps are indented by
      ''' Indent + 11.
      ''' </summary>
      Public Overloads Function ToString(ByVal Indent As Integer) As String

         Dim Space As String = ""
         If Indent > 0 Then Space = New String(CChar(" "), Indent)

         Dim sbText As New StringBuilder(1024)
         With sbText
            .Append(Space & "ActionPath ")
            .Append("ActionResult=")
            .Append(ActionResult.ToString)
            .Append(", IdxPath=")
            .Append(IdxPath.ToString)
            .Append(", RootIndex=")
            .Append(RootIndex.ToString)
            .Append(", ServerName=")
            .Append(ServerName)
            .Append(", BytesCopied=")
            .Append(BytesCopied.ToString)
            .Append(", BytesDeleted=")
            .Append(BytesDeleted.ToString)
            .Append(vbCrLf)

            .Append(Space & "           ")
            .Append("RootPath=")
            .Append(RootPath)
            .Append(", FileName=")
            .Append(FileName)
            .Append(vbCrLf)

            .Append(Space & "           ")
            .Append("BlocksCopied=")
            .Append(BlocksCopied.ToString)
            .Append(", DeltaBlocks=")
            .Append(DeltaBlocks.ToString)
            .Append(", DataBlocks=")
            .Append(DataBlocks.ToString)
            .Append(", DeltaReSyncs=")
            .Append(DeltaReSyncs.ToString)
            .Append(", DeltaBytes=")
            .Append(DeltaBytes.ToString)
            .Append(", DataBytes=")
            .Append(DataBytes.ToString)
            .Append(", BytesFromLocal=")
            .Append(BytesFromLocal.ToString)
            .Append(vbCrLf)

            .Append(Space & "           ")
            .Append("AgentIdx=")
            .Append(AgentIdx.ToString)
            .Append(", AgentTimeDiff=")
            .Append(AgentTimeDiff.ToString)
            .Append(", ArchiveVersion=")
            .Append(ArchiveVersion.ToString)
            .Append(", ArchiveVersionPrior=")
            .Append(ArchiveVersionPrior)
            .Append(", IsFTP=")
            .Append(IsFTP.ToString)
            .Append(", SecurityDescriptor=")
            .Append(SecurityDescriptor.ToInt64.ToString)
            .Append(", DestinationTypeFlag=")
            .Append(DestinationTypeFlag.ToString)
            .Append(vbCrLf)

            .Append(Space & "           ")
            .Append("IsSourcePath=")
            .Append(IsSourcePath.ToString)
            .Append(", IdxDirRec=")
            .Append(IdxDirRec.ToString)
            .Append(", Flags=")
            .Append(Flags.ToString)
            .Append(", OpenFlags=")
            .Append(OpenFlags.ToString)
            .Append(", FileHistFlags=")
            .Append(FileHistFlags.ToString)
            .Append(", CopySecurityFlags=")
            .Append(CopySecurityFlags.ToString)
            .Append(vbCrLf)

            If Len(NewFileName) > 0 OrElse Len(ArchAttrFileName) > 0 Then
               .Append(Space & "           ")
               .Append("NewFileName=")
               .Append(NewFileName)
               .Append(", ArchAttrFileName=")
               .Append(ArchAttrFileName)
               .Append(vbCrLf)
            End If

            If USN <> 0 OrElse FRN <> 0 Then
               .Append(Space & "           ")
               .Append("VolumeKey=")
               .Append(VolumeKey)
               .Append(", USN=")
               .Append(USN.ToString)
               .Append(", USNDate=")
               .Append(USNDate.ToString)
               .Append(", FRN=")
               .Append(FRN.ToString)
               .Append(vbCrLf)
            End If

            If FtpProperties IsNot Nothing Then
               .Append(vbCrLf)
               .Append(FtpProperties.ToString(Indent + 11))
               .Append(vbCrLf)
            End If

            If ResultEx IsNot Nothing Then
               .Append(vbCrLf)
               .Append(ResultEx.ToString(Indent + 11))
               .Append(vbCrLf)
            End If

            If ActionResult <> FileTaskRequest.ActionResults.NoAction Then
               .Append(vbCrLf)
               .Append(SuperOpenParams.ToString(Indent + 11))
               .Append(vbCrLf)
            End If

         End With

         Return sbText.ToString
      End Function
   End Class

#Region "enums"

   <Flags()> Public Enum ActionPathFlags
      CanSetCompression = &H1
      UseGetFindData = &H2
      WriteSecurity = &H4
      WriteSecurityAfter = &H8
      ParentFolderExists = &H10
      IsArchivePath = &H20
      DeleteContents = &H40
   End Enum
   ''' <summary>
   ''' IsCompressed has the same bits as IsEFS Or IsDeltas, and IsSlow has the same bits as IsEFS Or
   ''' IsArchive.
   ''' </summary>
   <Flags()> Public Enum DestinationTypeFlags
      IsEFS = &H1
      IsDeltas = &H2
      IsCompressed = &H3
      IsArchive = &H4
      IsSlow = &H5
   End Enum
   <Flags()> Public Enum FileHistoryFlags
      HistError = &H1
      MultiChanges = &H2 ' multiple changes on same 15 sec interval - maybe--- this is obsolete 
      DiffSizes = &H4 ' different sizes on different paths -- done for information purposes
      Invalidated = &H8 ' file with a differnt size also has DataChanged - will never make a file out of date
      CantMove = &H10 ' on this path the file is being moved somewhere this path is not observing
      NoSource = &H20 ' On this path the file is not in it's final location and no other node had the file
      NoAccess = &H40 ' Could not open destination file with DELETE access so cannot rename it on this path
      UnknownSource = &H80
      SecurSourceDefaulted = &H100 ' Multiple paths claim good security -- this path was chosen
      CopyPer = &H40000
      CopyAudit = &H80000
      CopyOwner = &H100000
      Rename = &H200000
      CopySecurity = &H400000
      SizeFiltered = &H800000
      No1stFolder = &H1000000
      NoFolder = &H2000000
      NoFile = &H4000000
      Skip = &H10000000
      ParentAction = &H20000000
      ResolvedChange = &H40000000
   End Enum
   ''' <summary>
   ''' Folder2 is &amp;H80000000, the sign bit of the underlying Integer, so a value that includes
   ''' it is stored as a negative number.
   ''' </summary>
   <Flags()> Public Enum FileActionsFlags
      HasSubs = 1 ' Folder has dependents
      MultRules = 2 ' Multiple rules apply to this item, so extra jobs have been spawned
      Folder = 4 ' Item is a folder 
      RuleParent = 8 ' The rule that spawned the jobs for MultRules
      Actions = 16 ' Actions - items where there is action to be taken on at least one requested path
      DontScan = 64 ' Used on "A" flagged item to indicate it has a (daughter) parent folder that will get scanned given this action so ignore it (and dependents)
      UnNestDir = 128 ' this folder has not-unnested child folders - sorting will put this parent folder last
      Overridden = &H1000 ' OverRidden by "D" on a daughter or "A" on a daughter
      NoRuleApplies = &H2000 ' the change was not covered by a rule - this item and dependents are ignored.
      Folder2 = &H80000000 ' This is a daugher- an unnested orphan - treat as folder (if folder of course else treated as file)  Sometimes it is used to make a folder out of the next rel
   End Enum
   ''' <summary>
   ''' Most members are single bits. The ScanReason_ members are instead whole values inside the
   ''' &amp;HFF0000 field. Read the reason with (Flags And ScanReasonFlags) and compare for
   ''' equality. For example, &amp;H30020 And &amp;HFF0000 gives &amp;H30000, which is
   ''' ScanReason_Preview, even though that value contains the ArchiveThin and NoJournal bits.
   ''' </summary>
   <Flags()> Public Enum RequestFlags
      CompareOneCRC = &H1
      CompareBytes = &H2
      AgentEncryptData = &H4
      CopyNetwareAttrs = &H8
      IgnoreFileResumes = &H10 ' Request a regular (non delta) copy on change of date and same size (or weird size or time change) 
      FolderScan = &H20
      DoNotLogAction = &H40 ' Log everything except the action/result 
      CopyReparseStream = &H80
      FileLockHeld = &H100 ' file lock is "permanent"
      MultiChanges = &H200 ' multiple changes on the same interval 
      SourceSendDirectToDests = &H400 ' Use FTP SCTP-RCTP if available -- set by source when choosing prefer-sctp-rctp protocol
      CopyWhileLocked = &H800
      RequestWasSplit = &H1000
      MonitorLockClose = &H2000
      PathDroppedDuringProcessing = &H4000
      ScanReasonFlags = &HFF0000 ' So folder scan is always "for some reason" that we want limit logging for user
      ScanReason_ArchiveThin = &H10000
      ScanReason_NoJournal = &H20000
      ScanReason_Preview = &H30000
      ScanReason_AgentOptimize = &H40000
      ScanReason_RenameUnMon = &H50000
      ScanReason_RenameFail = &H60000
      ScanReason_Rules = &H70000
      ScanReason_Requested = &H80000
      ScanReason_FirstUse = &H90000
      ScanReason_JobChanged = &HA0000
      ScanReason_NotEnoughHistory = &HB0000
      ScanReason_LargeJrnl = &HD00000
      ScanReason_BadUSN = &HE00000
      ScanReason_NewJournalId = &HF00000
      AllowFolderDelete = &H1000000
      ''' <summary>
      ''' An alias for AgentEncryptData: the same bit under a second name.
      ''' </summary>
      DoEncryption = AgentEncryptData
      LockedReportedByAgent = &H2000000 ' the agent reported the file locked
      CircularRename = &H4000000 ' renamed on two paths at once
      FolderEvent = &H8000000 ' a close to hold for a folder, or an unlock close that was ignored
      CopyEventNotSupported = &H10000000 ' the agent could not report the copy as one event
   End Enum
   ''' <summary>Further names of RequestFlags bits.</summary>
   <Flags()> Public Enum Flgs
      FileLockAppliedToTarget = RequestFlags.FileLockHeld
   End Enum
   ''' <summary>
   ''' Several names share one value (Unknown with NoAction, YetToStart with Busy, and others), so a
   ''' comparison against either name matches. When an aliased value is turned into text, the enum
   ''' does not define which of its names ToString returns.
   ''' </summary>
   Public Enum ActionResults
      NoAction = 0
      Busy = 1
      Success = 2
      NeedsRetry = 3
      NeedsOpenRetry = 4
      PathLost = 5
      Failure = 6
      PathOffline = 7
      ReevaluateRule = 8
      Unknown = NoAction
      YetToStart = Busy
      ResultOK = Success
      [Error] = Failure
      Postponed = 9 ' left for a later request of the same item
      DelayedDueToFolderIsBusy = 10
      FileAddRejected = 11 ' the root refused the new file
      ' An add or a delete FileTask carried out reports Success: the change events it causes are our own.
      FileAddFolderCreate = Success
      FileDeleteComplete = Success
   End Enum

#End Region

End Class
