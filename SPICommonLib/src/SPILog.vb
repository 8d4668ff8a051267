Imports System.IO

''' <summary>
''' The trace log (cSPI.cSPILog): timestamped lines in a file in LogFolder, named after
''' LogFileNamePrefix. Started with a wrap size, the last lines are kept in memory instead and
''' written only by DumpWrapTrace.
''' </summary>
Public Class SPILog

    Private ReadOnly m_Owner As SPICommon
    Private ReadOnly m_Lock As New Object
    Private m_Active As Boolean
    Private m_Console As Boolean
    Private m_Writer As StreamWriter
    Private m_WrapLines As Queue(Of String)
    Private m_WrapSize As Integer
    Private m_MemoryStats As Boolean

    ''' <summary>
    ''' Folder of the log file; empty means the temporary folder.
    ''' </summary>
    Public Property LogFolder As String = ""
    Public Property LogFileNamePrefix As String = ""

    Friend Sub New(ByVal Owner As SPICommon)
        m_Owner = Owner
    End Sub

    ''' <summary>
    ''' Tracing has been started (LogStart) and not stopped.
    ''' </summary>
    Public ReadOnly Property LogIsActive As Boolean
        Get
            Return m_Active
        End Get
    End Property

    ''' <summary>
    ''' The log file is open: tracing writes straight to it rather than wrapping in memory.
    ''' </summary>
    Public ReadOnly Property LogIsOpen As Boolean
        Get
            Return m_Writer IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property MemoryStatsActive As Boolean
        Get
            Return m_MemoryStats
        End Get
    End Property

    ''' <summary>
    ''' The log file's full name.
    ''' </summary>
    Private ReadOnly Property LogFileName As String
        Get
            Dim Folder As String = If(Len(LogFolder) = 0, Path.GetTempPath(), LogFolder)
            Dim Prefix As String = If(Len(LogFileNamePrefix) = 0, m_Owner.ProductName, LogFileNamePrefix)
            Return Path.Combine(Folder, Prefix & ".log")
        End Get
    End Property

    ''' <summary>
    ''' Starts tracing. With SpecifyMaxBufSize and a MaxBufSize above 0 the last MaxBufSize
    ''' lines wrap in memory; otherwise the file is opened (appending) now. LogConsole also
    ''' echoes lines inserted with LogConsole to the console.
    ''' </summary>
    Public Sub LogStart(Optional ByVal LogConsole As Boolean = False, Optional ByVal SpecifyMaxBufSize As Boolean = False, _
                        Optional ByVal MaxBufSize As Integer = 0)
        SyncLock m_Lock
            CloseFile()
            m_Console = LogConsole
            If SpecifyMaxBufSize AndAlso MaxBufSize > 0 Then
                m_WrapSize = MaxBufSize
                m_WrapLines = New Queue(Of String)(MaxBufSize)
            Else
                m_WrapLines = Nothing
                OpenFile()
            End If
            m_Active = True
        End SyncLock
        InsertMsg(m_Owner.ProductName & " " & m_Owner.ProductVersion & " log started by " & m_Owner.SPI_ProgramName)
    End Sub

    Public Sub LogStop()
        SyncLock m_Lock
            m_Active = False
            m_WrapLines = Nothing
            CloseFile()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds a timestamped line while tracing is active; ShowThread adds the thread id, Flush
    ''' writes the file through at once.
    ''' </summary>
    Public Sub InsertMsg(ByVal Msg As String, Optional ByVal LogConsole As Boolean = False, Optional ByVal ShowThread As Boolean = False, _
                         Optional ByVal Flush As Boolean = False)
        If Not m_Active Then Exit Sub
        Dim Line As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & If(ShowThread, "[" & Threading.Thread.CurrentThread.ManagedThreadId & "] ", "") & Msg
        If m_MemoryStats Then Line &= " (memory " & GC.GetTotalMemory(False) & ")"
        SyncLock m_Lock
            If m_WrapLines IsNot Nothing Then
                If m_WrapLines.Count >= m_WrapSize Then m_WrapLines.Dequeue()
                m_WrapLines.Enqueue(Line)
            ElseIf m_Writer IsNot Nothing Then
                m_Writer.WriteLine(Line)
                If Flush Then m_Writer.Flush()
            End If
        End SyncLock
        If LogConsole AndAlso m_Console Then Console.WriteLine(Line)
    End Sub

    ''' <summary>
    ''' Writes the lines kept by wrapped tracing to the log file and empties the buffer;
    ''' StopLog then ends tracing.
    ''' </summary>
    Public Sub DumpWrapTrace(Optional ByVal StopLog As Boolean = False)
        SyncLock m_Lock
            If m_WrapLines IsNot Nothing AndAlso m_WrapLines.Count > 0 Then
                Using Writer As New StreamWriter(CreateLogFolder(), True)
                    For Each Line As String In m_WrapLines
                        Writer.WriteLine(Line)
                    Next
                End Using
                m_WrapLines.Clear()
            End If
        End SyncLock
        If StopLog Then LogStop()
    End Sub

    ''' <summary>
    ''' From now on each line carries the managed memory in use.
    ''' </summary>
    Public Sub MemoryStatsStart()
        m_MemoryStats = True
    End Sub

    Private Function CreateLogFolder() As String
        Dim FileName As String = LogFileName
        Directory.CreateDirectory(Path.GetDirectoryName(FileName))
        Return FileName
    End Function

    Private Sub OpenFile()
        m_Writer = New StreamWriter(CreateLogFolder(), True)
        m_Writer.AutoFlush = True
    End Sub

    Private Sub CloseFile()
        If m_Writer IsNot Nothing Then
            m_Writer.Dispose()
            m_Writer = Nothing
        End If
    End Sub
End Class
