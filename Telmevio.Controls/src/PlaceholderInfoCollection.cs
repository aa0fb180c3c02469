using System.ComponentModel;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Nodes;

namespace Telmevio.Controls
{
	/// <summary>
	/// Binding list which contains records of PlaceholderInfo
	/// </summary>
	public class PlaceholderInfoCollection : BindingList<PlaceholderInfo>, TreeList.IVirtualTreeListData
	{
		/// <summary>
		/// Virtual tree mode: a node's children are its own Placeholders collection. The roots are
		/// asked for with the collection itself as the node, and they are its items.
		/// </summary>
		public void VirtualTreeGetChildNodes(VirtualTreeGetChildNodesInfo info)
		{
			PlaceholderInfo p = info.Node as PlaceholderInfo;
			info.Children = p != null ? p.Placeholders : this;
		}

		public void VirtualTreeGetCellValue(VirtualTreeGetCellValueInfo info)
		{
			PlaceholderInfo p = info.Node as PlaceholderInfo;
			// Columns with any other field name get no cell value.
			switch (info.Column.FieldName)
			{
				case "Name":
					info.CellData = p.Name;
					break;
				case "Value":
					info.CellData = p.Value;
					break;
			}
		}

		public void VirtualTreeSetCellValue(VirtualTreeSetCellValueInfo info)
		{
			PlaceholderInfo p = info.Node as PlaceholderInfo;
			switch (info.Column.FieldName)
			{
				case "Name":
					p.Name = (string)info.NewCellData;
					break;
				case "Value":
					p.Value = (string)info.NewCellData;
					break;
			}
		}
	}
}
