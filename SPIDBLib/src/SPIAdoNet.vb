Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports SPICommonLib

''' <summary>
''' The connection to the configuration database: SQL Server through SqlClient, or a Jet file
''' through OleDb. It keeps the connection details (also in the DBInfo file), one open connection,
''' one transaction (nested Begin/Commit pairs count levels), and runs commands, fills tables and
''' reads and writes the SPI_Control table.
''' </summary>
Public Class SPIAdoNet
    Implements IDisposable

    Private ReadOnly cSPI As SPICommon
    Private m_JetPath As String = ""
    Private m_SQLServerName As String = ""
    Private m_SQLDBName As String = ""
    Private m_ConnString As String = ""
    Private m_SqlConn As SqlConnection
    Private m_OleConn As OleDbConnection
    Private m_SqlTrans As SqlTransaction
    Private m_OleTrans As OleDbTransaction
    Private m_TransLevel As Integer

    ''' <summary>Pooling of connections (SQL Server); the copy and create steps switch it off.</summary>
    Public Property ConnectionPooling As Boolean = True
    ''' <summary>Name of the file that remembers the last database (the scheduler uses its own).</summary>
    Public Property DBInfoFileName As String = "DBInfo.xml"

    Public Sub New(ByVal clsSPI As SPICommon)
        cSPI = clsSPI
    End Sub

#Region "Connection information"

    ''' <summary>
    ''' Sets the database to use. With no names at all, the database last written by
    ''' WriteConnectionInfo is used. A database name without a server means the local server.
    ''' </summary>
    Public Sub SaveConnectionInfo(Optional ByVal JetPath As String = "", Optional ByVal SQLServerName As String = "", Optional ByVal SQLDBName As String = "")
        DropConnection()
        m_ConnString = ""
        If Len(JetPath) = 0 AndAlso Len(SQLServerName) = 0 AndAlso Len(SQLDBName) = 0 Then
            Dim InfoFile As String = DBInfoFolder & DBInfoFileName
            If IO.File.Exists(InfoFile) Then
                Dim Info As XElement = XElement.Load(InfoFile)
                JetPath = CStr(Info.Descendants("JetPath").FirstOrDefault)
                SQLServerName = CStr(Info.Descendants("SQLServerName").FirstOrDefault)
                SQLDBName = CStr(Info.Descendants("SQLDBName").FirstOrDefault)
            End If
        End If
        m_JetPath = If(JetPath, "")
        m_SQLDBName = If(SQLDBName, "")
        m_SQLServerName = If(SQLServerName, "")
        If Len(m_SQLDBName) > 0 AndAlso Len(m_SQLServerName) = 0 Then m_SQLServerName = "(local)"
    End Sub

    ''' <summary>Writes the current database to Folder &amp; FileName (default DBInfoFolder &amp; DBInfoFileName).</summary>
    Public Sub WriteConnectionInfo(Optional ByVal Folder As String = "", Optional ByVal FileName As String = "")
        If Len(Folder) = 0 Then Folder = DBInfoFolder
        If Len(FileName) = 0 Then FileName = DBInfoFileName
        IO.Directory.CreateDirectory(Folder)
        ' One row of a table SPIAdoNet, as the desktop reads the scheduler's file (a DataTable's ReadXml).
        Dim Info As New DataTable("SPIAdoNet")
        For Each Name As String In {"JetPath", "SQLServerName", "SQLDBName"}
            Info.Columns.Add(Name, GetType(String))
        Next
        Info.Rows.Add(m_JetPath, m_SQLServerName, m_SQLDBName)
        Info.WriteXml(Folder & FileName)
    End Sub

    Public ReadOnly Property DBInfoFolder As String
        Get
            Return cSPI.SharedDataFolder & "\BravaDor\" & cSPI.ProductName & "\"
        End Get
    End Property

    Public Property JetPath As String
        Get
            Return m_JetPath
        End Get
        Set(ByVal value As String)
            DropConnection()
            m_JetPath = If(value, "")
        End Set
    End Property

    Public Property SQLServerName As String
        Get
            Return m_SQLServerName
        End Get
        Set(ByVal value As String)
            DropConnection()
            m_SQLServerName = If(value, "")
        End Set
    End Property

    Public Property SQLDBName As String
        Get
            Return m_SQLDBName
        End Get
        Set(ByVal value As String)
            DropConnection()
            m_SQLDBName = If(value, "")
        End Set
    End Property

    Public ReadOnly Property IsSqlServer As Boolean
        Get
            Return Len(m_SQLDBName) > 0
        End Get
    End Property

    Public ReadOnly Property IsJet As Boolean
        Get
            Return Not IsSqlServer AndAlso Len(m_JetPath) > 0
        End Get
    End Property

    ''' <summary>SQL Server 2005 (version 9) or later.</summary>
    Public ReadOnly Property IsSqlServer2005 As Boolean
        Get
            If Not IsSqlServer Then Return False
            If SQLDBConnection.State <> ConnectionState.Open Then Return True
            Return Val(SQLDBConnection.ServerVersion) >= 9
        End Get
    End Property

    ''' <summary>The Jet file, or the SQL Server instance.</summary>
    Public ReadOnly Property DatabasePath As String
        Get
            Return If(IsJet, m_JetPath, m_SQLServerName)
        End Get
    End Property

    ''' <summary>The SQL Server database name, or the Jet file name.</summary>
    Public ReadOnly Property DatabaseName As String
        Get
            Return If(IsSqlServer, m_SQLDBName, IO.Path.GetFileName(m_JetPath.Replace("\"c, "/"c)))
        End Get
    End Property

    ''' <summary>The folder holding the lock files of busy objects (control value LockFolder).</summary>
    Public ReadOnly Property LockPath As String
        Get
            Return CStr(ControlValueGet("LockFolder", ""))
        End Get
    End Property

    ''' <summary>
    ''' The connection string built from the connection details, unless one was set. Under Mono,
    ''' where Windows authentication is not available, SQL Server is reached with an SQL login named
    ''' after the logon user (every server is this machine there).
    ''' </summary>
    Public Property DBConnString As String
        Get
            If Len(m_ConnString) > 0 Then Return m_ConnString
            If IsSqlServer Then
                Dim Login As String = "Integrated Security=SSPI;"
                If Type.GetType("Mono.Runtime") IsNot Nothing Then Login = "User ID=" & Environment.UserName & ";"
                Return "Data Source=" & m_SQLServerName & ";Initial Catalog=" & m_SQLDBName & ";" & Login & _
                       "Pooling=" & ConnectionPooling.ToString & ";"
            End If
            Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_JetPath & ";"
        End Get
        Set(ByVal value As String)
            DropConnection()
            m_ConnString = If(value, "")
        End Set
    End Property

    Public ReadOnly Property SQLDBConnection As SqlConnection
        Get
            If m_SqlConn Is Nothing AndAlso IsSqlServer Then m_SqlConn = New SqlConnection(DBConnString)
            Return m_SqlConn
        End Get
    End Property

    Public ReadOnly Property OleDBConnection As OleDbConnection
        Get
            If m_OleConn Is Nothing AndAlso IsJet Then m_OleConn = New OleDbConnection(DBConnString)
            Return m_OleConn
        End Get
    End Property

    ''' <summary>
    ''' The longest text a column of the schema takes (its text columns are nvarchar(255) / Jet
    ''' Text(255), indexed or not).
    ''' </summary>
    Public ReadOnly Property MaxTextLengthNum(Optional ByVal AsIndex As Boolean = False) As Integer
        Get
            Return 255
        End Get
    End Property

#End Region

#Region "Open and close"

    ''' <summary>
    ''' Opens the connection if it is not open. Opened tells whether this call opened it (so the
    ''' caller closes it again). Returns 0, or the error number; with ThrowErrors the error is thrown.
    ''' </summary>
    Public Function OpenDatabase(Optional ByVal ConnString As String = "", Optional ByRef Opened As Boolean = False, _
                                 Optional ByVal ThrowErrors As Boolean = False) As Integer
        Opened = False
        Try
            If Len(ConnString) > 0 Then DBConnString = ConnString
            Dim Conn As IDbConnection
            If IsSqlServer Then
                Conn = SQLDBConnection
            ElseIf IsJet Then
                Conn = OleDBConnection
            Else
                Throw New InvalidOperationException("No database has been chosen.")
            End If
            If Conn.State = ConnectionState.Broken Then Conn.Close()
            If Conn.State = ConnectionState.Closed Then
                Conn.Open()
                Opened = True
            End If
            Return 0
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
            If ThrowErrors Then Throw
            Dim Number As Integer = 1010
            If TypeOf ex Is SqlException AndAlso CType(ex, SqlException).Number <> 0 Then Number = CType(ex, SqlException).Number
            Return Number
        End Try
    End Function

    ''' <summary>Closes the connection (an open transaction is rolled back); ClearPool also empties its pool.</summary>
    Public Sub CloseDB(Optional ByVal ClearPool As Boolean = False)
        EndTransaction(False)
        If m_SqlConn IsNot Nothing Then
            m_SqlConn.Close()
            If ClearPool Then SqlConnection.ClearPool(m_SqlConn)
        End If
        If m_OleConn IsNot Nothing Then
            m_OleConn.Close()
            If ClearPool Then OleDbConnection.ReleaseObjectPool()
        End If
    End Sub

    Private Sub DropConnection()
        CloseDB(False)
        If m_SqlConn IsNot Nothing Then m_SqlConn.Dispose() : m_SqlConn = Nothing
        If m_OleConn IsNot Nothing Then m_OleConn.Dispose() : m_OleConn = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DropConnection()
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "Transactions"

    Public ReadOnly Property TransactionActive As Boolean
        Get
            Return m_TransLevel > 0
        End Get
    End Property

    ''' <summary>Begins the transaction, or one more level of it when one is active.</summary>
    Public Sub BeginTransaction(Optional ByVal IsolationLevel As System.Transactions.IsolationLevel = System.Transactions.IsolationLevel.Unspecified, _
                                Optional ByVal Timeout As Integer = -1)
        If m_TransLevel = 0 Then
            OpenDatabase("", False, True)
            Dim Level As Data.IsolationLevel = Data.IsolationLevel.ReadCommitted
            If IsolationLevel <> System.Transactions.IsolationLevel.Unspecified Then
                Level = CType([Enum].Parse(GetType(Data.IsolationLevel), IsolationLevel.ToString), Data.IsolationLevel)
            End If
            If IsSqlServer Then
                m_SqlTrans = SQLDBConnection.BeginTransaction(Level)
            Else
                m_OleTrans = OleDBConnection.BeginTransaction(Level)
            End If
        End If
        m_TransLevel += 1
    End Sub

    ''' <summary>Ends one level (AllLevels: every level); the outermost level commits.</summary>
    Public Sub CommitTransaction(Optional ByVal AllLevels As Boolean = False)
        If m_TransLevel = 0 Then Exit Sub
        m_TransLevel = If(AllLevels, 0, m_TransLevel - 1)
        If m_TransLevel = 0 Then EndTransaction(True)
    End Sub

    ''' <summary>Rolls the whole transaction back, whatever level it is at.</summary>
    Public Sub RollbackTransaction(Optional ByVal AllLevels As Boolean = True)
        EndTransaction(False)
    End Sub

    Private Sub EndTransaction(ByVal Commit As Boolean)
        m_TransLevel = 0
        If m_SqlTrans IsNot Nothing Then
            If m_SqlTrans.Connection IsNot Nothing Then
                If Commit Then m_SqlTrans.Commit() Else m_SqlTrans.Rollback()
            End If
            m_SqlTrans.Dispose() : m_SqlTrans = Nothing
        End If
        If m_OleTrans IsNot Nothing Then
            If m_OleTrans.Connection IsNot Nothing Then
                If Commit Then m_OleTrans.Commit() Else m_OleTrans.Rollback()
            End If
            m_OleTrans.Dispose() : m_OleTrans = Nothing
        End If
    End Sub

    ''' <summary>Puts a command of an adapter on this connection and its current transaction.</summary>
    Public Sub AttachCommand(ByVal Cmd As IDbCommand)
        If Cmd Is Nothing Then Exit Sub
        If TypeOf Cmd Is SqlCommand Then
            Cmd.Connection = SQLDBConnection
            Cmd.Transaction = m_SqlTrans
        Else
            Cmd.Connection = OleDBConnection
            Cmd.Transaction = m_OleTrans
        End If
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' A command for the open database. Values are passed as parameters with the given names
    ''' (@Name in the text); on Jet the text is turned into positional ? markers.
    ''' </summary>
    Private Function NewCommand(ByVal SQL As String, ByVal CmdType As CommandType, ByVal Timeout As Integer, _
                                ByVal ParamValues() As Object, ByVal ParamNames() As String) As IDbCommand
        OpenDatabase("", False, True)
        Dim SqlCmd As New SqlCommand(SQL) With {.CommandType = CmdType}
        If Timeout >= 0 Then SqlCmd.CommandTimeout = Timeout
        If ParamNames IsNot Nothing Then
            For i As Integer = 0 To UBound(ParamNames)
                SqlCmd.Parameters.AddWithValue(ParamNames(i), If(ParamValues(i), DBNull.Value))
            Next
        End If
        If IsSqlServer Then
            AttachCommand(SqlCmd)
            Return SqlCmd
        End If
        Dim OleCmd As OleDbCommand = Nothing
        OleCmdFromSQLCmd(OleCmd, SqlCmd)
        OleCmd.CommandType = CmdType
        AttachCommand(OleCmd)
        Return OleCmd
    End Function

    ''' <summary>
    ''' Runs a statement and returns the rows it changed. The first value of a result, if the
    ''' statement gives one, is handed back in Result.
    ''' </summary>
    Public Function ExecuteCmd(ByVal SQL As String, Optional ByVal CmdType As CommandType = CommandType.Text, _
                               Optional ByVal Timeout As Integer = 600, Optional ByVal ParamValues() As Object = Nothing, _
                               Optional ByVal ParamNames() As String = Nothing, Optional ByRef Result As Object = Nothing, _
                               Optional ByVal Scalar As Boolean = False) As Integer
        Using Cmd As IDbCommand = NewCommand(SQL, CmdType, Timeout, ParamValues, ParamNames)
            Return RunCommand(Cmd, Result)
        End Using
    End Function

    Private Function RunCommand(ByVal Cmd As IDbCommand, ByRef Result As Object) As Integer
        Using Reader As IDataReader = Cmd.ExecuteReader()
            Do
                If Reader.FieldCount > 0 AndAlso Reader.Read() Then
                    Result = Reader.GetValue(0)
                    Exit Do
                End If
            Loop While Reader.NextResult()
            Reader.Close()
            Return Reader.RecordsAffected
        End Using
    End Function

    ''' <summary>
    ''' Runs a statement with parameters, keeping the command prepared in SqlCmd/OleCmd for the
    ''' next call; the first value of its result goes to Result.
    ''' </summary>
    Public Function ExecutePreparedCmd(ByVal SQL As String, ByRef SqlCmd As SqlCommand, ByRef OleCmd As OleDbCommand, _
                                       ByVal Timeout As Integer, ByVal ParamValues() As Object, ByVal ParamNames() As String, _
                                       ByRef Result As Object) As Integer
        Dim Cmd As IDbCommand = If(IsSqlServer, CType(SqlCmd, IDbCommand), OleCmd)
        If Cmd Is Nothing Then
            Cmd = NewCommand(SQL, CommandType.Text, Timeout, ParamValues, ParamNames)
            If IsSqlServer Then SqlCmd = CType(Cmd, SqlCommand) Else OleCmd = CType(Cmd, OleDbCommand)
        Else
            AttachCommand(Cmd)
            OpenDatabase("", False, True)
            For i As Integer = 0 To UBound(ParamValues)
                CType(Cmd.Parameters(i), IDataParameter).Value = If(ParamValues(i), DBNull.Value)
            Next
        End If
        Return RunCommand(Cmd, Result)
    End Function

    ''' <summary>
    ''' Fills Target (or ResultTable, made when Nothing) with the rows of a query. Rows with the
    ''' key of a row already in the table replace it.
    ''' </summary>
    Public Function FillDataTable(ByVal SQL As String, Optional ByRef ResultTable As DataTable = Nothing, _
                                  Optional ByVal CmdType As CommandType = CommandType.Text, Optional ByVal Timeout As Integer = 600, _
                                  Optional ByVal ParamValues() As Object = Nothing, Optional ByVal ParamNames() As String = Nothing, _
                                  Optional ByVal Append As Boolean = False, Optional ByVal Target As DataTable = Nothing, _
                                  Optional ByVal StartRecord As Integer = 0, Optional ByVal Reserved1 As Object = Nothing, _
                                  Optional ByVal Reserved2 As Object = Nothing, Optional ByVal Reserved3 As Boolean = False) As Integer
        If Target Is Nothing Then
            If ResultTable Is Nothing Then ResultTable = New DataTable
            Target = ResultTable
        End If
        Using Cmd As IDbCommand = NewCommand(SQL, CmdType, Timeout, ParamValues, ParamNames)
            Using Adapter As DbDataAdapterWrapper = New DbDataAdapterWrapper(Cmd)
                Return Adapter.Adapter.Fill(Target)
            End Using
        End Using
    End Function

    ''' <summary>An adapter of the right provider around a select command.</summary>
    Private NotInheritable Class DbDataAdapterWrapper
        Implements IDisposable
        Public ReadOnly Adapter As Common.DbDataAdapter
        Public Sub New(ByVal Cmd As IDbCommand)
            If TypeOf Cmd Is SqlCommand Then Adapter = New SqlDataAdapter(CType(Cmd, SqlCommand)) Else Adapter = New OleDbDataAdapter(CType(Cmd, OleDbCommand))
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Adapter.Dispose()
        End Sub
    End Class

    ''' <summary>A copy of a design-time command, on this connection.</summary>
    Public Function CloneSQLCommand(ByVal Cmd As SqlCommand) As SqlCommand
        If Cmd Is Nothing Then Return Nothing
        Dim Copy As SqlCommand = Cmd.Clone()
        Copy.Connection = SQLDBConnection
        Return Copy
    End Function

    ''' <summary>
    ''' The OleDb twin of an SQL Server command: each @name in the text becomes a ? marker, and its
    ''' parameter is copied in the order the markers stand.
    ''' </summary>
    Public Sub OleCmdFromSQLCmd(ByRef OleCmd As OleDbCommand, ByVal SqlCmd As SqlCommand)
        If SqlCmd Is Nothing Then OleCmd = Nothing : Exit Sub
        OleCmd = New OleDbCommand(Regex.Replace(SqlCmd.CommandText, "@\w+", "?"), OleDBConnection)
        OleCmd.CommandType = SqlCmd.CommandType
        OleCmd.CommandTimeout = SqlCmd.CommandTimeout
        For Each Marker As Match In Regex.Matches(SqlCmd.CommandText, "@\w+")
            If Not SqlCmd.Parameters.Contains(Marker.Value) Then Continue For
            Dim P As SqlParameter = SqlCmd.Parameters(Marker.Value)
            Dim OleP As New OleDbParameter(P.ParameterName, OleDbTypeOf(P.SqlDbType), P.Size, P.SourceColumn)
            OleP.SourceVersion = P.SourceVersion
            OleP.SourceColumnNullMapping = P.SourceColumnNullMapping
            OleP.Direction = P.Direction
            OleP.Value = P.Value
            OleCmd.Parameters.Add(OleP)
        Next
    End Sub

    Private Shared Function OleDbTypeOf(ByVal T As SqlDbType) As OleDbType
        Select Case T
            Case SqlDbType.Int : Return OleDbType.Integer
            Case SqlDbType.SmallInt : Return OleDbType.SmallInt
            Case SqlDbType.TinyInt : Return OleDbType.UnsignedTinyInt
            Case SqlDbType.BigInt : Return OleDbType.BigInt
            Case SqlDbType.Bit : Return OleDbType.Boolean
            Case SqlDbType.Float : Return OleDbType.Double
            Case SqlDbType.Real : Return OleDbType.Single
            Case SqlDbType.Money, SqlDbType.SmallMoney : Return OleDbType.Currency
            Case SqlDbType.Decimal : Return OleDbType.Decimal
            Case SqlDbType.DateTime, SqlDbType.SmallDateTime : Return OleDbType.Date
            Case SqlDbType.UniqueIdentifier : Return OleDbType.Guid
            Case SqlDbType.NText, SqlDbType.Text : Return OleDbType.LongVarWChar
            Case SqlDbType.VarBinary, SqlDbType.Image : Return OleDbType.LongVarBinary
            Case Else : Return OleDbType.VarWChar
        End Select
    End Function

    ''' <summary>A date as a literal of the open database's SQL.</summary>
    Public Function SQLDateTime(ByVal Value As Date, Optional ByVal DateOnly As Boolean = False) As String
        If IsJet Then Return "#" & Value.ToString(If(DateOnly, "MM\/dd\/yyyy", "MM\/dd\/yyyy HH:mm:ss"), Globalization.CultureInfo.InvariantCulture) & "#"
        Return "'" & Value.ToString(If(DateOnly, "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss"), Globalization.CultureInfo.InvariantCulture) & "'"
    End Function

#End Region

#Region "Data adapters"

    ''' <summary>
    ''' Builds the adapter of the open provider for a table from its columns and primary key:
    ''' select (or SelectText), and with Updatable the insert, update and delete commands, each
    ''' matching rows on the original key values.
    ''' </summary>
    Public Sub DataAdapterInit(ByVal Table As DataTable, Optional ByVal Updatable As Boolean = True, _
                               Optional ByRef SqlDA As SqlDataAdapter = Nothing, Optional ByRef OleDA As OleDbDataAdapter = Nothing, _
                               Optional ByVal SelectText As String = "")
        Dim Cols As New List(Of DataColumn)
        For Each Col As DataColumn In Table.Columns
            If Len(Col.Expression) = 0 Then Cols.Add(Col)
        Next
        Dim Names As String = String.Join(", ", Cols.Select(Function(c) "[" & c.ColumnName & "]"))
        If Len(SelectText) = 0 Then SelectText = "SELECT " & Names & " FROM [" & Table.TableName & "]"
        SqlDA = New SqlDataAdapter
        SqlDA.SelectCommand = New SqlCommand(SelectText, SQLDBConnection)
        If Updatable Then
            Dim KeyWhere As String = " WHERE " & String.Join(" AND ", Table.PrimaryKey.Select(Function(c) "([" & c.ColumnName & "] = @Original_" & c.ColumnName & ")"))
            SqlDA.InsertCommand = New SqlCommand("INSERT INTO [" & Table.TableName & "] (" & Names & ") VALUES (" & _
                                                 String.Join(", ", Cols.Select(Function(c) "@" & c.ColumnName)) & ")", SQLDBConnection)
            For Each Col As DataColumn In Cols
                SqlDA.InsertCommand.Parameters.Add(NewParameter(Col, DataRowVersion.Current))
            Next
            ' A table without a key (a log) only takes new rows.
            If Table.PrimaryKey.Length > 0 Then
                SqlDA.UpdateCommand = New SqlCommand("UPDATE [" & Table.TableName & "] SET " & _
                                                     String.Join(", ", Cols.Select(Function(c) "[" & c.ColumnName & "] = @" & c.ColumnName)) & KeyWhere, SQLDBConnection)
                SqlDA.DeleteCommand = New SqlCommand("DELETE FROM [" & Table.TableName & "]" & KeyWhere, SQLDBConnection)
                For Each Col As DataColumn In Cols
                    SqlDA.UpdateCommand.Parameters.Add(NewParameter(Col, DataRowVersion.Current))
                Next
                For Each Col As DataColumn In Table.PrimaryKey
                    SqlDA.UpdateCommand.Parameters.Add(NewParameter(Col, DataRowVersion.Original))
                    SqlDA.DeleteCommand.Parameters.Add(NewParameter(Col, DataRowVersion.Original))
                Next
            End If
        End If
        If IsSqlServer Then
            OleDA = Nothing
        Else
            OleDA = New OleDbDataAdapter
            OleCmdFromSQLCmd(OleDA.SelectCommand, SqlDA.SelectCommand)
            OleCmdFromSQLCmd(OleDA.InsertCommand, SqlDA.InsertCommand)
            OleCmdFromSQLCmd(OleDA.UpdateCommand, SqlDA.UpdateCommand)
            OleCmdFromSQLCmd(OleDA.DeleteCommand, SqlDA.DeleteCommand)
            SqlDA.Dispose()
            SqlDA = Nothing
        End If
    End Sub

    Private Shared Function NewParameter(ByVal Col As DataColumn, ByVal Version As DataRowVersion) As SqlParameter
        Dim T As SqlDbType = SqlDbType.NVarChar
        Dim Size As Integer = 0
        Select Case Type.GetTypeCode(Col.DataType)
            Case TypeCode.Int32 : T = SqlDbType.Int
            Case TypeCode.Int16 : T = SqlDbType.SmallInt
            Case TypeCode.Byte : T = SqlDbType.TinyInt
            Case TypeCode.Int64 : T = SqlDbType.BigInt
            Case TypeCode.Boolean : T = SqlDbType.Bit
            Case TypeCode.Double : T = SqlDbType.Float
            Case TypeCode.Single : T = SqlDbType.Real
            Case TypeCode.Decimal : T = SqlDbType.Money
            Case TypeCode.DateTime : T = SqlDbType.DateTime
            Case TypeCode.String
                If Col.MaxLength > 4000 Then T = SqlDbType.NText Else Size = Math.Max(Col.MaxLength, 0)
            Case Else
                If Col.DataType Is GetType(Guid) Then T = SqlDbType.UniqueIdentifier
        End Select
        Dim Name As String = If(Version = DataRowVersion.Original, "@Original_", "@") & Col.ColumnName
        Return New SqlParameter(Name, T, Size, ParameterDirection.Input, True, 0, 0, Col.ColumnName, Version, Nothing)
    End Function

    ''' <summary>Fills a table through the given adapters (the one of the open provider).</summary>
    Public Function DataAdapterFill(ByVal Table As DataTable, Optional ByVal DataSet As DataSet = Nothing, _
                                    Optional ByVal SqlDA As SqlDataAdapter = Nothing, Optional ByVal OleDA As OleDbDataAdapter = Nothing) As Integer
        OpenDatabase("", False, True)
        If IsSqlServer Then
            AttachCommand(SqlDA.SelectCommand)
            Return SqlDA.Fill(Table)
        End If
        AttachCommand(OleDA.SelectCommand)
        Return OleDA.Fill(Table)
    End Function

    ''' <summary>Writes the changed rows of a table through the given adapters; returns the rows written.</summary>
    Public Function DataAdapterUpdate(ByVal Table As DataTable, Optional ByVal SqlDA As SqlDataAdapter = Nothing, _
                                      Optional ByVal OleDA As OleDbDataAdapter = Nothing) As Integer
        OpenDatabase("", False, True)
        Dim Adapter As Common.DbDataAdapter = If(IsSqlServer, CType(SqlDA, Common.DbDataAdapter), OleDA)
        Dim Cmds() As IDbCommand = If(IsSqlServer, _
            New IDbCommand() {SqlDA.SelectCommand, SqlDA.InsertCommand, SqlDA.UpdateCommand, SqlDA.DeleteCommand}, _
            New IDbCommand() {OleDA.SelectCommand, OleDA.InsertCommand, OleDA.UpdateCommand, OleDA.DeleteCommand})
        For Each Cmd As IDbCommand In Cmds
            AttachCommand(Cmd)
        Next
        Return Adapter.Update(Table)
    End Function

    ''' <summary>
    ''' A modified row whose values equal its original ones, apart from the LastAlter stamps, is
    ''' set back to unchanged, so saving it writes nothing.
    ''' </summary>
    Public Shared Sub VerifyRowChanged(ByVal clsSPI As SPICommon, ByVal Table As DataTable, ByVal Row As DataRow)
        If Row Is Nothing OrElse Row.RowState <> DataRowState.Modified Then Exit Sub
        For Each Col As DataColumn In Table.Columns
            If Col.ColumnName = "LastAlterDate" OrElse Col.ColumnName = "LastAlterUser" Then Continue For
            If Not Row(Col, DataRowVersion.Original).Equals(Row(Col, DataRowVersion.Current)) Then Exit Sub
        Next
        Row.RejectChanges()
    End Sub

#End Region

#Region "Control values"

    Private Shared Function ControlColumn(ByVal Value As Object) As String
        Select Case Type.GetTypeCode(If(Value Is Nothing, GetType(String), Value.GetType))
            Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Byte, TypeCode.Boolean : Return "IntegerValue"
            Case TypeCode.Double, TypeCode.Single : Return "FloatValue"
            Case TypeCode.Decimal : Return "CurrencyValue"
            Case TypeCode.DateTime : Return "DateValue"
            Case Else : Return "StringValue"
        End Select
    End Function

    ''' <summary>
    ''' A value of the SPI_Control table, from the column that fits the default's type; the default
    ''' when the item or its value is missing. Without a default: the text, else the integer.
    ''' </summary>
    Public Function ControlValueGet(ByVal ItemName As String, Optional ByVal DefaultValue As Object = Nothing) As Object
        Dim Tbl As DataTable = Nothing
        FillDataTable("SELECT IntegerValue, CurrencyValue, DateValue, FloatValue, StringValue FROM SPI_Control WHERE ItemName = @ItemName", _
                      Tbl, , , New Object() {ItemName}, New String() {"@ItemName"})
        If Tbl.Rows.Count = 0 Then Return DefaultValue
        Dim Row As DataRow = Tbl.Rows(0)
        If DefaultValue Is Nothing Then
            If Not IsDBNull(Row("StringValue")) AndAlso Len(CStr(Row("StringValue"))) > 0 Then Return Row("StringValue")
            Return If(IsDBNull(Row("IntegerValue")), Nothing, Row("IntegerValue"))
        End If
        Dim Value As Object = Row(ControlColumn(DefaultValue))
        If IsDBNull(Value) Then Return DefaultValue
        Return Value
    End Function

    ''' <summary>
    ''' Stores a value in the SPI_Control column that fits its type, adding the item when missing.
    ''' MinValue is the lower bound the callers pass as their type's minimum. Returns False (with
    ''' the error attached) when the write fails.
    ''' </summary>
    Public Function ControlValueSet(ByVal ItemName As String, ByVal Value As Object, Optional ByVal MinValue As Object = Nothing, _
                                    Optional ByVal ItemDescription As String = "") As Boolean
        Try
            Dim Col As String = ControlColumn(Value)
            Dim Values() As Object = {ItemName, Value, cSPI.SPI_GetLogonId, Date.UtcNow, ItemDescription}
            Dim Names() As String = {"@ItemName", "@Value", "@LastUser", "@LastAltered", "@ItemDescription"}
            If ExecuteCmd("UPDATE SPI_Control SET " & Col & " = @Value, LastUser = @LastUser, LastAltered = @LastAltered WHERE ItemName = @ItemName", _
                          , , Values, Names) = 0 Then
                ExecuteCmd("INSERT INTO SPI_Control (ItemName, ItemDescription, " & If(Col = "IntegerValue", "", "IntegerValue, ") & Col & _
                           ", LastUser, LastAltered) VALUES (@ItemName, @ItemDescription, " & If(Col = "IntegerValue", "", "0, ") & _
                           "@Value, @LastUser, @LastAltered)", , , Values, Names)
            End If
            Return True
        Catch ex As Exception
            cSPI.SPI_ErrAttach(0, "", True, False, -1, False, 0, 0, ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds Increment to the integer control value (a missing item starts at 0) in one transaction
    ''' and returns the new value. The further arguments are taken for the callers' call shape.
    ''' </summary>
    Public Function ControlNumIncrement(ByVal ItemName As String, Optional ByVal Increment As Integer = 1, _
                                        Optional ByVal Reserved1 As Boolean = False, Optional ByVal Reserved2 As Integer = 0, _
                                        Optional ByVal Reserved3 As Integer = 0) As Integer
        Dim Values() As Object = {ItemName, Increment, cSPI.SPI_GetLogonId, Date.UtcNow}
        Dim Names() As String = {"@ItemName", "@Increment", "@LastUser", "@LastAltered"}
        Dim Result As Object = Nothing
        BeginTransaction()
        Try
            If ExecuteCmd("UPDATE SPI_Control SET IntegerValue = IntegerValue + @Increment, LastUser = @LastUser, LastAltered = @LastAltered WHERE ItemName = @ItemName", _
                          , , Values, Names) = 0 Then
                ExecuteCmd("INSERT INTO SPI_Control (ItemName, IntegerValue, LastUser, LastAltered) VALUES (@ItemName, @Increment, @LastUser, @LastAltered)", _
                           , , Values, Names)
            End If
            ExecuteCmd("SELECT IntegerValue FROM SPI_Control WHERE ItemName = @ItemName", , , Values, Names, Result)
            CommitTransaction()
        Catch
            RollbackTransaction()
            Throw
        End Try
        Return CInt(Result)
    End Function

#End Region

End Class
