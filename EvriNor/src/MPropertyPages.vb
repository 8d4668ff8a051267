Option Strict Off
Option Explicit On

Imports System.Reflection
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.Misc
Imports SyncAsyncMsgsLib.SyncAsyncMsgs
Imports SyncDBLib.DBTables

''' <summary>
''' Work the page handlers share: handing pooled controls to a page's named fields, the desktop
''' tab strip, and the property-change notice that refreshes the tree after a save.
''' </summary>
Friend Module MPropertyPages

    ''' <summary>
    ''' Clears the host and gives each named control field of Handler a control of its type from
    ''' Parent's pools (a field of a type no pool holds gets a new control on the host).
    ''' </summary>
    Friend Sub BindPageControls(ByVal Handler As Object, ByVal Parent As SyncProperties, ByVal ParamArray Names() As String)
        Dim Fields As New List(Of FieldInfo)
        For Each Name As String In Names
            Dim Field As FieldInfo = Handler.GetType.GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If Field Is Nothing Then Throw New MissingFieldException(Handler.GetType.Name, Name)
            Fields.Add(Field)
        Next
        Dim Kinds() As Type = {GetType(Label), GetType(UltraTextEditor), GetType(UltraComboEditor), GetType(GroupBox), GetType(RadioButton),
                               GetType(UltraCheckEditor), GetType(UltraButton), GetType(PictureBox), GetType(ListView), GetType(UltraTree),
                               GetType(CheckedListBox), GetType(UltraDateTimeEditor), GetType(UltraNumericEditor), GetType(ListBox),
                               GetType(Panel), GetType(UltraOptionSet), GetType(TableLayoutPanel)}
        Dim Counts(Kinds.Length - 1) As Integer
        For Each Field As FieldInfo In Fields
            Dim Kind As Integer = Array.IndexOf(Kinds, Field.FieldType)
            If Kind >= 0 Then Counts(Kind) += 1
        Next
        Parent.CreateControls(Counts(0), Counts(1), Counts(2), Counts(3), Counts(4), Counts(5), Counts(6), Counts(7), Counts(8), Counts(9),
                              Counts(10), Counts(11), Counts(12), Counts(13), Counts(14), Counts(15), Counts(16))
        ' New pooled controls get their parent, the host, here.
        Parent.ResetControls()
        Dim Pools() As Array = {Parent.lblProperty, Parent.txtProperty, Parent.comboProperty, Parent.frameProperty, Parent.radioProperty,
                                Parent.chkProperty, Parent.cmdProperty, Parent.picProperty, Parent.listviewProperty, Parent.treeProperty,
                                Parent.chklistProperty, Parent.timepickProperty, Parent.numUpDnProperty, Parent.listProperty,
                                Parent.panelProperty, Parent.optsProperty, Parent.LayoutProperty}
        Dim Used(Kinds.Length - 1) As Integer
        Dim Host As Control = If(CType(Parent.PropClass, _StdPropClass).AsWizard, CType(frmWizard.panelPropContainer, Control), fDesktop.panelPropContainer)
        For Each Field As FieldInfo In Fields
            Dim Kind As Integer = Array.IndexOf(Kinds, Field.FieldType)
            Dim Ctl As Control
            If Kind >= 0 Then
                Ctl = CType(Pools(Kind).GetValue(Used(Kind)), Control)
                Used(Kind) += 1
            Else
                Ctl = CType(Activator.CreateInstance(Field.FieldType), Control)
                Ctl.Visible = False
                Ctl.Parent = Host
            End If
            Field.SetValue(Handler, Ctl)
        Next
    End Sub

    ''' <summary>
    ''' Lays out a page's named controls from the layout form's resources (place, size, caption,
    ''' tooltip) and shows them.
    ''' </summary>
    Friend Sub ApplyLayout(ByVal Layout As Type, ByVal Handler As Object, ByVal Parent As SyncProperties, ByVal ParamArray Names() As String)
        Dim Resources As New System.ComponentModel.ComponentResourceManager(Layout)
        For Each Name As String In Names
            Dim Ctl As Control = CType(Handler.GetType.GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(Handler), Control)
            Resources.ApplyResources(Ctl, Name)
            Ctl.Name = Name
            Ctl.Visible = True
        Next
        Parent.ActivateToolTips(Resources)
    End Sub

    ''' <summary>Fills a list view with a relation's root paths (each item's Tag is its row), in root order.</summary>
    Friend Sub FillRootPathList(ByVal List As ListView, ByVal Rows() As RootPathsRow)
        List.View = View.Details
        List.FullRowSelect = True
        List.HideSelection = False
        List.MultiSelect = False
        List.Items.Clear()
        List.Columns.Clear()
        List.Columns.Add("Path", 300, HorizontalAlignment.Left)
        For Each Row As RootPathsRow In Rows
            If Row.RowState = DataRowState.Deleted OrElse Row.RowState = DataRowState.Detached Then Continue For
            Dim Item As ListViewItem = List.Items.Add(Row.RootPath)
            Item.Tag = Row
        Next
        If List.Items.Count > 0 Then List.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Lets the user pick a root path with the folder browser: a new row of the relation when Row is
    ''' Nothing, else the given one. Returns the row, or Nothing when cancelled.
    ''' </summary>
    Friend Function BrowseRootPath(ByVal RelationId As Integer, ByVal Row As RootPathsRow, ByVal Owner As Form) As RootPathsRow
        Dim IsNew As Boolean = (Row Is Nothing)
        If IsNew Then
            Row = cSyncDBAccess.Tables.RootPaths.NewRootPathsRow
            InitRow(Row)
            Dim Last As Integer = 0
            For Each Other As RootPathsRow In cSyncDBAccess.Tables.RootPaths.Select("RelationId=" & RelationId)
                If Other.RootNumber > Last Then Last = Other.RootNumber
            Next
            Row.RelationId = RelationId
            Row.RootNumber = CShort(Last + 1)
            Row.RootPath = ""
            Row.ConnectionName = ""
            Row.Flags = 0
            Row.AgentId = 0
            Row.ServerId = 0
            Row.FtpProfileID = 0
            Row.EnableMonitoring = False
            Row.LastAlterDate = Date.UtcNow
            Row.LastAlterUser = cSPI.SPI_GetLogonId
        End If
        Dim Browser As New FSPIBrowseFolder
        Try
            Dim UserId As String = "", Password As String = ""
            Dim AgentFlags As Integer = 0
            Browser.GetFolder(Row, UserId, Password, AgentFlags, "", 0, Owner)
            If Browser.Cancel Then Return Nothing
            If IsNew Then cSyncDBAccess.Tables.RootPaths.AddRootPathsRow(Row)
            Return Row
        Finally
            Browser.Dispose()
        End Try
    End Function

    ''' <summary>Replaces the desktop's tabs with Groups (pairs of key and caption) and selects the first.</summary>
    Friend Sub ShowDesktopTabs(ByVal ParamArray Groups() As String)
        With fDesktop.TabStrip
            .SelectedTab = Nothing
            .ActiveTab = Nothing
            .Tabs.Clear()
            For i As Integer = 0 To Groups.Length - 2 Step 2
                .Tabs.Add(Groups(i), Groups(i + 1))
            Next
            If .Tabs.Count > 0 Then .SelectedTab = .Tabs(0)
        End With
    End Sub

    ''' <summary>
    ''' The wizard's Next: the page after the one shown; on the last page, or once Finish is offered,
    ''' the save, after which the wizard closes without a check of the saved (reloaded) rows.
    ''' </summary>
    Friend Sub ShowNextWizardPage(ByVal Pages() As String, ByVal Handler As _StdPropClass, ByVal Parent As SyncProperties)
        Dim Index As Integer = Array.IndexOf(Pages, Parent.LastPropGroup)
        If Index >= Pages.Length - 1 OrElse frmWizard.Finish Then
            If Handler.SaveChanges() Then Handler.SkipEvents = True : frmWizard.Close()
            Exit Sub
        End If
        frmWizard.cmdBack.Enabled = True
        Parent.DisplayProperties(Pages(Index + 1), Handler)
    End Sub

    ''' <summary>The wizard's Back: the page before the one shown; Back goes off on the first page.</summary>
    Friend Sub ShowPriorWizardPage(ByVal Pages() As String, ByVal Handler As _StdPropClass, ByVal Parent As SyncProperties)
        Dim Index As Integer = Array.IndexOf(Pages, Parent.LastPropGroup)
        If Index <= 0 Then Exit Sub
        frmWizard.Finish = False
        frmWizard.cmdBack.Enabled = Index - 1 > 0
        Parent.DisplayProperties(Pages(Index - 1), Handler)
    End Sub

    ''' <summary>
    ''' Tells the desktop (and through it the schedulers and other desktops) that an object was
    ''' created, changed or deleted, so the tree is refreshed.
    ''' </summary>
    Friend Sub NotifyPropertyChange(ByVal PropType As PropertyPageTypes, ByVal Flags As SyncPropFlags, ByVal Name As String, ByVal FolderId As Integer, _
                                    ByVal ScheduleId As Integer, ByVal RelationId As Integer, ByVal RuleNumber As Integer, ByVal SysPropType As PropertyPageTypes)
        Dim Change As New AgentMsg_PropertyChange
        Change.Flags = Flags
        Change.FolderId = FolderId
        Change.ScheduleId = ScheduleId
        Change.RelationId = RelationId
        Change.RuleNumber = RuleNumber
        Change.PropertyType = PropType
        If Len(cSyncCommon.GetDatabaseGUID(False)) > 0 Then Change.DBGuid = New Guid(cSyncCommon.GetDatabaseGUID(False))
        fDesktop.PropertyUpdated(Change, Name, SysPropType, FolderId, ScheduleId)
    End Sub

    ''' <summary>
    ''' A page's change check: a control that changed turns the desktop's Apply on. On closing, or
    ''' when told of a change without a control (the security panel), the page counts as changed
    ''' only when its values differ from the rows read; Row, the object's own, unsaved counts not.
    ''' </summary>
    Friend Sub MonitorPageChange(ByVal Handler As _StdPropClass, ByVal Parent As SyncProperties, ByVal Row As DataRow, ByVal hWnd As IntPtr, ByVal FromClose As Boolean)
        If Handler.SkipEvents OrElse Parent Is Nothing OrElse Handler.AsWizard Then Exit Sub
        If FromClose OrElse hWnd = IntPtr.Zero Then
            Parent.FormChanged = Row IsNot Nothing AndAlso Row.RowState <> DataRowState.Detached AndAlso (Not Handler.ValidProperties(IntPtr.Zero, True) OrElse TablesChanged())
        Else
            Parent.FormChanged = True
        End If
    End Sub

    ''' <summary>True when a row was added or deleted, or a column holds another value than was read (a value set again unchanged counts not).</summary>
    Friend Function TablesChanged() As Boolean
        For Each Table As DataTable In cSyncDBAccess.Tables.Tables
            For Each Row As DataRow In Table.Rows
                If Row.RowState = DataRowState.Added OrElse Row.RowState = DataRowState.Deleted Then Return True
                If Row.RowState = DataRowState.Modified Then
                    For Each Column As DataColumn In Table.Columns
                        If Not Equals(Row(Column, DataRowVersion.Original), Row(Column, DataRowVersion.Current)) Then Return True
                    Next
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>Gives every column of a new row its empty value: "" for text, 0 or False, 1/1/1900 for dates.</summary>
    Friend Sub InitRow(ByVal Row As DataRow)
        For Each Col As DataColumn In Row.Table.Columns
            If Col.DataType Is GetType(String) Then
                Row(Col) = ""
            ElseIf Col.DataType Is GetType(Date) Then
                Row(Col) = #1/1/1900#
            ElseIf Col.DataType Is GetType(Boolean) Then
                Row(Col) = False
            Else
                Row(Col) = Convert.ChangeType(0, Col.DataType)
            End If
        Next
    End Sub

    ''' <summary>A new row of Table holding Source's values (the caller sets the new key).</summary>
    Friend Function CopyRow(ByVal Table As DataTable, ByVal Source As DataRow) As DataRow
        Dim Row As DataRow = Table.NewRow
        Row.ItemArray = Source.ItemArray
        Return Row
    End Function

    ''' <summary>
    ''' The tree key of a copied object (the clipboard or drag text of the desktop), or Nothing when
    ''' it comes from another database.
    ''' </summary>
    Friend Function CopySourceTag(ByVal CopyParams As String) As TreeViewTag
        Dim Data As String = CopyParams
        If cSPI.SPI_ParseDelimitedString(Data, ",") <> "Copy" Then Return Nothing
        Dim JetPath As String = cSPI.SPI_ParseDelimitedString(Data, ",")
        Dim DBName As String = cSPI.SPI_ParseDelimitedString(Data, ",")
        Dim ServerName As String = cSPI.SPI_ParseDelimitedString(Data, ",")
        If String.Compare(JetPath, cAdoNet.JetPath, True) <> 0 OrElse String.Compare(DBName, cAdoNet.SQLDBName, True) <> 0 _
           OrElse String.Compare(ServerName, cAdoNet.SQLServerName, True) <> 0 Then Return Nothing
        Dim Tag As New TreeViewTag
        Tag.Key = Data
        Return Tag
    End Function

    ''' <summary>A name like Name that no row of Table holds in Column ("Name (2)", "Name (3)" ...).</summary>
    Friend Function UniqueName(ByVal Table As DataTable, ByVal Column As String, ByVal Name As String) As String
        Dim Candidate As String = Name
        Dim n As Integer = 1
        While Table.Select(Column & "='" & Replace(Candidate, "'", "''") & "'").Length > 0
            n += 1
            Candidate = Name & " (" & n & ")"
        End While
        Return Candidate
    End Function

    ''' <summary>Marks every row of a relation deleted: its rules, rule paths, roots, agents, job steps and security entries.</summary>
    Friend Sub DeleteRelationRows(ByVal RelationId As Integer)
        With cSyncDBAccess.Tables
            For Each T As DataTable In New DataTable() {.RelationRulePaths, .RelationRules, .RootPaths, .RelationAgents, .JobDefinitions, .Security}
                For Each Row As DataRow In T.Select("RelationId=" & RelationId)
                    Row.Delete()
                Next
            Next
            Dim Root As RelationRootsRow = .RelationRoots.FindByRelationId(RelationId)
            If Root IsNot Nothing Then Root.Delete()
        End With
    End Sub

    ''' <summary>Copies a relation with all its rows under a new id into a folder; returns the new relation.</summary>
    Friend Function CopyRelationRows(ByVal SourceId As Integer, ByVal FolderId As Integer) As RelationRootsRow
        With cSyncDBAccess.Tables
            Dim Source As RelationRootsRow = .RelationRoots.FindByRelationId(SourceId)
            If Source Is Nothing Then Return Nothing
            Dim NewId As Integer = cAdoNet.ControlNumIncrement("RelationId", 1, False, 0, 0)
            Dim Root As RelationRootsRow = CType(CopyRow(.RelationRoots, Source), RelationRootsRow)
            Root.RelationId = NewId
            Root.DesktopFolderId = FolderId
            Root.RelationName = UniqueName(.RelationRoots, "RelationName", Source.RelationName)
            Root.BusyScheduleId = 0
            Root.BusyProcessId = 0
            Root.BusyExecId = 0
            Root.LastAlterDate = Date.UtcNow
            Root.LastAlterUser = cSPI.SPI_GetLogonId
            .RelationRoots.Rows.Add(Root)
            For Each T As DataTable In New DataTable() {.RootPaths, .RelationAgents, .RelationRules, .RelationRulePaths}
                For Each Row As DataRow In T.Select("RelationId=" & SourceId)
                    Dim Copy As DataRow = CopyRow(T, Row)
                    Copy("RelationId") = NewId
                    T.Rows.Add(Copy)
                Next
            Next
            Return Root
        End With
    End Function
End Module
