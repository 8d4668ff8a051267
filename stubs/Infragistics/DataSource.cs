// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.UltraWinDataSource): an
// in-memory table of bands, columns and rows; a cell not yet given a value is asked for through
// CellDataRequested, so rows made by SetCount are filled on demand (paging).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinDataSource
{
    public class UltraDataColumn : Infragistics.Shared.SubObjectBase
    {
        public UltraDataColumn(string key) { Key = key; DataType = typeof(string); }
        public string Key { get; set; }
        public Type DataType { get; set; }
        public object DefaultValue { get; set; }
        public DefaultableBoolean ReadOnly { get; set; }
        public DefaultableBoolean AllowDBNull { get; set; }
        public UltraDataBand Band { get; internal set; }
    }

    public class UltraDataColumnsCollection : IEnumerable
    {
        private readonly List<UltraDataColumn> list = new List<UltraDataColumn>();
        private readonly UltraDataBand band;
        internal UltraDataColumnsCollection(UltraDataBand band) { this.band = band; }
        public UltraDataColumn this[int index] { get { return list[index]; } }
        public UltraDataColumn this[string key] { get { return list.Find(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public void AddRange(object[] columns) { foreach (UltraDataColumn c in columns) { c.Band = band; list.Add(c); } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class UltraDataBandsCollection : IEnumerable
    {
        private readonly List<UltraDataBand> list = new List<UltraDataBand>();
        private readonly UltraDataBand parent;
        internal UltraDataBandsCollection(UltraDataBand parent) { this.parent = parent; }
        public UltraDataBand this[int index] { get { return list[index]; } }
        public void AddRange(object[] bands) { foreach (UltraDataBand b in bands) { b.ParentBand = parent; list.Add(b); } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class UltraDataBand : Infragistics.Shared.SubObjectBase
    {
        private readonly UltraDataColumnsCollection columns;
        private readonly UltraDataBandsCollection childBands;
        public UltraDataBand(string key) { Key = key; columns = new UltraDataColumnsCollection(this); childBands = new UltraDataBandsCollection(this); }
        public string Key { get; set; }
        public UltraDataColumnsCollection Columns { get { return columns; } }
        public UltraDataBandsCollection ChildBands { get { return childBands; } }
        public UltraDataBand ParentBand { get; internal set; }
        public DefaultableBoolean AllowAdd { get; set; }
        public DefaultableBoolean AllowDelete { get; set; }
        public DefaultableBoolean ReadOnly { get; set; }
    }

    /// <summary>One row: its stored cell values; a missing value is requested from the owner.</summary>
    public class UltraDataRow
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        internal UltraDataRowsCollection Owner;
        internal UltraDataRow(UltraDataRowsCollection owner) { Owner = owner; }

        public int Index { get { return Owner.IndexOf(this); } }
        internal UltraDataBand Band { get { return Owner.Band; } }

        public object this[string key]
        {
            get { return GetCellValue(Band.Columns[key]); }
            set { values[key] = value; }
        }

        public object this[int index]
        {
            get { return GetCellValue(Band.Columns[index]); }
            set { values[Band.Columns[index].Key] = value; }
        }

        internal object GetCellValue(UltraDataColumn column)
        {
            if (column == null) return null;
            object v;
            if (values.TryGetValue(column.Key, out v)) return v;
            CellDataRequestedEventArgs e = new CellDataRequestedEventArgs(this, column);
            e.Data = column.DefaultValue;
            Owner.Source.OnCellDataRequested(e);
            // A handler that leaves CacheData true stores its Data. Later reads return that stored
            // value without asking again.
            if (e.CacheData) values[column.Key] = e.Data;
            return e.Data;
        }
    }

    public class UltraDataRowsCollection : IEnumerable
    {
        private readonly List<UltraDataRow> list = new List<UltraDataRow>();
        internal readonly UltraDataSource Source;
        internal UltraDataBand Band;
        internal UltraDataRowsCollection(UltraDataSource source, UltraDataBand band) { Source = source; Band = band; }

        internal int Count { get { return list.Count; } }
        public UltraDataRow this[int index] { get { return list[index]; } }
        internal int IndexOf(UltraDataRow row) { return list.IndexOf(row); }

        /// <summary>Adds a row; its cells start at the columns' default values.</summary>
        public UltraDataRow Add(bool raiseItemAdded)
        {
            UltraDataRow r = new UltraDataRow(this);
            foreach (UltraDataColumn c in Band.Columns) r[c.Key] = c.DefaultValue;
            list.Add(r);
            Source.OnRowsChanged();
            return r;
        }

        /// <summary>Makes the collection hold count rows whose values are requested when read.</summary>
        public void SetCount(int count)
        {
            if (count < list.Count) list.RemoveRange(count, list.Count - count);
            while (list.Count < count) list.Add(new UltraDataRow(this));
            Source.OnRowsChanged();
        }

        public void Clear() { list.Clear(); Source.OnRowsChanged(); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class CellDataRequestedEventArgs : EventArgs
    {
        public CellDataRequestedEventArgs(UltraDataRow row, UltraDataColumn column) { Row = row; Column = column; CacheData = true; }
        public UltraDataRow Row { get; private set; }
        public UltraDataColumn Column { get; private set; }
        public object Data { get; set; }
        public bool CacheData { get; set; }
    }

    public delegate void CellDataRequestedEventHandler(object sender, CellDataRequestedEventArgs e);

    public class UltraDataSource : Component, ISupportInitialize
    {
        private readonly UltraDataBand band = new UltraDataBand("Band 0");
        private readonly UltraDataRowsCollection rows;

        public event CellDataRequestedEventHandler CellDataRequested;
        internal event EventHandler RowsChanged;

        public UltraDataSource() { rows = new UltraDataRowsCollection(this, band); }
        public UltraDataSource(IContainer container) : this() { if (container != null) container.Add(this); }

        public UltraDataBand Band { get { return band; } }
        public UltraDataRowsCollection Rows { get { return rows; } }
        public bool AllowAdd { get; set; }
        public bool AllowDelete { get; set; }

        internal void OnCellDataRequested(CellDataRequestedEventArgs e) { if (CellDataRequested != null) CellDataRequested(this, e); }
        internal void OnRowsChanged() { if (RowsChanged != null) RowsChanged(this, EventArgs.Empty); }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
