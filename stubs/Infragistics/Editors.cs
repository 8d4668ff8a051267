// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.UltraWinEditors and the
// mask enum of Infragistics.Win.UltraWinMaskedEdit): editors built on the standard WinForms CheckBox,
// TextBox, ComboBox, DateTimePicker, NumericUpDown and RadioButtons.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinMaskedEdit
{
    public enum MaskMode { Raw, IncludeLiterals, IncludePromptChars, IncludeBoth, IncludeLiteralsWithPadding }
}

namespace Infragistics.Win.UltraWinEditors
{
    using Infragistics.Win.UltraWinMaskedEdit;

    public enum NumericType { Integer, Double, Decimal }

    public class UltraCheckEditor : CheckBox, ISupportInitialize
    {
        public bool UseMnemonics { get { return UseMnemonic; } set { UseMnemonic = value; } }
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        public event EventHandler ValueChanged;
        public ScrollBars Scrollbars { get { return ScrollBars; } set { ScrollBars = value; if (value != ScrollBars.None) Multiline = true; } }
        public bool ShowOverflowIndicator { get; set; }
        public bool AlwaysInEditMode { get; set; }
        public EmbeddableElementDisplayStyle DisplayStyle { get; set; }
        public Infragistics.Win.Appearance Appearance { get; set; }
        public void ResetAppearances() { Appearance = null; }
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (ValueChanged != null) ValueChanged(this, e);
        }
        public void BeginInit() { }
        public void EndInit() { if (Appearance != null) Appearance.ApplyTo(this); }
    }

    /// <summary>A combo over ValueListItems: SelectedItem is the chosen item, Value its DataValue.</summary>
    public class UltraComboEditor : ComboBox, ISupportInitialize
    {
        private readonly ValueListItemsCollection items = new ValueListItemsCollection();
        private ValueListSortStyle sortStyle;
        private int initDepth;
        public event EventHandler SelectionChanged;
        public event EventHandler ValueChanged;

        public UltraComboEditor()
        {
            base.DropDownStyle = ComboBoxStyle.DropDown;
            items.Changed += delegate { if (initDepth == 0) SyncItems(); };
        }

        public new ValueListItemsCollection Items { get { return items; } }
        public bool SyncWithCurrencyManager { get; set; }
        public int DropDownListWidth { get { return DropDownWidth; } set { if (value > 0) DropDownWidth = value; } }
        public ValueListSortStyle SortStyle { get { return sortStyle; } set { sortStyle = value; SyncItems(); } }
        public void Clear() { items.Clear(); Text = ""; }
        public void ResetAppearances() { }

        public new DropDownStyle DropDownStyle
        {
            get { return base.DropDownStyle == ComboBoxStyle.DropDownList ? Infragistics.Win.DropDownStyle.DropDownList : Infragistics.Win.DropDownStyle.DropDown; }
            set { base.DropDownStyle = value == Infragistics.Win.DropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }

        public new ValueListItem SelectedItem
        {
            get
            {
                if (SelectedIndex < 0) return null;
                if (DataSource != null) return new ValueListItem(SelectedValue, Text);
                return SelectedIndex < items.Count ? items[SelectedIndex] : null;
            }
            set { SelectedIndex = value == null ? -1 : items.IndexOf(value); }
        }

        /// <summary>The DataValue of the chosen item; the typed text when no item is chosen.</summary>
        public object Value
        {
            get
            {
                ValueListItem item = SelectedItem;
                if (item != null) return item.DataValue;
                return DropDownStyle == Infragistics.Win.DropDownStyle.DropDownList || Text.Length == 0 ? null : Text;
            }
            set
            {
                if (DataSource != null) { SelectedValue = value; return; }
                for (int i = 0; i < items.Count; i++)
                    if (object.Equals(items[i].DataValue, value) || (value != null && items[i].DataValue != null && items[i].DataValue.ToString() == value.ToString()))
                    { SelectedIndex = i; return; }
                SelectedIndex = -1;
                if (value != null && DropDownStyle != Infragistics.Win.DropDownStyle.DropDownList) Text = value.ToString();
            }
        }

        private void SyncItems()
        {
            if (DataSource != null) return;
            ValueListItem chosen = SelectedIndex >= 0 && SelectedIndex < base.Items.Count ? base.Items[SelectedIndex] as ValueListItem : null;
            // Only Ascending reorders the items; any other style keeps the added order, while
            // Infragistics also sorts descending.
            if (sortStyle == ValueListSortStyle.Ascending) items.Sort();
            BeginUpdate();
            base.Items.Clear();
            foreach (ValueListItem i in items) base.Items.Add(i);
            EndUpdate();
            if (chosen != null && items.IndexOf(chosen) >= 0) SelectedIndex = items.IndexOf(chosen);
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (SelectionChanged != null) SelectionChanged(this, e);
            if (ValueChanged != null) ValueChanged(this, e);
        }

        public void BeginInit() { initDepth++; }
        public void EndInit() { if (--initDepth == 0) SyncItems(); }
    }

    /// <summary>A date/time editor on DateTimePicker; the {date}/{time}/hh:mm masks become its format.</summary>
    public class UltraDateTimeEditor : DateTimePicker, ISupportInitialize
    {
        private string maskInput;
        public UltraDateTimeEditor() { Format = DateTimePickerFormat.Short; }

        /// <summary>Nothing (or DBNull) leaves the editor empty: its check box is cleared and Value reads Nothing.</summary>
        public new object Value
        {
            get { return ShowCheckBox && !Checked ? null : (object)base.Value; }
            set { bool empty = value == null || value is DBNull; if (empty) ShowCheckBox = true; else base.Value = Convert.ToDateTime(value); Checked = !empty; }
        }
        public DateTime DateTime { get { return base.Value; } set { base.Value = value; } }
        public void ResetAppearances() { }
        public bool SpinWrap { get; set; }
        public char PromptChar { get; set; }
        public MaskMode MaskDisplayMode { get; set; }
        /// <summary>
        /// Stored only, like PromptChar and SpinWrap; the shown text follows CustomFormat from
        /// MaskInput. UltraDateTimeEditor formats the value with FormatString when not in edit
        /// mode.
        /// </summary>
        public string FormatString { get; set; }
        public ButtonDisplayStyle SpinButtonDisplayStyle { get; set; }
        public ButtonDisplayStyle DropDownButtonDisplayStyle
        {
            get { return ShowUpDown ? ButtonDisplayStyle.Never : ButtonDisplayStyle.Always; }
            set { ShowUpDown = value == ButtonDisplayStyle.Never; }
        }

        public string MaskInput
        {
            get { return maskInput; }
            set
            {
                maskInput = value;
                DateTimeFormatInfo f = CultureInfo.CurrentCulture.DateTimeFormat;
                string m = (value ?? "").Replace("{LOC}", "");
                m = m.Replace("{date}", f.ShortDatePattern).Replace("{time}", f.ShortTimePattern);
                m = m.Replace("mm/", "MM/").Replace("tt", "tt");
                if (m.Contains("h") && !m.Contains("H") && !m.Contains("tt")) m = m.Replace("hh", "HH");
                Format = DateTimePickerFormat.Custom;
                CustomFormat = m;
            }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A number editor on NumericUpDown; an "nn,nnn" mask sets the digits and separators.</summary>
    public class UltraNumericEditor : NumericUpDown, ISupportInitialize
    {
        private string maskInput;
        private object minValue, maxValue;
        public event EventHandler ValueChanged;

        public UltraNumericEditor() { Minimum = int.MinValue; Maximum = int.MaxValue; }

        public NumericType NumericType { get; set; }
        public char PromptChar { get; set; }
        public MaskMode MaskDisplayMode { get; set; }
        public string FormatString { get; set; }
        public ButtonDisplayStyle SpinButtonDisplayStyle { get; set; }
        public void ResetAppearances() { }
        public void SelectAll() { Select(0, Text.Length); }
        public object MinValue { get { return minValue; } set { minValue = value; Minimum = Convert.ToDecimal(value); } }
        public object MaxValue { get { return maxValue; } set { maxValue = value; Maximum = Convert.ToDecimal(value); } }

        public new object Value
        {
            get { if (ContainsFocus) ValidateEditText(); return NumericType == NumericType.Integer ? (object)(int)base.Value : NumericType == NumericType.Double ? (object)(double)base.Value : base.Value; }
            set
            {
                // Nothing or DBNull becomes 0 and any value is clamped into Minimum..Maximum
                // without error. For example, 150000 with a "nnnnn" mask reads back as 99999.
                decimal d = value == null || value is DBNull ? 0 : Convert.ToDecimal(value);
                base.Value = Math.Max(Minimum, Math.Min(Maximum, d));
            }
        }

        public string MaskInput
        {
            get { return maskInput; }
            set
            {
                maskInput = value;
                string m = (value ?? "").Replace("{LOC}", "");
                int dot = m.IndexOf('.');
                ThousandsSeparator = m.Contains(",");
                DecimalPlaces = dot < 0 ? 0 : m.Substring(dot + 1).Split('n').Length - 1;
                int digits = (dot < 0 ? m : m.Substring(0, dot)).Split('n').Length - 1;
                // "nn,nnn.nn" gives 5 digits before the dot, so Maximum is 99999, with 2 decimal
                // places and thousands separators. A set MaxValue keeps its own limit.
                if (maxValue == null && digits > 0 && digits < 28) Maximum = (decimal)Math.Pow(10, digits) - 1;
                if (minValue == null) Minimum = 0;
            }
        }

        /// <summary>Text shows the new value before ValueChanged is raised, as the editor's Value and Text are one.</summary>
        protected override void OnValueChanged(EventArgs e)
        {
            UpdateEditText();
            base.OnValueChanged(e);
            if (ValueChanged != null) ValueChanged(this, e);
        }

        /// <summary>Typed digits count once the editor is left (Mono's NumericUpDown keeps them as text only).</summary>
        protected override void OnLeave(EventArgs e) { ValidateEditText(); base.OnLeave(e); }

        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A set of radio buttons, one for each item; Value is the checked item's DataValue.</summary>
    public class UltraOptionSet : FlowLayoutPanel, ISupportInitialize
    {
        private readonly ValueListItemsCollection items = new ValueListItemsCollection();
        private int checkedIndex = -1;
        public event EventHandler ValueChanged;

        public UltraOptionSet()
        {
            FlowDirection = FlowDirection.TopDown;
            WrapContents = true;
            items.Changed += delegate { Rebuild(); };
        }

        public ValueListItemsCollection Items { get { return items; } }
        public int ItemSpacingVertical { get; set; }
        public int ItemSpacingHorizontal { get; set; }
        public int TextIndentation { get; set; }
        /// <summary>
        /// MaxColumnWidth, MinColumnWidth, TextIndentation, ItemAppearance and BorderStyle are
        /// stored only and change nothing shown; UltraOptionSet lays out and draws the items with
        /// them.
        /// </summary>
        public int MaxColumnWidth { get; set; }
        public int MinColumnWidth { get; set; }
        public bool UseMnemonics { get; set; }
        public Infragistics.Win.Appearance ItemAppearance { get; set; }
        public new UIElementBorderStyle BorderStyle { get; set; }
        public Color BackColorInternal { get { return BackColor; } set { BackColor = value; } }

        public int CheckedIndex
        {
            get { return checkedIndex; }
            set
            {
                if (value < -1 || value >= items.Count) value = -1;
                if (value == checkedIndex) return;
                checkedIndex = value;
                for (int i = 0; i < Controls.Count; i++) ((RadioButton)Controls[i]).Checked = i == value;
                if (ValueChanged != null) ValueChanged(this, EventArgs.Empty);
            }
        }

        public ValueListItem CheckedItem
        {
            get { return checkedIndex < 0 ? null : items[checkedIndex]; }
            set { CheckedIndex = value == null ? -1 : items.IndexOf(value); }
        }

        public object Value
        {
            get { return CheckedItem == null ? null : CheckedItem.DataValue; }
            set { CheckedItem = items.ValueList.FindByDataValue(value); }
        }

        private void Rebuild()
        {
            SuspendLayout();
            Controls.Clear();
            for (int i = 0; i < items.Count; i++)
            {
                RadioButton r = new RadioButton();
                r.AutoSize = true;
                r.Text = items[i].DisplayText;
                r.UseMnemonic = UseMnemonics;
                r.Checked = i == checkedIndex;
                // The spacing is read only when the buttons are rebuilt. Changing
                // ItemSpacingVertical or ItemSpacingHorizontal later has no effect until the items
                // change or EndInit runs.
                r.Margin = new Padding(0, 0, ItemSpacingHorizontal, ItemSpacingVertical);
                int index = i;
                r.CheckedChanged += delegate { if (r.Checked) CheckedIndex = index; };
                Controls.Add(r);
            }
            if (checkedIndex >= items.Count) checkedIndex = -1;
            ResumeLayout();
        }

        public void BeginInit() { }
        public void EndInit() { Rebuild(); }
    }
}
