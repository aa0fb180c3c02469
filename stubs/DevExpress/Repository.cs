// Stand-in for DevExpress.XtraEditors.Repository (DevExpress WinForms, not served): the settings objects that
// the editors expose as Properties. A change of a setting is applied to the owning editor at once.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Repository
{
    /// <summary>
    /// Base of an editor's settings.
    /// </summary>
    public class RepositoryItem : Component, ISupportInitialize
    {
        /// <summary>
        /// Raised when a setting changes, so the owning editor applies it.
        /// </summary>
        internal event EventHandler Changed;

        /// <summary>
        /// The type name under which the editor of this item is registered.
        /// </summary>
        public virtual string EditorTypeName
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Copies the settings of another item. The base item holds none.
        /// </summary>
        public virtual void Assign(RepositoryItem item)
        {
        }

        internal void OnChanged()
        {
            Changed?.Invoke(this, EventArgs.Empty);
        }

        void ISupportInitialize.BeginInit()
        {
        }

        void ISupportInitialize.EndInit()
        {
        }
    }

    /// <summary>
    /// Settings of a text editor.
    /// </summary>
    public class RepositoryItemTextEdit : RepositoryItem
    {
        private string _nullValuePrompt;
        private bool _nullValuePromptShowForEmptyValue;
        private bool _useSystemPasswordChar;

        /// <summary>
        /// Grey text shown while the editor is empty and not focused.
        /// </summary>
        public string NullValuePrompt
        {
            get { return _nullValuePrompt; }
            set { _nullValuePrompt = value; OnChanged(); }
        }

        /// <summary>
        /// Shows the prompt for an empty text too, not only for no value.
        /// </summary>
        public bool NullValuePromptShowForEmptyValue
        {
            get { return _nullValuePromptShowForEmptyValue; }
            set { _nullValuePromptShowForEmptyValue = value; OnChanged(); }
        }

        /// <summary>
        /// Masks the text as a password.
        /// </summary>
        public bool UseSystemPasswordChar
        {
            get { return _useSystemPasswordChar; }
            set { _useSystemPasswordChar = value; OnChanged(); }
        }

        /// <summary>
        /// Input mask settings.
        /// </summary>
        public MaskProperties Mask { get; } = new MaskProperties();
    }

    /// <summary>
    /// Input mask settings (kept; the spin editor formats whole numbers itself).
    /// </summary>
    public class MaskProperties
    {
        /// <summary>The mask, e.g. "N00".</summary>
        public string EditMask { get; set; }

        /// <summary>Shows placeholders for empty mask positions.</summary>
        public bool ShowPlaceHolders { get; set; }

        /// <summary>Formats the display text with the mask.</summary>
        public bool UseMaskAsDisplayFormat { get; set; }
    }

    /// <summary>
    /// Settings of a text editor with buttons.
    /// </summary>
    public class RepositoryItemButtonEdit : RepositoryItemTextEdit
    {
        private TextEditStyles _textEditStyle;

        /// <summary>
        /// The editor's buttons.
        /// </summary>
        public List<EditorButton> Buttons { get; } = new List<EditorButton>();

        /// <summary>
        /// Whether the user can type into the editor.
        /// </summary>
        public TextEditStyles TextEditStyle
        {
            get { return _textEditStyle; }
            set { _textEditStyle = value; OnChanged(); }
        }
    }

    /// <summary>
    /// Settings of a PopupContainerEdit.
    /// </summary>
    public class RepositoryItemPopupContainerEdit : RepositoryItemButtonEdit
    {
        /// <summary>
        /// The control shown in the popup.
        /// </summary>
        public PopupContainerControl PopupControl { get; set; }
    }

    /// <summary>
    /// Settings of a ComboBoxEdit.
    /// </summary>
    public class RepositoryItemComboBox : RepositoryItemButtonEdit
    {
        private readonly ComboBox _owner;

        internal RepositoryItemComboBox(ComboBox owner)
        {
            _owner = owner;
        }

        /// <summary>
        /// The items of the drop-down list.
        /// </summary>
        public ComboBox.ObjectCollection Items
        {
            get { return _owner.Items; }
        }
    }

    /// <summary>
    /// Settings of a SpinEdit.
    /// </summary>
    public class RepositoryItemSpinEdit : RepositoryItemButtonEdit
    {
        private bool _isFloatValue = true;

        /// <summary>
        /// False limits the value to whole numbers.
        /// </summary>
        public bool IsFloatValue
        {
            get { return _isFloatValue; }
            set { _isFloatValue = value; OnChanged(); }
        }
    }

    /// <summary>
    /// Settings of a TimeEdit.
    /// </summary>
    public class RepositoryItemTimeEdit : RepositoryItemButtonEdit
    {
    }

    /// <summary>
    /// Settings of a CheckEdit.
    /// </summary>
    public class RepositoryItemCheckEdit : RepositoryItem
    {
        private string _caption;
        private CheckStyles _checkStyle;
        private int _radioGroupIndex = -1;

        /// <summary>
        /// The text beside the check mark.
        /// </summary>
        public string Caption
        {
            get { return _caption; }
            set { _caption = value; OnChanged(); }
        }

        /// <summary>
        /// Check box or radio button.
        /// </summary>
        public CheckStyles CheckStyle
        {
            get { return _checkStyle; }
            set { _checkStyle = value; OnChanged(); }
        }

        /// <summary>
        /// Radio editors of one parent with the same index form a group (-1: none).
        /// </summary>
        public int RadioGroupIndex
        {
            get { return _radioGroupIndex; }
            set { _radioGroupIndex = value; OnChanged(); }
        }
    }
}
