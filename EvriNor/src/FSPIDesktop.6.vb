' Handles the desktop form's menu commands. These cover pasting and deleting property objects in
' the tree, compacting and copying the database, the help and license screens, starting helper
' programs for alerts, schedulers, job logs and progress status, and setting tree-node images from
' property flags. Most handlers wrap their work in cSPI.SPI_RoutinePush and SPI_RoutinePop using
' the returned handle, and send exceptions to AssertDebugNotify rather than letting them escape.
' Tree commands read the TreeViewTag on TreeView.ActiveNode to get the selected object's page type
' and its folder, schedule, relation and rule IDs. Helper programs get a command line built the
' same way each time: the database location (/J for a Jet path, or /I and /D for server and
' database), an optional /P log folder, and /T or /TW for tracing.
#Region " Option Definitions "

Option Explicit On

#End Region

#Region " Imports "

Imports SPIDBLib
Imports SyncDBLib
Imports SPICommonLib
Imports SPILicenseLib
Imports SyncAsyncMsgsLib
Imports SyncObjSecurityLib

Imports System
Imports System.IO
Imports System.Data
Imports System.Threading
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Environment

Imports ObteLix
Imports SyncUtilLib.SyncUtil

Imports Microsoft.Win32

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Imports QuaroTo
Imports SPIAgentSetLib
Imports SyncDBLib.DBTables
Imports System.Globalization
Imports System.Transactions
Imports System.Runtime.InteropServices

#End Region

Partial Class FSPIDesktop
    Inherits System.Windows.Forms.Form

#Region " Private Data "

    ' Property Data

    Private co As Integer

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Pastes a copied property object from the clipboard onto the active tree node. The clipboard
    ''' text must pass four checks in order before anything changes: source application,
    ''' "DesktopTree" marker, major.minor version prefix, and SkipEvents. On any rejection it beeps
    ''' and returns, and the Finally block still restores the status bar and pops the routine.
    ''' </summary>
    Private Sub mnuEditPaste()

        Dim OldCursor As Integer
        Dim Rule As Integer
        Dim PasteError As Integer
        Dim SourceData As String
        Dim SourceApp As String
        Dim SourceID As String
        Dim SourceVersion As String
        Dim AppVersion As String
        Dim Routine As Integer

        Try
            ' The handle returned here must reach SPI_RoutinePop in the Finally block, which runs
            ' even on the early Exit Sub paths below.
            Routine = cSPI.SPI_RoutinePush("FSPIDesktop.mnuEditPaste", SPICommon.SPILogLevels.EnterLeave2)
            ' When SPI_EditPasteProc returns True, the paste counts as handled elsewhere and the
            ' tree is left untouched.
            If cForms.SPI_EditPasteProc() Then Exit Sub
            ' Pasting is refused while more than two routines are on the tracking stack or a tree
            ' refresh is running, so the copy cannot interleave with another operation.
            If SPIMsgManager.cSPI.SPI_StackEntries > 2 OrElse RefreshTreeBusy Then
                Beep()
                Exit Sub
            End If
            If Me.ActiveControl Is TreeView Then
                Dim SaveFormatText As String
                Dim SourceToc As String
                Dim NewData As String
                Dim PropPageType As String
                Dim SourceAppVersion As String
                Dim TreeViewTag As TreeViewTag
                ' The clipboard holds comma-delimited Unicode text. Successive
                ' SPI_ParseDelimitedString calls take its fields in order: application, ToC
                ' marker, source ID, data format, app version, page type, folder ID, with the rest
                ' used as the key.
                Dim ClipboardObject As IDataObject = Clipboard.GetDataObject
                SourceData = cSPI.SPI_StringFromObj(ClipboardObject.GetData(DataFormats.UnicodeText))
                SourceApp = cSPI.SPI_ParseDelimitedString(SourceData, ",")
                'verify correct application
                If SourceApp <> cSPI.ProductName Then
                    ' A different source application is accepted only in two cases: the archive
                    ' license is held and the source is the archive product, or this install runs
                    ' the other product and the source names it. The empty Then and ElseIf
                    ' branches simply fall through to the ToC check.
                    If cSyncLicense.ArchiveLicense AndAlso _
                        SourceApp = "ArchiveSync" Then 'ArchiveSync properties can be pasted into EvriNor
                    ElseIf cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro AndAlso _
                       SourceApp = "MigratePro" Then
                    Else
                        Beep()
                        Exit Sub
                    End If
                End If
                SourceToc = cSPI.SPI_ParseDelimitedString(SourceData, ",")
                'here we verify the ToC
                If SourceToc <> "DesktopTree" Then
                    Beep()
                    Exit Sub
                End If
                SourceID = cSPI.SPI_ParseDelimitedString(SourceData, ",")
                'here we verify the application version
                AppVersion = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "."
                If Microsoft.VisualBasic.Left$(SourceID, Len(AppVersion)) <> AppVersion Then
                    Beep()
                    Exit Sub
                End If
                'cannot paste if SkipEvents true
                If Not PropClass Is Nothing AndAlso PropClass.SkipEvents Then
                    Beep()
                    Exit Sub
                End If
                ' Keeps the text from the data-format field onward; this string, not the full
                ' clipboard text, is what PerformAction receives.
                SaveFormatText = SourceData
                SourceVersion = cSPI.SPI_ParseDelimitedString(SourceData, ",") ' Data format number
                SourceAppVersion = cSPI.SPI_ParseDelimitedString(SourceData, ",") ' App version number
                PropPageType = cSPI.SPI_ParseDelimitedString(SourceData, ",")  ' SyncAsyncMsgs.PropertyPageTypes
                NewData = cSPI.SPI_ParseDelimitedString(SourceData, ",") ' Desktop folder ID

                ' The key is whatever remains after the folder ID field has been taken.
                TreeViewTag = New TreeViewTag
                TreeViewTag.Key = SourceData

                ' OldCursor stores the cursor to put back; the Finally block passes it when it
                ' clears the message.
                OldCursor = cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPIStatusBarSetMessage, _
                                       SPIMsgManager.SPI_Msg(704), -1, Cursors.WaitCursor, Nothing, Nothing, False)
                ' Members with a leading dot inside this block belong to the destination node's
                ' tag, while TreeViewTag is the newly built tag for the pasted data.
                With DirectCast(DirectCast(Me.TreeView.ActiveNode, Infragistics.Shared.SubObjectBase).Tag, TreeViewTag)
                    Select Case TreeViewTag.PropPageType
                        Case SyncAsyncMsgs.PropertyPageTypes.PropPage_File,
                             SyncAsyncMsgs.PropertyPageTypes.PropPage_Restore,
                             SyncAsyncMsgs.PropertyPageTypes.PropPage_Schedule,
                             SyncAsyncMsgs.PropertyPageTypes.PropPage_Monitor
                            PasteError = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CopyProp, _
                                                TreeViewTag.PropPageType, .DesktopFolderId, .ScheduleId, _
                                                .RelationId, .RuleNumber, False, 0, SaveFormatText, _
                                                SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags.None)
                        Case SyncAsyncMsgs.PropertyPageTypes.PropPage_Rule
                            ' The destination must be a file or rule node with a nonzero rule
                            ' number. Any other target, or a rule number of 0, beeps and jumps to
                            ' ExitSub.
                            If (.PropPageType <> SyncAsyncMsgs.PropertyPageTypes.PropPage_File AndAlso _
                                       .PropPageType <> SyncAsyncMsgs.PropertyPageTypes.PropPage_Rule) OrElse _
                                       .RuleNumber = 0 Then
                                'check for no rule item selected
                                Beep()
                                GoTo ExitSub
                            End If
                            Rule = .RuleNumber
                            ' When pasting onto a file node, rule 0 is sent instead of the node's
                            ' rule number.
                            If .PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_File Then
                                Rule = 0
                            End If
                            PasteError = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CopyProp, _
                                                TreeViewTag.PropPageType, .DesktopFolderId, .ScheduleId, _
                                                .RelationId, Rule, False, 0, SaveFormatText, _
                                                SyncAsyncMsgs.AgentMsg_SecurityGrantedFlags.None)
                        Case Else
                            Beep()
                    End Select
                    ' Any nonzero result from PerformAction is treated as a failed paste and only
                    ' produces a beep.
                    If PasteError Then
                        Beep()
                    End If
                End With
                ' Leaving here still runs the Finally block, so the Beep below runs only when the
                ' tree is not the active control.
                Exit Sub
            End If
            Beep()
' The rule-validation GoTo lands here, skipping the Beep above, since it has already beeped.
ExitSub:
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            ' Runs on every exit: it clears any pending drag rectangle, removes the wait message,
            ' restores the cursor and pops the routine handle.
            DragBoxFromMouseDown = Rectangle.Empty
            cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPIStatusBarClearMessage, _
                                       "", OldCursor, Nothing, Nothing, Nothing, False)
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub

    Private Sub mnuFileDBCompact()
        ' make sure database is access before copying it
        If cAdoNet.IsJet Then
            ' The compact is done through SwitchDatabase and runs only for a Jet database; for
            ' other back ends the command does nothing.
            SwitchDatabase(True, False, "", "", "")
        End If
    End Sub

    Private Sub mnuFileDBCopy()
        Dim Routine As Integer

        Routine = cSPI.SPI_RoutinePush("FSPIDesktop.mnuFileDBCopy_Click", SPICommon.SPILogLevels.EnterLeave2)
        ' This call is not wrapped in Try, so an exception would skip the matching SPI_RoutinePop.
        CopyAndRenameDatabase()
        cSPI.SPI_RoutinePop(Routine)
    End Sub

    ''' <summary>
    ''' Deletes the selected tree object through DeleteSyncObject, and beeps when the tree is not
    ''' focused or the node is not deletable.
    ''' </summary>
    Private Sub mnuEditDelete()
        Dim Routine As Integer

        Try
            Routine = cSPI.SPI_RoutinePush("FSPIDesktop.mnuEditDelete_Click", SPICommon.SPILogLevels.EnterLeave2)
            If Me.ActiveControl Is TreeView Then
                With DirectCast(DirectCast(Me.TreeView.ActiveNode, Infragistics.Shared.SubObjectBase).Tag, TreeViewTag)
                    ' Schedule, monitor, file, restore and rule nodes can be deleted. A node with
                    ' page type None can be deleted only when it carries a nonzero
                    ' DesktopFolderId, which leaves out None nodes whose folder ID is 0.
                    If (.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Monitor) OrElse _
                                (.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_File) OrElse _
                                (.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Restore) OrElse _
                                (.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Rule) OrElse _
                                (.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Schedule) OrElse _
                                (.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_None AndAlso _
                                .DesktopFolderId <> 0) Then
                        DeleteSyncObject(Me.TreeView.ActiveNode)
                    Else
                        Beep()
                    End If
                End With
            Else
                Beep()
            End If
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
        ' Placed after the Try block rather than in a Finally, but reached whether or not an
        ' exception was caught, because the Catch does not rethrow.
        cSPI.SPI_RoutinePop(Routine)

    End Sub

    ''' <summary>
    ''' Builds the About box text from the license state, shows it, then disposes the form.
    ''' </summary>
    Private Sub mnuHelpAbout()
        Dim AgentAutoScan As String
        Dim FormAbout As FSPIAbout
        Dim ExpirationMessage As String
        Dim Routine As Integer

        Try
            Routine = cSPI.SPI_RoutinePush("FSPIDesktop.mnuHelpAbout_Click", SPICommon.SPILogLevels.EnterLeave2)

            ' Picks the agent description message: the standalone archive license comes first,
            ' then the alternate product ID, and otherwise the default message, which the archive
            ' license replaces.
            If cSyncLicense.StandAloneArchiveSync Then
                AgentAutoScan = SPIMsgManager.SPI_Msg(3175)
            ElseIf cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro Then
                AgentAutoScan = SPIMsgManager.SPI_Msg(3994)
            Else
                AgentAutoScan = SPIMsgManager.SPI_Msg(3176)
                If cSyncLicense.ArchiveLicense Then
                    AgentAutoScan = SPIMsgManager.SPI_Msg(3202)
                End If
            End If

            ' The expiration line is left empty when the primary license's expiration equals
            ' either of the two fixed dates compared here; any other date is formatted into
            ' message 3177 as a short date.
            If cSPILicense.LicenseSummaries(cSPILicense.PrimaryProductId).Expiration = #8/15/2089# OrElse _
                            cSPILicense.LicenseSummaries(cSPILicense.PrimaryProductId).Expiration = #1/1/1900# Then
                ExpirationMessage = String.Empty
            Else
                ExpirationMessage = String.Format(SPIMsgManager.SPI_Msg(3177), cSPILicense.LicenseSummaries(cSPILicense.PrimaryProductId).Expiration.ToShortDateString)
            End If

            FormAbout = New FSPIAbout()
            ' The version shown is the product version followed by the executable's build part in
            ' parentheses; for example, build 1234 shows as "… (1234)".
            FormAbout.DisplayAbout(Me, cSPI.ProductName, AgentAutoScan, "1997-" & Year(Now).ToString(), _
                                    SPIMsgManager.SPI_ProductVersion() & " (" & FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart & ")", _
                                    cSyncLicense.LicensedCompany, _
                                    cSyncLicense.LicensedOrgId.ToString(), ExpirationMessage)
            ' The form is disposed right after DisplayAbout returns.
            FormAbout.Dispose()
            FormAbout = Nothing

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Routine)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the license dialog with the database closed first. It may close the desktop or reset
    ''' the server session depending on what the dialog reports.
    ''' </summary>
    Private Sub mnuHelpLicense()

        Dim OldCursor As Integer
        Dim CloseDesktop As Boolean
        Dim Routine As Integer

        Try
            Routine = cSPI.SPI_RoutinePush("FSPIDesktop.mnuHelpLicense_Click", SPICommon.SPILogLevels.EnterLeave2)

            OldCursor = cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPIStatusBarSetMessage, _
                            SPIMsgManager.SPI_Msg(706), -1, Cursors.WaitCursor, Nothing, Nothing, False)

            ' The database is closed before the license dialog runs.
            cAdoNet.CloseDB(False)
            ' A False return from the license dialog closes the desktop form. CloseDesktop is set
            ' by the call and is checked separately just below.
            If Not cSyncLicense.GetEvriNorLicenses(Me, CloseDesktop, True) Then
                Me.Close()
            End If
            If CloseDesktop Then
                ServerSet.Initialize(Nothing)  ' close the current session and prepare to reopen
            End If

            ' Update the view as a new USER may have been added or deleted
            If Me.Visible Then
                BuildStatusBar()
                DragBoxFromMouseDown = Rectangle.Empty
                cForms.SPI_UpdateStatusBar(SPIForms.SPIStatusBarEnum.SPIStatusBarClearMessage, _
                                            "", OldCursor, Nothing, Nothing, Nothing, False)
            End If

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Routine)
        End Try

    End Sub

    Public Sub mnuHelpIndex()
        Try
            Help.ShowHelpIndex(Me, cSyncCommon.HelpNamespace)
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub mnuHelpContents()
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.TableOfContents)
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub mnuHelpSearch()
        Try
            Help.ShowHelp(Me, cSyncCommon.HelpNamespace, HelpNavigator.Find, "")
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub mnuHelpUpdates()
        Try
            If cSPI.SPI_ProductId = SPICommon.ProductIds.MigratePro Then
                ' Opens the download page for the running product through the shell's default
                ' handler for the address.
                System.Diagnostics.Process.Start("http://vendor.example/migratepro/download.asp")
            Else
                System.Diagnostics.Process.Start("http://vendor.example/evrinor/download.asp")
            End If
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub mnuHelpWeb()
        Try
            ' A Japanese UI culture opens a different web site from every other culture.
            If System.Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "ja" Then
                System.Diagnostics.Process.Start("http://jp-reseller.example/")
            Else
                System.Diagnostics.Process.Start("http://vendor.example")
            End If
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the alerts configuration program as a separate process, passing the database
    ''' location, log folder and tracing switches on its command line.
    ''' </summary>
    Public Sub ConfigureAlerts()
        Dim Routine As Integer
        Dim AppLine As String
        ' Starts as a single space so the first switch is separated from the quoted program path
        ' added at the AsyncShell call.
        Dim ShellOperands As String = " "

        Try
            Routine = cSPI.SPI_RoutinePush("FSPIDesktop.ConfigureAlerts", SPICommon.SPILogLevels.EnterLeave2)

            AppLine = AppPath & "DorriLix.exe"
            If cAdoNet.IsJet Then
                ' Example: Jet path C:\db.mdb adds /J"C:\db.mdb" followed by a space; a SQL Server
                ' back end adds /I"server" /D"database" instead.
                ShellOperands &= "/J" & Chr(34) & cAdoNet.JetPath & Chr(34) & " "
            Else
                ShellOperands &= "/I" & Chr(34) & cAdoNet.SQLServerName & Chr(34) & " "
                ShellOperands &= "/D" & Chr(34) & cAdoNet.SQLDBName & Chr(34) & " "
            End If

            ' This switch brings its own leading space, so it appears after two spaces when it
            ' follows a database switch.
            If Len(cSPI.cSPILog.LogFolder) > 0 Then ShellOperands &= " /P" & Chr(34) & cSPI.cSPILog.LogFolder & Chr(34)
            If cSyncCommon.OptTraceUserInterface Then
                If OptTraceWrap Then
                    ShellOperands &= " /TW"
                Else
                    ShellOperands &= " /T"
                End If
            End If
            ' The program path is quoted so a space in AppPath does not split the command.
            cSyncCommon.AsyncShell(Chr(34) & AppLine & Chr(34) & ShellOperands)

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Routine)
        End Try

    End Sub

    ''' <summary>
    ''' Starts the scheduler manager with the same database, log and tracing switches as
    ''' ConfigureAlerts, plus /H with this form's window handle.
    ''' </summary>
    Public Sub ConfigureSchedulers()
        Dim Routine As Integer
        Dim AppLine As String
        Dim ShellOperands As String = " "

        Try
            Routine = cSPI.SPI_RoutinePush("FSPIDesktop.ConfigureSchedulers", SPICommon.SPILogLevels.EnterLeave2)

            AppLine = AppPath & "SyncSchedMgr.exe"

            If cAdoNet.IsJet Then
                ShellOperands &= "/J" & Chr(34) & cAdoNet.JetPath & Chr(34) & " "
            Else
                ShellOperands &= "/I" & Chr(34) & cAdoNet.SQLServerName & Chr(34) & " "
                ShellOperands &= "/D" & Chr(34) & cAdoNet.SQLDBName & Chr(34) & " "
            End If

            If Len(cSPI.cSPILog.LogFolder) > 0 Then ShellOperands &= " /P" & Chr(34) & cSPI.cSPILog.LogFolder & Chr(34)
            If cSyncCommon.OptTraceUserInterface Then
                If OptTraceWrap Then
                    ShellOperands &= " /TW"
                Else
                    ShellOperands &= " /T"
                End If
            End If

            ' The window handle is passed as a 32-bit integer in decimal text.
            ShellOperands &= " /H" & Me.Handle.ToInt32

            ' The full command line is written to the log before launch.
            cSPI.cSPILog.InsertMsg("FilePath = " & AppLine & ";  ShellOperands = " & ShellOperands, True, True)
            Dim StartInfo As New ProcessStartInfo
            StartInfo.Arguments = ShellOperands
            StartInfo.FileName = AppLine
            StartInfo.WindowStyle = ProcessWindowStyle.Normal
            ' Unlike the other launchers, which use AsyncShell, this one starts the process
            ' directly, with AppPath as the working directory.
            StartInfo.WorkingDirectory = AppPath

            Process.Start(StartInfo)

        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        Finally
            cSPI.SPI_RoutinePop(Routine)
        End Try
    End Sub

    Private Sub mnuToolsArchive()
        ' Shows the archive rule dialog modally over this form and disposes it once it closes.
        Dim ArchiveRuleForm As New FArchiveRule
        ArchiveRuleForm.ShowDialog(Me)
        ArchiveRuleForm.Dispose()
        ArchiveRuleForm = Nothing
    End Sub

    ''' <summary>
    ''' Opens the job log viewer with an /X switch naming an execution ID. /X0 is sent when nothing
    ''' is selected, when AllLogs is True, or when no matching row or page type is found.
    ''' </summary>
    Public Sub mnuToolsLog(Optional ByVal AllLogs As Boolean = False)
        Dim TreeViewTag As TreeViewTag
        Dim RelationRootRow As RelationRootsRow
        Dim SchedulesRow As SchedulesRow

        ' Check if the whole job logs should be shown
        If Me.TreeView.ActiveNode Is Nothing OrElse AllLogs Then
            'no current object selected or need to display all logs from the path
            cSyncCommon.ShowJobLog("/X0")
        Else
            'which object are they currently using
            TreeViewTag = DirectCast(DirectCast(Me.TreeView.ActiveNode, Infragistics.Shared.SubObjectBase).Tag, TreeViewTag)
            ' File, restore and rule nodes take their execution ID from the relation root's
            ' BusyExecId; monitor and schedule nodes take it from the schedule's ExecId. For
            ' example, a schedule row with ExecId 57 gives "/X57".
            If TreeViewTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_File OrElse _
                        TreeViewTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Restore OrElse _
                        TreeViewTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Rule Then
                'relation, restore or rule are all related to a file object
                RelationRootRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(TreeViewTag.RelationId)
                If RelationRootRow Is Nothing Then
                    cSyncCommon.ShowJobLog("/X0")
                Else
                    cSyncCommon.ShowJobLog("/X" & RelationRootRow.BusyExecId.ToString())
                End If
            ElseIf TreeViewTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Monitor OrElse _
                        TreeViewTag.PropPageType = SyncAsyncMsgs.PropertyPageTypes.PropPage_Schedule Then
                'schedule or monitor is related to a schedule object type
                SchedulesRow = cSyncDBAccess.Tables.Schedules.FindByScheduleId(TreeViewTag.ScheduleId)
                If SchedulesRow Is Nothing Then
                    cSyncCommon.ShowJobLog("/X0")
                Else
                    cSyncCommon.ShowJobLog("/X" & SchedulesRow.ExecId.ToString)
                End If
            Else
                'error in situation - send no parms and let sublog determine the problem
                cSyncCommon.ShowJobLog("/X0")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Launches a status program for the selected node. For detailed status of a busy object, it
    ''' also passes the first matching agent logon for that execution.
    ''' </summary>
    Private Sub mnuViewProgress(ByVal StatusType As StatusTypes)
        Dim AppLine As String
        Dim LogonId As String = ""
        Dim ExecId As Integer
        Dim TreeViewTag As TreeViewTag
        Dim AgentLogonsRow As AgentLogonsRow

        Try
            'extract IdType values for operand
            TreeViewTag = DirectCast(DirectCast(Me.TreeView.ActiveNode, Infragistics.Shared.SubObjectBase).Tag, TreeViewTag)
            ' Without the ViewHistory permission bit on the node's tag, a message is shown and no
            ' program is started.
            If (TreeViewTag.Permissions And SyncAsyncMsgs.DefaultPermissions.ViewHistory) = 0 Then
                cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(3987), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                Exit Sub
            End If

            'select correct program
            Select Case StatusType
                Case StatusTypes.EnterpriseStatus
                    AppLine = AppPath & "SyncStatus6.exe"
                Case StatusTypes.DetailedStatus
                    AppLine = AppPath & "SyncStatusD.exe"
                    ' Embedded double quotes are doubled before quoting; a computer name a"b
                    ' becomes /C"a""b".
                    LogonId &= " /C" & Chr(34) & Replace(cSPI.SPI_GetComputerName, Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    LogonId &= " /U" & Chr(34) & Replace(cSPI.SPI_GetLogonId, Chr(34), Chr(34) & Chr(34)) & Chr(34)
                Case Else
                    ' Any status type other than the two handled above is thrown here and ends in
                    ' AssertDebugNotify, so no program is started.
                    Throw New ApplicationException("Invalid StatusType")
            End Select

            If Len(cSPI.cSPILog.LogFolder) > 0 Then 'optional log path override
                LogonId &= " /P" & Chr(34) & cSPI.cSPILog.LogFolder & Chr(34)
            End If
            If cSyncCommon.OptTraceUserInterface Then
                'enable monitor tracing if user pref for tracing UI is turned on
                If OptTraceWrap Then
                    LogonId &= " /TW"
                Else
                    LogonId &= " /T"
                End If
            End If
            ' see if logon address customizations are required
            ' note: the Status display programming is confused about which duplicate ExecId
            ' to use, so we'll pick the first one we find if progress chosen from Desktop
            If StatusType <> StatusTypes.EnterpriseStatus AndAlso ObjectIsBusy(TreeViewTag.ScheduleId, TreeViewTag.RelationId, _
                       TreeViewTag.PropPageType, ExecId) Then

                ' The AgentLogons table is filled here so the loop below reads current data.
                cSyncDBAccess.DataAdapterFill(cSyncDBAccess.Tables.AgentLogons, False, 0)
                ' Only a row whose ExecId and agent program ID both match is used, and the loop
                ' stops at the first match, so later logons for the same execution are ignored.
                For Each AgentLogonsRow In cSyncDBAccess.Tables.AgentLogons.Rows
                    With AgentLogonsRow
                        If .ExecId = ExecId AndAlso _
                                   .AgentPgmID = cSyncCommon.ProgIdSyncFiles Then
                            'pass logon id data on the command line
                            LogonId &= " /2" & .AgentGUID()
                            LogonId &= " /3" & .Computer()
                            LogonId &= " /4" & .AgentIPAddr()
                            LogonId &= " /5" & .AgentPort.ToString
                            Exit For ' no sense in looping for multiple devices on the same exec
                        End If
                    End With
                Next
            End If
            cSyncCommon.AsyncShell(Chr(34) & AppLine & Chr(34) & LogonId)
        Catch e As Exception
            AssertDebugNotify(e, "", MsgBoxStyle.Critical)
        End Try

    End Sub

    ' Updates the tree node's image depending on which state
    ' the tree node is in. It also makes sure the selected node
    ' image is in same state.
    Private Sub SetNodeValues(ByRef Node As UltraTreeNode, _
                    ByRef PropertyType As SyncAsyncMsgs.PropertyPageTypes, _
                    ByRef Flags As SyncAsyncMsgs.SyncPropFlags)
        ' Flag tests run in priority order. For a schedule, RUNNING beats SATTELITE, which beats
        ' ACTIVE, and none of them gives the complete image; so flags with both RUNNING and ACTIVE
        ' show the Run image. Page types not listed keep their current image.
        Select Case PropertyType
            Case SyncAsyncMsgs.PropertyPageTypes.PropPage_Schedule
                If (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_RUNNING) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.Run
                ElseIf (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_SATTELITE) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.ScheduleHeld
                ElseIf (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_ACTIVE) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.Schedule
                Else
                    Node.Override.NodeAppearance.Image = ImageIndexes.ScheduleComplete
                End If
            Case SyncAsyncMsgs.PropertyPageTypes.PropPage_Monitor
                If (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_RUNNING) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.Monitor
                ElseIf (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_SATTELITE) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.MonitorHeld
                Else
                    Node.Override.NodeAppearance.Image = ImageIndexes.MonitorIdle
                End If
            Case SyncAsyncMsgs.PropertyPageTypes.PropPage_File
                If (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_RUNNING) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.Run
                Else
                    Node.Override.NodeAppearance.Image = ImageIndexes.Relation
                End If
            Case SyncAsyncMsgs.PropertyPageTypes.PropPage_Restore
                If (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_RUNNING) Then
                    Node.Override.NodeAppearance.Image = ImageIndexes.Run
                Else
                    Node.Override.NodeAppearance.Image = ImageIndexes.Restore
                End If
        End Select

        ' The selected appearance is copied from the normal one even when no case above matched,
        ' so both always show the same image.
        Node.Override.SelectedNodeAppearance.Image = Node.Override.NodeAppearance.Image
        ' If we have a scanning status change, need to reload the node from DB tables
        If (Flags And SyncAsyncMsgs.SyncPropFlags.RELATION_SCAN_CHANGED) <> 0 Then
            ' A scan-state change reloads the node from the database tables after the image
            ' update, regardless of page type.
            ReloadNode(Node)
        End If
    End Sub

#End Region

End Class
