// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win, Infragistics.Shared):
// appearances, value lists and the shared enums, written from the callers in this repository.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Shared
{
    /// <summary>Base of the suite's sub-objects (nodes, tools, appearances): a tag and resource hints.</summary>
    public class SubObjectBase
    {
        public object Tag { get; set; }
        public string ForceApplyResources { get; set; }
    }
}

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum AutoCompleteMode { Default, None, Append, Suggest, SuggestAppend, True = Append }
    public enum ButtonDisplayStyle { Always, Never, OnMouseEnter, OnMouseEnterOrFocus, OnRight, OnRightVertical }
    public enum DropDownStyle { Default, DropDown, DropDownList }
    public enum GradientStyle { Default, None, Vertical, Horizontal }
    public enum GradientAlignment { Default, Element }
    public enum UIElementBorderStyle { Default, None, Solid, Inset, InsetSoft, Dotted }
    public enum ValueListSortStyle { None, Ascending, Descending }
    public enum TextTrimming { Default, None, EllipsisCharacter }
    public enum EmbeddableElementDisplayStyle { Default, Standard, Office2003 }
    public enum HeaderStyle { Default, Standard, WindowsXPCommand }

    public class FontData
    {
        public float SizeInPoints { get; set; }
        public string BoldAsString { get; set; }
        public string ItalicAsString { get; set; }

        internal Font Apply(Font f)
        {
            if (f == null) return null;
            FontStyle s = f.Style;
            // Only the exact text "True" adds a style. Any other value never removes bold or
            // italic that the base font already has, whereas in Infragistics a False setting turns
            // the style off.
            if (BoldAsString == "True") s |= FontStyle.Bold;
            if (ItalicAsString == "True") s |= FontStyle.Italic;
            float size = SizeInPoints > 0 ? SizeInPoints : f.SizeInPoints;
            return (s == f.Style && size == f.SizeInPoints) ? f : new Font(f.FontFamily, size, s);
        }
    }

    /// <summary>Colours, image and font of an element; controls copy it onto themselves when it is set.</summary>
    public class Appearance : Infragistics.Shared.SubObjectBase
    {
        private readonly FontData fontData = new FontData();
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Color BorderColor { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public GradientAlignment BackGradientAlignment { get; set; }
        public TextTrimming TextTrimming { get; set; }
        private object image;
        internal event EventHandler ImageChanged;
        /// <summary>An Image, an index or a key into the owner's image list.</summary>
        public object Image { get { return image; } set { image = value; if (ImageChanged != null) ImageChanged(this, EventArgs.Empty); } }
        public Image ImageBackground { get; set; }
        public FontData FontData { get { return fontData; } }

        internal Image ResolveImage(ImageList list)
        {
            if (Image is Image) return (Image)Image;
            if (list == null || Image == null) return null;
            if (Image is int) { int i = (int)Image; return i >= 0 && i < list.Images.Count ? list.Images[i] : null; }
            string key = Image as string;
            return key != null && list.Images.ContainsKey(key) ? list.Images[key] : null;
        }

        internal void ApplyTo(Control c)
        {
            if (c == null) return;
            // Only BackColor, ForeColor and the font reach the control. BackColor2, the gradient
            // and border settings, ImageBackground and TextTrimming are kept but never drawn,
            // whereas Infragistics controls paint them.
            if (!BackColor.IsEmpty && !(BackColor == Color.Transparent && !(c is Label))) c.BackColor = BackColor;
            if (!ForeColor.IsEmpty) c.ForeColor = ForeColor;
            c.Font = fontData.Apply(c.Font);
        }
    }

    /// <summary>One entry of a value list: the value it stands for and the text shown.</summary>
    public class ValueListItem : Infragistics.Shared.SubObjectBase
    {
        private string displayText;
        internal ValueListItemsCollection Owner;
        public ValueListItem() { }
        public ValueListItem(object dataValue) { DataValue = dataValue; }
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; this.displayText = displayText; }
        public object DataValue { get; set; }
        public string DisplayText
        {
            get { return displayText ?? (DataValue == null ? "" : DataValue.ToString()); }
            set { displayText = value; if (Owner != null) Owner.OnChanged(); }
        }
        public int Index { get { return Owner == null ? -1 : Owner.IndexOf(this); } }
        public override string ToString() { return DisplayText; }
    }

    /// <summary>The items of a combo or option set; the owner is told of every change.</summary>
    public class ValueListItemsCollection : IEnumerable
    {
        private readonly List<ValueListItem> items = new List<ValueListItem>();
        private ValueList valueList;
        internal event EventHandler Changed;
        public ValueList ValueList { get { return valueList ?? (valueList = new ValueList(this)); } }
        internal void OnChanged() { if (Changed != null) Changed(this, EventArgs.Empty); }

        public int Count { get { return items.Count; } }
        public ValueListItem this[int index] { get { return items[index]; } }
        public int IndexOf(ValueListItem item) { return items.IndexOf(item); }

        public ValueListItem Add(ValueListItem item) { item.Owner = this; items.Add(item); OnChanged(); return item; }
        public ValueListItem Add(object dataValue) { return dataValue is ValueListItem ? Add((ValueListItem)dataValue) : Add(new ValueListItem(dataValue)); }
        public ValueListItem Add(object dataValue, string displayText) { return Add(new ValueListItem(dataValue, displayText)); }
        public void AddRange(ValueListItem[] range) { foreach (ValueListItem i in range) { i.Owner = this; items.Add(i); } OnChanged(); }
        public void RemoveAt(int index) { items[index].Owner = null; items.RemoveAt(index); OnChanged(); }
        public void Clear() { foreach (ValueListItem i in items) i.Owner = null; items.Clear(); OnChanged(); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }

        internal void Sort()
        {
            items.Sort((a, b) => string.Compare(a.DisplayText, b.DisplayText, StringComparison.CurrentCultureIgnoreCase));
        }
    }

    /// <summary>The list that holds a collection of items; finds an item by its value.</summary>
    public class ValueList
    {
        private readonly ValueListItemsCollection items;
        internal ValueList(ValueListItemsCollection items) { this.items = items; }
        public ValueListItem FindByDataValue(object dataValue)
        {
            foreach (ValueListItem i in items) if (object.Equals(i.DataValue, dataValue)) return i;
            // A number matches a number of another type with the same value (designer Decimal, caller Integer).
            if (dataValue is IConvertible && !(dataValue is string))
                foreach (ValueListItem i in items)
                    if (i.DataValue is IConvertible && !(i.DataValue is string) && !(i.DataValue is DateTime) && !(dataValue is DateTime)
                        && Convert.ToDecimal(i.DataValue) == Convert.ToDecimal(dataValue)) return i;
            return null;
        }
    }

    /// <summary>A part of a control under the mouse; GetContext hands back the object it shows.</summary>
    public class UIElement
    {
        private readonly object[] contexts;
        internal UIElement(params object[] contexts) { this.contexts = contexts; }
        public object GetContext(Type type)
        {
            foreach (object c in contexts) if (c != null && type.IsInstanceOfType(c)) return c;
            return null;
        }
    }
}
