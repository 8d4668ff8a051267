Imports SPICommonLib
Imports SPIAgentSetLib
Imports SPIAgentSetLib.SPIAgentItem
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncFileTaskLib

''' <summary>
''' The members of the queue manager that its other parts use: the host's file-lock callback, the keys of
''' the journal queue, the lock probe, lost paths and the types of the status records.
''' </summary>
Partial Public Class TaskQueueManager

    ''' <summary>Called for a journal item whose target file lock must be released.</summary>
    Public Delegate Sub ReleaseFileLock(ByVal Request As FileTaskRequest)

    ''' <summary>Journal item states kept in FileTaskRequest.Flags.</summary>
    <Flags()> Public Enum JrnlFlags
        JrnlCloseState_Pending = FileTaskRequest.RequestFlags.MonitorLockClose
    End Enum

    ''' <summary>Request flags that tell the kind of item: a symbolic link carries its reparse stream.</summary>
    <Flags()> Public Enum FileAttributes
        SymLink = FileTaskRequest.RequestFlags.CopyReparseStream
    End Enum

    ''' <summary>Flags for SPI_RoutinePush: the routine adds nothing to the error state.</summary>
    Public Enum SPIErrType
        Ignore = -2
    End Enum

    ''' <summary>A source agent to ask for copy status, with the FileTask of each of its sessions.</summary>
    Public Class AgentToQuery
        Public Agent As SPIAgentItem
        Public SessionRequests As SortedDictionary(Of Guid, FileTask)
    End Class

    ''' <summary>
    ''' Key of a journal item in the journal queues: its due time, then its item number, so the queues
    ''' sort by due time and keep the order items were queued in.
    ''' </summary>
    Private Function JrnlItemKey(ByVal Request As FileTaskRequest) As String
        Return Request.WhenToProcess.ToString("o") & Request.JrnlItemNumber.ToString("0000000000")
    End Function

    ''' <summary>True while another program holds the request's trigger file open without sharing it.</summary>
    Private Function IsFileAccessLocked(ByVal Request As FileTaskRequest, ByVal AgentSet As SPIAgentSet) As Boolean
        Dim Path As FileTaskRequest.ActionPath = Request.ActionPaths(Request.TriggerPathIdx)
        Dim Params As New SPI_FILE_REQUEST2, ErrCode As Integer
        Dim Agent As SPIAgentItem = AgentSet(Path.AgentIdx)
        Dim Handle As IntPtr = Agent.SPIAgent_OpenFile(Path.IdxPath, Path.ServerName, Request.FullPath(Path.IdxPath, True), "", AccessFlags.genericread,
                                                       ShareFlags.None, CreationFlags.Open_Existing, FileFlags.None, IntPtr.Zero,
                                                       SPI_File_Request_Flags.None, Params, IntPtr.Zero, , , , , ErrCode, , -1)
        If Not cSPI.SPI_ValidHandle(Handle) Then Return ErrCode = 32 OrElse ErrCode = 33
        Agent.SPIAgent_CloseFile(Path.IdxPath, False, True, , , , , , , , , , , -1)
        Return False
    End Function

    ''' <summary>
    ''' A root of a relation refused a file: the requests still queued for that root of the relation
    ''' leave it alone (PathLost).
    ''' </summary>
    Private Sub MarkLostPaths(ByVal IdxRel As Integer, ByVal RootIndex As Integer)
        For Each Request As FileTaskRequest In m_RequestQueue.Values.Concat(m_DelayedRequestQueue)
            If Request.IdxRel <> IdxRel Then Continue For
            For Each Path As FileTaskRequest.ActionPath In Request.ActionPaths
                If Path.RootIndex = RootIndex AndAlso Not Path.IsSourcePath Then Path.ActionResult = FileTaskRequest.ActionResults.PathLost
            Next
        Next
    End Sub

End Class
