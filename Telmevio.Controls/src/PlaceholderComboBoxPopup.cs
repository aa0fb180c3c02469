/*
 * Shows the placeholder collection as a two-column tree of names and sample values inside a popup
 * container. The tree is bound to the collection passed to the constructor. A double-click on a
 * placeholder row stores that record as CurrentPlaceholder and raises PlaceholderSelected; the
 * owning editor closes the popup on that event and reads CurrentPlaceholder when it closes.
 * ResetSelectedPlaceholder has to run on each show, or an earlier pick is reported again. Node
 * images come from the collection set through ImageList, chosen by each record's ImageIndex.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraTreeList.Columns;

namespace Telmevio.Controls
{
	/// <summary>
	/// Render Popup for PlaceholderComboBox
	/// </summary>
	public class PlaceholderComboBoxPopup : PopupContainerControl
	{
		private PlaceholderInfoCollection _placeholders;
		private PlaceholderInfo _currentPlaceholder;

		public event EventHandler PlaceholderSelected;
		protected virtual void OnPlaceholderSelected()
		{
			EventHandler handler = PlaceholderSelected;
			if (handler != null) handler(this, EventArgs.Empty);
		}
		public PlaceholderComboBoxPopup(PlaceholderInfoCollection placeholderInfoCollection)
		{
			_placeholders = placeholderInfoCollection;
			InitializeComponent();
			_treeList.DoubleClick += TreeListOnDoubleClick;
			_treeList.GetStateImage += TreeListOnGetStateImage;
			_treeList.GetSelectImage += TreeListOnGetSelectImage;

			// The data source is set after InitializeComponent has added the Name and Value
			// columns. The collection implements the virtual tree interface, so the tree asks it
			// for child nodes and cell text.
			_treeList.DataSource = _placeholders;
		}

		public ImageCollection ImageList
		{
			get { return (ImageCollection)_treeList.StateImageList; }
			set { _treeList.StateImageList = value; }
		}

		public PlaceholderInfo CurrentPlaceholder
		{
			get { return _currentPlaceholder; }
		}

		public void ResetSelectedPlaceholder()
		{
			_currentPlaceholder = null;
		}

		private void TreeListOnDoubleClick(object sender, EventArgs eventArgs)
		{
			// Cleared first, so a double-click on empty space or on a category leaves nothing
			// selected.
			_currentPlaceholder = null;
			Point point = Control.MousePosition;
			// MousePosition is in screen coordinates. It is converted to this control's client
			// coordinates, which match the tree's coordinates because the tree fills the control.
			var hitInfo = _treeList.CalcHitInfo(PointToClient(point));
			if (hitInfo.Node != null)
			{
				var ph = _treeList.GetDataRecordByNode(hitInfo.Node) as PlaceholderInfo;
				// Category rows are only groups and cannot be picked.
				if(ph.IsCategory)
					return;
				_currentPlaceholder = ph;
				OnPlaceholderSelected();
			}
		}

		private void TreeListOnGetStateImage(object sender, DevExpress.XtraTreeList.GetStateImageEventArgs e)
		{
			// With no images loaded, the default node image is left as it is.
			if (_treeList.StateImageList == null || ((ImageCollection)_treeList.StateImageList).Images.Count == 0)
				return;
			PlaceholderInfo info = ((PlaceholderInfo)(_treeList.GetDataRecordByNode(e.Node)));
			if (info == null)
				return;
			// Placeholders added through AddPlaceholder carry -1 here; only categories get the
			// caller's index.
			e.NodeImageIndex = info.ImageIndex;
            
		}
		private void TreeListOnGetSelectImage(object sender, DevExpress.XtraTreeList.GetSelectImageEventArgs e)
		{
			if (_treeList.StateImageList == null || ((ImageCollection)_treeList.StateImageList).Images.Count == 0)
				return;

			PlaceholderInfo info = ((PlaceholderInfo)(_treeList.GetDataRecordByNode(e.Node)));
			if (info == null)
				return;
			e.NodeImageIndex = info.ImageIndex;
        }

        /// <summary>
        /// Created with the instance so that InitializeComponent, which the constructor calls, can
        /// configure them.
        /// </summary>
        private DevExpress.XtraTreeList.TreeList _treeList = new DevExpress.XtraTreeList.TreeList();
        private DevExpress.XtraTreeList.Columns.TreeListColumn _phNameColumn = new DevExpress.XtraTreeList.Columns.TreeListColumn();
        private DevExpress.XtraTreeList.Columns.TreeListColumn _phValueColumn = new DevExpress.XtraTreeList.Columns.TreeListColumn();

        private void InitializeComponent()
        {
            _phNameColumn.Caption = "Name";
            _phNameColumn.Name = "_phNameColumn";
            _phNameColumn.FieldName = "Name";
            _phNameColumn.MinWidth = 33;
            _phNameColumn.Visible = true;
            _phNameColumn.VisibleIndex = 0;
            _phNameColumn.OptionsColumn.AllowMove = false;
            _phNameColumn.OptionsColumn.AllowSort = false;
            _phNameColumn.OptionsColumn.ReadOnly = true;
            _phNameColumn.OptionsColumn.AllowEdit = false;
            _phValueColumn.Caption = "Sample Value";
            _phValueColumn.Name = "_phValueColumn";
            _phValueColumn.FieldName = "Value";
            _phValueColumn.MinWidth = 33;
            _phValueColumn.Visible = true;
            _phValueColumn.VisibleIndex = 1;
            _phValueColumn.OptionsColumn.AllowMove = false;
            _phValueColumn.OptionsColumn.AllowSort = false;
            _phValueColumn.OptionsColumn.ReadOnly = true;
            _phValueColumn.OptionsColumn.AllowEdit = false;

            this.Controls.Add(this._treeList);
            this._treeList.Dock = System.Windows.Forms.DockStyle.Fill;
            this._treeList.Name = "_treeList";
            this._treeList.TreeLineStyle = DevExpress.XtraTreeList.LineStyle.None;
            this._treeList.OptionsView.ShowHorzLines = false;
            this._treeList.OptionsView.ShowVertLines = false;
            this._treeList.OptionsView.ShowIndicator = false;
            this._treeList.Columns.AddRange(new DevExpress.XtraTreeList.Columns.TreeListColumn[]
            {
                _phNameColumn,
                _phValueColumn
            });
            _treeList.Refresh();

        }
        /// <summary>
        /// Sums the heights of the rows that have layout info, then adds the column header height,
        /// the tree's non-client height and a 30-pixel margin. For example, 3 rows of 20 with a
        /// 22-pixel header and 4 pixels of border give 60 + 22 + 4 + 30 = 116. Rows that have not
        /// been laid out add nothing.
        /// </summary>
        internal void AutoSizeContainer()
        {
            int variance = _treeList.Height - _treeList.ViewInfo.ViewRects.Client.Height;

            int newHeight = 0;
            for (int i = 0; i < _treeList.VisibleNodesCount; i++)
            {
                var node = _treeList.GetNodeByVisibleIndex(i);
                var nodeInfo = _treeList.ViewInfo.RowsInfo[node];
                if (nodeInfo == null)
                {
                    continue;
                }
                else
                    newHeight += nodeInfo.Bounds.Height;
            }
            newHeight += _treeList.ViewInfo.ViewRects.ColumnPanel.Height + variance;
            Height = newHeight + 30;
            
        }

	}
}
