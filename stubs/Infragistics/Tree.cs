// Stand-in for the Infragistics UltraWin* control suite (Infragistics.Win.UltraWinTree): UltraTree on
// the standard WinForms TreeView; each UltraTreeNode wraps one TreeNode.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    public enum NodePosition { First, Last, Next, Previous }
    public enum NodeStyle { Default, Standard, CheckBox, CheckBoxTriState, OptionButton }
    public enum SortType { Default, None, Ascending, Descending }

    /// <summary>Holds SelectType as a Visual Basic module member: a caller that imports both this
    /// namespace and UltraWinGrid then gets the grid's SelectType unqualified, while the qualified
    /// UltraWinTree.SelectType still names this one.</summary>
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    public static class TreeEnums
    {
        public enum SelectType { Default, None, Single, Extended }
    }
    public enum ViewStyle { Default, Standard, Grid, OutlookExpress }

    /// <summary>Settings of a tree, a node or a node collection: style, sorting, node images.</summary>
    public class Override
    {
        private Infragistics.Win.Appearance nodeAppearance, selectedAppearance;
        internal event EventHandler ImageChanged;
        private NodeStyle nodeStyle;
        internal event EventHandler StyleChanged;
        public NodeStyle NodeStyle { get { return nodeStyle; } set { nodeStyle = value; if (StyleChanged != null) StyleChanged(this, EventArgs.Empty); } }
        public SortType Sort { get; set; }
        public TreeEnums.SelectType SelectionType { get; set; }
        public DefaultableBoolean HotTracking { get; set; }
        public Infragistics.Win.Appearance NodeAppearance { get { return nodeAppearance ?? (NodeAppearance = new Infragistics.Win.Appearance()); } set { nodeAppearance = Watch(value); } }
        public Infragistics.Win.Appearance SelectedNodeAppearance { get { return selectedAppearance ?? (SelectedNodeAppearance = new Infragistics.Win.Appearance()); } set { selectedAppearance = Watch(value); } }

        private Infragistics.Win.Appearance Watch(Infragistics.Win.Appearance a)
        {
            if (a != null) a.ImageChanged += delegate { if (ImageChanged != null) ImageChanged(this, EventArgs.Empty); };
            if (ImageChanged != null) ImageChanged(this, EventArgs.Empty);
            return a;
        }
        internal object Image { get { return nodeAppearance == null ? null : nodeAppearance.Image; } }
        internal object SelectedImage { get { return selectedAppearance == null ? Image : selectedAppearance.Image ?? Image; } }
    }

    public class UltraTreeColumnSet { }

    public class TreeColumnSettings
    {
        public UltraTreeColumnSet RootColumnSet { get; set; }
    }

    public class NodeEnumerator { }

    public class UltraTreeNode : Infragistics.Shared.SubObjectBase
    {
        internal readonly TreeNode Node;
        private TreeNodesCollection nodes;
        private readonly Override nodeOverride = new Override();

        public UltraTreeNode() : this(null, "") { }
        public UltraTreeNode(string key, string text)
        {
            Node = new TreeNode(text);
            Node.Name = key ?? "";
            Node.Tag = this;
            nodeOverride.ImageChanged += delegate { ApplyImage(); };
        }

        internal static UltraTreeNode From(TreeNode n) { return n == null ? null : (UltraTreeNode)n.Tag; }

        public string Key { get { return Node.Name; } set { Node.Name = value; } }
        public string Text { get { return Node.Text; } set { Node.Text = value; } }
        public TreeNodesCollection Nodes { get { return nodes ?? (nodes = new TreeNodesCollection(Node.Nodes, this)); } }
        public bool HasNodes { get { return Node.Nodes.Count > 0; } }
        public UltraTreeNode Parent { get { return From(Node.Parent); } }
        public UltraTreeNode RootNode { get { TreeNode n = Node; while (n.Parent != null) n = n.Parent; return From(n); } }
        public int GetNodeCount(bool includeSubTrees) { return Node.GetNodeCount(includeSubTrees); }
        public bool IsSelectable { get { return Node.TreeView != null; } }
        internal UltraTree Control { get { return Node.TreeView as UltraTree; } }
        public int Index { get { return Node.Index; } }
        public string FullPath { get { return Node.FullPath; } }
        public Override Override { get { return nodeOverride; } }
        public Rectangle Bounds { get { return Node.Bounds; } }
        public bool IsInView { get { return Node.IsVisible; } }
        public UltraTreeNode NextVisibleNode { get { return From(Node.NextVisibleNode); } }

        public bool Expanded
        {
            get { return Node.IsExpanded; }
            set { if (value) Node.Expand(); else Node.Collapse(); }
        }

        public bool Selected
        {
            get { return Node.TreeView != null && Node.TreeView.SelectedNode == Node; }
            set { if (Node.TreeView != null) { if (value) Node.TreeView.SelectedNode = Node; else if (Selected) Node.TreeView.SelectedNode = null; } }
        }

        public CheckState CheckedState
        {
            get { return Node.Checked ? CheckState.Checked : CheckState.Unchecked; }
            // Indeterminate is stored as unchecked, so it reads back as Unchecked. UltraTree's
            // tri-state nodes keep CheckState.Indeterminate.
            set { Node.Checked = value == CheckState.Checked; }
        }

        public void BringIntoView() { Node.EnsureVisible(); }
        /// <summary>
        /// includeChildren is ignored, so only the node itself is scrolled into view. UltraTree's
        /// overload also brings as many of the node's children into view as fit.
        /// </summary>
        public void BringIntoView(bool includeChildren) { Node.EnsureVisible(); }
        public void Remove() { Node.Remove(); }
        public void CollapseAll() { Node.Collapse(false); }

        public UltraTreeNode GetSibling(NodePosition position)
        {
            switch (position)
            {
                case NodePosition.Next: return From(Node.NextNode);
                case NodePosition.Previous: return From(Node.PrevNode);
                case NodePosition.First: return Node.Parent == null ? (Node.TreeView == null ? null : From(Node.TreeView.Nodes[0])) : From(Node.Parent.FirstNode);
                default: return Node.Parent == null ? (Node.TreeView == null ? null : From(Node.TreeView.Nodes[Node.TreeView.Nodes.Count - 1])) : From(Node.Parent.LastNode);
            }
        }

        internal void ApplyImage()
        {
            object image = nodeOverride.Image, selected = nodeOverride.SelectedImage;
            if (image is int) Node.ImageIndex = (int)image; else if (image is string) Node.ImageKey = (string)image;
            if (selected is int) Node.SelectedImageIndex = (int)selected; else if (selected is string) Node.SelectedImageKey = (string)selected;
        }
    }

    /// <summary>The child nodes of a node or the root nodes of a tree.</summary>
    public class TreeNodesCollection : IEnumerable
    {
        private readonly TreeNodeCollection inner;
        private readonly Override nodesOverride = new Override();
        internal UltraTree Tree;
        internal TreeNodesCollection(TreeNodeCollection inner, UltraTreeNode parent) { this.inner = inner; ParentNode = parent; }

        public Override Override { get { return nodesOverride; } }

        public UltraTreeNode ParentNode { get; private set; }
        public int Count { get { return inner.Count; } }
        public UltraTreeNode this[int index] { get { return UltraTreeNode.From(inner[index]); } }
        public UltraTreeNode this[string key] { get { int i = inner.IndexOfKey(key); return i < 0 ? null : UltraTreeNode.From(inner[i]); } }

        public UltraTreeNode Add(string key, string text) { return Add(new UltraTreeNode(key, text)); }
        public UltraTreeNode Add(string key) { return Add(new UltraTreeNode(key, key)); }
        /// <summary>Adds the node, in text order when this collection or the tree sorts ascending.</summary>
        public UltraTreeNode Add(UltraTreeNode node)
        {
            UltraTree tree = Tree ?? (ParentNode == null ? null : ParentNode.Control);
            SortType sort = nodesOverride.Sort != SortType.Default ? nodesOverride.Sort : tree == null ? SortType.Default : tree.Override.Sort;
            int at = inner.Count;
            // Only Ascending places the node by text: Descending appends at the end just like None
            // and Default. UltraTree also sorts descending.
            if (sort == SortType.Ascending)
                while (at > 0 && string.Compare(inner[at - 1].Text, node.Text, StringComparison.CurrentCultureIgnoreCase) > 0) at--;
            inner.Insert(at, node.Node);
            Touch(node);
            return node;
        }
        public void Insert(int index, UltraTreeNode node) { inner.Insert(index, node.Node); Touch(node); }
        public void RemoveAt(int index) { inner.RemoveAt(index); }
        public void Remove(UltraTreeNode node) { inner.Remove(node.Node); }
        public void Clear() { inner.Clear(); }
        public bool Exists(string key) { return inner.ContainsKey(key); }
        public IEnumerator GetEnumerator() { foreach (TreeNode n in inner) yield return UltraTreeNode.From(n); }

        private static void Touch(UltraTreeNode node)
        {
            node.ApplyImage();
            foreach (TreeNode child in node.Node.Nodes) Touch(UltraTreeNode.From(child));
        }
    }

    public class SelectedNodesCollection : IEnumerable
    {
        /// <summary>
        /// Holds at most one node, the active one, whatever SelectionType says. UltraTree with
        /// Extended selection lists every selected node.
        /// </summary>
        private readonly List<UltraTreeNode> list = new List<UltraTreeNode>();
        private readonly TreeView tree;
        internal SelectedNodesCollection(TreeView tree, UltraTreeNode node) { this.tree = tree; if (node != null) list.Add(node); }
        public void Clear() { list.Clear(); if (tree != null) tree.SelectedNode = null; }
        public int Count { get { return list.Count; } }
        public UltraTreeNode this[int index] { get { return list[index]; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; private set; }
    }

    public class CancelableNodeEventArgs : CancelEventArgs
    {
        public CancelableNodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; private set; }
    }

    public class SelectEventArgs : EventArgs
    {
        public SelectEventArgs(SelectedNodesCollection nodes) { NewSelections = nodes; }
        public SelectedNodesCollection NewSelections { get; private set; }
    }

    public class BeforeSelectEventArgs : CancelEventArgs
    {
        public BeforeSelectEventArgs(SelectedNodesCollection nodes) { NewSelections = nodes; }
        public SelectedNodesCollection NewSelections { get; private set; }
    }

    public delegate void BeforeNodeChangedEventHandler(object sender, CancelableNodeEventArgs e);
    public delegate void AfterNodeChangedEventHandler(object sender, NodeEventArgs e);
    public delegate void BeforeNodeSelectEventHandler(object sender, BeforeSelectEventArgs e);
    public delegate void AfterNodeSelectEventHandler(object sender, SelectEventArgs e);

    /// <summary>The tree: a TreeView whose nodes are UltraTreeNodes and whose events carry them.</summary>
    public class UltraTree : TreeView, ISupportInitialize
    {
        private TreeNodesCollection nodes;
        private Override treeOverride = new Override();
        private readonly TreeColumnSettings columnSettings = new TreeColumnSettings();
        private int updating;

        public UltraTree() { HideSelection = false; treeOverride.StyleChanged += OverrideStyleChanged; }
        /// <summary>
        /// Only the tree's own Override turns on check boxes, and only for NodeStyle.CheckBox.
        /// CheckBoxTriState and OptionButton show no boxes, and a node's or a collection's
        /// NodeStyle changes nothing, since nothing listens to their StyleChanged. UltraTree, by
        /// contrast, draws tri-state boxes and option buttons and honours NodeStyle per node.
        /// </summary>
        private void OverrideStyleChanged(object sender, EventArgs e) { if (sender == treeOverride) CheckBoxes = treeOverride.NodeStyle == NodeStyle.CheckBox; }
        /// <summary>Click is raised once the clicked node is selected (the TreeView selects on mouse up, after Click).</summary>
        protected override void OnClick(EventArgs e) { if (IsHandleCreated) BeginInvoke((MethodInvoker)delegate { base.OnClick(e); }); else base.OnClick(e); }

        public new event BeforeNodeChangedEventHandler BeforeExpand;
        public new event AfterNodeChangedEventHandler AfterExpand;
        public new event BeforeNodeSelectEventHandler BeforeSelect;
        public new event AfterNodeSelectEventHandler AfterSelect;
        public new event AfterNodeChangedEventHandler AfterCheck;

        public new TreeNodesCollection Nodes { get { if (nodes == null) { nodes = new TreeNodesCollection(base.Nodes, null); nodes.Tree = this; } return nodes; } }
        public TreeColumnSettings ColumnSettings { get { return columnSettings; } }
        public void ResetComponentSettings() { }

        public Override Override
        {
            get { return treeOverride; }
            set
            {
                treeOverride = value ?? new Override();
                treeOverride.StyleChanged += OverrideStyleChanged;
                CheckBoxes = treeOverride.NodeStyle == NodeStyle.CheckBox;
                HotTracking = treeOverride.HotTracking == DefaultableBoolean.True;
            }
        }
        /// <summary>
        /// Only stored: the control draws as a plain TreeView for every value. UltraTree lays out
        /// the Grid and OutlookExpress styles differently, with columns.
        /// </summary>
        public ViewStyle ViewStyle { get; set; }
        public string SettingsKey { get; set; }
        public bool IsUpdating { get { return updating > 0; } }
        private Infragistics.Win.Appearance appearance;
        public Infragistics.Win.Appearance Appearance { get { return appearance ?? (appearance = new Infragistics.Win.Appearance()); } set { appearance = value; } }

        public UltraTreeNode ActiveNode
        {
            get { return UltraTreeNode.From(SelectedNode); }
            set { SelectedNode = value == null ? null : value.Node; }
        }

        public SelectedNodesCollection SelectedNodes { get { return new SelectedNodesCollection(this, ActiveNode); } }

        public new UltraTreeNode TopNode
        {
            get { return UltraTreeNode.From(base.TopNode); }
            set { base.TopNode = value == null ? null : value.Node; }
        }

        public new void BeginUpdate() { updating++; base.BeginUpdate(); }
        public new void EndUpdate() { if (updating > 0) updating--; base.EndUpdate(); }

        public UltraTreeNode GetNodeFromPoint(Point p) { return UltraTreeNode.From(GetNodeAt(p)); }
        public UltraTreeNode GetNodeFromPoint(int x, int y) { return UltraTreeNode.From(GetNodeAt(x, y)); }

        public UltraTreeNode GetNodeByKey(string key)
        {
            TreeNode[] found = base.Nodes.Find(key, true);
            return found.Length == 0 ? null : UltraTreeNode.From(found[0]);
        }

        protected override void OnBeforeExpand(TreeViewCancelEventArgs e)
        {
            base.OnBeforeExpand(e);
            CancelableNodeEventArgs a = new CancelableNodeEventArgs(UltraTreeNode.From(e.Node));
            if (BeforeExpand != null) BeforeExpand(this, a);
            e.Cancel = a.Cancel;
        }

        protected override void OnAfterExpand(TreeViewEventArgs e)
        {
            base.OnAfterExpand(e);
            if (AfterExpand != null) AfterExpand(this, new NodeEventArgs(UltraTreeNode.From(e.Node)));
            Invalidate(); // children filled in on expanding are drawn anew
        }

        protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
        {
            base.OnBeforeSelect(e);
            BeforeSelectEventArgs a = new BeforeSelectEventArgs(new SelectedNodesCollection(this, UltraTreeNode.From(e.Node)));
            if (BeforeSelect != null) BeforeSelect(this, a);
            e.Cancel = a.Cancel;
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            if (AfterSelect != null) AfterSelect(this, new SelectEventArgs(new SelectedNodesCollection(this, UltraTreeNode.From(e.Node))));
        }

        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            if (AfterCheck != null) AfterCheck(this, new NodeEventArgs(UltraTreeNode.From(e.Node)));
        }

        public void BeginInit() { }
        public void EndInit() { if (appearance != null) appearance.ApplyTo(this); }
    }
}
