// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.UltraWinToolbars): the toolbars
// manager builds a MenuStrip for the main menu bar, a ToolStrip for every other toolbar and a
// ContextMenuStrip for each popup menu, from its tools; every click raises ToolClick with the tool.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinToolbars
{
    public enum DockedPosition { Top, Bottom, Left, Right, Floating }
    public enum ToolbarStyle { Default, Office2003, VisualStudio2005 }
    public enum RuntimeCustomizationOptions { None, AllowAll }
    public enum GrabHandleStyle { Default, None, Standard }
    public enum StateButtonMenuDisplayStyle { DisplayCheckmark, DisplayToolImage }
    public enum ToolDisplayStyle { DefaultForToolType, ImageOnlyOnToolbars, TextOnlyAlways, ImageAndText }
    public enum DropDownArrowStyle { Standard, Segmented, None }
    public enum MenuAnimationStyle { None, Random, UnfoldDown, Slide, Fade }

    public class AppearancesHolder
    {
        private Infragistics.Win.Appearance appearance;
        public Infragistics.Win.Appearance Appearance { get { return appearance ?? (appearance = new Infragistics.Win.Appearance()); } set { appearance = value; } }
        internal bool HasAppearance { get { return appearance != null; } }
    }

    /// <summary>What every instance of a tool key shares: caption, state, images, shortcut.</summary>
    public class SharedProps
    {
        internal UltraToolbarsManager Manager;
        internal string Key;
        private string caption;
        private bool enabled = true, visible = true;
        private readonly AppearancesHolder small = new AppearancesHolder(), large = new AppearancesHolder();

        public string Caption { get { return string.IsNullOrEmpty(caption) ? Key : caption; } set { caption = value; Changed(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; Changed(); } }
        public bool Visible { get { return visible; } set { visible = value; Changed(); } }
        public string Category { get; set; }
        public Shortcut Shortcut { get; set; }
        /// <summary>
        /// DisplayStyle is only stored and never read when items are built, so whether an item
        /// shows text or an image depends only on having an image and being on a toolbar; in
        /// Infragistics this property picks whether a tool shows its image, its text or both.
        /// </summary>
        public ToolDisplayStyle DisplayStyle { get; set; }
        public AppearancesHolder AppearancesSmall { get { return small; } }
        public AppearancesHolder AppearancesLarge { get { return large; } }

        private void Changed() { if (Manager != null) Manager.UpdateItems(Key); }
    }

    public class InstanceProps
    {
        public bool IsFirstInGroup { get; set; }
        public bool RecentlyUsed { get; set; }
        public DefaultableBoolean Visible { get; set; }
    }

    /// <summary>A tool: the one in the manager's Tools holds the shared properties, the copies placed on
    /// toolbars and menus (same key) read them from it.</summary>
    public class ToolBase : Infragistics.Shared.SubObjectBase
    {
        private readonly SharedProps ownShared = new SharedProps();
        private readonly InstanceProps instanceProps = new InstanceProps();
        internal UltraToolbarsManager Manager;
        internal bool IsRoot;

        public ToolBase(string key) { Key = key; ownShared.Key = key; }
        public string Key { get; private set; }
        public InstanceProps InstanceProps { get { return instanceProps; } }
        public SharedProps SharedPropsInternal { get { return ownShared; } }
        public SharedProps SharedProps { get { ToolBase r = Root; return r == null ? ownShared : r.ownShared; } }
        /// <summary>The popup menu this instance is placed in.</summary>
        public PopupMenuTool OwningMenu { get; internal set; }

        internal ToolBase Root
        {
            get
            {
                if (IsRoot || Manager == null) return IsRoot ? this : null;
                return Manager.Tools.Exists(Key) ? Manager.Tools[Key] : null;
            }
        }
    }

    public class ButtonTool : ToolBase { public ButtonTool(string key) : base(key) { } }

    public class LabelTool : ToolBase { public LabelTool(string key) : base(key) { } }

    public class StateButtonTool : ToolBase
    {
        private bool isChecked;
        public StateButtonTool(string key) : base(key) { }
        /// <summary>
        /// The optionSetKey argument is ignored, so no tools are grouped and each one toggles on
        /// its own; in Infragistics the key puts the tool into an option set, where checking one
        /// tool unchecks the others of that set.
        /// </summary>
        public StateButtonTool(string key, string optionSetKey) : base(key) { }
        public StateButtonMenuDisplayStyle MenuDisplayStyle { get; set; }
        /// <summary>Shared by every instance of the key.</summary>
        public bool Checked
        {
            get { StateButtonTool r = Root as StateButtonTool; return r == null || r == this ? isChecked : r.Checked; }
            set { StateButtonTool r = Root as StateButtonTool; if (r == null || r == this) { isChecked = value; if (Manager != null) Manager.UpdateItems(Key); } else r.Checked = value; }
        }
    }

    public class PopupMenuTool : ToolBase
    {
        private readonly ToolsCollection tools;
        public PopupMenuTool(string key) : base(key) { tools = new ToolsCollection(this); }
        /// <summary>The tools of the menu (held by the manager's instance of the key).</summary>
        public ToolsCollection Tools { get { PopupMenuTool r = Root as PopupMenuTool; return r == null || r.tools.Count == 0 ? tools : r.tools; } }
        public DropDownArrowStyle DropDownArrowStyle { get; set; }
        internal ToolsCollection OwnTools { get { return tools; } }
    }

    public class ListToolItem
    {
        internal ListToolItem(string key) { Key = key; }
        public string Key { get; private set; }
        public string Text { get; set; }
        public object Value { get; set; }
    }

    public class ListToolItemsCollection : IEnumerable
    {
        private readonly List<ListToolItem> items = new List<ListToolItem>();
        public int Count { get { return items.Count; } }
        public ListToolItem this[int index] { get { return items[index]; } }
        public ListToolItem Add(string key) { ListToolItem i = new ListToolItem(key); items.Add(i); return i; }
        public void Clear() { items.Clear(); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    /// <summary>A list of entries shown inline in a menu (an MRU list); SelectedItem is the one clicked.</summary>
    public class ListTool : ToolBase
    {
        private readonly ListToolItemsCollection items = new ListToolItemsCollection();
        private ListToolItem selected;
        public ListTool(string key) : base(key) { }
        public bool DisplayCheckmark { get; set; }
        public ListToolItemsCollection ListToolItems { get { ListTool r = Root as ListTool; return r == null || r == this ? items : r.ListToolItems; } }
        public ListToolItem SelectedItem { get { ListTool r = Root as ListTool; return r == null || r == this ? selected : r.SelectedItem; } internal set { selected = value; ListTool r = Root as ListTool; if (r != null && r != this) r.selected = value; } }
    }

    /// <summary>Tools of a toolbar or menu (instances), or of the manager (the shared roots).</summary>
    public class ToolsCollection : IEnumerable
    {
        private readonly List<ToolBase> tools = new List<ToolBase>();
        private readonly object owner;
        internal ToolsCollection(object owner) { this.owner = owner; }

        internal int Count { get { return tools.Count; } }
        public ToolBase this[int index] { get { return tools[index]; } }
        public ToolBase this[string key]
        {
            get
            {
                foreach (ToolBase t in tools) if (string.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase)) return t;
                throw new ArgumentException("Key not found: " + key, "key");
            }
        }
        internal bool Exists(string key) { foreach (ToolBase t in tools) if (string.Equals(t.Key, key, StringComparison.OrdinalIgnoreCase)) return true; return false; }
        public void AddRange(ToolBase[] range) { foreach (ToolBase t in range) Add(t); }
        internal void Add(ToolBase tool)
        {
            UltraToolbarsManager m = owner as UltraToolbarsManager;
            if (m != null) { tool.IsRoot = true; tool.Manager = m; tool.SharedPropsInternal.Manager = m; }
            if (owner is PopupMenuTool) tool.OwningMenu = (PopupMenuTool)owner;
            tools.Add(tool);
        }
        public IEnumerator GetEnumerator() { return tools.GetEnumerator(); }
        internal IEnumerable<ToolBase> All { get { return tools; } }
    }

    public class UltraToolbarSettings
    {
        public DefaultableBoolean AllowDockBottom { get; set; }
        public DefaultableBoolean AllowDockLeft { get; set; }
        public DefaultableBoolean AllowDockRight { get; set; }
        public DefaultableBoolean AllowFloating { get; set; }
        public DefaultableBoolean AllowHiding { get; set; }
        public DefaultableBoolean AllowCustomize { get; set; }
        public DefaultableBoolean FillEntireRow { get; set; }
        public DefaultableBoolean ShowToolTips { get; set; }
        public GrabHandleStyle GrabHandleStyle { get; set; }
    }

    public class UltraToolbar : Infragistics.Shared.SubObjectBase
    {
        private readonly ToolsCollection tools;
        private readonly UltraToolbarSettings settings = new UltraToolbarSettings();
        public UltraToolbar() : this("") { }
        public UltraToolbar(string key) { Key = key; tools = new ToolsCollection(this); }
        public string Key { get; private set; }
        public string Text { get; set; }
        public int DockedColumn { get; set; }
        public int DockedRow { get; set; }
        public bool IsMainMenuBar { get; set; }
        public bool ShowInToolbarList { get; set; }
        public ToolsCollection NonInheritedTools { get { return tools; } }
        public ToolsCollection Tools { get { return tools; } }
        public UltraToolbarSettings Settings { get { return settings; } }
    }

    public class UltraToolbarsCollection : IEnumerable
    {
        private readonly List<UltraToolbar> list = new List<UltraToolbar>();
        public int Count { get { return list.Count; } }
        public UltraToolbar this[int index] { get { return list[index]; } }
        public UltraToolbar this[string key] { get { return list.Find(t => t.Key == key); } }
        public void AddRange(UltraToolbar[] range) { list.AddRange(range); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class ToolEventArgs : EventArgs
    {
        public ToolEventArgs(ToolBase tool) { Tool = tool; }
        public ToolBase Tool { get; private set; }
    }

    public class CancelableToolEventArgs : CancelEventArgs
    {
        public CancelableToolEventArgs(ToolBase tool) { Tool = tool; }
        public ToolBase Tool { get; private set; }
    }

    public class ToolClickEventArgs : ToolEventArgs
    {
        public ToolClickEventArgs(ToolBase tool) : base(tool) { }
    }

    public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);
    public delegate void ToolEventHandler(object sender, ToolEventArgs e);
    public delegate void CancelableToolEventHandler(object sender, CancelableToolEventArgs e);

    /// <summary>The area of the form where toolbars dock; it holds their strips.</summary>
    public class UltraToolbarsDockArea : Panel
    {
        private DockedPosition position;
        public UltraToolbarsManager ToolbarsManager { get; set; }
        public DockedPosition DockedPosition
        {
            get { return position; }
            set
            {
                position = value;
                Dock = value == DockedPosition.Bottom ? DockStyle.Bottom : value == DockedPosition.Left ? DockStyle.Left : value == DockedPosition.Right ? DockStyle.Right : DockStyle.Top;
            }
        }

        internal void Arrange()
        {
            int size = 0;
            foreach (Control c in Controls) size += c.PreferredSize.Height;
            if (Dock == DockStyle.Top || Dock == DockStyle.Bottom) Height = size; else Width = Controls.Count == 0 ? 0 : Width;
        }
    }

    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        private readonly ToolsCollection tools;
        private readonly UltraToolbarsCollection toolbars = new UltraToolbarsCollection();
        private readonly UltraToolbarSettings toolbarSettings = new UltraToolbarSettings();
        private readonly Dictionary<string, List<ToolStripItem>> items = new Dictionary<string, List<ToolStripItem>>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<Control, string> contextMenus = new Dictionary<Control, string>();
        private readonly List<ToolStrip> strips = new List<ToolStrip>();
        private bool built;

        public event ToolClickEventHandler ToolClick;
        public event CancelableToolEventHandler BeforeToolActivate;
        public event ToolEventHandler AfterToolDeactivate;

        public UltraToolbarsManager() { tools = new ToolsCollection(this); }
        public UltraToolbarsManager(IContainer container) : this() { if (container != null) container.Add(this); }

        public ToolsCollection Tools { get { return tools; } }
        public UltraToolbarsCollection Toolbars { get { return toolbars; } }
        public UltraToolbarSettings ToolbarSettings { get { return toolbarSettings; } }
        public ContainerControl DockWithinContainer { get; set; }
        public Type DockWithinContainerBaseType { get; set; }
        public ImageList ImageListSmall { get; set; }
        public ImageList ImageListLarge { get; set; }
        public Size ImageSizeLarge { get; set; }
        public Color ImageTransparentColor { get; set; }
        /// <summary>
        /// Only stored: menus here always list every tool, and neither this value nor
        /// InstanceProps.RecentlyUsed or ShowFullMenusDelay hides any, while in Infragistics a
        /// false value makes menus first show only recently used tools and expand to the full list
        /// after a delay.
        /// </summary>
        public DefaultableBoolean AlwaysShowMenusExpanded { get; set; }
        public int DesignerFlags { get; set; }
        public bool LockToolbars { get; set; }
        public RuntimeCustomizationOptions RuntimeCustomizationOptions { get; set; }
        public int ShowFullMenusDelay { get; set; }
        public bool ShowQuickCustomizeButton { get; set; }
        /// <summary>
        /// Style and MenuAnimationStyle are stored but never read, so the strips keep the default
        /// Windows Forms look and menus open without animation, whereas in Infragistics they set
        /// how toolbars are drawn and how menus open.
        /// </summary>
        public ToolbarStyle Style { get; set; }
        public MenuAnimationStyle MenuAnimationStyle { get; set; }
        public bool UseLargeImagesOnToolbar { get; set; }

        /// <summary>Gives the control the popup menu of the key as its context menu (none for an unknown key).</summary>
        public void SetContextMenuUltra(Control control, string key)
        {
            contextMenus[control] = key;
            if (built || DockWithinContainer == null) ApplyContextMenu(control, key);
        }

        public void ShowPopup(string key, Control owner, Point screenLocation)
        {
            ContextMenuStrip menu = BuildPopup(key);
            if (menu != null) menu.Show(screenLocation);
        }

        public void BeginInit() { }

        public void EndInit()
        {
            foreach (ToolBase t in tools.All) Adopt(t);
            if (DockWithinContainer != null) Build();
        }

        private void Adopt(ToolBase t)
        {
            t.Manager = this;
            PopupMenuTool p = t as PopupMenuTool;
            if (p != null) foreach (ToolBase c in p.OwnTools.All) Adopt(c);
        }

        private void Build()
        {
            built = true;
            foreach (UltraToolbar bar in toolbars) foreach (ToolBase t in bar.Tools.All) Adopt(t);
            foreach (ToolStrip s in strips) { if (s.Parent != null) s.Parent.Controls.Remove(s); s.Dispose(); }
            strips.Clear();
            items.Clear();
            List<UltraToolbar> ordered = new List<UltraToolbar>();
            foreach (UltraToolbar bar in toolbars) ordered.Add(bar);
            ordered.Sort((a, b) => a.DockedRow != b.DockedRow ? a.DockedRow.CompareTo(b.DockedRow) : a.DockedColumn.CompareTo(b.DockedColumn));
            // Every toolbar becomes a strip in the top dock area, or straight in the container,
            // since UltraToolbar here has no docked position or floating state and the Allow*
            // settings are never read; Infragistics docks each toolbar on its own side, lets it
            // float and lets the user move or hide it as those settings allow.
            UltraToolbarsDockArea top = FindDockArea(DockedPosition.Top);
            Control parent = (Control)top ?? DockWithinContainer;
            for (int i = ordered.Count - 1; i >= 0; i--)
            {
                UltraToolbar bar = ordered[i];
                ToolStrip strip = bar.IsMainMenuBar ? new MenuStrip() : new ToolStrip();
                strip.Text = bar.Text;
                strip.Dock = DockStyle.Top;
                if (!bar.IsMainMenuBar) strip.GripStyle = ToolStripGripStyle.Hidden;
                strip.ImageList = UseLargeImagesOnToolbar ? ImageListLarge : ImageListSmall;
                foreach (ToolBase t in bar.Tools.All) AddItem(strip.Items, t, !bar.IsMainMenuBar);
                strips.Add(strip);
                parent.Controls.Add(strip);
                if (bar.IsMainMenuBar && DockWithinContainer is Form) ((Form)DockWithinContainer).MainMenuStrip = (MenuStrip)strip;
            }
            if (top != null) top.Arrange();
            foreach (KeyValuePair<Control, string> c in contextMenus) ApplyContextMenu(c.Key, c.Value);
        }

        private UltraToolbarsDockArea FindDockArea(DockedPosition position)
        {
            foreach (Control c in DockWithinContainer.Controls)
            {
                UltraToolbarsDockArea a = c as UltraToolbarsDockArea;
                if (a != null && a.DockedPosition == position && (a.ToolbarsManager == null || a.ToolbarsManager == this)) return a;
            }
            return null;
        }

        private void ApplyContextMenu(Control control, string key)
        {
            ContextMenuStrip menu = BuildPopup(key);
            control.ContextMenuStrip = menu;
        }

        private ContextMenuStrip BuildPopup(string key)
        {
            PopupMenuTool root = tools.Exists(key) ? tools[key] as PopupMenuTool : null;
            if (root == null) return null;
            ContextMenuStrip menu = new ContextMenuStrip();
            menu.ImageList = ImageListSmall;
            Fill(menu.Items, root);
            menu.Opening += delegate { Fill(menu.Items, root); };
            return menu;
        }

        private void Fill(ToolStripItemCollection target, PopupMenuTool popup)
        {
            foreach (ToolStripItem old in new ArrayList(target)) old.Dispose();
            target.Clear();
            foreach (ToolBase t in popup.Tools.All) AddItem(target, t, false);
        }

        private void AddItem(ToolStripItemCollection target, ToolBase tool, bool onToolbar)
        {
            tool.Manager = this;
            if (tool.InstanceProps.IsFirstInGroup && target.Count > 0) target.Add(new ToolStripSeparator());
            ListTool list = tool as ListTool;
            if (list != null && !onToolbar)
            {
                foreach (ListToolItem li in list.ListToolItems)
                {
                    ListToolItem entry = li;
                    ToolStripMenuItem mi = new ToolStripMenuItem(li.Text ?? li.Key);
                    mi.Click += delegate { list.SelectedItem = entry; OnToolClick(list); };
                    target.Add(mi);
                    Register(tool.Key, mi);
                }
                return;
            }
            ToolStripItem item;
            PopupMenuTool popup = tool as PopupMenuTool;
            if (tool is LabelTool) item = new ToolStripLabel();
            else if (popup != null && onToolbar) item = new ToolStripDropDownButton();
            else if (onToolbar) item = new ToolStripButton();
            else item = new ToolStripMenuItem();
            item.Name = tool.Key;
            item.Tag = tool;
            ToolStripDropDownItem dd = item as ToolStripDropDownItem;
            if (popup != null && dd != null)
            {
                foreach (ToolBase t in popup.Tools.All) AddItem(dd.DropDownItems, t, false);
                dd.DropDownOpening += delegate { Fill(dd.DropDownItems, popup); };
            }
            else
            {
                item.Click += delegate
                {
                    StateButtonTool st = tool as StateButtonTool;
                    if (st != null) st.Checked = !st.Checked;
                    OnToolClick(tool);
                };
            }
            item.MouseEnter += delegate { if (BeforeToolActivate != null) BeforeToolActivate(this, new CancelableToolEventArgs(tool)); };
            item.MouseLeave += delegate { if (AfterToolDeactivate != null) AfterToolDeactivate(this, new ToolEventArgs(tool)); };
            target.Add(item);
            Register(tool.Key, item);
            Update(item, tool, onToolbar);
        }

        private void Register(string key, ToolStripItem item)
        {
            List<ToolStripItem> list;
            if (!items.TryGetValue(key, out list)) items[key] = list = new List<ToolStripItem>();
            list.RemoveAll(i => i.IsDisposed);
            list.Add(item);
        }

        private void Update(ToolStripItem item, ToolBase tool, bool onToolbar)
        {
            SharedProps sp = tool.SharedProps;
            item.Text = sp.Caption;
            item.Enabled = sp.Enabled;
            item.Visible = sp.Visible && tool.InstanceProps.Visible != DefaultableBoolean.False;
            AppearancesHolder h = onToolbar && UseLargeImagesOnToolbar ? sp.AppearancesLarge : sp.AppearancesSmall;
            if (!h.HasAppearance) h = sp.AppearancesSmall.HasAppearance ? sp.AppearancesSmall : sp.AppearancesLarge;
            Image img = h.HasAppearance ? h.Appearance.ResolveImage(onToolbar && UseLargeImagesOnToolbar ? ImageListLarge : ImageListSmall) : null;
            item.Image = img;
            if (onToolbar && img != null) { item.DisplayStyle = ToolStripItemDisplayStyle.Image; item.ToolTipText = sp.Caption; }
            ToolStripMenuItem mi = item as ToolStripMenuItem;
            if (mi != null && sp.Shortcut != Shortcut.None) mi.ShortcutKeys = (Keys)sp.Shortcut;
            StateButtonTool st = tool as StateButtonTool;
            if (st != null)
            {
                if (mi != null) mi.Checked = st.Checked;
                ToolStripButton b = item as ToolStripButton;
                if (b != null) b.Checked = st.Checked;
            }
        }

        internal void UpdateItems(string key)
        {
            List<ToolStripItem> list;
            if (key == null || !items.TryGetValue(key, out list)) return;
            list.RemoveAll(i => i.IsDisposed);
            foreach (ToolStripItem i in list)
            {
                ToolBase t = i.Tag as ToolBase;
                if (t != null) Update(i, t, !(i is ToolStripMenuItem));
            }
        }

        private void OnToolClick(ToolBase tool)
        {
            if (ToolClick != null) ToolClick(this, new ToolClickEventArgs(tool));
        }
    }
}
