Imports System.Data.SqlClient

Partial Class FSPIDesktop
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The body of the window (tree, splitter, property sheet with its tabs and buttons, status
    ''' strip, refresh timer) and the adapters of Schedules, DesktopFolders and RelationRoots.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSPIDesktop))
        '
        'Images16x16 (the small images of the tree, lists and status bar, by ImageIndexes)
        '
        Me.Images16x16.ImageStream = CType(resources.GetObject("Images16x16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Images16x16.TransparentColor = System.Drawing.Color.Navy
        '
        '_FSPIDesktop_Toolbars_Dock_Area_Right, _Top, _Bottom (the left one is set up with the toolbars)
        '
        For Each Area As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea In New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea() { _
                Me._FSPIDesktop_Toolbars_Dock_Area_Right, Me._FSPIDesktop_Toolbars_Dock_Area_Top, Me._FSPIDesktop_Toolbars_Dock_Area_Bottom}
            Area.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
            Area.BackColor = Me._FSPIDesktop_Toolbars_Dock_Area_Left.BackColor
            Area.ForeColor = System.Drawing.SystemColors.ControlText
            Area.ToolbarsManager = Me.ToolBarMgr
            ' An area without toolbars takes no room; the top one grows to its toolbars.
            Area.Size = New System.Drawing.Size(0, 0)
        Next
        Me._FSPIDesktop_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._FSPIDesktop_Toolbars_Dock_Area_Right.Name = "_FSPIDesktop_Toolbars_Dock_Area_Right"
        Me._FSPIDesktop_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._FSPIDesktop_Toolbars_Dock_Area_Top.Name = "_FSPIDesktop_Toolbars_Dock_Area_Top"
        Me._FSPIDesktop_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._FSPIDesktop_Toolbars_Dock_Area_Bottom.Name = "_FSPIDesktop_Toolbars_Dock_Area_Bottom"
        '
        'TreeView
        '
        Me.TreeView.AllowDrop = True
        Me.TreeView.Dock = System.Windows.Forms.DockStyle.Left
        Me.TreeView.HideSelection = False
        Me.TreeView.ImageList = Me.Images16x16
        Me.TreeView.Name = "TreeView"
        Me.TreeView.Size = New System.Drawing.Size(280, 500)
        Me.TreeView.TabIndex = 0
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(280, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 500)
        Me.Splitter1.TabStop = False
        '
        'imagePropertyType
        '
        Me.imagePropertyType.Location = New System.Drawing.Point(10, 18)
        Me.imagePropertyType.Name = "imagePropertyType"
        Me.imagePropertyType.Size = New System.Drawing.Size(32, 32)
        Me.imagePropertyType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.imagePropertyType.TabStop = False
        '
        'lblObjType
        '
        Me.lblObjType.AutoSize = True
        Me.lblObjType.BackColor = System.Drawing.Color.Transparent
        Me.lblObjType.Location = New System.Drawing.Point(50, 16)
        Me.lblObjType.Name = "lblObjType"
        Me.lblObjType.TabIndex = 1
        '
        'txtObjectName
        '
        Me.txtObjectName.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtObjectName.Location = New System.Drawing.Point(50, 32)
        Me.txtObjectName.MaxLength = 254
        Me.txtObjectName.Name = "txtObjectName"
        Me.txtObjectName.Size = New System.Drawing.Size(420, 21)
        Me.txtObjectName.TabIndex = 2
        '
        'panelPropContainer
        '
        Me.panelPropContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelPropContainer.Name = "panelPropContainer"
        Me.panelPropContainer.TabIndex = 0
        '
        'SharedTabPage
        '
        Me.SharedTabPage.Controls.Add(Me.panelPropContainer)
        Me.SharedTabPage.Name = "SharedTabPage"
        '
        'TabStrip
        '
        Me.TabStrip.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabStrip.Controls.Add(Me.SharedTabPage)
        Me.TabStrip.Location = New System.Drawing.Point(8, 62)
        Me.TabStrip.Name = "TabStrip"
        Me.TabStrip.Size = New System.Drawing.Size(466, 390)
        Me.TabStrip.TabIndex = 3
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Enabled = False
        Me.cmdApply.Location = New System.Drawing.Point(318, 460)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(75, 24)
        Me.cmdApply.TabIndex = 4
        Me.cmdApply.Text = "Apply"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.Enabled = False
        Me.cmdCancel.Location = New System.Drawing.Point(399, 460)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 24)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'PropertySheetPanel
        '
        Me.PropertySheetPanel.Controls.Add(Me.imagePropertyType)
        Me.PropertySheetPanel.Controls.Add(Me.lblObjType)
        Me.PropertySheetPanel.Controls.Add(Me.txtObjectName)
        Me.PropertySheetPanel.Controls.Add(Me.TabStrip)
        Me.PropertySheetPanel.Controls.Add(Me.cmdApply)
        Me.PropertySheetPanel.Controls.Add(Me.cmdCancel)
        Me.PropertySheetPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PropertySheetPanel.Name = "PropertySheetPanel"
        Me.PropertySheetPanel.Size = New System.Drawing.Size(482, 492)
        Me.PropertySheetPanel.TabIndex = 2
        '
        'PanelBody
        '
        Me.PanelBody.Controls.Add(Me.PropertySheetPanel)
        Me.PanelBody.Controls.Add(Me.Splitter1)
        Me.PanelBody.Controls.Add(Me.TreeView)
        Me.PanelBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBody.Name = "PanelBody"
        Me.PanelBody.Size = New System.Drawing.Size(766, 500)
        Me.PanelBody.TabIndex = 0
        '
        'StatusStrip
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.TabIndex = 1
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 1000
        '
        Me.ClientSize = New System.Drawing.Size(780, 580)
        '
        'FdaSQLSchedules, FdaSQLDesktopFolders, FdaSQLRelationRoots
        '
        Dim Schema As New SyncDBLib.DBTables
        InitSQLAdapter(Me.FdaSQLSchedules, Me.SqlSelectCommand1, Me.SqlInsertCommand1, Me.SqlUpdateCommand1, Me.SqlDeleteCommand1, Schema.Schedules, _
                       New String() {"ExecId", "LastStarted", "LastCompleted", "LastDuration", "LastNumFiles", "LastNumFilesScanned", "LastBytesPerSecond", "BusyMachine", "BusyProcessId", "BusyAgentId"})
        InitSQLAdapter(Me.FdaSQLDesktopFolders, Me.SqlSelectCommand2, Me.SqlInsertCommand2, Me.SqlUpdateCommand12, Me.SqlDeleteCommand2, Schema.DesktopFolders, New String() {})
        InitSQLAdapter(Me.FdaSQLRelationRoots, Me.SqlSelectCommand3, Me.SqlInsertCommand3, Nothing, Me.SqlDeleteCommand3, Schema.RelationRoots, Nothing)
        ' The parameters of this update are added with the adapters of the other tables; the
        ' relation's run fields it was read with must still be in the row.
        Me.SqlUpdateCommand3.CommandText = "UPDATE RelationRoots SET RelationName = @RelationName, RelationDesc = @RelationDesc, DesktopFolderId = @DesktopFolderId, " & _
            "PriorityId = @PriorityId, Flags = @Flags, Compression = @Compression, Encryption = @Param2, MaxDeletesCancel = @MaxDeletesCancel, " & _
            "MaxDeletesWarning = @MaxDeletesWarning, RetryFileCount = @RetryFileCount, RetryFileWait = @RetryFileWait, NextSecurityId = @NextSecurityId, " & _
            "BusyProcessId = @BusyProcessId, BusyScheduleId = @BusyScheduleId, LastAlterDate = @LastAlterDate, LastAlterUser = @LastAlterUser " & _
            "WHERE (RelationId = @Original_RelationId) AND (BusyProcessId = @Original_BusyProcessId OR BusyProcessId IS NULL AND @Original_BusyProcessId IS NULL) " & _
            "AND (BusyScheduleId = @Original_BusyScheduleId OR BusyScheduleId IS NULL AND @Original_BusyScheduleId IS NULL)"
        Me.SqlUpdateCommand3.Connection = Me.SqlConnection
        Me.FdaSQLRelationRoots.UpdateCommand = Me.SqlUpdateCommand3
        Schema.Dispose()
    End Sub

    ''' <summary>
    ''' The select, insert, update and delete commands of a table's adapter: every column, rows
    ''' found by their key. Columns in Skip (run fields the scheduler keeps) are not updated; with
    ''' Skip Nothing the update command is left to the caller.
    ''' </summary>
    Private Sub InitSQLAdapter(ByVal Adapter As SqlDataAdapter, ByVal SelectCmd As SqlCommand, ByVal InsertCmd As SqlCommand, ByVal UpdateCmd As SqlCommand, _
                               ByVal DeleteCmd As SqlCommand, ByVal Table As DataTable, ByVal Skip() As String)
        Dim Names As New List(Of String)
        For Each Col As DataColumn In Table.Columns
            Names.Add(Col.ColumnName)
        Next
        Dim KeyWhere As String = " WHERE " & String.Join(" AND ", Table.PrimaryKey.Select(Function(c) "(" & c.ColumnName & " = @Original_" & c.ColumnName & ")"))
        SelectCmd.CommandText = "SELECT " & String.Join(", ", Names) & " FROM " & Table.TableName
        InsertCmd.CommandText = "INSERT INTO " & Table.TableName & " (" & String.Join(", ", Names) & ") VALUES (" & String.Join(", ", Names.Select(Function(n) "@" & n)) & ")"
        DeleteCmd.CommandText = "DELETE FROM " & Table.TableName & KeyWhere
        For Each Col As DataColumn In Table.Columns
            InsertCmd.Parameters.Add(SQLParameter(Col, DataRowVersion.Current))
        Next
        If Skip IsNot Nothing Then
            Dim Updated As List(Of String) = Names.Where(Function(n) Array.IndexOf(Skip, n) < 0).ToList
            UpdateCmd.CommandText = "UPDATE " & Table.TableName & " SET " & String.Join(", ", Updated.Select(Function(n) n & " = @" & n)) & KeyWhere
            For Each Name As String In Updated
                UpdateCmd.Parameters.Add(SQLParameter(Table.Columns(Name), DataRowVersion.Current))
            Next
            For Each Col As DataColumn In Table.PrimaryKey
                UpdateCmd.Parameters.Add(SQLParameter(Col, DataRowVersion.Original))
            Next
            UpdateCmd.Connection = Me.SqlConnection
            Adapter.UpdateCommand = UpdateCmd
        End If
        For Each Col As DataColumn In Table.PrimaryKey
            DeleteCmd.Parameters.Add(SQLParameter(Col, DataRowVersion.Original))
        Next
        For Each Cmd As SqlCommand In New SqlCommand() {SelectCmd, InsertCmd, DeleteCmd}
            Cmd.Connection = Me.SqlConnection
        Next
        Adapter.SelectCommand = SelectCmd
        Adapter.InsertCommand = InsertCmd
        Adapter.DeleteCommand = DeleteCmd
        Adapter.TableMappings.Add("Table", Table.TableName)
    End Sub

    Private Shared Function SQLParameter(ByVal Col As DataColumn, ByVal Version As DataRowVersion) As SqlParameter
        Dim DbType As SqlDbType = SqlDbType.NVarChar
        Dim Size As Integer = 0
        Select Case Type.GetTypeCode(Col.DataType)
            Case TypeCode.Int32 : DbType = SqlDbType.Int : Size = 4
            Case TypeCode.Int16 : DbType = SqlDbType.SmallInt : Size = 2
            Case TypeCode.Byte : DbType = SqlDbType.TinyInt : Size = 1
            Case TypeCode.Double : DbType = SqlDbType.Float : Size = 8
            Case TypeCode.Decimal : DbType = SqlDbType.Money : Size = 8
            Case TypeCode.DateTime : DbType = SqlDbType.DateTime : Size = 8
            Case Else
                If Col.MaxLength > 4000 Then DbType = SqlDbType.NText Else Size = Math.Max(Col.MaxLength, 0)
        End Select
        Return New SqlParameter(If(Version = DataRowVersion.Original, "@Original_", "@") & Col.ColumnName, DbType, Size, ParameterDirection.Input, True, 0, 0, Col.ColumnName, Version, Nothing)
    End Function
End Class
