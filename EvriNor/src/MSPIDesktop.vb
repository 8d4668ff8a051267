' Holds the desktop's shared state and helpers: database and licensing objects, the agent and
' server sets, the async message receiver, and the routines that work on Scheduler services.
' SchedulersLoadRows refills the AgentLogons table and keeps only scheduler rows in SchedulerRows.
' SchedulersSaveUpdates writes any pending changes back, using the same open-then-close pattern
' around the adapter call. SchedulerStart, SchedulerStop and SchedulerStatus each point one
' ServiceController at the product's Scheduler service on a given machine; the caller may pass the
' controller by reference to reuse it. Event handlers merge agent and server log events into one
' exception before logging, and route async records to the desktop form.
Option Strict Off
Option Explicit On

Imports System.ServiceProcess

Imports SyncCommonLib.SyncCommon
Imports SyncCommonLib.SyncCommon.eJobControlColumn
Imports SyncLicenseLib.SyncLicense
Imports SyncDBLib.CSyncDBAccess
Imports SPIDBLib.SPIAdoNet
Imports ObteLix.SPIForms
Imports SPIMsgManager
Imports SPICommonLib.SPIException
Imports QuaroTo.SPIServerSet
Imports SPIAgentSetLib.SPIAgentSet
Imports SyncDBLib.DBTables
Imports SyncUtilLib.ConfigDBUtilities

Imports System.ServiceProcess.ServiceController

Friend Module MSPIDesktop
    Const ModuleName As String = "MSPIDesktop"

    ''' <summary>
    ''' Shared by the whole desktop: cSyncDBAccess owns the Tables dataset, and cAdoNet opens and
    ''' closes the connection around each fill or update below.
    ''' </summary>
    Friend cSyncCommon As SyncCommonLib.SyncCommon
    Friend cSyncDBAccess As SyncDBLib.SyncDBAccess
    Friend cAdoNet As SPIDBLib.SPIAdoNet

	''' <summary>
	''' Declared WithEvents so the Handles clauses below bind to whatever instance is assigned here;
	''' assigning a new instance moves the handlers to it.
	''' </summary>
	Friend WithEvents AgentSet As SPIAgentSetLib.SPIAgentSet
	Friend WithEvents ServerSet As QuaroTo.SPIServerSet
    Friend WithEvents cSyncAsyncMsgs As SyncAsyncMsgsLib.SyncAsyncMsgs

    Friend cSyncLicense As SyncLicenseLib.SyncLicense
    Friend cSPILicense As SPILicenseLib.SPILicense
    Friend cObjSecurity As SyncObjSecurityLib.SyncObjSecurity
    Friend CurUserSecurityGroups As String

    Public fDesktop As FSPIDesktop
	Public frmWizard As FSyncWizard

    Public WizPropertyMgr As SyncProperties

    Public ResourceMgr As System.Resources.ResourceManager
    Public cForms As ObteLix.SPIForms
    Public SystemShutdown As Boolean

    Public Initialized As Boolean
    Public RefreshToken As Integer
    Public UpdatesInTrans As Integer
    Public OptTraceWrap As Boolean
    Public HelpTopicId As String
    Public HelpWizTopicId As String

    Public PreventRefresh As Boolean

    ''' <summary>
    ''' Matches the shape of the Windows RasDialFunc1 callback: connection handle, message,
    ''' connection state and the two error codes.
    ''' </summary>
    Public Delegate Sub DelRasDialFunc1(ByVal hRasConn As IntPtr, ByVal unMsg As Integer, ByVal RasCS As Integer, ByVal dwError As Integer, ByVal dwExtendedError As Integer)

	''' <summary>
	''' Values are distinct bits, so these flags can be combined with Or and tested with And.
	''' </summary>
	Public Const BrowseFlag_ForceArchive As Integer = 1
	Public Const BrowseFlag_ForceNoArchive As Integer = 2

	''' <summary>
	''' Powers of two (1, 2, 4), so a caller can combine actions, e.g. Preview Or RunNow = 3.
	''' </summary>
	Public Const PreviewRestore_Preview As Integer = 1
	Public Const PreviewRestore_RunNow As Integer = 2
	Public Const PreviewRestore_NoAction As Integer = 4

    Public Const SyncPropOpt_Trans As Integer = 1
    Public Const SyncPropOpt_ForceDel As Integer = 2

    ''' <summary>
    ''' Filled by SchedulersLoadRows; it is reset to an empty array first, so after a failed load it
    ''' holds no rows rather than stale ones.
    ''' </summary>
    Public SchedulerRows() As AgentLogonsRow

    Public Const PropGroupNone As String = "None"

    Public BrowseAgents() As SPIAgentSetLib.SPIAgentItem
    Public NumBrowseAgents As Integer
    Public BrowseUserId As String
    Public BrowsePswd As String

	Public CopyingRule As Boolean
	Public DeletingRule As Boolean

    ''' <summary>
    ''' Members take implicit values from 0 in declaration order, so inserting or reordering one
    ''' shifts every later index; append new entries at the end.
    ''' </summary>
    Public Enum ImageIndexes
        NewMonitor
        NewSchedule
        NewRelation
        NewRestore
        NewRule
        Monitor
        Schedule
        Relation
        Restore
        Rule
        Preview
        Run
        Copy
        Paste
        Delete
        StopJob
        ScheduleComplete
        MonitorIdle
        Blank
        JobLog
        ArrowDown
        ArrowDownDisabled
        ArrowUp
        ArrowUpDisabled
        Archive
        FolderClosed
        FolderOpen
        FolderRelations
        FolderRestores
        FolderSchedules
        FolderMonitors
        ScheduleHeld
        Scheduler
        MonitorHeld
        Servers
        Options
        Alerts
        Status
        SPIAgentConfig
		SchedulerStopped
		MProLog
    End Enum

    '****************************************
    Public Sub SchedulersLoadRows()
        Const ThisRtn As String = ModuleName & ".SchedulersLoadRows"
        Dim Indent As Integer
        Dim Errs As System.Text.StringBuilder
        Dim SchedRow As AgentLogonsRow
        Dim tbl As System.Data.DataTable
        Dim rows() As System.Data.DataRow
        Dim RowIdx As Integer
        Dim Ex As System.Exception
        Try
            Indent = cSPI.SPI_RoutinePush(ThisRtn, -2)
            ' Clearing before the fill keeps rows deleted in the database from lingering in the
            ' in-memory table.
            cSyncDBAccess.Tables.AgentLogons.Clear()
            SchedulerRows = New AgentLogonsRow() {}
            cAdoNet.OpenDatabase()
            ' The Finally closes the connection even when the fill throws, so the outer Catch
            ' still runs with the database closed.
            Try
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons)
            Finally
                cAdoNet.CloseDB()
            End Try

            ' Keeps only rows whose AgentPgmID equals the scheduler program id; CurrentRows leaves
            ' out rows marked deleted.
            SchedulerRows = cSyncDBAccess.Tables.AgentLogons.Select("AgentPgmID = " & cSyncCommon.ProgIdScheduler, "", DataViewRowState.CurrentRows)

            If cSPI.cSPILog.LogIsActive Then
                Dim AddLogMsg As New System.Text.StringBuilder(1024)
                ' UBound of an empty array is -1, so zero rows reports "0 Schedulers found."
                AddLogMsg.Append(UBound(SchedulerRows) + 1 & " Schedulers found.")
                For Each SchedRow In SchedulerRows
                    AddLogMsg.Append(vbCrLf)
                    AddLogMsg.Append("Scheduler Server=" & SchedRow.Computer)
                    ' A row with a non-empty AgentGUID is reported as an active scheduler; an
                    ' empty one is reported as not started.
                    If SchedRow.AgentGUID <> "" Then
                        AddLogMsg.Append(", Active")
                    Else
                        AddLogMsg.Append(", Not Started")
                    End If
                Next
                cSPI.cSPILog.InsertMsg(AddLogMsg.ToString)
            End If
        Catch Ex
            ' Gathers at most four row errors per table (indexes 0 to 3; index 4 exits), so a
            ' table with 6 error rows adds 4 lines to the notice.
            Errs = New System.Text.StringBuilder()
            If cSyncDBAccess.Tables.HasErrors Then
                For Each tbl In cSyncDBAccess.Tables.Tables
                    If tbl.HasErrors Then
                        rows = tbl.GetErrors
                        For RowIdx = 0 To rows.GetLength(0) - 1
                            If RowIdx > 3 Then Exit For
                            Errs.Append(rows(RowIdx).RowError)
                            Errs.Append(vbCrLf)
                        Next
                    End If
                Next
            End If
            AssertDebugNotify(Ex, Errs.ToString, MsgBoxStyle.Critical)
        End Try
        ' Placed after the Try so the trace level is popped whether or not the load failed.
        cSPI.SPI_RoutinePop(Indent)
    End Sub

    '****************************************
    Public Sub SchedulersSaveUpdates()
        Const ThisRtn As String = ModuleName & ".SchedulersSaveUpdates"
        Dim Indent As Integer
        Dim Errs As System.Text.StringBuilder
        Dim tbl As System.Data.DataTable
        Dim rows() As System.Data.DataRow
        Dim RowIdx As Integer
        Dim Ex As System.Exception

        Try
            Indent = cSPI.SPI_RoutinePush(ThisRtn, -2)

			' The connection is opened only when the dataset has pending changes; otherwise
			' nothing is written.
			If cSyncDBAccess.Tables.HasChanges Then
                cAdoNet.OpenDatabase()
                Try
                    cSyncDBAccess.DataAdapterUpdate(cSyncDBAccess.Tables.AgentLogons)
                Finally
                    cAdoNet.CloseDB()
                End Try
            End If
		Catch EDBConcur As System.Data.DBConcurrencyException
			cSPI.cSPILog.InsertMsg(EDBConcur.ToString)
			EDBConcur.Row.RejectChanges()

			cSPI.SPIMsgBox(SPI_Msg(2845) & SPI_Msg(2846))
        Catch Ex
            ' Same row-error gathering as in SchedulersLoadRows, capped at four errors per table.
            Errs = New System.Text.StringBuilder()
            If cSyncDBAccess.Tables.HasErrors Then
                For Each tbl In cSyncDBAccess.Tables.Tables
                    If tbl.HasErrors Then
                        rows = tbl.GetErrors
                        For RowIdx = 0 To rows.GetLength(0) - 1
                            If RowIdx > 3 Then Exit For
                            Errs.Append(rows(RowIdx).RowError)
                            Errs.Append(vbCrLf)
                        Next
                    End If
                Next
            End If
            AssertDebugNotify(Ex, Errs.ToString, MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(Indent)
    End Sub

    ''' <summary>
    ''' Returns True only when Continue or Start was issued; it does not wait for the service to
    ''' reach Running. Any other state shows message 2847 and leaves the result False, as does an
    ''' exception.
    ''' </summary>
    Public Function SchedulerStart(ByVal MachineName As String, Optional ByRef SchedCtl As System.ServiceProcess.ServiceController = Nothing) As Boolean
        Const ThisRtn As String = ModuleName & ".SchedulerStart"
        Dim Indent As Integer

        Indent = cSPI.SPI_RoutinePush(ThisRtn)
        Try
            If SchedCtl Is Nothing Then SchedCtl = New System.ServiceProcess.ServiceController
            SchedCtl.MachineName = MachineName
            ' The service name is the product name followed by "Scheduler"; the same name is built
            ' in SchedulerStop and SchedulerStatus.
            SchedCtl.ServiceName = cSPI.ProductName & "Scheduler"
            ' Refresh makes Status reflect the service's current state rather than a value cached
            ' on a reused controller.
            SchedCtl.Refresh()

            If SchedCtl.Status = ServiceControllerStatus.Paused Then
                SchedCtl.Continue()
                SchedulerStart = True
            ElseIf SchedCtl.Status = ServiceControllerStatus.Stopped Then
                '%%% 03/18/04. I've noticed that when the Schedulers are being run VS, they revert to SystemAccount context with START.
                SchedCtl.Start()

                SchedulerStart = True
            Else
                cSPI.SPIMsgBox(SPI_Msg(2847))
            End If
        Catch Ex As Exception
            cSPI.SPIMsgBox(SPI_ExceptionMessage(Ex))
        Finally
            cSPI.SPI_RoutinePop(Indent)
        End Try
    End Function

    ''' <summary>
    ''' Returns True once a stop was requested, even if the service had not reached Stopped when
    ''' polling ended. A service already stopped returns False with no message.
    ''' </summary>
    Public Function SchedulerStop(ByVal MachineName As String, ByRef SchedCtl As System.ServiceProcess.ServiceController) As Boolean
        Const ThisRtn As String = ModuleName & ".SchedulerStop"
        Dim tries As Integer
        Dim Indent As Integer

        Indent = cSPI.SPI_RoutinePush(ThisRtn)
        Try
            If SchedCtl Is Nothing Then SchedCtl = New System.ServiceProcess.ServiceController
            SchedCtl.MachineName = MachineName
            SchedCtl.ServiceName = cSPI.ProductName & "Scheduler"
            SchedCtl.Refresh()

            ' Nothing is done for a service that is already stopped.
            If SchedCtl.Status <> ServiceControllerStatus.Stopped Then
                If SchedCtl.CanStop Then
                    SchedCtl.Stop()

                    '- Let it stop or get hung up if not up...
                    Do
                        SchedCtl.Refresh()
                        If SchedCtl.Status = ServiceControllerStatus.Stopped Then Exit Do
                        tries += 1
                        cSPI.SPI_Sleep(500)
                    Loop While tries < 10

                    SchedulerStop = True
                Else
                    '2849	Unable to stop EvriNor Scheduler service on server "{0}" due to displayed condition.
                    cSPI.SPIMsgBox(String.Format(SPI_Msg(2849), MachineName))
                End If
            End If
        Catch Ex As Exception
            '2850	Error encountered while stopping EvriNor Scheduler service on {0}.
            Dim Msg As String = String.Format(SPI_Msg(2850), MachineName) & SPI_ExceptionMessage(Ex)

            cSPI.SPIMsgBox(Msg)
        Finally
            cSPI.SPI_RoutinePop(Indent)
        End Try
    End Function

    '****************************************
    Friend Function SchedulerStatus(ByVal MachineName As String, ByRef SchedCtl As System.ServiceProcess.ServiceController, Optional ByRef StatusDesc As String = "") As ServiceControllerStatus
        Const ThisRtn As String = ModuleName & ".SchedulerStatus"
        Dim Indent As Integer

        Indent = cSPI.SPI_RoutinePush(ThisRtn)
        Try
            If SchedCtl Is Nothing Then SchedCtl = New System.ServiceProcess.ServiceController
            SchedCtl.MachineName = MachineName
            SchedCtl.ServiceName = cSPI.ProductName & "Scheduler"
            SchedCtl.Refresh()

			SchedulerStatus = SchedCtl.Status

			Select Case SchedCtl.Status
				Case ServiceControllerStatus.ContinuePending
					StatusDesc = SPI_Msg(2851)
				Case ServiceControllerStatus.Paused
					StatusDesc = SPI_Msg(2852)
				Case ServiceControllerStatus.PausePending
					StatusDesc = SPI_Msg(2853)
				Case ServiceControllerStatus.Running
					StatusDesc = SPI_Msg(2854)
				Case ServiceControllerStatus.StartPending
					StatusDesc = SPI_Msg(2855)
				Case ServiceControllerStatus.Stopped
					StatusDesc = SPI_Msg(2856)
				Case ServiceControllerStatus.StopPending
					StatusDesc = SPI_Msg(2857)
			End Select
		Catch exOp As System.InvalidOperationException
            '{System.ServiceProcess.ServiceName has invalid length for argument(s): serviceName}
            StatusDesc = SPI_Msg(1851) 'EvriNor is not registered with Windows NT to perform this action.
            SchedulerStatus = -1
            cSPI.SPI_ErrClear()
            cSPI.SPI_ErrAttach(0, SPI_ExceptionMessage(exOp))
        Catch Ex As Exception
            StatusDesc = SPI_Msg(1851) 'EvriNor is not registered with Windows NT to perform this action.
            SchedulerStatus = -1
            cSPI.SPI_ErrAttach(0, String.Format(SPI_Msg(2858), MachineName), , , , , , , Ex)
            '2858	Failure on SchedulerStatus service check for server {0}.
        Finally
            cSPI.SPI_RoutinePop(Indent)
        End Try
    End Function

    '****************************************
	Public Sub LoadAlertUsers(ByRef Control As Infragistics.Win.UltraWinEditors.UltraComboEditor, Optional ByRef PreserveSelection As Boolean = False, Optional ByRef FindItem As String = "")
        ' Rebuilds the combo with the "None" entry at index 0 followed by alert names in table
        ' order. The selection tries the previous text (if PreserveSelection), then FindItem, then
        ' falls back to "None".
        Dim PreviousSelection As String = ""
        Dim row As SyncDBLib.DBTables.AlertDataRow

        ' A missing control is ignored rather than raising.
        If Control Is Nothing Then Exit Sub
        If PreserveSelection Then
            PreviousSelection = Control.Text
        End If

        With Control
            .Items.Clear()
			.Items.Add(SPI_Msg(171)) 'None

            ' Names come from the in-memory AlertData table; no database read is made here, so the
            ' table must already be loaded.
            For Each row In cSyncDBAccess.Tables.AlertData.Rows
                .Items.Add(row.AlertName)
            Next

            If Len(PreviousSelection) > 0 Then
                .SelectedIndex = .FindStringExact(PreviousSelection)
            End If

            ' Reached both when no selection was kept and when the kept text is gone from the new
            ' list. For example, previous text "X" no longer present gives -1 from
            ' FindStringExact, then FindItem is tried, then index 0.
            If .SelectedIndex = -1 Then
                If Len(FindItem) > 0 Then
                    .SelectedIndex = .FindStringExact(FindItem)
                End If
                If .SelectedIndex = -1 Then
                    .SelectedIndex = 0
                End If
            End If
        End With
    End Sub

    Public Sub LoadDesktopOptions(Optional ByVal StartupTraceActive As Boolean = False)
        Const ThisRtn As String = ModuleName & ".LoadDesktopOptions"
        Dim Indent As Integer

        Try
            Indent = cSPI.SPI_RoutinePush(ThisRtn)

            cSyncCommon.SyncOptionsGet()

			OptTraceWrap = cSyncCommon.SyncControlValueGet("TraceWrap", False)

			' The folder is changed only while the log is closed, so an open trace keeps writing
			' to its current location.
			If Not cSPI.cSPILog.LogIsOpen Then
                cSPI.cSPILog.LogFolder = cSyncCommon.OptUITraceFolder
            End If

            If cSyncCommon.OptTraceUserInterface Then
                ' With wrapping on, the log starts with a buffer size of 1000; otherwise 0 is
                ' passed.
                If OptTraceWrap Then
                    cSPI.cSPILog.LogStart(LogConsole:=True, SpecifyMaxBufSize:=True, MaxBufSize:=1000)
                Else
                    cSPI.cSPILog.LogStart(LogConsole:=True, SpecifyMaxBufSize:=True, MaxBufSize:=0)
                End If
            ElseIf StartupTraceActive Then
                cSPI.cSPILog.LogStop()
            End If
        Catch Ex As Exception
            AssertDebugNotify(Ex, , MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Indent)
        End Try
    End Sub



    '****************************************
    Private Sub AgentSet_AgentConnectionLost(ByVal Agent As SPIAgentSetLib.SPIAgentItem) Handles AgentSet.AgentConnectionLost
        Const ThisRtn As String = ModuleName & ".AgentSet_AgentConnectionLost"
        Dim Indent As Integer

        Try
            Indent = cSPI.SPI_RoutinePush(ThisRtn)

        Catch Ex As Exception
            cSPI.SPI_DebugNotify(Ex, MsgBoxStyle:=MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Indent)
        End Try
    End Sub

    '****************************************
    Private Sub AgentSet_AgentSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles AgentSet.AgentSet_LogEvent

        ' With no exception supplied, one is built from the event's description, severity and
        ' category. Otherwise the event is merged in: severity is only raised, never lowered;
        ' category is filled only if still generic; a non-empty description is appended.
        If SPIException Is Nothing Then
            SPIException = New SPICommonLib.SPIException(cSPI, SPIException, , EventDesc, EventSeverity, EventCategory)
        Else
            If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
            If SPIException.EventCategory = SPICommonLib.SPICommon.EventCategory.ecGeneric Then SPIException.EventCategory = EventCategory
            If Len(EventDesc) > 0 Then SPIException.AddMessage(EventDesc)
        End If

        ' Every agent-set log event, merged or new, goes to the common event log with the agent
        ' and file names.
        cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry)
    End Sub

    '****************************************
    Private Sub ServerSet_ServerSet_LogEvent(ByVal EventSeverity As SPICommonLib.SPICommon.EventSeverity, ByVal EventCategory As SPICommonLib.SPICommon.EventCategory, ByVal EventDesc As String, ByVal FileName As String, ByVal ForceEntry As Boolean, ByVal AgentName As String, ByVal SPIException As SPICommonLib.SPIException) Handles ServerSet.ServerSet_LogEvent

        ' Same merge as the agent-set handler: build a new exception, or raise severity, fill a
        ' generic category and append the description.
        If SPIException Is Nothing Then
            SPIException = New SPICommonLib.SPIException(cSPI, SPIException, , EventDesc, EventSeverity, EventCategory)
        Else
            If SPIException.EventSeverity < EventSeverity Then SPIException.EventSeverity = EventSeverity
            If SPIException.EventCategory = SPICommonLib.SPICommon.EventCategory.ecGeneric Then SPIException.EventCategory = EventCategory
            If Len(EventDesc) > 0 Then SPIException.AddMessage(EventDesc)
        End If

        cSyncCommon.LogEvent(SPIException, AgentName, FileName, ForceEntry)
    End Sub

    ''' <summary>
    ''' Thin wrapper so routines in this module report through cSyncCommon.DebugNotify with a
    ''' critical icon by default.
    ''' </summary>
    Public Sub AssertDebugNotify(Optional ByVal Exception As System.Exception = Nothing, Optional ByVal OptMsg As String = "", Optional ByVal OptIcon As MsgBoxStyle = MsgBoxStyle.Critical)
        cSyncCommon.DebugNotify(Exception, OptMsg, OptIcon)
    End Sub

    '****************************************
    'Called when a msg is received from the Licensing Server or a Scheduler.
    Private Sub cSyncAsyncMsgs_AsyncEventRecord(ByVal Sender As SyncAsyncMsgsLib.SyncAsyncMsgs, ByVal Agent As SPIAgentSetLib.SPIAgentItem, ByVal BlkPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgBlockPrefix, ByVal RecPrefix As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsgRecordPrefix, ByVal ptrRec As IntPtr) Handles cSyncAsyncMsgs.AsyncEventRecord
        Const ThisRtn As String = ModuleName & ".cSyncAsyncMsgs_AsyncEventRecord"
        ' Static, so the flag persists across calls; a record that arrives while an earlier one is
        ' still being processed is dropped, not queued, and leaves no trace entry because the exit
        ' comes before the push.
        Static Reenter As Boolean
        Dim Indent As Integer

        If Reenter Then Exit Sub

        Try
            Indent = cSPI.SPI_RoutinePush(ThisRtn)
            Reenter = True

            ' Records from the SyncFiles, Scheduler or Desktop program ids go to the desktop form;
            ' any other application's record is only logged.
            Select Case BlkPrefix.MsgApp
                Case cSyncCommon.ProgIdSyncFiles, cSyncCommon.ProgIdScheduler, cSyncCommon.ProgIdDesktop
                    'Perhaps one of the agents is working with CSPIDesktop on the "State" screen or one of our alert callback msgs or something.
                    fDesktop.ProcessStatusUpdate(Agent, BlkPrefix, RecPrefix, ptrRec)
                Case Else
                    cSPI.cSPILog.InsertMsg("Asynchronous event received from unrecognized application was ignored. ", LogConsole:=True)
            End Select
        Catch Ex As Exception
            ' While the program is terminating, errors are dropped silently; the Finally still
            ' runs, so the guard is reset and the trace level popped.
            If cSPI.SPI_TerminateProgram Then
                Exit Sub
            Else
                cSyncCommon.DebugNotify(Ex)
            End If
        Finally
            ' Reset in Finally so an exception does not leave the guard set and block every later
            ' record.
            Reenter = False
            cSPI.SPI_RoutinePop(Indent)
        End Try
    End Sub
End Module
