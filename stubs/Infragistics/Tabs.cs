// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.UltraWinTabControl,
// Infragistics.Win.UltraWinTabs, Infragistics.Win.UltraWinStatusBar): tab controls on the standard
// WinForms TabControl, the status bar on StatusStrip.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinTabs
{
    /// <summary>
    /// Imitates the tab controls on a WinForms TabControl and the status bar on a StatusStrip. Each
    /// tab owns a TabPage, and adding, clearing or hiding tabs calls SyncPages. SyncPages rebuilds
    /// TabPages in collection order from the visible tabs, keeps the selection, and raises
    /// SelectedTabChanged when the selection moved. While syncing, SelectedTabChanging is not
    /// raised, and SelectedTabChanged is not raised between BeginInit and EndInit. The shared
    /// controls page is moved onto the selected tab and placed behind or in front of that tab's own
    /// controls. Status panels wrap status labels, and the bar's Text shows only while there are no
    /// panels.
    /// </summary>
    public enum TabLayoutStyle { SingleRowAutoSize, SingleRowSizeToFit, MultiRowAutoSize, MultiRowSizeToFit, ScrollingWithSizingTab }
}

namespace Infragistics.Win.UltraWinTabControl
{
    using Infragistics.Win.UltraWinTabs;

    public enum UltraTabControlStyle { Default, Office2003, VisualStudio2005, ExcelXP }

    /// <summary>The controls of one tab.</summary>
    public class UltraTabPageControl : Panel
    {
        public UltraTab Tab { get; internal set; }
    }

    /// <summary>Controls shown whichever tab is selected.</summary>
    public class UltraTabSharedControlsPage : Panel { }

    public class UltraTab : Infragistics.Shared.SubObjectBase
    {
        internal readonly TabPage Page = new TabPage();
        internal UltraTabControlBase Owner;
        private UltraTabPageControl tabPage;
        private bool visible = true;
        private string text;

        public UltraTab() { Page.Tag = this; }
        public UltraTab(bool isSharedTab) : this() { }

        public string Key { get; set; }
        public string Text { get { return text; } set { text = value; Page.Text = string.IsNullOrEmpty(value) ? Key : value; } }
        public int Index { get { return Owner == null ? -1 : Owner.Tabs.IndexOf(this); } }
        public bool Visible { get { return visible; } set { visible = value; if (Owner != null) Owner.SyncPages(); } }

        public UltraTabPageControl TabPage
        {
            get { return tabPage; }
            set
            {
                tabPage = value;
                if (value == null) return;
                value.Tab = this;
                value.Dock = DockStyle.Fill;
                Page.Controls.Add(value);
            }
        }

        internal void Prepare() { if (string.IsNullOrEmpty(text)) Page.Text = Key; }
    }

    public class UltraTabsCollection : IEnumerable
    {
        private readonly List<UltraTab> list = new List<UltraTab>();
        private readonly UltraTabControlBase owner;
        internal UltraTabsCollection(UltraTabControlBase owner) { this.owner = owner; }

        public int Count { get { return list.Count; } }
        public UltraTab this[int index] { get { return list[index]; } }
        public UltraTab this[string key] { get { return list.Find(t => t.Key == key); } }
        internal int IndexOf(UltraTab tab) { return list.IndexOf(tab); }

        public UltraTab Add(string key, string text)
        {
            UltraTab t = new UltraTab();
            t.Key = key;
            t.Text = text;
            list.Add(t);
            t.Owner = owner;
            owner.SyncPages();
            return t;
        }

        public void AddRange(UltraTab[] tabs)
        {
            foreach (UltraTab t in tabs) { t.Owner = owner; list.Add(t); }
            owner.SyncPages();
        }

        public void Clear() { list.Clear(); owner.SyncPages(); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class SelectedTabChangingEventArgs : CancelEventArgs { }

    public class SelectedTabChangedEventArgs : EventArgs { }

    public delegate void SelectedTabChangingEventHandler(object sender, SelectedTabChangingEventArgs e);
    public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);

    /// <summary>A TabControl whose pages follow the UltraTabs; tab page controls and the shared page
    /// handed to Controls are kept aside and shown on the tab they belong to.</summary>
    public class UltraTabControlBase : TabControl, ISupportInitialize
    {
        private readonly UltraTabsCollection tabs;
        private UltraTabSharedControlsPage shared;
        private UltraTab lastSelected;
        private int syncing;
        /// <summary>Between BeginInit and EndInit (the designer's InitializeComponent) no event is raised.</summary>
        private int initializing;

        public event SelectedTabChangingEventHandler SelectedTabChanging;
        public event SelectedTabChangedEventHandler SelectedTabChanged;

        public UltraTabControlBase() { tabs = new UltraTabsCollection(this); }

        public UltraTabsCollection Tabs { get { return tabs; } }
        /// <summary>
        /// These appearance, hot-tracking and style settings are only stored in this stub and
        /// change nothing that is drawn, unlike Infragistics, where they style the tabs.
        /// </summary>
        public Infragistics.Win.Appearance Appearance { get; set; }
        public Infragistics.Win.Appearance ClientAreaAppearance { get; set; }
        public Infragistics.Win.Appearance HotTrackAppearance { get; set; }
        public DefaultableBoolean ShowTabListButton { get; set; }
        public DefaultableBoolean UseHotTracking { get; set; }
        public UltraTabControlStyle Style { get; set; }
        /// <summary>
        /// This stub keeps only Multiline, so the getter gives back a SizeToFit value whatever was
        /// set: setting MultiRowAutoSize reads back as MultiRowSizeToFit, and setting
        /// ScrollingWithSizingTab reads back as SingleRowSizeToFit. Infragistics returns the layout
        /// style that was set.
        /// </summary>
        public TabLayoutStyle TabLayoutStyle
        {
            get { return Multiline ? TabLayoutStyle.MultiRowSizeToFit : TabLayoutStyle.SingleRowSizeToFit; }
            set { Multiline = value == TabLayoutStyle.MultiRowAutoSize || value == TabLayoutStyle.MultiRowSizeToFit; }
        }

        public UltraTabSharedControlsPage SharedControlsPage
        {
            get { return shared ?? (shared = new UltraTabSharedControlsPage()); }
            set { shared = value; ShowShared(); }
        }

        public Control.ControlCollection SharedControls { get { return SharedControlsPage.Controls; } }

        public UltraTab SelectedTab
        {
            get { return base.SelectedTab == null ? null : base.SelectedTab.Tag as UltraTab; }
            set
            {
                if (value == null) { if (TabCount > 0) { syncing++; try { SelectedIndex = -1; } catch (ArgumentException) { } finally { syncing--; } } lastSelected = null; return; }
                if (value.Page.Parent == this) base.SelectedTab = value.Page;
            }
        }

        public UltraTab ActiveTab { get { return SelectedTab; } set { SelectedTab = value; } }

        public void EndUpdate() { ResumeLayout(); }

        internal void SyncPages()
        {
            syncing++;
            try
            {
                UltraTab keep = SelectedTab;
                List<TabPage> wanted = new List<TabPage>();
                foreach (UltraTab t in tabs) if (t.Visible) { t.Prepare(); wanted.Add(t.Page); }
                for (int i = TabPages.Count - 1; i >= 0; i--) if (!wanted.Contains(TabPages[i])) TabPages.RemoveAt(i);
                for (int i = 0; i < wanted.Count; i++)
                {
                    if (i < TabPages.Count && TabPages[i] == wanted[i]) continue;
                    if (TabPages.Contains(wanted[i])) TabPages.Remove(wanted[i]);
                    TabPages.Insert(i, wanted[i]);
                }
                if (keep != null && keep.Page.Parent == this) base.SelectedTab = keep.Page;
            }
            finally { syncing--; }
            if (SelectedTab != lastSelected) RaiseChanged();
            ShowShared();
        }

        private void ShowShared()
        {
            UltraTab t = SelectedTab;
            if (shared == null || t == null) return;
            if (shared.Parent != t.Page) { shared.Dock = DockStyle.Fill; t.Page.Controls.Add(shared); }
            bool own = t.TabPage != null && t.TabPage.Controls.Count > 0;
            if (t.TabPage != null) t.TabPage.Visible = own;
            if (own) shared.SendToBack(); else shared.BringToFront();
        }

        private void RaiseChanged()
        {
            lastSelected = SelectedTab;
            ShowShared();
            if (SelectedTabChanged != null && initializing == 0) { SelectedTabChanged(this, new SelectedTabChangedEventArgs()); ShowShared(); }
        }

        protected override void OnSelecting(TabControlCancelEventArgs e)
        {
            base.OnSelecting(e);
            if (syncing > 0 || e.TabPage == null || SelectedTabChanging == null) return;
            SelectedTabChangingEventArgs a = new SelectedTabChangingEventArgs();
            SelectedTabChanging(this, a);
            e.Cancel = a.Cancel;
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            if (syncing == 0) RaiseChanged();
        }

        protected override Control.ControlCollection CreateControlsInstance() { return new PageCollection(this); }

        /// <summary>Takes TabPages as a TabControl does; other controls (tab page controls, the shared
        /// page) are only given to their tab.</summary>
        private class PageCollection : TabControl.ControlCollection
        {
            private readonly UltraTabControlBase owner;
            public PageCollection(UltraTabControlBase owner) : base(owner) { this.owner = owner; }
            public override void Add(Control value)
            {
                if (value is TabPage) { base.Add(value); return; }
                UltraTabSharedControlsPage s = value as UltraTabSharedControlsPage;
                if (s != null) owner.SharedControlsPage = s;
            }
        }

        public void BeginInit() { initializing++; }
        public void EndInit() { SyncPages(); initializing--; }
    }

    public class UltraTabControl : UltraTabControlBase { }

    public class UltraTabStripControl : UltraTabControlBase { }
}

namespace Infragistics.Win.UltraWinStatusBar
{
    public enum PanelSizingMode { Fixed, Automatic, Spring, Adjustable }
    public enum ViewStyle { Standard, Office2003 }

    public class UltraStatusPanel : Infragistics.Shared.SubObjectBase
    {
        internal readonly ToolStripStatusLabel Label = new ToolStripStatusLabel();
        private UIElementBorderStyle borderStyle;
        private PanelSizingMode sizingMode;

        public UltraStatusPanel() { Label.TextAlign = ContentAlignment.MiddleLeft; }
        public string Key { get { return Label.Name; } set { Label.Name = value; } }
        public string Text { get { return Label.Text; } set { Label.Text = value; } }
        public bool Visible { get { return Label.Available; } set { Label.Available = value; } }
        public int Width { get { return Label.Width; } set { Label.AutoSize = false; Label.Width = value; } }
        public int MinWidth { get; set; }
        public DefaultableBoolean WrapText { get; set; }
        private Infragistics.Win.Appearance appearance;
        /// <summary>Made on first use, as the control's own; its image is the label's.</summary>
        public Infragistics.Win.Appearance Appearance
        {
            get { if (appearance == null) { appearance = new Infragistics.Win.Appearance(); appearance.ImageChanged += (s, e) => Label.Image = appearance.Image as Image; } return appearance; }
            set { appearance = value; }
        }

        public PanelSizingMode SizingMode
        {
            get { return sizingMode; }
            set { sizingMode = value; Label.Spring = value == PanelSizingMode.Spring; Label.AutoSize = value != PanelSizingMode.Fixed; }
        }

        public UIElementBorderStyle BorderStyle
        {
            get { return borderStyle; }
            set
            {
                borderStyle = value;
                bool none = value == UIElementBorderStyle.None || value == UIElementBorderStyle.Default;
                Label.BorderSides = none ? ToolStripStatusLabelBorderSides.None : ToolStripStatusLabelBorderSides.All;
                Label.BorderStyle = value == UIElementBorderStyle.Solid ? Border3DStyle.Flat : Border3DStyle.SunkenOuter;
            }
        }
    }

    public class UltraStatusPanelsCollection : IEnumerable
    {
        private readonly List<UltraStatusPanel> list = new List<UltraStatusPanel>();
        private readonly UltraStatusBar owner;
        internal UltraStatusPanelsCollection(UltraStatusBar owner) { this.owner = owner; }
        public int Count { get { return list.Count; } }
        public UltraStatusPanel this[int index] { get { return list[index]; } }
        public UltraStatusPanel this[string key] { get { return list.Find(p => p.Key == key); } }
        public void Add(UltraStatusPanel panel) { list.Add(panel); owner.Items.Add(panel.Label); owner.ShowText(); }
        public void AddRange(UltraStatusPanel[] panels) { foreach (UltraStatusPanel p in panels) Add(p); }
        public void Clear() { foreach (UltraStatusPanel p in list) owner.Items.Remove(p.Label); list.Clear(); owner.ShowText(); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    /// <summary>A StatusStrip whose panels are status labels; with no panels its Text is shown.</summary>
    public class UltraStatusBar : StatusStrip, ISupportInitialize
    {
        private readonly UltraStatusPanelsCollection panels;
        private readonly ToolStripStatusLabel textLabel = new ToolStripStatusLabel();

        public UltraStatusBar()
        {
            panels = new UltraStatusPanelsCollection(this);
            textLabel.Spring = true;
            textLabel.TextAlign = ContentAlignment.MiddleLeft;
            Items.Add(textLabel);
        }

        public UltraStatusPanelsCollection Panels { get { return panels; } }
        public ViewStyle ViewStyle { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public override string Text { get { return base.Text; } set { base.Text = value; textLabel.Text = value; } }

        internal void ShowText() { textLabel.Available = panels.Count == 0; }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
