Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

''' <summary>
''' This builds schema objects step by step: Start, then Column calls, then Finish. It holds at most
''' one current table, one pending index and one pending key, so builds of the same kind cannot be
''' interleaved on one instance.
''' </summary>
Friend Class SPIAdoXUtility
     Implements IDisposable
    '- ADOX 2.8 MODULE ===============================================================
    '- MODULE_NAME: SPIAdoXUtility
    '- RTNS:
    '-  CreateTableStart, CreateColumn, CreateTableFinish, SetColumnProp, SetColumnDesc
    '-  CreateIndexStart, CreateIndexColumn, CreateIndexFinish,
    '-  CreateRelationshipStart, CreateRelationshipColumn, CreateRelationshipFinish,
    '-  RemoveTable, TableExists, OpenTable, CloseTable
    '-- These procedures are designed to provide for easy access to ADOX functions
    '-- and use.
    '================================================================================
    Private Const ModuleName As String = "SPIAdoXUtility"

    '- Object variables required for ADOX access
    '- In addition, a reference to ADOX is required in the project References (Visual Basic Editors -> Tools)
    Public clsAdoNet As SPIDBLib.SPIAdoNet
    ''' <summary>
    ''' The catalog is created and connected lazily by SetADOXCatalog. Dispose detaches it.
    ''' </summary>
    Public DBCatalog As ADOX.Catalog
    Public SetComments As Boolean

    ''' <summary>
    ''' This is the cache key for DBTable; every routine that takes a table name compares against
    ''' it.
    ''' </summary>
    Private CurTableName As String
    Private DBTable As ADOX.Table
    Private DBIndex As ADOX.Index
    Private DBKey As ADOX.Key
    ''' <summary>
    ''' This numbers the generated relationship names; it is never reset within an instance.
    ''' </summary>
    Private RelationshipCounter As Integer
    '===============================================================================

    '-------------------------------------------------------------------------------
    'Sub CreateTableStart

    'Description:
    '  This procedure starts the create table process by setting up the table object

    'Parameters:
    '  TableName	-	Name of table to create
    '  Owner (Optional) - will be set to "dbo." if not supplied
    '-------------------------------------------------------------------------------
    Public Sub CreateTableStart(ByRef TableName As String, Optional ByVal Owner As String = "dbo.")
        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateTableStart", -2)

        CurTableName = TableName
        If clsAdoNet.IsSqlServer = False Then
            'No ownership of objects on Jet
            Owner = ""
        End If

        SetADOXCatalog()

        DBTable = New ADOX.Table
        ' DBTable.Name carries the owner prefix, so "Orders" becomes "dbo.Orders" on SQL Server
        ' and stays "Orders" on Jet. CurTableName keeps the bare name, and later lookups by
        ' CurTableName use that bare name.
        DBTable.Name = Owner & TableName
        ' ParentCatalog is set before any column is appended so that provider-specific column
        ' properties, such as the Jet OLEDB compression property in CreateColumn, can be read and
        ' written while the table is still only a definition.
        DBTable.ParentCatalog = DBCatalog

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Function	TableReference

    'Description:
    '  Returns a reference to an existing table
    '
    'Parameters:
    '  TableName	  -	Name of table to open for reference, or create new definition
    '-------------------------------------------------------------------------------
    Public Function TableReference(ByRef TableName As String) As ADOX.Table
        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".TableReference", -2)

        CurTableName = TableName
        SetADOXCatalog()
        ' The refresh makes tables created through SQL or another connection visible. Looking up a
        ' name that is not there throws.
        DBCatalog.Tables.Refresh()
        DBTable = DBCatalog.Tables(CurTableName)

        TableReference = DBTable

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Function

    '-------------------------------------------------------------------------------
    'Sub CreateColumn

    'Description:
    '  This function will create a new column with the supplied parameters. Add any
    '  additional properties by using the SetColumnProp function on this column.
    '  The column will automatically be added to the table once this call is made.
    '
    'Parameters:
    '	ColumnName       Name of the column
    '	ColumnType       Type constant (i.e. adInteger, adVarWChar, etc)
    '	Attributes       Many column attributes (i.e.12) can be OR'ed together
    '  CompressUnicode	Only for Jet strings - it will be set by default but set it to
    '              false if you are creating a column that
    '              will contain unicode data (i.e. text).
    '-------------------------------------------------------------------------------
    Public Sub CreateColumn(ByRef ColumnName As String, _
                            ByRef ColumnType As Integer, _
                            ByRef DefinedSize As Integer, _
                            ByRef Attributes As Integer, _
                            Optional ByRef NumericScale As Byte = CByte(0), _
                            Optional ByRef Precision As Integer = 0, _
                            Optional ByRef AutoIncrement As Boolean = False, _
                            Optional ByRef CompressUnicode As Boolean = True)

        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateColumn", -2)
        Dim DBColumn As ADOX.Column

        'Map any unmapped iSRC datatypes
        If clsAdoNet.IsSqlServer Then
            ' On SQL Server adDate becomes adDBTimeStamp before the column is built. The mapped
            ' type is also what the Default branch of SetColumnProp later switches on. ColumnType
            ' is ByRef, so the caller's variable changes too.
            If ColumnType = ADOX.DataTypeEnum.adDate Then
                ColumnType = ADOX.DataTypeEnum.adDBTimeStamp
            End If
        End If

        DBColumn = New ADOX.Column

        With DBColumn
            .Name = ColumnName
            .Type = ColumnType
            .DefinedSize = DefinedSize
            .Attributes = Attributes
            .NumericScale = NumericScale
            .Precision = Precision
        End With

        ' When a Column object is passed, ADOX takes type and size from the object itself, so the
        ' type and size arguments here have no effect. The column must be appended before its
        ' Properties can be looked up by name below.
        DBTable.Columns.Append(DBColumn, ADOX.DataTypeEnum.adVarWChar, 0)

        ' No autoincrement support here due to limitations with ADOX 2.8 for Jet 4.
        ' Use SetColumnProp sub instead.
        If CompressUnicode = False AndAlso (ColumnType = ADOX.DataTypeEnum.adVarWChar Or ColumnType = ADOX.DataTypeEnum.adWChar) AndAlso _
           clsAdoNet.IsJet Then
            ' This is written only when the caller passes False; True leaves the provider's
            ' setting as it is. It applies only to Jet wide-character columns.
            DBTable.Columns(ColumnName).Properties("Jet OLEDB:Compressed UNICODE Strings").Value = CompressUnicode
        End If

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateTableFinish

    'Description:
    '  Completes the create table process. You can add indexes and relationships
    '  after completing this process
    '
    'Parameters:
    '  None
    '-------------------------------------------------------------------------------
    Public Sub CreateTableFinish()
        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateTableFinish", -2)

        DBCatalog.Tables.Append(DBTable)
        DBCatalog.Tables.Refresh()

        'SqlServer version of Catalog doesn't seem to work correctly
        ' with references. So we'll get the table directly
        DBTable = DBCatalog.Tables(CurTableName)

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub	SetColumnProp

    'Description:
    '  Sets the default or other property of the column. However, the
    '  Jet engine can be problematic with several properties, so a work around is used
    '  for Jet default values. With two excepts, both Jet or SQL specific properties are
    '  allowed to pass through normally. The two exceptions are the AutoInc property and
    '  the Jet default property.
    '
    '  In Jet, AutoInc is not directly available and the only way to create one is to
    '  set the column type to integer and property autoinc to true. But ADODB.Column only
    '  accepts autoinc after being added to the table. ADOX will complain if you add it
    '  after it's already been added. So we work around this limitation.

    '  Jet's default property can cause problems using the ADOX ActiveX object because
    '  bug still in ADOX through MDAC 2.8. As a result, we're simply using plain old
    '  SQL to set this property. It's unfortunate we can't use this code for that purpose
    '  but if there was a way to send SQL to the table in another or perhaps figure
    '  out what the problem is (perhaps they don't like how ADOX sends the bool or value
    '  for the constraint), then we could use this one method of setting properties.

    '  Jet's other properties are available normally through this procedure.

    '  In SQL, the Default is also weird, but as opposed, we can operate through ADOX.
    '  So, we can work around this in two ways. We can use a sql expression or modify
    '  it through ADOX. Both will work properly. However, we've found that the
    '  SQL Server version of ADOX had problems passing the value for setting default
    '  values and it's property or cell. So, we will just utilize the ALTER method of
    '  sucking in the default.
    '
    'Parameters:
    '  TableName    - Name of table containing the column to set a value for
    '  ColumnName   - Name of column in the table that value is temporarily set
    '  PropName     - Name of column property to be set
    '  PropValue    - Value of column property to be set
    '-------------------------------------------------------------------------------
    Public Sub SetColumnProp(ByRef TableName As String, _
                             ByRef ColumnName As String, _
                             ByRef PropName As String, _
                             ByVal PropValue As String)

        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".SetColumnProp", -2)

        Dim SQLCmd As String

        If clsAdoNet.IsSqlServer Then

            SetADOXCatalog()

            ' DBTable is cached under CurTableName. A call naming the same table reuses the cached
            ' object. Between CreateTableStart and CreateTableFinish that object is still the
            ' unappended definition. The comparison is case-sensitive, so a name in different case
            ' fetches the table again.
            If TableName <> CurTableName Then
                'Need to set current table reference
                CurTableName = TableName
                DBTable = DBCatalog.Tables(CurTableName)
            End If

            'Do default property via SQL
            If PropName = "Default" Then

                ' The default becomes a named constraint, e.g. [Orders.Price] for column Price.
                ' SQL Server allows one default per column, so a second call for the same column
                ' fails.
                SQLCmd = "Alter Table [" & DBTable.Name & "] "

                SQLCmd = SQLCmd & "ADD CONSTRAINT [" & DBTable.Name & "." & ColumnName & "] "

                SQLCmd = SQLCmd & "Default "

                Select Case DBTable.Columns(ColumnName).Type
                    Case ADOX.DataTypeEnum.adBigInt, ADOX.DataTypeEnum.adBinary, ADOX.DataTypeEnum.adCurrency, ADOX.DataTypeEnum.adDecimal, _
                        ADOX.DataTypeEnum.adDouble, ADOX.DataTypeEnum.adInteger, ADOX.DataTypeEnum.adLongVarBinary, ADOX.DataTypeEnum.adNumeric, _
                        ADOX.DataTypeEnum.adSingle, ADOX.DataTypeEnum.adSmallInt, ADOX.DataTypeEnum.adTinyInt, ADOX.DataTypeEnum.adUnsignedBigInt, _
                        ADOX.DataTypeEnum.adUnsignedInt, ADOX.DataTypeEnum.adUnsignedSmallInt, ADOX.DataTypeEnum.adUnsignedTinyInt, _
                        ADOX.DataTypeEnum.adVarBinary, ADOX.DataTypeEnum.adVarNumeric

                        ' Numeric and binary defaults are inserted verbatim, so PropValue must
                        ' already be a valid SQL literal such as 0 or 1.5.
                        SQLCmd = SQLCmd & PropValue
                    Case ADOX.DataTypeEnum.adDate, ADOX.DataTypeEnum.adDBDate, ADOX.DataTypeEnum.adDBTime, ADOX.DataTypeEnum.adDBTimeStamp
                        ' if it starts with # assume value is a Date or boolean
                        If VB.Left(PropValue, 1) = "#" Then
                            ' A Jet-style "#...#" value has its first and last characters removed.
                            ' The rest is parsed with CDate, which throws on text that is not a
                            ' date, and is then formatted by SQLDateTime.
                            SQLCmd = SQLCmd & clsAdoNet.SQLDateTime(CDate(VB.Mid(PropValue, 2, VB.Len(PropValue) - 2)), False)
                            ' The jump skips the raw append below but still adds the FOR clause.
                            GoTo ExitColumnProp
                        End If

                        ' Any value starting with "Now", such as "Now()", becomes GETDATE(). The
                        ' test is case-sensitive, so "now()" passes through unchanged.
                        If VB.Left(PropValue, 3) = "Now" Then
                            PropValue = "GETDATE()"
                        End If

                        SQLCmd = SQLCmd & PropValue
                    Case ADOX.DataTypeEnum.adBoolean
                        ' Only the exact strings "True" and "Yes" give 1. Anything else, including
                        ' "true" or "-1", gives 0.
                        If PropValue = "True" Or PropValue = "Yes" Then
                            SQLCmd = SQLCmd & CStr(1)
                        Else
                            SQLCmd = SQLCmd & CStr(0)
                        End If
                    Case Else
                        If VB.Left(PropValue, 1) = Chr(34) And VB.Right(PropValue, 1) = Chr(34) Then
                            ' A value in double quotes loses those quotes and is rewritten as a
                            ' T-SQL string with apostrophes doubled, so "it's" in double quotes
                            ' becomes 'it''s'.
                            SQLCmd = SQLCmd & "'" & Replace(VB.Mid(PropValue, 2, VB.Len(PropValue) - 2), "'", "''") & "'"
                        Else
                            ' Unquoted text is wrapped in single quotes with apostrophes doubled,
                            ' so ab becomes 'ab'.
                            SQLCmd = SQLCmd & "'" & Replace(PropValue, "'", "''") & "'"
                        End If
                End Select

ExitColumnProp:
                ' SQL Server's ADD CONSTRAINT ... DEFAULT syntax needs the FOR clause naming the
                ' column.
                SQLCmd = SQLCmd & " FOR [" & ColumnName & "]"
                CType(DBCatalog.ActiveConnection, ADODB.Connection).Execute(SQLCmd)
            Else
                ' if it's an entry prefixed with Jet OLEDB: then don't allow pass through
                If VB.StrComp(VB.Left(PropName, 10), "Jet OLEDB:", CompareMethod.Text) <> 0 Then
                    DBTable.Columns(ColumnName).Properties(PropName).Value = PropValue
                End If
            End If
        Else

            SetADOXCatalog()

            If TableName <> CurTableName Then
                'Need to set current table reference
                CurTableName = TableName
                DBTable = DBCatalog.Tables(CurTableName)
            End If

            'Check for Jet specific property
            If VB.Left(PropName, 10) = "Jet OLEDB:" Then
                ' On a database that is not SQL Server and not Jet, Jet OLEDB properties are
                ' ignored without error.
                If clsAdoNet.IsJet Then
                    DBTable.Columns(ColumnName).Properties(PropName).Value = PropValue
                End If
            Else
                If PropName = "Default" Then

                    SQLCmd = "Alter Table [" & DBTable.Name & "] "

                    SQLCmd = SQLCmd & "Alter Column [" & ColumnName & "] "

                    SQLCmd = SQLCmd & "Set Default "

                    Select Case DBTable.Columns(ColumnName).Type
                        Case ADOX.DataTypeEnum.adBigInt, ADOX.DataTypeEnum.adBinary, ADOX.DataTypeEnum.adCurrency, ADOX.DataTypeEnum.adDecimal, _
                            ADOX.DataTypeEnum.adDouble, ADOX.DataTypeEnum.adInteger, ADOX.DataTypeEnum.adLongVarBinary, ADOX.DataTypeEnum.adNumeric, _
                            ADOX.DataTypeEnum.adSingle, ADOX.DataTypeEnum.adSmallInt, ADOX.DataTypeEnum.adTinyInt, ADOX.DataTypeEnum.adUnsignedBigInt, _
                            ADOX.DataTypeEnum.adUnsignedInt, ADOX.DataTypeEnum.adUnsignedSmallInt, ADOX.DataTypeEnum.adUnsignedTinyInt, _
                            ADOX.DataTypeEnum.adVarBinary, ADOX.DataTypeEnum.adVarNumeric

                            SQLCmd = SQLCmd & PropValue
                        Case ADOX.DataTypeEnum.adDate, ADOX.DataTypeEnum.adDBDate, ADOX.DataTypeEnum.adDBTime, ADOX.DataTypeEnum.adDBTimeStamp
                            ' if it starts with # assume value is a Date or boolean
                            If VB.Left(PropValue, 1) = "#" Then
                                ' Jet keeps the date text unparsed; only the # delimiters are
                                ' swapped for single quotes, so #x# becomes 'x'.
                                SQLCmd = SQLCmd & "'" & VB.Mid(PropValue, 2, VB.Len(PropValue) - 2) & "'"
                                GoTo ExitJetColumnProp
                            End If
                            SQLCmd = SQLCmd & PropValue
                        Case ADOX.DataTypeEnum.adBoolean
                            If PropValue = "True" Or PropValue = "Yes" Then
                                SQLCmd = SQLCmd & CStr(1)
                            Else
                                SQLCmd = SQLCmd & CStr(0)
                            End If
                        Case Else
                            If VB.Left(PropValue, 1) = Chr(34) And VB.Right(PropValue, 1) = Chr(34) Then
                                ' A value already in double quotes is passed through as a Jet
                                ' string literal.
                                SQLCmd = SQLCmd & PropValue
                            Else
                                ' Otherwise the value is wrapped in double quotes with embedded
                                ' double quotes doubled, so ab"c becomes "ab""c". Single quotes
                                ' are left as they are.
                                SQLCmd = SQLCmd & Chr(34) & Replace(PropValue, Chr(34), Chr(34) & Chr(34)) & Chr(34)
                            End If
                    End Select

ExitJetColumnProp:
                    CType(DBCatalog.ActiveConnection, ADODB.Connection).Execute(SQLCmd)
                Else
                    ' Any other property goes through ADOX; a name the provider does not know
                    ' throws.
                    DBTable.Columns(ColumnName).Properties(PropName).Value = PropValue
                End If
            End If
        End If
RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub SetColumnDesc

    'Description:
    '  Sets the column description
    '   NOTE: SqlServer's ADOX 2.8 doesn't write it's own col descriptions very well. SO, 
    '         We'll bypass the column descriptions on SqlServer.
    '
    'Parameters:
    '  TableName    - Name of table containing the column to set a value for
    '  ColumnName   - Name of column in the table
    '  Description  - Description of column
    '-------------------------------------------------------------------------------
    Public Sub SetColumnDesc(ByRef TableName As String, _
                             ByRef ColumnName As String, _
                             ByRef Description As String)

        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".SetColumnDesc", -2)
        ' Nothing is written when SetComments is False or the description is empty. Len of Nothing
        ' is 0.
        If SetComments And VB.Len(Description) > 0 Then

            ' SQL Server columns never receive a description here.
            If clsAdoNet.IsSqlServer Then
                'No col desciptions
            Else
                SetADOXCatalog()

                If TableName <> CurTableName Then
                    'Need to set current table reference
                    CurTableName = TableName
                    DBTable = DBCatalog.Tables(CurTableName)
                End If

                DBTable.Columns(ColumnName).Properties("Description").Value = Description

            End If
        End If

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateIndexStart

    'Description:
    '  Starts the index creation process. This opens the appropriate table and creates
    '  a Index object. This index object is populated through the use of
    '  CreateIndexColumn calls and eventually appended to the table object
    'Parameters:
    '  TableName	-   Name of table to be indexed
    '  IndexName	-   Name of the new index
    '-------------------------------------------------------------------------------
    Public Sub CreateIndexStart(ByRef TableName As String, ByRef IndexName As String, _
                                ByRef PrimaryKey As Boolean, ByRef IndexNulls As Integer, _
                                ByRef Unique As Boolean, ByRef Clustered As Boolean)

        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateIndexStart", -2)

        SetADOXCatalog()

        ' After CreateTableFinish the cached table is the catalog's own object, so indexes can be
        ' added right away.
        If TableName <> CurTableName Then
            'Need to set current table reference
            CurTableName = TableName
            DBTable = DBCatalog.Tables(CurTableName)
        End If

        'Create new index object
        DBIndex = New ADOX.Index

        With DBIndex
            .Name = IndexName
            .PrimaryKey = PrimaryKey
            ' IndexNulls takes ADOX AllowNullsEnum values.
            .IndexNulls = IndexNulls                ' Default, MustHaveAValue, NeverHaveAValue
            .Unique = Unique

            If clsAdoNet.IsSqlServer Then
                'IsClustered is valid only for SqlServer
                .Clustered = Clustered
            End If
        End With

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateIndexColumn

    'Description:
    '  Adds a column to the Index object. This procedure is typically called
    '  from a loop until all columns in the index are populated. Be sure to
    '  call Create Index Finish to add the index to the table and to close
    '  the underlying connection.
    'Parameters:
    '  ColumnName	    Column name
    '-------------------------------------------------------------------------------
    Public Sub CreateIndexColumn(ByRef ColumnName As String)
        ' CreateIndexStart must run first, or DBIndex is Nothing. The order of calls sets the
        ' order of the index key columns.
        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateIndexColumn", -2)

        ' Default col datatype is string
        DBIndex.Columns.Append(ColumnName, ADOX.DataTypeEnum.adVarWChar, 0)

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateIndexFinish

    'Description:
    '  Completes the index creation process. On SqlServer the index is created
    '  through SQL, otherwise the index object is appended to the table.
    'Parameters:
    'None
    '-------------------------------------------------------------------------------
    Public Sub CreateIndexFinish()
        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateIndexColumn", -2)

        '''' Dimension Variables that will loop throught columns
        Dim i As Integer
        Dim FieldList As String

        ' On SQL Server the index object is never appended. Its name, flags and columns are only
        ' read to build DDL.
        If clsAdoNet.IsSqlServer Then
            SetADOXCatalog()

            ' Start with create statement
            If DBIndex.PrimaryKey Then
                ' Primary keys are always emitted as CLUSTERED constraints named
                ' PK_<table>_<index>. For table Orders and index Id that gives [PK_Orders_Id].
                FieldList = "Alter Table [" & DBTable.Name & "] " & _
                 "Add Constraint [PK_" & DBTable.Name & "_" & DBIndex.Name & "] PRIMARY KEY CLUSTERED ("
            Else
                FieldList = "CREATE "

                If DBIndex.Unique = True Then
                    FieldList = FieldList & "UNIQUE "
                End If

                ' Every index that is not a primary key follows the index's Clustered flag.
                FieldList = FieldList & If(DBIndex.Clustered, "CLUSTERED ", "NONCLUSTERED ")

                FieldList = FieldList & "INDEX [" & DBIndex.Name
                FieldList = FieldList & "] ON [" & DBTable.Name & "] ("
            End If

            ' For each column that will make up the index
            For i = 0 To DBIndex.Columns.Count - 1
                ' Add that column to the list
                FieldList = FieldList & "[" & DBIndex.Columns(i).Name & "]"

                ' If there are more columns, add another comma
                If i <> DBIndex.Columns.Count - 1 Then
                    FieldList = FieldList & ", "
                End If
            Next i

            ' For columns A and B the statement ends "([A], [B])". An index with no columns gives
            ' "()", which SQL Server rejects.
            FieldList = FieldList & ")"

            'Erase index object
            DBIndex = Nothing

            ' Run Query to create index
            CType(DBCatalog.ActiveConnection, ADODB.Connection).Execute(FieldList)
        Else
            ' Append index object to table
            DBTable.Indexes.Append((DBIndex))

        End If

        'Erase index object
        DBIndex = Nothing

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)

    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateRelationshipStart

    'Description:
    '  Starts the relationship creation process. This opens the appropriate table 
    '  and creates a Key object storing all the relationship info. This relationship
    '  object is populated through the use of CreateRelationshipColumn calls and
    '  eventually appended to the table object using the CreateRelationshipFinishh
    '  call

    'Parameters:
    '  TableName	-  Name of table relationship key is placed
    '  KeyName  	-  Name of the relationship
    '  KeyType    - Type of the key
    '  RelatedTable - Table where the related columns are.
    '  UpdateRule  - Action to take during record update
    '  DeleteRule  - Action to take during record delete
    '-------------------------------------------------------------------------------
    Public Sub CreateRelationshipStart(ByRef TableName As String, _
                                       ByRef KeyName As String, _
                                       ByRef KeyType As Integer, _
                                       ByRef RelatedTable As String, _
                                       ByRef UpdateRule As Integer, _
                                       ByRef DeleteRule As Integer)

        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateRelationshipStart", -2)

        SetADOXCatalog()

        If TableName <> CurTableName Then
            'Need to set current table reference
            CurTableName = TableName
            DBTable = DBCatalog.Tables(CurTableName)
        End If

        'Create new key object
        DBKey = New ADOX.Key

        ' On any provider other than Jet, key names starting with "{" are replaced. The ADD
        ' CONSTRAINT statement in CreateRelationshipFinish writes the key name without brackets.
        ' The counter belongs to this instance and starts at 1. KeyName is ByRef, so the caller
        ' sees the generated name.
        If VB.Left(KeyName, 1) = "{" AndAlso Not clsAdoNet.IsJet Then
            'SqlServer will throw an error with these inserted relationships, so
            'change the name to something simple
            RelationshipCounter = RelationshipCounter + 1
            KeyName = "EvriNorRelationship" & RelationshipCounter
        End If

        'Populate the key object
        With DBKey
            .Name = KeyName
            .Type = KeyType
            .RelatedTable = RelatedTable
            .UpdateRule = UpdateRule
            .DeleteRule = DeleteRule
        End With

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateRelationshipColumn

    'Description:
    '  Adds a column or relationship to the Key object. This procedure is typically
    '  called from a loop until all columns in the relationship are populated. Be 
    '  sure to call Create Relationship Finish to add the relationship to the table
    '  and to close the underlying connection.

    'Parameters:
    '  ColumnName		Column name of primary table
    '  RelatedColumn 	Column name of Foreign table
    '-------------------------------------------------------------------------------
    Public Sub CreateRelationshipColumn(ByRef ColumnName As String, _
                                        ByRef RelatedColumn As String)

        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateRelationshipColumn", -2)

        ' The column must be appended before it can be looked up to set RelatedColumn. The call
        ' order pairs local and related columns by position.
        DBKey.Columns.Append(ColumnName, ADOX.DataTypeEnum.adVarWChar, 0)
        DBKey.Columns(ColumnName).RelatedColumn = RelatedColumn

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Sub CreateRelationshipFinish

    'Description:
    '  Completes the relationship creation process. On SqlServer the relationship
    '  is created through SQL, otherwise the key is appended to the table.

    'Parameters:
    '  None
    '-------------------------------------------------------------------------------
    Public Sub CreateRelationshipFinish()
        Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".CreateRelationshipFinish", -2)

        ' Dimension Variables
        Dim FieldList As String = ""
        Dim RelatedList As String = ""
        Dim i As Integer
        Dim SQLCmd As String

        If clsAdoNet.IsSqlServer Then

            SetADOXCatalog()

            SQLCmd = "ALTER TABLE [" & DBTable.Name & "] "

            ' The key name is emitted unbracketed, so it must be a plain identifier.
            SQLCmd = SQLCmd & "ADD CONSTRAINT " & DBKey.Name & " "

            ' Loop through the related columns
            For i = 0 To DBKey.Columns.Count - 1
                ' Add the column in the primary table to the statement
                FieldList = FieldList & "[" & DBKey.Columns(i).Name & "]"
                ' Both lists are built in the same order, so the Nth local column references the
                ' Nth related column.
                RelatedList = RelatedList & "[" & DBKey.Columns(i).RelatedColumn & "]"

                ' If there is another column, add a comma
                If i <> DBKey.Columns.Count - 1 Then
                    FieldList = FieldList & ", "
                    RelatedList = RelatedList & ", "
                End If
            Next i

            ' Add the "references __table_name_() statement to the 
            '   statement to create the relationship.
            SQLCmd = SQLCmd & "FOREIGN KEY (" & FieldList & ") "

            ' The related table name is bracketed as given, with no owner prefix added.
            SQLCmd = SQLCmd & "REFERENCES [" & DBKey.RelatedTable & "] (" & RelatedList & ") "

            ' Only Cascade and None produce a clause. Any other delete rule emits nothing, so SQL
            ' Server applies its default of NO ACTION.
            If DBKey.DeleteRule = ADOX.RuleEnum.adRICascade Then
                SQLCmd = SQLCmd & "ON DELETE CASCADE "
            ElseIf DBKey.DeleteRule = ADOX.RuleEnum.adRINone Then
                SQLCmd = SQLCmd & "ON DELETE NO ACTION "
            End If

            ' The update rule is handled the same way as the delete rule: only Cascade and None
            ' are written.
            If DBKey.UpdateRule = ADOX.RuleEnum.adRICascade Then
                SQLCmd = SQLCmd & "ON UPDATE CASCADE "
            ElseIf DBKey.UpdateRule = ADOX.RuleEnum.adRINone Then
                SQLCmd = SQLCmd & "ON UPDATE NO ACTION "
            End If

            ' Execute the statement
            CType(DBCatalog.ActiveConnection, ADODB.Connection).Execute(SQLCmd)
        Else
            ' Add the key to the table
            DBTable.Keys.Append((DBKey))
        End If

        ' The pending key is cleared on both providers, so a new CreateRelationshipStart is needed
        ' for the next key.
        DBKey = Nothing

RoutineExit:
        cSPI.SPI_RoutinePop(nRc)
    End Sub

    '-------------------------------------------------------------------------------
    'Function DblQuotes

    'Description:
    '   Converts single quotes to double single quotes for SQL

    'Parameters:
    'None
    '-------------------------------------------------------------------------------
    Private Function DblQuotes(ByRef SQLString As String) As String
        ' Apostrophes are doubled for SQL, so it's becomes it''s.
        DblQuotes = Replace(SQLString, "'", "''")
        Exit Function
    End Function

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' False means this is not a finalizer call, so the catalog's connection is released as
        ' well.
        Dispose(False)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal FromFinalize As Boolean)
        Try
            DBKey = Nothing
            DBIndex = Nothing
            DBTable = Nothing
            clsAdoNet = Nothing

            ' Object references are dropped first in every case. The catalog is detached and
            ' released only on an explicit Dispose.
            If FromFinalize Then Exit Sub

            Dim nRc As Integer = cSPI.SPI_RoutinePush(ModuleName & ".Dispose", -2)
            If Not DBCatalog Is Nothing Then
                Dim DBConnection As ADODB.Connection = CType(DBCatalog.ActiveConnection, ADODB.Connection)
                DBCatalog.ActiveConnection = Nothing
                If Not DBConnection Is Nothing Then DBConnection.Close()
                DBCatalog = Nothing
            End If

            cSPI.SPI_RoutinePop(nRc)
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            cSPI.SPI_DebugNotify("", MsgBoxStyle.Critical, False)
        End Try
    End Sub

    '-------------------------------------------------------------------------------
    'Sub SetADOXCatalog

    'Description:
    'Creates the ADOX catalog if it is nothing

    'Parameters:
    'None
    '-------------------------------------------------------------------------------
    Friend Sub SetADOXCatalog()
        ' The catalog and its single connection are created on first use and reused by every later
        ' call. The provider choice is fixed by IsSqlServer at that moment.
        If DBCatalog Is Nothing Then
            DBCatalog = New ADOX.Catalog
        End If

        If DBCatalog.ActiveConnection Is Nothing Then
            Dim DBConnection As New ADODB.Connection

            With DBConnection
                If clsAdoNet.IsSqlServer Then
                    'This assumes that somehow we can embed the password and UID info into this routine. Even
                    ' though that means it is deeply embedded, it is slightly less of a possibility of someone
                    ' stealing that information in a decompile. Also, SqlServer has a method of supporting
                    ' encapsulation, so that someone couldn't recover a server password, unless they break
                    ' Mircsoft's encapsulation and/or knew the server admin password.
                    .ConnectionString = "Provider=SQLOLEDB;Trusted_Connection=Yes;UID=;PWD=;Server=" & _
                                        clsAdoNet.SQLServerName & _
                                        ";Database=" & clsAdoNet.SQLDBName & ";"
                Else
                    'Need to Set Jet Password, if any
                    .ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                        "Data Source=" & clsAdoNet.JetPath & ";"
                End If

                ' If Open throws, ActiveConnection is still Nothing, so the next call tries to
                ' connect again.
                .Open()
                DBCatalog.ActiveConnection = DBConnection
            End With
        End If
    End Sub

End Class
