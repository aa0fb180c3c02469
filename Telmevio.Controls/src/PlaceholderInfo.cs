/*
 * Represents one tree record, which is either a category or a placeholder. A category's children
 * are in its Placeholders collection. The Name, Value and IsCategory setters ignore unchanged
 * values. When Owner is set, these setters ask the owning binding list to reset this record's row,
 * so bound views redraw it.
 */
using System;
using System.ComponentModel;

namespace Telmevio.Controls
{
	/// <summary>
	/// Contains the necessary information about a placeholder.
	/// A placeholder can also be a category, meaning that it is the toplevel node and serves as category for others.
	/// </summary>
	public class PlaceholderInfo
	{
	    /// <summary>
	    /// Category
	    /// </summary>
	    private bool _isCategory = true;

        /// <summary>
        /// The default record is an empty category with no image and no owner.
        /// </summary>
        public PlaceholderInfo()
        {
            _owner = null;
            _name = "";
            _value = "";
            _isCategory = true;
            ImageIndex = -1;
            _placeholders = new PlaceholderInfoCollection();
        }
	    /// <summary>
	    /// The isPlaceholder flag is stored inverted as the category flag, and Owner stays null.
	    /// </summary>
	    public PlaceholderInfo(string name, string value, bool isPlaceholder, int imageIndex)
	    {
	        _name = name;
	        _value = value;
	        _isCategory = !isPlaceholder;
	        ImageIndex = imageIndex;
            _placeholders = new PlaceholderInfoCollection();
        }
	    /// <summary>
	    /// Uses the given collection as the child list, in place of the new one the chained
	    /// constructor creates.
	    /// </summary>
	    public PlaceholderInfo(PlaceholderInfoCollection placeholders, string name, string value, bool isPlaceholder, int imageIndex)
			: this(name, value, isPlaceholder, imageIndex)
		{
			_placeholders = placeholders;
		}
		#region Propertys
	    public bool IsCategory
	    {
	        get { return _isCategory; }
	        set
	        {
	            // Comparing first means an unchanged value raises no list-change notification.
	            if (IsCategory == value)
	                return;
	            _isCategory = value;
                OnChanged();
            }
	    }

	    public string Name
	    {
	        get { return _name; }
	        set
	        {
	            if (Name == value)
	                return;
	            _name = value;
                OnChanged();
            }
	    }

	    public string Value
	    {
	        get { return _value; }
	        set
	        {
	            if (Value == value)
	                return;
                _value = value;
                OnChanged();
            }
	    }
	    [Browsable(false)]
	    public PlaceholderInfoCollection Owner
	    {
	        get { return _owner; }
	        set { _owner = value; }
	    }
	    [Browsable(false)]
	    public PlaceholderInfoCollection Placeholders
	    {
	        get { return _placeholders; }
	    }

	    /// <summary>
	    /// -1 means no image; the popup uses this value directly as the node's image index.
	    /// </summary>
	    public int ImageIndex
	    {
	        get { return _imageIndex; }
	        set { _imageIndex = value; }
	    }
	    #endregion 

		private void OnChanged()
		{
		    if (_owner == null)
		        return;
			// ResetItem raises a ListChanged item-change event for this record's position in the
			// owning list.
			_owner.ResetItem(_owner.IndexOf(this));
		}
		
		private  PlaceholderInfoCollection _owner;
		private string _name;
		private string _value;
        // Index of image to display.
		private int _imageIndex;

		/// <summary>
		/// Child values if this particular info class represents a category.
		/// </summary>
		private PlaceholderInfoCollection _placeholders;
	}
}
