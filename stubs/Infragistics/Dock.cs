// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.UltraWinDock): a plain dock
// manager that shows each pane's control docked at its side of the host; pinning and fly-out are kept
// as values only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace Infragistics.Win.UltraWinDock
{
    public enum DockedLocation { DockedLeft, DockedRight, DockedTop, DockedBottom, Floating }
    public enum WindowStyle { Standard, VisualStudio2005, Office2007 }

    public class PaneSettings
    {
        public DefaultableBoolean AllowResize { get; set; }
        public Infragistics.Win.Appearance TabAppearance { get; set; }
    }

    public class DockablePaneBase : Infragistics.Shared.SubObjectBase
    {
        private readonly PaneSettings settings = new PaneSettings();
        public PaneSettings Settings { get { return settings; } }
        public Size Size { get; set; }
    }

    public class DockableControlPane : DockablePaneBase
    {
        public DockableControlPane(Guid id, Guid parentId, int parentIndex, Guid floatingId, int floatingIndex) { }
        public Control Control { get; set; }
        public Size FlyoutSize { get; set; }
        public Rectangle OriginalControlBounds { get; set; }
        public bool Pinned { get; set; }
    }

    public class DockAreaPane : DockablePaneBase
    {
        private readonly DockablePanesCollection panes = new DockablePanesCollection();
        public DockAreaPane(DockedLocation location, Guid id) { Location = location; }
        internal DockedLocation Location { get; private set; }
        internal List<DockablePaneBase> PaneList { get { return panes.List; } }
        public DockablePanesCollection Panes { get { return panes; } }
    }

    public class DockablePanesCollection
    {
        internal readonly List<DockablePaneBase> List = new List<DockablePaneBase>();
        public void AddRange(DockablePaneBase[] range) { List.AddRange(range); }
    }

    public class DockAreasCollection
    {
        internal readonly List<DockAreaPane> List = new List<DockAreaPane>();
        public void AddRange(DockAreaPane[] areas) { List.AddRange(areas); }
    }

    public class ControlPanesCollection
    {
        private readonly List<DockableControlPane> list;
        internal ControlPanesCollection(List<DockableControlPane> list) { this.list = list; }
        public DockableControlPane this[int index] { get { return list[index]; } }
    }

    public class UltraDockManager : Component, ISupportInitialize
    {
        private readonly DockAreasCollection areas = new DockAreasCollection();
        private readonly PaneSettings defaults = new PaneSettings();

        public UltraDockManager() { }
        public UltraDockManager(IContainer container) { if (container != null) container.Add(this); }

        public DockAreasCollection DockAreas { get { return areas; } }
        public PaneSettings DefaultPaneSettings { get { return defaults; } }
        public Color DragWindowColor { get; set; }
        public ContainerControl HostControl { get; set; }
        public ImageList ImageList { get; set; }
        public string SettingsKey { get; set; }
        public bool ShowCloseButton { get; set; }
        public DefaultableBoolean ShowMenuButton { get; set; }
        public WindowStyle WindowStyle { get; set; }

        public ControlPanesCollection ControlPanes
        {
            get
            {
                List<DockableControlPane> list = new List<DockableControlPane>();
                foreach (DockAreaPane a in areas.List) foreach (DockablePaneBase p in a.PaneList) if (p is DockableControlPane) list.Add((DockableControlPane)p);
                return new ControlPanesCollection(list);
            }
        }

        /// <summary>Closes a flown-out pane; panes are always shown here, so nothing is to close.</summary>
        public void FlyIn(bool animate) { }

        public void BeginInit() { }

        public void EndInit()
        {
            if (HostControl == null) return;
            WindowDockingArea area = null;
            foreach (Control c in HostControl.Controls)
            {
                OwnedPanel o = c as OwnedPanel;
                if (o == null || o.Owner != this) continue;
                // The other owned panels (DockableWindow, AutoHideControl, UnpinnedTabArea) are
                // only hidden and no floating or auto-hide windows are made.
                if (c is WindowDockingArea) area = (WindowDockingArea)c; else c.Visible = false;
            }
            if (area == null) return;
            foreach (DockAreaPane a in areas.List)
            {
                // Every dock area reuses the one WindowDockingArea found, so the side of the last
                // area listed wins. Each pane control is docked Fill inside it, at least 100 wide.
                // UltraDockManager instead gives each area and pane its own place.
                area.Dock = a.Location == DockedLocation.DockedRight ? DockStyle.Right : a.Location == DockedLocation.DockedTop ? DockStyle.Top : a.Location == DockedLocation.DockedBottom ? DockStyle.Bottom : DockStyle.Left;
                foreach (DockablePaneBase p in a.PaneList)
                {
                    DockableControlPane cp = p as DockableControlPane;
                    if (cp == null || cp.Control == null) continue;
                    int width = cp.OriginalControlBounds.Width > 0 ? cp.OriginalControlBounds.Width : cp.Control.Width;
                    area.Width = Math.Max(width, 100);
                    cp.Control.Dock = DockStyle.Fill;
                    area.Controls.Add(cp.Control);
                }
                area.Visible = true;
            }
        }
    }

    public class OwnedPanel : Panel
    {
        public UltraDockManager Owner { get; set; }
    }

    public class WindowDockingArea : OwnedPanel { }
    public class DockableWindow : OwnedPanel { }
    public class AutoHideControl : OwnedPanel { }
    public class UnpinnedTabArea : OwnedPanel { }
}
