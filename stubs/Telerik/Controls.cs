// Compile-only stand-in for Telerik UI for WPF (Telerik.Windows.Controls, .GridView, .Navigation): the types
// and members that SyncStatus6 and SyncStatusD use in code and XAML. Nothing here draws or sorts;
// WPF does not run under Mono, so the windows that use it are built, not shown.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls")]
[assembly: XmlnsDefinition("http://schemas.telerik.com/2008/xaml/presentation", "Telerik.Windows.Controls.GridView")]

namespace Telerik.Windows.Controls
{
    public class Theme { }
    public class Office_BlackTheme : Theme { }
    public static class StyleManager { public static Theme ApplicationTheme { get; set; } }

    public class RadMenuItem : MenuItem { }
    public class RadContextMenu : ItemsControl
    {
        public static readonly DependencyProperty ContextMenuProperty =
            DependencyProperty.RegisterAttached("ContextMenu", typeof(RadContextMenu), typeof(RadContextMenu));
        public static RadContextMenu GetContextMenu(DependencyObject element) { return (RadContextMenu)element.GetValue(ContextMenuProperty); }
        public static void SetContextMenu(DependencyObject element, RadContextMenu value) { element.SetValue(ContextMenuProperty, value); }
    }

    /// <summary>A column width: a number of pixels or Auto.</summary>
    [TypeConverter(typeof(GridViewLengthConverter))]
    public struct GridViewLength
    {
        public GridViewLength(double value) { Value = value; IsAuto = false; }
        public double Value { get; private set; }
        public bool IsAuto { get; private set; }
        public static GridViewLength Auto { get { return new GridViewLength { IsAuto = true }; } }
    }
    public class GridViewLengthConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) { return sourceType == typeof(string); }
        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string s = (string)value;
            // Only "Auto" and plain numbers convert in this stub; a star width such as "*" or
            // "2*", which Telerik accepts, makes double.Parse throw here.
            return string.Equals(s, "Auto", StringComparison.OrdinalIgnoreCase) ? GridViewLength.Auto : new GridViewLength(double.Parse(s, CultureInfo.InvariantCulture));
        }
    }

    public enum SortingState { None, Ascending, Descending }
    public class GridViewColumn : FrameworkContentElement
    {
        public GridViewLength Width { get; set; }
        public object Header { get; set; }
        public string UniqueName { get; set; }
        public int DisplayIndex { get; set; }
        public bool IsReadOnly { get; set; }
        public bool IsSortable { get; set; }
        public bool IsVisible { get; set; }
        public SortingState SortingState { get; set; }
        public DataTemplate CellTemplate { get; set; }
        public Style CellStyle { get; set; }
        public Style HeaderCellStyle { get; set; }
    }
    public class GridViewDataColumn : GridViewColumn
    {
        public Binding DataMemberBinding { get; set; }
        public string DataFormatString { get; set; }
    }
    public class GridViewColumnCollection : ObservableCollection<GridViewColumn> { }

    public class GridViewSortingEventArgs : EventArgs { }
    public enum ScrollUpdateMode { Deferred, RealTime }
    public enum GroupRenderMode { Nested, Flat }
    [Flags] public enum GridViewClipboardCopyMode { None = 0, Cells = 1, Header = 2, Footer = 4 }

    public class RadGridView : Control
    {
        private readonly GridViewColumnCollection m_Columns = new GridViewColumnCollection();
        public GridViewColumnCollection Columns { get { return m_Columns; } }
        public IEnumerable ItemsSource { get; set; }
        public object SelectedItem { get; set; }
        public bool AutoGenerateColumns { get; set; }
        public bool IsReadOnly { get; set; }
        public bool IsFilteringAllowed { get; set; }
        public bool ShowGroupPanel { get; set; }
        public bool ShowGroupFooters { get; set; }
        public bool ShowSearchPanel { get; set; }
        public bool ShowColumnHeaders { get; set; }
        public bool CanUserFreezeColumns { get; set; }
        public bool CanUserGroupColumns { get; set; }
        public bool CanUserReorderColumns { get; set; }
        public bool CanUserResizeColumns { get; set; }
        public int FrozenColumnCount { get; set; }
        public SelectionMode SelectionMode { get; set; }
        public Visibility RowIndicatorVisibility { get; set; }
        public ScrollUpdateMode ScrollMode { get; set; }
        public GroupRenderMode GroupRenderMode { get; set; }
        public GridViewClipboardCopyMode ClipboardCopyMode { get; set; }
        /// <summary>
        /// The three events keep no handler and are never raised in this stub, whereas Telerik
        /// raises RowActivated, RowLoaded and Sorting as the user works in the grid.
        /// </summary>
        public event EventHandler<GridView.RowEventArgs> RowActivated { add { } remove { } }
        public event EventHandler<GridView.RowLoadedEventArgs> RowLoaded { add { } remove { } }
        public event EventHandler<GridViewSortingEventArgs> Sorting { add { } remove { } }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewRow : Control { public bool IsSelected { get; set; } }
    /// <summary>
    /// ParentRow always gives null in this stub, unlike Telerik, which gives the row that holds the
    /// cell.
    /// </summary>
    public class GridViewCell : Control { public GridViewRow ParentRow { get { return null; } } }
    public class GridViewHeaderCell : Control { }
    /// <summary>
    /// Row always gives null here and in RowLoadedEventArgs below, unlike Telerik, which gives the
    /// row the event concerns.
    /// </summary>
    public class RowEventArgs : RoutedEventArgs { public GridViewRow Row { get { return null; } } }
    public class RowLoadedEventArgs : EventArgs { public GridViewRow Row { get { return null; } } }
}
