Imports System.Reflection

''' <summary>
''' The configuration database in memory: one typed table per database table (SyncDBAccess fills
''' and writes them), each with typed rows, its primary key, New/Add/FindBy functions, and the
''' OEMInfo table read from OEM.xml. String columns carry the length of their database column.
''' </summary>
Public Class DBTables
    Inherits DataSet

    ''' <summary>Kinds of Schedules rows (ScheduleType): monitors keep a queue.</summary>
    Public Enum RecordType As Byte
        ''' <summary>
        ''' Its value is the same as ScheduleType's Byte column type, so CType(row.ScheduleType,
        ''' RecordType) and CType(RecordType.Schedule, Byte) convert without widening or narrowing.
        ''' A Schedules row whose ScheduleType holds 0 is of this kind.
        ''' </summary>
        Schedule = 0
        ''' <summary>
        ''' ScheduleType 1 selects this member. Any other byte in the column still converts to
        ''' RecordType without error, but it then equals neither member, so a Select Case over
        ''' RecordType needs a Case Else for it.
        ''' </summary>
        Queue = 1
    End Enum

    ''' <summary>Root numbers (Queue.RootIdx); the first root is the source.</summary>
    Public Enum SourceIdx As Short
        ''' <summary>
        ''' The Short type matches Queue.RootIdx and the Short RootNumber columns of RootPaths,
        ''' RelationRulePaths and FileHistory, so the value needs no conversion to be compared with
        ''' them. The numbering starts at 1, not 0.
        ''' </summary>
        SourceIdx1 = 1
    End Enum

    ''' <summary>
    ''' Each table property is a read-only auto property that is assigned once, in the constructor.
    ''' The same object is also held in Tables under its TableName, so Tables("SPI_Control") and
    ''' this property return one instance, and changes made through either are seen by both.
    ''' </summary>
    Public ReadOnly Property SPI_Control As SPI_ControlDataTable
    ''' <summary>
    ''' ServerId in this table is repeated in RootPaths.ServerId. No DataRelation joins the two
    ''' tables, so the data set does not check that a root points at an existing server.
    ''' </summary>
    Public ReadOnly Property Servers As ServersDataTable
    Public ReadOnly Property DesktopFolders As DesktopFoldersDataTable
    Public ReadOnly Property Security As SecurityDataTable
    ''' <summary>
    ''' RelationRoots holds the RelationId that most of the other tables repeat. Of all of them,
    ''' only FileActions and FileHistory are joined, and they are joined to each other, not to this
    ''' table.
    ''' </summary>
    Public ReadOnly Property RelationRoots As RelationRootsDataTable
    Public ReadOnly Property RelationAgents As RelationAgentsDataTable
    Public ReadOnly Property RootPaths As RootPathsDataTable
    Public ReadOnly Property Schedules As SchedulesDataTable
    Public ReadOnly Property JobDefinitions As JobDefinitionsDataTable
    Public ReadOnly Property MonitorIntervals As MonitorIntervalsDataTable
    Public ReadOnly Property RelationRules As RelationRulesDataTable
    Public ReadOnly Property RelationRulePaths As RelationRulePathsDataTable
    Public ReadOnly Property PriorityDefinitions As PriorityDefinitionsDataTable
    Public ReadOnly Property ArchiveRules As ArchiveRulesDataTable
    Public ReadOnly Property AlertData As AlertDataDataTable
    Public ReadOnly Property SmtpProfiles As SmtpProfilesDataTable
    Public ReadOnly Property FtpProfiles As FtpProfilesDataTable
    Public ReadOnly Property Licenses As LicensesDataTable
    Public ReadOnly Property AgentLogons As AgentLogonsDataTable
    ''' <summary>
    ''' Inside DBTables the unqualified name Queue refers to this property. The enum member must be
    ''' written as RecordType.Queue.
    ''' </summary>
    Public ReadOnly Property Queue As QueueDataTable
    ''' <summary>
    ''' JobLog and JobStatistics are the only typed tables built without SetKey. They accept
    ''' duplicate rows, and they have no FindBy function.
    ''' </summary>
    Public ReadOnly Property JobLog As JobLogDataTable
    Public ReadOnly Property JobStatistics As JobStatisticsDataTable
    Public ReadOnly Property Nodes As NodesDataTable
    ''' <summary>
    ''' FileActions is the parent side of the one DataRelation that the constructor adds, and
    ''' FileHistory is the child side.
    ''' </summary>
    Public ReadOnly Property FileActions As FileActionsDataTable
    Public ReadOnly Property FileHistory As FileHistoryDataTable
    ''' <summary>
    ''' A plain DataTable rather than a DBTable, so its rows are untyped DataRow objects, read by
    ''' column name and holding DBNull where nothing was set. It has no primary key, so Rows.Find
    ''' cannot be used on it.
    ''' </summary>
    Public ReadOnly Property OEMInfo As DataTable

    ''' <summary>
    ''' The order of the AddTable calls fixes the order of Tables, so any loop over Tables, such as
    ''' one that builds each CREATE TABLE through CreateTableDDL, visits them in this order. The
    ''' relation at the end can only be added once both FileActions and FileHistory are in the set.
    ''' </summary>
    Public Sub New()
        ' DataSetName is the root element name when the set is written to or read from XML with
        ' the DataSet XML methods.
        DataSetName = "DBTables"
        ' AddTable returns its argument typed as the concrete table class. One line therefore both
        ' registers the table in Tables and assigns the typed read-only property, and VB allows
        ' that assignment only inside the constructor.
        SPI_Control = AddTable(New SPI_ControlDataTable)
        Servers = AddTable(New ServersDataTable)
        DesktopFolders = AddTable(New DesktopFoldersDataTable)
        Security = AddTable(New SecurityDataTable)
        RelationRoots = AddTable(New RelationRootsDataTable)
        RelationAgents = AddTable(New RelationAgentsDataTable)
        RootPaths = AddTable(New RootPathsDataTable)
        Schedules = AddTable(New SchedulesDataTable)
        JobDefinitions = AddTable(New JobDefinitionsDataTable)
        MonitorIntervals = AddTable(New MonitorIntervalsDataTable)
        RelationRules = AddTable(New RelationRulesDataTable)
        RelationRulePaths = AddTable(New RelationRulePathsDataTable)
        PriorityDefinitions = AddTable(New PriorityDefinitionsDataTable)
        ArchiveRules = AddTable(New ArchiveRulesDataTable)
        AlertData = AddTable(New AlertDataDataTable)
        SmtpProfiles = AddTable(New SmtpProfilesDataTable)
        FtpProfiles = AddTable(New FtpProfilesDataTable)
        Licenses = AddTable(New LicensesDataTable)
        AgentLogons = AddTable(New AgentLogonsDataTable)
        ' Queue is added like every other table, so Tables("Queue") and this property are the same
        ' object.
        Queue = AddTable(New QueueDataTable)
        JobLog = AddTable(New JobLogDataTable)
        JobStatistics = AddTable(New JobStatisticsDataTable)
        Nodes = AddTable(New NodesDataTable)
        FileActions = AddTable(New FileActionsDataTable)
        ' FileHistory has to be in the set before the relation below names its columns. Columns
        ' taken from a table outside the set would make Relations.Add fail.
        FileHistory = AddTable(New FileHistoryDataTable)
        ' Tables.Add(name) creates and returns an untyped DataTable. The table gets no Col calls,
        ' so its text columns keep MaxLength -1 (no length check) and DefaultValue DBNull.
        OEMInfo = Tables.Add("OEMInfo")
        ' The order of the names is the ItemArray order of an OEMInfo row: index 0 is SplashFile
        ' and index 4 is Website. Columns.Add throws a DuplicateNameException if a name repeats,
        ' so each name must stay unique.
        For Each Name As String In {"SplashFile", "SupportEMail", "SalesEMail", "ContactPhone", "Website"}
            OEMInfo.Columns.Add(Name, GetType(String))
        Next
        ' Pairs the FileActions columns (RelationId, FileId) with the same two FileHistory
        ' columns. Passing False for createConstraints adds neither a UniqueConstraint nor a
        ' ForeignKeyConstraint, so a FileHistory row may be added with no matching parent, and
        ' deleting a FileActions row removes no history rows. FileActionsRow.GetFileHistoryRows
        ' passes this relation's name to GetChildRows, so the two strings must match.
        Relations.Add(New DataRelation("FileActionsFileHistory", New DataColumn() {FileActions.Columns("RelationId"), FileActions.Columns("FileId")}, _
                                       New DataColumn() {FileHistory.Columns("RelationId"), FileHistory.Columns("FileId")}, False))
    End Sub

    ''' <summary>
    ''' CREATE TABLE for one of these tables (InitializeNewDB), in SQL Server or Jet types: the
    ''' type of each column follows its data type, text its length (ntext / Memo beyond 4000).
    ''' </summary>
    Public Shared Function CreateTableDDL(ByVal Table As DataTable, ByVal Jet As Boolean) As String
        ' Collects one definition per column, plus at most one constraint entry. The entries are
        ' joined with a comma and a space at the end, so the statement comes out as a single line
        ' with no line breaks.
        Dim Lines As New List(Of String)
        ' Columns are visited in the order Col added them. That order becomes the column order of
        ' the database table built from the statement.
        For Each Col As DataColumn In Table.Columns
            Dim ColType As String
            ' Type.GetTypeCode reduces the column's .NET type to a TypeCode. Every type that Col
            ' uses in these tables has its own Case here except String, which falls through to
            ' Case Else.
            Select Case Type.GetTypeCode(Col.DataType)
                ' Integer columns such as Servers.ServerId and Schedules.Flags become int on SQL
                ' Server and LONG on Jet.
                Case TypeCode.Int32 : ColType = If(Jet, "LONG", "int")
                ' Short columns such as RootNumber, NetType, RetryCount and the four agent version
                ' parts of Servers become smallint or SHORT.
                Case TypeCode.Int16 : ColType = If(Jet, "SHORT", "smallint")
                ' Byte columns such as Schedules.ScheduleType, RelationRulePaths.Action and
                ' FileActions.Method become tinyint or BYTE, which hold 0 to 255 like the .NET
                ' Byte.
                Case TypeCode.Byte : ColType = If(Jet, "BYTE", "tinyint")
                ' Boolean maps to bit on both engines, so this case needs no Jet test.
                Case TypeCode.Boolean : ColType = "bit"
                ' Double columns become float or DOUBLE. They include time and interval values
                ' stored as numbers, such as Schedules.RunTime, MonitorIntervals.StartTime and
                ' ArchiveRules.IntervalEnd.
                Case TypeCode.Double : ColType = If(Jet, "DOUBLE", "float")
                ' Single maps to real on both engines. In these tables only
                ' JobStatistics.DeltaEfficiency is Single.
                Case TypeCode.Single : ColType = "real"
                ' Decimal columns become money or CURRENCY. This includes FileHistory's AlterDate,
                ' OrigDate and CreateDate, which are typed Decimal rather than Date, as well as
                ' the byte counts of JobStatistics.
                Case TypeCode.Decimal : ColType = If(Jet, "CURRENCY", "money")
                ' Date columns map to datetime on both engines, for example LastAlterDate in each
                ' stamped table and AgentLogons.Logon.
                Case TypeCode.DateTime : ColType = "datetime"
                ' In these tables only String reaches Case Else, so the choice below depends only
                ' on the column's MaxLength.
                Case Else
                    ' The limit 4000 splits text columns into two groups. Lengths up to and
                    ' including 4000 give a sized column. Longer lengths, such as the 1073741823
                    ' given to RelationDesc, SubDir, JobLog.EventDesc or Licenses.License, give an
                    ' unsized long-text column.
                    If Col.MaxLength > 4000 Then
                        ' ntext on SQL Server and MEMO on Jet carry no length, so the MaxLength
                        ' check on these columns exists only in the DataColumn, not in the
                        ' database.
                        ColType = If(Jet, "MEMO", "ntext")
                    Else
                        ' For example, Schedules.ScheduleName with length 254 gives nvarchar(254)
                        ' on SQL Server and TEXT(254) on Jet, and Schedules.Status with length 1
                        ' gives nvarchar(1). A length of exactly 4000 still takes this branch.
                        ColType = If(Jet, "TEXT(", "nvarchar(") & Col.MaxLength & ")"
                    End If
            End Select
            ' Array.IndexOf compares DataColumn references, so whether the column is in the key
            ' decides the clause, whatever its position in the key. The key test comes first, so a
            ' key column that also had a default would still get only NOT NULL.
            If Array.IndexOf(Table.PrimaryKey, Col) >= 0 Then
                ' Once PrimaryKey is set, DataTable itself refuses DBNull in key columns, so the
                ' database column and the in-memory column keep the same rule.
                ColType &= " NOT NULL"
            ElseIf Not IsDBNull(Col.DefaultValue) Then
                ' The literal 0 is written whatever DefaultValue holds. For example,
                ' Servers.AgentVerMajor gives "[AgentVerMajor] smallint NOT NULL DEFAULT 0" on SQL
                ' Server and "[AgentVerMajor] SHORT NOT NULL DEFAULT 0" on Jet.
                ColType &= " NOT NULL DEFAULT 0"
            End If
            ' The column name is wrapped in square brackets, so any name is read as an identifier,
            ' whatever the word. A name containing a bracket would need different quoting.
            Lines.Add("[" & Col.ColumnName & "] " & ColType)
        Next
        ' JobLog and JobStatistics have an empty PrimaryKey array, so their statements end after
        ' the last column, with no constraint.
        If Table.PrimaryKey.Length > 0 Then
            ' Key columns are listed in SetKey order, not column order. For example, Security
            ' gives PRIMARY KEY ([DesktopFolderId], [RelationId], [ScheduleId], [SecurityId]) even
            ' though ScheduleId is added before RelationId. The constraint is named PK_ plus the
            ' table name, such as [PK_Security], so the names are unique within one database.
            Lines.Add("CONSTRAINT [PK_" & Table.TableName & "] PRIMARY KEY (" & _
                      String.Join(", ", Table.PrimaryKey.Select(Function(c) "[" & c.ColumnName & "]")) & ")")
        End If
        ' Traced for AlertData on SQL Server, the result is: CREATE TABLE [AlertData] ([AlertName]
        ' nvarchar(254) NOT NULL, [AlertAddress] nvarchar(254), [AlertProfile] nvarchar(254),
        ' [Flags] int, [LastAlterDate] datetime, [LastAlterUser] nvarchar(255), CONSTRAINT
        ' [PK_AlertData] PRIMARY KEY ([AlertName])). With Jet = True the text columns become
        ' TEXT(254) and TEXT(255) and Flags becomes LONG.
        Return "CREATE TABLE [" & Table.TableName & "] (" & String.Join(", ", Lines) & ")"
    End Function

    ''' <summary>
    ''' Generic so that the caller gets back the concrete table type instead of DataTable.
    ''' Tables.Add throws a DuplicateNameException when a table with the same name is already in the
    ''' set, so each name passed to a DBTable constructor must be unique.
    ''' </summary>
    Private Function AddTable(Of T As DataTable)(ByVal Table As T) As T
        Tables.Add(Table)
        Return Table
    End Function

    ''' <summary>A table of typed rows.</summary>
    Public MustInherit Class DBTable(Of TRow As DataRow)
        Inherits DataTable
        Implements IEnumerable(Of TRow)

        ''' <summary>
        ''' Protected, so only the typed table classes below create instances. Each passes the name
        ''' under which Tables indexes the table and which CreateTableDDL writes into CREATE TABLE
        ''' and the PK_ constraint name.
        ''' </summary>
        Protected Sub New(ByVal Name As String)
            ' TableName is set before the constructor of the derived class adds columns, and
            ' therefore before AddTable puts the table into DBTables.
            TableName = Name
        End Sub

        ''' <summary>
        ''' Adds a column; MaxLength is the length of a text column. NotNullZero marks a column
        ''' that the database keeps NOT NULL with default 0, and new rows start at 0.
        ''' </summary>
        Protected Sub Col(ByVal Name As String, ByVal DataType As Type, Optional ByVal MaxLength As Integer = -1, _
                          Optional ByVal NotNullZero As Boolean = False)
            ' Columns.Add creates the column with AllowDBNull True and DefaultValue DBNull. Unless
            ' NotNullZero or SetKey changes this, a new row holds DBNull there, and the typed
            ' getter throws until a value is assigned.
            Dim C As DataColumn = Columns.Add(Name, DataType)
            ' MaxLength is set only for String columns. DataColumn then rejects a longer string
            ' when it is assigned, so writing a 9-character value to Schedules.Weekdays (length 8)
            ' throws and the row keeps its old value. Numeric columns pass -1, which is never
            ' applied.
            If DataType Is GetType(String) Then C.MaxLength = MaxLength
            ' Convert.ChangeType turns the Integer 0 into the column's own type, so a Short column
            ' gets a Short 0 and an Integer column an Integer 0. NewRow then fills the column with
            ' 0, and CreateTableDDL reads this non-DBNull default to write NOT NULL DEFAULT 0.
            If NotNullZero Then C.DefaultValue = Convert.ChangeType(0, DataType)
        End Sub

        ''' <summary>
        ''' The names are looked up among columns already added, so SetKey must come after the Col
        ''' calls for every name it lists. The order of the names becomes the key order that
        ''' Rows.Find expects and that CreateTableDDL writes into the PRIMARY KEY clause.
        ''' </summary>
        Protected Sub SetKey(ByVal ParamArray Names() As String)
            ' Setting PrimaryKey adds a unique constraint over these columns and sets AllowDBNull
            ' False on each of them. From then on Rows.Add rejects a row whose key is missing or
            ' already present, and Rows.Find can search by key.
            PrimaryKey = Names.Select(Function(n) Columns(n)).ToArray
        End Sub

        ''' <summary>
        ''' Count and the indexer work on Rows directly. A row marked Deleted stays in Rows, and is
        ''' counted, until AcceptChanges, and reading a field of such a row throws a
        ''' DeletedRowInaccessibleException.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As TRow
            Get
                ' The cast succeeds because NewRowFromBuilder makes every row of this table a
                ' TRow. An index outside 0 to Count - 1 makes Rows throw an
                ' IndexOutOfRangeException.
                Return CType(Rows(Index), TRow)
            End Get
        End Property

        ''' <summary>
        ''' Lets For Each over a typed table yield typed rows directly, in the order of Rows.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of TRow) Implements IEnumerable(Of TRow).GetEnumerator
            ' Cast wraps Rows lazily, without copying, so the sequence reflects Rows as it is
            ' during the loop rather than a snapshot taken when the loop starts.
            Return Rows.Cast(Of TRow).GetEnumerator
        End Function

        ''' <summary>
        ''' The non-generic IEnumerable member is Private and forwards to the typed enumerator, so
        ''' code that holds the table as IEnumerable gets the same sequence.
        ''' </summary>
        Private Function GetRowEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        ''' <summary>
        ''' DataTable uses this type when it creates row arrays for this table, such as the array
        ''' that GetChildRows returns. That is what lets FileActionsRow.GetFileHistoryRows convert
        ''' the result with CType to FileHistoryRow().
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(TRow)
        End Function

        ''' <summary>
        ''' DataTable calls this for each row it creates, whether through NewRow or while loading
        ''' data, so every row of a typed table is a TRow.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(ByVal Builder As DataRowBuilder) As DataRow
            ' The row classes declare only a Friend constructor taking a DataRowBuilder, so the
            ' lookup asks for Instance Or NonPublic constructors. A TRow without such a
            ' constructor makes Activator throw a MissingMethodException here, and no row can then
            ' be created for its table.
            Return CType(Activator.CreateInstance(GetType(TRow), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {Builder}, Nothing), DataRow)
        End Function
    End Class

    ''' <summary>A typed row: reading a column that holds no value throws, as in generated data sets.</summary>
    Public MustInherit Class DBRow
        Inherits DataRow

        ''' <summary>
        ''' Forwards the DataRowBuilder that DataTable supplies. Rows are created only through
        ''' NewRowFromBuilder, never by direct construction.
        ''' </summary>
        Protected Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        ''' <summary>
        ''' Shared by every typed getter in this class. It either returns the stored value or
        ''' throws, so no getter returns Nothing or 0 in place of a missing value.
        ''' </summary>
        Protected Function GetValue(Of T)(ByVal Name As String) As T
            ' Me(Name) looks the column up by name. A name the table does not have throws an
            ' ArgumentException before the DBNull test, so a misspelled name in a property fails
            ' on every read.
            Dim Value As Object = Me(Name)
            ' Callers that may meet DBNull test first with IsNull(name) or one of the Is...Null
            ' functions, for example JobLogRow.IsFileNameNull before reading FileName, or a
            ' NotNullZero column that starts at 0. The message names both the column and the
            ' table.
            If IsDBNull(Value) Then Throw New StrongTypingException("The value for column '" & Name & "' in table '" & Table.TableName & "' is DBNull.")
            ' The stored value already has the column's type, and each property asks for that same
            ' type, so the conversion does not change the value. A Short column read as Short
            ' comes back unchanged.
            Return CType(Value, T)
        End Function
    End Class

    ''' <summary>A row with flag bits, stamped with the time and user of its last change.</summary>
    Public MustInherit Class StampedRow
        Inherits DBRow

        ''' <summary>
        ''' Used by the rows of every table here that adds Flags, LastAlterDate and LastAlterUser
        ''' with Col. Each such table defines all three columns, so the properties below find them.
        ''' </summary>
        Protected Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property Flags As Integer
            Get
                ' Flags is a plain Integer to this base class. Meaning is given to individual bits
                ' elsewhere, for example by SchedulesDataTable.FlagBits for Schedules rows.
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing stamps a row automatically: these setters only store what they are given. Code
        ''' that changes a stamped row sets LastAlterDate and LastAlterUser itself, and reading
        ''' either before it is set throws.
        ''' </summary>
        Public Property LastAlterDate As Date
            Get
                Return GetValue(Of Date)("LastAlterDate")
            End Get
            Set(ByVal value As Date)
                Me("LastAlterDate") = value
            End Set
        End Property

        ''' <summary>
        ''' The text limit depends on the table. It is 254 in most tables and 255 in Security,
        ''' RelationAgents, RootPaths, JobDefinitions, MonitorIntervals, RelationRulePaths and
        ''' AlertData, so a 255-character user name fits only in those seven.
        ''' </summary>
        Public Property LastAlterUser As String
            Get
                Return GetValue(Of String)("LastAlterUser")
            End Get
            Set(ByVal value As String)
                Me("LastAlterUser") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A table of named items keyed by ItemName, with one value column for each of Integer,
    ''' Decimal, Date, Double and String. Its rows derive from DBRow rather than StampedRow and keep
    ''' their own LastUser and LastAltered columns.
    ''' </summary>
    Public Class SPI_ControlDataTable
        Inherits DBTable(Of SPI_ControlRow)

        Public Sub New()
            MyBase.New("SPI_Control")
            ' ItemName is the key, so after SetKey it refuses DBNull and no two rows can share a
            ' name. With the default case-insensitive comparison, names that differ only in case
            ' also collide.
            Col("ItemName", GetType(String), 254)
            ' ItemDescription allows 255 characters, one more than ItemName, so DDL gives
            ' nvarchar(255) and nvarchar(254).
            Col("ItemDescription", GetType(String), 255)
            ' IntegerValue is the only NotNullZero column in this table. A new row starts at 0,
            ' and CreateTableDDL writes "[IntegerValue] int NOT NULL DEFAULT 0", while the other
            ' value columns start as DBNull.
            Col("IntegerValue", GetType(Integer), -1, True)
            ' CurrencyValue is Decimal, so DDL makes it money on SQL Server and CURRENCY on Jet.
            Col("CurrencyValue", GetType(Decimal))
            Col("DateValue", GetType(Date))
            ' FloatValue is Double, which maps to float or DOUBLE.
            Col("FloatValue", GetType(Double))
            Col("StringValue", GetType(String), 255)
            Col("LastUser", GetType(String), 254)
            Col("LastAltered", GetType(Date))
            ' Only ItemName is in the key, so FindByItemName passes a one-element array.
            SetKey("ItemName")
        End Sub

        ''' <summary>
        ''' NewRow builds a detached SPI_ControlRow with IntegerValue 0 and every other column
        ''' DBNull. The row is not in Rows until AddSPI_ControlRow is called, and until then it is
        ''' not found by FindByItemName.
        ''' </summary>
        Public Function NewSPI_ControlRow() As SPI_ControlRow
            Return CType(NewRow(), SPI_ControlRow)
        End Function

        Public Sub AddSPI_ControlRow(ByVal row As SPI_ControlRow)
            ' Rows.Add enforces the key. A row whose ItemName is DBNull or already present throws,
            ' and nothing is added. A row taken from another table's NewRow is refused as well.
            Rows.Add(row)
        End Sub

        Public Function FindByItemName(ByVal ItemName As String) As SPI_ControlRow
            ' Rows.Find searches the key index and returns Nothing when no row matches, and CType
            ' passes Nothing through unchanged. The string comparison follows the table's
            ' CaseSensitive setting, which is False unless changed.
            Return CType(Rows.Find(New Object() {ItemName}), SPI_ControlRow)
        End Function
    End Class

    ''' <summary>
    ''' Typed view of one SPI_Control row. Each getter goes through GetValue, so reading any column
    ''' except IntegerValue before it is set throws a StrongTypingException.
    ''' </summary>
    Public Class SPI_ControlRow
        Inherits DBRow

        ''' <summary>
        ''' Friend, so rows come only from the table's NewRow by way of NewRowFromBuilder.
        ''' </summary>
        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ItemName As String
            Get
                Return GetValue(Of String)("ItemName")
            End Get
            Set(ByVal value As String)
                Me("ItemName") = value
            End Set
        End Property

        Public Property ItemDescription As String
            Get
                Return GetValue(Of String)("ItemDescription")
            End Get
            Set(ByVal value As String)
                Me("ItemDescription") = value
            End Set
        End Property

        ''' <summary>
        ''' Thanks to the NotNullZero default, this property can be read on a fresh row without a
        ''' prior assignment, unlike the other value properties of this row.
        ''' </summary>
        Public Property IntegerValue As Integer
            Get
                Return GetValue(Of Integer)("IntegerValue")
            End Get
            Set(ByVal value As Integer)
                Me("IntegerValue") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the Decimal exactly as stored.
        ''' </summary>
        Public Property CurrencyValue As Decimal
            Get
                Return GetValue(Of Decimal)("CurrencyValue")
            End Get
            Set(ByVal value As Decimal)
                Me("CurrencyValue") = value
            End Set
        End Property

        Public Property DateValue As Date
            Get
                Return GetValue(Of Date)("DateValue")
            End Get
            Set(ByVal value As Date)
                Me("DateValue") = value
            End Set
        End Property

        Public Property FloatValue As Double
            Get
                Return GetValue(Of Double)("FloatValue")
            End Get
            Set(ByVal value As Double)
                Me("FloatValue") = value
            End Set
        End Property

        Public Property StringValue As String
            Get
                Return GetValue(Of String)("StringValue")
            End Get
            Set(ByVal value As String)
                Me("StringValue") = value
            End Set
        End Property

        Public Property LastUser As String
            Get
                Return GetValue(Of String)("LastUser")
            End Get
            Set(ByVal value As String)
                Me("LastUser") = value
            End Set
        End Property

        ''' <summary>
        ''' LastAltered is this table's own time column and is not StampedRow.LastAlterDate. Code
        ''' that handles stamped rows in general does not see it.
        ''' </summary>
        Public Property LastAltered As Date
            Get
                Return GetValue(Of Date)("LastAltered")
            End Get
            Set(ByVal value As Date)
                Me("LastAltered") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by the Integer ServerId. Apart from the four NotNullZero agent version columns, every
    ''' column starts as DBNull on a new row.
    ''' </summary>
    Public Class ServersDataTable
        Inherits DBTable(Of ServersRow)

        Public Sub New()
            MyBase.New("Servers")
            Col("ServerId", GetType(Integer))
            ' ServerName and AgentAccessName each allow 254 characters and become nvarchar(254) or
            ' TEXT(254) in DDL.
            Col("ServerName", GetType(String), 254)
            Col("AgentAccessName", GetType(String), 254)
            Col("PortNumber", GetType(Integer))
            Col("SV_Type", GetType(Integer))
            Col("VersionMajor", GetType(Integer))
            Col("VersionMinor", GetType(Integer))
            Col("Provider", GetType(String), 254)
            ' NetType is Short while NetSubType next to it is Integer, so DDL gives smallint and
            ' int. A NetSubType value above 32767 cannot be copied into NetType.
            Col("NetType", GetType(Short))
            Col("NetSubType", GetType(Integer))
            ' SV_Flags and Flags are two separate Integer columns, so a bit set in one is not seen
            ' in the other.
            Col("SV_Flags", GetType(Integer))
            ' Security here is a 254-character string, while RootPaths.Security is an Integer.
            ' They are unrelated columns that share a name.
            Col("Security", GetType(String), 254)
            Col("Security2", GetType(Integer))
            ' DateChecked is a Date column, which maps to datetime on both engines.
            Col("DateChecked", GetType(Date))
            Col("AgentReg1", GetType(String), 254)
            Col("AgentReg2", GetType(String), 254)
            ' SID allows 254 characters here and 255 in Security.SID.
            Col("SID", GetType(String), 254)
            Col("DomainName", GetType(String), 254)
            ' ServersRow derives from DBRow, not StampedRow, so the table has Flags but none of
            ' the LastAlter stamp columns.
            Col("Flags", GetType(Integer))
            ' EventLogLevel is Short, as it is in Schedules.
            Col("EventLogLevel", GetType(Short))
            ' AgentVerMajor, AgentVerMinor, AgentRelMajor and AgentRelMinor are Short with
            ' NotNullZero. DDL gives each "smallint NOT NULL DEFAULT 0" (SHORT on Jet), and new
            ' rows read 0 in each.
            Col("AgentVerMajor", GetType(Short), -1, True)
            Col("AgentVerMinor", GetType(Short), -1, True)
            Col("AgentRelMajor", GetType(Short), -1, True)
            Col("AgentRelMinor", GetType(Short), -1, True)
            ' ServerId is the only key column, so FindByServerId passes one value.
            SetKey("ServerId")
        End Sub

        ''' <summary>
        ''' Each ...Column property looks its column up by name on every call and returns the same
        ''' DataColumn object as Columns with that name. If a Col name changes, the string here must
        ''' change with it.
        ''' </summary>
        Public ReadOnly Property ServerIdColumn As DataColumn
            Get
                Return Columns("ServerId")
            End Get
        End Property

        Public ReadOnly Property ServerNameColumn As DataColumn
            Get
                Return Columns("ServerName")
            End Get
        End Property

        Public ReadOnly Property AgentAccessNameColumn As DataColumn
            Get
                Return Columns("AgentAccessName")
            End Get
        End Property

        Public ReadOnly Property PortNumberColumn As DataColumn
            Get
                Return Columns("PortNumber")
            End Get
        End Property

        Public ReadOnly Property SV_TypeColumn As DataColumn
            Get
                Return Columns("SV_Type")
            End Get
        End Property

        Public ReadOnly Property VersionMajorColumn As DataColumn
            Get
                Return Columns("VersionMajor")
            End Get
        End Property

        Public ReadOnly Property VersionMinorColumn As DataColumn
            Get
                Return Columns("VersionMinor")
            End Get
        End Property

        Public ReadOnly Property ProviderColumn As DataColumn
            Get
                Return Columns("Provider")
            End Get
        End Property

        Public ReadOnly Property NetTypeColumn As DataColumn
            Get
                Return Columns("NetType")
            End Get
        End Property

        Public ReadOnly Property NetSubTypeColumn As DataColumn
            Get
                Return Columns("NetSubType")
            End Get
        End Property

        Public ReadOnly Property SV_FlagsColumn As DataColumn
            Get
                Return Columns("SV_Flags")
            End Get
        End Property

        Public ReadOnly Property SecurityColumn As DataColumn
            Get
                Return Columns("Security")
            End Get
        End Property

        Public ReadOnly Property Security2Column As DataColumn
            Get
                Return Columns("Security2")
            End Get
        End Property

        Public ReadOnly Property DateCheckedColumn As DataColumn
            Get
                Return Columns("DateChecked")
            End Get
        End Property

        Public ReadOnly Property AgentReg1Column As DataColumn
            Get
                Return Columns("AgentReg1")
            End Get
        End Property

        Public ReadOnly Property AgentReg2Column As DataColumn
            Get
                Return Columns("AgentReg2")
            End Get
        End Property

        Public ReadOnly Property SIDColumn As DataColumn
            Get
                Return Columns("SID")
            End Get
        End Property

        Public ReadOnly Property DomainNameColumn As DataColumn
            Get
                Return Columns("DomainName")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public ReadOnly Property EventLogLevelColumn As DataColumn
            Get
                Return Columns("EventLogLevel")
            End Get
        End Property

        ''' <summary>
        ''' The four agent version column properties return columns whose DefaultValue is a Short 0
        ''' rather than DBNull.
        ''' </summary>
        Public ReadOnly Property AgentVerMajorColumn As DataColumn
            Get
                Return Columns("AgentVerMajor")
            End Get
        End Property

        Public ReadOnly Property AgentVerMinorColumn As DataColumn
            Get
                Return Columns("AgentVerMinor")
            End Get
        End Property

        Public ReadOnly Property AgentRelMajorColumn As DataColumn
            Get
                Return Columns("AgentRelMajor")
            End Get
        End Property

        Public ReadOnly Property AgentRelMinorColumn As DataColumn
            Get
                Return Columns("AgentRelMinor")
            End Get
        End Property

        ''' <summary>
        ''' A new row has the four agent version columns at 0 and ServerId DBNull. ServerId must be
        ''' set before AddServersRow, because the key refuses DBNull.
        ''' </summary>
        Public Function NewServersRow() As ServersRow
            Return CType(NewRow(), ServersRow)
        End Function

        Public Sub AddServersRow(ByVal row As ServersRow)
            ' Throws on a duplicate ServerId instead of replacing the row already stored.
            Rows.Add(row)
        End Sub

        Public Function FindByServerId(ByVal ServerId As Integer) As ServersRow
            ' Returns Nothing when no server has this id. The search uses the key index instead of
            ' scanning Rows.
            Return CType(Rows.Find(New Object() {ServerId}), ServersRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for Servers. It derives from DBRow directly, so Flags is declared here together
    ''' with the other columns.
    ''' </summary>
    Public Class ServersRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ServerId As Integer
            Get
                Return GetValue(Of Integer)("ServerId")
            End Get
            Set(ByVal value As Integer)
                Me("ServerId") = value
            End Set
        End Property

        Public Property ServerName As String
            Get
                Return GetValue(Of String)("ServerName")
            End Get
            Set(ByVal value As String)
                Me("ServerName") = value
            End Set
        End Property

        Public Property AgentAccessName As String
            Get
                Return GetValue(Of String)("AgentAccessName")
            End Get
            Set(ByVal value As String)
                Me("AgentAccessName") = value
            End Set
        End Property

        Public Property PortNumber As Integer
            Get
                Return GetValue(Of Integer)("PortNumber")
            End Get
            Set(ByVal value As Integer)
                Me("PortNumber") = value
            End Set
        End Property

        Public Property SV_Type As Integer
            Get
                Return GetValue(Of Integer)("SV_Type")
            End Get
            Set(ByVal value As Integer)
                Me("SV_Type") = value
            End Set
        End Property

        Public Property VersionMajor As Integer
            Get
                Return GetValue(Of Integer)("VersionMajor")
            End Get
            Set(ByVal value As Integer)
                Me("VersionMajor") = value
            End Set
        End Property

        Public Property VersionMinor As Integer
            Get
                Return GetValue(Of Integer)("VersionMinor")
            End Get
            Set(ByVal value As Integer)
                Me("VersionMinor") = value
            End Set
        End Property

        Public Property Provider As String
            Get
                Return GetValue(Of String)("Provider")
            End Get
            Set(ByVal value As String)
                Me("Provider") = value
            End Set
        End Property

        ''' <summary>
        ''' NetType is read and written as Short, the column's own type.
        ''' </summary>
        Public Property NetType As Short
            Get
                Return GetValue(Of Short)("NetType")
            End Get
            Set(ByVal value As Short)
                Me("NetType") = value
            End Set
        End Property

        Public Property NetSubType As Integer
            Get
                Return GetValue(Of Integer)("NetSubType")
            End Get
            Set(ByVal value As Integer)
                Me("NetSubType") = value
            End Set
        End Property

        Public Property SV_Flags As Integer
            Get
                Return GetValue(Of Integer)("SV_Flags")
            End Get
            Set(ByVal value As Integer)
                Me("SV_Flags") = value
            End Set
        End Property

        Public Property Security As String
            Get
                Return GetValue(Of String)("Security")
            End Get
            Set(ByVal value As String)
                Me("Security") = value
            End Set
        End Property

        Public Property Security2 As Integer
            Get
                Return GetValue(Of Integer)("Security2")
            End Get
            Set(ByVal value As Integer)
                Me("Security2") = value
            End Set
        End Property

        Public Property DateChecked As Date
            Get
                Return GetValue(Of Date)("DateChecked")
            End Get
            Set(ByVal value As Date)
                Me("DateChecked") = value
            End Set
        End Property

        Public Property AgentReg1 As String
            Get
                Return GetValue(Of String)("AgentReg1")
            End Get
            Set(ByVal value As String)
                Me("AgentReg1") = value
            End Set
        End Property

        Public Property AgentReg2 As String
            Get
                Return GetValue(Of String)("AgentReg2")
            End Get
            Set(ByVal value As String)
                Me("AgentReg2") = value
            End Set
        End Property

        Public Property SID As String
            Get
                Return GetValue(Of String)("SID")
            End Get
            Set(ByVal value As String)
                Me("SID") = value
            End Set
        End Property

        Public Property DomainName As String
            Get
                Return GetValue(Of String)("DomainName")
            End Get
            Set(ByVal value As String)
                Me("DomainName") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property

        Public Property EventLogLevel As Short
            Get
                Return GetValue(Of Short)("EventLogLevel")
            End Get
            Set(ByVal value As Short)
                Me("EventLogLevel") = value
            End Set
        End Property

        ''' <summary>
        ''' The four agent version properties can be read on any row without a DBNull check, because
        ''' NotNullZero gives them 0. A fresh row reads 0 for AgentVerMajor, AgentVerMinor,
        ''' AgentRelMajor and AgentRelMinor.
        ''' </summary>
        Public Property AgentVerMajor As Short
            Get
                Return GetValue(Of Short)("AgentVerMajor")
            End Get
            Set(ByVal value As Short)
                Me("AgentVerMajor") = value
            End Set
        End Property

        Public Property AgentVerMinor As Short
            Get
                Return GetValue(Of Short)("AgentVerMinor")
            End Get
            Set(ByVal value As Short)
                Me("AgentVerMinor") = value
            End Set
        End Property

        Public Property AgentRelMajor As Short
            Get
                Return GetValue(Of Short)("AgentRelMajor")
            End Get
            Set(ByVal value As Short)
                Me("AgentRelMajor") = value
            End Set
        End Property

        Public Property AgentRelMinor As Short
            Get
                Return GetValue(Of Short)("AgentRelMinor")
            End Get
            Set(ByVal value As Short)
                Me("AgentRelMinor") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by DesktopFolderId. Its rows are StampedRow, so Flags and the stamp columns are read
    ''' through the base class properties.
    ''' </summary>
    Public Class DesktopFoldersDataTable
        Inherits DBTable(Of DesktopFoldersRow)

        Public Sub New()
            MyBase.New("DesktopFolders")
            Col("DesktopFolderId", GetType(Integer))
            ' FolderName allows 254 characters and FolderDescription allows 255, so DDL gives
            ' nvarchar(254) and nvarchar(255).
            Col("FolderName", GetType(String), 254)
            Col("FolderDescription", GetType(String), 255)
            ' NextSecurityId is stored like any Integer column and starts as DBNull on a new row.
            Col("NextSecurityId", GetType(Integer))
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' DesktopFolderId is also stored in Security, RelationRoots and Schedules, but no
            ' relation joins them, so removing a folder row leaves their ids as they are.
            SetKey("DesktopFolderId")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewDesktopFoldersRow() As DesktopFoldersRow
            ' A new row starts with every column DBNull, including Flags and the stamp columns,
            ' since none of them is NotNullZero.
            Return CType(NewRow(), DesktopFoldersRow)
        End Function

        Public Sub AddDesktopFoldersRow(ByVal row As DesktopFoldersRow)
            ' Throws on a duplicate or missing DesktopFolderId.
            Rows.Add(row)
        End Sub

        Public Function FindByDesktopFolderId(ByVal DesktopFolderId As Integer) As DesktopFoldersRow
            ' Returns Nothing for an id that is not loaded.
            Return CType(Rows.Find(New Object() {DesktopFolderId}), DesktopFoldersRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for DesktopFolders. Flags, LastAlterDate and LastAlterUser come from StampedRow.
    ''' </summary>
    Public Class DesktopFoldersRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property DesktopFolderId As Integer
            Get
                Return GetValue(Of Integer)("DesktopFolderId")
            End Get
            Set(ByVal value As Integer)
                Me("DesktopFolderId") = value
            End Set
        End Property

        Public Property FolderName As String
            Get
                Return GetValue(Of String)("FolderName")
            End Get
            Set(ByVal value As String)
                Me("FolderName") = value
            End Set
        End Property

        Public Property FolderDescription As String
            Get
                Return GetValue(Of String)("FolderDescription")
            End Get
            Set(ByVal value As String)
                Me("FolderDescription") = value
            End Set
        End Property

        ''' <summary>
        ''' Read and written like any Integer. Nothing in this class reads or advances it.
        ''' </summary>
        Public Property NextSecurityId As Integer
            Get
                Return GetValue(Of Integer)("NextSecurityId")
            End Get
            Set(ByVal value As Integer)
                Me("NextSecurityId") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by four columns, with no FindBy function. A lookup calls Rows.Find with the four
    ''' values in key order (DesktopFolderId, RelationId, ScheduleId, SecurityId), which differs
    ''' from the order in which the columns are added.
    ''' </summary>
    Public Class SecurityDataTable
        Inherits DBTable(Of SecurityRow)

        Public Sub New()
            MyBase.New("Security")
            Col("DesktopFolderId", GetType(Integer))
            Col("ScheduleId", GetType(Integer))
            Col("RelationId", GetType(Integer))
            Col("SecurityId", GetType(Integer))
            ' SID and GroupName allow 255 characters each.
            Col("SID", GetType(String), 255)
            Col("GroupName", GetType(String), 255)
            ' Permissions is a plain Integer. No bit values for it are defined in this class.
            Col("Permissions", GetType(Integer))
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            ' All four key columns refuse DBNull once the key is set. Every row therefore needs
            ' DesktopFolderId, RelationId, ScheduleId and SecurityId filled before AddSecurityRow
            ' accepts it.
            SetKey("DesktopFolderId", "RelationId", "ScheduleId", "SecurityId")
        End Sub

        Public ReadOnly Property ScheduleIdColumn As DataColumn
            Get
                Return Columns("ScheduleId")
            End Get
        End Property

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property SIDColumn As DataColumn
            Get
                Return Columns("SID")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        ''' <summary>
        ''' A new row has all ten columns DBNull. Filling the four key columns is enough for
        ''' AddSecurityRow to accept it.
        ''' </summary>
        Public Function NewSecurityRow() As SecurityRow
            Return CType(NewRow(), SecurityRow)
        End Function

        Public Sub AddSecurityRow(ByVal row As SecurityRow)
            ' Rejects a row whose four-part key matches an existing row, even if its SID differs.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for Security. It derives from StampedRow, so Flags and the stamp come from the
    ''' base class.
    ''' </summary>
    Public Class SecurityRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property DesktopFolderId As Integer
            Get
                Return GetValue(Of Integer)("DesktopFolderId")
            End Get
            Set(ByVal value As Integer)
                Me("DesktopFolderId") = value
            End Set
        End Property

        Public Property ScheduleId As Integer
            Get
                Return GetValue(Of Integer)("ScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("ScheduleId") = value
            End Set
        End Property

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property SecurityId As Integer
            Get
                Return GetValue(Of Integer)("SecurityId")
            End Get
            Set(ByVal value As Integer)
                Me("SecurityId") = value
            End Set
        End Property

        ''' <summary>
        ''' The SID here holds up to 255 characters, while Servers.SID holds 254.
        ''' </summary>
        Public Property SID As String
            Get
                Return GetValue(Of String)("SID")
            End Get
            Set(ByVal value As String)
                Me("SID") = value
            End Set
        End Property

        Public Property GroupName As String
            Get
                Return GetValue(Of String)("GroupName")
            End Get
            Set(ByVal value As String)
                Me("GroupName") = value
            End Set
        End Property

        Public Property Permissions As Integer
            Get
                Return GetValue(Of Integer)("Permissions")
            End Get
            Set(ByVal value As Integer)
                Me("Permissions") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by RelationId, the id that many other tables repeat. No DataRelation joins those
    ''' tables to this one, so callers keep the ids in step.
    ''' </summary>
    Public Class RelationRootsDataTable
        Inherits DBTable(Of RelationRootsRow)

        Public Sub New()
            MyBase.New("RelationRoots")
            Col("RelationId", GetType(Integer))
            Col("RelationName", GetType(String), 254)
            ' RelationDesc's length is above 4000, so DDL gives ntext or MEMO instead of a sized
            ' column.
            Col("RelationDesc", GetType(String), 1073741823)
            Col("DesktopFolderId", GetType(Integer))
            ' PriorityId matches PriorityDefinitions.PriorityId in name and type, and
            ' FindByPriorityId there finds the matching row.
            Col("PriorityId", GetType(Integer))
            Col("Flags", GetType(Integer))
            ' Compression and Encryption are plain Integer columns.
            Col("Compression", GetType(Integer))
            Col("Encryption", GetType(Integer))
            Col("MaxDeletesCancel", GetType(Integer))
            Col("MaxDeletesWarning", GetType(Integer))
            ' RetryFileCount is Short while RetryFileWait is Double, so they map to smallint and
            ' float.
            Col("RetryFileCount", GetType(Short))
            Col("RetryFileWait", GetType(Double))
            ' NextSecurityId, NextNodeId and NextFileId are Integer columns that start as DBNull
            ' on a new row, like the rest of this table.
            Col("NextSecurityId", GetType(Integer))
            Col("NextNodeId", GetType(Integer))
            Col("NextFileId", GetType(Integer))
            Col("LastScheduleId", GetType(Integer))
            ' LastExecuted and LastCompleted are Date columns, while LastDuration and
            ' LastBytesPerSecond are Double.
            Col("LastExecuted", GetType(Date))
            Col("LastCompleted", GetType(Date))
            Col("LastDuration", GetType(Double))
            Col("LastBytesPerSecond", GetType(Double))
            Col("LastBlocksize", GetType(Integer))
            Col("LastNumFiles", GetType(Integer))
            Col("LastNumScanned", GetType(Integer))
            ' ScanSecurDate and LastFullScanDate are Date columns. LastFullScanFiles is Integer
            ' and LastFullScanDuration is Double.
            Col("ScanSecurDate", GetType(Date))
            Col("LastFullScanDate", GetType(Date))
            Col("LastFullScanFiles", GetType(Integer))
            Col("LastFullScanDuration", GetType(Double))
            Col("SchedulerUsed", GetType(String), 254)
            Col("UserId", GetType(String), 254)
            ' BusyMachine and BusyAgentId are 254-character strings, while BusyScheduleId,
            ' BusyExecId and BusyProcessId are Integers.
            Col("BusyMachine", GetType(String), 254)
            Col("BusyScheduleId", GetType(Integer))
            Col("BusyExecId", GetType(Integer))
            Col("BusyProcessId", GetType(Integer))
            Col("BusyAgentId", GetType(String), 254)
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' RelationId is the only key column, so FindByRelationId passes one value.
            SetKey("RelationId")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property RelationNameColumn As DataColumn
            Get
                Return Columns("RelationName")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewRelationRootsRow() As RelationRootsRow
            ' A new row starts with all thirty-six columns DBNull, and RelationId must be set
            ' before the row can be added.
            Return CType(NewRow(), RelationRootsRow)
        End Function

        Public Sub AddRelationRootsRow(ByVal row As RelationRootsRow)
            ' Throws for a duplicate or missing RelationId.
            Rows.Add(row)
        End Sub

        Public Function FindByRelationId(ByVal RelationId As Integer) As RelationRootsRow
            ' Returns Nothing when no relation with this id is loaded.
            Return CType(Rows.Find(New Object() {RelationId}), RelationRootsRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for RelationRoots. Flags, LastAlterDate and LastAlterUser come from StampedRow,
    ''' and every other column has a property here.
    ''' </summary>
    Public Class RelationRootsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property RelationName As String
            Get
                Return GetValue(Of String)("RelationName")
            End Get
            Set(ByVal value As String)
                Me("RelationName") = value
            End Set
        End Property

        Public Property RelationDesc As String
            Get
                Return GetValue(Of String)("RelationDesc")
            End Get
            Set(ByVal value As String)
                Me("RelationDesc") = value
            End Set
        End Property

        Public Property DesktopFolderId As Integer
            Get
                Return GetValue(Of Integer)("DesktopFolderId")
            End Get
            Set(ByVal value As Integer)
                Me("DesktopFolderId") = value
            End Set
        End Property

        Public Property PriorityId As Integer
            Get
                Return GetValue(Of Integer)("PriorityId")
            End Get
            Set(ByVal value As Integer)
                Me("PriorityId") = value
            End Set
        End Property

        Public Property Compression As Integer
            Get
                Return GetValue(Of Integer)("Compression")
            End Get
            Set(ByVal value As Integer)
                Me("Compression") = value
            End Set
        End Property

        Public Property Encryption As Integer
            Get
                Return GetValue(Of Integer)("Encryption")
            End Get
            Set(ByVal value As Integer)
                Me("Encryption") = value
            End Set
        End Property

        Public Property MaxDeletesCancel As Integer
            Get
                Return GetValue(Of Integer)("MaxDeletesCancel")
            End Get
            Set(ByVal value As Integer)
                Me("MaxDeletesCancel") = value
            End Set
        End Property

        Public Property MaxDeletesWarning As Integer
            Get
                Return GetValue(Of Integer)("MaxDeletesWarning")
            End Get
            Set(ByVal value As Integer)
                Me("MaxDeletesWarning") = value
            End Set
        End Property

        Public Property RetryFileCount As Short
            Get
                Return GetValue(Of Short)("RetryFileCount")
            End Get
            Set(ByVal value As Short)
                Me("RetryFileCount") = value
            End Set
        End Property

        ''' <summary>
        ''' RetryFileWait is a Double, not a TimeSpan or Date.
        ''' </summary>
        Public Property RetryFileWait As Double
            Get
                Return GetValue(Of Double)("RetryFileWait")
            End Get
            Set(ByVal value As Double)
                Me("RetryFileWait") = value
            End Set
        End Property

        Public Property NextSecurityId As Integer
            Get
                Return GetValue(Of Integer)("NextSecurityId")
            End Get
            Set(ByVal value As Integer)
                Me("NextSecurityId") = value
            End Set
        End Property

        Public Property NextNodeId As Integer
            Get
                Return GetValue(Of Integer)("NextNodeId")
            End Get
            Set(ByVal value As Integer)
                Me("NextNodeId") = value
            End Set
        End Property

        Public Property NextFileId As Integer
            Get
                Return GetValue(Of Integer)("NextFileId")
            End Get
            Set(ByVal value As Integer)
                Me("NextFileId") = value
            End Set
        End Property

        Public Property LastScheduleId As Integer
            Get
                Return GetValue(Of Integer)("LastScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("LastScheduleId") = value
            End Set
        End Property

        Public Property LastExecuted As Date
            Get
                Return GetValue(Of Date)("LastExecuted")
            End Get
            Set(ByVal value As Date)
                Me("LastExecuted") = value
            End Set
        End Property

        Public Property LastCompleted As Date
            Get
                Return GetValue(Of Date)("LastCompleted")
            End Get
            Set(ByVal value As Date)
                Me("LastCompleted") = value
            End Set
        End Property

        Public Property LastDuration As Double
            Get
                Return GetValue(Of Double)("LastDuration")
            End Get
            Set(ByVal value As Double)
                Me("LastDuration") = value
            End Set
        End Property

        Public Property LastBytesPerSecond As Double
            Get
                Return GetValue(Of Double)("LastBytesPerSecond")
            End Get
            Set(ByVal value As Double)
                Me("LastBytesPerSecond") = value
            End Set
        End Property

        Public Property LastBlocksize As Integer
            Get
                Return GetValue(Of Integer)("LastBlocksize")
            End Get
            Set(ByVal value As Integer)
                Me("LastBlocksize") = value
            End Set
        End Property

        Public Property LastNumFiles As Integer
            Get
                Return GetValue(Of Integer)("LastNumFiles")
            End Get
            Set(ByVal value As Integer)
                Me("LastNumFiles") = value
            End Set
        End Property

        Public Property LastNumScanned As Integer
            Get
                Return GetValue(Of Integer)("LastNumScanned")
            End Get
            Set(ByVal value As Integer)
                Me("LastNumScanned") = value
            End Set
        End Property

        Public Property ScanSecurDate As Date
            Get
                Return GetValue(Of Date)("ScanSecurDate")
            End Get
            Set(ByVal value As Date)
                Me("ScanSecurDate") = value
            End Set
        End Property

        Public Property LastFullScanDate As Date
            Get
                Return GetValue(Of Date)("LastFullScanDate")
            End Get
            Set(ByVal value As Date)
                Me("LastFullScanDate") = value
            End Set
        End Property

        Public Property LastFullScanFiles As Integer
            Get
                Return GetValue(Of Integer)("LastFullScanFiles")
            End Get
            Set(ByVal value As Integer)
                Me("LastFullScanFiles") = value
            End Set
        End Property

        Public Property LastFullScanDuration As Double
            Get
                Return GetValue(Of Double)("LastFullScanDuration")
            End Get
            Set(ByVal value As Double)
                Me("LastFullScanDuration") = value
            End Set
        End Property

        Public Property SchedulerUsed As String
            Get
                Return GetValue(Of String)("SchedulerUsed")
            End Get
            Set(ByVal value As String)
                Me("SchedulerUsed") = value
            End Set
        End Property

        Public Property UserId As String
            Get
                Return GetValue(Of String)("UserId")
            End Get
            Set(ByVal value As String)
                Me("UserId") = value
            End Set
        End Property

        ''' <summary>
        ''' The Busy properties are independent columns. Each throws on DBNull like any other
        ''' column, so a row that has never been marked busy cannot be read through them without an
        ''' IsNull test.
        ''' </summary>
        Public Property BusyMachine As String
            Get
                Return GetValue(Of String)("BusyMachine")
            End Get
            Set(ByVal value As String)
                Me("BusyMachine") = value
            End Set
        End Property

        Public Property BusyScheduleId As Integer
            Get
                Return GetValue(Of Integer)("BusyScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("BusyScheduleId") = value
            End Set
        End Property

        Public Property BusyExecId As Integer
            Get
                Return GetValue(Of Integer)("BusyExecId")
            End Get
            Set(ByVal value As Integer)
                Me("BusyExecId") = value
            End Set
        End Property

        Public Property BusyProcessId As Integer
            Get
                Return GetValue(Of Integer)("BusyProcessId")
            End Get
            Set(ByVal value As Integer)
                Me("BusyProcessId") = value
            End Set
        End Property

        Public Property BusyAgentId As String
            Get
                Return GetValue(Of String)("BusyAgentId")
            End Get
            Set(ByVal value As String)
                Me("BusyAgentId") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by RelationId plus AgentId. FindByRelationIdAgentId passes the two values in that
    ''' order, so the same AgentId may appear under several relations.
    ''' </summary>
    Public Class RelationAgentsDataTable
        Inherits DBTable(Of RelationAgentsRow)

        Public Sub New()
            MyBase.New("RelationAgents")
            Col("RelationId", GetType(Integer))
            Col("AgentId", GetType(Integer))
            Col("Flags", GetType(Integer))
            ' AgentReg1 and AgentReg2 allow 255 characters here but 254 in Servers. A
            ' 255-character value copied from this table into Servers fails, while a copy in the
            ' other direction fits.
            Col("AgentReg1", GetType(String), 255)
            Col("AgentReg2", GetType(String), 255)
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            ' Both key columns refuse DBNull once the key is set.
            SetKey("RelationId", "AgentId")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public ReadOnly Property AgentReg1Column As DataColumn
            Get
                Return Columns("AgentReg1")
            End Get
        End Property

        Public ReadOnly Property AgentReg2Column As DataColumn
            Get
                Return Columns("AgentReg2")
            End Get
        End Property

        Public Function NewRelationAgentsRow() As RelationAgentsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), RelationAgentsRow)
        End Function

        Public Sub AddRelationAgentsRow(ByVal row As RelationAgentsRow)
            ' Rejects a row whose RelationId and AgentId pair already exists.
            Rows.Add(row)
        End Sub

        Public Function FindByRelationIdAgentId(ByVal RelationId As Integer, ByVal AgentId As Integer) As RelationAgentsRow
            ' Returns Nothing when the pair is absent.
            Return CType(Rows.Find(New Object() {RelationId, AgentId}), RelationAgentsRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for RelationAgents, derived from StampedRow.
    ''' </summary>
    Public Class RelationAgentsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property AgentId As Integer
            Get
                Return GetValue(Of Integer)("AgentId")
            End Get
            Set(ByVal value As Integer)
                Me("AgentId") = value
            End Set
        End Property

        Public Property AgentReg1 As String
            Get
                Return GetValue(Of String)("AgentReg1")
            End Get
            Set(ByVal value As String)
                Me("AgentReg1") = value
            End Set
        End Property

        Public Property AgentReg2 As String
            Get
                Return GetValue(Of String)("AgentReg2")
            End Get
            Set(ByVal value As String)
                Me("AgentReg2") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One row per root of a relation, keyed by RelationId and the Short RootNumber.
    ''' </summary>
    Public Class RootPathsDataTable
        Inherits DBTable(Of RootPathsRow)

        Public Sub New()
            MyBase.New("RootPaths")
            Col("RelationId", GetType(Integer))
            Col("RootNumber", GetType(Short))
            ' RootPath allows 255 characters, while ConnectionName, ConnectionName2 and
            ' LastVolumeName allow 254.
            Col("RootPath", GetType(String), 255)
            Col("ConnectionName", GetType(String), 254)
            Col("ConnectionName2", GetType(String), 254)
            Col("LastVolumeName", GetType(String), 254)
            ' LastVolumeSerial is a signed Integer.
            Col("LastVolumeSerial", GetType(Integer))
            Col("FtpRegister1", GetType(String), 254)
            Col("FtpRegister2", GetType(String), 254)
            ' FtpProfileID is NotNullZero, so a fresh row reads 0 and DDL writes "[FtpProfileID]
            ' int NOT NULL DEFAULT 0". It matches FtpProfiles.FtpProfileID in name and type, but
            ' no relation enforces the link.
            Col("FtpProfileID", GetType(Integer), -1, True)
            Col("Flags", GetType(Integer))
            ' EnableMonitoring is Boolean, which gives bit on both engines.
            Col("EnableMonitoring", GetType(Boolean))
            Col("AgentId", GetType(Integer))
            Col("ServerId", GetType(Integer))
            ' Security here is an Integer, while Servers.Security is a string.
            Col("Security", GetType(Integer))
            Col("DateChecked", GetType(Date))
            ' ZoneAdj is Short, so it maps to smallint or SHORT.
            Col("ZoneAdj", GetType(Short))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            ' Key order is RelationId, then RootNumber. The same RootNumber can therefore appear
            ' under different relations, but only once within a relation.
            SetKey("RelationId", "RootNumber")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public ReadOnly Property ServerIdColumn As DataColumn
            Get
                Return Columns("ServerId")
            End Get
        End Property

        Public ReadOnly Property SecurityColumn As DataColumn
            Get
                Return Columns("Security")
            End Get
        End Property

        Public ReadOnly Property DateCheckedColumn As DataColumn
            Get
                Return Columns("DateChecked")
            End Get
        End Property

        Public Function NewRootPathsRow() As RootPathsRow
            ' A new row has FtpProfileID 0 and every other column DBNull.
            Return CType(NewRow(), RootPathsRow)
        End Function

        Public Sub AddRootPathsRow(ByVal row As RootPathsRow)
            ' Rejects a duplicate RelationId and RootNumber pair.
            Rows.Add(row)
        End Sub

        Public Function FindByRelationIdRootNumber(ByVal RelationId As Integer, ByVal RootNumber As Short) As RootPathsRow
            ' Takes one value per key column, in the order RelationId, RootNumber. For example,
            ' FindByRelationIdRootNumber(7, 1) finds root 1 of relation 7, or returns Nothing if
            ' that row is not loaded.
            Return CType(Rows.Find(New Object() {RelationId, RootNumber}), RootPathsRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for RootPaths, derived from StampedRow.
    ''' </summary>
    Public Class RootPathsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property RootNumber As Short
            Get
                Return GetValue(Of Short)("RootNumber")
            End Get
            Set(ByVal value As Short)
                Me("RootNumber") = value
            End Set
        End Property

        Public Property RootPath As String
            Get
                Return GetValue(Of String)("RootPath")
            End Get
            Set(ByVal value As String)
                Me("RootPath") = value
            End Set
        End Property

        Public Property ConnectionName As String
            Get
                Return GetValue(Of String)("ConnectionName")
            End Get
            Set(ByVal value As String)
                Me("ConnectionName") = value
            End Set
        End Property

        Public Property ConnectionName2 As String
            Get
                Return GetValue(Of String)("ConnectionName2")
            End Get
            Set(ByVal value As String)
                Me("ConnectionName2") = value
            End Set
        End Property

        Public Property LastVolumeName As String
            Get
                Return GetValue(Of String)("LastVolumeName")
            End Get
            Set(ByVal value As String)
                Me("LastVolumeName") = value
            End Set
        End Property

        Public Property LastVolumeSerial As Integer
            Get
                Return GetValue(Of Integer)("LastVolumeSerial")
            End Get
            Set(ByVal value As Integer)
                Me("LastVolumeSerial") = value
            End Set
        End Property

        Public Property FtpRegister1 As String
            Get
                Return GetValue(Of String)("FtpRegister1")
            End Get
            Set(ByVal value As String)
                Me("FtpRegister1") = value
            End Set
        End Property

        Public Property FtpRegister2 As String
            Get
                Return GetValue(Of String)("FtpRegister2")
            End Get
            Set(ByVal value As String)
                Me("FtpRegister2") = value
            End Set
        End Property

        ''' <summary>
        ''' Readable on a fresh row without an assignment, because of the NotNullZero default.
        ''' </summary>
        Public Property FtpProfileID As Integer
            Get
                Return GetValue(Of Integer)("FtpProfileID")
            End Get
            Set(ByVal value As Integer)
                Me("FtpProfileID") = value
            End Set
        End Property

        Public Property EnableMonitoring As Boolean
            Get
                Return GetValue(Of Boolean)("EnableMonitoring")
            End Get
            Set(ByVal value As Boolean)
                Me("EnableMonitoring") = value
            End Set
        End Property

        Public Property AgentId As Integer
            Get
                Return GetValue(Of Integer)("AgentId")
            End Get
            Set(ByVal value As Integer)
                Me("AgentId") = value
            End Set
        End Property

        Public Property ServerId As Integer
            Get
                Return GetValue(Of Integer)("ServerId")
            End Get
            Set(ByVal value As Integer)
                Me("ServerId") = value
            End Set
        End Property

        ''' <summary>
        ''' An Integer, unlike the string Security column of Servers.
        ''' </summary>
        Public Property Security As Integer
            Get
                Return GetValue(Of Integer)("Security")
            End Get
            Set(ByVal value As Integer)
                Me("Security") = value
            End Set
        End Property

        Public Property DateChecked As Date
            Get
                Return GetValue(Of Date)("DateChecked")
            End Get
            Set(ByVal value As Date)
                Me("DateChecked") = value
            End Set
        End Property

        Public Property ZoneAdj As Short
            Get
                Return GetValue(Of Short)("ZoneAdj")
            End Get
            Set(ByVal value As Short)
                Me("ZoneAdj") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by ScheduleId. ScheduleType holds RecordType values, and Flags holds bits that include
    ''' those of FlagBits.
    ''' </summary>
    Public Class SchedulesDataTable
        Inherits DBTable(Of SchedulesRow)

        Public Sub New()
            MyBase.New("Schedules")
            Col("ScheduleId", GetType(Integer))
            Col("ScheduleName", GetType(String), 254)
            ' Description's length is above 4000, so DDL gives ntext or MEMO.
            Col("Description", GetType(String), 1073741823)
            ' ScheduleType is Byte, the same type that underlies RecordType.
            Col("ScheduleType", GetType(Byte))
            ' Status holds a single character, and assigning a longer string throws because of
            ' MaxLength 1.
            Col("Status", GetType(String), 1)
            Col("DesktopFolderId", GetType(Integer))
            Col("PriorityId", GetType(Integer))
            Col("Flags", GetType(Integer))
            ' SchedInterval and Repeat are Byte, so each holds 0 to 255.
            Col("SchedInterval", GetType(Byte))
            ' Weekdays is limited to 8 characters, as it is in MonitorIntervals.
            Col("Weekdays", GetType(String), 8)
            Col("Days", GetType(String), 254)
            Col("Weeks", GetType(String), 254)
            Col("Months", GetType(String), 254)
            ' RunTime, RepeatInterval and RepeatUntil are Double, not Date, and DDL gives them
            ' float or DOUBLE.
            Col("RunTime", GetType(Double))
            Col("Repeat", GetType(Byte))
            Col("RepeatInterval", GetType(Double))
            Col("RepeatUntil", GetType(Double))
            ' Terminate, NextExecution and NextSchedExec are Date columns.
            Col("Terminate", GetType(Date))
            Col("NextExecution", GetType(Date))
            Col("NextSchedExec", GetType(Date))
            ' FilterFileSize is Decimal, which maps to money or CURRENCY.
            Col("FilterFileSize", GetType(Decimal))
            ' LoggingLevel, EventLogLevel, AlertThreshold, RetryCount, FailCount and
            ' MaxErrorForScript are Short.
            Col("LoggingLevel", GetType(Short))
            Col("EventLogLevel", GetType(Short))
            Col("LogPath", GetType(String), 255)
            Col("AlertUserId", GetType(String), 254)
            Col("AlertThreshold", GetType(Short))
            Col("RetryCount", GetType(Short))
            Col("RetryWait", GetType(Double))
            Col("FailCount", GetType(Short))
            ' ScriptOnStart and ScriptOnFinish allow 255 characters, while ScriptWait is a Double.
            Col("ScriptOnStart", GetType(String), 255)
            Col("ScriptOnFinish", GetType(String), 255)
            Col("ScriptWait", GetType(Double))
            Col("MaxErrorForScript", GetType(Short))
            Col("SchedServer", GetType(String), 254)
            Col("SchedulerUsed", GetType(String), 254)
            Col("UserId", GetType(String), 254)
            Col("NextSecurityId", GetType(Integer))
            Col("StatsResetInterval", GetType(Double))
            ' ExecId is an Integer column, and JobLog, JobStatistics, AgentLogons and FileActions
            ' also have an Integer ExecId.
            Col("ExecId", GetType(Integer))
            Col("LastStarted", GetType(Date))
            Col("LastCompleted", GetType(Date))
            Col("LastDuration", GetType(Double))
            Col("LastNumFiles", GetType(Integer))
            Col("LastNumFilesScanned", GetType(Integer))
            Col("LastBytesPerSecond", GetType(Double))
            Col("BusyMachine", GetType(String), 254)
            Col("BusyProcessId", GetType(Integer))
            Col("BusyAgentId", GetType(String), 254)
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' ScheduleId is the single key column, used by FindByScheduleId.
            SetKey("ScheduleId")
        End Sub

        ' Bits of Flags set on the schedule's options page.
        Public Enum FlagBits
            ''' <summary>
            ''' &amp;H20 is 32. The bits combine with Or: TermTimeValid Or CancelOnTermTime is 32 +
            ''' 65536 = 65568. A test reads (row.Flags And FlagBits.TermTimeValid) &lt;&gt; 0.
            ''' </summary>
            TermTimeValid = &H20
            ''' <summary>
            ''' &amp;H40 is 64, a bit separate from TermTimeValid's 32.
            ''' </summary>
            AnyAgent = &H40
            ''' <summary>
            ''' &amp;H10000 is 65536, beyond the range of a Short, so this bit needs the Integer
            ''' Flags column.
            ''' </summary>
            CancelOnTermTime = &H10000
        End Enum

        ''' <summary>
        ''' Columns are looked up by name on each call.
        ''' </summary>
        Public ReadOnly Property ScheduleIdColumn As DataColumn
            Get
                Return Columns("ScheduleId")
            End Get
        End Property

        Public ReadOnly Property ScheduleNameColumn As DataColumn
            Get
                Return Columns("ScheduleName")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public ReadOnly Property NextExecutionColumn As DataColumn
            Get
                Return Columns("NextExecution")
            End Get
        End Property

        Public ReadOnly Property EventLogLevelColumn As DataColumn
            Get
                Return Columns("EventLogLevel")
            End Get
        End Property

        Public ReadOnly Property ExecIdColumn As DataColumn
            Get
                Return Columns("ExecId")
            End Get
        End Property

        Public ReadOnly Property LastStartedColumn As DataColumn
            Get
                Return Columns("LastStarted")
            End Get
        End Property

        Public Function NewSchedulesRow() As SchedulesRow
            ' A new row starts with every column DBNull, ScheduleType included, so the type must
            ' be set before RecordType can be read from it.
            Return CType(NewRow(), SchedulesRow)
        End Function

        Public Sub AddSchedulesRow(ByVal row As SchedulesRow)
            ' Rejects a duplicate or missing ScheduleId.
            Rows.Add(row)
        End Sub

        Public Function FindByScheduleId(ByVal ScheduleId As Integer) As SchedulesRow
            ' Returns Nothing when no schedule with this id is loaded.
            Return CType(Rows.Find(New Object() {ScheduleId}), SchedulesRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for Schedules, derived from StampedRow, so Flags comes from the base class.
    ''' </summary>
    Public Class SchedulesRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ScheduleId As Integer
            Get
                Return GetValue(Of Integer)("ScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("ScheduleId") = value
            End Set
        End Property

        Public Property ScheduleName As String
            Get
                Return GetValue(Of String)("ScheduleName")
            End Get
            Set(ByVal value As String)
                Me("ScheduleName") = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetValue(Of String)("Description")
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property

        ''' <summary>
        ''' Compare it with the enum through CType(row.ScheduleType, RecordType) = RecordType.Queue.
        ''' The Byte value converts directly.
        ''' </summary>
        Public Property ScheduleType As Byte
            Get
                Return GetValue(Of Byte)("ScheduleType")
            End Get
            Set(ByVal value As Byte)
                Me("ScheduleType") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the one-character string stored in the column.
        ''' </summary>
        Public Property Status As String
            Get
                Return GetValue(Of String)("Status")
            End Get
            Set(ByVal value As String)
                Me("Status") = value
            End Set
        End Property

        Public Property DesktopFolderId As Integer
            Get
                Return GetValue(Of Integer)("DesktopFolderId")
            End Get
            Set(ByVal value As Integer)
                Me("DesktopFolderId") = value
            End Set
        End Property

        Public Property PriorityId As Integer
            Get
                Return GetValue(Of Integer)("PriorityId")
            End Get
            Set(ByVal value As Integer)
                Me("PriorityId") = value
            End Set
        End Property

        Public Property SchedInterval As Byte
            Get
                Return GetValue(Of Byte)("SchedInterval")
            End Get
            Set(ByVal value As Byte)
                Me("SchedInterval") = value
            End Set
        End Property

        Public Property Weekdays As String
            Get
                Return GetValue(Of String)("Weekdays")
            End Get
            Set(ByVal value As String)
                Me("Weekdays") = value
            End Set
        End Property

        Public Property Days As String
            Get
                Return GetValue(Of String)("Days")
            End Get
            Set(ByVal value As String)
                Me("Days") = value
            End Set
        End Property

        Public Property Weeks As String
            Get
                Return GetValue(Of String)("Weeks")
            End Get
            Set(ByVal value As String)
                Me("Weeks") = value
            End Set
        End Property

        Public Property Months As String
            Get
                Return GetValue(Of String)("Months")
            End Get
            Set(ByVal value As String)
                Me("Months") = value
            End Set
        End Property

        ''' <summary>
        ''' RunTime comes back as the stored Double, with no conversion to a time of day.
        ''' </summary>
        Public Property RunTime As Double
            Get
                Return GetValue(Of Double)("RunTime")
            End Get
            Set(ByVal value As Double)
                Me("RunTime") = value
            End Set
        End Property

        Public Property Repeat As Byte
            Get
                Return GetValue(Of Byte)("Repeat")
            End Get
            Set(ByVal value As Byte)
                Me("Repeat") = value
            End Set
        End Property

        Public Property RepeatInterval As Double
            Get
                Return GetValue(Of Double)("RepeatInterval")
            End Get
            Set(ByVal value As Double)
                Me("RepeatInterval") = value
            End Set
        End Property

        Public Property RepeatUntil As Double
            Get
                Return GetValue(Of Double)("RepeatUntil")
            End Get
            Set(ByVal value As Double)
                Me("RepeatUntil") = value
            End Set
        End Property

        ''' <summary>
        ''' Terminate is a Date, while the repeat limit RepeatUntil is a Double.
        ''' </summary>
        Public Property Terminate As Date
            Get
                Return GetValue(Of Date)("Terminate")
            End Get
            Set(ByVal value As Date)
                Me("Terminate") = value
            End Set
        End Property

        Public Property NextExecution As Date
            Get
                Return GetValue(Of Date)("NextExecution")
            End Get
            Set(ByVal value As Date)
                Me("NextExecution") = value
            End Set
        End Property

        Public Property NextSchedExec As Date
            Get
                Return GetValue(Of Date)("NextSchedExec")
            End Get
            Set(ByVal value As Date)
                Me("NextSchedExec") = value
            End Set
        End Property

        Public Property FilterFileSize As Decimal
            Get
                Return GetValue(Of Decimal)("FilterFileSize")
            End Get
            Set(ByVal value As Decimal)
                Me("FilterFileSize") = value
            End Set
        End Property

        Public Property LoggingLevel As Short
            Get
                Return GetValue(Of Short)("LoggingLevel")
            End Get
            Set(ByVal value As Short)
                Me("LoggingLevel") = value
            End Set
        End Property

        Public Property EventLogLevel As Short
            Get
                Return GetValue(Of Short)("EventLogLevel")
            End Get
            Set(ByVal value As Short)
                Me("EventLogLevel") = value
            End Set
        End Property

        Public Property LogPath As String
            Get
                Return GetValue(Of String)("LogPath")
            End Get
            Set(ByVal value As String)
                Me("LogPath") = value
            End Set
        End Property

        Public Property AlertUserId As String
            Get
                Return GetValue(Of String)("AlertUserId")
            End Get
            Set(ByVal value As String)
                Me("AlertUserId") = value
            End Set
        End Property

        Public Property AlertThreshold As Short
            Get
                Return GetValue(Of Short)("AlertThreshold")
            End Get
            Set(ByVal value As Short)
                Me("AlertThreshold") = value
            End Set
        End Property

        Public Property RetryCount As Short
            Get
                Return GetValue(Of Short)("RetryCount")
            End Get
            Set(ByVal value As Short)
                Me("RetryCount") = value
            End Set
        End Property

        Public Property RetryWait As Double
            Get
                Return GetValue(Of Double)("RetryWait")
            End Get
            Set(ByVal value As Double)
                Me("RetryWait") = value
            End Set
        End Property

        Public Property FailCount As Short
            Get
                Return GetValue(Of Short)("FailCount")
            End Get
            Set(ByVal value As Short)
                Me("FailCount") = value
            End Set
        End Property

        Public Property ScriptOnStart As String
            Get
                Return GetValue(Of String)("ScriptOnStart")
            End Get
            Set(ByVal value As String)
                Me("ScriptOnStart") = value
            End Set
        End Property

        Public Property ScriptOnFinish As String
            Get
                Return GetValue(Of String)("ScriptOnFinish")
            End Get
            Set(ByVal value As String)
                Me("ScriptOnFinish") = value
            End Set
        End Property

        Public Property ScriptWait As Double
            Get
                Return GetValue(Of Double)("ScriptWait")
            End Get
            Set(ByVal value As Double)
                Me("ScriptWait") = value
            End Set
        End Property

        Public Property MaxErrorForScript As Short
            Get
                Return GetValue(Of Short)("MaxErrorForScript")
            End Get
            Set(ByVal value As Short)
                Me("MaxErrorForScript") = value
            End Set
        End Property

        Public Property SchedServer As String
            Get
                Return GetValue(Of String)("SchedServer")
            End Get
            Set(ByVal value As String)
                Me("SchedServer") = value
            End Set
        End Property

        Public Property SchedulerUsed As String
            Get
                Return GetValue(Of String)("SchedulerUsed")
            End Get
            Set(ByVal value As String)
                Me("SchedulerUsed") = value
            End Set
        End Property

        Public Property UserId As String
            Get
                Return GetValue(Of String)("UserId")
            End Get
            Set(ByVal value As String)
                Me("UserId") = value
            End Set
        End Property

        Public Property NextSecurityId As Integer
            Get
                Return GetValue(Of Integer)("NextSecurityId")
            End Get
            Set(ByVal value As Integer)
                Me("NextSecurityId") = value
            End Set
        End Property

        Public Property StatsResetInterval As Double
            Get
                Return GetValue(Of Double)("StatsResetInterval")
            End Get
            Set(ByVal value As Double)
                Me("StatsResetInterval") = value
            End Set
        End Property

        ''' <summary>
        ''' ExecId is a plain Integer and is not linked to the ExecId of the log tables.
        ''' </summary>
        Public Property ExecId As Integer
            Get
                Return GetValue(Of Integer)("ExecId")
            End Get
            Set(ByVal value As Integer)
                Me("ExecId") = value
            End Set
        End Property

        Public Property LastStarted As Date
            Get
                Return GetValue(Of Date)("LastStarted")
            End Get
            Set(ByVal value As Date)
                Me("LastStarted") = value
            End Set
        End Property

        Public Property LastCompleted As Date
            Get
                Return GetValue(Of Date)("LastCompleted")
            End Get
            Set(ByVal value As Date)
                Me("LastCompleted") = value
            End Set
        End Property

        Public Property LastDuration As Double
            Get
                Return GetValue(Of Double)("LastDuration")
            End Get
            Set(ByVal value As Double)
                Me("LastDuration") = value
            End Set
        End Property

        Public Property LastNumFiles As Integer
            Get
                Return GetValue(Of Integer)("LastNumFiles")
            End Get
            Set(ByVal value As Integer)
                Me("LastNumFiles") = value
            End Set
        End Property

        Public Property LastNumFilesScanned As Integer
            Get
                Return GetValue(Of Integer)("LastNumFilesScanned")
            End Get
            Set(ByVal value As Integer)
                Me("LastNumFilesScanned") = value
            End Set
        End Property

        Public Property LastBytesPerSecond As Double
            Get
                Return GetValue(Of Double)("LastBytesPerSecond")
            End Get
            Set(ByVal value As Double)
                Me("LastBytesPerSecond") = value
            End Set
        End Property

        Public Property BusyMachine As String
            Get
                Return GetValue(Of String)("BusyMachine")
            End Get
            Set(ByVal value As String)
                Me("BusyMachine") = value
            End Set
        End Property

        Public Property BusyProcessId As Integer
            Get
                Return GetValue(Of Integer)("BusyProcessId")
            End Get
            Set(ByVal value As Integer)
                Me("BusyProcessId") = value
            End Set
        End Property

        Public Property BusyAgentId As String
            Get
                Return GetValue(Of String)("BusyAgentId")
            End Get
            Set(ByVal value As String)
                Me("BusyAgentId") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Steps of schedules, keyed by ScheduleId, JobStep and RelationId. There is no FindBy
    ''' function, so Rows.Find takes those three values in that order.
    ''' </summary>
    Public Class JobDefinitionsDataTable
        Inherits DBTable(Of JobDefinitionsRow)

        Public Sub New()
            MyBase.New("JobDefinitions")
            Col("ScheduleId", GetType(Integer))
            ' JobStep is Short, which maps to smallint or SHORT.
            Col("JobStep", GetType(Short))
            Col("RelationId", GetType(Integer))
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            ' Because RelationId is part of the key, the same step number can appear once for each
            ' relation within one schedule.
            SetKey("ScheduleId", "JobStep", "RelationId")
        End Sub

        Public ReadOnly Property ScheduleIdColumn As DataColumn
            Get
                Return Columns("ScheduleId")
            End Get
        End Property

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewJobDefinitionsRow() As JobDefinitionsRow
            ' A new row starts with every column DBNull, so all three key columns must be set
            ' before the row is added.
            Return CType(NewRow(), JobDefinitionsRow)
        End Function

        Public Sub AddJobDefinitionsRow(ByVal row As JobDefinitionsRow)
            ' Rejects a row whose ScheduleId, JobStep and RelationId match an existing row.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for JobDefinitions, derived from StampedRow.
    ''' </summary>
    Public Class JobDefinitionsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ScheduleId As Integer
            Get
                Return GetValue(Of Integer)("ScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("ScheduleId") = value
            End Set
        End Property

        Public Property JobStep As Short
            Get
                Return GetValue(Of Short)("JobStep")
            End Get
            Set(ByVal value As Short)
                Me("JobStep") = value
            End Set
        End Property

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by ScheduleId and IntervalId. There is no FindBy function, so Rows.Find takes the two
    ''' values in that order.
    ''' </summary>
    Public Class MonitorIntervalsDataTable
        Inherits DBTable(Of MonitorIntervalsRow)

        Public Sub New()
            MyBase.New("MonitorIntervals")
            Col("ScheduleId", GetType(Integer))
            Col("IntervalId", GetType(Integer))
            Col("PriorityId", GetType(Integer))
            ' Weekdays is limited to 8 characters, as in Schedules.
            Col("Weekdays", GetType(String), 8)
            ' StartTime and EndTime are Double values rather than Date, so DDL gives float or
            ' DOUBLE.
            Col("StartTime", GetType(Double))
            Col("EndTime", GetType(Double))
            ' FilterFileSize is Decimal, which maps to money or CURRENCY.
            Col("FilterFileSize", GetType(Decimal))
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            ' Several intervals can belong to one schedule, each with its own IntervalId.
            SetKey("ScheduleId", "IntervalId")
        End Sub

        Public ReadOnly Property ScheduleIdColumn As DataColumn
            Get
                Return Columns("ScheduleId")
            End Get
        End Property

        Public ReadOnly Property StartTimeColumn As DataColumn
            Get
                Return Columns("StartTime")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewMonitorIntervalsRow() As MonitorIntervalsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), MonitorIntervalsRow)
        End Function

        Public Sub AddMonitorIntervalsRow(ByVal row As MonitorIntervalsRow)
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for MonitorIntervals, derived from StampedRow.
    ''' </summary>
    Public Class MonitorIntervalsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ScheduleId As Integer
            Get
                Return GetValue(Of Integer)("ScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("ScheduleId") = value
            End Set
        End Property

        Public Property IntervalId As Integer
            Get
                Return GetValue(Of Integer)("IntervalId")
            End Get
            Set(ByVal value As Integer)
                Me("IntervalId") = value
            End Set
        End Property

        Public Property PriorityId As Integer
            Get
                Return GetValue(Of Integer)("PriorityId")
            End Get
            Set(ByVal value As Integer)
                Me("PriorityId") = value
            End Set
        End Property

        Public Property Weekdays As String
            Get
                Return GetValue(Of String)("Weekdays")
            End Get
            Set(ByVal value As String)
                Me("Weekdays") = value
            End Set
        End Property

        Public Property StartTime As Double
            Get
                Return GetValue(Of Double)("StartTime")
            End Get
            Set(ByVal value As Double)
                Me("StartTime") = value
            End Set
        End Property

        Public Property EndTime As Double
            Get
                Return GetValue(Of Double)("EndTime")
            End Get
            Set(ByVal value As Double)
                Me("EndTime") = value
            End Set
        End Property

        Public Property FilterFileSize As Decimal
            Get
                Return GetValue(Of Decimal)("FilterFileSize")
            End Get
            Set(ByVal value As Decimal)
                Me("FilterFileSize") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Rules of a relation, keyed by RelationId and the Short RuleNumber. There is no FindBy
    ''' function, so Rows.Find takes the two values in that order.
    ''' </summary>
    Public Class RelationRulesDataTable
        Inherits DBTable(Of RelationRulesRow)

        Public Sub New()
            MyBase.New("RelationRules")
            Col("RelationId", GetType(Integer))
            Col("RuleNumber", GetType(Short))
            ' Method is Short here but Byte in FileActions, so a value above 255 fits this column
            ' but not that one.
            Col("Method", GetType(Short))
            ' SubDir and FileMask are long text above the 4000 limit, so DDL gives ntext or MEMO.
            Col("SubDir", GetType(String), 1073741823)
            Col("FileMask", GetType(String), 1073741823)
            ' DoSubs, SaveHistory and DateRelative are Boolean, which maps to bit.
            Col("DoSubs", GetType(Boolean))
            Col("SaveHistory", GetType(Boolean))
            ' The four attribute columns are plain Integers.
            Col("IncludeAttr", GetType(Integer))
            Col("ExcludeAttr", GetType(Integer))
            Col("ForceAttrOn", GetType(Integer))
            Col("ForceAttrOff", GetType(Integer))
            ' FilterFileSize and DeleteFileSize are Decimal, which maps to money or CURRENCY.
            Col("FilterFileSize", GetType(Decimal))
            Col("DeleteFileSize", GetType(Decimal))
            Col("DateRelative", GetType(Boolean))
            ' DateLow and DateHigh are Date columns.
            Col("DateLow", GetType(Date))
            Col("DateHigh", GetType(Date))
            Col("RetryBusyCount", GetType(Short))
            Col("RetryBusyWait", GetType(Double))
            ' ArchiveRuleId matches the first key column of ArchiveRules. ArchiveRules is keyed by
            ' ArchiveRuleId together with IntervalEnd, so one id can match several rows there.
            Col("ArchiveRuleId", GetType(Integer))
            Col("RestoreDate", GetType(Date))
            Col("Flags", GetType(Integer))
            ' Flags2 is a second Integer beside Flags. RelationRulesRow exposes Flags2 itself,
            ' while Flags comes from StampedRow.
            Col("Flags2", GetType(Integer))
            ' The four New/Migrated text columns allow 255 characters each.
            Col("NewShareName", GetType(String), 255)
            Col("NewUserName", GetType(String), 255)
            Col("NewGroupName", GetType(String), 255)
            Col("MigratedUserPassword", GetType(String), 255)
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' RuleNumber is Short in the key, so a value passed to Rows.Find should be a Short.
            SetKey("RelationId", "RuleNumber")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewRelationRulesRow() As RelationRulesRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), RelationRulesRow)
        End Function

        Public Sub AddRelationRulesRow(ByVal row As RelationRulesRow)
            ' Rejects a duplicate RelationId and RuleNumber pair.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for RelationRules, derived from StampedRow.
    ''' </summary>
    Public Class RelationRulesRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property RuleNumber As Short
            Get
                Return GetValue(Of Short)("RuleNumber")
            End Get
            Set(ByVal value As Short)
                Me("RuleNumber") = value
            End Set
        End Property

        ''' <summary>
        ''' Read as Short. Copying it into FileActionsRow.Method needs a conversion to Byte.
        ''' </summary>
        Public Property Method As Short
            Get
                Return GetValue(Of Short)("Method")
            End Get
            Set(ByVal value As Short)
                Me("Method") = value
            End Set
        End Property

        Public Property SubDir As String
            Get
                Return GetValue(Of String)("SubDir")
            End Get
            Set(ByVal value As String)
                Me("SubDir") = value
            End Set
        End Property

        Public Property FileMask As String
            Get
                Return GetValue(Of String)("FileMask")
            End Get
            Set(ByVal value As String)
                Me("FileMask") = value
            End Set
        End Property

        Public Property DoSubs As Boolean
            Get
                Return GetValue(Of Boolean)("DoSubs")
            End Get
            Set(ByVal value As Boolean)
                Me("DoSubs") = value
            End Set
        End Property

        Public Property SaveHistory As Boolean
            Get
                Return GetValue(Of Boolean)("SaveHistory")
            End Get
            Set(ByVal value As Boolean)
                Me("SaveHistory") = value
            End Set
        End Property

        Public Property IncludeAttr As Integer
            Get
                Return GetValue(Of Integer)("IncludeAttr")
            End Get
            Set(ByVal value As Integer)
                Me("IncludeAttr") = value
            End Set
        End Property

        Public Property ExcludeAttr As Integer
            Get
                Return GetValue(Of Integer)("ExcludeAttr")
            End Get
            Set(ByVal value As Integer)
                Me("ExcludeAttr") = value
            End Set
        End Property

        Public Property ForceAttrOn As Integer
            Get
                Return GetValue(Of Integer)("ForceAttrOn")
            End Get
            Set(ByVal value As Integer)
                Me("ForceAttrOn") = value
            End Set
        End Property

        Public Property ForceAttrOff As Integer
            Get
                Return GetValue(Of Integer)("ForceAttrOff")
            End Get
            Set(ByVal value As Integer)
                Me("ForceAttrOff") = value
            End Set
        End Property

        Public Property FilterFileSize As Decimal
            Get
                Return GetValue(Of Decimal)("FilterFileSize")
            End Get
            Set(ByVal value As Decimal)
                Me("FilterFileSize") = value
            End Set
        End Property

        Public Property DeleteFileSize As Decimal
            Get
                Return GetValue(Of Decimal)("DeleteFileSize")
            End Get
            Set(ByVal value As Decimal)
                Me("DeleteFileSize") = value
            End Set
        End Property

        Public Property DateRelative As Boolean
            Get
                Return GetValue(Of Boolean)("DateRelative")
            End Get
            Set(ByVal value As Boolean)
                Me("DateRelative") = value
            End Set
        End Property

        Public Property DateLow As Date
            Get
                Return GetValue(Of Date)("DateLow")
            End Get
            Set(ByVal value As Date)
                Me("DateLow") = value
            End Set
        End Property

        Public Property DateHigh As Date
            Get
                Return GetValue(Of Date)("DateHigh")
            End Get
            Set(ByVal value As Date)
                Me("DateHigh") = value
            End Set
        End Property

        Public Property RetryBusyCount As Short
            Get
                Return GetValue(Of Short)("RetryBusyCount")
            End Get
            Set(ByVal value As Short)
                Me("RetryBusyCount") = value
            End Set
        End Property

        Public Property RetryBusyWait As Double
            Get
                Return GetValue(Of Double)("RetryBusyWait")
            End Get
            Set(ByVal value As Double)
                Me("RetryBusyWait") = value
            End Set
        End Property

        Public Property ArchiveRuleId As Integer
            Get
                Return GetValue(Of Integer)("ArchiveRuleId")
            End Get
            Set(ByVal value As Integer)
                Me("ArchiveRuleId") = value
            End Set
        End Property

        Public Property RestoreDate As Date
            Get
                Return GetValue(Of Date)("RestoreDate")
            End Get
            Set(ByVal value As Date)
                Me("RestoreDate") = value
            End Set
        End Property

        Public Property Flags2 As Integer
            Get
                Return GetValue(Of Integer)("Flags2")
            End Get
            Set(ByVal value As Integer)
                Me("Flags2") = value
            End Set
        End Property

        Public Property NewShareName As String
            Get
                Return GetValue(Of String)("NewShareName")
            End Get
            Set(ByVal value As String)
                Me("NewShareName") = value
            End Set
        End Property

        Public Property NewUserName As String
            Get
                Return GetValue(Of String)("NewUserName")
            End Get
            Set(ByVal value As String)
                Me("NewUserName") = value
            End Set
        End Property

        Public Property NewGroupName As String
            Get
                Return GetValue(Of String)("NewGroupName")
            End Get
            Set(ByVal value As String)
                Me("NewGroupName") = value
            End Set
        End Property

        Public Property MigratedUserPassword As String
            Get
                Return GetValue(Of String)("MigratedUserPassword")
            End Get
            Set(ByVal value As String)
                Me("MigratedUserPassword") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Joins rules to roots, keyed by RelationId, RootNumber and RuleNumber. The key puts
    ''' RootNumber before RuleNumber, although the columns add RuleNumber first, so Rows.Find takes
    ''' (RelationId, RootNumber, RuleNumber).
    ''' </summary>
    Public Class RelationRulePathsDataTable
        Inherits DBTable(Of RelationRulePathsRow)

        Public Sub New()
            MyBase.New("RelationRulePaths")
            Col("RelationId", GetType(Integer))
            Col("RuleNumber", GetType(Short))
            Col("RootNumber", GetType(Short))
            ' Action is Byte, which maps to tinyint or BYTE.
            Col("Action", GetType(Byte))
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            SetKey("RelationId", "RootNumber", "RuleNumber")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property ActionColumn As DataColumn
            Get
                Return Columns("Action")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewRelationRulePathsRow() As RelationRulePathsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), RelationRulePathsRow)
        End Function

        Public Sub AddRelationRulePathsRow(ByVal row As RelationRulePathsRow)
            ' Rejects a duplicate three-part key.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for RelationRulePaths, derived from StampedRow.
    ''' </summary>
    Public Class RelationRulePathsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property RuleNumber As Short
            Get
                Return GetValue(Of Short)("RuleNumber")
            End Get
            Set(ByVal value As Short)
                Me("RuleNumber") = value
            End Set
        End Property

        Public Property RootNumber As Short
            Get
                Return GetValue(Of Short)("RootNumber")
            End Get
            Set(ByVal value As Short)
                Me("RootNumber") = value
            End Set
        End Property

        Public Property Action As Byte
            Get
                Return GetValue(Of Byte)("Action")
            End Get
            Set(ByVal value As Byte)
                Me("Action") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by PriorityId, the value that RelationRoots, Schedules and MonitorIntervals store in
    ''' their PriorityId columns without a DataRelation.
    ''' </summary>
    Public Class PriorityDefinitionsDataTable
        Inherits DBTable(Of PriorityDefinitionsRow)

        Public Sub New()
            MyBase.New("PriorityDefinitions")
            Col("PriorityId", GetType(Integer))
            Col("PriorityName", GetType(String), 254)
            ' TaskPriority and NumThreads are Integer columns.
            Col("TaskPriority", GetType(Integer))
            ' MaxNetLoad is Byte, so it holds 0 to 255.
            Col("MaxNetLoad", GetType(Byte))
            ' EventDelay is Double.
            Col("EventDelay", GetType(Double))
            Col("NumThreads", GetType(Integer))
            Col("Flags", GetType(Integer))
            ' UseQOS is Boolean. The seven Integer columns that follow are stored side by side
            ' with it.
            Col("UseQOS", GetType(Boolean))
            Col("ServiceType", GetType(Integer))
            Col("TokenRate", GetType(Integer))
            Col("TokenBucketSize", GetType(Integer))
            Col("PeakBandwidth", GetType(Integer))
            Col("Latency", GetType(Integer))
            Col("DelayVariation", GetType(Integer))
            Col("MaxSduSize", GetType(Integer))
            Col("MinPolicedSize", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' PriorityId is the single key column, used by FindByPriorityId.
            SetKey("PriorityId")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewPriorityDefinitionsRow() As PriorityDefinitionsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), PriorityDefinitionsRow)
        End Function

        Public Sub AddPriorityDefinitionsRow(ByVal row As PriorityDefinitionsRow)
            ' Rejects a duplicate or missing PriorityId.
            Rows.Add(row)
        End Sub

        Public Function FindByPriorityId(ByVal PriorityId As Integer) As PriorityDefinitionsRow
            ' Returns Nothing when the id is absent.
            Return CType(Rows.Find(New Object() {PriorityId}), PriorityDefinitionsRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for PriorityDefinitions, derived from StampedRow.
    ''' </summary>
    Public Class PriorityDefinitionsRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property PriorityId As Integer
            Get
                Return GetValue(Of Integer)("PriorityId")
            End Get
            Set(ByVal value As Integer)
                Me("PriorityId") = value
            End Set
        End Property

        Public Property PriorityName As String
            Get
                Return GetValue(Of String)("PriorityName")
            End Get
            Set(ByVal value As String)
                Me("PriorityName") = value
            End Set
        End Property

        Public Property TaskPriority As Integer
            Get
                Return GetValue(Of Integer)("TaskPriority")
            End Get
            Set(ByVal value As Integer)
                Me("TaskPriority") = value
            End Set
        End Property

        Public Property MaxNetLoad As Byte
            Get
                Return GetValue(Of Byte)("MaxNetLoad")
            End Get
            Set(ByVal value As Byte)
                Me("MaxNetLoad") = value
            End Set
        End Property

        Public Property EventDelay As Double
            Get
                Return GetValue(Of Double)("EventDelay")
            End Get
            Set(ByVal value As Double)
                Me("EventDelay") = value
            End Set
        End Property

        Public Property NumThreads As Integer
            Get
                Return GetValue(Of Integer)("NumThreads")
            End Get
            Set(ByVal value As Integer)
                Me("NumThreads") = value
            End Set
        End Property

        Public Property UseQOS As Boolean
            Get
                Return GetValue(Of Boolean)("UseQOS")
            End Get
            Set(ByVal value As Boolean)
                Me("UseQOS") = value
            End Set
        End Property

        Public Property ServiceType As Integer
            Get
                Return GetValue(Of Integer)("ServiceType")
            End Get
            Set(ByVal value As Integer)
                Me("ServiceType") = value
            End Set
        End Property

        Public Property TokenRate As Integer
            Get
                Return GetValue(Of Integer)("TokenRate")
            End Get
            Set(ByVal value As Integer)
                Me("TokenRate") = value
            End Set
        End Property

        Public Property TokenBucketSize As Integer
            Get
                Return GetValue(Of Integer)("TokenBucketSize")
            End Get
            Set(ByVal value As Integer)
                Me("TokenBucketSize") = value
            End Set
        End Property

        Public Property PeakBandwidth As Integer
            Get
                Return GetValue(Of Integer)("PeakBandwidth")
            End Get
            Set(ByVal value As Integer)
                Me("PeakBandwidth") = value
            End Set
        End Property

        Public Property Latency As Integer
            Get
                Return GetValue(Of Integer)("Latency")
            End Get
            Set(ByVal value As Integer)
                Me("Latency") = value
            End Set
        End Property

        Public Property DelayVariation As Integer
            Get
                Return GetValue(Of Integer)("DelayVariation")
            End Get
            Set(ByVal value As Integer)
                Me("DelayVariation") = value
            End Set
        End Property

        Public Property MaxSduSize As Integer
            Get
                Return GetValue(Of Integer)("MaxSduSize")
            End Get
            Set(ByVal value As Integer)
                Me("MaxSduSize") = value
            End Set
        End Property

        Public Property MinPolicedSize As Integer
            Get
                Return GetValue(Of Integer)("MinPolicedSize")
            End Get
            Set(ByVal value As Integer)
                Me("MinPolicedSize") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by ArchiveRuleId and the Double IntervalEnd, so one rule id can have several rows that
    ''' differ in IntervalEnd.
    ''' </summary>
    Public Class ArchiveRulesDataTable
        Inherits DBTable(Of ArchiveRulesRow)

        Public Sub New()
            MyBase.New("ArchiveRules")
            Col("ArchiveRuleId", GetType(Integer))
            ' IntervalEnd is part of the key and is a Double. Rows.Find compares it exactly, so a
            ' value computed differently, for example 0.1 + 0.2 against 0.3, does not find the
            ' row.
            Col("IntervalEnd", GetType(Double))
            Col("ArchiveRuleName", GetType(String), 254)
            Col("MaxVersions", GetType(Integer))
            Col("MaxDailyVersions", GetType(Integer))
            ' ArchiveRetention is Double, while MaxVersions and MaxDailyVersions are Integers.
            Col("ArchiveRetention", GetType(Double))
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' The key order is ArchiveRuleId, then IntervalEnd.
            SetKey("ArchiveRuleId", "IntervalEnd")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewArchiveRulesRow() As ArchiveRulesRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), ArchiveRulesRow)
        End Function

        Public Sub AddArchiveRulesRow(ByVal row As ArchiveRulesRow)
            ' Rejects a duplicate ArchiveRuleId and IntervalEnd pair.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for ArchiveRules, derived from StampedRow.
    ''' </summary>
    Public Class ArchiveRulesRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ArchiveRuleId As Integer
            Get
                Return GetValue(Of Integer)("ArchiveRuleId")
            End Get
            Set(ByVal value As Integer)
                Me("ArchiveRuleId") = value
            End Set
        End Property

        Public Property IntervalEnd As Double
            Get
                Return GetValue(Of Double)("IntervalEnd")
            End Get
            Set(ByVal value As Double)
                Me("IntervalEnd") = value
            End Set
        End Property

        Public Property ArchiveRuleName As String
            Get
                Return GetValue(Of String)("ArchiveRuleName")
            End Get
            Set(ByVal value As String)
                Me("ArchiveRuleName") = value
            End Set
        End Property

        Public Property MaxVersions As Integer
            Get
                Return GetValue(Of Integer)("MaxVersions")
            End Get
            Set(ByVal value As Integer)
                Me("MaxVersions") = value
            End Set
        End Property

        Public Property MaxDailyVersions As Integer
            Get
                Return GetValue(Of Integer)("MaxDailyVersions")
            End Get
            Set(ByVal value As Integer)
                Me("MaxDailyVersions") = value
            End Set
        End Property

        Public Property ArchiveRetention As Double
            Get
                Return GetValue(Of Double)("ArchiveRetention")
            End Get
            Set(ByVal value As Double)
                Me("ArchiveRetention") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by the string AlertName, with no FindBy function. Rows.Find(New Object() {name}) looks
    ''' a name up, and with the default case-insensitive comparison "Ops" and "OPS" count as the
    ''' same key.
    ''' </summary>
    Public Class AlertDataDataTable
        Inherits DBTable(Of AlertDataRow)

        Public Sub New()
            MyBase.New("AlertData")
            Col("AlertName", GetType(String), 254)
            ' AlertAddress and AlertProfile allow 254 characters each.
            Col("AlertAddress", GetType(String), 254)
            Col("AlertProfile", GetType(String), 254)
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 255)
            SetKey("AlertName")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewAlertDataRow() As AlertDataRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), AlertDataRow)
        End Function

        Public Sub AddAlertDataRow(ByVal row As AlertDataRow)
            ' Rejects a duplicate or missing AlertName.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for AlertData, derived from StampedRow.
    ''' </summary>
    Public Class AlertDataRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property AlertName As String
            Get
                Return GetValue(Of String)("AlertName")
            End Get
            Set(ByVal value As String)
                Me("AlertName") = value
            End Set
        End Property

        Public Property AlertAddress As String
            Get
                Return GetValue(Of String)("AlertAddress")
            End Get
            Set(ByVal value As String)
                Me("AlertAddress") = value
            End Set
        End Property

        Public Property AlertProfile As String
            Get
                Return GetValue(Of String)("AlertProfile")
            End Get
            Set(ByVal value As String)
                Me("AlertProfile") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by the string ProfileId. FindByProfileId looks a profile up, and the key check treats
    ''' names that differ only in case as duplicates under the default setting.
    ''' </summary>
    Public Class SmtpProfilesDataTable
        Inherits DBTable(Of SmtpProfilesRow)

        Public Sub New()
            MyBase.New("SmtpProfiles")
            Col("ProfileId", GetType(String), 254)
            Col("SmtpAddress", GetType(String), 254)
            ' SmtpPort is an Integer column, while every other non-stamp column of this table is a
            ' 254-character string.
            Col("SmtpPort", GetType(Integer))
            Col("SenderName", GetType(String), 254)
            Col("SenderAddress", GetType(String), 254)
            Col("ReplyAddress", GetType(String), 254)
            Col("ConnectionName", GetType(String), 254)
            Col("ConnectionName2", GetType(String), 254)
            ' SmtpRegister1 and SmtpRegister2 are the only columns of this table with Is...Null
            ' functions on the row.
            Col("SmtpRegister1", GetType(String), 254)
            Col("SmtpRegister2", GetType(String), 254)
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            SetKey("ProfileId")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewSmtpProfilesRow() As SmtpProfilesRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), SmtpProfilesRow)
        End Function

        Public Sub AddSmtpProfilesRow(ByVal row As SmtpProfilesRow)
            ' Rejects a duplicate or missing ProfileId.
            Rows.Add(row)
        End Sub

        Public Function FindByProfileId(ByVal ProfileId As String) As SmtpProfilesRow
            ' Returns Nothing when the profile is absent.
            Return CType(Rows.Find(New Object() {ProfileId}), SmtpProfilesRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for SmtpProfiles, derived from StampedRow.
    ''' </summary>
    Public Class SmtpProfilesRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ProfileId As String
            Get
                Return GetValue(Of String)("ProfileId")
            End Get
            Set(ByVal value As String)
                Me("ProfileId") = value
            End Set
        End Property

        Public Property SmtpAddress As String
            Get
                Return GetValue(Of String)("SmtpAddress")
            End Get
            Set(ByVal value As String)
                Me("SmtpAddress") = value
            End Set
        End Property

        Public Property SmtpPort As Integer
            Get
                Return GetValue(Of Integer)("SmtpPort")
            End Get
            Set(ByVal value As Integer)
                Me("SmtpPort") = value
            End Set
        End Property

        Public Property SenderName As String
            Get
                Return GetValue(Of String)("SenderName")
            End Get
            Set(ByVal value As String)
                Me("SenderName") = value
            End Set
        End Property

        Public Property SenderAddress As String
            Get
                Return GetValue(Of String)("SenderAddress")
            End Get
            Set(ByVal value As String)
                Me("SenderAddress") = value
            End Set
        End Property

        Public Property ReplyAddress As String
            Get
                Return GetValue(Of String)("ReplyAddress")
            End Get
            Set(ByVal value As String)
                Me("ReplyAddress") = value
            End Set
        End Property

        Public Property ConnectionName As String
            Get
                Return GetValue(Of String)("ConnectionName")
            End Get
            Set(ByVal value As String)
                Me("ConnectionName") = value
            End Set
        End Property

        Public Property ConnectionName2 As String
            Get
                Return GetValue(Of String)("ConnectionName2")
            End Get
            Set(ByVal value As String)
                Me("ConnectionName2") = value
            End Set
        End Property

        Public Property SmtpRegister1 As String
            Get
                Return GetValue(Of String)("SmtpRegister1")
            End Get
            Set(ByVal value As String)
                Me("SmtpRegister1") = value
            End Set
        End Property

        Public Function IsSmtpRegister1Null() As Boolean
            ' Call this before reading SmtpRegister1, since the getter throws on DBNull. IsNull
            ' reports only DBNull.
            Return IsNull("SmtpRegister1")
        End Function

        Public Property SmtpRegister2 As String
            Get
                Return GetValue(Of String)("SmtpRegister2")
            End Get
            Set(ByVal value As String)
                Me("SmtpRegister2") = value
            End Set
        End Property

        Public Function IsSmtpRegister2Null() As Boolean
            ' The same test for SmtpRegister2, needed before reading that property.
            Return IsNull("SmtpRegister2")
        End Function
    End Class

    ''' <summary>
    ''' Keyed by the Integer FtpProfileID, the value RootPaths.FtpProfileID stores. RootPaths starts
    ''' that column at 0, so 0 is what a root holds until a profile id is written.
    ''' </summary>
    Public Class FtpProfilesDataTable
        Inherits DBTable(Of FtpProfilesRow)

        Public Sub New()
            MyBase.New("FtpProfiles")
            Col("FtpProfileID", GetType(Integer))
            Col("ProfileName", GetType(String), 254)
            Col("ConnectionType", GetType(Integer))
            Col("HostName", GetType(String), 254)
            Col("Port", GetType(Integer))
            ' Passive and UseClearCommandChannel are Boolean, which maps to bit.
            Col("Passive", GetType(Boolean))
            Col("FtpSecurity", GetType(Integer))
            Col("UseClearCommandChannel", GetType(Boolean))
            ' TlsProtocols, TlsCipherSuites, CertificateStoreLocation, CertificateStoreName and
            ' ProxyType are plain Integers. No values for them are defined here.
            Col("TlsProtocols", GetType(Integer))
            Col("TlsCipherSuites", GetType(Integer))
            ' SSHFingerPrint and CertificateHash are long text above the 4000 limit, so DDL gives
            ' ntext or MEMO.
            Col("SSHFingerPrint", GetType(String), 1073741823)
            Col("CertificatePath", GetType(String), 254)
            ' CertificatePassword is limited to 50 characters, and a longer value throws on
            ' assignment.
            Col("CertificatePassword", GetType(String), 50)
            Col("CertificateHash", GetType(String), 1073741823)
            Col("CertificateStoreLocation", GetType(Integer))
            Col("CertificateStoreName", GetType(Integer))
            Col("ProxyType", GetType(Integer))
            Col("ProxyName", GetType(String), 254)
            ' ProxyPort is an Integer that starts as DBNull, which is why the row has
            ' IsProxyPortNull.
            Col("ProxyPort", GetType(Integer))
            Col("ProxyUserName", GetType(String), 254)
            Col("ProxyPassword", GetType(String), 254)
            Col("ProxyBypass", GetType(String), 254)
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            ' FtpProfileID is the single key column, used by FindByFtpProfileID.
            SetKey("FtpProfileID")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewFtpProfilesRow() As FtpProfilesRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), FtpProfilesRow)
        End Function

        Public Sub AddFtpProfilesRow(ByVal row As FtpProfilesRow)
            ' Rejects a duplicate or missing FtpProfileID.
            Rows.Add(row)
        End Sub

        Public Function FindByFtpProfileID(ByVal FtpProfileID As Integer) As FtpProfilesRow
            ' Returns Nothing when the id is absent, for example for the 0 that a fresh RootPaths
            ' row holds, unless a profile with id 0 is loaded.
            Return CType(Rows.Find(New Object() {FtpProfileID}), FtpProfilesRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for FtpProfiles, derived from StampedRow.
    ''' </summary>
    Public Class FtpProfilesRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property FtpProfileID As Integer
            Get
                Return GetValue(Of Integer)("FtpProfileID")
            End Get
            Set(ByVal value As Integer)
                Me("FtpProfileID") = value
            End Set
        End Property

        Public Property ProfileName As String
            Get
                Return GetValue(Of String)("ProfileName")
            End Get
            Set(ByVal value As String)
                Me("ProfileName") = value
            End Set
        End Property

        Public Property ConnectionType As Integer
            Get
                Return GetValue(Of Integer)("ConnectionType")
            End Get
            Set(ByVal value As Integer)
                Me("ConnectionType") = value
            End Set
        End Property

        Public Property HostName As String
            Get
                Return GetValue(Of String)("HostName")
            End Get
            Set(ByVal value As String)
                Me("HostName") = value
            End Set
        End Property

        Public Property Port As Integer
            Get
                Return GetValue(Of Integer)("Port")
            End Get
            Set(ByVal value As Integer)
                Me("Port") = value
            End Set
        End Property

        Public Property Passive As Boolean
            Get
                Return GetValue(Of Boolean)("Passive")
            End Get
            Set(ByVal value As Boolean)
                Me("Passive") = value
            End Set
        End Property

        Public Property FtpSecurity As Integer
            Get
                Return GetValue(Of Integer)("FtpSecurity")
            End Get
            Set(ByVal value As Integer)
                Me("FtpSecurity") = value
            End Set
        End Property

        Public Property UseClearCommandChannel As Boolean
            Get
                Return GetValue(Of Boolean)("UseClearCommandChannel")
            End Get
            Set(ByVal value As Boolean)
                Me("UseClearCommandChannel") = value
            End Set
        End Property

        Public Property TlsProtocols As Integer
            Get
                Return GetValue(Of Integer)("TlsProtocols")
            End Get
            Set(ByVal value As Integer)
                Me("TlsProtocols") = value
            End Set
        End Property

        Public Property TlsCipherSuites As Integer
            Get
                Return GetValue(Of Integer)("TlsCipherSuites")
            End Get
            Set(ByVal value As Integer)
                Me("TlsCipherSuites") = value
            End Set
        End Property

        Public Property SSHFingerPrint As String
            Get
                Return GetValue(Of String)("SSHFingerPrint")
            End Get
            Set(ByVal value As String)
                Me("SSHFingerPrint") = value
            End Set
        End Property

        Public Property CertificatePath As String
            Get
                Return GetValue(Of String)("CertificatePath")
            End Get
            Set(ByVal value As String)
                Me("CertificatePath") = value
            End Set
        End Property

        Public Property CertificatePassword As String
            Get
                Return GetValue(Of String)("CertificatePassword")
            End Get
            Set(ByVal value As String)
                Me("CertificatePassword") = value
            End Set
        End Property

        Public Property CertificateHash As String
            Get
                Return GetValue(Of String)("CertificateHash")
            End Get
            Set(ByVal value As String)
                Me("CertificateHash") = value
            End Set
        End Property

        Public Property CertificateStoreLocation As Integer
            Get
                Return GetValue(Of Integer)("CertificateStoreLocation")
            End Get
            Set(ByVal value As Integer)
                Me("CertificateStoreLocation") = value
            End Set
        End Property

        Public Property CertificateStoreName As Integer
            Get
                Return GetValue(Of Integer)("CertificateStoreName")
            End Get
            Set(ByVal value As Integer)
                Me("CertificateStoreName") = value
            End Set
        End Property

        Public Property ProxyType As Integer
            Get
                Return GetValue(Of Integer)("ProxyType")
            End Get
            Set(ByVal value As Integer)
                Me("ProxyType") = value
            End Set
        End Property

        Public Property ProxyName As String
            Get
                Return GetValue(Of String)("ProxyName")
            End Get
            Set(ByVal value As String)
                Me("ProxyName") = value
            End Set
        End Property

        Public Property ProxyPort As Integer
            Get
                Return GetValue(Of Integer)("ProxyPort")
            End Get
            Set(ByVal value As Integer)
                Me("ProxyPort") = value
            End Set
        End Property

        Public Function IsProxyPortNull() As Boolean
            ' Test this before reading ProxyPort, whose getter throws on DBNull.
            Return IsNull("ProxyPort")
        End Function

        Public Property ProxyUserName As String
            Get
                Return GetValue(Of String)("ProxyUserName")
            End Get
            Set(ByVal value As String)
                Me("ProxyUserName") = value
            End Set
        End Property

        Public Property ProxyPassword As String
            Get
                Return GetValue(Of String)("ProxyPassword")
            End Get
            Set(ByVal value As String)
                Me("ProxyPassword") = value
            End Set
        End Property

        Public Property ProxyBypass As String
            Get
                Return GetValue(Of String)("ProxyBypass")
            End Get
            Set(ByVal value As String)
                Me("ProxyBypass") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by the string Serial.
    ''' </summary>
    Public Class LicensesDataTable
        Inherits DBTable(Of LicensesRow)

        Public Sub New()
            MyBase.New("Licenses")
            Col("Serial", GetType(String), 254)
            ' License is long text above the 4000 limit, so DDL gives ntext or MEMO.
            Col("License", GetType(String), 1073741823)
            Col("Flags", GetType(Integer))
            Col("LastAlterDate", GetType(Date))
            Col("LastAlterUser", GetType(String), 254)
            SetKey("Serial")
        End Sub

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewLicensesRow() As LicensesRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), LicensesRow)
        End Function

        Public Sub AddLicensesRow(ByVal row As LicensesRow)
            ' Rejects a duplicate or missing Serial.
            Rows.Add(row)
        End Sub

        Public Function FindBySerial(ByVal Serial As String) As LicensesRow
            ' Returns Nothing when the serial is absent.
            Return CType(Rows.Find(New Object() {Serial}), LicensesRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for Licenses, derived from StampedRow.
    ''' </summary>
    Public Class LicensesRow
        Inherits StampedRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property Serial As String
            Get
                Return GetValue(Of String)("Serial")
            End Get
            Set(ByVal value As String)
                Me("Serial") = value
            End Set
        End Property

        Public Property License As String
            Get
                Return GetValue(Of String)("License")
            End Get
            Set(ByVal value As String)
                Me("License") = value
            End Set
        End Property

        Public Sub SetLicenseNull()
            ' After this call the License getter throws a StrongTypingException until a value is
            ' written again. The row stays valid, because License is not in the key.
            Me("License") = DBNull.Value
        End Sub
    End Class

    ''' <summary>
    ''' Keyed by four columns: AgentGUID, AgentPgmID, Computer and Logon. Its rows derive from DBRow
    ''' and carry Flags without the stamp columns.
    ''' </summary>
    Public Class AgentLogonsDataTable
        Inherits DBTable(Of AgentLogonsRow)

        Public Sub New()
            MyBase.New("AgentLogons")
            Col("AgentPgmID", GetType(Integer))
            Col("Computer", GetType(String), 254)
            Col("AgentGUID", GetType(String), 254)
            ' AgentIPAddr allows 50 characters, AgentGUID and Computer allow 254.
            Col("AgentIPAddr", GetType(String), 50)
            Col("AgentPort", GetType(Integer))
            Col("ExecId", GetType(Integer))
            ' Logon is part of the key, so the same agent on the same computer can have one row
            ' per logon time. Logoff is not in the key and may stay DBNull.
            Col("Logon", GetType(Date))
            Col("Logoff", GetType(Date))
            Col("Flags", GetType(Integer))
            ' With no FindBy function, Rows.Find takes the values in key order AgentGUID,
            ' AgentPgmID, Computer, Logon, which differs from the order in which the columns are
            ' added.
            SetKey("AgentGUID", "AgentPgmID", "Computer", "Logon")
        End Sub

        Public ReadOnly Property AgentGUIDColumn As DataColumn
            Get
                Return Columns("AgentGUID")
            End Get
        End Property

        Public ReadOnly Property AgentPortColumn As DataColumn
            Get
                Return Columns("AgentPort")
            End Get
        End Property

        Public ReadOnly Property ExecIdColumn As DataColumn
            Get
                Return Columns("ExecId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewAgentLogonsRow() As AgentLogonsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), AgentLogonsRow)
        End Function

        Public Sub AddAgentLogonsRow(ByVal row As AgentLogonsRow)
            ' Rejects a row whose four key values match an existing row.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for AgentLogons. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class AgentLogonsRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property AgentPgmID As Integer
            Get
                Return GetValue(Of Integer)("AgentPgmID")
            End Get
            Set(ByVal value As Integer)
                Me("AgentPgmID") = value
            End Set
        End Property

        Public Property Computer As String
            Get
                Return GetValue(Of String)("Computer")
            End Get
            Set(ByVal value As String)
                Me("Computer") = value
            End Set
        End Property

        Public Property AgentGUID As String
            Get
                Return GetValue(Of String)("AgentGUID")
            End Get
            Set(ByVal value As String)
                Me("AgentGUID") = value
            End Set
        End Property

        Public Property AgentIPAddr As String
            Get
                Return GetValue(Of String)("AgentIPAddr")
            End Get
            Set(ByVal value As String)
                Me("AgentIPAddr") = value
            End Set
        End Property

        Public Property AgentPort As Integer
            Get
                Return GetValue(Of Integer)("AgentPort")
            End Get
            Set(ByVal value As Integer)
                Me("AgentPort") = value
            End Set
        End Property

        Public Property ExecId As Integer
            Get
                Return GetValue(Of Integer)("ExecId")
            End Get
            Set(ByVal value As Integer)
                Me("ExecId") = value
            End Set
        End Property

        Public Property Logon As Date
            Get
                Return GetValue(Of Date)("Logon")
            End Get
            Set(ByVal value As Date)
                Me("Logon") = value
            End Set
        End Property

        ''' <summary>
        ''' Reading Logoff on a row that was never given a logoff time throws, so test
        ''' row.IsNull("Logoff") first.
        ''' </summary>
        Public Property Logoff As Date
            Get
                Return GetValue(Of Date)("Logoff")
            End Get
            Set(ByVal value As Date)
                Me("Logoff") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by the string QID, which is limited to 38 characters.
    ''' </summary>
    Public Class QueueDataTable
        Inherits DBTable(Of QueueRow)

        Public Sub New()
            MyBase.New("Queue")
            Col("QID", GetType(String), 38)
            ' QRunTime is a Date column.
            Col("QRunTime", GetType(Date))
            Col("EventType", GetType(Short))
            Col("RelationId", GetType(Integer))
            ' RootIdx is Short, the underlying type of SourceIdx, so CType(row.RootIdx, SourceIdx)
            ' = SourceIdx.SourceIdx1 compares it directly.
            Col("RootIdx", GetType(Short))
            Col("MonitorId", GetType(Integer))
            ' QItemSubPath and QItemSubPath4 allow 255 characters, while QItemSubPath2 and
            ' QItemSubPath3 allow 254.
            Col("QItemSubPath", GetType(String), 255)
            Col("QItemSubPath2", GetType(String), 254)
            Col("QItemSubPath3", GetType(String), 254)
            Col("QItemSubPath4", GetType(String), 255)
            Col("Flags", GetType(Integer))
            ' FileRetries and OpenRetries are NotNullZero. A new queue row reads 0 for both, and
            ' DDL gives "int NOT NULL DEFAULT 0".
            Col("FileRetries", GetType(Integer), -1, True)
            Col("OpenRetries", GetType(Integer), -1, True)
            ' QID is the single key column, but no FindBy function exists. Rows.Find(New Object()
            ' {qid}) looks an entry up.
            SetKey("QID")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewQueueRow() As QueueRow
            ' A new row has FileRetries and OpenRetries at 0 and every other column DBNull.
            Return CType(NewRow(), QueueRow)
        End Function

        Public Sub AddQueueRow(ByVal row As QueueRow)
            ' Rejects a duplicate or missing QID.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for Queue. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class QueueRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property QID As String
            Get
                Return GetValue(Of String)("QID")
            End Get
            Set(ByVal value As String)
                Me("QID") = value
            End Set
        End Property

        Public Property QRunTime As Date
            Get
                Return GetValue(Of Date)("QRunTime")
            End Get
            Set(ByVal value As Date)
                Me("QRunTime") = value
            End Set
        End Property

        Public Property EventType As Short
            Get
                Return GetValue(Of Short)("EventType")
            End Get
            Set(ByVal value As Short)
                Me("EventType") = value
            End Set
        End Property

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property RootIdx As Short
            Get
                Return GetValue(Of Short)("RootIdx")
            End Get
            Set(ByVal value As Short)
                Me("RootIdx") = value
            End Set
        End Property

        Public Property MonitorId As Integer
            Get
                Return GetValue(Of Integer)("MonitorId")
            End Get
            Set(ByVal value As Integer)
                Me("MonitorId") = value
            End Set
        End Property

        Public Property QItemSubPath As String
            Get
                Return GetValue(Of String)("QItemSubPath")
            End Get
            Set(ByVal value As String)
                Me("QItemSubPath") = value
            End Set
        End Property

        Public Property QItemSubPath2 As String
            Get
                Return GetValue(Of String)("QItemSubPath2")
            End Get
            Set(ByVal value As String)
                Me("QItemSubPath2") = value
            End Set
        End Property

        Public Property QItemSubPath3 As String
            Get
                Return GetValue(Of String)("QItemSubPath3")
            End Get
            Set(ByVal value As String)
                Me("QItemSubPath3") = value
            End Set
        End Property

        Public Property QItemSubPath4 As String
            Get
                Return GetValue(Of String)("QItemSubPath4")
            End Get
            Set(ByVal value As String)
                Me("QItemSubPath4") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property

        ''' <summary>
        ''' Readable without an assignment on a new row, because of the NotNullZero default. The
        ''' same holds for OpenRetries.
        ''' </summary>
        Public Property FileRetries As Integer
            Get
                Return GetValue(Of Integer)("FileRetries")
            End Get
            Set(ByVal value As Integer)
                Me("FileRetries") = value
            End Set
        End Property

        Public Property OpenRetries As Integer
            Get
                Return GetValue(Of Integer)("OpenRetries")
            End Get
            Set(ByVal value As Integer)
                Me("OpenRetries") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Built without SetKey, so rows may repeat, Rows.Find throws a MissingPrimaryKeyException, and
    ''' CreateTableDDL emits no constraint for this table.
    ''' </summary>
    Public Class JobLogDataTable
        Inherits DBTable(Of JobLogRow)

        Public Sub New()
            MyBase.New("JobLog")
            ' Every column stays nullable because no key is set, so any of them may hold DBNull.
            Col("ExecId", GetType(Integer))
            Col("EventNum", GetType(Integer))
            Col("EventTime", GetType(Date))
            ' EventSeverity and EventCategory are Short, while ErrNum and MsgNum are Integer.
            Col("EventSeverity", GetType(Short))
            Col("EventCategory", GetType(Short))
            Col("ErrNum", GetType(Integer))
            Col("MsgNum", GetType(Integer))
            ' EventDesc, EventDesc2, EventSource, FileName and FileName2 are long text above the
            ' 4000 limit, so DDL gives ntext or MEMO.
            Col("EventDesc", GetType(String), 1073741823)
            Col("EventDesc2", GetType(String), 1073741823)
            Col("EventSource", GetType(String), 1073741823)
            Col("FileName", GetType(String), 1073741823)
            Col("FileName2", GetType(String), 1073741823)
            ' AgentName and UserId allow 254 characters.
            Col("AgentName", GetType(String), 254)
            Col("UserId", GetType(String), 254)
            Col("ScheduleId", GetType(Integer))
            Col("RelationId", GetType(Integer))
            ' Duration is Double and BytesCopied is Decimal, so DDL gives float and money.
            Col("Duration", GetType(Double))
            Col("BytesCopied", GetType(Decimal))
            Col("Flags", GetType(Integer))
        End Sub

        Public ReadOnly Property ExecIdColumn As DataColumn
            Get
                Return Columns("ExecId")
            End Get
        End Property

        Public ReadOnly Property EventDescColumn As DataColumn
            Get
                Return Columns("EventDesc")
            End Get
        End Property

        Public ReadOnly Property EventDesc2Column As DataColumn
            Get
                Return Columns("EventDesc2")
            End Get
        End Property

        Public ReadOnly Property EventSourceColumn As DataColumn
            Get
                Return Columns("EventSource")
            End Get
        End Property

        Public ReadOnly Property FileNameColumn As DataColumn
            Get
                Return Columns("FileName")
            End Get
        End Property

        Public ReadOnly Property FileName2Column As DataColumn
            Get
                Return Columns("FileName2")
            End Get
        End Property

        Public ReadOnly Property AgentNameColumn As DataColumn
            Get
                Return Columns("AgentName")
            End Get
        End Property

        Public ReadOnly Property ScheduleIdColumn As DataColumn
            Get
                Return Columns("ScheduleId")
            End Get
        End Property

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property DurationColumn As DataColumn
            Get
                Return Columns("Duration")
            End Get
        End Property

        Public ReadOnly Property BytesCopiedColumn As DataColumn
            Get
                Return Columns("BytesCopied")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewJobLogRow() As JobLogRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), JobLogRow)
        End Function

        Public Sub AddJobLogRow(ByVal row As JobLogRow)
            ' Never fails on duplicates, because the table has no key or unique constraint.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for JobLog. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class JobLogRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ExecId As Integer
            Get
                Return GetValue(Of Integer)("ExecId")
            End Get
            Set(ByVal value As Integer)
                Me("ExecId") = value
            End Set
        End Property

        Public Property EventNum As Integer
            Get
                Return GetValue(Of Integer)("EventNum")
            End Get
            Set(ByVal value As Integer)
                Me("EventNum") = value
            End Set
        End Property

        Public Property EventTime As Date
            Get
                Return GetValue(Of Date)("EventTime")
            End Get
            Set(ByVal value As Date)
                Me("EventTime") = value
            End Set
        End Property

        Public Property EventSeverity As Short
            Get
                Return GetValue(Of Short)("EventSeverity")
            End Get
            Set(ByVal value As Short)
                Me("EventSeverity") = value
            End Set
        End Property

        Public Property EventCategory As Short
            Get
                Return GetValue(Of Short)("EventCategory")
            End Get
            Set(ByVal value As Short)
                Me("EventCategory") = value
            End Set
        End Property

        Public Property ErrNum As Integer
            Get
                Return GetValue(Of Integer)("ErrNum")
            End Get
            Set(ByVal value As Integer)
                Me("ErrNum") = value
            End Set
        End Property

        Public Property MsgNum As Integer
            Get
                Return GetValue(Of Integer)("MsgNum")
            End Get
            Set(ByVal value As Integer)
                Me("MsgNum") = value
            End Set
        End Property

        Public Property EventDesc As String
            Get
                Return GetValue(Of String)("EventDesc")
            End Get
            Set(ByVal value As String)
                Me("EventDesc") = value
            End Set
        End Property

        Public Property EventDesc2 As String
            Get
                Return GetValue(Of String)("EventDesc2")
            End Get
            Set(ByVal value As String)
                Me("EventDesc2") = value
            End Set
        End Property

        Public Property EventSource As String
            Get
                Return GetValue(Of String)("EventSource")
            End Get
            Set(ByVal value As String)
                Me("EventSource") = value
            End Set
        End Property

        Public Property FileName As String
            Get
                Return GetValue(Of String)("FileName")
            End Get
            Set(ByVal value As String)
                Me("FileName") = value
            End Set
        End Property

        Public Function IsFileNameNull() As Boolean
            ' Test before reading FileName, whose getter throws on DBNull.
            Return IsNull("FileName")
        End Function

        Public Property FileName2 As String
            Get
                Return GetValue(Of String)("FileName2")
            End Get
            Set(ByVal value As String)
                Me("FileName2") = value
            End Set
        End Property

        Public Function IsFileName2Null() As Boolean
            ' Test before reading FileName2.
            Return IsNull("FileName2")
        End Function

        Public Property AgentName As String
            Get
                Return GetValue(Of String)("AgentName")
            End Get
            Set(ByVal value As String)
                Me("AgentName") = value
            End Set
        End Property

        Public Function IsAgentNameNull() As Boolean
            ' Test before reading AgentName.
            Return IsNull("AgentName")
        End Function

        Public Property UserId As String
            Get
                Return GetValue(Of String)("UserId")
            End Get
            Set(ByVal value As String)
                Me("UserId") = value
            End Set
        End Property

        Public Property ScheduleId As Integer
            Get
                Return GetValue(Of Integer)("ScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("ScheduleId") = value
            End Set
        End Property

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property Duration As Double
            Get
                Return GetValue(Of Double)("Duration")
            End Get
            Set(ByVal value As Double)
                Me("Duration") = value
            End Set
        End Property

        Public Property BytesCopied As Decimal
            Get
                Return GetValue(Of Decimal)("BytesCopied")
            End Get
            Set(ByVal value As Decimal)
                Me("BytesCopied") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Built without SetKey, like JobLog, so rows may repeat and Rows.Find cannot be used.
    ''' </summary>
    Public Class JobStatisticsDataTable
        Inherits DBTable(Of JobStatisticsRow)

        Public Sub New()
            MyBase.New("JobStatistics")
            Col("ExecId", GetType(Integer))
            Col("EventNum", GetType(Integer))
            Col("RelationId", GetType(Integer))
            Col("ScheduleId", GetType(Integer))
            ' RootNum is an Integer, while other tables store root numbers as Short RootNumber or
            ' RootIdx, so copying a value needs a conversion.
            Col("RootNum", GetType(Integer))
            ' Subfolder and FileName allow 255 characters.
            Col("Subfolder", GetType(String), 255)
            Col("FileName", GetType(String), 255)
            Col("FileAction", GetType(Integer))
            ' IsSource and UsedDeltas are Boolean, which maps to bit.
            Col("IsSource", GetType(Boolean))
            Col("UsedDeltas", GetType(Boolean))
            ' StartTime and CompletionTime are Date columns, while Duration is Double.
            Col("StartTime", GetType(Date))
            Col("CompletionTime", GetType(Date))
            Col("Duration", GetType(Double))
            ' The six byte-count columns are Decimal, so DDL gives money or CURRENCY.
            Col("BytesCopied", GetType(Decimal))
            Col("BytesDeleted", GetType(Decimal))
            Col("BytesTransmitted", GetType(Decimal))
            Col("SourceBytes", GetType(Decimal))
            Col("SourceBytesForDelta", GetType(Decimal))
            Col("LocalDeltaBytes", GetType(Decimal))
            ' DeltaEfficiency is the only Single column in these tables, and it maps to real.
            Col("DeltaEfficiency", GetType(Single))
            ' The folder and file counters and NumErrors and NumExceptions are Integers.
            Col("FoldersAdded", GetType(Integer))
            Col("FoldersAltered", GetType(Integer))
            Col("FoldersRemoved", GetType(Integer))
            Col("FoldersScanned", GetType(Integer))
            Col("FilesAdded", GetType(Integer))
            Col("FilesReplaced", GetType(Integer))
            Col("FilesAltered", GetType(Integer))
            Col("FilesRemoved", GetType(Integer))
            Col("FilesScanned", GetType(Integer))
            Col("NumErrors", GetType(Integer))
            Col("NumExceptions", GetType(Integer))
            Col("Server", GetType(String), 254)
            Col("UserId", GetType(String), 254)
            Col("Flags", GetType(Integer))
        End Sub

        Public ReadOnly Property ExecIdColumn As DataColumn
            Get
                Return Columns("ExecId")
            End Get
        End Property

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property ScheduleIdColumn As DataColumn
            Get
                Return Columns("ScheduleId")
            End Get
        End Property

        Public ReadOnly Property FileNameColumn As DataColumn
            Get
                Return Columns("FileName")
            End Get
        End Property

        Public ReadOnly Property StartTimeColumn As DataColumn
            Get
                Return Columns("StartTime")
            End Get
        End Property

        Public ReadOnly Property DurationColumn As DataColumn
            Get
                Return Columns("Duration")
            End Get
        End Property

        Public ReadOnly Property BytesCopiedColumn As DataColumn
            Get
                Return Columns("BytesCopied")
            End Get
        End Property

        Public ReadOnly Property BytesTransmittedColumn As DataColumn
            Get
                Return Columns("BytesTransmitted")
            End Get
        End Property

        Public ReadOnly Property NumErrorsColumn As DataColumn
            Get
                Return Columns("NumErrors")
            End Get
        End Property

        Public ReadOnly Property NumExceptionsColumn As DataColumn
            Get
                Return Columns("NumExceptions")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewJobStatisticsRow() As JobStatisticsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), JobStatisticsRow)
        End Function

        Public Sub AddJobStatisticsRow(ByVal row As JobStatisticsRow)
            ' Never fails on duplicates, because the table has no key.
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' Row class for JobStatistics. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class JobStatisticsRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property ExecId As Integer
            Get
                Return GetValue(Of Integer)("ExecId")
            End Get
            Set(ByVal value As Integer)
                Me("ExecId") = value
            End Set
        End Property

        Public Property EventNum As Integer
            Get
                Return GetValue(Of Integer)("EventNum")
            End Get
            Set(ByVal value As Integer)
                Me("EventNum") = value
            End Set
        End Property

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property ScheduleId As Integer
            Get
                Return GetValue(Of Integer)("ScheduleId")
            End Get
            Set(ByVal value As Integer)
                Me("ScheduleId") = value
            End Set
        End Property

        Public Property RootNum As Integer
            Get
                Return GetValue(Of Integer)("RootNum")
            End Get
            Set(ByVal value As Integer)
                Me("RootNum") = value
            End Set
        End Property

        Public Property Subfolder As String
            Get
                Return GetValue(Of String)("Subfolder")
            End Get
            Set(ByVal value As String)
                Me("Subfolder") = value
            End Set
        End Property

        Public Property FileName As String
            Get
                Return GetValue(Of String)("FileName")
            End Get
            Set(ByVal value As String)
                Me("FileName") = value
            End Set
        End Property

        Public Function IsFileNameNull() As Boolean
            ' Test before reading FileName, whose getter throws on DBNull.
            Return IsNull("FileName")
        End Function

        Public Property FileAction As Integer
            Get
                Return GetValue(Of Integer)("FileAction")
            End Get
            Set(ByVal value As Integer)
                Me("FileAction") = value
            End Set
        End Property

        Public Property IsSource As Boolean
            Get
                Return GetValue(Of Boolean)("IsSource")
            End Get
            Set(ByVal value As Boolean)
                Me("IsSource") = value
            End Set
        End Property

        Public Property UsedDeltas As Boolean
            Get
                Return GetValue(Of Boolean)("UsedDeltas")
            End Get
            Set(ByVal value As Boolean)
                Me("UsedDeltas") = value
            End Set
        End Property

        Public Property StartTime As Date
            Get
                Return GetValue(Of Date)("StartTime")
            End Get
            Set(ByVal value As Date)
                Me("StartTime") = value
            End Set
        End Property

        Public Property CompletionTime As Date
            Get
                Return GetValue(Of Date)("CompletionTime")
            End Get
            Set(ByVal value As Date)
                Me("CompletionTime") = value
            End Set
        End Property

        Public Property Duration As Double
            Get
                Return GetValue(Of Double)("Duration")
            End Get
            Set(ByVal value As Double)
                Me("Duration") = value
            End Set
        End Property

        Public Property BytesCopied As Decimal
            Get
                Return GetValue(Of Decimal)("BytesCopied")
            End Get
            Set(ByVal value As Decimal)
                Me("BytesCopied") = value
            End Set
        End Property

        Public Property BytesDeleted As Decimal
            Get
                Return GetValue(Of Decimal)("BytesDeleted")
            End Get
            Set(ByVal value As Decimal)
                Me("BytesDeleted") = value
            End Set
        End Property

        Public Property BytesTransmitted As Decimal
            Get
                Return GetValue(Of Decimal)("BytesTransmitted")
            End Get
            Set(ByVal value As Decimal)
                Me("BytesTransmitted") = value
            End Set
        End Property

        Public Property SourceBytes As Decimal
            Get
                Return GetValue(Of Decimal)("SourceBytes")
            End Get
            Set(ByVal value As Decimal)
                Me("SourceBytes") = value
            End Set
        End Property

        Public Property SourceBytesForDelta As Decimal
            Get
                Return GetValue(Of Decimal)("SourceBytesForDelta")
            End Get
            Set(ByVal value As Decimal)
                Me("SourceBytesForDelta") = value
            End Set
        End Property

        Public Property LocalDeltaBytes As Decimal
            Get
                Return GetValue(Of Decimal)("LocalDeltaBytes")
            End Get
            Set(ByVal value As Decimal)
                Me("LocalDeltaBytes") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the Single stored in the column.
        ''' </summary>
        Public Property DeltaEfficiency As Single
            Get
                Return GetValue(Of Single)("DeltaEfficiency")
            End Get
            Set(ByVal value As Single)
                Me("DeltaEfficiency") = value
            End Set
        End Property

        Public Property FoldersAdded As Integer
            Get
                Return GetValue(Of Integer)("FoldersAdded")
            End Get
            Set(ByVal value As Integer)
                Me("FoldersAdded") = value
            End Set
        End Property

        Public Property FoldersAltered As Integer
            Get
                Return GetValue(Of Integer)("FoldersAltered")
            End Get
            Set(ByVal value As Integer)
                Me("FoldersAltered") = value
            End Set
        End Property

        Public Property FoldersRemoved As Integer
            Get
                Return GetValue(Of Integer)("FoldersRemoved")
            End Get
            Set(ByVal value As Integer)
                Me("FoldersRemoved") = value
            End Set
        End Property

        Public Property FoldersScanned As Integer
            Get
                Return GetValue(Of Integer)("FoldersScanned")
            End Get
            Set(ByVal value As Integer)
                Me("FoldersScanned") = value
            End Set
        End Property

        Public Property FilesAdded As Integer
            Get
                Return GetValue(Of Integer)("FilesAdded")
            End Get
            Set(ByVal value As Integer)
                Me("FilesAdded") = value
            End Set
        End Property

        Public Property FilesReplaced As Integer
            Get
                Return GetValue(Of Integer)("FilesReplaced")
            End Get
            Set(ByVal value As Integer)
                Me("FilesReplaced") = value
            End Set
        End Property

        Public Property FilesAltered As Integer
            Get
                Return GetValue(Of Integer)("FilesAltered")
            End Get
            Set(ByVal value As Integer)
                Me("FilesAltered") = value
            End Set
        End Property

        Public Property FilesRemoved As Integer
            Get
                Return GetValue(Of Integer)("FilesRemoved")
            End Get
            Set(ByVal value As Integer)
                Me("FilesRemoved") = value
            End Set
        End Property

        Public Property FilesScanned As Integer
            Get
                Return GetValue(Of Integer)("FilesScanned")
            End Get
            Set(ByVal value As Integer)
                Me("FilesScanned") = value
            End Set
        End Property

        Public Property NumErrors As Integer
            Get
                Return GetValue(Of Integer)("NumErrors")
            End Get
            Set(ByVal value As Integer)
                Me("NumErrors") = value
            End Set
        End Property

        Public Property NumExceptions As Integer
            Get
                Return GetValue(Of Integer)("NumExceptions")
            End Get
            Set(ByVal value As Integer)
                Me("NumExceptions") = value
            End Set
        End Property

        Public Property Server As String
            Get
                Return GetValue(Of String)("Server")
            End Get
            Set(ByVal value As String)
                Me("Server") = value
            End Set
        End Property

        Public Property UserId As String
            Get
                Return GetValue(Of String)("UserId")
            End Get
            Set(ByVal value As String)
                Me("UserId") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by RelationId and NodeId. ParentNodeId is stored as an ordinary column, with no
    ''' DataRelation from a node to its parent.
    ''' </summary>
    Public Class NodesDataTable
        Inherits DBTable(Of NodesRow)

        Public Sub New()
            MyBase.New("Nodes")
            Col("RelationId", GetType(Integer))
            Col("NodeId", GetType(Integer))
            Col("ParentNodeId", GetType(Integer))
            ' NodeName allows 255 characters.
            Col("NodeName", GetType(String), 255)
            ' NextArchiveThin is a Date column.
            Col("NextArchiveThin", GetType(Date))
            Col("Flags", GetType(Integer))
            ' The same NodeId can appear under different relations, but only once within a
            ' relation.
            SetKey("RelationId", "NodeId")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewNodesRow() As NodesRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), NodesRow)
        End Function

        Public Sub AddNodesRow(ByVal row As NodesRow)
            ' Rejects a duplicate RelationId and NodeId pair.
            Rows.Add(row)
        End Sub

        Public Function FindByRelationIdNodeId(ByVal RelationId As Integer, ByVal NodeId As Integer) As NodesRow
            ' Takes the values in the order RelationId, NodeId, and returns Nothing when the node
            ' is absent.
            Return CType(Rows.Find(New Object() {RelationId, NodeId}), NodesRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for Nodes. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class NodesRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property NodeId As Integer
            Get
                Return GetValue(Of Integer)("NodeId")
            End Get
            Set(ByVal value As Integer)
                Me("NodeId") = value
            End Set
        End Property

        ''' <summary>
        ''' The parent is another NodeId. Finding the parent row takes
        ''' FindByRelationIdNodeId(row.RelationId, row.ParentNodeId).
        ''' </summary>
        Public Property ParentNodeId As Integer
            Get
                Return GetValue(Of Integer)("ParentNodeId")
            End Get
            Set(ByVal value As Integer)
                Me("ParentNodeId") = value
            End Set
        End Property

        Public Property NodeName As String
            Get
                Return GetValue(Of String)("NodeName")
            End Get
            Set(ByVal value As String)
                Me("NodeName") = value
            End Set
        End Property

        Public Property NextArchiveThin As Date
            Get
                Return GetValue(Of Date)("NextArchiveThin")
            End Get
            Set(ByVal value As Date)
                Me("NextArchiveThin") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Keyed by RelationId and FileId. It is the parent table of the FileActionsFileHistory
    ''' relation, whose parent columns are exactly this key.
    ''' </summary>
    Public Class FileActionsDataTable
        Inherits DBTable(Of FileActionsRow)

        Public Sub New()
            MyBase.New("FileActions")
            Col("RelationId", GetType(Integer))
            Col("FileId", GetType(Integer))
            Col("NodeId", GetType(Integer))
            ' FileName allows 255 characters.
            Col("FileName", GetType(String), 255)
            ' Method is Byte here but Short in RelationRules.
            Col("Method", GetType(Byte))
            Col("RuleNumber", GetType(Short))
            ' SaveHistory is Boolean, and ArchiveVersion and ExecId are Integers.
            Col("SaveHistory", GetType(Boolean))
            Col("ArchiveVersion", GetType(Integer))
            Col("ExecId", GetType(Integer))
            Col("Flags", GetType(Integer))
            ' Because the key matches the relation's parent columns, each FileActions row stands
            ' for one RelationId and FileId pair that FileHistory rows can point to.
            SetKey("RelationId", "FileId")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FileNameColumn As DataColumn
            Get
                Return Columns("FileName")
            End Get
        End Property

        Public ReadOnly Property ExecIdColumn As DataColumn
            Get
                Return Columns("ExecId")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewFileActionsRow() As FileActionsRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), FileActionsRow)
        End Function

        Public Sub AddFileActionsRow(ByVal row As FileActionsRow)
            ' Rejects a duplicate RelationId and FileId pair.
            Rows.Add(row)
        End Sub

        Public Function FindByRelationIdFileId(ByVal RelationId As Integer, ByVal FileId As Integer) As FileActionsRow
            ' Takes the values in the order RelationId, FileId, and returns Nothing when the pair
            ' is absent.
            Return CType(Rows.Find(New Object() {RelationId, FileId}), FileActionsRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for FileActions. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class FileActionsRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property FileId As Integer
            Get
                Return GetValue(Of Integer)("FileId")
            End Get
            Set(ByVal value As Integer)
                Me("FileId") = value
            End Set
        End Property

        Public Property NodeId As Integer
            Get
                Return GetValue(Of Integer)("NodeId")
            End Get
            Set(ByVal value As Integer)
                Me("NodeId") = value
            End Set
        End Property

        Public Property FileName As String
            Get
                Return GetValue(Of String)("FileName")
            End Get
            Set(ByVal value As String)
                Me("FileName") = value
            End Set
        End Property

        Public Function IsFileNameNull() As Boolean
            ' Test before reading FileName, whose getter throws on DBNull.
            Return IsNull("FileName")
        End Function

        Public Property Method As Byte
            Get
                Return GetValue(Of Byte)("Method")
            End Get
            Set(ByVal value As Byte)
                Me("Method") = value
            End Set
        End Property

        Public Property RuleNumber As Short
            Get
                Return GetValue(Of Short)("RuleNumber")
            End Get
            Set(ByVal value As Short)
                Me("RuleNumber") = value
            End Set
        End Property

        Public Property SaveHistory As Boolean
            Get
                Return GetValue(Of Boolean)("SaveHistory")
            End Get
            Set(ByVal value As Boolean)
                Me("SaveHistory") = value
            End Set
        End Property

        Public Property ArchiveVersion As Integer
            Get
                Return GetValue(Of Integer)("ArchiveVersion")
            End Get
            Set(ByVal value As Integer)
                Me("ArchiveVersion") = value
            End Set
        End Property

        Public Property ExecId As Integer
            Get
                Return GetValue(Of Integer)("ExecId")
            End Get
            Set(ByVal value As Integer)
                Me("ExecId") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property

        Public Function GetFileHistoryRows() As FileHistoryRow()
            ' Returns the FileHistory rows whose RelationId and FileId equal this row's, at most
            ' one per RootNumber because RootNumber completes FileHistory's key. The array is
            ' empty when none match, and the CType works because GetRowType makes it a
            ' FileHistoryRow array.
            Return CType(GetChildRows("FileActionsFileHistory"), FileHistoryRow())
        End Function
    End Class

    ''' <summary>
    ''' Keyed by RelationId, FileId and RootNumber. It is the child table of the
    ''' FileActionsFileHistory relation, which matches only the first two of those columns.
    ''' </summary>
    Public Class FileHistoryDataTable
        Inherits DBTable(Of FileHistoryRow)

        Public Sub New()
            MyBase.New("FileHistory")
            Col("RelationId", GetType(Integer))
            Col("FileId", GetType(Integer))
            ' RootNumber is Short, as it is in RootPaths.
            Col("RootNumber", GetType(Short))
            Col("NodeId", GetType(Integer))
            ' FileName allows 255 characters.
            Col("FileName", GetType(String), 255)
            ' FileAction, OrigFileAction, DirAction and OrigDirAction are Byte, which maps to
            ' tinyint or BYTE.
            Col("FileAction", GetType(Byte))
            Col("OrigFileAction", GetType(Byte))
            Col("DirAction", GetType(Byte))
            Col("OrigDirAction", GetType(Byte))
            ' Attributes and OrigAttr are Integers.
            Col("Attributes", GetType(Integer))
            Col("OrigAttr", GetType(Integer))
            ' FileSize is Decimal. AlterDate, OrigDate and CreateDate are Decimal as well, not
            ' Date, so DDL makes all four money or CURRENCY.
            Col("FileSize", GetType(Decimal))
            Col("AlterDate", GetType(Decimal))
            Col("OrigDate", GetType(Decimal))
            Col("CreateDate", GetType(Decimal))
            Col("Flags", GetType(Integer))
            ' Since FileId and RelationId alone do not make a row unique, one file has one history
            ' row per root.
            SetKey("RelationId", "FileId", "RootNumber")
        End Sub

        Public ReadOnly Property RelationIdColumn As DataColumn
            Get
                Return Columns("RelationId")
            End Get
        End Property

        Public ReadOnly Property FileNameColumn As DataColumn
            Get
                Return Columns("FileName")
            End Get
        End Property

        Public ReadOnly Property FileSizeColumn As DataColumn
            Get
                Return Columns("FileSize")
            End Get
        End Property

        Public ReadOnly Property FlagsColumn As DataColumn
            Get
                Return Columns("Flags")
            End Get
        End Property

        Public Function NewFileHistoryRow() As FileHistoryRow
            ' A new row starts with every column DBNull.
            Return CType(NewRow(), FileHistoryRow)
        End Function

        Public Sub AddFileHistoryRow(ByVal row As FileHistoryRow)
            ' The relation adds no foreign key, so this accepts a row even when FileActions has no
            ' matching parent. It still rejects a duplicate three-part key.
            Rows.Add(row)
        End Sub

        Public Function FindByRelationIdFileIdRootNumber(ByVal RelationId As Integer, ByVal FileId As Integer, ByVal RootNumber As Short) As FileHistoryRow
            ' Takes the values in the order RelationId, FileId, RootNumber. The root number is
            ' typed Short to match its column.
            Return CType(Rows.Find(New Object() {RelationId, FileId, RootNumber}), FileHistoryRow)
        End Function
    End Class

    ''' <summary>
    ''' Row class for FileHistory. It derives from DBRow, so Flags is declared here.
    ''' </summary>
    Public Class FileHistoryRow
        Inherits DBRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property RelationId As Integer
            Get
                Return GetValue(Of Integer)("RelationId")
            End Get
            Set(ByVal value As Integer)
                Me("RelationId") = value
            End Set
        End Property

        Public Property FileId As Integer
            Get
                Return GetValue(Of Integer)("FileId")
            End Get
            Set(ByVal value As Integer)
                Me("FileId") = value
            End Set
        End Property

        Public Property RootNumber As Short
            Get
                Return GetValue(Of Short)("RootNumber")
            End Get
            Set(ByVal value As Short)
                Me("RootNumber") = value
            End Set
        End Property

        Public Property NodeId As Integer
            Get
                Return GetValue(Of Integer)("NodeId")
            End Get
            Set(ByVal value As Integer)
                Me("NodeId") = value
            End Set
        End Property

        Public Property FileName As String
            Get
                Return GetValue(Of String)("FileName")
            End Get
            Set(ByVal value As String)
                Me("FileName") = value
            End Set
        End Property

        Public Function IsFileNameNull() As Boolean
            ' Test before reading FileName, whose getter throws on DBNull.
            Return IsNull("FileName")
        End Function

        Public Property FileAction As Byte
            Get
                Return GetValue(Of Byte)("FileAction")
            End Get
            Set(ByVal value As Byte)
                Me("FileAction") = value
            End Set
        End Property

        Public Property OrigFileAction As Byte
            Get
                Return GetValue(Of Byte)("OrigFileAction")
            End Get
            Set(ByVal value As Byte)
                Me("OrigFileAction") = value
            End Set
        End Property

        Public Property DirAction As Byte
            Get
                Return GetValue(Of Byte)("DirAction")
            End Get
            Set(ByVal value As Byte)
                Me("DirAction") = value
            End Set
        End Property

        Public Property OrigDirAction As Byte
            Get
                Return GetValue(Of Byte)("OrigDirAction")
            End Get
            Set(ByVal value As Byte)
                Me("OrigDirAction") = value
            End Set
        End Property

        Public Property Attributes As Integer
            Get
                Return GetValue(Of Integer)("Attributes")
            End Get
            Set(ByVal value As Integer)
                Me("Attributes") = value
            End Set
        End Property

        Public Property OrigAttr As Integer
            Get
                Return GetValue(Of Integer)("OrigAttr")
            End Get
            Set(ByVal value As Integer)
                Me("OrigAttr") = value
            End Set
        End Property

        Public Property FileSize As Decimal
            Get
                Return GetValue(Of Decimal)("FileSize")
            End Get
            Set(ByVal value As Decimal)
                Me("FileSize") = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored Decimal, not a Date. Any conversion to a date is left to the caller.
        ''' </summary>
        Public Property AlterDate As Decimal
            Get
                Return GetValue(Of Decimal)("AlterDate")
            End Get
            Set(ByVal value As Decimal)
                Me("AlterDate") = value
            End Set
        End Property

        Public Property OrigDate As Decimal
            Get
                Return GetValue(Of Decimal)("OrigDate")
            End Get
            Set(ByVal value As Decimal)
                Me("OrigDate") = value
            End Set
        End Property

        Public Property CreateDate As Decimal
            Get
                Return GetValue(Of Decimal)("CreateDate")
            End Get
            Set(ByVal value As Decimal)
                Me("CreateDate") = value
            End Set
        End Property

        Public Property Flags As Integer
            Get
                Return GetValue(Of Integer)("Flags")
            End Get
            Set(ByVal value As Integer)
                Me("Flags") = value
            End Set
        End Property
    End Class

End Class
