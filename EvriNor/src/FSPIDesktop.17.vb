' Partial desktop form code that keeps a most-recently-used database list in the registry and the
' toolbar, answers help requests, guards tree selection, tab changes and form closing, and runs
' drag and drop of property nodes on the tree. A drag starts in TreeView_MouseMove, which builds a
' comma-separated text payload of product name, the "DesktopTree" marker, product version, "Copy",
' the quoted Jet path, SQL database and server, and the node's tag key. TreeView_DragEnter and
' TreeView_DragDrop read that payload field by field in the same order. Form fields
' DragBoxFromMouseDown, DragNodeTag and the two drag cursors are shared between these handlers.
' Selection and closing both ask PropertyMgr to close pages first, so unsaved property pages can
' veto them.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinStatusBar
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports SPICommonLib.SPICommon
Imports System.Security.Permissions
Imports SyncOptionsLib.SyncOptions
Imports ObteLix.SPIForms

Partial Friend Class FSPIDesktop
        Inherits System.Windows.Forms.Form

		''' <summary>
		''' Prompt kinds; OverdueJob is fixed at 0 and firstprompt follows it as 1.
		''' </summary>
		Enum LoadSchedPrompt
			OverdueJob = 0
			firstprompt
		End Enum
		
		''' <summary>
		''' Values are distinct powers of two so they can be combined as bit flags, e.g. RootRels Or
		''' RootMons = 5 marks both root nodes.
		''' </summary>
		Private Enum ExpNode_Flags
			RootRels = 1
			RootScheds = 2
			RootMons = 4
			RootRests = 8
		End Enum
		
		''' <summary>
		''' Status kinds numbered from 1, so DetailedStatus = 2 and OldStatus = 3.
		''' </summary>
		Private Enum StatusTypes
			EnterpriseStatus = 1
			DetailedStatus
            OldStatus
		End Enum
		
		''' <summary>
		''' Puts the open database at the top of the MRU list, both in the registry values
		''' DBMRU0..DBMRU7 and in the "MRUList" toolbar tool.
		''' </summary>
		Private Sub MRUDatabaseUpdate()			
			Dim ValueStr As String
			Dim Items As UltraWinToolbars.ListToolItemsCollection
			Dim Item As ListToolItem
			Dim RegKey As RegistryKey = Nothing
			Dim index As Integer
			' Eight slots, indexes 0 to 7; slot 0 always holds the current database.
			Dim AMRU(7) As String
			Dim Cnt As Integer
			Dim handle As Integer
			
            Try
                ' Every exit path, including the early Exit Sub, passes through Finally, which
                ' pops this routine handle.
                handle = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.MRUDatabaseUpdate", -2)
                If MSPIDesktop.cAdoNet.IsSqlServer Then
                    ' SQL Server databases are shown as "[server] database"; Jet databases are
                    ' shown by file path.
                    ValueStr = "[" & MSPIDesktop.cAdoNet.SQLServerName & "] " & MSPIDesktop.cAdoNet.SQLDBName
                Else
                    ValueStr = MSPIDesktop.cAdoNet.JetPath
                End If
                Items = CType(ToolBarMgr.Tools.Item("MRUList"), UltraWinToolbars.ListTool).ListToolItems
                If Items.Count > 0 Then
                    ' If the current database is already first in the list, nothing needs to
                    ' change and the registry is left untouched.
                    If String.Compare(CStr(Items.Item(0).Value), ValueStr, True) = 0 Then
                        Exit Sub
                    End If
                End If
                
                RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(SPIMsgManager.cSPI.ProductRegBaseKey & "\Options", True)
                If RegKey Is Nothing Then
                    ' When the Options key does not exist yet it is created; if creation also
                    ' fails, error 1010 is attached and raised, and the Catch block reports it.
                    RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(SPIMsgManager.cSPI.ProductRegBaseKey & "\Options")
                    If RegKey Is Nothing Then
                        SPIMsgManager.cSPI.SPI_ErrAttach(1010, SPIMsgManager.SPI_Msg(2872) & SPIMsgManager.cSPI.ProductRegBaseKey & "\Options", True)
                        SPIMsgManager.cSPI.SPI_ErrRaise()
                    End If
                End If
                
                AMRU.SetValue(ValueStr, 0)
                ' Copies the stored entries after the current one, skipping blanks and any entry
                ' equal to the current database (case-insensitive), so it is never listed twice.
                ' Example: stored "A","B" with current "b" gives slots "b","A".
                For index = 0 To UBound(AMRU)
                    ValueStr = CStr(RegKey.GetValue("DBMRU" & index.ToString, ""))
                    If Len(ValueStr) > 0 Then
                        If String.Compare(ValueStr, AMRU.GetValue(0), True) <> 0 Then
                            Cnt = Cnt + 1
                            AMRU.SetValue(ValueStr, Cnt)
                            ' Stops once slot 7 is filled, so at most seven older entries are
                            ' kept.
                            If (Cnt >= UBound(AMRU)) Then
                                Exit For
                            End If
                        End If
                    End If
                Next index
                
                ' The toolbar list is rebuilt from the array. Filled slots are written back to
                ' DBMRU<index>, and empty slots have their registry value deleted so shorter lists
                ' leave no stale entries.
                Items.Clear()
                For index = 0 To UBound(AMRU)
                    If Len(AMRU(index)) > 0 Then
                        RegKey.SetValue("DBMRU" & index.ToString, AMRU(index))
                        Item = Items.Add(index.ToString)
                        Item.Value = AMRU(index)
                        ' Display text is numbered from 1, e.g. slot 0 shows as "1 - [server] db",
                        ' while the item key and Value keep the 0-based index and the raw string.
                        Item.Text = CType(index + 1, String) & " - " & AMRU(index)
                    Else
                        RegKey.DeleteValue("DBMRU" & index.ToString, False)
                    End If
                Next index
            Catch ex As Exception
                AssertDebugNotify(ex)
            Finally
                ' The registry key is closed whether the update succeeded or threw.
                If Not RegKey Is Nothing Then
                    RegKey.Close()
                    RegKey = Nothing
                End If
                SPIMsgManager.cSPI.SPI_RoutinePop(handle)
            End Try
        End Sub
        
		
		Private Sub FSPIDesktop_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
			Try
				' F1 on the form opens help topic "1" in the help namespace and marks the event
				' handled.
				Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, "1")
				hlpevent.Handled = True
			Catch ex As System.Exception 
				AssertDebugNotify(ex)
			End Try
		End Sub
		
		Private Sub TabStrip_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles TabStrip.HelpRequested
			Try
				' Only handles the request when a topic id is set; otherwise Handled stays false
				' and the request passes on to the form-level handler.
				If Len(MSPIDesktop.HelpTopicId) > 0 Then
					Help.ShowHelp(Me, MSPIDesktop.cSyncCommon.HelpNamespace, HelpNavigator.TopicId, MSPIDesktop.HelpTopicId)
					hlpevent.Handled = True
				End If
			Catch ex As System.Exception 
				AssertDebugNotify(ex)
			End Try
		End Sub

        Private Sub TreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView.KeyDown
            Try
                ' Delete in the tree runs the same action as the toolbar Delete tool, but only
                ' while that tool is enabled, so keyboard and toolbar obey the same rule.
                If e.KeyCode = System.Windows.Forms.Keys.Delete Then
                    If ToolBarMgr.Tools.Item("Delete").SharedProps.Enabled Then
                        e.Handled = True
                        mnuEditDelete()
                    End If
                End If
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try
        End Sub

        Private Sub TreeView_BeforeSelect(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTree.BeforeSelectEventArgs) Handles TreeView.BeforeSelect
            Dim handle As Integer = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.TreeView_BeforeSelect", -2)
            ' The old PreventRefresh value is saved so the Finally block can restore it, even on
            ' the early exits below.
            Dim SavePreventRefresh As Boolean = MSPIDesktop.PreventRefresh
            Try
                ' A busy display refuses any new selection.
                If DisplayIsBusy Then
                    e.Cancel = True
                    Return
                End If
                MSPIDesktop.PreventRefresh = True
                If Me.Enabled = False Then Exit Sub
                ' Closing the open property page can fail, for example when its contents are not
                ' valid. The selection change is then cancelled, and the first selected node is
                ' made active and focused again so the user stays on that page.
                If PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_Close) <> SPICommonLib.SPICommon.SPIErrors.SPIErr_Success Then
                    e.Cancel = True
                    If TreeView.SelectedNodes.Count > 0 Then
                        MSPIDesktop.fDesktop.TreeView.ActiveNode = MSPIDesktop.fDesktop.TreeView.SelectedNodes.Item(0)
                        MSPIDesktop.fDesktop.TreeView.Focus()
                    End If
                End If
            Catch ex As System.Exception
                AssertDebugNotify(ex)
            Finally
                MSPIDesktop.PreventRefresh = SavePreventRefresh
                SPIMsgManager.cSPI.SPI_RoutinePop(handle)
            End Try
        End Sub

        Private Sub TreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView.DragDrop
            Dim handle As Integer
            Dim type1Key As String
            Dim Key As String
            Dim DragKey As String
            Dim ProductName As String
            Dim DragTag As TreeViewTag
            Dim DropTag As TreeViewTag
            Dim JetPath As String
            Dim CurVersion As String
            Dim sName As String
            Dim dbName As String
            Dim sServer As String
            Dim CopyDrag As Boolean
            Dim DropNode As Infragistics.Win.UltraWinTree.UltraTreeNode
            Dim RuleNumber As Integer
            Dim StatusHandle As Integer

            Try
                handle = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.TreeView_DragDrop", -2)

                'Verify that this is a string format and part of this product
                If e.Data.GetDataPresent(DataFormats.UnicodeText) Then
                    Key = SPIMsgManager.cSPI.SPI_StringFromObj(e.Data.GetData(DataFormats.UnicodeText))
                    ProductName = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    ' The first field must be this product's name. "ArchiveSync" is also accepted
                    ' under an archive licence, and "MigratePro" when the product id is
                    ' P_DeskMigratePro.
                    If ProductName <> SPIMsgManager.cSPI.ProductName AndAlso (Not MSPIDesktop.cSyncLicense.ArchiveLicense OrElse ProductName <> "ArchiveSync") AndAlso (SPIMsgManager.cSPI.SPI_ProductId <> SPICommonLib.SPICommon.ProductIds.P_DeskMigratePro OrElse ProductName <> "MigratePro") Then Exit Sub
                    type1Key = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    If type1Key <> "DesktopTree" Then Exit Sub

                    type1Key = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    ' Versions are matched on the "major.minor." prefix, e.g. a payload version
                    ' "5.2.1" passes against "5.2.", but "5.20.1" does not.
                    CurVersion = CStr(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) & "." & CStr(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart) & "."
                    If Not (Microsoft.VisualBasic.Left(type1Key, Len(CurVersion)) = CurVersion) Then Exit Sub

                    DragKey = Key
                    ' The fields are read in the order TreeView_MouseMove writes them; sName first
                    ' receives the "Copy" field. After the server field, Key holds only the
                    ' dragged node's tag key.
                    sName = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    JetPath = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    dbName = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    sServer = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    ' CopyDrag is true only when the payload's Jet path, database name and server
                    ' all equal the open connection.
                    If (JetPath <> MSPIDesktop.cAdoNet.JetPath) OrElse (dbName <> MSPIDesktop.cAdoNet.SQLDBName) OrElse (sServer <> MSPIDesktop.cAdoNet.SQLServerName) Then
                        CopyDrag = 0
                    Else
                        CopyDrag = 1
                    End If
                    ' KeyState bit 8 is the Ctrl key. Under the Option Strict Off conversion,
                    ' "Copy" is chosen only when Ctrl is held and CopyDrag is false.
                    If e.KeyState And 8 AndAlso Not CopyDrag Then
                        sName = "Copy"
                    Else
                        sName = "Move"
                    End If

                    DragTag = New TreeViewTag
                    DragTag.Key = Key


                    ' Shows the wait cursor and a status message during the drop; the Finally
                    ' block clears it using StatusHandle.
                    StatusHandle = MSPIDesktop.cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.SPIStatusBarEnum_Status, SPIMsgManager.SPI_Msg(704), -1, Cursors.WaitCursor, Nothing, Nothing, False)

                    ' Drop coordinates come in screen space and are converted to tree client
                    ' coordinates before the node hit-test; dropping on empty space does nothing.
                    DropNode = TreeView.GetNodeFromPoint(TreeView.PointToClient(New System.Drawing.Point(e.X, e.Y)))
                    If DropNode Is Nothing Then Exit Sub

                    DropTag = DropNode.Tag
                    ' The drag tag takes the drop node's PropTab before the comparison. A
                    ' CompareTo result of 0 ends the drop without any action.
                    DragTag.PropTab = DropTag.PropTab

                    If (DragTag.CompareTo(DropTag) = 0) Then Exit Sub


                    Select Case DragTag.PropPageType
                        Case SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Agent, SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Schedule, SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Relation, SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_RelationRules
                            ' Agents, schedules, relations and rule sets are copied into the drop
                            ' node's folder, schedule, relation and rule. Success returns at once,
                            ' and any other result beeps.
                            If PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CopyProp, DragTag.PropPageType, DropTag.DesktopFolderId, DropTag.ScheduleId, DropTag.RelationId, DropTag.RuleNumber, False, 0, DragKey) = SPICommonLib.SPICommon.SPIErrors.SPIErr_Success Then Exit Sub
                            Beep()
                        Case SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_RelationRule
                            ' A single rule may only be dropped on a relation or rule node whose
                            ' RuleNumber is nonzero. On a relation node, rule number 0 is passed
                            ' to the copy.
                            If (DropTag.PropPageType <> SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Relation AndAlso DropTag.PropPageType <> SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_RelationRule) OrElse DropTag.RuleNumber = 0 Then
                                Beep()
                            Else
                                RuleNumber = DropTag.RuleNumber
                                If DropTag.PropPageType = SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Relation Then RuleNumber = 0
                                If PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CopyProp, DragTag.PropPageType, DropTag.DesktopFolderId, DropTag.ScheduleId, DropTag.RelationId, RuleNumber, False, 0, DragKey) = SPICommonLib.SPICommon.SPIErrors.SPIErr_Success Then Exit Sub
                                Beep()
                            End If
                        Case Else
                            Beep()
                    End Select
                End If

            Catch ex As Exception
                AssertDebugNotify(ex)
            Finally
                ' Clearing the drag box means the next mouse move cannot start another drag until
                ' a new start point is recorded.
                DragBoxFromMouseDown = Rectangle.Empty

                MSPIDesktop.cForms.SPI_UpdateStatusBar(SPIStatusBarEnum.SPIStatusBarEnum_Text, "", StatusHandle)
                SPIMsgManager.cSPI.SPI_RoutinePop(handle)
            End Try
        End Sub

        Private Sub TreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView.DragEnter
            Dim handle As Integer
            Dim type1Key As String
            Dim Key As String
            Dim ProductName As String
            Dim TVTag As TreeViewTag
            Dim JetPath As String
            Dim CurVersion As String
            Dim dbName As String
            Dim sServer As String
            Dim CopyDrag As Boolean

            Try
                handle = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.TreeView_DragEnter", -2)
                ' Starts as None, so any payload that fails the checks below is shown as not
                ' droppable.
                e.Effect = DragDropEffects.None

                'Verify that this is a string format and part of this product
                If e.Data.GetDataPresent(DataFormats.UnicodeText) Then
                    Key = SPIMsgManager.cSPI.SPI_StringFromObj(e.Data.GetData(DataFormats.UnicodeText))
                    ProductName = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    If ProductName <> SPIMsgManager.cSPI.ProductName AndAlso (Not MSPIDesktop.cSyncLicense.ArchiveLicense OrElse ProductName <> "ArchiveSync") AndAlso (SPIMsgManager.cSPI.SPI_ProductId <> SPICommonLib.SPICommon.ProductIds.P_DeskMigratePro OrElse ProductName <> "MigratePro") Then GoTo NormalExit
                    type1Key = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    If type1Key <> "DesktopTree" Then GoTo NormalExit

                    type1Key = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    CurVersion = CStr(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) & "." & CStr(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart) & "."
                    If Not (Microsoft.VisualBasic.Left(type1Key, Len(CurVersion)) = CurVersion) Then GoTo NormalExit

                    ' Consumes the "Copy" field so the following reads land on the Jet path,
                    ' database and server, matching TreeView_DragDrop.
                    ProductName = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    JetPath = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    dbName = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    sServer = SPIMsgManager.cSPI.SPI_ParseDelimitedString(Key, ",")
                    If (JetPath <> MSPIDesktop.cAdoNet.JetPath) OrElse (dbName <> MSPIDesktop.cAdoNet.SQLDBName) OrElse (sServer <> MSPIDesktop.cAdoNet.SQLServerName) Then
                        CopyDrag = 0
                    Else
                        CopyDrag = 1
                    End If

                    TVTag = New TreeViewTag
                    TVTag.Key = Key
                    ' Records the dragged page type on the form while the drag is over the tree.
                    Me.DragPropType = TVTag.PropPageType

                    ' Uses the same Ctrl and database-match rule as TreeView_DragDrop, so the
                    ' cursor effect agrees with how the drop is labelled.
                    If e.KeyState And 8 AndAlso Not CopyDrag Then
                        e.Effect = DragDropEffects.Copy
                    Else
                        e.Effect = DragDropEffects.Move
                    End If
                End If
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try

' The GoTo exits jump here so the routine handle is popped on every path.
NormalExit:
            SPIMsgManager.cSPI.SPI_RoutinePop(handle)
        End Sub

        Private Sub TreeView_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles TreeView.GiveFeedback
            Try
                ' Custom cursors are used only when they exist; otherwise the system default drag
                ' cursors stay in effect.
                If (e.Effect And DragDropEffects.Move) <> 0 Then
                    If Not DragCursorMove Is Nothing Then
                        Cursor.Current = DragCursorMove
                        e.UseDefaultCursors = False
                    End If
                Else
                    If Not DragCursorCopy Is Nothing Then
                        Cursor.Current = DragCursorCopy
                        e.UseDefaultCursors = False
                    End If
                End If
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try
        End Sub

        Private Sub TreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseUp
            Try
                ' Releasing the button clears the drag start box and tag, so a later move without
                ' a new press cannot start a drag.
                DragBoxFromMouseDown = Rectangle.Empty
                DragNodeTag = Nothing
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try
        End Sub

        Private Sub TreeView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseMove
            ' No drag starts while the property class is suppressing events.
            If Not PropClass Is Nothing AndAlso PropClass.SkipEvents Then Exit Sub

            Try
                ' A drag begins only with the left button down, a recorded start box, and the
                ' pointer outside that box, so small jitters on click do not start a drag.
                If (e.Button And MouseButtons.Left) <> 0 AndAlso DragBoxFromMouseDown <> Rectangle.Empty AndAlso Not DragBoxFromMouseDown.Contains(e.X, e.Y) Then
                    Try
                        ' Only agent, schedule, relation and rule-set nodes can be dragged; every
                        ' other page type returns here.
                        Select Case DragNodeTag.PropPageType
                            Case SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Agent, SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Schedule, SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_Relation, SyncAsyncMsgsLib.SyncAsyncMsgs.PropertyPageTypes.Property_RelationRules
                            Case Else
                                Exit Sub
                        End Select
                    Catch
                    End Try
                    ' Payload layout read back by TreeView_DragEnter and TreeView_DragDrop. Path,
                    ' database and server are quoted with inner quotes doubled so commas inside
                    ' them stay within one field, and the node's key comes last.
                    Dim Key As String = SPIMsgManager.cSPI.ProductName & ",DesktopTree," & SPIMsgManager.SPI_ProductVersion() & ",Copy,""" & Replace(MSPIDesktop.cAdoNet.JetPath, """", """""") & """,""" & Replace(MSPIDesktop.cAdoNet.SQLDBName, """", """""") & """,""" & Replace(MSPIDesktop.cAdoNet.SQLServerName, """", """""") & """," & DragNodeTag.Key
                    Dim DragResult As System.Windows.Forms.DragDropEffects


                    SPIMsgManager.cSPI.cSPILog.InsertMsg("Starting Drag/Drop for: " & Key, True, True)
                    ' DoDragDrop blocks until the drop finishes or is cancelled, offering every
                    ' effect; the target picks Copy or Move.
                    DragResult = TreeView.DoDragDrop(Key, DragDropEffects.All)
                    If DragResult = DragDropEffects.Move Then
                    End If

                    ' The drag cursors are disposed after each drag and set to Nothing, which also
                    ' makes TreeView_GiveFeedback fall back to default cursors.
                    If Not DragCursorMove Is Nothing Then DragCursorMove.Dispose() : DragCursorMove = Nothing
                    If Not DragCursorCopy Is Nothing Then DragCursorCopy.Dispose() : DragCursorCopy = Nothing
                End If
            Catch ex As Exception
                AssertDebugNotify(ex)
            Finally
            End Try
        End Sub

        Private Sub FSPIDesktop_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            Dim handle As Integer
            Try
                handle = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.FSPIDesktop_FormClosing", -2)
                Dim Results As Integer
                ' Both the main and the wizard property managers must close all pages. If either
                ' fails, closing is cancelled unless the system is shutting down, and the second
                ' manager is skipped once the first refuses.
                If Not PropertyMgr Is Nothing Then
                    Results = PropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CloseAll)
                    If Results <> SPICommonLib.SPICommon.SPIErrors.SPIErr_Success AndAlso Not MSPIDesktop.SystemShutdown Then
                        e.Cancel = True
                        GoTo NormalExit
                    End If
                End If
                If Not MSPIDesktop.WizPropertyMgr Is Nothing Then
                    Results = MSPIDesktop.WizPropertyMgr.PerformAction(SyncProperties.PropertyActions.PropAction_CloseAll)
                    If Results <> SPICommonLib.SPICommon.SPIErrors.SPIErr_Success AndAlso Not MSPIDesktop.SystemShutdown Then
                        e.Cancel = True
                        GoTo NormalExit
                    End If
                End If
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try
NormalExit:
            SPIMsgManager.cSPI.SPI_RoutinePop(handle)
        End Sub

        Private Sub TabStrip_SelectedTabChanging(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangingEventArgs) Handles TabStrip.SelectedTabChanging
            Dim handle As Integer
            Try
                handle = SPIMsgManager.cSPI.SPI_RoutinePush("FSPIDesktop.TabStrip_SelectedTabChanging", -2)
                ' Tab changes are not checked while the form is disabled, while events are
                ' suppressed, or when no tab is selected yet.
                If Me.Enabled = False Then Exit Sub

                If Not PropClass Is Nothing Then
                    If PropClass.SkipEvents Then Exit Sub
                    If (TabStrip.SelectedTab Is Nothing) Then Exit Sub
                    If Not PropertyMgr Is Nothing Then
                        ' Invalid properties on the current tab keep the user on that tab.
                        If PropClass.ValidProperties(System.IntPtr.Zero, False) = False Then e.Cancel = True
                    End If
                End If
            Catch ex As Exception
                SPIMsgManager.SPI_AssertNotify(ex)
                ' Any exception during validation also cancels the tab change.
                e.Cancel = True
            Finally
                SPIMsgManager.cSPI.SPI_RoutinePop(handle)
            End Try
        End Sub

        Private Sub StatusStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles StatusStrip.ItemClicked
            Try
                ' Only a status item with an image and no text opens the scheduler configuration;
                ' clicks on text items are ignored.
                If Len(e.ClickedItem.Text) = 0 AndAlso Not e.ClickedItem.Image Is Nothing Then
                    ConfigureSchedulers()
                End If
            Catch ex As Exception
                AssertDebugNotify(ex)
            End Try

        End Sub

        Private ReadOnly Property SPI_MapiUserUpdateMsg() As Integer
            Get
                ' Static keeps the registered message id across calls. RegisterWindowMessage
                ' returns the same id for the same string in every process, and 0 means not yet
                ' registered, so registration is retried on the next call.
                Static cl As Integer
                If (cl = 0) Then cl = MSPIRas.RegisterWindowMessage("SPI_MapiUserUpdateMsg")
                SPI_MapiUserUpdateMsg = cl
            End Get
        End Property

        Private ReadOnly Property SPI_SchedulersUpdateMsg() As Integer
            Get
                ' Cached the same way as SPI_MapiUserUpdateMsg, under its own message name.
                Static co As Integer
                If (co = 0) Then co = MSPIRas.RegisterWindowMessage("SPI_SchedulersUpdateMsg")
                SPI_SchedulersUpdateMsg = co
            End Get
        End Property

        Friend Sub cSyncAsyncMsgs_MainThreadCallback()
            ' Starts a 500 ms refresh only when the timer is idle, so repeated callbacks share one
            ' pending tick instead of pushing it back each time.
            If Not RefreshTimer.Enabled Then
                RefreshTimer.Interval = 500
                RefreshTimer.Enabled = True
            End If
        End Sub
    End Class
