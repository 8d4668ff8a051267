Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Imports System.Collections.Generic
Imports System.Data.Common

Imports System.Data
Imports System.Data.SqlClient

Imports System.ServiceProcess.ServiceController
Imports System.ServiceProcess.ServiceControllerStatus
Imports QuaroTo.SPIServerSet
Imports SPIAgentSetLib.SPIAgentSet
Imports SPICommonLib
Imports ObteLix.SPIForms
Imports SPILicenseLib.SPILicense
Imports SPIDBLib.SPIDB
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.SyncDB
Imports SyncDBLib.DBTables
Imports SyncUtilLib.SyncUtil
Imports SyncLicenseLib.SyncLicense
Imports SyncObjSecurityLib.SyncObjSecurity
Imports SyncOptionsLib.SyncOptions
Imports SyncAsyncMsgsLib.SyncAsyncMsgs


Partial Friend Class FSPIDesktop
    Inherits System.Windows.Forms.Form



#Region "Async messages received"

    ''' <summary>
    ''' Handles a property-change message. Cached tables are refilled only for a forced, newer
    ''' refresh. Matching tree nodes are renamed and re-iconed in either case.
    ''' </summary>
    Private Sub UpdateNodesForObject(ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String)
        Static ChangeFromDate As Date = #1/1/1900#
        Dim Node As UltraTreeNode
        Dim ThisNode As UltraTreeNode
        Dim Info As TreeViewTag

        Const Proc As String = "FSPIDesktop.UpdateNodesForObject"
        Dim PrevToken As Integer
        Dim ScheduleRows() As JobDefinitionsRow
        Dim JDRow As JobDefinitionsRow
        Dim MISubRows() As MonitorIntervalsRow
        Dim MISubRow As MonitorIntervalsRow
        Dim RelationAgentSubRows() As RelationAgentsRow
        Dim RelationAgentSubRow As RelationAgentsRow
        Dim RootPathSubRows() As RootPathsRow
        Dim RootPathSubRow As RootPathsRow
        Dim RuleSubRows() As RelationRulesRow
        Dim RuleSubRow As RelationRulesRow
        Dim PathSubRows() As RelationRulePathsRow
        Dim PathSubRow As RelationRulePathsRow
        Dim RuleRow() As RelationRulePathsRow
        Dim SubRow As RelationRulePathsRow
        Dim ConstraintsOff As Boolean

        Dim cr As Integer

        Try
            cr = cSPI.SPI_RoutinePush(Proc) 'simple stack push

            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(ObjChanges.ToString)

            ' A refresh happens only when the message carries the ForceRefresh flag and its
            ' DBToken is greater than m_TokenUsedInRefresh, so an older or equal token updates
            ' only names and icons from the cached rows.
            If (ObjChanges.Flags And AgentMsg_Flags.AsyncMsgFlag_ForceRefresh) AndAlso ObjChanges.DBToken > m_TokenUsedInRefresh Then
                cSyncCommon.WaitForToken(ObjChanges.DBToken, PrevToken)

                ' Constraints stay off while rows are deleted and refilled. Turning them back
                ' on revalidates the whole DataSet and throws if the refill left inconsistent
                ' rows, so the tree is then not updated.
                cSyncDBAccess.Tables.EnforceConstraints = False
                ConstraintsOff = True

                ' Ids are tested as nonzero integers in this order: folder, then schedule,
                ' then relation. Only the first nonzero one is refreshed.
                If ObjChanges.FolderId Then
                    ' No cached folder rows are deleted before this fill, unlike the other
                    ' branches.
                    cAdoNet.FillDataTable("Select * from DesktopFolders Where DesktopFolderId=" & ObjChanges.FolderId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.DesktopFolders)

                ElseIf ObjChanges.ScheduleId Then
                    'A schedule's nature was (just) changed to cntinuous or non-continuous or its interval changed from non-continuous to contunuous.
                    cAdoNet.FillDataTable("Select * from Schedules Where ScheduleId=" & ObjChanges.ScheduleId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.Schedules)
                    ScheduleRows = CType(cSyncDBAccess.Tables.JobDefinitions.Select("ScheduleId=" & ObjChanges.ScheduleId), JobDefinitionsRow())
                    ' The Delete and AcceptChanges pair removes these rows from the table
                    ' before the refill, so job definitions that no longer exist in the
                    ' database do not stay in the cache.
                    For Each JDRow In ScheduleRows
                        JDRow.Delete()
                    Next
                    ' AcceptChanges on a whole table commits every pending change in it, not
                    ' just these deletions, so any unsaved edits to other JobDefinitions rows
                    ' are accepted here too.
                    cSyncDBAccess.Tables.JobDefinitions.AcceptChanges()
                    cAdoNet.FillDataTable("Select * from JobDefinitions Where ScheduleId=" & ObjChanges.ScheduleId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.JobDefinitions)

                    ' Monitor intervals are replaced only when the change is to that property
                    ' page. Other schedule changes leave them as cached.
                    If ObjChanges.PropertyType = PropertyPageTypes.ptMonitorIntervals Then
                        MISubRows = CType(cSyncDBAccess.Tables.MonitorIntervals.Select("ScheduleId=" & ObjChanges.ScheduleId), MonitorIntervalsRow())
                        For Each MISubRow In MISubRows
                            MISubRow.Delete()
                        Next
                        cSyncDBAccess.Tables.MonitorIntervals.AcceptChanges()
                        cAdoNet.FillDataTable("Select * from MonitorIntervals Where ScheduleId=" & ObjChanges.ScheduleId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.MonitorIntervals)
                    End If

                ElseIf ObjChanges.RelationId AndAlso ObjChanges.RuleNumber = 0 Then
                    'A relation's one of its RootPath, Agents or ConflictResolutions (not its rules)
                    '   was changed and/or a row was inserted into one of
                    '       RelationRoots
                    '       RelationAgents
                    '       RootPaths
                    'However, we have no way of knowing the PrimaryKey of the changed row
                    '   (because the Service also refreshes the row after the TaskComplete and when data changes are replicated to another agent).
                    'At this time we have no way of knowing whether this Datarow has a row in the RT or RAT tables
                    '   (if it does, it's the active row, if not, we are creating a new row).
                    'One solution would let the Service change Lookup$RefreshTable to include the
                    '   newly-inserted row's TableId and RecordId separated by a space (as it currently does with DirectoryCompare$A).
                    'Then this Desktop would only have to refresh the newly-inserted row.
                    'However, for Property$RelationResume and ExcludeDirs$A, ReplGroupAgents$A and Precmd/PostCmd$R the Service doesn't
                    '   even know the PrimaryKey of the row. For those, it sends Lookup$RefreshTable='RArelationid rulenumber'
                    'However, the Service does refresh the rows that it changed in the database in DB.RelationNameChange
                    '   (just before the following two lines were added). That works well, but the person opening the
                    '   dialog may change things before this Desktop receives the event msg. So we will just refresh all of the schedule's child rows.
                    'For RelationName changes use RelationId (which is also true for RuleName changes
                    '   but we are deleting the RuleNumbers in that case because we are deleting the RelationId versions.
                    cAdoNet.FillDataTable("Select * from RelationRoots Where RelationId=" & ObjChanges.RelationId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RelationRoots)

                    ' RelationRoots above is filled without deleting first. The four tables
                    ' below are cleared for this relation and then refilled.
                    RelationAgentSubRows = CType(cSyncDBAccess.Tables.RelationAgents.Select("RelationId=" & ObjChanges.RelationId), RelationAgentsRow())
                    For Each RelationAgentSubRow In RelationAgentSubRows
                        RelationAgentSubRow.Delete()
                    Next
                    cSyncDBAccess.Tables.RelationAgents.AcceptChanges()
                    cAdoNet.FillDataTable("Select * from RelationAgents Where RelationId=" & ObjChanges.RelationId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RelationAgents)

                    RootPathSubRows = CType(cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & ObjChanges.RelationId), RootPathsRow())
                    For Each RootPathSubRow In RootPathSubRows
                        RootPathSubRow.Delete()
                    Next
                    cSyncDBAccess.Tables.RootPaths.AcceptChanges()
                    cAdoNet.FillDataTable("Select * from RootPaths Where RelationId=" & ObjChanges.RelationId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RootPaths)

                    RuleSubRows = CType(cSyncDBAccess.Tables.RelationRules.Select("RelationId=" & ObjChanges.RelationId), RelationRulesRow())
                    For Each RuleSubRow In RuleSubRows
                        RuleSubRow.Delete()
                    Next
                    cSyncDBAccess.Tables.RelationRules.AcceptChanges()
                    cAdoNet.FillDataTable("Select * from RelationRules Where RelationId=" & ObjChanges.RelationId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RelationRules)

                    PathSubRows = CType(cSyncDBAccess.Tables.RelationRulePaths.Select("RelationId=" & ObjChanges.RelationId), RelationRulePathsRow())
                    For Each PathSubRow In PathSubRows
                        PathSubRow.Delete()
                    Next
                    cSyncDBAccess.Tables.RelationRulePaths.AcceptChanges()
                    cAdoNet.FillDataTable("Select * from RelationRulePaths Where RelationId=" & ObjChanges.RelationId, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RelationRulePaths)

                ElseIf ObjChanges.RelationId AndAlso ObjChanges.RuleNumber Then
                    'Refresh the row that was just changed.
                    cAdoNet.FillDataTable("Select * from RelationRules Where RelationId=" & ObjChanges.RelationId & "and RuleNumber=" & ObjChanges.RuleNumber, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RelationRules)

                    ' Only the paths of this one rule are replaced. Other rules of the
                    ' relation keep their cached rows.
                    RuleRow = CType(cSyncDBAccess.Tables.RelationRulePaths.Select("RelationId=" & ObjChanges.RelationId & "and RuleNumber=" & ObjChanges.RuleNumber), RelationRulePathsRow())
                    For Each SubRow In RuleRow
                        SubRow.Delete()
                    Next
                    cSyncDBAccess.Tables.RelationRulePaths.AcceptChanges()
                    cAdoNet.FillDataTable("Select * from RelationRulePaths Where RelationId=" & ObjChanges.RelationId & "and RuleNumber=" & ObjChanges.RuleNumber, CType(Nothing, System.Data.DataTable), , , , , , cSyncDBAccess.Tables.RelationRulePaths)
                End If
                ConstraintsOff = False
                cSyncDBAccess.Tables.EnforceConstraints = True
            End If

            'BeginUpdate

            TreeView.BeginUpdate()

            'Loop through all of the TreeNodes looking for a match in the db.

            For Each Node In TreeView.Nodes
                ' Only the top level and its children are scanned here. Deeper levels are
                ' reached through the Update routines below.
                For Each ThisNode In Node.Nodes
                    Info = CType(ThisNode.Tag, TreeViewTag)

                    ' A child whose first subnode has empty text is skipped, so nothing
                    ' beneath it is renamed.
                    If ThisNode.HasNodes AndAlso Len(ThisNode.Nodes.Item(0).Text) = 0 Then
                        Continue For
                    End If

                    Select Case Info.PropPageType
                        Case PropertyPageTypes.Schedules, PropertyPageTypes.Monitors
                            UpdateScheduleNodes(ThisNode, ObjChanges, NewObjName)

                        Case PropertyPageTypes.ptAgentRelation, PropertyPageTypes.ptPropsRelation 'Get all of the agents (to process with the property pages).
                            UpdateRelationNodes(ThisNode, ObjChanges, NewObjName)
                    End Select
                Next
            Next

            ' Names and icons may have changed, so the buttons and menus are reevaluated for
            ' the active node.
            If Not (TreeView.ActiveNode Is Nothing) Then EnableButtonsAndMenus(TreeView.ActiveNode)

        Catch ex As Exception
            AssertDebugNotify(ex)
            If ConstraintsOff Then
                Try
                    cSyncDBAccess.Tables.EnforceConstraints = True
                Catch ex2 As Exception
                    AssertDebugNotify(ex2)
                End Try
            End If

        Finally
            'End Update
            TreeView.EndUpdate()

            cSPI.SPI_RoutinePop(cr) 'simple stack pop
        End Try
    End Sub

    Private Sub UpdateScheduleNodes(ByVal Node As UltraTreeNode, ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String)
        Dim ThisNode As UltraTreeNode
        Dim Info As TreeViewTag
        Dim cr As Integer

        Const Proc As String = "FSPIDesktop.UpdateScheduleNodes"

        Try
            cr = cSPI.SPI_RoutinePush(Proc)

            For Each ThisNode In Node.Nodes
                ' An empty-text node ends the scan, so siblings after it are never examined.
                If Len(ThisNode.Text) = 0 Then Exit Sub
                Info = CType(ThisNode.Tag, TreeViewTag)
                ' When the message names a relation, every schedule child is searched for
                ' relation nodes and the loop does not stop early. Otherwise only the first
                ' matching schedule is updated.
                If ObjChanges.RelationId Then 'ObjChanges.RelationID was changed (and possibly ObjChanges.RuleNumber).
                    UpdateRelationNodes(ThisNode, ObjChanges, NewObjName)
                ElseIf Info.ScheduleId = ObjChanges.ScheduleId Then
                    UpdateNodeNameAndIcon(ThisNode, ObjChanges, NewObjName)
                    Exit Sub
                End If
            Next

        Catch ex As System.Exception
            AssertDebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(cr)
        End Try
    End Sub

    Private Sub UpdateRelationNodes(ByVal Node As UltraTreeNode, ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String)
        Dim ThisNode As UltraTreeNode
        Dim Info As TreeViewTag
        Dim cr As Integer

        Const Proc As String = "FSPIDesktop.UpdateRelationNodes"

        Try
            cr = cSPI.SPI_RoutinePush(Proc)

            For Each ThisNode In Node.Nodes
                If Len(ThisNode.Text) = 0 Then Exit Sub
                Info = CType(ThisNode.Tag, TreeViewTag)
                If Info.RelationId = ObjChanges.RelationId Then
                    ' Rule nodes are updated before the relation node, and the search stops at
                    ' the first relation with this RelationId.
                    UpdateRuleNodes(ThisNode, ObjChanges, NewObjName)

                    ' For a rule change the relation node keeps its name and icon. Only the
                    ' matching rule node was updated.
                    If ObjChanges.RuleNumber Then Exit Sub

                    UpdateNodeNameAndIcon(ThisNode, ObjChanges, NewObjName)

                    Exit Sub
                End If
            Next

        Catch ex As Exception
            AssertDebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(cr)
        End Try
    End Sub

    Private Sub UpdateRuleNodes(ByVal Node As UltraTreeNode, ByVal ObjChanges As AgentMsg_PropertyChange, ByVal NewObjName As String)
        Dim ThisNode As UltraTreeNode
        Dim Info As TreeViewTag
        Dim cr As Integer

        Const Proc As String = "FSPIDesktop.UpdateRuleNodes"

        Try
            cr = cSPI.SPI_RoutinePush(Proc)

            For Each ThisNode In Node.Nodes
                If Len(ThisNode.Text) = 0 Then Exit Sub
                Info = CType(ThisNode.Tag, TreeViewTag)
                ' Matching is by RuleNumber alone because these nodes are already children of
                ' the relation with this RelationId.
                If Info.RuleNumber = ObjChanges.RuleNumber Then
                    UpdateNodeNameAndIcon(ThisNode, ObjChanges, NewObjName)
                ElseIf Info.RelationId = ObjChanges.RelationId AndAlso PropClass IsNot Nothing AndAlso PropClass.RelationId = ObjChanges.RelationId AndAlso PropClass.PropType = PropertyPageTypes.ptRule Then
                    'A rule's path string changed but we are not displaying the current rule ... just call PropClass.Refresh.
                    cSPI.cSPILog.InsertMsg("Refreshing the current node. ")
                    ' This only logs. The refresh below runs whether or not there are
                    ' unapplied edits.
                    If cmdApply.Enabled Then
                        'User is in the process of editing the current node but is not using the RT to navigate or update the active dlg tab.
                        cSPI.cSPILog.InsertMsg("Node is busy being updated by user. Key=" & Info.Key)
                    End If

                    'The RT is not being used to navigate through the dlg tabs. If PropClass.Refresh called CancelAction, cmdCancel will die.
                    PropClass.Refresh()
                End If
            Next

        Catch ex As System.Exception
            AssertDebugNotify(ex)
        Finally
            cSPI.SPI_RoutinePop(cr)
        End Try
    End Sub

#End Region

    Private Sub DeleteSyncObject(ByVal Node As UltraTreeNode)
        'UPGRADE_NOTE: Action was upgraded to Action_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Dim Action_Renamed As Integer
        ' The push happens before Try, so the pop in Finally balances it on every exit path,
        ' including the early exits below.
        Dim cr As Integer = cSPI.SPI_RoutinePush("FSPIDesktop.DeleteSyncObject")
        Dim Info As TreeViewTag
        Dim StatusBarHandle As Integer
        Dim SetBusy As Boolean

        Try
            If Node Is Nothing Then Exit Sub

            ' While another operation holds the flag, the delete is refused with a beep.
            If RefreshTreeBusy Then
                Beep()
                Exit Sub
            End If

            RefreshTreeBusy = True
            SetBusy = True

            StatusBarHandle = cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.sbShowText, "Deleting...", -1, Cursors.WaitCursor)

            Info = CType(Node.Tag, TreeViewTag)

            ' The tree is not changed here. Only the delete request is passed on, with every
            ' id from the node's tag.
            Action_Renamed = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Delete, Info.PropPageType, Info.DesktopFolderId, Info.ScheduleId, Info.RelationId, Info.RuleNumber)

            'Expecting the Service to change the row to NoAction if the schedule/condition/relation/agent/rule is invalid.

        Catch ex As Exception
            AssertDebugNotify(ex, SPI_Msg(737))
        Finally
            ' A handle of 0 means the status text was never shown, as on the early exits, so
            ' there is nothing to hide.
            If StatusBarHandle Then
                DragBoxFromMouseDown = System.Drawing.Rectangle.Empty
                cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.sbHideText, "", StatusBarHandle)
            End If

            If SetBusy Then RefreshTreeBusy = False

            cSPI.SPI_RoutinePop(cr)
        End Try
    End Sub

    Public Sub ProcessNodeClick()

        Dim Info As TreeViewTag
        Dim cr As Integer
        Dim OK As Boolean
        Dim StatusBarHandle As Integer = -1

        ' This test is outside Try, so a reentrant call returns without clearing the flag held
        ' by the running call.
        If DisplayIsBusy Then Exit Sub

        Const Proc As String = "FSPIDesktop.ProcessNodeClick"

        Try
            cr = cSPI.SPI_RoutinePush(Proc)

            DisplayIsBusy = True

            ' Exiting inside Try still runs Finally, which clears DisplayIsBusy and pops the
            ' routine stack.
            If TreeView.Nodes.Count = 0 Then Exit Sub

            If TreeView.ActiveNode Is Nothing Then
                ' The value returned when enabling is passed back afterwards, so the setting
                ' in force before the first node is selected is put back.
                OK = NewFormEnabled(True)
                TreeView.ActiveNode = TreeView.Nodes(0)
                TreeView.ActiveNode.Selected = True
                NewFormEnabled(OK)
            End If

            'LastNodeInfo is valid only for the current iteration of cProperties
            '   but can contain an object remaining from the last iteration of cProperties.
            'LastPropGroup is valid only for the current iteration of cProperties
            '   but can contain an object remaining from the last iteration of cProperties.

            Info = CType(TreeView.ActiveNode.Tag, TreeViewTag)

            If cSPI.cSPILog.LogIsActive Then cSPI.cSPILog.InsertMsg(Info.ToString)

            ' Pages are rebuilt only when the node differs from the last one displayed.
            ' Clicking the same node again just refreshes the buttons. Resetting LastPropGroup
            ' makes the new page start from its first group.
            If Not (Info.CompareTo(LastNodeInfo) = 0) Then
                LastPropGroup = ""

                StatusBarHandle = cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.sbShowText, SPI_Msg(641), -1, Cursors.WaitCursor, Nothing, Nothing, True)

                DisplayPropPage()
            End If

            ' LastNodeInfo is updated for the comparison on the next click. If DisplayPropPage
            ' throws, this is skipped and the same node will be displayed again.
            If TreeView.ActiveNode IsNot Nothing Then Info.Copy(LastNodeInfo)

            EnableButtonsAndMenus(TreeView.ActiveNode)

        Catch ex As System.Exception
            AssertDebugNotify(ex)
        Finally
            DisplayIsBusy = False

            ' The handle starts at -1 and is set only when pages are rebuilt, so the status
            ' text is hidden only when it was shown.
            If StatusBarHandle >= 0 Then
                DragBoxFromMouseDown = System.Drawing.Rectangle.Empty
                cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.sbHideText, "", StatusBarHandle)
            End If

            cSPI.SPI_RoutinePop(cr)
        End Try
    End Sub
End Class
