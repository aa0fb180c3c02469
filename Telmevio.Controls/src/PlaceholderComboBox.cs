using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Telmevio.Common;

using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;

namespace Telmevio.Controls
{
	[ToolboxItem(true)]
    [DesignerCategory("")]
	public partial class PlaceholderComboBox : PopupContainerEdit
	{
        #region Private Fields
        private EventHandler<EventArgs<PlaceholderInfo>> _placeholderSelected;
        private PlaceholderComboBoxPopup _popup;
        private bool _useInternalTexteditor = false;
        #endregion

        #region Construction

        /// <summary>
        /// Registers the editor type before any instance is created, so the DevExpress editor
        /// registry can resolve this editor's type name.
        /// </summary>
        static PlaceholderComboBox()
        {
            PlaceholderComboBoxRepositoryItem.Register();
        }

        public PlaceholderComboBox()
		{
			// The popup is built here because ImageList and PopupSize forward to it and
			// dereference it.
			InitPopupControl();
		}
		#endregion 

        #region Propertys
        /// <summary>
        /// Sets the ImageCollection from which the images of the placeholders are drawn
        /// </summary>
        [Browsable(true)]
        [Category("TelmeVio")]
        [Description("Set the image list to give entries a fancy look")]
        public ImageCollection ImageList
        {
            get { return _popup.ImageList; }
            set { _popup.ImageList = value; }
        }

        /// <summary>
        /// If true the the internal text editor of the placeholdercombobox will be used instead of firing the 
        /// placeholder selected event
        /// </summary>
        [Browsable(true)]
        [Category("TelmeVio")]
        [Description("If true the internal text editor of the placeholdercombobox will be used instead of firing the placeholder selected event")]
        public bool UseInternalTexteditor
        {
            get { return _useInternalTexteditor; }
            set
            {
                // Standard lets the user type and receive inserted tokens. DisableTextEditor keeps
                // the text fixed, so a choice is only reported through PlaceholderSelected.
                if (value == _useInternalTexteditor)
                    return;
                _useInternalTexteditor = value;
                if(_useInternalTexteditor)
                    Properties.TextEditStyle = TextEditStyles.Standard;
                else
                    Properties.TextEditStyle = TextEditStyles.DisableTextEditor;
            }
        }
        [Browsable(false)]
        public Size PopupSize
        {
            // Falls back to the stored size while no popup exists.
            get { return _popup?.Size ?? _popupSize; }
            set
            {
                _popupSize = value;
                if (_popup != null)
                    _popup.Size = value;
            }
        }
        #endregion 

        #region public functions to manage placeholderlist
        /// <summary>
		/// Adds a place a holder to the colleciton it must be unique under the category. if the category does not exist it will be created.
		/// </summary>
		/// <param name="category"></param>
		/// <param name="placehoderName"></param>
		/// <param name="value"></param>
		public void AddPlaceholder(string category, string placehoderName, string value)
		{
			AddPlaceholder(category, placehoderName, value, -1);
		}

		/// <summary>
		/// Adds a placeholder with an image to the collection.
		/// </summary>
		/// <param name="category"></param>
		/// <param name="placehoderName"></param>
		/// <param name="value"></param>
		/// <param name="imageIndex"></param>
		public void AddPlaceholder(string category, string placehoderName, string value, int imageIndex)
		{
			Properties.AddPlaceholder(category, placehoderName, value, imageIndex);
		}

        public void RemovePlaceholder()
		{
		}

		/// <summary>
		/// Removes a whole category incl the placeholders under it.
		/// </summary>
		/// <param name="category"></param>
		public void RemoveCategory(string category)
		{
			Properties.RemoveCategory(category);
		}

		/// <summary>
		/// Trys to find a place holder with a certain name.
		/// </summary>
		/// <param name="placeholderName"></param>
		/// <returns></returns>
		public PlaceholderInfo[] FindPlaceholder(string placeholderName)
		{
			return Properties.FindPlaceholder(placeholderName);
		}
        #endregion

        #region Internal functions
		void InitPopupControl()
		{
            // A width of 0 means "not set yet", so the editor's current width is used. _popupSize
            // carries the last size over to a rebuilt popup, and the image list moves over from the
            // popup it replaces, which is then disposed.
            if (_popupSize.Width == 0)
                _popupSize.Width = Width;
			PlaceholderComboBoxPopup oldPopup = _popup;
			_popup = new PlaceholderComboBoxPopup(Properties.Placeholders){Size = _popupSize, ImageList = oldPopup?.ImageList};
			this.Properties.PopupControl = _popup;
			oldPopup?.Dispose();
		}

		/// <summary>
		/// A double-click only closes the popup. The chosen placeholder is reported from
		/// OnPopupClosed.
		/// </summary>
		void PopupOnPlaceholderSelected(object sender, EventArgs e)
		{
			ClosePopup();
		}
        private void PopupOnSizeChanged(object sender, EventArgs e)
        {
            _popupSize = _popup.Size;
            OnPopupSizeChanged();
        }
        
        private void InsertPlaceholderIntoInternalEditor(string name)
        {
            if (string.IsNullOrWhiteSpace(Text))
                Text = string.Empty;
            // The doubled braces are literal, so the name Date gives {Date}.
            string ph = $"{{{name}}}";
            int selstart = this.SelectionStart;
            // Replaces any selected text with the token. Example: text "abcd" with the caret at 2
            // and no selection, name Date, gives "ab{Date}cd" with the caret at 2 + 6 = 8.
            this.Text = this.Text.Substring(0, selstart) + ph + this.Text.Substring(selstart + this.SelectionLength);
            this.SelectionStart = selstart + ph.Length;
        }

        #endregion

        #region Overrides
        public override string EditorTypeName
		{
			get { return PlaceholderComboBoxRepositoryItem.EditorName; }
		}

		/// <summary>
		/// The properties are serialized in the object since we initialize them in the constructor 
		/// so the visual designer doesn't have to add initializing code for complex objects...
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public new PlaceholderComboBoxRepositoryItem Properties
		{
			get { return base.Properties as PlaceholderComboBoxRepositoryItem; }
		}

		/// <summary>
		/// Handlers are attached only while the popup is open. The choice is cleared after the base
		/// call so that a choice from an earlier opening is not reported again.
		/// </summary>
		protected override void OnPopupShown()
		{
			_popup.PlaceholderSelected += PopupOnPlaceholderSelected;
            _popup.SizeChanged += PopupOnSizeChanged;
            base.OnPopupShown();
			_popup.ResetSelectedPlaceholder();
		}

		protected override void OnPopupClosed(DevExpress.XtraEditors.PopupCloseMode closeMode)
		{
			// Reports for every close mode whenever a placeholder was double-clicked. Reporting
			// happens before unsubscribing. Closing without a double-click reports nothing.
			if (_popup.CurrentPlaceholder != null)
				OnPlaceholderSelected(_popup.CurrentPlaceholder);
			_popup.PlaceholderSelected -= PopupOnPlaceholderSelected;
            _popup.SizeChanged -= PopupOnSizeChanged;
            base.OnPopupClosed(closeMode);
		}

		/// <summary>
		/// Init popup at startup
		/// </summary>
		/// <param name="e"></param>
		protected override void OnEnter(EventArgs e)
		{
			base.OnEnter(e);
			InitPopupControl();

		}

        protected override void OnLostFocus(EventArgs e)
        {
            // Collapses the selection when focus leaves, so a later insertion goes in at the caret
            // instead of overwriting the old selection.
            base.SelectionLength = 0;
            base.OnLostFocus(e);
        }

        protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion 
		
		#region Event raising
	    public event EventHandler<EventArgs<PlaceholderInfo>> PlaceholderSelected
	    {
	        add {
	            // A handler that is already subscribed is not added again, so subscribing twice
	            // still fires once.
	            if (_placeholderSelected == null || !_placeholderSelected.GetInvocationList().Contains(value))
	                _placeholderSelected += value;
	        }
	        remove { _placeholderSelected -= value; }
	    }

        public event EventHandler PopupSizeChanged;

        /// <summary>
        /// In internal editor mode the token is inserted and no event is raised. Otherwise
        /// subscribers get the placeholder.
        /// </summary>
        public void OnPlaceholderSelected(PlaceholderInfo placeholderInfo)
        {
            if(UseInternalTexteditor)
                this.InsertPlaceholderIntoInternalEditor(placeholderInfo.Name);
            else
            { 
                var e = new EventArgs<PlaceholderInfo>(placeholderInfo);
                _placeholderSelected?.Invoke(this, e);
            }
        }
        /// <summary>
        /// Raised whenever the popup is resized while it is open.
        /// </summary>
        public void OnPopupSizeChanged()
        {
            PopupSizeChanged?.Invoke(this, EventArgs.Empty);
        }
        #endregion
    }
}
