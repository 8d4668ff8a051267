' Hosts the preview form's layout persistence, toolbar state and its message traffic with the
' SyncFiles agent. Incoming agent records enter through ProcessAsyncMsg, which filters them by
' application and hands each record type to a Processrec handler. Each handler unmarshals a fixed
' structure, plus any trailing strings, from unmanaged memory and updates form state such as
' ExecId, JobRelations, the file and byte counters and the status bar. A recConnect record stores
' the sending agent in SyncFilesAgent, and the Sendrec routines address their outgoing records to
' that agent's GUID. Every routine brackets its work with SPI_RoutinePush and SPI_RoutinePop on
' the routine level it was given.
Option Strict Off
Option Explicit On

Imports SPIAgentSetLib.SPIAgentItem
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Infragistics.Win.UltraWinToolbars
Imports Microsoft.Win32
Imports SPICommonLib
Imports SPICommonLib.SPICommon
Imports SyncAsyncMsgsLib
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.SyncDB
Partial Friend Class FSyncPreview
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Saves the form's size, position, splitter and display options under the current user's
    ''' Preview registry key. Nothing is saved when no tab is selected, because the selected tab
    ''' index is one of the stored values.
    ''' </summary>
    Private Sub RegistryValuesSet()

        Dim RegistrySpiBaseKey As RegistryKey = Nothing
        Dim nRoutineLevel As Integer

        Try
            ' The push happens inside the Try, so the Finally always pops this level, including on
            ' the early Return for no selected tab.
            nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.RegistryValuesSet", STACK_ONLY)
            If TabControl.SelectedTab Is Nothing Then
                Return
            End If
            ' The key is opened writable (second argument True) because values are written below.
            ' A missing key is created instead.
            RegistrySpiBaseKey = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\Preview", True)
            If RegistrySpiBaseKey Is Nothing Then
                RegistrySpiBaseKey = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\Preview")
                If RegistrySpiBaseKey Is Nothing Then
                    ' If creation also fails, the error is attached and raised. The raised
                    ' exception lands in the Catch below, where DebugNotify reports it, so it does
                    ' not reach the caller.
                    cSPI.SPI_ErrAttach(1010, _
                                                    "Unable to open registry key: " & cSPI.ProductRegBaseKey & "\Preview", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise()
                End If
            End If

            If Not RegistrySpiBaseKey Is Nothing Then
                ' Stores the splitter as a whole percentage of form width so it can be reapplied
                ' at another size. For example, SplitPosition 300 on a form 1200 wide gives 25.
                ' CInt rounds fractional results.
                RegistrySpiBaseKey.SetValue("SplitXPct", CInt((Splitter1.SplitPosition * 100) / Width))
                RegistrySpiBaseKey.SetValue("TabSelected", TabControl.SelectedTab.Index)
                RegistrySpiBaseKey.SetValue("FormWidth", Width)
                RegistrySpiBaseKey.SetValue("FormHeight", Height)
                RegistrySpiBaseKey.SetValue("FormTop", Top)
                RegistrySpiBaseKey.SetValue("FormLeft", Left)

                ' The maximized state is stored as an integer flag, 1 or 0, next to the raw
                ' bounds.
                If Me.WindowState = FormWindowState.Maximized Then
                    RegistrySpiBaseKey.SetValue("FormMax", 1)
                Else
                    RegistrySpiBaseKey.SetValue("FormMax", 0)
                End If
                ' Stores the Checked state of the DisplayColors state button. If that tool is not
                ' a StateButtonTool, the cast throws and the Catch reports it.
                RegistrySpiBaseKey.SetValue("DisplayColors", CType(menuAbout.Tools("DisplayColors"), StateButtonTool).Checked)
            End If
        Catch Excep As Exception
            cSyncCommon.DebugNotify(Excep, "", MsgBoxStyle.Critical)
        Finally
            ' Closing in Finally releases the registry handle on both the success path and the
            ' error path.
            If Not RegistrySpiBaseKey Is Nothing Then
                RegistrySpiBaseKey.Close()
                RegistrySpiBaseKey = Nothing
            End If
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the wider of the column's preferred cell width and preferred label width in the
    ''' named band. For example, cell 80 and label 120 gives 120, and a tie returns the label width.
    ''' An unknown band or column name throws to the caller, because nothing here catches it.
    ''' </summary>
    Private Function GetPreferredColumnWidth(ByVal BandName As String, ByVal ColumnName As String) As Integer
        Dim Size1 As Integer
        Dim Size2 As Integer

        Size1 = FileGrid.DisplayLayout.Bands(BandName).Columns(ColumnName).RowLayoutColumnInfo.PreferredCellSize.Width
        Size2 = FileGrid.DisplayLayout.Bands(BandName).Columns(ColumnName).RowLayoutColumnInfo.PreferredLabelSize.Width

        If Size1 > Size2 Then
            Return Size1
        Else
            Return Size2
        End If
    End Function


    ''' <summary>
    ''' Enables or disables the RunJob toolbar tool. Any failure is reported rather than thrown.
    ''' </summary>
    Private Sub SetRunNowState(ByVal State As Boolean)
        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.SetRunNowState", STACK_ONLY)
        Try

            menuAbout.Tools("RunJob").SharedProps.Enabled = State
        Catch Excep As Exception
            cSyncCommon.DebugNotify(Excep, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' SelectVersion follows ArchivePathPresent whatever State is passed. The other six override
    ''' tools follow State.
    ''' </summary>
    Private Sub SetOverrideMenuItemsState(ByVal State As Boolean)
        Dim nRoutineLevel As Integer

        Try
            nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.SetOverrideMenuItemsState", STACK_ONLY)

            menuAbout.Tools("SelectVersion").SharedProps.Enabled = ArchivePathPresent
            menuAbout.Tools("Copy").SharedProps.Enabled = State
            menuAbout.Tools("Move").SharedProps.Enabled = State
            menuAbout.Tools("Delete").SharedProps.Enabled = State
            menuAbout.Tools("Skip").SharedProps.Enabled = State
            menuAbout.Tools("UndoOverride").SharedProps.Enabled = State
            menuAbout.Tools("Compare").SharedProps.Enabled = State

        Catch Excep As Exception
            cSyncCommon.DebugNotify(Excep, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' The static InProgress flag makes this handler drop any record that arrives while another is
    ''' still being processed, for example when a handler pumps messages. Such a record is
    ''' discarded, not queued.
    ''' </summary>
    Friend Sub ProcessAsyncMsg(ByVal Agent As SPIAgentSetLib.SPIAgentItem, _
                                       ByVal BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, _
                                       ByVal RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, _
                                       ByVal ptrRec As IntPtr)
        'Process status records/commands from the Agent as a result
        'of calls to ASyncMsgSend or ASyncMsgSendWait originating in the 
        'FFormTemplate routines.
        'ptrRec points to the first byte following the prefix. It may contain a structure.
        'The definition of that structure is contained ..common\SyncAsyncMsgs.TLB
        '                                              ..common\SyncAsyncMsgs.vb

        Static InProgress As Boolean = False
        Dim nRoutineLevel As Integer

        If InProgress Then Exit Sub
        ' While the program is terminating, the form is closed and the record is ignored.
        If cSPI.SPI_TerminateProgram = True Then Me.Close() : Exit Sub
        Try
            nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessAsyncMessages", STACK_ONLY)
            ' The flag is set only after the routine push, and it is cleared in Finally. A handler
            ' exception therefore cannot leave the guard stuck on.
            InProgress = True

            ' Records for any application other than SyncFiles are ignored. This Exit Sub is
            ' inside the Try, so Finally still clears InProgress and pops the level.
            If Not BlkPrefix.MsgApp = cSyncCommon.ProgIdSyncFiles Then Exit Sub

            Select Case RecPrefix.RecType

                Case SyncAsyncMsgs.AgentMsg_RecType.recTaskHdr
                    ProcessrecTaskHdr(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recJobHdr
                    ProcessrecJobHdr(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recStepHdr
                    ProcessrecStepHdr(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recPreviewReady
                    ProcessrecPreviewReady(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recJobCounts
                    ProcessrecJobCounts(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recJobInf
                    ProcessrecJobInf(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recVersionsList
                    ProcessrecVersionsList(ptrRec)

                Case SyncAsyncMsgs.AgentMsg_RecType.recConnect
                    ' Remembers which agent connected. The cancel and run senders below do nothing
                    ' while SyncFilesAgent is Nothing, so a recConnect must arrive before they can
                    ' send.
                    SyncFilesAgent = Agent

                Case Else
                    ' An unexpected record type is logged by its enum name and then dropped.
                    cSPI.cSPILog.InsertMsg("Record type " & CType([Enum].Parse(GetType(SyncAsyncMsgs.AgentMsg_RecType), RecPrefix.RecType.ToString), SyncAsyncMsgs.AgentMsg_RecType).ToString & " Received and discarded", True, True)

            End Select

        Catch Excep As Exception
            cSyncCommon.DebugNotify(Excep, "", MsgBoxStyle.Critical)
        Finally
            InProgress = False
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' A task header is a fixed structure followed by two null-terminated UTF-16 strings. The
    ''' routine has no Try, so exceptions go to ProcessAsyncMsg's Catch.
    ''' </summary>
    Private Sub ProcessrecTaskHdr(ByRef recptr As IntPtr)

        Dim i As System.IntPtr
        Dim Stat1 As String
        Dim Stat2 As String
        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecTaskHdr", STACK_ONLY)
        Dim uSyncStatus As SyncAsyncMsgs.AgentMsg_TaskHdr =
            CType(Marshal.PtrToStructure(recptr, GetType(SyncAsyncMsgs.AgentMsg_TaskHdr)), SyncAsyncMsgs.AgentMsg_TaskHdr)
        ' The first string starts right after the structure. With Option Strict Off, the Int64 sum
        ' converts back to IntPtr.
        i = recptr.ToInt64 + Marshal.SizeOf(uSyncStatus)
        Stat1 = Marshal.PtrToStringUni(i)
        ' The second string starts LenStatus1 bytes after the first. For example, with the
        ' structure at P and size 16, Status1 is at P+16; LenStatus1 12 puts Status2 at P+28.
        i = i.ToInt64 + uSyncStatus.LenStatus1
        Stat2 = Marshal.PtrToStringUni(i)

        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(uSyncStatus.ToString & vbCrLf & "Status1=" & Stat1 & vbCrLf & "Status2=" & Stat2, True, True)
        ' The first task header of a run starts the job on the form side. Later headers only
        ' update the status text.
        If Not JobStarted Then
            StartJob()
        End If

        ' The status panel shows both status strings, separated by a space.
        StatusBar.Panels.Item("Status").Text = Stat1 & " " & Stat2
        cSPI.SPI_RoutinePop(nRoutineLevel)
    End Sub


    ''' <summary>
    ''' Records the execution id from a job header and logs the header. Exceptions are reported here
    ''' and do not propagate.
    ''' </summary>
    Private Sub ProcessrecJobHdr(ByRef recptr As IntPtr)

        Dim i As System.IntPtr
        Dim EntryValue As String
        Dim nRoutineLevel As Integer
        Try
            nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecJobHdr", STACK_ONLY)
            Dim uJobHdr As SyncAsyncMsgs.AgentMsg_JobHdr =
                CType(Marshal.PtrToStructure(recptr, GetType(SyncAsyncMsgs.AgentMsg_JobHdr)), SyncAsyncMsgs.AgentMsg_JobHdr)
            ExecId = uJobHdr.ExecId
            i = recptr.ToInt64 + Marshal.SizeOf(uJobHdr)
            EntryValue = Marshal.PtrToStringUni(i)
            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(uJobHdr.ToString, True, True)

        Catch Excep As Exception
            cSyncCommon.DebugNotify(Excep, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub

    ''' <summary>
    ''' A step header records the execution id, adds the step's relation to JobRelations and shows
    ''' the trailing string in the status panel.
    ''' </summary>
    Private Sub ProcessrecStepHdr(ByRef recptr As IntPtr)

        Dim nRoutineLevel As Integer
        Dim i As System.IntPtr
        Dim StepHdr As SyncAsyncMsgs.AgentMsg_StepHdr
        Dim EntryValue As String

        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecStepHdr", STACK_ONLY)

        StepHdr = CType(Marshal.PtrToStructure(recptr, GetType(SyncAsyncMsgs.AgentMsg_StepHdr)), SyncAsyncMsgs.AgentMsg_StepHdr)
        ExecId = StepHdr.ExecId
        ' A comma is added only once the list is non-empty, so relations 7 then 12 give "7,12"
        ' with no leading separator.
        If JobRelations.Length > 0 Then
            JobRelations.Append(",")
        End If
        JobRelations.Append(StepHdr.RelationId.ToString)
        ' The trailing UTF-16 string starts immediately after the fixed StepHdr structure.
        i = recptr.ToInt64 + Marshal.SizeOf(StepHdr)
        EntryValue = Marshal.PtrToStringUni(i)
        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(StepHdr.ToString, True, True)

        StatusBar.Panels.Item("Status").Text = EntryValue
        cSPI.SPI_RoutinePop(nRoutineLevel)
    End Sub

    ''' <summary>
    ''' Handles the agent's signal that preview data is ready.
    ''' </summary>
    Private Sub ProcessrecPreviewReady(ByVal RecPtr As IntPtr)

        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecPreviewReady", STACK_ONLY)
        Dim PreviewReady As SyncAsyncMsgs.AgentMsg_PreviewReady = _
                CType(Marshal.PtrToStructure(RecPtr, GetType(SyncAsyncMsgs.AgentMsg_PreviewReady)), SyncAsyncMsgs.AgentMsg_PreviewReady)
        If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(PreviewReady.ToString, True, True)

        'Job should be complete on Agent end. Wait for the token and refresh Fileview
        cSyncCommon.WaitForToken(PreviewReady.DBToken, 0)
        ' The file view is refreshed only after WaitForToken has returned for the record's
        ' database token, which is called with 0 as its second argument.
        PreviewIsReady()

        cSPI.SPI_RoutinePop(nRoutineLevel)
    End Sub

    ''' <summary>
    ''' Copies the agent's job counters into form fields and redraws the total panels.
    ''' </summary>
    Private Sub ProcessrecJobCounts(ByRef recptr As IntPtr)

        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecJobCounts", STACK_ONLY)

        Dim JobCountsStruc As SyncAsyncMsgs.AgentMsg_Counters = _
            CType(Marshal.PtrToStructure(recptr, GetType(SyncAsyncMsgs.AgentMsg_Counters)), _
                    SyncAsyncMsgs.AgentMsg_Counters)
        With JobCountsStruc
            NumErrors = .NumErrors
            NumExceptions = .NumExceptions
            ' The NumFiles array is indexed by slot. Slot 4 is files scanned, slots 0 and 1
            ' together are files to copy, slot 2 is delete and slot 3 is stamp.
            NumFilesScanned = .NumFiles(4)
            NumFilesToCopy = .NumFiles(0) + .NumFiles(1)
            NumFilesToDelete = .NumFiles(2)
            NumFilesToStamp = .NumFiles(3)
        End With
        ' The action total leaves out scanned files. For example, slots {5,3,2,1,40} give copy 8,
        ' delete 2, stamp 1, a total of 11, and 40 scanned.
        NumFiles = NumFilesToDelete + NumFilesToCopy + NumFilesToStamp

        DisplayTotalPanels()
        cSPI.SPI_RoutinePop(nRoutineLevel)
    End Sub

    ''' <summary>
    ''' From a progress record, only the bytes-copied figure is kept. SendrecRunFromPreview later
    ''' sends that figure back to the agent as NumBytes.
    ''' </summary>
    Private Sub ProcessrecJobInf(ByRef recptr As IntPtr)

        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecJobInf", STACK_ONLY)

        Dim ProgressStruc As SyncAsyncMsgs.AgentMsg_Progress = _
            CType(Marshal.PtrToStructure(recptr, GetType(SyncAsyncMsgs.AgentMsg_Progress)), _
                    SyncAsyncMsgs.AgentMsg_Progress)
        NumBytesToCopy = ProgressStruc.BytesCopied

        cSPI.SPI_RoutinePop(nRoutineLevel)
    End Sub

    ''' <summary>
    ''' Passes a versions list to the open version form. If no version form exists, ValidRec stays
    ''' False and the record is only logged as discarded.
    ''' </summary>
    Private Sub ProcessrecVersionsList(ByRef recptr As IntPtr)

        Dim ValidRec As Boolean
        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.ProcessrecVersionsList", STACK_ONLY)

        If Not (frmVersion Is Nothing) Then
            ValidRec = frmVersion.SetVersions(recptr)
        Else
            cSPI.cSPILog.InsertMsg("Version Form does not exist. Version record block discarded", True, True)
        End If
        ' GetVersion runs only when SetVersions accepted the record.
        If ValidRec Then frmVersion.GetVersion()

        cSPI.SPI_RoutinePop(nRoutineLevel)
    End Sub

    ''' <summary>
    ''' Sends recJobCanceled and then recDisconnect, with no payload, to the connected agent. A
    ''' failed send is only logged, and the disconnect is sent even if the cancel failed.
    ''' </summary>
    Private Sub SendrecCancelJob()

        Dim nRoutineLevel As Integer
        Try
            nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.SendrecCancelJob", STACK_ONLY)
            ' With no connected agent, nothing is sent. Finally still pops the routine level.
            If SyncFilesAgent Is Nothing Then Exit Sub
            If Not cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recJobCanceled, _
                                              System.IntPtr.Zero, _
                                              SyncFilesAgent.AgentConnect.AgentId.TargetGUID, _
                                              Nothing, _
                                              AgentPgmIDs.Unknown, _
                                              "", _
                                              0, _
                                              0, _
                                              "", _
                                              0) Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Error sending recCancelJob", True, True)
            End If
            If Not cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recDisconnect, _
                                              System.IntPtr.Zero, _
                                              SyncFilesAgent.AgentConnect.AgentId.TargetGUID, _
                                              Nothing, _
                                              AgentPgmIDs.Unknown, _
                                              "", _
                                              0, _
                                              0, _
                                              "", _
                                              0) Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Error sending recCancelJob", True, True)
            End If

        Catch Excep As Exception
            ' Unlike the receive handlers, exceptions are attached and rethrown to the caller.
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' Hands the previewed job over to be run. It sends the updated counts, then recRunFromPreview,
    ''' then recDisconnect, and finally starts a separate status program whose command line
    ''' identifies the job and the agent.
    ''' </summary>
    Private Sub SendrecRunFromPreview()

        Dim FileSyncArgs As New StringBuilder(128)
        Dim PreviewUpdatedCounts As SyncAsyncMsgs.AgentMsg_PreviewUpdatedCounts
        Dim BufLen As Integer
        Dim hBuffer As IntPtr
        Dim BufferPtr As IntPtr
        Dim SPIFileSync As Process
        Dim nRoutineLevel As Integer
        nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.SendrecRunFromPreview", STACK_ONLY)

        Try
            If SyncFilesAgent Is Nothing Then Exit Sub

            ' The counts come from the fields filled by ProcessrecJobCounts and ProcessrecJobInf.
            ' They are marshaled into a buffer from SPI_MemoryAllocate, and BufLen is passed as
            ' the payload length.
            PreviewUpdatedCounts.NumBytes = NumBytesToCopy
            PreviewUpdatedCounts.NumFiles = NumFiles
            BufLen = Marshal.SizeOf(PreviewUpdatedCounts)
            hBuffer = cSPI.SPI_MemoryAllocate(BufLen)
            Marshal.StructureToPtr(PreviewUpdatedCounts, hBuffer, False)

            If Not cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recPreviewUpdatedCounts, _
                                               hBuffer, _
                                               SyncFilesAgent.AgentConnect.AgentId.TargetGUID, _
                                               Nothing, _
                                               AgentPgmIDs.Unknown, _
                                               "", _
                                               0, _
                                               0, _
                                               "", _
                                               BufLen) Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Error sending recPreviewUpdatedCounts to SyncFiles.", True, True)
            End If
            If Not cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recRunFromPreview, _
                                               BufferPtr, _
                                               SyncFilesAgent.AgentConnect.AgentId.TargetGUID, _
                                               Nothing, _
                                               AgentPgmIDs.Unknown, _
                                               "", _
                                               0, _
                                               0, _
                                               "", _
                                               0) Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Error sending recRunFromPreview to SyncFiles.", True, True)
            End If
            If Not cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recDisconnect, _
                                               System.IntPtr.Zero, _
                                               SyncFilesAgent.AgentConnect.AgentId.TargetGUID, _
                                               Nothing, _
                                               AgentPgmIDs.Unknown, _
                                               "", _
                                               0, _
                                               0, _
                                               "", _
                                               0) Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Error sending recDisconnect to SyncFiles.", True, True)
            End If
            ' /XP always comes first, followed by /S with the quoted schedule name if one is set,
            ' or otherwise /R with the quoted relation name.
            FileSyncArgs.Append("/XP ")
            If ScheduleName.Length > 0 Then
                FileSyncArgs.Append("/S" & Chr(34) & ScheduleName & Chr(34))
            Else
                FileSyncArgs.Append("/R" & Chr(34) & RelationName & Chr(34))
            End If

            ' /TW takes precedence over /T when both trace options are set.
            If paramTraceWrap Then
                '/T parameter causes the message to wrap .
                FileSyncArgs.Append(" /TW")
            ElseIf paramTrace Then
                '/T parameter must be present otherwise FileSync pops up the command line if no log path defined
                FileSyncArgs.Append(" /T")
            End If

            ' The log folder switch is added only when a log folder is configured.
            If Len(cSPI.cSPILog.LogFolder) > 0 Then
                FileSyncArgs.Append(" /P" & Chr(34) & cSPI.cSPILog.LogFolder & Chr(34))
            End If

            ' The agent is identified by /2 (the GUID in "B" format, i.e. brace-wrapped and
            ' hyphenated), /3 its name, /4 its access name and /5 its port, each in quotes.
            FileSyncArgs.Append(" /2" & Chr(34))
            FileSyncArgs.Append(SyncFilesAgent.AgentConnect.AgentId.TargetGUID.ToString("B"))
            FileSyncArgs.Append(Chr(34))
            FileSyncArgs.Append(" /3" & Chr(34) & SyncFilesAgent.AgentName & Chr(34))
            FileSyncArgs.Append(" /4" & Chr(34) & SyncFilesAgent.AgentAccessName & Chr(34))
            FileSyncArgs.Append(" /5" & Chr(34) & SyncFilesAgent.AgentConnect.AgentPort & Chr(34))

            SPIFileSync = New Process
            Try
                SPIFileSync.StartInfo.WorkingDirectory = AppPath
                ' The executable name is the first four characters of the current program name
                ' plus "StatusD.exe". For example, a program named "ABCDSync" gives
                ' "ABCDStatusD.exe". Substring throws if the name is shorter than four characters.
                SPIFileSync.StartInfo.FileName = cSPI.SPI_ProgramName.Substring(0, 4) & "StatusD.exe"
                SPIFileSync.StartInfo.Arguments = FileSyncArgs.ToString
                SPIFileSync.StartInfo.ErrorDialog = False
                ' The program is started through the shell with the Open verb, relative to the
                ' working directory AppPath. ErrorDialog False suppresses the shell's own error
                ' dialog.
                SPIFileSync.StartInfo.UseShellExecute = True
                SPIFileSync.StartInfo.Verb = "Open"
                SPIFileSync.Start()
            Catch Excep As Exception
                cSPI.SPI_DebugNotify(Excep, SPI_Msg(3838), vbInformation)
                cSPI.cSPILog.InsertMsg("FileSyncArgs=" & FileSyncArgs.ToString & vbCrLf & _
                                    "WorkingDirectory=" & SPIFileSync.StartInfo.WorkingDirectory, True, True)
            End Try

        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            ' The counts buffer is freed only after all three sends have returned, whether or not
            ' they succeeded.
            cSPI.SPI_MemoryFree(hBuffer)
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' Sends a request for the stored versions of one file. The buffer holds the fixed
    ''' RequestVersions structure followed directly by FilePath as null-terminated UTF-16. The ByRef
    ''' arguments are only read.
    ''' </summary>
    Public Sub SendrecRequestVersions(ByRef RelationId As Integer, ByRef RootNumber As Integer, ByRef FilePath As String)

        Dim BufferPtr2 As IntPtr = Nothing
        Dim BufferPtr As IntPtr
        Dim RequestVersionsStruc As SyncAsyncMsgs.AgentMsg_RequestVersions
        Dim BufLen As Integer

        Dim nRoutineLevel As Integer
        Try
            nRoutineLevel = cSPI.SPI_RoutinePush("FSyncPreview.SendrecRequestVersions", STACK_ONLY)

            With RequestVersionsStruc
                .RelationId = RelationId
                .RootNumber = RootNumber
                ' This is a byte length that includes the terminator. For example, "C:\a.txt" has
                ' 8 characters, giving (8+1)*2 = 18 bytes.
                .LenFilePath = (FilePath.Length + 1) * 2
            End With

            'Add the header size to the variable length fields
            BufLen = Marshal.SizeOf(RequestVersionsStruc) + RequestVersionsStruc.LenFilePath
            BufferPtr = cSPI.SPI_MemoryAllocate(BufLen)

            'Move the structure to the first record
            BufferPtr2 = BufferPtr
            ' The structure is written at the start of the buffer. BufferPtr2 is then advanced
            ' past it, so the path lands immediately after the header, the same
            ' header-then-strings layout that the incoming handlers read.
            Marshal.StructureToPtr(RequestVersionsStruc, BufferPtr, False)
            'repoint BufferPtr2 to the next block to be added to the send buffer
            BufferPtr2 = BufferPtr2.ToInt64 + Marshal.SizeOf(RequestVersionsStruc)
            ' Copies exactly LenFilePath bytes of the path into the buffer.
            CopyMemoryString(BufferPtr2, FilePath, RequestVersionsStruc.LenFilePath)

            If Not cSyncAsyncMsgs.ASyncMsgSend(SyncAsyncMsgs.AgentMsg_RecType.recRequestVersions, _
                                               BufferPtr, _
                                               SyncFilesAgent.AgentConnect.AgentId.TargetGUID, _
                                               Nothing, _
                                               AgentPgmIDs.Unknown, _
                                               "", _
                                               0, _
                                               0, _
                                               "", _
                                               BufLen) Then
                If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg("Error sending recRequestVersions", True, True)
            End If
        Catch Excep As Exception
            SPI_AssertErrAttach(Excep, "", "")
            Throw
        Finally
            ' The buffer is freed only if allocation produced a non-zero pointer, on both the
            ' success path and the exception path.
            If Not BufferPtr.Equals(System.IntPtr.Zero) Then cSPI.SPI_MemoryFree(BufferPtr)
            cSPI.SPI_RoutinePop(nRoutineLevel)
        End Try
    End Sub


    ''' <summary>
    ''' Passes the first newly selected tree node to ProcessNodeClick and ignores an empty
    ''' selection.
    ''' </summary>
    Private Sub FolderTree_AfterSelect(ByVal sender As System.Object, _
                                       ByVal e As Infragistics.Win.UltraWinTree.SelectEventArgs) _
                                       Handles FolderTree.AfterSelect

        ' The static flag makes this handler ignore AfterSelect events raised again while
        ' ProcessNodeClick is still running, for example if it changes the tree selection.
        Static EventBusy_AfterGridSelChange As Boolean

        If EventBusy_AfterGridSelChange Then Exit Sub
        EventBusy_AfterGridSelChange = True

        If e.NewSelections.Count > 0 Then ProcessNodeClick(e.NewSelections(0))

        EventBusy_AfterGridSelChange = False

    End Sub
End Class
