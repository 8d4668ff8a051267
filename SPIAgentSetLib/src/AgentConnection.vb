Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' One TCP session between two agent sets. Every frame is [Int32 body length][Byte kind][Int32 request id][body].
''' Both ends first send a Hello (agent GUID, program id, computer, access name, listen port, version).
''' Requests are answered by Reply frames with the same id; Async frames carry a message block unchanged.
''' </summary>
Friend Class AgentConnection
    ''' <summary>
    ''' The kind byte sits at offset 4 of every frame header. ReadLoop dispatches on it, and a frame
    ''' of a kind it does not know is read in full and then dropped.
    ''' </summary>
    Friend Const KindHello As Byte = 1
    Friend Const KindRequest As Byte = 2
    Friend Const KindReply As Byte = 3
    Friend Const KindAsync As Byte = 4
    ''' <summary>A change below a folder this end asked the other to monitor (SPIAgentItem.MonitorChange).</summary>
    Friend Const KindChange As Byte = 5

    ''' <summary>
    ''' Tracks one outstanding Request. The reader thread stores the reply body and sets Done; Close
    ''' sets Done without a body, so the waiter sees Nothing.
    ''' </summary>
    Friend Class Pending
        Public Done As New ManualResetEvent(False)
        Public Body As Byte()
    End Class

    Private m_Client As TcpClient
    Private m_Stream As NetworkStream
    Private m_WriteLock As New Object
    ''' <summary>
    ''' Holds the requests waiting for replies, keyed by request id. Caller threads, the reader
    ''' thread and Close all use it, so every access takes a lock on it.
    ''' </summary>
    Private m_Pending As New Dictionary(Of Integer, Pending)
    ''' <summary>
    ''' Holds the last id handed out. Interlocked.Increment makes the first request id 1, so no
    ''' request shares the 0 that Hello uses.
    ''' </summary>
    Private m_NextId As Integer
    Private m_Reader As Thread
    ''' <summary>
    ''' Carries async bodies from the reader thread to the async thread. The queue itself serves as
    ''' both the lock and the Monitor signal.
    ''' </summary>
    Private m_AsyncQueue As New Queue(Of Byte())
    Private m_AsyncThread As Thread
    Private m_Closed As Boolean
    Friend Owner As SPIAgentSet
    Friend Item As SPIAgentItem
    Friend RemoteHello As HelloInfo

    Friend Structure HelloInfo
        Public AgentGuid As Guid
        Public PgmId As Integer
        Public Computer As String
        Public AccessName As String
        Public Port As Integer
        Public Version As String
    End Structure

    Friend Sub New(ByVal Owner As SPIAgentSet, ByVal Client As TcpClient)
        Me.Owner = Owner
        m_Client = Client
        m_Client.NoDelay = True
        m_Stream = Client.GetStream
    End Sub

    Friend ReadOnly Property IsOpen() As Boolean
        Get
            Return Not m_Closed
        End Get
    End Property

    ''' <summary>Sends our Hello and reads the other end's Hello before any other frame flows.</summary>
    Friend Function Handshake(ByVal TimeoutMs As Integer) As Boolean
        ' Bounds the wait for the other end's Hello. It is set back to 0 (no timeout) once the
        ' Hello arrives, so the reader thread can later block for as long as the session stays
        ' idle.
        m_Client.ReceiveTimeout = TimeoutMs
        SendFrame(KindHello, 0, Owner.LocalHelloBytes)
        Dim Kind As Byte, Id As Integer
        Dim Body As Byte() = ReadFrame(Kind, Id)
        If Body Is Nothing OrElse Kind <> KindHello Then Return False
        ' Fields are read in the order the other end writes them: 16 GUID bytes, an Int32, two
        ' length-prefixed strings, an Int32, then a length-prefixed string.
        Dim r As New BinaryReader(New MemoryStream(Body))
        With RemoteHello
            .AgentGuid = New Guid(r.ReadBytes(16))
            .PgmId = r.ReadInt32
            .Computer = r.ReadString
            .AccessName = r.ReadString
            .Port = r.ReadInt32
            .Version = r.ReadString
        End With
        m_Client.ReceiveTimeout = 0
        Return True
    End Function

    ''' <summary>
    ''' Call only after a successful Handshake: the thread names use the remote computer name, and
    ''' from here on the reader thread is the only one reading the stream.
    ''' </summary>
    Friend Sub Start()
        m_Reader = New Thread(AddressOf ReadLoop)
        m_Reader.IsBackground = True
        m_Reader.Name = "SPIAgent reader " & RemoteHello.Computer
        m_Reader.Start()
        m_AsyncThread = New Thread(AddressOf AsyncLoop)
        m_AsyncThread.IsBackground = True
        m_AsyncThread.Name = "SPIAgent async " & RemoteHello.Computer
        m_AsyncThread.Start()
    End Sub

    Friend Sub SendFrame(ByVal Kind As Byte, ByVal Id As Integer, ByVal Body As Byte())
        ' Dim Head(8) gives nine bytes: 4 for the body length, 1 for the kind and 4 for the id,
        ' all in BitConverter's byte order, which ReadFrame decodes the same way.
        Dim Head(8) As Byte
        BitConverter.GetBytes(Body.Length).CopyTo(Head, 0)
        Head(4) = Kind
        BitConverter.GetBytes(Id).CopyTo(Head, 5)
        ' Request threads and pool threads sending replies all write here, and the lock keeps each
        ' frame's header and body together. Because m_Closed is checked under the same lock that
        ' Close uses, no frame starts after Close.
        SyncLock m_WriteLock
            If m_Closed Then Throw New IOException("The agent connection is closed.")
            m_Stream.Write(Head, 0, Head.Length)
            m_Stream.Write(Body, 0, Body.Length)
            m_Stream.Flush()
        End SyncLock
    End Sub

    Private Function ReadExact(ByVal Count As Integer) As Byte()
        ' A zero count gives an empty array, so an empty body can be told apart from Nothing,
        ' which means the stream ended.
        Dim Buf(Count - 1) As Byte
        Dim Got As Integer
        Do While Got < Count
            Dim n As Integer = m_Stream.Read(Buf, Got, Count - Got)
            ' Read returns 0 at end of stream, so a close in the middle of a frame drops the whole
            ' frame.
            If n <= 0 Then Return Nothing
            Got += n
        Loop
        Return Buf
    End Function

    Private Function ReadFrame(ByRef Kind As Byte, ByRef Id As Integer) As Byte()
        Dim Head As Byte() = ReadExact(9)
        If Head Is Nothing Then Return Nothing
        Kind = Head(4)
        Id = BitConverter.ToInt32(Head, 5)
        Return ReadExact(BitConverter.ToInt32(Head, 0))
    End Function

    ''' <summary>Sends a request and waits for its reply body (Nothing when the session drops or the wait times out).</summary>
    Friend Function Request(ByVal Body As Byte(), ByVal TimeoutMs As Integer) As Byte()
        Dim p As New Pending
        ' The pending entry is registered before the frame goes out, so even a reply that arrives
        ' at once still finds it.
        Dim Id As Integer = Interlocked.Increment(m_NextId)
        SyncLock m_Pending
            m_Pending(Id) = p
        End SyncLock
        Try
            SendFrame(KindRequest, Id, Body)
            ' Both a timeout and a Close (which sets Done while Body is still Nothing) give
            ' Nothing.
            If Not p.Done.WaitOne(TimeoutMs, False) Then Return Nothing
            Return p.Body
        Finally
            ' The entry is removed even after a timeout, so a late reply finds no id and ReadLoop
            ' drops it.
            SyncLock m_Pending
                m_Pending.Remove(Id)
            End SyncLock
        End Try
    End Function

    Private Sub ReadLoop()
        Try
            Do
                Dim Kind As Byte, Id As Integer
                Dim Body As Byte() = ReadFrame(Kind, Id)
                If Body Is Nothing Then Exit Do
                Select Case Kind
                    Case KindReply
                        Dim p As Pending = Nothing
                        SyncLock m_Pending
                            m_Pending.TryGetValue(Id, p)
                        End SyncLock
                        If p IsNot Nothing Then p.Body = Body : p.Done.Set()
                    Case KindRequest
                        ' Requests run on pool threads so that a slow file operation does not hold
                        ' up the replies and async blocks behind it. As a result, replies may go
                        ' back in a different order than the requests came.
                        ThreadPool.QueueUserWorkItem(Sub() Serve(Id, Body))
                    Case KindAsync
                        SyncLock m_AsyncQueue
                            m_AsyncQueue.Enqueue(Body)
                            Monitor.Pulse(m_AsyncQueue)
                        End SyncLock
                    Case KindChange
                        ' Change frames are handed on directly on the reader thread, in arrival
                        ' order, and reading waits until OnMonitorChange returns.
                        Owner.OnMonitorChange(Item, AgentFileOps.UnpackChange(Body))
                End Select
            Loop
        Catch ex As Exception
            ' A reset or a closed socket ends the session like an orderly close.
        End Try
        ' Reached both on end of stream and on any error. If the session is already closed, Close
        ' returns at once.
        Close()
    End Sub

    Private Sub Serve(ByVal Id As Integer, ByVal Body As Byte())
        ' Execute turns failures into an error reply itself. The only failure left here is a send
        ' on a closed session, and then there is no one to answer.
        Dim Reply As Byte() = AgentFileOps.Execute(Owner, Me, Body)
        Try
            SendFrame(KindReply, Id, Reply)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Async blocks are handed on one at a time in arrival order, off the reader thread.</summary>
    Private Sub AsyncLoop()
        Do
            Dim Block As Byte() = Nothing
            SyncLock m_AsyncQueue
                ' After Close the wait stops, but blocks already queued are still handed on. The
                ' thread ends only once the queue is empty and the session is closed.
                Do While m_AsyncQueue.Count = 0 AndAlso Not m_Closed
                    Monitor.Wait(m_AsyncQueue)
                Loop
                If m_AsyncQueue.Count = 0 Then Exit Do
                Block = m_AsyncQueue.Dequeue
            End SyncLock
            Try
                Owner.OnAsyncBlock(Item, Block)
            Catch ex As Exception
                ' Logging the exception keeps one failing block from stopping delivery of the
                ' blocks after it.
                Owner.RaiseLogEvent(ex, Item)
            End Try
        Loop
    End Sub

    Friend Sub Close()
        ' Only the first call passes this check, so the client is closed and OnConnectionClosed is
        ' raised once per session.
        SyncLock m_WriteLock
            If m_Closed Then Exit Sub
            m_Closed = True
        End SyncLock
        Try
            ' Closing the socket ends the reader's blocking Read. ReadLoop then exits and calls
            ' Close again, which returns at the check above.
            m_Client.Close()
        Catch ex As Exception
        End Try
        SyncLock m_Pending
            ' Wakes every waiting Request. Their Body is still Nothing, so each returns Nothing at
            ' once instead of waiting out its timeout.
            For Each p As Pending In m_Pending.Values
                p.Done.Set()
            Next
        End SyncLock
        SyncLock m_AsyncQueue
            ' Wakes the async thread so it can drain the queue and end.
            Monitor.PulseAll(m_AsyncQueue)
        End SyncLock
        Owner.OnConnectionClosed(Me)
    End Sub
End Class
