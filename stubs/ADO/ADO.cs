// Stand-in for the COM libraries ADODB (ADO), ADOX (ADO Extensions) and JRO (Jet Replication Objects).
// There is no COM and no Jet here: the types and members callers use are present so the code compiles,
// and whatever would reach the database (a catalog, a connection, a command, the Jet engine) throws
// a NotSupportedException that says so. The data-type codes are those of OLE DB (System.Data.OleDb.OleDbType).
using System;
using System.Collections;
using System.Data.OleDb;

namespace ADO
{
    internal static class Com
    {
        internal static Exception Unavailable(string what)
        {
            return new NotSupportedException(what + " needs ADO/ADOX/JRO (COM) and the Jet or SQLOLEDB provider, which are not available on this system.");
        }
    }
}

namespace ADODB
{
    public class Connection
    {
        public Connection() { throw ADO.Com.Unavailable("ADODB.Connection"); }
        public string ConnectionString { get; set; }
        public void Open() { throw ADO.Com.Unavailable("ADODB.Connection.Open"); }
        public object Execute(string CommandText) { throw ADO.Com.Unavailable("ADODB.Connection.Execute"); }
    }

    public class Command
    {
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
        adBinary = OleDbType.Binary, adWChar = OleDbType.WChar, adNumeric = OleDbType.Numeric,
        adDBDate = OleDbType.DBDate, adDBTime = OleDbType.DBTime, adDBTimeStamp = OleDbType.DBTimeStamp,
        adVarNumeric = OleDbType.VarNumeric, adVarWChar = OleDbType.VarWChar, adVarBinary = OleDbType.VarBinary,
        adLongVarBinary = OleDbType.LongVarBinary
    }

    public enum RuleEnum { adRINone = 0, adRICascade = 1, adRISetNull = 2 }

    public enum KeyTypeEnum { adKeyPrimary = 1 }

    public class Catalog
    {
        public Catalog() { throw ADO.Com.Unavailable("ADOX.Catalog"); }
        public object ActiveConnection { get; set; }
        public Tables Tables { get { return null; } }
        public Views Views { get { return null; } }
        public Procedures Procedures { get { return null; } }
        public object Create(string ConnectString) { throw ADO.Com.Unavailable("ADOX.Catalog.Create"); }
    }

    /// <summary>A collection of a catalog; reachable only through a Catalog, which can't be made here.</summary>
    public class CatalogCollection : IEnumerable
    {
        public int Count { get { throw ADO.Com.Unavailable("ADOX"); } }
        public void Refresh() { throw ADO.Com.Unavailable("ADOX"); }
        public void Delete(object Item) { throw ADO.Com.Unavailable("ADOX"); }
        public IEnumerator GetEnumerator() { throw ADO.Com.Unavailable("ADOX"); }
    }

    public class Tables : CatalogCollection
    {
        public Table this[object Item] { get { throw ADO.Com.Unavailable("ADOX.Tables"); } }
        public void Append(object Item) { throw ADO.Com.Unavailable("ADOX.Tables.Append"); }
    }

    public class Columns : CatalogCollection
    {
        public Column this[object Item] { get { throw ADO.Com.Unavailable("ADOX.Columns"); } }
        public void Append(object Item, DataTypeEnum Type = DataTypeEnum.adVarWChar, int DefinedSize = 0) { throw ADO.Com.Unavailable("ADOX.Columns.Append"); }
    }

    public class Indexes : CatalogCollection
    {
        public void Append(object Item) { throw ADO.Com.Unavailable("ADOX.Indexes.Append"); }
    }

    public class Keys : CatalogCollection
    {
        public void Append(object Item) { throw ADO.Com.Unavailable("ADOX.Keys.Append"); }
    }

    public class Views : CatalogCollection
    {
        public void Append(string Name, object Command) { throw ADO.Com.Unavailable("ADOX.Views.Append"); }
    }

    public class Procedures : CatalogCollection
    {
        public void Append(string Name, object Command) { throw ADO.Com.Unavailable("ADOX.Procedures.Append"); }
    }

    public class Properties : CatalogCollection
    {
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
        public Catalog ParentCatalog { get; set; }
        public Columns Columns { get; } = new Columns();
        public Indexes Indexes { get; } = new Indexes();
        public Keys Keys { get; } = new Keys();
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
        public JetEngine() { throw ADO.Com.Unavailable("JRO.JetEngine"); }
        public void CompactDatabase(string SourceConnection, string DestConnection) { throw ADO.Com.Unavailable("JRO.JetEngine.CompactDatabase"); }
    }
}
