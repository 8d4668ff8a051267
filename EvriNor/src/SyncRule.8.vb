Option Strict Off
Option Explicit On

Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinEditors
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncCommonLib.SyncCommon
Imports SyncDBLib.DBTables

Partial Friend Class SyncRule

#Region "Controls of the attribute and migrate pages"
    ''' <summary>
    ''' These fields hold the controls of the attribute page and the migration pages; the same names
    ''' are passed as strings in InitPropertyGroup and DisplayPropGroupMigrateUsers, so renaming a
    ''' field means changing those strings too.
    ''' </summary>
    Private lblAttrHeader As Label
    Private lblForceOff As Label
    Private lblForceOn As Label
    Private lblAttrDirectory As Label
    Private lblAttrArchive As Label
    Private lblAttrSystem As Label
    Private lblAttrHidden As Label
    Private lblAttrReadOnly As Label
    Private lblAttrNormal As Label
    Private lblInclAttr As Label
    Private lblExclAttr As Label
    Private chkIncludeNormal As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeSystem As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeDirectory As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkClearSourceArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkExcludeReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkExcludeHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkExcludeArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkExcludeSystem As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkExcludeNormal As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkForceOnHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkForceOnArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkForceOnReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkForceOffHidden As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkForceOffArchive As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkForceOffReadOnly As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkExcludeDirectory As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private grpIfCopied As GroupBox
    Private chkExcludeOffline As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeOffline As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private lblOffline As Label
    Private chkExcludeSymLink As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeSymLink As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private lblSymLink As Label
    Private chkExcludeIndexed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkIncludeIndexed As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private lblIndexed As Label
    Private chkUseFolderAttr As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkAttrOnCopies As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private lblMigrateUsersDescription As Label
    Private frameUserConflictResolution As GroupBox
    Private lblUserConflictDescription As Label
    Private lblPassword As Label
    Private chkCopyLocalUsers As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private chkSetPassword As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Private txtPassword As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private txtUserPrefix As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private txtUserSuffix As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Private optsUserConflictResolution As Infragistics.Win.UltraWinEditors.UltraOptionSet
#End Region

#Region "Identity"
    ''' <summary>
    ''' These auto-implemented properties carry the identity the host sets before use: RelationId
    ''' keys every table lookup in this class, and FolderId and ScheduleId are passed through to
    ''' NotifyPropertyChange.
    ''' </summary>
    Public Property FolderId() As Integer Implements _StdPropClass.FolderId
    Public Property ScheduleId() As Integer Implements _StdPropClass.ScheduleId
    Public Property RelationId() As Integer Implements _StdPropClass.RelationId
    Public Property PropType() As PropertyPageTypes Implements _StdPropClass.PropType
    Public Property EffectiveRights() As AgentMsg_SecurityGrantedFlags Implements _StdPropClass.EffectiveRights

    ' Over the fields the class's other files use.
    Public Property AsWizard() As Boolean Implements _StdPropClass.AsWizard
        Get
            Return m_AsWizard
        End Get
        Set(ByVal Value As Boolean)
            m_AsWizard = Value
        End Set
    End Property

    Public Property RuleNum() As Integer Implements _StdPropClass.RuleNum
        Get
            Return m_RuleNum
        End Get
        Set(ByVal Value As Integer)
            ' The setter narrows to Short, so a value outside -32768..32767 throws
            ' OverflowException here rather than later in a table lookup.
            m_RuleNum = CShort(Value)
        End Set
    End Property

    ''' <summary>
    ''' While this flag is set, ValidProperties returns False and the control event handlers return
    ''' early; ValidProperties raises it while it writes the rows, so its own control changes do not
    ''' re-enter it.
    ''' </summary>
    Public Property SkipEvents() As Boolean Implements _StdPropClass.SkipEvents
        Get
            Return pSkipEvents
        End Get
        Set(ByVal Value As Boolean)
            pSkipEvents = Value
        End Set
    End Property
#End Region

#Region "Reading and writing the rule"
    ''' <summary>The relation the rule belongs to: its name, its roots, whether it archives or restores.</summary>
    Private Sub ReadRelationInfo()
        ' A relation that has disappeared from the table is an error for every caller; there is
        ' nothing to edit without it.
        Dim Relation As RelationRootsRow = cSyncDBAccess.Tables.RelationRoots.FindByRelationId(RelationId)
        If Relation Is Nothing Then Throw New Exception(SPI_Msg(3097) & RelationId)
        RelationName = Relation.RelationName
        ' IsRestoreRel is only ever raised here, never cleared; it picks the Restores or Relations
        ' tree when changes are notified.
        If (Relation.Flags And 256) <> 0 Then IsRestoreRel = True
        ' Roots are sorted by RootNumber, so RootPathRows lists them in root order; the subfolder
        ' browser and CopyRuleNode rely on that order.
        RootPathRows = CType(cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & RelationId, "RootNumber"), RootPathsRow())
        ArchivePathExists = False
        NumNonArchivePaths = 0
        ' Each root counts either as the archive path or as a non-archive path; for example, three
        ' roots with one archive root give ArchivePathExists True and NumNonArchivePaths 2.
        For Each Root As RootPathsRow In RootPathRows
            If (Root.Flags And SyncOptionsLib.SyncOptions.RootFlags.ArchivePath) <> 0 Then ArchivePathExists = True Else NumNonArchivePaths += 1
        Next
    End Sub

    ''' <summary>The rule's row and its rule paths, one per root of the relation.</summary>
    Private Sub ReadProperties()
        ' The primary key of RelationRules is (RelationId, RuleNumber), in that order in the Find
        ' array.
        RuleRow = CType(cSyncDBAccess.Tables.RelationRules.Rows.Find(New Object() {RelationId, m_RuleNum}), RelationRulesRow)
        If RuleRow Is Nothing Then Throw New Exception("Rule " & m_RuleNum & " of relation " & RelationName & " was not found. ")
        ' Paths come sorted by RootNumber, so RulePathsRows lines up with RootPathRows when every
        ' root has a path.
        RulePathsRows = CType(cSyncDBAccess.Tables.RelationRulePaths.Select("RelationId=" & RelationId & " AND RuleNumber=" & m_RuleNum, "RootNumber"), RelationRulePathsRow())
        SourceRootNum = 0
        ' SourceRootNum becomes the root of the last path whose Action is 4, or stays 0 when no
        ' path has that action; ValidProperties writes Action 4 to the checked source root.
        For Each PathRow As RelationRulePathsRow In RulePathsRows
            If PathRow.Action = 4 Then SourceRootNum = PathRow.RootNumber
        Next
    End Sub

    ''' <summary>
    ''' Direction 1 makes room for a new rule at m_RuleNum (at most one past the last rule): the rules
    ''' from there on hand their settings one rule on, the last to a new rule after it, and the rule at
    ''' m_RuleNum gives way. Direction -1 removes rule m_RuleNum: the rules after it hand their
    ''' settings one rule back and the last rule goes. Keys stay, so the rows save one by one, in any
    ''' order, without meeting each other's key. Rule paths go with their rules.
    ''' </summary>
    Private Sub ReNumberRules(ByVal Direction As Integer)
        With cSyncDBAccess.Tables
            ' Rules sorted by number; the loops below move settings between neighbours in this
            ' array, so a gap in the numbering counts as an ordinary step.
            Dim Rules() As RelationRulesRow = CType(.RelationRules.Select("RelationId=" & RelationId, "RuleNumber"), RelationRulesRow())
            If Direction > 0 Then
                ' Clamping maps 0, negative and too-large numbers onto the range 1..n+1;
                ' CopyRuleNode passes Short.MaxValue to ask for the end, which becomes n+1 here.
                If m_RuleNum < 1 Then m_RuleNum = 1
                If m_RuleNum > Rules.Length + 1 Then m_RuleNum = CShort(Rules.Length + 1)
                ' With rules 1..n and m_RuleNum = n+1, no rule matches, First is -1 and nothing
                ' moves: the caller simply adds its rule as number n+1. The same holds for an
                ' empty relation, where m_RuleNum becomes 1.
                Dim First As Integer = Array.FindIndex(Rules, Function(Rule) Rule.RuleNumber >= m_RuleNum)
                ' When no rule carries exactly m_RuleNum (a gap in the numbering), nothing is
                ' shifted, and the number is left free for the caller as it stands.
                If First < 0 OrElse Rules(First).RuleNumber <> m_RuleNum Then Exit Sub
                Dim Last As RelationRulesRow = Rules(Rules.Length - 1)
                ' The new row takes the last rule's settings under the next number, so the loop
                ' below only has to move each rule's settings one step towards the end.
                Dim Added As DataRow = CopyRow(.RelationRules, Last)
                Added("RuleNumber") = Last.RuleNumber + 1
                .RelationRules.Rows.Add(Added)
                ' The last rule's paths are duplicated under the new number, so the path loop
                ' below finds them.
                For Each PathRow As DataRow In RulePaths(Last.RuleNumber)
                    Dim Copy As DataRow = CopyRow(.RelationRulePaths, PathRow)
                    Copy("RuleNumber") = Last.RuleNumber + 1
                    .RelationRulePaths.Rows.Add(Copy)
                Next
                ' Going from the end backwards, each rule takes its predecessor's settings before
                ' that predecessor is overwritten. Example, rules 1,2,3 with m_RuleNum 2: rule 4
                ' copies 3, then 3 takes 2's settings, and rule 2 is removed.
                For i As Integer = Rules.Length - 1 To First + 1 Step -1
                    CopyValues(Rules(i - 1), Rules(i))
                    For Each PathRow As DataRow In RulePaths(Rules(i).RuleNumber)
                        ' The matching path of the previous rule is found by root number; a root
                        ' the previous rule has no path for leaves this path's values as they
                        ' were.
                        Dim Before() As DataRow = .RelationRulePaths.Select("RelationId=" & RelationId & " AND RuleNumber=" & Rules(i - 1).RuleNumber & " AND RootNumber=" & CInt(PathRow("RootNumber")))
                        If Before.Length = 1 Then CopyValues(Before(0), PathRow)
                    Next
                Next
                ' The rule at m_RuleNum and its paths are deleted, so the caller's new row with
                ' that number is the only live row carrying the key.
                For Each PathRow As DataRow In RulePaths(m_RuleNum)
                    PathRow.Delete()
                Next
                Rules(First).Delete()
                Exit Sub
            End If
            ' Direction -1 below: the rule to remove must exist, otherwise the tables are left
            ' alone.
            Dim Gone As Integer = Array.FindIndex(Rules, Function(Rule) Rule.RuleNumber = m_RuleNum)
            If Gone < 0 Then Exit Sub
            ' Moving forward, each rule takes its successor's settings. Example, rules 1,2,3
            ' removing 2: rule 2 takes 3's settings and paths, then rule 3 is deleted. Removing
            ' the last rule skips the loop and deletes it directly.
            For i As Integer = Gone To Rules.Length - 2
                CopyValues(Rules(i + 1), Rules(i))
                For Each PathRow As DataRow In RulePaths(Rules(i).RuleNumber)
                    Dim After() As DataRow = .RelationRulePaths.Select("RelationId=" & RelationId & " AND RuleNumber=" & Rules(i + 1).RuleNumber & " AND RootNumber=" & CInt(PathRow("RootNumber")))
                    If After.Length = 1 Then CopyValues(After(0), PathRow)
                Next
            Next
            ' The last rule's number is the one that is no longer needed once every setting has
            ' moved back one place.
            For Each PathRow As DataRow In RulePaths(Rules(Rules.Length - 1).RuleNumber)
                PathRow.Delete()
            Next
            Rules(Rules.Length - 1).Delete()
        End With
    End Sub

    ''' <summary>
    ''' All path rows of one rule of this relation, in no particular order; callers match them up by
    ''' RootNumber.
    ''' </summary>
    Private Function RulePaths(ByVal RuleNumber As Integer) As DataRow()
        Return cSyncDBAccess.Tables.RelationRulePaths.Select("RelationId=" & RelationId & " AND RuleNumber=" & RuleNumber)
    End Function

    ''' <summary>To takes From's values but for the keys (relation, rule and root numbers).</summary>
    Private Shared Sub CopyValues(ByVal From As DataRow, ByVal [To] As DataRow)
        ' To is indexed with From's columns, so both rows must belong to the same table. The three
        ' key columns are skipped, so rows keep their identity and only their contents move.
        For Each Column As DataColumn In From.Table.Columns
            If Column.ColumnName <> "RelationId" AndAlso Column.ColumnName <> "RuleNumber" AndAlso Column.ColumnName <> "RootNumber" Then [To](Column) = From(Column)
        Next
    End Sub

    ''' <summary>After asking, removes the rule with its paths and renumbers the rules after it.</summary>
    Private Function DeleteRule(ByVal Options As Integer, ByVal FreeTempObjs As Boolean, ByVal Confirm As Boolean) As Integer
        ' Both reads are needed first: RelationName and IsRestoreRel feed the prompt and the
        ' notification, and ReadProperties throws if the rule no longer exists.
        ReadRelationInfo()
        ReadProperties()
        ' The prompt appears only when the caller asks for it and the user option to confirm
        ' deletes is on; a No returns the cancel disposition and changes nothing.
        If Confirm AndAlso cSyncCommon.optConfirmDelete Then
            If cSPI.SPIMsgBox("Delete rule " & m_RuleNum & " of the relation """ & RelationName & """? ", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Return MSG_DISPOSITION.cSPI_MsgDisp_DialogCancel
        End If
        ReNumberRules(-1)
        ' With the transaction option bit set, the changes stay in the tables unsaved and
        ' unannounced, for the caller to save together with other changes.
        If (Options And SyncPropOpt_Trans) = 0 Then
            fDesktop.SaveDBTables()
            NotifyPropertyChange(PropertyPageTypes.Rule, SyncPropFlags.spDeletedFile, RelationName, FolderId, ScheduleId, RelationId, m_RuleNum, If(IsRestoreRel, PropertyPageTypes.Restores, PropertyPageTypes.Relations))
        End If
        ' The callers decide whether this instance keeps its rows for further use after the
        ' delete.
        If FreeTempObjs Then
            RuleRow = Nothing
            RulePathsRows = Nothing
        End If
        ' A return of 0 means the rule was removed; only the declined prompt returns anything
        ' else.
        Return 0
    End Function

    ''' <summary>
    ''' Copies the rule named in CopyParams into this relation, before rule RuleNum (after the last
    ''' rule when it is 0). Paths follow the roots by number; a root the source rule lacks is left out.
    ''' </summary>
    Private Function CopyRuleNode(ByVal CopyParams As String) As Boolean
        ' A missing tag, or a tag whose RuleNumber is 0 (not a rule node), means there is nothing
        ' to copy.
        Dim Source As TreeViewTag = CopySourceTag(CopyParams)
        If Source Is Nothing OrElse Source.RuleNumber = 0 Then Return False
        With cSyncDBAccess.Tables
            ' The source rule may belong to another relation; its own RelationId is used for the
            ' lookup.
            Dim SourceRule As RelationRulesRow = CType(.RelationRules.Rows.Find(New Object() {Source.RelationId, CShort(Source.RuleNumber)}), RelationRulesRow)
            If SourceRule Is Nothing Then Return False
            ReadRelationInfo()
            ' The copy is taken before the rules make room, which moves their settings.
            RuleRow = CType(CopyRow(.RelationRules, SourceRule), RelationRulesRow)
            ' One new path row is built for each root of the target relation, matched to the
            ' source rule's path by root number.
            Dim Paths As New List(Of RelationRulePathsRow)
            For Each Root As RootPathsRow In RootPathRows
                Dim PathRow As RelationRulePathsRow = .RelationRulePaths.NewRelationRulePathsRow
                ' The key of RelationRulePaths is (RelationId, RootNumber, RuleNumber), in that
                ' order in the Find array.
                Dim SourcePath As RelationRulePathsRow = CType(.RelationRulePaths.Rows.Find(New Object() {Source.RelationId, Root.RootNumber, CShort(Source.RuleNumber)}), RelationRulePathsRow)
                PathRow.RelationId = RelationId
                PathRow.RootNumber = Root.RootNumber
                ' A root with no path in the source rule gets Action 3 and Flags 0, the same
                ' action ValidProperties gives to roots outside a destination-only selection.
                PathRow.Action = If(SourcePath Is Nothing, CByte(3), SourcePath.Action)
                PathRow.Flags = If(SourcePath Is Nothing, 0, SourcePath.Flags)
                PathRow.LastAlterDate = Date.UtcNow
                PathRow.LastAlterUser = cSPI.SPI_GetLogonId
                Paths.Add(PathRow)
            Next
            ' A RuleNum of 0 asks for the end; ReNumberRules clamps Short.MaxValue to one past the
            ' last rule.
            If m_RuleNum = 0 Then m_RuleNum = Short.MaxValue
            ' ReNumberRules may change m_RuleNum through clamping, so the new row's number is set
            ' only after it runs.
            ReNumberRules(1)
            RuleRow.RelationId = RelationId
            RuleRow.RuleNumber = m_RuleNum
            RuleRow.LastAlterDate = Date.UtcNow
            RuleRow.LastAlterUser = cSPI.SPI_GetLogonId
            .RelationRules.AddRelationRulesRow(RuleRow)
            For Each PathRow As RelationRulePathsRow In Paths
                PathRow.RuleNumber = m_RuleNum
                .RelationRulePaths.AddRelationRulePathsRow(PathRow)
            Next
            ' The rule and its paths are saved at once; unlike DeleteRule there is no option to
            ' defer the save.
            fDesktop.SaveDBTables()
        End With
        NotifyPropertyChange(PropertyPageTypes.Rule, SyncPropFlags.spNewFile, RelationName, FolderId, ScheduleId, RelationId, m_RuleNum, If(IsRestoreRel, PropertyPageTypes.Restores, PropertyPageTypes.Relations))
        Return True
    End Function

    ''' <summary>Checks the page shown and writes the rule (a new one with its paths) in one transaction.</summary>
    Private Function StdPropClass_SaveChanges() As Boolean Implements _StdPropClass.SaveChanges
        Dim RoutineIdx As Integer
        Try
            ' The routine index pushed here is popped in Finally on every exit path, including the
            ' early return when the page is rejected.
            RoutineIdx = cSPI.SPI_RoutinePush("SyncRule.SaveChanges", -2)
            ' The page shown last is written into RuleRow first; a page that is not accepted stops
            ' the save and shows its message.
            If Not StdPropClass_ValidProperties(IntPtr.Zero, False) Then Return False
            Dim Flags As SyncPropFlags = SyncPropFlags.None ' the rule's node is renamed in place
            ' A Detached RuleRow is a rule that has not been added to the table yet: it and any of
            ' its paths that are also detached are added, and the tree is told a new node exists.
            If RuleRow.RowState = DataRowState.Detached Then
                cSyncDBAccess.Tables.RelationRules.AddRelationRulesRow(RuleRow)
                For Each PathRow As RelationRulePathsRow In RulePathsRows
                    If PathRow.RowState = DataRowState.Detached Then cSyncDBAccess.Tables.RelationRulePaths.AddRelationRulePathsRow(PathRow)
                Next
                Flags = SyncPropFlags.spNewFile
            End If
            ' The change stamp is refreshed on every save, even when no value changed.
            RuleRow.LastAlterDate = Date.UtcNow
            RuleRow.LastAlterUser = cSPI.SPI_GetLogonId
            fDesktop.SaveDBTables()
            ' In the wizard the host handles the Apply state itself, so the flag is left untouched
            ' there.
            If Not m_AsWizard Then PropParentClass.FormChanged = False
            ' The node's caption is rebuilt from the saved row; whether the relation has an
            ' archive path is passed because CreateRuleName takes it into account.
            NotifyPropertyChange(PropertyPageTypes.Rule, Flags, fDesktop.CreateRuleName(RuleRow, ArchivePathExists), FolderId, ScheduleId, RelationId, m_RuleNum, If(IsRestoreRel, PropertyPageTypes.Restores, PropertyPageTypes.Relations))
            Return True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return False
        Finally
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function
#End Region

#Region "Checking and storing the pages"
    ''' <summary>Writes the controls of the page shown last into the rule's rows; False when a value is not accepted.</summary>
    Private Function StdPropClass_ValidProperties(ByVal hWnd As IntPtr, Optional ByVal Quiet As Boolean = False) As Boolean Implements _StdPropClass.ValidProperties
        ' A call made while another one is writing the rows returns False at once; callers see
        ' that as a page not accepted.
        If pSkipEvents Then Return False
        Dim RoutineIdx As Integer
        Try
            RoutineIdx = cSPI.SPI_RoutinePush("SyncRule.ValidProperties", -2)
            ' Setting the flag keeps the handlers from reacting to the changes this method makes
            ' to the rows and controls; Finally clears it on every exit.
            pSkipEvents = True
            Select Case PropParentClass.LastPropGroup
                Case PropGroupMethod
                    If listRuleMethod.SelectedIndex >= 0 Then SetIfChanged(RuleRow, "Method", CShort(Microsoft.VisualBasic.Compatibility.VB6.GetItemData(listRuleMethod, listRuleMethod.SelectedIndex)))
                    SetFlag(RulesFlags.STRESOLVEDEFAULT, chkCopyLatest.Checked)
                    If comboWizCompareMethod.Visible Then SetCompare(comboWizCompareMethod)
                Case PropGroupRoots
                    ' Only one source is kept: with several checked, the last checked item in list
                    ' order wins; 0 means no source is checked.
                    Dim SourceRoot As Integer = 0
                    For Each Item As ListViewItem In lvwSourcePaths.Items
                        If Item.Checked Then SourceRoot = CInt(Item.Tag)
                    Next
                    ' The item tagged 0 is left out of the destination list; its check drives the
                    ' flag below instead.
                    Dim Dests As New List(Of Integer)
                    For Each Item As ListViewItem In lvwDestinationPaths.Items
                        If Item.Checked AndAlso CInt(Item.Tag) <> 0 Then Dests.Add(CInt(Item.Tag))
                    Next
                    ' The flag follows the first item of the destination list; an empty list
                    ' clears it.
                    SetFlag(RulesFlags.STRESOLVESELECTEDROOTS, lvwDestinationPaths.Items.Count > 0 AndAlso lvwDestinationPaths.Items(0).Checked)
                    ' Each path gets Action 4 when it is the source root and 5 otherwise; Flags
                    ' bit 1 marks a checked destination. Example, roots 1-3, source 1,
                    ' destinations 2 and 3: actions 4,5,5, bit 1 on roots 2 and 3 only.
                    For Each PathRow As RelationRulePathsRow In RulePathsRows
                        Dim Action As Byte = If(PathRow.RootNumber = SourceRoot, CByte(4), CByte(5))
                        Dim Flags As Integer = If(Dests.Contains(PathRow.RootNumber), PathRow.Flags Or 1, PathRow.Flags And Not 1)
                        ' Without a source but with destinations, roots that are not destinations
                        ' get Action 3. Example, roots 1-3, destination 2 only: actions 3,5,3.
                        If SourceRoot = 0 AndAlso Dests.Count > 0 AndAlso Not Dests.Contains(PathRow.RootNumber) Then Action = 3
                        ' Columns are written only when they differ, so a row already matching the
                        ' page is left untouched.
                        If PathRow.Action <> Action Then PathRow.Action = Action
                        If PathRow.Flags <> Flags Then PathRow.Flags = Flags
                    Next
                    ' SourceRootNum tracks the page so later code sees the new source without
                    ' rereading the rows.
                    SourceRootNum = SourceRoot
                Case PropGroupSubDir
                    ' An invalid folder mask rejects the page; the trimmed text is checked and
                    ' written by ValidSubDir.
                    If Not ValidSubDir(Trim(txtSubDir.Text), chkDoSubs.Checked, Quiet) Then Return False
                Case PropGroupGeneral
                    ' The general page sets method, default-resolution flag and compare choice
                    ' like the method page, and also checks the subfolder masks.
                    If comboGenRuleMethod.SelectedItem IsNot Nothing Then SetIfChanged(RuleRow, "Method", CShort(comboGenRuleMethod.SelectedItem.DataValue))
                    SetFlag(RulesFlags.STRESOLVEDEFAULT, chkGenCopyLatest.Checked)
                    If comboCompareMethod.Visible Then SetCompare(comboCompareMethod)
                    If Not ValidSubDir(Trim(mtxtGenRuleSubDir.Text), chkGenDoSubs.Checked, Quiet) Then Return False
                Case PropGroupFileMasks
                    Dim Masks As New SPIRuleMasks
                    Masks.Initialize("", Trim(mtxtFileMasks.Text), RuleRow.DoSubs, False, False, False)
                    ' Bad masks always reject the page, while an empty mask list is rejected only
                    ' when hWnd is zero, as in SaveChanges, WizardNext and the close check; edits
                    ' made while typing do not count an empty field as invalid.
                    If Len(Masks.BadFileMasks) > 0 OrElse (hWnd = IntPtr.Zero AndAlso Masks.FileMaskCount = 0) Then
                        If Not Quiet Then cSPI.SPIMsgBox("The file masks are not valid: " & Masks.BadFileMasks, MsgBoxStyle.OkOnly)
                        Return False
                    End If
                    ' The masks are stored in the normalised form SPIRuleMasks returns, not as
                    ' typed.
                    SetIfChanged(RuleRow, "FileMask", Masks.AllFileMasks)
                Case PropGroupDates
                    ' 1/1/1900 is the base of relative dates and the value stored when no date
                    ' filter is chosen.
                    Const NoDate As Date = #1/1/1900#
                    ' Relative dates take priority over the range choice; the two option sets are
                    ' kept mutually exclusive in ControlClick.
                    If optsDateRelative.CheckedIndex = 0 Then
                        SetIfChanged(RuleRow, "DateRelative", True)
                        ' A relative bound is stored as base plus days plus time of day: 3 days
                        ' and 14:30 give 1/4/1900 14:30.
                        SetIfChanged(RuleRow, "DateLow", NoDate.AddDays(CDbl(nudRelativeFromDays.Value)).Add(CDate(dtpRelativeFromHrMin.Value).TimeOfDay))
                        SetIfChanged(RuleRow, "DateHigh", NoDate.AddDays(CDbl(nudRelativeToDays.Value)).Add(CDate(dtpRelativeToHrMin.Value).TimeOfDay))
                    ElseIf optsDates.CheckedIndex = 1 Then
                        SetIfChanged(RuleRow, "DateRelative", False)
                        SetIfChanged(RuleRow, "DateLow", CDate(dtpRangeFrom.Value))
                        SetIfChanged(RuleRow, "DateHigh", CDate(dtpRangeTo.Value))
                    Else
                        SetIfChanged(RuleRow, "DateRelative", False)
                        SetIfChanged(RuleRow, "DateLow", NoDate)
                        SetIfChanged(RuleRow, "DateHigh", NoDate)
                    End If
                Case PropGroupAttributes
                    ' Both lists pass the boxes in the bit order of AttributeBits, so each box
                    ' sets the matching attribute bit.
                    SetIfChanged(RuleRow, "IncludeAttr", AttributeBits(chkIncludeNormal, chkIncludeReadOnly, chkIncludeHidden, chkIncludeSystem, chkIncludeDirectory, chkIncludeArchive, chkIncludeOffline, chkIncludeSymLink, chkIncludeIndexed))
                    SetIfChanged(RuleRow, "ExcludeAttr", AttributeBits(chkExcludeNormal, chkExcludeReadOnly, chkExcludeHidden, chkExcludeSystem, chkExcludeDirectory, chkExcludeArchive, chkExcludeOffline, chkExcludeSymLink, chkExcludeIndexed))
                    ' Nothing keeps the other positions empty; only read-only, hidden and archive
                    ' can be forced on or off.
                    SetIfChanged(RuleRow, "ForceAttrOn", AttributeBits(Nothing, chkForceOnReadOnly, chkForceOnHidden, Nothing, Nothing, chkForceOnArchive, Nothing, Nothing, Nothing))
                    SetIfChanged(RuleRow, "ForceAttrOff", AttributeBits(Nothing, chkForceOffReadOnly, chkForceOffHidden, Nothing, Nothing, chkForceOffArchive, Nothing, Nothing, Nothing))
                    ' These three bits follow their check boxes directly, the last one in the
                    ' second flag word.
                    SetFlag(&H4, chkAttrOnCopies.Checked)
                    SetFlag(&H40, chkClearSourceArchive.Checked)
                    SetFlag2(&H100000, chkUseFolderAttr.Checked)
                Case PropGroupOptions
                    SetFlag(RelRuleFlags.MustExist, chkFileMustExist.Checked)
                    SetFlag(RelRuleFlags.FoldersMustExist, chkFolderMustExist.Checked)
                    SetFlag(RelRuleFlags.ExpndAttrPropNW, chkNetwareExtendAttr.Checked)
                    ' Inverted: the flag is set when the copy-streams box is cleared.
                    SetFlag2(RelRuleFlags2.DeselectStreamCopy, Not chkCopyStreams.Checked)
                    SetFlag2(RelRuleFlags2.CopyReparsePoints, chkCopyReparsePoints.Checked)
                    ' The size is entered in KB and stored in bytes: 5 becomes 5120. With the box
                    ' cleared, 0 is stored.
                    SetIfChanged(RuleRow, "DeleteFileSize", If(chkOptDeleteFiles.Checked, CDec(nudDeleteFileSize.Value) * 1024, 0D))
                    ' When that frame is hidden, both bits keep their stored values.
                    If frameSizeDiffDateSame.Visible Then
                        ' As the page shows them: 0 neither flag, 1 NoContentComp, 2 both, 3 NoSizeDate.
                        SetFlag(RelRuleFlags.NoContentComp, optsFileDiff.CheckedIndex = 1 OrElse optsFileDiff.CheckedIndex = 2)
                        SetFlag(RelRuleFlags.NoSizeDate, optsFileDiff.CheckedIndex = 2 OrElse optsFileDiff.CheckedIndex = 3)
                    End If
                Case PropGroupPermissions
                    SetFlag(SyncDBLib.eRule.Permissions, chkPermissions.Checked)
                    SetFlag(SyncDBLib.eRule.Auditing, chkAuditing.Checked)
                    SetFlag(SyncDBLib.eRule.Owner, chkOwnership.Checked)
                    SetFlag(SyncDBLib.eRule.PreserveOnReplace, chkPreserveOnReplace.Checked)
                    SetFlag(SyncDBLib.eRule.SecurityExistingFolders, chkExistingFolders.Checked)
                    SetFlag(SyncDBLib.eRule.CopySubtreeStructure, chkSetSecurityNoFileCopy.Checked)
                    SetFlag(SyncDBLib.eRule.NetwareGroups, chkNetwareTrustees.Checked)
                Case PropGroupArchive
                    If comboArchiveRule.SelectedItem IsNot Nothing Then SetIfChanged(RuleRow, "ArchiveRuleId", CInt(comboArchiveRule.SelectedItem.DataValue))
                    SetFlag(RelRuleFlags.NewArchCopyRights, chkArchivePermissions.Checked)
                    ' The page shows "data and rights" also when neither bit is set.
                    Dim Shown As Integer = If((RuleRow.Flags And RelRuleFlags.ArchDataAndPerm) = 0 AndAlso (RuleRow.Flags And RelRuleFlags.ArchDataOnly) <> 0, 1, 0)
                    ' Both bits are rewritten only when the user picks a choice other than the one
                    ' shown; a rule with neither bit set and the first choice left as it was keeps
                    ' both bits clear.
                    If optsArchivePermissions.CheckedIndex <> Shown Then
                        SetFlag(RelRuleFlags.ArchDataAndPerm, optsArchivePermissions.CheckedIndex = 0)
                        SetFlag(RelRuleFlags.ArchDataOnly, optsArchivePermissions.CheckedIndex = 1)
                    End If
                Case PropGroupRestoreOptions
                    ' Option 0 restores the latest versions (no point in time, 1/1/1900).
                    SetIfChanged(RuleRow, "RestoreDate", If(optsRestDates.CheckedIndex = 0, #1/1/1900#, CDate(dtpRestorePointDate.Value).Date.Add(CDate(dtpRestorePointTime.Value).TimeOfDay).ToUniversalTime))
                    SetFlag(RelRuleFlags.RestoreCopyRights, chkRestorePermissions.Checked)
                Case PropGroupOpenFiles
                    SetIfChanged(RuleRow, "RetryBusyCount", CShort(nudRetryBusyCount.Value))
                    ' The wait is stored in seconds from a time picker: 00:01:30 gives 90.
                    SetIfChanged(RuleRow, "RetryBusyWait", CDate(dtpRetryBusyWait.Value).TimeOfDay.TotalSeconds)
                    SetFlag(SyncDBLib.eRule.CopyOpen, chkCopyOpen.Checked)
                    SetFlag(SyncDBLib.eRule.ForceDestSelfClose, chkForceDestClosed.Checked)
                    If chkAdvOpenFile.Enabled Then SetFlag(SyncDBLib.eRule.AdvOpenFiles, chkAdvOpenFile.Checked) ' not offered without an open-file seat
                    ' Always-open is stored only together with the advanced option; clearing
                    ' advanced clears it too.
                    SetFlag(SyncDBLib.eRule.AlwaysOpenFiles, chkAdvOpenFileAlways.Checked AndAlso chkAdvOpenFile.Checked)
            End Select
            Return True
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
            Return False
        Finally
            ' Cleared even after an early Return False, so the page does not stay locked against
            ' events.
            pSkipEvents = False
            cSPI.SPI_RoutinePop(RoutineIdx)
        End Try
    End Function

    ''' <summary>The subfolder masks and the process-subfolders choice; rejected when a mask is not valid.</summary>
    Private Function ValidSubDir(ByVal SubDir As String, ByVal DoSubs As Boolean, ByVal Quiet As Boolean) As Boolean
        Dim Masks As New SPIRuleMasks
        ' An empty entry counts as the root folder "\" when the masks are parsed.
        Masks.Initialize(If(Len(SubDir) = 0, "\", SubDir), "", DoSubs, False, True, False)
        If Len(Masks.BadDirMasks) > 0 Then
            If Not Quiet Then cSPI.SPIMsgBox("The folder masks are not valid: " & Masks.BadDirMasks, MsgBoxStyle.OkOnly)
            Return False
        End If
        ' When the parsed masks contain no folder, "\" is stored, so the column is never written
        ' empty by this method.
        SetIfChanged(RuleRow, "SubDir", If(Masks.SubDirCount = 0, "\", Masks.AllDirMasks))
        SetIfChanged(RuleRow, "DoSubs", DoSubs)
        Return True
    End Function

    Private Shared Sub SetIfChanged(ByVal Row As DataRow, ByVal Column As String, ByVal Value As Object)
        ' The value is converted to the column's type before comparing, because boxed values of
        ' different types are never Equal: an Int32 5 compared with a Short 5 would always look
        ' changed. A DBNull column is always written.
        If IsDBNull(Row(Column)) OrElse Not Row(Column).Equals(Convert.ChangeType(Value, Row.Table.Columns(Column).DataType)) Then Row(Column) = Value
    End Sub

    Private Sub SetFlag(ByVal Bit As Integer, ByVal IsSet As Boolean)
        ' Read-modify-write of Flags: with Flags &H41, SetFlag(&H40, False) stores &H1; an
        ' unchanged result is not written.
        SetIfChanged(RuleRow, "Flags", If(IsSet, RuleRow.Flags Or Bit, RuleRow.Flags And Not Bit))
    End Sub

    Private Sub SetFlag2(ByVal Bit As Integer, ByVal IsSet As Boolean)
        SetIfChanged(RuleRow, "Flags2", If(IsSet, RuleRow.Flags2 Or Bit, RuleRow.Flags2 And Not Bit))
    End Sub

    ''' <summary>The compare choice of a combo (MD5, size and date, signature) into the rule's flags.</summary>
    Private Sub SetCompare(ByVal Combo As UltraComboEditor)
        If Combo.SelectedItem Is Nothing Then Exit Sub
        ' Both compare bits are cleared first, then the item's value is ORed in; an item whose
        ' value is 0 leaves both clear.
        Dim Flags As Integer = RuleRow.Flags And Not (RulesFlags.RULES_COMPARE_MD5 Or RulesFlags.RULES_COMPARE_SIG)
        SetIfChanged(RuleRow, "Flags", Flags Or CInt(Combo.SelectedItem.DataValue))
    End Sub

    ''' <summary>The attribute bits of the checked boxes, in the order normal, read-only, hidden, system, folder, archive, offline, reparse point, not indexed.</summary>
    Private Shared Function AttributeBits(ByVal ParamArray Boxes() As UltraCheckEditor) As Integer
        ' Boxes(i) maps to Bits(i), so at most nine boxes may be passed and their order must match
        ' this table.
        Dim Bits() As Integer = {SyncDBLib.FILE_ATTRIBUTE_NORMAL, SyncDBLib.FILE_ATTRIBUTE_READONLY, SyncDBLib.FILE_ATTRIBUTE_HIDDEN, SyncDBLib.FILE_ATTRIBUTE_SYSTEM, _
                                 SyncDBLib.FILE_ATTRIBUTE_DIRECTORY, SyncDBLib.FILE_ATTRIBUTE_ARCHIVE, SyncDBLib.FILE_ATTRIBUTE_OFFLINE, _
                                 SyncDBLib.FILE_ATTRIBUTE_REPARSE_POINT, SyncDBLib.FILE_ATTRIBUTE_NOT_CONTENT_INDEXED}
        Dim Result As Integer = 0
        ' An empty position or a cleared box adds nothing; with no boxes checked the result is 0.
        For i As Integer = 0 To Boxes.Length - 1
            If Boxes(i) IsNot Nothing AndAlso Boxes(i).Checked Then Result = Result Or Bits(i)
        Next
        Return Result
    End Function

    ''' <summary>The security options follow the copy boxes (as the page first shows them): folders and no-copy any of them, preserve the permissions box.</summary>
    Private Sub EnableSecurityControls()
        ' The copy flags must already reflect the check boxes; ControlClick calls this after a
        ' click on any of the three boxes.
        Dim Copying As Boolean = chkPermissions.Checked OrElse chkAuditing.Checked OrElse chkOwnership.Checked
        chkExistingFolders.Enabled = Copying
        chkSetSecurityNoFileCopy.Enabled = Copying
        chkPreserveOnReplace.Enabled = chkPermissions.Checked
    End Sub
#End Region

#Region "Pages of the migration edition"
    ''' <summary>The share the migrated folder gets on the new server.</summary>
    Private Sub DisplayPropGroupMigrateShares()
        ' The shares page, like the groups and options pages below, shows the same controls and
        ' values as the users page.
        DisplayPropGroupMigrateUsers()
    End Sub

    Private Sub DisplayPropGroupMigrateUsers()
        ApplyLayout(GetType(FLayoutMigrateUsers), Me, PropParentClass, "lblMigrateUsersDescription", "frameUserConflictResolution", "lblUserConflictDescription", _
                    "lblPassword", "chkCopyLocalUsers", "chkSetPassword", "txtPassword", "txtUserPrefix", "txtUserSuffix", "optsUserConflictResolution")
        ' The prefix and suffix boxes show the rule's new-user and new-group name columns
        ' respectively.
        txtUserPrefix.Text = RuleRow.NewUserName
        txtUserSuffix.Text = RuleRow.NewGroupName
        txtPassword.Text = RuleRow.MigratedUserPassword
        txtPassword.PasswordChar = "*"c
        ' The set-password box starts checked when the rule holds a stored password; the password
        ' box masks its text.
        chkSetPassword.Checked = Len(RuleRow.MigratedUserPassword) > 0
    End Sub

    Private Sub DisplayPropGroupMigrateGroups()
        DisplayPropGroupMigrateUsers()
    End Sub

    Private Sub DisplayPropGroupMigrateOptions()
        DisplayPropGroupMigrateUsers()
    End Sub
#End Region

    ''' <summary>
    ''' Binds the named controls of a page to this instance before it is shown; the four migration
    ''' pages share one control set, and an unknown page resets the host's controls.
    ''' </summary>
    Private Sub StdPropClass_InitPropertyGroup(ByVal PropertyGroup As String) Implements _StdPropClass.InitPropertyGroup
        Select Case PropertyGroup
            Case PropGroupMethod
                BindPageControls(Me, PropParentClass, "listRuleMethod", "lblMethod", "lblMethodDesc", "lblMethodCompareOptions", "chkCopyLatest", "comboWizCompareMethod")
            Case PropGroupRoots
                BindPageControls(Me, PropParentClass, "lvwDestinationPaths", "lvwSourcePaths", "lblRootsDirections", "layoutRoots")
            Case PropGroupSubDir
                BindPageControls(Me, PropParentClass, "lblRuleSubDir", "chkDoSubs", "treeSubDir", "txtSubDir")
            Case PropGroupGeneral
                BindPageControls(Me, PropParentClass, "lblGenMethodDesc", "lblGenRuleMethod", "lblGenRuleSubDir", "lblCompareOptions", "chkGenCopyLatest", "chkGenDoSubs", "comboGenRuleMethod", "comboCompareMethod", "cmdGenRuleSubDir", "mtxtGenRuleSubDir")
            Case PropGroupFileMasks
                BindPageControls(Me, PropParentClass, "lblFileMaskDirections", "lblFileMasks", "mtxtFileMasks")
            Case PropGroupDates
                BindPageControls(Me, PropParentClass, "lblRelativeHrsMins", "lblRelativeDays1", "lblRelativeAgo", "lblRelativeDays2", "lblRangeAnd", "lblRelativeAnd", "lblDateFilter", "dtpRangeFrom", "dtpRangeTo", "dtpRelativeToHrMin", "dtpRelativeFromHrMin", "nudRelativeFromDays", "nudRelativeToDays", "optsDates", "optsDateRelative")
            Case PropGroupAttributes
                BindPageControls(Me, PropParentClass, "lblAttrHeader", "lblForceOff", "lblForceOn", "lblAttrDirectory", "lblAttrArchive", "lblAttrSystem", "lblAttrHidden", "lblAttrReadOnly", "lblAttrNormal", "lblInclAttr", "lblExclAttr", "chkIncludeNormal", "chkIncludeSystem", "chkIncludeDirectory", "chkIncludeArchive", "chkIncludeHidden", "chkIncludeReadOnly", "chkClearSourceArchive", "chkExcludeReadOnly", "chkExcludeHidden", "chkExcludeArchive", "chkExcludeSystem", "chkExcludeNormal", "chkForceOnHidden", "chkForceOnArchive", "chkForceOnReadOnly", "chkForceOffHidden", "chkForceOffArchive", "chkForceOffReadOnly", "chkExcludeDirectory", "grpIfCopied", "chkExcludeOffline", "chkIncludeOffline", "lblOffline", "chkExcludeSymLink", "chkIncludeSymLink", "lblSymLink", "chkExcludeIndexed", "chkIncludeIndexed", "lblIndexed", "chkUseFolderAttr", "chkAttrOnCopies")
            Case PropGroupOptions
                BindPageControls(Me, PropParentClass, "frameSizeDiffDateSame", "lblDeleteFileSize", "chkFileMustExist", "chkFolderMustExist", "chkOptDeleteFiles", "chkNetwareExtendAttr", "nudDeleteFileSize", "chkCopyStreams", "chkCopyReparsePoints", "optsFileDiff")
            Case PropGroupRestoreOptions
                BindPageControls(Me, PropParentClass, "lblRestoreMethod", "framePointInTime", "chkRestorePermissions", "dtpRestorePointDate", "dtpRestorePointTime", "lblRestoreCaution", "optsRestDates")
            Case PropGroupArchive
                BindPageControls(Me, PropParentClass, "frameAccessToArchive", "lblArchiveRule", "lblArchiveRuleIntro", "chkArchivePermissions", "comboArchiveRule", "cmdUpdateArchiveRules", "optsArchivePermissions")
            Case PropGroupPermissions
                BindPageControls(Me, PropParentClass, "lblRuleOptionInstux", "frameSecurity", "chkExistingFolders", "chkSetSecurityNoFileCopy", "chkNetwareTrustees", "chkPreserveOnReplace", "chkOwnership", "chkAuditing", "grpMMSecurity", "lblMMSecurity", "comboSecurSource", "chkPermissions")
            Case PropGroupOpenFiles
                BindPageControls(Me, PropParentClass, "lblForceDestClosed", "lblRetryBusyCount", "lblRetryBusyWait", "chkCopyOpen", "chkAdvOpenFile", "chkForceDestClosed", "nudRetryBusyCount", "chkAdvOpenFileAlways", "dtpRetryBusyWait")
            Case PropGroupMigrateUsers, PropGroupMigrateShares, PropGroupMigrateGroups, PropGroupMigrateOptions
                BindPageControls(Me, PropParentClass, "lblMigrateUsersDescription", "frameUserConflictResolution", "lblUserConflictDescription", "lblPassword", "chkCopyLocalUsers", "chkSetPassword", "txtPassword", "txtUserPrefix", "txtUserSuffix", "optsUserConflictResolution")
            Case Else
                PropParentClass.ResetControls()
        End Select
    End Sub

#Region "Wizard"
    ''' <summary>The rule wizard's pages: method, roots, subfolders, file masks, then archive and restore where the relation has them.</summary>
    Private Function WizardPages() As String()
        Dim Pages As New List(Of String)
        ' In the migration edition, with a migration source, the shares page comes first.
        If cSPI.SPI_ProductId = SPI_PRODUCTID_MPME AndAlso MigrateSourcePathId <> 0 Then Pages.Add(PropGroupMigrateShares)
        Pages.AddRange(New String() {PropGroupMethod, PropGroupRoots, PropGroupSubDir, PropGroupFileMasks})
        ' The archive page is offered only for a non-restore relation with an archive root and a
        ' method other than the two archive methods; the list is rebuilt on each Next and Prior,
        ' so changing the method on the first page adds or removes it.
        If ArchivePathExists AndAlso Not IsRestoreRel AndAlso RuleRow.Method <> RuleMethods.ARCHIVE AndAlso RuleRow.Method <> RuleMethods.ARCHIVESELECT Then Pages.Add(PropGroupArchive)
        If IsRestoreRel Then Pages.Add(PropGroupRestoreOptions)
        Return Pages.ToArray
    End Function

    Private Sub StdPropClass_WizardNext() Implements _StdPropClass.WizardNext
        ' Next moves only once the page shown is accepted and written; Prior below moves without
        ' writing the page.
        If StdPropClass_ValidProperties(IntPtr.Zero, False) Then ShowNextWizardPage(WizardPages(), Me, PropParentClass)
    End Sub

    Private Sub StdPropClass_WizardPrior() Implements _StdPropClass.WizardPrior
        ShowPriorWizardPage(WizardPages(), Me, PropParentClass)
    End Sub
#End Region

#Region "Control events"
    Private Sub StdPropClass_ControlClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlClick
        If pSkipEvents Then Exit Sub
        Try
            Select Case PropParentClass.LastPropGroup
                Case PropGroupMethod
                    ' A click on the method list stores the method at once and refreshes the
                    ' description and compare controls that depend on it.
                    If hWnd = listRuleMethod.Handle AndAlso listRuleMethod.SelectedIndex >= 0 Then
                        RuleRow.Method = CShort(Microsoft.VisualBasic.Compatibility.VB6.GetItemData(listRuleMethod, listRuleMethod.SelectedIndex))
                        lblMethodDesc.Text = MethodDescription(RuleRow.Method, chkCopyLatest, comboWizCompareMethod, lblMethodCompareOptions)
                    End If
                Case PropGroupGeneral
                    If hWnd = cmdGenRuleSubDir.Handle Then
                        Dim Browser As New FSPIBrowseFolder
                        ' Both arrays have one more slot than there are roots: slot 0 stays unset
                        ' and root i is passed in slot i+1, the one-based layout the browser
                        ' receives.
                        Dim Paths(RootPathRows.Length) As String, Agents(RootPathRows.Length) As Integer
                        For i As Integer = 0 To RootPathRows.Length - 1
                            Paths(i + 1) = RootPathRows(i).RootPath
                            Agents(i + 1) = RootPathRows(i).AgentId
                        Next
                        Dim SubDirs As String = mtxtGenRuleSubDir.Text
                        ' The browser edits SubDirs in place; the text box takes the result unless
                        ' the dialog was cancelled.
                        Browser.GetSubFolders(SubDirs, Paths, Agents, fDesktop, chkGenDoSubs.Checked)
                        If Not Browser.Cancel Then mtxtGenRuleSubDir.Text = SubDirs
                        Browser.Dispose()
                    End If
                Case PropGroupPermissions
                    If hWnd = chkPermissions.Handle OrElse hWnd = chkAuditing.Handle OrElse hWnd = chkOwnership.Handle Then EnableSecurityControls()
                Case PropGroupDates
                    ' The two option sets are one choice: none or range, or relative.
                    If hWnd = optsDates.Handle AndAlso optsDates.CheckedIndex >= 0 Then optsDateRelative.CheckedIndex = -1
                    If hWnd = optsDateRelative.Handle AndAlso optsDateRelative.CheckedIndex >= 0 Then optsDates.CheckedIndex = -1
                    EnablePropGroupDates()
                Case PropGroupOptions
                    ' The size entry is usable only while deleting files by size is checked.
                    nudDeleteFileSize.Enabled = chkOptDeleteFiles.Checked
                    lblDeleteFileSize.Enabled = chkOptDeleteFiles.Checked
                Case PropGroupOpenFiles
                    chkAdvOpenFileAlways.Enabled = chkAdvOpenFile.Checked
                Case PropGroupRestoreOptions
                    ' The date and time pickers are usable only for option 1, a chosen point in
                    ' time.
                    dtpRestorePointDate.Enabled = (optsRestDates.CheckedIndex = 1)
                    dtpRestorePointTime.Enabled = (optsRestDates.CheckedIndex = 1)
                Case PropGroupArchive
                    If hWnd = cmdUpdateArchiveRules.Handle Then
                        ' The archive-rule dialog is modal; the page is redisplayed afterwards so
                        ' the archive list shows any changes made there.
                        Using Rules As New FArchiveRule
                            Rules.ShowDialog(fDesktop)
                        End Using
                        DisplayPropGroupArchive()
                    End If
            End Select
            ' Every click, on any page, ends by refreshing the changed state of the host.
            StdPropClass_MonitorFormChange(hWnd)
        Catch ex As Exception
            AssertDebugNotify(ex, "", MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub StdPropClass_ControlChange(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlChange
        ' Value changes only update the changed state; the handling specific to each page happens
        ' on clicks.
        If Not pSkipEvents Then StdPropClass_MonitorFormChange(hWnd)
    End Sub

    ''' <summary>A control of the page changed: the desktop's Apply and Cancel come on.</summary>
    Private Sub StdPropClass_MonitorFormChange(ByVal hWnd As IntPtr, Optional ByVal FromClose As Boolean = False) Implements _StdPropClass.MonitorFormChange
        ' The wizard does not track changes, and nothing is done without a host form.
        If pSkipEvents OrElse PropParentClass Is Nothing OrElse m_AsWizard Then Exit Sub
        If FromClose Then
            ' On closing, the page counts as changed only when its values differ from the rows read.
            If RuleRow Is Nothing OrElse RuleRow.RowState = DataRowState.Detached Then
                PropParentClass.FormChanged = False
            Else
                ' On closing, a new rule that was never added counts as unchanged; otherwise the
                ' page is written quietly, and a rejected page or any change in the tables counts
                ' as changed.
                PropParentClass.FormChanged = Not StdPropClass_ValidProperties(IntPtr.Zero, True) OrElse TablesChanged()
            End If
            Exit Sub
        End If
        ' Outside closing, a zero handle does nothing; a control change writes the page quietly
        ' and sets the changed state from the result.
        If hWnd <> IntPtr.Zero Then PropParentClass.FormChanged = Not StdPropClass_ValidProperties(hWnd, True) OrElse TablesChanged()
    End Sub

    Private Sub StdPropClass_ControlDoubleClick(ByVal hWnd As IntPtr) Implements _StdPropClass.ControlDoubleClick
        ' In the wizard, a double click on the method page accepts the choice and moves to the
        ' next page.
        If Not pSkipEvents AndAlso m_AsWizard AndAlso PropParentClass.LastPropGroup = PropGroupMethod Then StdPropClass_WizardNext()
    End Sub

    Private Sub StdPropClass_ColumnClick(ByVal hWnd As IntPtr, ByVal ColumnHeader As ColumnHeader) Implements _StdPropClass.ColumnClick
    End Sub

    Private Sub StdPropClass_FormClosed() Implements _StdPropClass.FormClosed
        ' Closing the form outside the wizard leaves nothing pending for the host.
        If Not m_AsWizard AndAlso PropParentClass IsNot Nothing Then PropParentClass.FormChanged = False
    End Sub

    Private Sub StdPropClass_Refresh() Implements _StdPropClass.Refresh
        If m_AsWizard OrElse PropParentClass Is Nothing Then Exit Sub
        ' A rule removed meanwhile, for example by DeleteRule, is not reread, since ReadProperties
        ' would throw for it.
        If CType(cSyncDBAccess.Tables.RelationRules.Rows.Find(New Object() {RelationId, m_RuleNum}), RelationRulesRow) Is Nothing Then Exit Sub
        ReadRelationInfo()
        ReadProperties()
        ' The rows are reread before the page is redisplayed, so the page shows the stored values.
        PropParentClass.DisplayProperties(PropParentClass.LastPropGroup, Me)
    End Sub

    Private Sub StdPropClass_TreeViewExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewExpand
        If PropParentClass.LastPropGroup = PropGroupSubDir AndAlso Node.Tag IsNot Nothing Then
            ' The children of the expanded folder are listed first, then their check marks are set
            ' from the mask text and the subfolder choice.
            clsBrowse.EnumFolder(treeSubDir, Node, True)
            clsBrowse.CheckSubfoldersFromText(treeSubDir, txtSubDir.Text, chkDoSubs.Checked)
        End If
    End Sub

    Private Sub StdPropClass_TreeViewAfterExpand(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewAfterExpand
    End Sub

    ''' <summary>A checked or cleared folder of the subfolder tree changes the rule's folder masks.</summary>
    Private Sub StdPropClass_TreeViewNodeClick(ByVal hWnd As IntPtr, ByVal Node As UltraTreeNode) Implements _StdPropClass.TreeViewNodeClick
        If pSkipEvents OrElse PropParentClass.LastPropGroup <> PropGroupSubDir OrElse Node.Tag Is Nothing Then Exit Sub
        Dim Masks As New SPIRuleMasks
        ' The current text is parsed, the clicked node updates the parsed masks, and the text is
        ' rebuilt from them.
        Masks.Initialize(txtSubDir.Text, "", chkDoSubs.Checked, False, True, False)
        ' The flag stops the text change below from running the change handlers while the tree and
        ' text are out of step.
        pSkipEvents = True
        clsBrowse.ProcessSubfolderClick(treeSubDir, Node, Masks)
        txtSubDir.Text = Masks.AllDirMasks
        pSkipEvents = False
        ' Once the text matches the tree again, the changed state is evaluated once.
        StdPropClass_MonitorFormChange(hWnd)
    End Sub

    Private Function StdPropClass_ExecCommand(ByVal CommandId As Integer, Optional ByVal Param1 As Object = Nothing, Optional ByVal Param2 As Object = Nothing, _
                                              Optional ByVal Param3 As Object = Nothing, Optional ByVal Param4 As Object = Nothing, Optional ByVal Param5 As Object = Nothing) As Object Implements _StdPropClass.ExecCommand
        ' Every command id returns Nothing; this page handles no commands.
        Return Nothing
    End Function

    Private Sub StdPropClass_Dispose(ByVal FromFinalize As Boolean) Implements _StdPropClass.Dispose
        ' Only references are dropped; the rows stay in the shared tables.
        RuleRow = Nothing
        RulePathsRows = Nothing
        RootPathRows = Nothing
        clsBrowse = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose does the same cleanup, passing False for FromFinalize.
        StdPropClass_Dispose(False)
    End Sub
#End Region
End Class
