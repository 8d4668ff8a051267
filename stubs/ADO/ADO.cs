// Stand-in for the COM libraries ADODB (ADO), ADOX (ADO Extensions) and JRO (Jet Replication Objects).
// There is no COM and no Jet here. A connection with the SQL Server provider (Provider=SQLOLEDB) is handed to
// System.Data.SqlClient, and the catalog reads and changes that database with T-SQL: its tables, their columns,
// CREATE TABLE for an appended table. Whatever would need Jet (a Jet connection, creating a database file,
// Jet views and procedures, the Jet engine) throws a NotSupportedException that says so.
// The data-type codes are those of OLE DB (System.Data.OleDb.OleDbType).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using System.Data.SqlClient;
using System.Linq;

namespace ADO
{
    internal static class Com
    {
        internal static Exception Unavailable(string what)
        {
            return new NotSupportedException(what + " needs ADO/ADOX/JRO (COM) and the Jet provider, which are not available on this system.");
        }

        /// <summary>"dbo.Name" or "Name" as a bracketed T-SQL name.</summary>
        internal static string Quote(string name)
        {
            return string.Join(".", name.Split('.').Select(p => "[" + p.Replace("]", "]]") + "]"));
        }
    }
}

namespace ADODB
{
    public class Connection
    {
        internal SqlConnection Sql;
        public string ConnectionString { get; set; }

        /// <summary>
        /// Opens an SQL Server connection (SQLOLEDB) through SqlClient, with the login the database layer uses:
        /// Windows authentication, or under Mono (which can't do it) an SQL login named after the logon user.
        /// </summary>
        public void Open()
        {
            // Only the server (Server or Data Source) and the database (Database or Initial
            // Catalog) are copied from the connection string, so a User ID or Password given there
            // is dropped; ADODB passes them to the provider.
            var ole = new DbConnectionStringBuilder { ConnectionString = ConnectionString };
            string provider = ole.ContainsKey("Provider") ? ole["Provider"].ToString() : "";
            if (!provider.StartsWith("SQLOLEDB", StringComparison.OrdinalIgnoreCase))
                throw ADO.Com.Unavailable("ADODB.Connection (" + provider + ")");
            var sql = new SqlConnectionStringBuilder();
            foreach (string key in new[] { "Server", "Data Source" })
                if (ole.ContainsKey(key)) sql.DataSource = ole[key].ToString();
            foreach (string key in new[] { "Database", "Initial Catalog" })
                if (ole.ContainsKey(key)) sql.InitialCatalog = ole[key].ToString();
            if (Type.GetType("Mono.Runtime") != null) sql.UserID = Environment.UserName;
            else sql.IntegratedSecurity = true;
            Sql = new SqlConnection(sql.ConnectionString);
            Sql.Open();
        }

        /// <summary>
        /// Returns the affected row count from ExecuteNonQuery and never any rows, unlike ADODB,
        /// whose Execute returns a Recordset.
        /// </summary>
        public object Execute(string CommandText)
        {
            if (Sql == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            using (var cmd = new SqlCommand(CommandText, Sql))
                return cmd.ExecuteNonQuery();
        }

        public void Close()
        {
            if (Sql != null) Sql.Dispose();
            Sql = null;
        }
    }

    public class Command
    {
        /// <summary>
        /// Throws as soon as it is constructed, whereas ADODB.Command can be created and filled in
        /// before any execution.
        /// </summary>
        public Command() { throw ADO.Com.Unavailable("ADODB.Command"); }
        public string CommandText { get; set; }
    }
}

namespace ADOX
{
    public enum DataTypeEnum
    {
        adSmallInt = OleDbType.SmallInt, adInteger = OleDbType.Integer, adSingle = OleDbType.Single,
        adDouble = OleDbType.Double, adCurrency = OleDbType.Currency, adDate = OleDbType.Date,
        adBoolean = OleDbType.Boolean, adDecimal = OleDbType.Decimal, adTinyInt = OleDbType.TinyInt,
        adUnsignedTinyInt = OleDbType.UnsignedTinyInt, adUnsignedSmallInt = OleDbType.UnsignedSmallInt,
        adUnsignedInt = OleDbType.UnsignedInt, adBigInt = OleDbType.BigInt, adUnsignedBigInt = OleDbType.UnsignedBigInt,
        adGUID = OleDbType.Guid, adBinary = OleDbType.Binary, adChar = OleDbType.Char, adWChar = OleDbType.WChar,
        adNumeric = OleDbType.Numeric, adDBDate = OleDbType.DBDate, adDBTime = OleDbType.DBTime,
        adDBTimeStamp = OleDbType.DBTimeStamp, adVarNumeric = OleDbType.VarNumeric, adVarChar = OleDbType.VarChar,
        adLongVarChar = OleDbType.LongVarChar, adVarWChar = OleDbType.VarWChar, adLongVarWChar = OleDbType.LongVarWChar,
        adVarBinary = OleDbType.VarBinary, adLongVarBinary = OleDbType.LongVarBinary
    }

    public enum RuleEnum { adRINone = 0, adRICascade = 1, adRISetNull = 2 }

    public enum KeyTypeEnum { adKeyPrimary = 1 }

    public class Catalog
    {
        private object m_Connection;

        public Catalog() { Tables = new Tables(this); }

        /// <summary>An open ADODB.Connection (SQL Server), or Nothing.</summary>
        public object ActiveConnection
        {
            get { return m_Connection; }
            set { m_Connection = value; Tables = new Tables(this); }
        }

        public Tables Tables { get; private set; }
        /// <summary>
        /// Gives null in this stub, unlike ADOX, which always returns a Views collection; any call
        /// on the result fails with a NullReferenceException. Procedures below behaves the same.
        /// </summary>
        public Views Views { get { return null; } }
        public Procedures Procedures { get { return null; } }
        public object Create(string ConnectString) { throw ADO.Com.Unavailable("ADOX.Catalog.Create"); }

        internal SqlConnection Sql
        {
            get
            {
                var c = m_Connection as ADODB.Connection;
                if (c == null || c.Sql == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
                return c.Sql;
            }
        }
    }

    /// <summary>A collection of named items: by name (any case) or by position.</summary>
    public class CatalogCollection<T> : IEnumerable
    {
        internal List<T> Items = new List<T>();
        internal Func<T, string> NameOf;

        public int Count { get { Load(); return Items.Count; } }
        internal virtual void Load() { }
        public IEnumerator GetEnumerator() { Load(); return Items.GetEnumerator(); }
        public T this[object Item]
        {
            get
            {
                Load();
                if (Item is int) return Items[(int)Item];
                T found = Items.FirstOrDefault(i => string.Equals(NameOf(i), Item.ToString(), StringComparison.OrdinalIgnoreCase));
                // A missing name throws IndexOutOfRangeException here, while ADOX reports an
                // unknown item as a COM error, which .NET surfaces as a COMException.
                if (found == null) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal: " + Item);
                return found;
            }
        }
    }

    /// <summary>The tables and views of the catalog's database (INFORMATION_SCHEMA.TABLES), read on first use and on Refresh.</summary>
    public class Tables : CatalogCollection<Table>
    {
        private readonly Catalog m_Catalog;
        private bool m_Loaded;

        internal Tables(Catalog catalog) { NameOf = t => t.Name; m_Catalog = catalog; }

        internal override void Load()
        {
            if (m_Loaded) return;
            var list = new List<Table>();
            using (var cmd = new SqlCommand("SELECT TABLE_NAME, TABLE_TYPE FROM INFORMATION_SCHEMA.TABLES ORDER BY TABLE_NAME", m_Catalog.Sql))
            using (var rd = cmd.ExecuteReader())
                while (rd.Read())
                {
                    // Every type that is not VIEW becomes TABLE, so system and temporary tables
                    // cannot be told apart, unlike ADOX, which reports types such as SYSTEM TABLE.
                    var t = new Table { Name = rd.GetString(0), Type = rd.GetString(1) == "VIEW" ? "VIEW" : "TABLE", ParentCatalog = m_Catalog };
                    t.Columns.Loader = t.ReadColumns;
                    list.Add(t);
                }
            Items = list;
            m_Loaded = true;
        }

        public void Refresh() { m_Loaded = false; }

        /// <summary>Creates the table from its columns: nullable columns (adColNullable) NULL, the others NOT NULL.</summary>
        public void Append(object Item)
        {
            var table = (Table)Item;
            var cols = new List<string>();
            foreach (Column c in table.Columns)
                cols.Add("[" + c.Name.Replace("]", "]]") + "] " + c.SqlType() + ((c.Attributes & 2) != 0 ? " NULL" : " NOT NULL"));
            using (var cmd = new SqlCommand("CREATE TABLE " + ADO.Com.Quote(table.Name) + " (" + string.Join(", ", cols) + ")", m_Catalog.Sql))
                cmd.ExecuteNonQuery();
            Refresh();
        }
    }

    public class Columns : CatalogCollection<Column>
    {
        public Columns() { NameOf = c => c.Name; }
        internal Func<List<Column>> Loader;

        internal override void Load()
        {
            if (Loader != null) { Items = Loader(); Loader = null; }
        }

        /// <summary>Adds a Column, or a new column by name (index and key columns).</summary>
        public void Append(object Item, DataTypeEnum Type = DataTypeEnum.adVarWChar, int DefinedSize = 0)
        {
            Load();
            // A second column of the same name is simply added, with no error as ADOX would raise.
            // The duplicate only fails later, when CREATE TABLE runs.
            Items.Add(Item as Column ?? new Column { Name = Item.ToString(), Type = Type, DefinedSize = DefinedSize });
        }
    }

    public class Indexes
    {
        /// <summary>
        /// Throws instead of creating the index as ADOX does. Keys.Append below likewise throws
        /// instead of creating the key.
        /// </summary>
        public void Append(object Item) { throw ADO.Com.Unavailable("ADOX.Indexes.Append"); }
    }

    public class Keys
    {
        public void Append(object Item) { throw ADO.Com.Unavailable("ADOX.Keys.Append"); }
    }

    /// <summary>Jet queries; SQL Server views and procedures are made with T-SQL.</summary>
    public class Views
    {
        public void Delete(object Item) { throw ADO.Com.Unavailable("ADOX.Views"); }
        public void Append(string Name, object Command) { throw ADO.Com.Unavailable("ADOX.Views.Append"); }
    }

    public class Procedures
    {
        public void Delete(object Item) { throw ADO.Com.Unavailable("ADOX.Procedures"); }
        public void Append(string Name, object Command) { throw ADO.Com.Unavailable("ADOX.Procedures.Append"); }
    }

    public class Properties
    {
        /// <summary>
        /// Any property lookup throws, while ADOX returns the provider-specific property object.
        /// </summary>
        public Property this[object Item] { get { throw ADO.Com.Unavailable("ADOX.Properties"); } }
    }

    public class Property
    {
        public object Value { get; set; }
    }

    public class Table
    {
        public string Name { get; set; }
        public string Type { get; set; }
        public Columns Columns { get; } = new Columns();
        public Indexes Indexes { get; } = new Indexes();
        public Keys Keys { get; } = new Keys();

        public Catalog ParentCatalog { get; set; }

        /// <summary>The columns of a table of the catalog, as the database describes them.</summary>
        internal List<Column> ReadColumns()
        {
            var list = new List<Column>();
            using (var cmd = new SqlCommand("SELECT * FROM " + ADO.Com.Quote(Name) + " WHERE 1 = 0", ParentCatalog.Sql))
            using (var rd = cmd.ExecuteReader())
                foreach (DataRow r in rd.GetSchemaTable().Rows)
                    list.Add(new Column
                    {
                        Name = (string)r["ColumnName"], Type = Column.FromSql((SqlDbType)(int)r["ProviderType"]),
                        DefinedSize = (int)r["ColumnSize"], Attributes = (bool)r["AllowDBNull"] ? 2 : 1,
                        Precision = Convert.ToInt32(r["NumericPrecision"] is DBNull ? 0 : r["NumericPrecision"]),
                        NumericScale = Convert.ToByte(r["NumericScale"] is DBNull ? 0 : r["NumericScale"])
                    });
            return list;
        }
    }

    public class Column
    {
        public string Name { get; set; }
        public DataTypeEnum Type { get; set; }
        public int DefinedSize { get; set; }
        public int Attributes { get; set; }
        public byte NumericScale { get; set; }
        public int Precision { get; set; }
        public string RelatedColumn { get; set; }
        public Properties Properties { get; } = new Properties();

        internal string SqlType()
        {
            switch (Type)
            {
                case DataTypeEnum.adSmallInt: return "smallint";
                case DataTypeEnum.adInteger: case DataTypeEnum.adUnsignedSmallInt: return "int";
                case DataTypeEnum.adBigInt: case DataTypeEnum.adUnsignedInt: case DataTypeEnum.adUnsignedBigInt: return "bigint";
                case DataTypeEnum.adTinyInt: case DataTypeEnum.adUnsignedTinyInt: return "tinyint";
                case DataTypeEnum.adSingle: return "real";
                case DataTypeEnum.adDouble: return "float";
                case DataTypeEnum.adCurrency: return "money";
                case DataTypeEnum.adBoolean: return "bit";
                case DataTypeEnum.adGUID: return "uniqueidentifier";
                case DataTypeEnum.adDate: case DataTypeEnum.adDBDate: case DataTypeEnum.adDBTime: case DataTypeEnum.adDBTimeStamp: return "datetime";
                case DataTypeEnum.adDecimal: case DataTypeEnum.adNumeric: case DataTypeEnum.adVarNumeric:
                    return "decimal(" + (Precision > 0 ? Precision : 18) + ", " + NumericScale + ")";
                case DataTypeEnum.adChar: return "char(" + DefinedSize + ")";
                case DataTypeEnum.adVarChar: return "varchar(" + DefinedSize + ")";
                case DataTypeEnum.adLongVarChar: return "text";
                case DataTypeEnum.adWChar: return "nchar(" + DefinedSize + ")";
                case DataTypeEnum.adLongVarWChar: return "ntext";
                case DataTypeEnum.adBinary: return "binary(" + DefinedSize + ")";
                case DataTypeEnum.adVarBinary: return "varbinary(" + DefinedSize + ")";
                case DataTypeEnum.adLongVarBinary: return "image";
                default: return "nvarchar(" + (DefinedSize > 0 ? DefinedSize : 255) + ")";
            }
        }

        internal static DataTypeEnum FromSql(SqlDbType t)
        {
            switch (t)
            {
                case SqlDbType.SmallInt: return DataTypeEnum.adSmallInt;
                case SqlDbType.Int: return DataTypeEnum.adInteger;
                case SqlDbType.BigInt: return DataTypeEnum.adBigInt;
                case SqlDbType.TinyInt: return DataTypeEnum.adUnsignedTinyInt;
                case SqlDbType.Real: return DataTypeEnum.adSingle;
                case SqlDbType.Float: return DataTypeEnum.adDouble;
                case SqlDbType.Money: case SqlDbType.SmallMoney: return DataTypeEnum.adCurrency;
                case SqlDbType.Bit: return DataTypeEnum.adBoolean;
                case SqlDbType.UniqueIdentifier: return DataTypeEnum.adGUID;
                case SqlDbType.DateTime: case SqlDbType.SmallDateTime: return DataTypeEnum.adDBTimeStamp;
                case SqlDbType.Decimal: return DataTypeEnum.adNumeric;
                case SqlDbType.Char: return DataTypeEnum.adChar;
                case SqlDbType.VarChar: return DataTypeEnum.adVarChar;
                case SqlDbType.Text: return DataTypeEnum.adLongVarChar;
                case SqlDbType.NChar: return DataTypeEnum.adWChar;
                case SqlDbType.NText: return DataTypeEnum.adLongVarWChar;
                case SqlDbType.Binary: return DataTypeEnum.adBinary;
                case SqlDbType.VarBinary: return DataTypeEnum.adVarBinary;
                case SqlDbType.Image: return DataTypeEnum.adLongVarBinary;
                default: return DataTypeEnum.adVarWChar;
            }
        }
    }

    public class Index
    {
        public string Name { get; set; }
        public bool PrimaryKey { get; set; }
        public int IndexNulls { get; set; }
        public bool Unique { get; set; }
        public bool Clustered { get; set; }
        public Columns Columns { get; } = new Columns();
    }

    public class Key
    {
        public string Name { get; set; }
        public KeyTypeEnum Type { get; set; }
        public string RelatedTable { get; set; }
        public RuleEnum UpdateRule { get; set; }
        public RuleEnum DeleteRule { get; set; }
        public Columns Columns { get; } = new Columns();
    }
}

namespace JRO
{
    public class JetEngine
    {
        /// <summary>
        /// Fails on construction, unlike JRO, where the engine object is created and only its
        /// methods need Jet.
        /// </summary>
        public JetEngine() { throw ADO.Com.Unavailable("JRO.JetEngine"); }
        public void CompactDatabase(string SourceConnection, string DestConnection) { throw ADO.Com.Unavailable("JRO.JetEngine.CompactDatabase"); }
    }
}
