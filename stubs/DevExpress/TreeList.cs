// Stand-in for DevExpress.XtraTreeList (TreeList in virtual mode, its columns, nodes, hit test and view info;
// DevExpress WinForms, not served), drawn on a System.Windows.Forms.Control. The roots are the items of
// DataSource; a node's children and cell texts come from DataSource as TreeList.IVirtualTreeListData; a row's
// state image is the StateImageList image whose index GetStateImage gives.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    /// <summary>
    /// Tree line styles.
    /// </summary>
    public enum LineStyle
    {
        /// <summary>No tree lines.</summary>
        None
    }

    /// <summary>
    /// Display options.
    /// </summary>
    public class TreeListOptionsView
    {
        /// <summary>Draws lines between rows.</summary>
        public bool ShowHorzLines { get; set; } = true;

        /// <summary>Draws lines between columns.</summary>
        public bool ShowVertLines { get; set; } = true;

        /// <summary>Shows the row indicator (not drawn by the stand-in).</summary>
        public bool ShowIndicator { get; set; } = true;
    }

    /// <summary>
    /// What lies under a point.
    /// </summary>
    public class TreeListHitInfo
    {
        /// <summary>The node under the point, or null.</summary>
        public TreeListNode Node { get; internal set; }
    }

    /// <summary>
    /// Asks the data source for the children of a node.
    /// </summary>
    public class VirtualTreeGetChildNodesInfo
    {
        internal VirtualTreeGetChildNodesInfo(object node)
        {
            Node = node;
        }

        /// <summary>The node's data object.</summary>
        public object Node { get; }

        /// <summary>Set by the data source: the children's data objects.</summary>
        public IList Children { get; set; }
    }

    /// <summary>
    /// Asks the data source for a cell's value.
    /// </summary>
    public class VirtualTreeGetCellValueInfo
    {
        internal VirtualTreeGetCellValueInfo(object node, TreeListColumn column)
        {
            Node = node;
            Column = column;
        }

        /// <summary>The node's data object.</summary>
        public object Node { get; }

        /// <summary>The column.</summary>
        public TreeListColumn Column { get; }

        /// <summary>Set by the data source: the cell value.</summary>
        public object CellData { get; set; }
    }

    /// <summary>
    /// Hands an edited cell value to the data source (the stand-in's cells are read-only).
    /// </summary>
    public class VirtualTreeSetCellValueInfo
    {
        /// <summary>The node's data object.</summary>
        public object Node { get; internal set; }

        /// <summary>The column.</summary>
        public TreeListColumn Column { get; internal set; }

        /// <summary>The new value.</summary>
        public object NewCellData { get; internal set; }
    }

    /// <summary>
    /// Arguments of the state image request.
    /// </summary>
    public class GetStateImageEventArgs : EventArgs
    {
        /// <summary>The node.</summary>
        public TreeListNode Node { get; internal set; }

        /// <summary>The image index to draw.</summary>
        public int NodeImageIndex { get; set; }
    }

    /// <summary>
    /// Arguments of the select image request.
    /// </summary>
    public class GetSelectImageEventArgs : EventArgs
    {
        /// <summary>The node.</summary>
        public TreeListNode Node { get; internal set; }

        /// <summary>The image index to draw.</summary>
        public int NodeImageIndex { get; set; }
    }

    /// <summary>
    /// Handles the state image request of a node.
    /// </summary>
    public delegate void GetStateImageEventHandler(object sender, GetStateImageEventArgs e);

    /// <summary>
    /// Handles the select image request of a node.
    /// </summary>
    public delegate void GetSelectImageEventHandler(object sender, GetSelectImageEventArgs e);

    /// <summary>
    /// Layout of the tree.
    /// </summary>
    public class TreeListViewInfo
    {
        internal TreeListViewInfo(TreeList tree)
        {
            ViewRects = new TreeListViewRects
            {
                ColumnPanel = new Rectangle(0, 0, tree.ContentWidth, tree.HeaderHeight),
                Client = new Rectangle(0, tree.HeaderHeight, tree.ContentWidth, tree.ClientSize.Height - tree.HeaderHeight)
            };
            RowsInfo = new TreeListRowsInfo(tree);
        }

        /// <summary>The areas of the tree.</summary>
        public TreeListViewRects ViewRects { get; }

        /// <summary>The rows on screen.</summary>
        public TreeListRowsInfo RowsInfo { get; }
    }

    /// <summary>
    /// Areas of the tree.
    /// </summary>
    public class TreeListViewRects
    {
        /// <summary>The rows area.</summary>
        public Rectangle Client { get; internal set; }

        /// <summary>The column header.</summary>
        public Rectangle ColumnPanel { get; internal set; }
    }

    /// <summary>
    /// The rows on screen, by node.
    /// </summary>
    public class TreeListRowsInfo
    {
        private readonly TreeList _tree;

        internal TreeListRowsInfo(TreeList tree)
        {
            _tree = tree;
        }

        /// <summary>
        /// The row of the node, or null when it is not on screen.
        /// </summary>
        public RowInfo this[TreeListNode node]
        {
            get
            {
                Rectangle bounds = _tree.GetRowBounds(node);
                return bounds.IsEmpty ? null : new RowInfo { Bounds = bounds };
            }
        }
    }

    /// <summary>
    /// A row on screen.
    /// </summary>
    public class RowInfo
    {
        /// <summary>The row's rectangle in tree client coordinates.</summary>
        public Rectangle Bounds { get; internal set; }
    }

    /// <summary>
    /// A tree with columns. Click the +/- box, or double-click a row, to expand or collapse it.
    /// </summary>
    public class TreeList : Control
    {
        /// <summary>
        /// Supplies children and cell values in virtual mode.
        /// </summary>
        public interface IVirtualTreeListData
        {
            /// <summary>Sets info.Children to the children of info.Node.</summary>
            void VirtualTreeGetChildNodes(VirtualTreeGetChildNodesInfo info);

            /// <summary>Sets info.CellData to the value of info.Node in info.Column.</summary>
            void VirtualTreeGetCellValue(VirtualTreeGetCellValueInfo info);

            /// <summary>Stores info.NewCellData in info.Node for info.Column.</summary>
            void VirtualTreeSetCellValue(VirtualTreeSetCellValueInfo info);
        }

        #region Fields
        private const int Indent = 16;
        private readonly List<TreeListNode> _rows = new List<TreeListNode>();
        private readonly Dictionary<object, TreeListNode> _nodes = new Dictionary<object, TreeListNode>();
        private readonly VScrollBar _scroll = new VScrollBar();
        private object _dataSource;
        private TreeListNode _focused;
        #endregion

        /// <summary>
        /// Creates an empty tree.
        /// </summary>
        public TreeList()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            BackColor = SystemColors.Window;
            _scroll.Dock = DockStyle.Right;
            _scroll.Visible = false;
            _scroll.ValueChanged += (s, e) => Invalidate();
            Controls.Add(_scroll);
        }

        #region Properties
        /// <summary>
        /// The list whose items are the roots; in virtual mode it is also the IVirtualTreeListData.
        /// </summary>
        public object DataSource
        {
            get { return _dataSource; }
            set
            {
                if (_dataSource is IBindingList old)
                    old.ListChanged -= OnListChanged;
                _dataSource = value;
                if (_dataSource is IBindingList list)
                    list.ListChanged += OnListChanged;
                RefreshRows();
            }
        }

        /// <summary>
        /// The images for node states (an ImageCollection), drawn before a row's first cell.
        /// </summary>
        public object StateImageList { get; set; }

        /// <summary>
        /// Asks for the index of a row's state image before the row is drawn; -1, the default, draws none.
        /// </summary>
        public event GetStateImageEventHandler GetStateImage;

        /// <summary>
        /// Asks for the index of a row's select image (the stand-in has no select image list and draws none).
        /// </summary>
        public event GetSelectImageEventHandler GetSelectImage;

        /// <summary>
        /// Tree line style.
        /// </summary>
        public LineStyle TreeLineStyle { get; set; }

        /// <summary>
        /// Display options.
        /// </summary>
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();

        /// <summary>
        /// The columns; visible ones are drawn in VisibleIndex order.
        /// </summary>
        public List<TreeListColumn> Columns { get; } = new List<TreeListColumn>();

        /// <summary>
        /// The current layout.
        /// </summary>
        public TreeListViewInfo ViewInfo
        {
            get { return new TreeListViewInfo(this); }
        }

        /// <summary>
        /// The number of rows: roots plus the children of expanded nodes.
        /// </summary>
        public int VisibleNodesCount
        {
            get { return _rows.Count; }
        }

        internal int RowHeight
        {
            get { return Font.Height + 6; }
        }

        internal int HeaderHeight
        {
            get { return Font.Height + 8; }
        }

        internal int ContentWidth
        {
            get { return ClientSize.Width - (_scroll.Visible ? _scroll.Width : 0); }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// The node at a visible row index.
        /// </summary>
        public TreeListNode GetNodeByVisibleIndex(int index)
        {
            return index >= 0 && index < _rows.Count ? _rows[index] : null;
        }

        /// <summary>
        /// The data object a node shows.
        /// </summary>
        public object GetDataRecordByNode(TreeListNode node)
        {
            return node?.Data;
        }

        /// <summary>
        /// What lies under a point in client coordinates.
        /// </summary>
        public TreeListHitInfo CalcHitInfo(Point point)
        {
            TreeListHitInfo info = new TreeListHitInfo();
            if (point.Y >= HeaderHeight && point.X >= 0 && point.X < ContentWidth)
                info.Node = GetNodeByVisibleIndex(_scroll.Value + (point.Y - HeaderHeight) / RowHeight);
            return info;
        }
        #endregion

        #region Rows
        internal Rectangle GetRowBounds(TreeListNode node)
        {
            int index = _rows.IndexOf(node) - _scroll.Value;
            if (node == null || index < 0 || HeaderHeight + index * RowHeight >= ClientSize.Height)
                return Rectangle.Empty;
            return new Rectangle(0, HeaderHeight + index * RowHeight, ContentWidth, RowHeight);
        }

        private void OnListChanged(object sender, ListChangedEventArgs e)
        {
            RefreshRows();
        }

        private void RefreshRows()
        {
            _rows.Clear();
            if (_dataSource is IList roots)
                AddRows(roots, 0);
            int pageRows = Math.Max(1, (ClientSize.Height - HeaderHeight) / RowHeight);
            _scroll.Visible = _rows.Count > pageRows;
            _scroll.Maximum = Math.Max(0, _rows.Count - 1);
            _scroll.LargeChange = pageRows;
            _scroll.Value = Math.Min(_scroll.Value, Math.Max(0, _rows.Count - pageRows));
            Invalidate();
        }

        private void AddRows(IList items, int level)
        {
            foreach (object item in items)
            {
                TreeListNode node;
                if (!_nodes.TryGetValue(item, out node))
                    _nodes[item] = node = new TreeListNode(item);
                node.Level = level;
                IList children = GetChildren(item);
                node.HasChildren = children != null && children.Count > 0;
                _rows.Add(node);
                if (node.Expanded && node.HasChildren)
                    AddRows(children, level + 1);
            }
        }

        private IList GetChildren(object item)
        {
            IVirtualTreeListData data = _dataSource as IVirtualTreeListData;
            if (data == null)
                return null;
            VirtualTreeGetChildNodesInfo info = new VirtualTreeGetChildNodesInfo(item);
            data.VirtualTreeGetChildNodes(info);
            return info.Children;
        }

        private string GetCellText(TreeListNode node, TreeListColumn column)
        {
            IVirtualTreeListData data = _dataSource as IVirtualTreeListData;
            if (data == null)
                return string.Empty;
            VirtualTreeGetCellValueInfo info = new VirtualTreeGetCellValueInfo(node.Data, column);
            data.VirtualTreeGetCellValue(info);
            return Convert.ToString(info.CellData);
        }

        private void Toggle(TreeListNode node)
        {
            node.Expanded = !node.Expanded;
            RefreshRows();
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Re-reads the data when the tree is shown.
        /// </summary>
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
                RefreshRows();
        }

        /// <inheritdoc />
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            RefreshRows();
        }

        /// <summary>
        /// Focuses the row; a press on the +/- box expands or collapses it.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            TreeListNode node = CalcHitInfo(e.Location).Node;
            if (node == null)
                return;
            _focused = node;
            Invalidate();
            int box = node.Level * Indent;
            if (node.HasChildren && e.X >= box && e.X < box + Indent)
                Toggle(node);
        }

        /// <summary>
        /// A double-click expands or collapses a row that has children.
        /// </summary>
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            TreeListNode node = CalcHitInfo(e.Location).Node;
            int box = node == null ? 0 : node.Level * Indent;
            if (node != null && node.HasChildren && (e.X < box || e.X >= box + Indent))
                Toggle(node);
        }

        /// <inheritdoc />
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (_scroll.Visible)
                _scroll.Value = Math.Max(0, Math.Min(_scroll.Maximum - _scroll.LargeChange + 1, _scroll.Value - Math.Sign(e.Delta) * 3));
        }

        /// <summary>
        /// Draws the column header and the rows on screen.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            TreeListColumn[] columns = Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToArray();
            if (columns.Length == 0)
                return;
            int width = ContentWidth;
            int[] lefts = new int[columns.Length + 1];
            for (int i = 0; i <= columns.Length; i++)
                lefts[i] = i * width / columns.Length;
            for (int i = 0; i < columns.Length; i++)
            {
                Rectangle header = new Rectangle(lefts[i], 0, lefts[i + 1] - lefts[i], HeaderHeight);
                ControlPaint.DrawButton(g, header, ButtonState.Normal);
                TextRenderer.DrawText(g, columns[i].Caption, Font, header, SystemColors.ControlText,
                                      TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
            }
            for (int row = _scroll.Value; row < _rows.Count; row++)
            {
                TreeListNode node = _rows[row];
                Rectangle bounds = GetRowBounds(node);
                if (bounds.IsEmpty)
                    break;
                bool focused = node == _focused;
                if (focused)
                    g.FillRectangle(SystemBrushes.Highlight, bounds);
                Color textColor = focused ? SystemColors.HighlightText : ForeColor;
                for (int i = 0; i < columns.Length; i++)
                {
                    int left = lefts[i];
                    if (i == 0)
                    {
                        left += (node.Level + 1) * Indent;
                        if (node.HasChildren)
                            DrawExpandBox(g, new Rectangle(node.Level * Indent + 3, bounds.Y + (RowHeight - 9) / 2, 9, 9), node.Expanded);
                        GetSelectImage?.Invoke(this, new GetSelectImageEventArgs { Node = node, NodeImageIndex = -1 });
                        GetStateImageEventArgs state = new GetStateImageEventArgs { Node = node, NodeImageIndex = -1 };
                        GetStateImage?.Invoke(this, state);
                        List<Image> images = (StateImageList as DevExpress.Utils.ImageCollection)?.Images;
                        if (images != null && state.NodeImageIndex >= 0 && state.NodeImageIndex < images.Count)
                        {
                            g.DrawImage(images[state.NodeImageIndex], left, bounds.Y + (RowHeight - Indent) / 2, Indent, Indent);
                            left += Indent + 2;
                        }
                    }
                    Rectangle cell = new Rectangle(left, bounds.Y, lefts[i + 1] - left, RowHeight);
                    TextRenderer.DrawText(g, GetCellText(node, columns[i]), Font, cell, textColor,
                                          TextFormatFlags.VerticalCenter | TextFormatFlags.Left | TextFormatFlags.EndEllipsis);
                    if (OptionsView.ShowVertLines && i > 0)
                        g.DrawLine(SystemPens.ControlLight, lefts[i], bounds.Top, lefts[i], bounds.Bottom);
                }
                if (OptionsView.ShowHorzLines)
                    g.DrawLine(SystemPens.ControlLight, 0, bounds.Bottom - 1, width, bounds.Bottom - 1);
            }
        }
        #endregion

        private static void DrawExpandBox(Graphics g, Rectangle box, bool expanded)
        {
            g.FillRectangle(SystemBrushes.Window, box);
            g.DrawRectangle(SystemPens.ControlDark, box);
            int midY = box.Y + box.Height / 2, midX = box.X + box.Width / 2;
            g.DrawLine(SystemPens.ControlText, box.X + 2, midY, box.Right - 2, midY);
            if (!expanded)
                g.DrawLine(SystemPens.ControlText, midX, box.Y + 2, midX, box.Bottom - 2);
        }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    /// <summary>
    /// A column of a TreeList; its cells come from the data source by FieldName.
    /// </summary>
    public class TreeListColumn
    {
        /// <summary>The header text.</summary>
        public string Caption { get; set; }

        /// <summary>The component name.</summary>
        public string Name { get; set; }

        /// <summary>The field the data source is asked for.</summary>
        public string FieldName { get; set; }

        /// <summary>The minimum width.</summary>
        public int MinWidth { get; set; }

        /// <summary>Whether the column is drawn.</summary>
        public bool Visible { get; set; }

        /// <summary>The drawing order.</summary>
        public int VisibleIndex { get; set; }

        /// <summary>Column options.</summary>
        public TreeListOptionsColumn OptionsColumn { get; } = new TreeListOptionsColumn();
    }

    /// <summary>
    /// Column options (the stand-in's columns are never moved, sorted or edited).
    /// </summary>
    public class TreeListOptionsColumn
    {
        /// <summary>Allows moving.</summary>
        public bool AllowMove { get; set; } = true;

        /// <summary>Allows sorting.</summary>
        public bool AllowSort { get; set; } = true;

        /// <summary>Read-only.</summary>
        public bool ReadOnly { get; set; }

        /// <summary>Allows editing.</summary>
        public bool AllowEdit { get; set; } = true;
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    /// <summary>
    /// A row of a TreeList.
    /// </summary>
    public class TreeListNode
    {
        internal TreeListNode(object data)
        {
            Data = data;
        }

        internal object Data { get; }

        internal int Level { get; set; }

        internal bool HasChildren { get; set; }

        internal bool Expanded { get; set; }
    }
}
