Imports SPICommonLib
Imports SPIDBLib
Imports SyncDBLib
Imports SyncCommonLib
Imports SyncUtilLib

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text

''' <summary>
''' This class is used to take in filter criteria for selecting/retrieving jobLog information from a database table
''' </summary>
''' <remarks></remarks>
Friend Class SPIJobLogDataRetriever
    Implements IDataPageRetriever, IDisposable

    ''' <summary>
    ''' -1 means all runs: BuildQueryWhereForDetails then adds no ExecId condition.
    ''' </summary>
    Private currentExecId As Integer = -1
    ''' <summary>
    ''' Nothing is the enum's zero value, which BuildQueryWhereForDetails treats as no severity
    ''' filter.
    ''' </summary>
    Private m_LevelOfDetailFilter As SPICommon.EventSeverity = Nothing
    Private m_FileEventFilter As String = ""
    ''' <summary>
    ''' 1/1/1900 marks an unset bound for both dates; a filter set to exactly that date is ignored.
    ''' </summary>
    Private m_EventsStartDateFilter As Date = #1/1/1900#
    Private m_EventsEndDateFilter As Date = #1/1/1900#
    Private m_FileNameFilter As String = ""
    ''' <summary>
    ''' Set only when a Jet page starting at 0 returns rows: the first row's EventNum minus 1.
    ''' </summary>
    Private m_FirstEventNum As Integer = 0
    ''' <summary>
    ''' Number of rows already read from m_jetReader, counted after each Read; lets the next page
    ''' continue from the open reader instead of rerunning the query.
    ''' </summary>
    Private m_CurReaderPos As Integer = 0
    Private m_jetConnection As System.Data.OleDb.OleDbConnection = Nothing
    Private m_jetCommand As System.Data.OleDb.OleDbCommand = Nothing
    Private m_jetReader As System.Data.OleDb.OleDbDataReader = Nothing

    ''' <summary>
    ''' EventNum orders events that share the same EventTime.
    ''' </summary>
    Private m_SortOnColumns As String = "EventTime, EventNum"

    ''' <summary>
    ''' Evaluates to "5,6,4,8,3,7,2"; used as the category list when FileEventsFilter is empty.
    ''' </summary>
    Private AllFileCatagoriesFilter As String = _
                CStr(SPICommon.EventCategory.ecAddFile) & _
                "," & CStr(SPICommon.EventCategory.ecArchiveFile) & _
                "," & CStr(SPICommon.EventCategory.ecAlterFile) & _
                "," & CStr(SPICommon.EventCategory.ecAlterArchFile) & _
                "," & CStr(SPICommon.EventCategory.ecRemoveFile) & _
                "," & CStr(SPICommon.EventCategory.ecUnarchiveFile) & _
                "," & CStr(SPICommon.EventCategory.ecReplaceFile)

    ''' <summary>
    ''' Constructor for SPIJobLogDataRetriever Class
    ''' </summary>
    ''' <param name="execId">Execution Id for the Job</param>
    ''' <param name="cAdo">Database access object</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal execId As Integer, ByVal cAdo As SPIDBLib.SPIAdoNet)
        currentExecId = execId
        adoClass = cAdo
    End Sub

    ''' <summary>
    ''' Allows the logging severity filter to be applied to the view
    ''' of job log information
    ''' </summary>
    ''' <value>Lowest severity value to be displayed</value>
    ''' <returns>Lowest severity value to be displayed</returns>
    ''' <remarks></remarks>
    Public Property LevelOfDetailFilter() As SPICommon.EventSeverity
        Get
            Return m_LevelOfDetailFilter
        End Get
        Set(ByVal Value As SPICommon.EventSeverity)
            m_LevelOfDetailFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Allows the file to event filter to be applied to the view
    ''' of job log information
    ''' </summary>
    ''' <value>List of event categories to be displayed</value>
    ''' <returns>List of event categories to be displayed</returns>
    ''' <remarks>List of file event category values is separated with commas</remarks>
    Public Property FileEventsFilter() As String
        Get
            Return m_FileEventFilter
        End Get
        Set(ByVal Value As String)
            m_FileEventFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Allows the events beginning date filter to be applied to the view
    ''' of job log information
    ''' </summary>
    ''' <value>Earliest date to be displayed</value>
    ''' <returns>Earliest date to be displayed</returns>
    ''' <remarks></remarks>
    Public Property EventsStartDateFilter() As Date
        Get
            Return m_EventsStartDateFilter
        End Get
        Set(ByVal Value As Date)
            m_EventsStartDateFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Allows the events endiing date filter to be applied to the view
    ''' of job log information
    ''' </summary>
    ''' <value>Latest date to be displayed</value>
    ''' <returns>Latest date to be displayed</returns>
    ''' <remarks></remarks>
    Public Property EventsEndDateFitler() As Date
        Get
            Return m_EventsEndDateFilter
        End Get
        Set(ByVal Value As Date)
            m_EventsEndDateFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Allows the file name filter to be applied to the view
    ''' of job log information
    ''' </summary>
    ''' <value>File name to be displayed</value>
    ''' <returns>File name to be displayed</returns>
    ''' <remarks></remarks>
    Public Property FileNameFilter() As String
        Get
            Return m_FileNameFilter
        End Get
        Set(ByVal Value As String)
            m_FileNameFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Specify the column and direction for the data to be sorted in
    ''' </summary>
    ''' <value>String that will be appended to SQL's ORDER BY clause</value>
    ''' <returns>String that will be appended to SQL's ORDER BY clause</returns>
    Public Property SortColumn() As String
        Get
            Return m_SortOnColumns
        End Get
        Set(ByVal Value As String)

            m_SortOnColumns = Value
            ' Only the exact value "EventTime" is expanded, and SortAscending is read at this
            ' moment, so set SortAscending first. Any other value is stored as given and goes into
            ' ORDER BY verbatim.
            If (m_SortOnColumns = "EventTime") Then
                If (SortAscending = True) Then
                    m_SortOnColumns = "EventTime, EventNum"
                Else
                    m_SortOnColumns = "EventTime desc, EventNum desc"
                End If
            End If

        End Set
    End Property

    Public Property SortAscending() As Boolean = True Implements IDataPageRetriever.SortAscending

    ''' <summary>
    ''' -1 means not counted yet. After the first read the count is kept for the life of this
    ''' object, so filters changed later are not reflected in RowCount.
    ''' </summary>
    Private rowCountValue As Integer = -1
    ''' <summary>
    ''' Returns the number of rows matching the filters associated with the view
    ''' to job log information
    ''' </summary>
    ''' <value></value>
    ''' <returns>Number of rows matching the filters associated with the view to job log information</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RowCount() As Integer Implements IDataPageRetriever.RowCount
        Get
            If (rowCountValue <> -1) Then
                Return rowCountValue
            End If

            Dim rowCountCmd As String = String.Format("SELECT COUNT(*) AS Expr1 FROM JobLog {0}", BuildQueryWhereForDetails())

            Dim rowCountResult As Object = Nothing
            adoClass.ExecuteCmd(rowCountCmd, Data.CommandType.Text, 10 * 60, Nothing, Nothing, rowCountResult, True)
            rowCountValue = CType(rowCountResult, Integer)
            Return rowCountValue
        End Get
    End Property

    Private adoClass As SPIDBLib.SPIAdoNet = Nothing

    Private commaSeparatedListOfColumnNamesValue As String = Nothing
    Private ReadOnly Property CommaSeparatedListOfColumnNames() As String
        Get
            ' Built once from the typed JobLogDataTable, so the SELECT returns columns in that
            ' table's order; the Jet path loads rows by position and depends on this.
            If (commaSeparatedListOfColumnNamesValue IsNot Nothing) Then
                Return commaSeparatedListOfColumnNamesValue
            End If
            Dim tmpDataTable As New SyncDBLib.DBTables.JobLogDataTable()
            Dim sb As New StringBuilder()
            Dim isFirstColumn As Boolean = True
            For Each col As DataColumn In tmpDataTable.Columns
                If Not isFirstColumn Then
                    sb.Append(", ")
                End If
                sb.Append(col.ColumnName)
                isFirstColumn = False
            Next col
            commaSeparatedListOfColumnNamesValue = sb.ToString()
            tmpDataTable.Dispose()
            tmpDataTable = Nothing
            Return commaSeparatedListOfColumnNamesValue
        End Get
    End Property

    Public Function SupplyPageOfData(ByVal lowerPageBoundary As Integer, ByVal rowsPerPage As Integer) As DataTable Implements IDataPageRetriever.SupplyPageOfData
        Dim tmpDataTable As New SyncDBLib.DBTables.JobLogDataTable()
        Dim cmd As String = ""
        'if the MAX length is zero then when a variable char column is set to size of zero and 
        'inserted into the database, an empty string is set to one space; "" becomes " "
        tmpDataTable.EventDescColumn.MaxLength = adoClass.MaxTextLengthNum(False)
        tmpDataTable.EventDesc2Column.MaxLength = adoClass.MaxTextLengthNum(False)
        tmpDataTable.EventSourceColumn.MaxLength = adoClass.MaxTextLengthNum(False)
        tmpDataTable.FileNameColumn.MaxLength = adoClass.MaxTextLengthNum(False)
        tmpDataTable.FileName2Column.MaxLength = adoClass.MaxTextLengthNum(False)
        ' Every database other than SQL Server 2005 or later takes the OleDb path, which keeps a
        ' connection, command and reader open between calls.
        If SyncLog.MSPISyncJobLog.cAdoNet.IsSqlServer2005 = False Then
            '' its JetDb
            cmd = buildJetServerCmd(lowerPageBoundary, rowsPerPage)

            ' Opened once and kept open until Dispose.
            If m_jetConnection Is Nothing Then
                If SyncLog.MSPISyncJobLog.cAdoNet.IsJet Then
                    m_jetConnection = New OleDb.OleDbConnection(SyncLog.MSPISyncJobLog.cAdoNet.DBConnString)
                Else
                    ''/////'Might not work
                    m_jetConnection = New OleDb.OleDbConnection(SyncLog.MSPISyncJobLog.cAdoNet.DBConnString + "provider=SQLOLEDB;")
                End If
                m_jetConnection.Open()
            End If
            If (m_jetCommand Is Nothing) Then
                m_jetCommand = New OleDb.OleDbCommand(cmd, m_jetConnection)
            Else
                ' The new text only runs when a reader is created below; an open reader that has
                ' not passed lowerPageBoundary keeps returning rows of its earlier query.
                m_jetCommand.CommandText = cmd
            End If

            If m_jetReader Is Nothing Then
                m_jetReader = m_jetCommand.ExecuteReader()
                m_CurReaderPos = 0
            ElseIf m_CurReaderPos > lowerPageBoundary Then
                m_jetReader.Close()
                m_jetReader = m_jetCommand.ExecuteReader()
                m_CurReaderPos = 0
            End If
            Dim remainingRows As Integer = rowsPerPage
            Dim fieldValues() As Object = Nothing
            Dim jetJoblogRow As SyncDBLib.DBTables.JobLogRow = Nothing

            ' Rows before lowerPageBoundary are read and dropped. With lowerPageBoundary 0 and
            ' rowsPerPage 50, reader rows 1 to 50 are loaded and m_CurReaderPos ends at 50.
            Do While m_jetReader.Read()
                m_CurReaderPos = m_CurReaderPos + 1
                If (m_CurReaderPos > lowerPageBoundary) Then
                    remainingRows = remainingRows - 1
                    ' Values are loaded by position into the typed table, accepting changes so the
                    ' rows stay Unchanged.
                    ReDim fieldValues(m_jetReader.VisibleFieldCount - 1)
                    m_jetReader.GetValues(fieldValues)
                    tmpDataTable.LoadDataRow(fieldValues, True)
                    ' Leaving early keeps the reader where the next page starts.
                    If remainingRows = 0 Then
                        Exit Do
                    End If
                End If
            Loop

            If (lowerPageBoundary = 0) Then
                If (tmpDataTable.Rows.Count <> 0) Then
                    jetJoblogRow = CType(tmpDataTable.Rows(0), SyncDBLib.DBTables.JobLogRow)
                    m_FirstEventNum = jetJoblogRow.EventNum - 1               ' Record 0 of count

                End If

            End If
        Else
            ' 2005 or above
            cmd = buildSQLServerCmd(lowerPageBoundary, rowsPerPage)
            ' Paging is done by the server query, so this path keeps no state between calls.
            SyncLog.MSPISyncJobLog.cAdoNet.FillDataTable(cmd, Nothing, System.Data.CommandType.Text, 600, Nothing, Nothing, False, tmpDataTable, 0, Nothing, Nothing, False)
        End If

        Return tmpDataTable

    End Function

    ''' <summary>
    ''' Builds the SQL WHERE portion of the query to include all filters except for
    ''' the sort order and those related to paging through the data
    ''' </summary>
    ''' <returns>SQL WHERE portion of the query to include all filters except for
    ''' the sort order and those related to paging through the data</returns>
    ''' <remarks></remarks>
    Private Function BuildQueryWhereForDetails() As String
        ' Decides whether the next condition needs a leading AND.
        Dim whereAlreadyAdded As Boolean = False

        Dim whereList As New System.Text.StringBuilder("WHERE ")

        'Build the where : execution id
        If currentExecId <> -1 Then
            whereList.AppendFormat(" ExecId = {0}", currentExecId)
            whereAlreadyAdded = True
        End If
        '//Severity Level
        If m_LevelOfDetailFilter <> Nothing Then
            ' Above 10 the level is a plain minimum severity. At 10 or below, events of severity
            ' 10 are filtered by category instead.
            If SPICommon.EventSeverity.Information < m_LevelOfDetailFilter Then
                whereList.AppendFormat("{0} EventSeverity >= {1}", _
                  IIf(Expression:=whereAlreadyAdded, Truepart:=" AND ", FalsePart:=""), _
                  CInt(m_LevelOfDetailFilter))

                whereAlreadyAdded = True
            Else
                ''EventOperation Categoy Filter


                If m_LevelOfDetailFilter = SPICommon.EventSeverity.Severity_Dbg Then

                    ' With ExecId 12, level 6 and no FileEventsFilter this adds " AND
                    ' ((EventSeverity <> 10) OR ((EventSeverity = 10) AND (EventCategory NOT IN
                    ' (5,6,4,8,3,7,2))))". An empty FileEventsFilter excludes the categories in
                    ' AllFileCatagoriesFilter; a non-empty one is inserted as is and must be a
                    ' comma-separated list of numbers.
                    whereList.AppendFormat("{0} ((EventSeverity <> {1}) OR ((EventSeverity = {1}) AND (EventCategory {3} IN ({2}))))", _
                   IIf(Expression:=whereAlreadyAdded, Truepart:=" AND ", FalsePart:=""), _
                   10, _
                   IIf(Expression:=String.IsNullOrEmpty(m_FileEventFilter), Truepart:=AllFileCatagoriesFilter, FalsePart:=m_FileEventFilter), _
                   IIf(Expression:=String.IsNullOrEmpty(m_FileEventFilter), Truepart:="NOT", FalsePart:=""))

                Else
                    whereList.AppendFormat("{0} ((EventSeverity > {1}) OR ((EventSeverity = {1}) AND (EventCategory {3} IN ({2}))))", _
                   IIf(Expression:=whereAlreadyAdded, Truepart:=" AND ", FalsePart:=""), _
                   10, _
                   IIf(Expression:=String.IsNullOrEmpty(m_FileEventFilter), Truepart:=AllFileCatagoriesFilter, FalsePart:=m_FileEventFilter), _
                   IIf(Expression:=String.IsNullOrEmpty(m_FileEventFilter), Truepart:="NOT", FalsePart:=""))
                End If

                whereAlreadyAdded = True
            End If
        End If

        'Build Date Filter
        If Me.EventsStartDateFilter <> #1/1/1900# Then
            ' Both bounds are inclusive; dates are turned into literals by SQLDateTime of the
            ' active connection.
            whereList.AppendFormat("{0} (EventTime >= {1})", _
              IIf(Expression:=whereAlreadyAdded, Truepart:=" AND ", FalsePart:=""), _
                SyncLog.MSPISyncJobLog.cAdoNet.SQLDateTime(Me.EventsStartDateFilter, False))
            whereAlreadyAdded = True
        End If
        If Me.EventsEndDateFitler <> #1/1/1900# Then
            whereList.AppendFormat("{0} (EventTime <= {1})", _
              IIf(Expression:=whereAlreadyAdded, Truepart:=" AND ", FalsePart:=""), _
                SyncLog.MSPISyncJobLog.cAdoNet.SQLDateTime(Me.EventsEndDateFitler, False))
            whereAlreadyAdded = True
        End If

        '//File NAme
        If Not String.IsNullOrEmpty(m_FileNameFilter) Then
            ' Doubling quotes keeps the name inside the literal; LIKE still treats % and _ in the
            ' filter as wildcards.
            whereList.AppendFormat("{0} (FileName LIKE '{1}')", _
                IIf(Expression:=whereAlreadyAdded, Truepart:=" AND ", FalsePart:=""), _
                m_FileNameFilter.Replace("'", "''"))

            whereAlreadyAdded = True
        End If
        Return whereList.ToString()
    End Function

    ''' <summary>
    ''' Builds the SQL query that will be executed with it pertains 
    ''' to SQL Server
    ''' </summary>
    ''' <param name="startRow">The 0-based row in the result set that is to be
    ''' the first row that will be returned from this query</param>
    ''' <param name="numberOfRows">The number of rows to be returned from this
    ''' query</param>
    ''' <returns>SQL query pertaining to SQL Server that will retrieve the specific values
    ''' desired based on the specified filters</returns>
    ''' <remarks></remarks>
    Private Function buildSQLServerCmd(ByVal startRow As Integer, ByVal numberOfRows As Integer) As String
        Dim sortColumnValue As String = Me.m_SortOnColumns
        If Not Me.SortAscending AndAlso Not sortColumnValue.ToLower().EndsWith(" desc") Then
            '' We're supposed to sort in descending order; append 'DESC' to the column names being sorted in ascending
            sortColumnValue = sortColumnValue.Replace(",", " desc,") + " desc"
        End If

        Dim jetJoblogCmd As New System.Text.StringBuilder("SELECT ")

        ' The filter sits inside the subquery, so RowNum counts only matching rows, 1-based in
        ' sort order; BETWEEN is inclusive. startRow 100 and numberOfRows 50 give RowNum 101 to
        ' 150.
        jetJoblogCmd.AppendFormat("{0} " + _
                "FROM (SELECT {0}, Row_Number() OVER(ORDER BY {4}) as RowNum " + _
                "FROM JobLog {1}) as JobLogInfo " + _
                "WHERE RowNum BETWEEN {2} AND {3}", _
                CommaSeparatedListOfColumnNames, _
                BuildQueryWhereForDetails(), _
                startRow + 1, _
                startRow + numberOfRows, _
                sortColumnValue)
        Return jetJoblogCmd.ToString()
    End Function
    ''' <summary>
    ''' Builds the SQL query that will be executed with it pertains 
    ''' to Microsoft Jet (Access) databases
    ''' </summary>
    ''' <param name="startrow">The 0-based row in the result set that is to be
    ''' the first row that will be returned from this query</param>
    ''' <param name="numberOfRows">The number of rows to be returned from this
    ''' query</param>
    ''' <returns>SQL query pertaining to Jet databases (Access 97 / 2000 / XP)
    ''' that will retrieve the specific values
    ''' desired based on the specified filters</returns>
    ''' <remarks></remarks>
    Private Function buildJetServerCmd(ByVal startrow As Integer, ByVal numberOfRows As Integer) As String
        Dim jetJoblogCmd As New System.Text.StringBuilder("SELECT ")

        ' Returns the whole filtered, sorted result; SupplyPageOfData skips to the page with the
        ' reader.
        jetJoblogCmd.AppendFormat("{0} " & _
                                  "FROM JobLog {1}  " & _
                                  "ORDER BY {2} {3}", _
                                  CommaSeparatedListOfColumnNames, _
                                  BuildQueryWhereForDetails(), _
                                  IIf(Expression:=SortAscending OrElse SortColumn.ToLower().EndsWith(" desc"), Truepart:=SortColumn, FalsePart:=SortColumn.Replace(",", " DESC,")), _
                                  IIf(Expression:=SortAscending OrElse SortColumn.ToLower().EndsWith(" desc"), Truepart:="", FalsePart:="DESC"))
        Return jetJoblogCmd.ToString()
    End Function


#Region " IDisposable Support "

    ' IDisposable overrides
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated calls do nothing; the reader is closed before its command
        ' and connection.
        If Not Me.disposedValue Then
            If disposing Then
                ' Free managed objects.
                If m_jetReader IsNot Nothing Then
                    m_jetReader.Close()
                End If
                If m_jetCommand IsNot Nothing Then
                    m_jetCommand.Dispose()
                End If
                If m_jetConnection IsNot Nothing Then
                    m_jetConnection.Close()
                    m_jetConnection.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' To detect redundant calls
    Private disposedValue As Boolean = False
#End Region

End Class
