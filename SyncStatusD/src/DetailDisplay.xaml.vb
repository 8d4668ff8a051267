#Region " Imports "

Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Timers
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Threading

Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Imports System.Data

Imports System.Windows.Media
Imports System.Windows.Media.Animation

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Interop

Imports Telerik
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Data
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib
Imports SPICommonLib
Imports SPIAgentSetLib

Imports SPIMsgManager

#End Region

Partial Public Class DetailDisplay
    Inherits Window

#Region " DetailDisplay Form Level Declarations "

    Private Const ModuleName As String = "DetailDisplay"

    Private WithEvents m_Timer As Timers.Timer
    Private m_ProcessTimer As SignalTimer


    ' Location of the job database.
    Private Structure DatabaseLocation
        Dim AgentGUID As Guid
        Dim JetPath As String
        Dim SQLServer As String
        Dim SQLDBName As String
    End Structure


    ' Holds the DataSets used for the FileLog status information, and the DataView used to display them in the Status Grid.
    Dim m_GridDataTables As New DBStatusDetail    ' Data tables updated from the Main thread, which is used by the GridView.
    Dim m_GridDataView As DataView
    Dim m_GridLockTables As New DBStatusDetail    ' Data tables used to contain information about Locked files. Displayed in second Grid.
    Dim m_GridLockView As DataView

    Dim m_OKToClose As Boolean


    Dim m_FreezeDisplay As Boolean

    Dim m_Initialized As Boolean

    ' This is set to a date in the future when the user points at the files grid. It prevents the refresh
    ' process from resetting the row detail while the pointer is over the Grid. This is because we don't
    ' want other status information to confuse the user when they are drilling down into more detail
    ' on a particular item.
    Dim m_ToolTipAllowRefresh As DateTime = #1/1/1900#
#End Region


#Region " Private Routines "

    ' ----------------------------------------------------------------------------------
    '   Name: InitializeForm
    '   Inputs:
    '
    '   Description:
    '     Initializes the form.
    '
    ' ----------------------------------------------------------------------------------
    Private Sub InitializeForm()

        Dim lc As New SyncStatusD.StatusCommunication
        Dim ioRtn As Integer

        Try

            ioRtn = cSPI.SPI_RoutinePush("DetailDisplay.InitializeForm", cSPI.SPI_NOFLAGS)

            MSyncStatusD.StatusLine1 = SPIMsgManager.SPI_Msg(cSyncStatMsgs.NotActive)

            ' Initialize some of the Global variables that need to be initialized at the start of each job.
            MSyncStatusD.frmStatus = Me
            MSyncStatusD.frmEntStatus = Me

            If SystemParameters.HighContrast Then
                cSPI.cSPILog.InsertMsg("Using High Contrast mode. ")
            End If

            ' We must initialize the Job Level Counts table, even if we are getting their status from a SPIAgent.
            Me.lblJobName.Text = " " & vbCrLf & " "
            JobCounts.Initialize()

            'initialize the Data view, and set the columns that will be displayed.
            ' This grid is initially sorted by how long the file has been active.
            Me.m_GridDataView = New DataView(m_GridDataTables.FileStatus, "", "Duration desc, FileName, SourcePath", DataViewRowState.CurrentRows)
            Me.gridFiles.ItemsSource = Me.m_GridDataView

            ' The lock grid is initially sorted by how long the lock has been active, then by Source Path and FileName.
            Me.m_GridLockView = New DataView(m_GridLockTables.FileStatus, "", "Duration desc, SourcePath, FileName", DataViewRowState.CurrentRows)
            Me.gridLockedFiles.ItemsSource = Me.m_GridLockView

            ' Read the Status Detail window size from the registry values.
            Me.RegistryValuesGet()

            ' Set up the control to prevent the run-away Pause Timer bug.
            MSyncStatusD.StartJobSent = DateTime.UtcNow

            Me.m_ProcessTimer = AddressOf Me.ProcessTimerEvent
            Me.m_Timer = New Timers.Timer
            Me.m_Timer.Interval = 1000

            ' Start the SyncFiles program.
            MSyncStatusD.cSyncAsyncMsgs = New SyncAsyncMsgsLib.SyncAsyncMsgs(cSPI, MSyncStatusD.cSyncCommon, AddressOf cSyncAsyncMsgs_MainThreadCallback,
                                           Nothing, MSyncStatusD.AgentTracingOn)

            If MSyncStatusD.g_ViaScheduler Then

                ' Make sure the job is started by the scheduler.
                MSyncStatusD.g_StartCmdOperands.Append(" /2""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentConnect.AgentId.TargetGUID.ToString("B"))
                MSyncStatusD.g_StartCmdOperands.Append(""" ")

                ' Using the new extended command line format allows us to pass the Status Detail Local Agent Name
                ' to the remote SyncFiles in addition to the Local Agent access name.
                MSyncStatusD.g_StartCmdOperands.Append(" /3""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentName)
                MSyncStatusD.g_StartCmdOperands.Append("""")

                MSyncStatusD.g_StartCmdOperands.Append(" /4""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentAccessName)
                MSyncStatusD.g_StartCmdOperands.Append("""")

                MSyncStatusD.g_StartCmdOperands.Append(" /5""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentConnect.AgentPort)
                MSyncStatusD.g_StartCmdOperands.Append(""" ")

                ' We must start the job via the scheduler.
                lc.LaunchJobViaSched(MSyncStatusD.g_SchedGuid, MSyncStatusD.g_SchedPort, MSyncStatusD.g_SchedAgentAccessName, "", 0, MSyncStatusD.g_StartCmdOperands)

            ElseIf MSyncStatusD.FromPreview Then

                ' If we started up from within the Agent Preview, use the job agent guid, port and access name obtained 
                ' from that Preview. We can start the status detail via any copy of SyncFiles that is on the network.
                lc.StartStatus(MSyncStatusD.JobServerName, 0, MSyncStatusD.JobAgentGUID, MSyncStatusD.JobAgentPort, MSyncStatusD.g_JobAgentAccessName)

            ElseIf MSyncStatusD.ActiveJob Then

                ' We know which job and agent we are monitoring.
                cSPI.cSPILog.InsertMsg("Getting status for an already active job")
                cSPI.cSPILog.InsertMsg("ActiveJobGUID = " & MSyncStatusD.JobAgentGUID.ToString("B"))
                cSPI.cSPILog.InsertMsg("JobAgent = " & MSyncStatusD.JobServerName)
                lc.StartStatus(MSyncStatusD.JobServerName, 0, MSyncStatusD.JobAgentGUID, MSyncStatusD.JobAgentPort, MSyncStatusD.g_JobAgentAccessName)

            ElseIf Len(MSyncStatusD.JobName) > 0 Then

                ' Pass our local agent information to the job.
                MSyncStatusD.g_StartCmdOperands.Append(" /2""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentConnect.AgentId.TargetGUID.ToString("B"))
                MSyncStatusD.g_StartCmdOperands.Append(""" ")

                MSyncStatusD.g_StartCmdOperands.Append(" /3""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentName)
                MSyncStatusD.g_StartCmdOperands.Append("""")

                MSyncStatusD.g_StartCmdOperands.Append(" /4""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentAccessName)
                MSyncStatusD.g_StartCmdOperands.Append("""")

                MSyncStatusD.g_StartCmdOperands.Append(" /5""")
                MSyncStatusD.g_StartCmdOperands.Append(MSyncStatusD.cSyncAsyncMsgs.AsyncAgentSet.LocalAgent.AgentConnect.AgentPort)
                MSyncStatusD.g_StartCmdOperands.Append(""" ")

                ' We must start the agent via our local copy of SyncFiles.
                Dim pth As String
                pth = SPIMsgManager.AppPath & "SyncFiles.exe"
                Dim psi As New System.Diagnostics.ProcessStartInfo
                psi.Arguments = MSyncStatusD.g_StartCmdOperands.ToString
                psi.FileName = pth
                psi.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal
                psi.WorkingDirectory = SPIMsgManager.AppPath
                cSPI.cSPILog.InsertMsg("Starting Process: " & pth & " " & MSyncStatusD.g_StartCmdOperands.ToString)
                System.Diagnostics.Process.Start(psi)

                MSyncStatusD.StartJobSent = DateTime.UtcNow

            End If

            ' could not start the timer until we were sure StartSyncFiles would work
            Me.m_Timer.Enabled = True
            Me.m_Timer.Start()

            m_Initialized = True

            ' Refresh the status detail display to show the current job counts.
            RefreshJobLevelDisplay()

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally

            cSPI.SPI_RoutinePop(ioRtn)

        End Try

    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    '   Name: SyncStatusDetail_Closed
    '   Inputs:
    '
    '   Description:
    '     Free resources when the form closes and stops timer.
    '
    ' ------------------------------------------------------------------------------------------------------------
    Private Sub SyncStatusDetail_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Closed
        Static CalledBefore As Boolean
        Dim lc As New SyncStatusD.StatusCommunication
        Dim ioRtn As Integer

        Try

            ioRtn = cSPI.SPI_RoutinePush("DetailDisplay.SyncStatusDetail_Closed", cSPI.SPI_NOFLAGS)

            If CalledBefore Then
                Exit Sub
            End If

            CalledBefore = True

            ' Send a message to the remote SyncFIles so it knows that we are no longer monitoring its progress.
            If MSyncStatusD.JobAgentGUID <> Guid.Empty Then lc.StopStatus(MSyncStatusD.JobAgentGUID)

            lc = Nothing

            Me.lblMessages.Text = SPIMsgManager.SPI_Msg(cSyncStatMsgs.CloseMsg)
            Me.RegistryValuesSet()

            If Not Me.m_Timer Is Nothing Then

                ' Disable the Process Timer
                Me.m_Timer.Stop()
                Me.m_Timer.Dispose()
                Me.m_Timer = Nothing

            End If

            cSPI.SPI_TerminateProgram = True

            If Not MSyncStatusD.cSyncAsyncMsgs Is Nothing Then
                MSyncStatusD.cSyncAsyncMsgs.Dispose()
                MSyncStatusD.cSyncAsyncMsgs = Nothing
            End If

            ' We have to dispose of the SyncCommon object before we close the log file.
            MSyncStatusD.cSyncCommon.Dispose()
            MSyncStatusD.cSyncCommon = Nothing

            cSPI.cSPILog.LogStop()

        Catch ex As Exception

            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            Throw

        Finally

            cSPI.SPI_RoutinePop(ioRtn)

        End Try

    End Sub

    ' ------------------------------------------------------------------------------------------------------------
    '   Name: DetailDisplay_Closing
    '   Inputs:
    '
    '   Description:
    '     Try to cancel any attempts to close WHILE processing the SyncFiles queue.
    '
    ' ------------------------------------------------------------------------------------------------------------
    Private Sub SyncStatusDetail_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim ioRtn As Integer

        Try

            ioRtn = cSPI.SPI_RoutinePush("DetailDisplaySyncStatusDetail_Closing.", cSPI.SPI_NOFLAGS)

            If Not Me.m_OKToClose Then

                ' Set terminate flag to True, to cancel additional processing.
                cSPI.SPI_TerminateProgram = True
                e.Cancel = True

            End If

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally

            cSPI.SPI_RoutinePop(ioRtn)

        End Try

    End Sub

    Private Sub SyncStatusDetail_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Initialized
        Dim ai As New AppInitialize
        Dim ioRtn As Integer

        Try

            cSPI = New SPICommonLib.SPICommon("EvriNor", cSPI.ProductIds.SyncStatusD, SPI_ProductVersion, SPI_AssemblyVersion, True, SPICommon.AgentPgmIDs.AgtSyncStatusD)

            If File.Exists(SPIMsgManager.AppPath & "MigratePro.exe") Then
                cSPI.ProductName = "MigratePro"
                cSPI.SPI_ProductId = cSPI.ProductIds.SyncStatusDMig
                Me.Title = "MigratePro Detailed Job Status"
                ' Change the icon to the MProSyncStatusD icon
                Dim uri As New Uri("pack://application:,,,/SyncStatusD;component/Resources/MProSyncStatusD.ico", UriKind.RelativeOrAbsolute)
                Me.Icon = CType(System.Windows.Media.Imaging.BitmapFrame.Create(uri), ImageSource)
                Me.btnEntStatus.Visibility = System.Windows.Visibility.Collapsed
                Me.mnuEntStatus.Visibility = System.Windows.Visibility.Collapsed
            End If

            cSPI.cSPILog.LogFileNamePrefix = cSPI.ProcessAndThreadId & " SyncStatusD"

            ioRtn = cSPI.SPI_RoutinePush("DetailDisplay.SyncStatusDetail_Initialized", cSPI.SPI_NOFLAGS)

            Dim ManagedThreadId As Integer = Thread.CurrentThread.ManagedThreadId
            System.Threading.Thread.CurrentThread.Name = "Main Thread"

            If ai.AppInit Then
                ai = Nothing
            Else
                Me.Close()
                Exit Sub
            End If

            Me.InitializeForm()

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally

            cSPI.SPI_RoutinePop(ioRtn)

        End Try

    End Sub

    Private Sub RefreshJobLevelDisplay()
        Dim lc As Integer, HaveSharedLocks As Boolean

        Static m_InBackRefresh As Boolean
        Static m_IsAgentAttached As Boolean
        Static PrevQueuedEventMsg As String
        Static PrevQueuedRetryMsg As String

        ' We can see if this display is frozen from the User Interface thread, so don't lose reaction time
        ' by transferring to a different thread before checking to see if we need to skip processing. 
        If m_FreezeDisplay Then
            Exit Sub
        End If

        ' We are using a Timer for two different transfer to the UI thread. The Process Timer Event and 
        ' a procedure that handles the selection of a single row when the user hovers over it. For Processing
        ' the timer event we want to bail out immediately if we are trying to use the lock, and process 
        ' out own timer event when the lock is released. For the row selection we don't want to wait since
        ' it is an important function. Since only one user can be pointing at the file grid, and only once
        ' can only have one row selected in the grid at a time, it is unlikely that these two events can be
        ' simultaneous except when the "Pause" is released. Even if it is there is no harm in having all
        ' but the pause be blocked and the other WILL step in.
        If m_InBackRefresh = False Then

            ' We don't want this, but we want the row selection event from the Grid View to block the below code. In that
            ' case we want to abort the row selection and allow the background refresh to occur.
            If m_ToolTipAllowRefresh <> #1/1/1900# AndAlso DateTime.UtcNow < m_ToolTipAllowRefresh Then
                Exit Sub
            End If
            m_InBackRefresh = True

            Try

                ' Make sure the main thread is also locked at the same time that we are. 
                ' We don't want to move any data while the main thread is trying to access the same data. 
                MSyncStatusD.cSyncAsyncMsgs.LockLists()

                lc = cSPI.SPI_RoutinePush("DetailDisplay.RefreshJobLevelDisplay", cSPI.SPI_NOFLAGS)

                ' Lock this status data so only we can change the information.
                m_LockStatusDetail.WaitOne()

                HaveSharedLocks = MSyncStatusD.g_HaveSharedLocks
                MSyncStatusD.g_HaveSharedLocks = True
                If MSyncStatusD.JobPctComplete = 100 Then
                    m_GridDataTables.FileStatus.Clear()
                    m_GridLockTables.FileStatus.Clear()
                End If

                ' The m_GridDataTables table data is directly connected to the Grid, so all is immediately
                ' reflected in the grid as it is updated.
                m_GridDataTables.FileStatus.AcceptChanges()

                ' The temporary tables need to be synchronized with the above, so when we merge from them, 
                ' we simply accept what is already here instead of trying to apply the same changes twice.
                Dim Changes As DBStatusDetail.FileStatusDataTable = m_AsyncTables.FileStatus.GetChanges()
                If Not Changes Is Nothing Then

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Merging {0} changes from m_AsyncTables. ", Changes.Rows.Count))
                    End If

                    Try
                        m_GridDataTables.FileStatus.Merge(Changes)
                    Catch exInvalidOp As InvalidOperationException
                        ' This changes the time stamps on our information, but allows us to keep running.
                        cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, exInvalidOp, "")
                        m_GridDataTables.FileStatus.Clear()
                        m_AsyncTables.FileStatus.AcceptChanges()
                        m_GridDataTables.FileStatus.Merge(m_AsyncTables.FileStatus)
                    Catch ex As Exception
                        Throw
                    End Try
                    m_AsyncTables.FileStatus.AcceptChanges()
                End If

                ' The m_GridLockTables table data is directly connected to the Grid, so all is immediately
                ' reflected as it is updated.
                m_GridLockTables.FileStatus.AcceptChanges()

                ' The temporary tables need to be synchronized with the above, so when we merge from them, 
                ' we simply accept what is already here instead of trying to apply the same changes twice.
                Changes = m_AsyncLockTables.FileStatus.GetChanges()
                If Not Changes Is Nothing Then

                    If cSPI.cSPILog.LogIsActive Then
                        cSPI.cSPILog.InsertMsg(String.Format("Merging {0} changes from m_AsyncLockTables. ", Changes.Rows.Count))
                    End If

                    Try
                        m_GridLockTables.FileStatus.Merge(Changes)
                    Catch exInvalidOp As InvalidOperationException
                        ' This changes the time stamps on our information, but allows us to keep running.
                        cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, exInvalidOp, "")
                        m_GridLockTables.FileStatus.Clear()
                        m_AsyncLockTables.FileStatus.AcceptChanges()
                        m_GridLockTables.FileStatus.Merge(m_AsyncLockTables.FileStatus)
                    Catch ex As Exception
                        Throw
                    End Try
                    m_AsyncLockTables.FileStatus.AcceptChanges()
                End If

                ' If we have one or more open files to display then turn on the Display. Otherwise,
                ' this looks like a bug.
                If Me.m_GridLockTables.FileStatus.Rows.Count > 0 AndAlso Me.gridPanes.RowDefinitions(2).ActualHeight = 0 Then
                    ' Turn on the lock display if we have an active lock.
                    Me.gridPanes.RowDefinitions(2).Height = New GridLength(1, GridUnitType.Star)
                End If

                'this changes on each refresh
                Me.lblServerName.Text = MSyncStatusD.JobServerName

                If Len(MSyncStatusD.StepName) > 0 Then
                    ' If the Step Name is no different than the Job Name, don't display the Step Name.
                    ' If we are doing a BlockCopy Job, don't display the Step Number. It is pointless and would just confuse the user.
                    If (MSyncStatusD.StepName <> MSyncStatusD.JobName) OrElse (MSyncStatusD.NumSteps > 1) Then
                        If MSyncStatusD.NumSteps > 1 AndAlso MSyncStatusD.JobType <> SyncObjectTypes.BlockCopy Then
                            Me.lblJobName.Text = MSyncStatusD.JobName & vbCrLf & MSyncStatusD.StepName & String.Format(" (Step {0} of {1})", MSyncStatusD.StepNumber, MSyncStatusD.NumSteps)
                        Else
                            Me.lblJobName.Text = MSyncStatusD.JobName & vbCrLf & MSyncStatusD.StepName
                        End If
                    Else
                        Me.lblJobName.Text = MSyncStatusD.JobName & vbCrLf & " "
                    End If
                Else
                    ' We didn't get a StepName, do this the old way.
                    Me.lblJobName.Text = MSyncStatusD.JobName & vbCrLf & " "
                End If
                Me.lblFolderExam.Text = MSyncStatusD.JobCurrentFolder
                Me.lblFolderExam.ToolTip = MSyncStatusD.JobCurrentFolder
                If Len(MSyncStatusD.JobCurrentFolder) > 0 Then
                    Me.lblFolderExamTag.Visibility = System.Windows.Visibility.Visible
                Else
                    Me.lblFolderExamTag.Visibility = System.Windows.Visibility.Hidden
                End If

                Me.lblMessages.Text = MSyncStatusD.StatusLine1 & vbCrLf & MSyncStatusD.StatusLine2

                Me.lblNumScanned.Text = (MSyncStatusD.JobCounts.NumFiles(4) + MSyncStatusD.JobCounts.NumDirs(4)).ToString("#,##0")
                Me.lblActiveActions.Text = MSyncStatusD.JobActiveActions.ToString("#,##0")
                Me.lblActionsQueued.Text = MSyncStatusD.JobQueuedActions.ToString("#,##0")
                If MSyncStatusD.JobQueuedActions = 0 Then
                    Me.lblActionsQueuedTag.ToolTip = Nothing
                    Me.lblActionsQueuedTag.Text = "Actions Queued"
                Else
                    Dim tmp As String = MSyncStatusD.QueuedEventList.ToString
                    If Len(tmp) = 0 Then
                        Me.lblActionsQueuedTag.ToolTip = Nothing
                        Me.lblActionsQueuedTag.Text = "Actions Queued"
                    ElseIf tmp <> PrevQueuedEventMsg Then
                        Me.lblActionsQueuedTag.ToolTip = tmp
                        PrevQueuedEventMsg = tmp
                        Me.lblActionsQueuedTag.Text = "Actions Queued" & "*"
                    End If
                End If

                Me.lblNumAdded.Text = (MSyncStatusD.JobCounts.NumFiles(0) + MSyncStatusD.JobCounts.NumDirs(0)).ToString("#,##0")
                Me.lblNumReplaced.Text = (MSyncStatusD.JobCounts.NumFiles(1) + MSyncStatusD.JobCounts.NumDirs(1)).ToString("#,##0")
                Me.lblNumAltered.Text = (MSyncStatusD.JobCounts.NumFiles(3) + MSyncStatusD.JobCounts.NumDirs(3)).ToString("#,##0")
                Me.lblNumRemoved.Text = (MSyncStatusD.JobCounts.NumFiles(2) + MSyncStatusD.JobCounts.NumDirs(2)).ToString("#,##0")

                If MSyncStatusD.JobCounts.NumExceptions > 0 AndAlso Me.lblNumExceptions.Text = "0" Then
                    Me.gridExceptions.Background = New SolidColorBrush(Colors.LightYellow)
                End If
                Me.lblNumExceptions.Text = MSyncStatusD.JobCounts.NumExceptions.ToString("#,##0")
                If MSyncStatusD.JobCounts.NumErrors > 0 AndAlso Me.lblNumErrors.Text = "0" Then
                    Me.gridErrors.Background = New SolidColorBrush(Colors.LightPink)
                End If
                Me.lblNumErrors.Text = MSyncStatusD.JobCounts.NumErrors.ToString("#,##0")

                ' Break this down into separate pieces in case we want to break this up later.
                Dim CrntCount As Long = MSyncStatusD.JobCounts.NumJrnlProcessed + MSyncStatusD.JobCounts.NumJrnlSkipped
                Me.lblNumEvents.Text = CrntCount.ToString("#,##0")
                Me.lblNumRetriesQueued.Text = MSyncStatusD.JobCounts.NumQueuedForRetry.ToString("#,##0")
                If MSyncStatusD.QueuedRetryList.Length = 0 Then
                    Me.lblNumRetriesQueuedTag.ToolTip = Nothing
                    Me.lblNumRetriesQueuedTag.Text = "Retries Queued"
                Else
                    Dim tmp As String = MSyncStatusD.QueuedRetryList.ToString
                    If tmp <> PrevQueuedRetryMsg Then
                        Me.lblNumRetriesQueuedTag.ToolTip = tmp
                        PrevQueuedRetryMsg = tmp
                        Me.lblNumRetriesQueuedTag.Text = "Retries Queued" & "*"
                    End If
                End If
                ' Only rebuild the scan count tool tip when the number of scans changes.
                Static PrevScanCount As Integer = -1

                Dim ScanCount As Integer = MSyncStatusD.JobCounts.NumFolderScans + MSyncStatusD.JobCounts.NumSubfolderScans + MSyncStatusD.JobCounts.NumFullScans
                Me.lblNumScans.Text = ScanCount.ToString("#,##0")

                If ScanCount <> PrevScanCount Then
                    PrevScanCount = ScanCount

                    ' Set up a tool tip with a helpful explanations.
                    Dim gridTip As New System.Windows.Controls.ToolTip
                    Dim gridCont As New Grid
                    Dim columnDef As New ColumnDefinition()
                    gridCont.ColumnDefinitions.Add(columnDef)
                    columnDef = New ColumnDefinition
                    gridCont.ColumnDefinitions.Add(columnDef)
                    Dim rowDef As New RowDefinition
                    gridCont.RowDefinitions.Add(rowDef)
                    rowDef = New RowDefinition
                    gridCont.RowDefinitions.Add(rowDef)
                    rowDef = New RowDefinition
                    gridCont.RowDefinitions.Add(rowDef)

                    Dim FullScansCnt As New TextBlock
                    FullScansCnt.Text = MSyncStatusD.JobCounts.NumFullScans.ToString("#,##0")
                    FullScansCnt.HorizontalAlignment = HorizontalAlignment.Right
                    FullScansCnt.Padding = New Thickness(4)
                    Grid.SetRow(FullScansCnt, 0)
                    Grid.SetColumn(FullScansCnt, 0)
                    gridCont.Children.Add(FullScansCnt)
                    Dim FullScansLabel As New TextBlock
                    FullScansLabel.Text = "Full Root Folder Scans"
                    FullScansLabel.Padding = New Thickness(4)
                    Grid.SetRow(FullScansLabel, 0)
                    Grid.SetColumn(FullScansLabel, 1)
                    gridCont.Children.Add(FullScansLabel)

                    Dim SubScansCnt As New TextBlock
                    SubScansCnt.Text = MSyncStatusD.JobCounts.NumSubfolderScans.ToString("#,##0")
                    SubScansCnt.Padding = New Thickness(4)
                    SubScansCnt.HorizontalAlignment = HorizontalAlignment.Right
                    Grid.SetRow(SubScansCnt, 1)
                    Grid.SetColumn(SubScansCnt, 0)
                    gridCont.Children.Add(SubScansCnt)
                    Dim SubScansLabel As New TextBlock
                    SubScansLabel.Text = "Folder and Subfolder Scans"
                    SubScansLabel.Padding = New Thickness(4)
                    Grid.SetRow(SubScansLabel, 1)
                    Grid.SetColumn(SubScansLabel, 1)
                    gridCont.Children.Add(SubScansLabel)

                    Dim FolderScansCnt As New TextBlock
                    FolderScansCnt.Text = MSyncStatusD.JobCounts.NumFolderScans.ToString("#,##0")
                    FolderScansCnt.Padding = New Thickness(4)
                    FolderScansCnt.HorizontalAlignment = HorizontalAlignment.Right
                    Grid.SetRow(FolderScansCnt, 2)
                    Grid.SetColumn(FolderScansCnt, 0)
                    gridCont.Children.Add(FolderScansCnt)
                    Dim FolderScansLabel As New TextBlock
                    FolderScansLabel.Text = "Single Folder Scans"
                    FolderScansLabel.Padding = New Thickness(4)
                    Grid.SetRow(FolderScansLabel, 2)
                    Grid.SetColumn(FolderScansLabel, 1)
                    gridCont.Children.Add(FolderScansLabel)

                    gridTip.Content = gridCont
                    Me.lblNumScans.ToolTip = gridTip
                    Me.lblNumScansTag.ToolTip = gridTip
                    If ScanCount > 0 Then
                        Me.lblNumScansTag.Text = "Folder Scans" & "*"
                    End If
                End If

                Dim BytesCopied As Long = MSyncStatusD.JobBytesCopied, BytesTransmitted As Long = MSyncStatusD.JobBytesTransmitted
                For Each Row As DBStatusDetail.FileStatusRow In m_GridDataTables.FileStatus.Rows
                    With Row
                        If .RowState <> DataRowState.Deleted Then
                            If Not IsDBNull(.BytesCopied) Then BytesCopied += .BytesCopied
                            If Not IsDBNull(.BytesTransmitted) Then BytesTransmitted += .BytesTransmitted
                        End If
                    End With
                Next

                For Each Row As DBStatusDetail.FileStatusRow In m_GridLockTables.FileStatus.Rows
                    With Row
                        If .RowState <> DataRowState.Deleted Then
                            .Duration = RoundSeconds(DateTime.UtcNow - .StartTime)
                        End If
                    End With
                Next

                Me.lblBytesCopied.Text = cSPI.SPI_FormatByteCount(BytesCopied, False, False, False)
                Dim TransSavings As Double = 0
                If BytesCopied > BytesTransmitted AndAlso BytesCopied > 0 AndAlso BytesTransmitted > 0 Then

                    ' No decimals in order to keep the size smaller. This is now % savings instead of pct copy.
                    TransSavings = (BytesCopied - BytesTransmitted) / BytesCopied

                    ' Cap the savings at 99% so the display never suggests that nothing was transmitted.
                    If TransSavings > 0.99 Then TransSavings = 0.99
                End If
                Me.lblTransSavings.Text = TransSavings.ToString("P0")
                Me.lblTransSavings.ToolTip = "Percentage of data bytes that did not need to be transmitted due to the use of SPIAgents. " & vbCrLf &
                                    String.Format("{0} bytes were transmitted via SPIAgents, including overhead.", cSPI.SPI_FormatByteCount(BytesTransmitted, False, False, False)) & vbCrLf &
                                    "The total will be smaller than the bytes copied due to compression and delta processing. " & vbCrLf &
                                    "Copying to local and UNC paths do not involve a transmission. "
                Me.lblTransSavingsTag.ToolTip = Me.lblTransSavings.ToolTip
                Me.lblTransSavingsTag.Text = "Transmission Savings" & "*"

                Me.lblNumLocked.Text = m_NumActiveLocks.ToString("#,##0")
                If MSyncStatusD.JobPctComplete = 100 Then
                    Dim etime As TimeSpan = MSyncStatusD.JobDuration
                    etime = RoundSeconds(etime)
                    Me.lblElapsed.Text = etime.ToString
                    CommandManager.InvalidateRequerySuggested()    ' Re-query status of commands requiring an active job.

                ElseIf MSyncStatusD.JobStartTime <> Nothing Then
                    Dim etime As TimeSpan = DateTime.UtcNow.Subtract(MSyncStatusD.JobStartTime)
                    etime = RoundSeconds(etime)
                    Me.lblElapsed.Text = etime.ToString
                End If

                ' See if we need to make this status window is still tied to the active main window.
                ' If not adjust the Stop/Start button status.
                If m_IsAgentAttached <> MSyncStatusD.cSyncAsyncMsgs.IsAgentAttached(MSyncStatusD.JobAgentGUID) Then
                    m_IsAgentAttached = MSyncStatusD.cSyncAsyncMsgs.IsAgentAttached(MSyncStatusD.JobAgentGUID)
                    CommandManager.InvalidateRequerySuggested()
                End If

            Catch ex As Exception
                SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

            Finally
                ' Restore the previous shared lock state.
                MSyncStatusD.g_HaveSharedLocks = HaveSharedLocks

                m_LockStatusDetail.ReleaseMutex()
                cSPI.SPI_RoutinePop(lc)
                m_InBackRefresh = False

                ' Release our lock.
                MSyncStatusD.cSyncAsyncMsgs.UnlockLists()

            End Try
        End If

    End Sub

    ' ---------------------------------------------------------------------------------
    '   Name: RegistryValuesGet
    '   Inputs:
    '
    '   Description:
    '     Open registry and load width, height and state of form.
    '
    ' ---------------------------------------------------------------------------------
    Private Sub RegistryValuesGet()
        Dim RegKeyRoot As RegistryKey = Nothing
        Dim iRtn As Integer

        Try
            Dim HeightVal As Integer, WidthVal As Integer, StateVal As Integer

            iRtn = cSPI.SPI_RoutinePush("DetailDisplay.RegistryValuesGet", cSPI.SPI_NOFLAGS)

            ' Open Current User's Registry Key for the Product.
            RegKeyRoot = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\SyncStatusD", False)
            If RegKeyRoot Is Nothing Then
                RegKeyRoot = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\SyncStatusD")
                If RegKeyRoot Is Nothing Then
                    cSPI.SPI_ErrAttach(1010, SPIMsgManager.SPI_Msg(SPIMsgManager.cSPI.cSPIMsgCodes.ErrRegistryRead) & cSPI.ProductRegBaseKey & "\SyncStatusD", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise()
                End If
            End If

            Me.WindowState = WindowState.Normal

            Try

                HeightVal = CInt(RegKeyRoot.GetValue("WinHeight", 0))
                If HeightVal > 0 Then
                    Me.Height = HeightVal
                End If

                WidthVal = CInt(RegKeyRoot.GetValue("WinWidth", 0))
                If WidthVal > 0 Then
                    Me.Width = WidthVal
                End If

                StateVal = CInt(RegKeyRoot.GetValue("WinStateNum", 0))
                If StateVal = CInt(WindowState.Maximized) Then Me.WindowState = WindowState.Maximized

            Catch ex As Exception
                SPIMsgManager.SPI_AssertErrAttach(ex, "", "")

            End Try

            Me.gridPanes.RowDefinitions(2).Height = New GridLength(0)

        Catch ex As Exception
            MSyncStatusD.cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", ex)

        Finally
            If Not RegKeyRoot Is Nothing Then
                RegKeyRoot.Close()
                RegKeyRoot = Nothing
            End If

            cSPI.SPI_RoutinePop(iRtn)

        End Try

    End Sub

    ' ------------------------------------------------------------------------------
    '   Name: RegistryValuesSet
    '   Inputs:
    '
    '   Description:
    '     Open registry and save width, height and state of form.
    '
    ' ------------------------------------------------------------------------------
    Private Sub RegistryValuesSet()
        Dim RegKeyRoot As RegistryKey = Nothing
        Dim iRtn As Integer

        Try

            iRtn = cSPI.SPI_RoutinePush("DetailDisplay.RegistryValuesSet", cSPI.SPI_NOFLAGS)

            ' Open Registry Key for the Product so we can store some information there.
            RegKeyRoot = Registry.CurrentUser.OpenSubKey(cSPI.ProductRegBaseKey & "\SyncStatusD", True)
            If RegKeyRoot Is Nothing Then
                RegKeyRoot = Registry.CurrentUser.CreateSubKey(cSPI.ProductRegBaseKey & "\SyncStatusD")
                If RegKeyRoot Is Nothing Then
                    cSPI.SPI_ErrAttach(1010, SPIMsgManager.SPI_Msg(SPIMsgManager.cSPI.cSPIMsgCodes.ErrRegistryRead) & cSPI.ProductRegBaseKey & "\SyncStatusD", True, False, -1, False, 0, 0, Nothing, "")
                    cSPI.SPI_ErrRaise()
                End If
            End If

            If Me.WindowState = WindowState.Normal Then
                RegKeyRoot.SetValue("WinHeight", Me.Height)
                RegKeyRoot.SetValue("WinWidth", Me.Width)
            End If
            RegKeyRoot.SetValue("WinStateNum", CInt(Me.WindowState))

        Catch ex As Exception
            MSyncStatusD.cSyncCommon.DebugNotify("", MsgBoxStyle.OkOnly, True, "", "", ex)

        Finally
            If Not RegKeyRoot Is Nothing Then
                RegKeyRoot.Close()
                RegKeyRoot = Nothing
            End If

            cSPI.SPI_RoutinePop(iRtn)

        End Try

    End Sub

    ' ------------------------------------------------------------------------------
    '   Name: TimerElapsed_Elapsed
    '   Inputs:
    '
    '   Description:
    '     Run the processing of SyncFiles events on the user interface thread.
    ' 
    ' ------------------------------------------------------------------------------
    Private Delegate Function SignalTimer() As Boolean

    Private Sub TimerElapsed_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_Timer.Elapsed
        ' Signal to run the processing - see code below
        ' Added to avoid multi-threaded access to variables and controls.
        Me.m_Timer.Enabled = False

        ' Only set this to true if the Dispatcher thread was able to run the process timer event code uninterrupted.
        If CBool(Me.Dispatcher.Invoke(Me.m_ProcessTimer)) AndAlso Not Me.m_Timer Is Nothing Then
            Me.m_Timer.Enabled = True
        End If

    End Sub

    ' ----------------------------------------------------------------------------------
    '   Name: ProcessTimer_Event
    '   Inputs:
    '
    '   Description:
    '     Update the status shown on the screen.
    '
    ' ----------------------------------------------------------------------------------
    Private Function ProcessTimerEvent() As Boolean
        Dim ExitTimerProcessing As Boolean

        Try

            If cSPI.SPI_TerminateProgram Then
                Me.m_OKToClose = True
                ExitTimerProcessing = True
                Me.Close()
                Exit Function
            End If

            ' We don't want the Status Detail program to disappear because the Scheduler hasn't yet started the job.
            ' -----------------------------------------------------------------
            If MSyncStatusD.StartJobSent <> Nothing Then
                If MSyncStatusD.g_ViaScheduler Then
                    If Len(MSyncStatusD.g_JobAgentAccessName) > 0 Then
                        ' A remote SyncFiles just contacted the Status Detail
                        ' Stop following Scheduler and follow the SyncFiles process only.
                        MSyncStatusD.g_ViaScheduler = False
                        Dim StatusClient As SyncStatusD.StatusCommunication
                        StatusClient = New SyncStatusD.StatusCommunication
                        StatusClient.StartStatus(MSyncStatusD.JobServerName, 0, MSyncStatusD.JobAgentGUID, MSyncStatusD.JobAgentPort, MSyncStatusD.g_JobAgentAccessName)
                    End If

                ElseIf DateDiff(DateInterval.Second, MSyncStatusD.StartJobSent, DateTime.UtcNow) > 60 Then
                    ' We have timed out waiting for the job to start.
                    ExitTimerProcessing = True
                    cSPI.cSPILog.InsertMsg("The job initialization timed out.")
                    If Not Me.m_Timer Is Nothing Then
                        Me.m_Timer.Enabled = False
                    End If
                    cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(4212) & SPIMsgManager.SPI_Msg(cSyncStatMsgs.ClosingMsg), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(3836), MsgBoxResult.Cancel)
                    Me.lblMessages.Text = SPIMsgManager.SPI_Msg(4389) & SPIMsgManager.SPI_Msg(cSyncStatMsgs.ClosingMsg)
                    ' Stop updating the Status Detail display - we are not active.
                    MSyncStatusD.ActiveJob = False
                    MSyncStatusD.JobAgentGUID = Guid.Empty
                    MSyncStatusD.StartJobSent = Nothing
                End If

            Else
                ' Timeout if code is still running after disconnect from agent.
                If DateDiff(DateInterval.Second, MSyncStatusD.LastPingTime, DateTime.UtcNow) > 60 Then
                    If MSyncStatusD.JobPctComplete < 100 Then
                        If MSyncStatusD.JobAgentGUID <> Guid.Empty Then
                            Dim lc As New StatusCommunication
                            If lc.SendPingToAgent(MSyncStatusD.JobAgentGUID) Then
                                ' Issue the ping and hope again.
                                MSyncStatusD.LastPingTime = DateTime.UtcNow
                            Else
                                ExitTimerProcessing = True
                                MSyncStatusD.JobAgentGUID = Guid.Empty
                                Me.lblMessages.Text = SPIMsgManager.SPI_Msg(cSyncStatMsgs.Timeout) & SPIMsgManager.SPI_Msg(cSyncStatMsgs.ClosingMsg)

                            End If
                        End If
                    End If
                End If

                If MSyncStatusD.JobPctComplete = 100 Then
                    ' We have shutdown SyncFiles. Disable the Timer Event.
                    If Not Me.m_Timer Is Nothing Then
                        Me.m_Timer.Enabled = False
                    End If

                ElseIf MSyncStatusD.JobStartTime <> Nothing Then
                    ' As soon as we have retrieved the Start Time of the Job from SyncFiles, we can start
                    ' calculating the Elapsed time and the Duration of the locked files. We cannot use Now()
                    ' in the code that calculates the Duration and Start Time because the Agent may be on a 
                    ' different machine than this program is running on. 
                    Dim etime As TimeSpan = DateTime.UtcNow.Subtract(MSyncStatusD.JobStartTime)
                    etime = RoundSeconds(etime)
                    Me.lblElapsed.Text = etime.ToString
                    ' Update the locked file duration times.
                    Try

                        ' Lock the detail status users before using it.
                        m_LockStatusDetail.WaitOne()

                        For Each Row As DBStatusDetail.FileStatusRow In Me.m_GridLockTables.FileStatus.Rows
                            With Row
                                If .RowState <> DataRowState.Deleted Then
                                    .Duration = RoundSeconds(DateTime.UtcNow - .StartTime)
                                End If
                            End With
                        Next

                    Catch ex As Exception

                        Throw

                    Finally
                        m_LockStatusDetail.ReleaseMutex()

                    End Try

                End If
            End If

            ' Process events from the Async Msg queue...
            RefreshJobLevelDisplay()

        Catch ex As Exception

            ' We errored in the background thread. Log the information just no worries.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_LogEvent(SPIMsgManager.SPI_Msg(2357) & vbCrLf & SPIException.SPI_ExceptionMessage(ex), EventLogEntryType.Warning)

        Finally
            If ExitTimerProcessing Then
                ProcessTimerEvent = False
                Me.m_OKToClose = True
            Else
                ProcessTimerEvent = True
            End If
        End Try

    End Function

#End Region


#Region " Control Event Routines "

    Private Sub btnResetGrid_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ioRtn As Integer

        Try
            ioRtn = cSPI.SPI_RoutinePush("DetailDisplay.btnResetGrid_Click", cSPI.SPI_NOFLAGS)

            ' Clear the grid layouts
            For Each clm As Telerik.Windows.Controls.GridViewColumn In Me.gridFiles.Columns
                clm.Width = New GridViewLength(0)
                clm.Width = GridViewLength.Auto
            Next

            ' Clear the grid layouts
            For Each clm As Telerik.Windows.Controls.GridViewColumn In Me.gridLockedFiles.Columns
                clm.Width = New GridViewLength(0)
                clm.Width = GridViewLength.Auto
            Next

        Catch ex As Exception

            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(ioRtn)

        End Try

    End Sub

    Private Sub CmdStop_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lc As Integer
        lc = cSPI.SPI_RoutinePush("DetailDisplay.CmdStop_Executed", cSPI.SPI_NOFLAGS)
        Try
            If Not MSyncStatusD.cSyncAsyncMsgs.IsAgentAttached(MSyncStatusD.JobAgentGUID) Then
                cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopRmtAgent), MSyncStatusD.JobName), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopAgtTitle), MsgBoxResult.Cancel)
                MSyncStatusD.JobAgentGUID = Guid.Empty
                Exit Sub
            End If
            ' v5.00 Was SyncFilesStatusType.SYNCCANCELJOB, Get a Yes/No Response from the user
            Dim iJobDesc As New SPICancelJob()
            Dim Reply As MSyncStatusD.SyncCancelChoices = iJobDesc.GetUserResponse(MSyncStatusD.JobType = SyncObjectTypes.BlockCopy)
            iJobDesc = Nothing

            Dim bSuccess As Boolean
            Select Case Reply
                Case MSyncStatusD.SyncCancelChoices.CancelSkipJob
                    ' Stop all of the steps in the specified Job ID.
                    bSuccess = MSyncStatusD.cSyncAsyncMsgs.SendCancel(MSyncStatusD.JobAgentGUID, 0, MSyncStatusD.JobExecId, "", "")

                Case MSyncStatusD.SyncCancelChoices.CancelSkipStep
                    ' v5.00
                    ' Stop the current relation of the specified Job ID.
                    bSuccess = MSyncStatusD.cSyncAsyncMsgs.SendCancel(MSyncStatusD.JobAgentGUID, MSyncStatusD.CurRelationId, MSyncStatusD.JobExecId, "", "")

                Case Else
                    Exit Sub

            End Select

            ' Inform the user.
            If Not bSuccess Then
                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopSyncCancel), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If

        Catch ex As Exception
            MSyncStatusD.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub CmdStop_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        e.CanExecute = (m_Initialized = True) AndAlso (MSyncStatusD.JobPctComplete <> 100) AndAlso MSyncStatusD.cSyncAsyncMsgs.IsAgentAttached(MSyncStatusD.JobAgentGUID)
    End Sub

    Private Sub CmdTrace_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lc As Integer

        Try

            lc = cSPI.SPI_RoutinePush("DetailDisplay.CmdTrace_Executed", cSPI.SPI_NOFLAGS)

            If Not MSyncStatusD.cSyncAsyncMsgs.IsAgentAttached(MSyncStatusD.JobAgentGUID) Then
                cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopRmtAgent), MSyncStatusD.JobName), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopAgtTitle), MsgBoxResult.Cancel)
                MSyncStatusD.JobAgentGUID = Guid.Empty
                Exit Sub
            End If

            ' The trace options dialog is a WPF Window, so it must be shown with .ShowDialog
            Dim TraceMenu As New TraceOptions()
            TraceMenu.ShowDialog()

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "Unable to send Start Trace request. ", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub CmdForceScan_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim MsgDesc As MsgBoxResult
        Dim CurMsg As IntPtr = Nothing
        Dim iRtn As Integer, RelationId As Integer

        Try

            iRtn = cSPI.SPI_RoutinePush("DetailDisplay.CmdForceScan_Executed", cSPI.SPI_NOFLAGS)

            If Not MSyncStatusD.cSyncAsyncMsgs.IsAgentAttached(MSyncStatusD.JobAgentGUID) Then
                cSPI.SPIMsgBox(String.Format(SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopRmtAgent), MSyncStatusD.JobName), MsgBoxStyle.OkOnly, SPIMsgManager.SPI_Msg(cSyncStatMsgs.StopAgtTitle), MsgBoxResult.Cancel)
                MSyncStatusD.JobAgentGUID = Guid.Empty
                Exit Sub
            End If

            If (MSyncStatusD.JobType <> SyncObjectTypes.Sync) OrElse (MSyncStatusD.NumSteps <= 1) Then
                MsgDesc = cSPI.SPIMsgBox("Do you want to force a re-scan of this entire job? A full scan could be very time consuming. ", MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
            Else
                ' Remember which relation we are doing now, in case it changes before the user answers.
                RelationId = MSyncStatusD.CurRelationId
                MsgDesc = cSPI.SPIMsgBox("Do you want to force a re-scan of the current Relation? A full scan could be very time consuming. ", MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
            End If

            If MsgDesc = MsgBoxResult.Yes Then
                ' Send message to the process.
                Dim MsgSize As Integer
                Dim MsgForceScan As AgentMsg_ReScanFiles
                MsgForceScan.Flags = 0
                MsgForceScan.RelationId = RelationId
                MsgSize = Marshal.SizeOf(MsgForceScan)
                CurMsg = cSPI.SPI_MemoryAllocate(MsgSize)
                Marshal.StructureToPtr(MsgForceScan, CurMsg, False)
                If cSPI.cSPILog.LogIsActive Then
                    cSPI.cSPILog.InsertMsg(MsgForceScan.ToString)
                End If
                ' Have to send this to the Agent process because the Status Detail
                ' connection is a listener, so it does not have a valid agent number
                ' with which to address commands.
                MSyncStatusD.cSyncAsyncMsgs.ASyncMsgSend(AgentMsg_RecType.SPIAgtMsgReScanFiles, CurMsg, MSyncStatusD.JobAgentGUID, Nothing, 0, "", 0, 0, "", MsgSize)
                ' Inform the user.
                cSPI.SPIMsgBox("A re-scan request has been sent to the job. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "Unable to send re-scan request. ", "", MsgBoxStyle.Critical)

        Finally
            If CurMsg <> IntPtr.Zero Then
                cSPI.SPI_MemoryFree(CurMsg)
                CurMsg = IntPtr.Zero
            End If

            cSPI.SPI_RoutinePop(iRtn)

        End Try

    End Sub

    Private Sub CmdEntStatus_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lc As Integer

        Try

            lc = cSPI.SPI_RoutinePush("DetailDisplay.CmdEntStatus_Executed", cSPI.SPI_NOFLAGS)

            Dim ExePath As String
            Dim ArgString As String = ""

            ' Call with a full path so we know for sure which version of SyncFiles will get loaded. This ensures that
            ' if someone has multiple versions of SyncFiles in the PATH they still will run the same one as they
            ' are running now.
            ExePath = SPIMsgManager.AppPath & "SyncStatus6.exe"

            ' Add the log path that we are using.
            ' This value is now returned from SyncCommon, so that the SyncFiles administrative control configuration value is reflected here.
            ' Note that this returns AppPath if the user has no defined it.
            If Len(cSPI.cSPILog.LogFolder) > 0 Then ArgString = ArgString & " /P""" & cSPI.cSPILog.LogFolder & """"

            If MSyncStatusD.cSyncCommon.OptTraceUserInterface Then
                If MSyncStatusD.WrapTracingOn Then
                    ArgString = ArgString & " /TW"
                Else
                    ArgString = ArgString & " /T"
                End If
            End If

            MSyncStatusD.cSyncCommon.AsyncShell(ExePath & ArgString)

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub CmdJobLog_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lc As Integer

        lc = cSPI.SPI_RoutinePush("DetailDisplay.CmdJobLog_Executed", cSPI.SPI_NOFLAGS)

        Try

            If MSyncStatusD.JobExecId = 0 Then
                cSPI.SPIMsgBox("You cannot display the Job Log yet because we have not yet received any messages from the job. ", MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If

            If (MSyncStatusD.JobSecurityFlags And SyncCommonLib.ClsSynchronization.SecurityRestrictions.ViewOwnLogs) <> 0 OrElse
                    (MSyncStatusD.JobSecurityFlags And SyncCommonLib.ClsSynchronization.SecurityRestrictions.ViewOtherLogs) <> 0 Then
                MSyncStatusD.ShowJobLog(" /X" & MSyncStatusD.JobExecId)
            Else
                cSPI.SPIMsgBox("You do not have permission to view the log for this job. ", MsgBoxStyle.Exclamation, "", MsgBoxResult.Cancel)
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            MSyncStatusD.cSyncCommon.DebugNotify(SPIMsgManager.SPI_Msg(cSyncStatMsgs.ErrDisplayLog) & ". " & SPIMsgManager.SPI_Msg(cSyncStatMsgs.Error1) & SPIMsgManager.cSPI.SPIErr_Number & SPIMsgManager.SPI_Msg(cSyncStatMsgs.Error2) & SPIMsgManager.cSPI.SPIErr_Description, MsgBoxStyle.OkOnly, True, "", "", Nothing)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub CmdHelp_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lc As Integer

        Try
            lc = cSPI.SPI_RoutinePush("DetailDisplay.CmdHelp_Executed", cSPI.SPI_NOFLAGS)
            System.Windows.Forms.Help.ShowHelp(Nothing, MSyncStatusD.cSyncCommon.HelpNamespace, System.Windows.Forms.HelpNavigator.TopicId, "201")

        Catch ex As Exception
            MSyncStatusD.cSyncCommon.DebugNotify(ex, "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub CmdToggleFreeze_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Dim lc As Integer

        Try

            lc = cSPI.SPI_RoutinePush("DetailDisplay.CmdToggleFreeze_Executed", cSPI.SPI_NOFLAGS)

            Me.m_FreezeDisplay = Not Me.m_FreezeDisplay

            If Me.m_FreezeDisplay Then
                Me.lblFrozen.Visibility = System.Windows.Visibility.Visible
            Else
                Me.lblFrozen.Visibility = System.Windows.Visibility.Collapsed
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub SyncStatusDetail_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Dim lc As Integer

        Try

            lc = cSPI.SPI_RoutinePush("DetailDisplay.SyncStatusDetail_Loaded", cSPI.SPI_NOFLAGS)

            'Make sure we aren't't covered up by the taskbar. If we are, shrink us down to fit.
            Dim ScreenRect As Rectangle = System.Windows.Forms.Screen.FromPoint(New System.Drawing.Point(Me.Left, Me.Top)).WorkingArea
            If Me.Height > ScreenRect.Height Then
                If Me.MinHeight > ScreenRect.Height Then
                    Me.Height = Me.MinHeight
                Else
                    Me.Height = ScreenRect.Height
                End If
            End If
            If Me.Width > ScreenRect.Width Then
                If Me.MinWidth > ScreenRect.Width Then
                    Me.Width = Me.MinWidth
                Else
                    Me.Width = ScreenRect.Width
                End If
            End If
            ' Then make sure the Window is all visible in the work area of the appropriate screen.
            If Me.Top < ScreenRect.Top OrElse Me.Top > ScreenRect.Bottom Then Me.Top = ScreenRect.Top
            If Me.Left < ScreenRect.Left OrElse Me.Left > ScreenRect.Right Then Me.Left = ScreenRect.Left
            If Me.Top + Me.Height > ScreenRect.Top + ScreenRect.Height Then Me.Top = ScreenRect.Bottom - Me.Height
            If Me.Left + Me.Width > ScreenRect.Left + ScreenRect.Width Then Me.Left = ScreenRect.Right - Me.Width

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub MenuActions_SubmenuOpened(sender As Object, e As RoutedEventArgs) Handles MenuActions.SubmenuOpened
        Dim lc As Integer
        Try

            lc = cSPI.SPI_RoutinePush("DetailDisplay.MenuActions_SubmenuOpened", cSPI.SPI_NOFLAGS)

            If Keyboard.IsKeyDown(Key.LeftShift) OrElse Keyboard.IsKeyDown(Key.RightShift) Then
                Me.MenuActionsStartTrace.Visibility = System.Windows.Visibility.Visible
            Else
                Me.MenuActionsStartTrace.Visibility = System.Windows.Visibility.Collapsed
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try
    End Sub

    Private Sub gridFiles_RowLoaded(sender As Object, e As RowLoadedEventArgs) Handles gridFiles.RowLoaded
    End Sub

    Private Sub StackPanel_ToolTipOpening(sender As Object, e As ToolTipEventArgs)
        Dim lc As Integer

        Try
            lc = cSPI.SPI_RoutinePush("DetailDisplay.StackPanel_ToolTipOpening", cSPI.SPI_NOFLAGS)
            Me.m_ToolTipAllowRefresh = DateTime.UtcNow.AddSeconds(10)

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub

    Private Sub StackPanel_ToolTipClosing(sender As Object, e As ToolTipEventArgs)
        Dim lc As Integer

        Try
            lc = cSPI.SPI_RoutinePush("DetailDisplay.StackPanel_ToolTipClosing", cSPI.SPI_NOFLAGS)

            If DateTime.UtcNow.AddSeconds(8) >= Me.m_ToolTipAllowRefresh Then
                Me.m_ToolTipAllowRefresh = #1/1/1900#
                RefreshJobLevelDisplay()
            End If

        Catch ex As Exception
            SPIMsgManager.SPI_AssertNotify(ex, "", "", MsgBoxStyle.Critical)

        Finally
            cSPI.SPI_RoutinePop(lc)

        End Try

    End Sub


#End Region

End Class
