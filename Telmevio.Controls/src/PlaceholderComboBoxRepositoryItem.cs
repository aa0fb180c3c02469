/*
 * Stores the editor's settings and its tree of categories and placeholders, and registers the
 * editor type with the DevExpress editor registry. Categories are top-level records, and each
 * category's placeholders sit in that category's Placeholders collection. Names are compared with
 * the invariant culture, ignoring case, both when adding and when searching. AddPlaceholder
 * creates a missing category on demand and skips a name that already exists in that category.
 * Assign copies the base settings and the list from another item of this type.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

using DevExpress.Utils;
using DevExpress.Utils.Menu;
using DevExpress.XtraBars;

using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;

namespace Telmevio.Controls
{
	[UserRepositoryItem("Register")]
    [DesignerCategory("")]
    public class PlaceholderComboBoxRepositoryItem : RepositoryItemPopupContainerEdit
	{
		#region Constants 
		internal const string EditorName = "PlaceholderComboBox";
		#endregion 

		#region Construction
		/// <summary>
		/// Runs before the type is first used, so the registration is in place before any item is
		/// created.
		/// </summary>
		static PlaceholderComboBoxRepositoryItem()
		{
			Register();
		}

		public PlaceholderComboBoxRepositoryItem()
		{
		}

		/// <summary>
		/// When the combobox editor is going to use in the client, you have to call this method.
		/// That inializes the registration info.
		/// </summary>
		public static void Register()
		{
			// Maps EditorName to the control class, this item, PopupContainerEditViewInfo and
			// ButtonEditPainter.
			EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo(EditorName, typeof(PlaceholderComboBox),
																							 typeof(PlaceholderComboBoxRepositoryItem), typeof(PopupContainerEditViewInfo),
																							 new ButtonEditPainter(), true, null));
		}
		#endregion 

		#region Propertys
		/// <summary>
		/// Must match the name used in Register for the registry lookup to find this item.
		/// </summary>
		public override string EditorTypeName
		{
			get { return EditorName; }
		}

		/// <summary>
		/// Placeholder collection.
		/// </summary>
		private PlaceholderInfoCollection _placeholders = new PlaceholderInfoCollection();
		/// <summary>
		/// The control passes this same collection to every popup it builds, so changes here show
		/// up in the tree.
		/// </summary>
		internal PlaceholderInfoCollection Placeholders
		{
			get { return _placeholders; }
			set { _placeholders = value; }
		}
	    #endregion 

		#region Public functions
		public void AddPlaceholder(string category, string placehoderName, string value)
		{
			AddPlaceholder(category, placehoderName, value, -1);
		}
		public void AddPlaceholder(string category, string placehoderName, string value, int imageIndex)
		{
			// Example: AddPlaceholder("Customer", "Name", "x", 3) on an empty list creates
			// category Customer with image 3 and adds Name under it with image -1. A later call
			// with "name" finds the existing entry and does nothing. An existing category keeps
			// its own image index.
			PlaceholderInfo catInfo = GetCategory(category);
			if (catInfo == null) // create new category
			{
				catInfo = new PlaceholderInfo(category, "", false, imageIndex);
				Placeholders.Add(catInfo);
			}

			if (GetPlaceholder(category, placehoderName) == null)
				catInfo.Placeholders.Add(new PlaceholderInfo(placehoderName, value, true, -1));
		}
		public PlaceholderInfo GetPlaceholder(string category, string placeholder)
		{
			PlaceholderInfo catInfo = GetCategory(category);
			if (catInfo == null)
				return null;
			foreach (PlaceholderInfo info in catInfo.Placeholders)
			{
				if (info.IsCategory)
					continue;
				if (info.Name.Equals(placeholder, StringComparison.InvariantCultureIgnoreCase))
					return info;
			}
			return null;
		}
		/// <summary>
		/// Trys to find a place holder with a certain name.
		/// </summary>
		/// <param name="placeholder"></param>
		/// <returns></returns>
		public PlaceholderInfo[] FindPlaceholder(string placeholder)
		{
			// Collects matches from every category, so the same name can come back several times.
			// With no match the array is empty.
			List<PlaceholderInfo> list = new List<PlaceholderInfo>();
			foreach (PlaceholderInfo catInfo in Placeholders)
			{
				if (!catInfo.IsCategory)
					continue;
				foreach (PlaceholderInfo info in catInfo.Placeholders)
				{
					if(info.IsCategory)
						continue;
					if (info.Name.Equals(placeholder, StringComparison.InvariantCultureIgnoreCase))
						list.Add(info);
				}
			}
			return list.ToArray();
		}
		public void AddCategory(string name, int imageIndex)
		{
			// Only the category is created: AddPlaceholder would also add a placeholder without a name.
			if (GetCategory(name) == null)
				Placeholders.Add(new PlaceholderInfo(name, "", false, imageIndex));
		}
	    /// <summary>
	    /// Only top-level category records are searched, and the first name match wins.
	    /// </summary>
	    public PlaceholderInfo GetCategory(string category)
		{
			foreach (PlaceholderInfo info in Placeholders)
			{
				if (!info.IsCategory)
					continue;
				if (info.Name.Equals(category, StringComparison.InvariantCultureIgnoreCase))
					return info;
			}
			return null;
		}

		public void RemoveCategory(string category)
		{
			// An unknown name gives null; Remove then finds nothing and the list stays unchanged.
			PlaceholderInfo catInfo = GetCategory(category);
			Placeholders.Remove(catInfo);
		}
		#endregion

		/// <summary>
		/// Placeholders is cleared first, so repeated Assign calls do not pile up entries. The
		/// records are added by reference, so both items then share the same PlaceholderInfo
		/// objects. A source of another type copies only the base settings.
		/// </summary>
		public override void Assign(RepositoryItem item)
		{
			base.Assign(item);
			if (!(item is PlaceholderComboBoxRepositoryItem))
				return;
			Placeholders.Clear();
			PlaceholderComboBoxRepositoryItem source = item as PlaceholderComboBoxRepositoryItem;
			for (int i = 0; i < source.Placeholders.Count; i++)
				Placeholders.Add(source.Placeholders[i]);
		}
	}
}
