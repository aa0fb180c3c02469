/*
 * A WinForms control for choosing a Docuware search dialog from any file cabinet and entering one
 * value per field of that dialog in a property grid. On load it asks the proxy for every cabinet's
 * search dialogs and binds them to a combo box. Choosing a dialog fetches its fields and rebuilds
 * the grid, prefilling values from the stored MetadataCollection. Reading MetadataCollection walks
 * the grid rows back into a new collection. DocuwareProxy must be set before the control loads,
 * and MetadataCollection and IsSearchMode before a dialog is chosen, because the list and the grid
 * are built from them at those points.
 */
using Telmevio.Controls.Telmevio.Controls;
using Telmevio.Configuration;
using Telmevio.Configuration.UIEditors;
using Telmevio.Docuware;
using Telmevio.Docuware.PlatformServices;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DocuRouter.Administration.UserControls
{
    public class DocuwareSearch : UserControl
    {
        public DocuwareSearch()
        {
            InitializeComponent();
        }

        #region events

        public event EventHandler ValueChanged;
        /// <summary>
        /// Sets the dirty flag before notifying, so a handler that reads IsDirty already sees true;
        /// nothing in this class clears the flag again.
        /// </summary>
        public void OnValueChanged()
        {
            _isDirty = true;
            // Copying the delegate to a local keeps the null check and the call on the same
            // subscriber list.
            EventHandler handler = ValueChanged;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }

        #endregion

        #region private members

        bool _isDirty = false;
        PlatformServicesProxy _dms;
        /// <summary>
        /// Source of the prefilled field values, and of the cabinet guid when no dialog is
        /// selected.
        /// </summary>
        MetadataCollection _metadataCollection;
        /// <summary>
        /// Used only as the starting value of the operator row when the grid is built; later edits
        /// live in the grid, not here.
        /// </summary>
        SearchMode _searchModeOperator;
        List<DocuwareField> _fields;
        bool _isSearchMode = false;
        bool _allowVariableSelection = true;
        bool _isLoading = false;
        bool _hideFileCabinetSelection;
        string _valueDescriptionString = "Search Value";

        private IContainer components = null;
        private GroupBox groupBox1;
        private ToolStrip toolStrip1;
        private ToolStripLabel tsLabelFileCabinet;
        private ToolStripComboBox tsComboFileCabinets;
        private ToolStripSeparator tsSeparatorFileCabinet;
        private PropertyGridEx gridFields;

        #endregion

        #region event handler

        /// <summary>
        /// Rebuilds the whole grid for the newly selected dialog, discarding any values typed for
        /// the previous one.
        /// </summary>
        private void ComboFileCabinetsOnSelectedValueChanged(object sender, EventArgs eventArgs)
        {
            // Clearing the selection, as the SelectedDialogGuid setter does, leads here with no
            // item, and the grid is then left unchanged.
            if (tsComboFileCabinets.ComboBox.SelectedItem == null)
                return;

            if (!(tsComboFileCabinets.ComboBox.SelectedItem is DocuwareDialog dialog))
                return;

            // Loads the chosen dialog's fields from the server and sorts them using the fields'
            // own ordering.
            _fields = _dms.GetDialogFields(dialog.AssociatedFileCabinetGuid, dialog.Guid);
            _fields.Sort();

            // setup the propertygrid
            gridFields.PropertyValueChanged -= OnPropertyValueChanged;
            // Together with the removal just above, this keeps exactly one subscription however
            // often the selection changes, so each edit raises ValueChanged once.
            gridFields.PropertyValueChanged += OnPropertyValueChanged;
            gridFields.ShowCustomProperties = true;
            gridFields.ToolbarVisible = false;
            gridFields.Item.Clear();

            if (_isSearchMode)
            {
                // The string tag "SearchModeOperator" is how the SearchModeOperator getter finds
                // this row again.
                var op = new CustomProperty("Search Operator", _searchModeOperator, false, "1. Search Settings", "Choose the operator how the fields are related to each other.", true);
                op.Tag = "SearchModeOperator";
                gridFields.Item.Add(op);
            }

            foreach (var field in _fields)
            {
                // Read-only row that shows the field's database name, grouped under the same
                // category as its value row.
                gridFields.Item.Add("Database Name", field.DatabaseName, true, "Field: " + field.DisplayName);

                // fill the properties grid
                string value = string.Empty;
                // Fields missing from the stored collection start with an empty value.
                if (_metadataCollection.Contains(field.DatabaseName))
                    value = _metadataCollection[field.DatabaseName].FieldValue;

                // check if the attribute is already there
                ExtendedTag = ExtendedTag ?? new ExtendedTagAttribute();
                // Attaches an ExtendedTagAttribute with the handed-in placeholders and HtmlEnabled
                // set to false to the value object through TypeDescriptor and stores that same
                // attribute in ExtendedTag, so the editor opened on this row sees it.
                TypeDescriptor.AddAttributes(value, new Attribute[] { ExtendedTag = new ExtendedTagAttribute()
                {   Placeholders = ExtendedTag.Placeholders,
                    UIEditorPropertyValues = new Dictionary<string, object>()
                    { {"HtmlEnabled", false } }
                } });

                // Editable value row; its label must equal _valueDescriptionString for
                // OnPropertyValueChanged to treat it as a value edit.
                var customProperty = new CustomProperty();
                customProperty.Name = _valueDescriptionString;
                customProperty.Value = value;
                customProperty.IsReadOnly = false;
                customProperty.Visible = true;
                customProperty.Description = "Please enter a Docuware like search string";
                customProperty.Category = "Field: " + field.DisplayName;
                customProperty.CustomEditor = new UISimpleTypeEditor();
                // Tagging the row with its field is what lets GetSearchCriteria map the entered
                // text back to a database name.
                customProperty.Tag = field;
                gridFields.Item.Add(customProperty);
            }

            gridFields.Refresh();

        }

        private void OnPropertyValueChanged(object o, PropertyValueChangedEventArgs args)
        {
            // Only value rows need the attribute reattached; the operator row also reaches this
            // handler but skips this step.
            if (args.ChangedItem.GridItemType == GridItemType.Property && args.ChangedItem.Label == this._valueDescriptionString)
            {
                ExtendedTag = ExtendedTag ?? new ExtendedTagAttribute();
                // The edited value is a different object from the one the grid was filled with, so
                // the attribute, with the same placeholders, is attached again to the new value.
                TypeDescriptor.AddAttributes(args.ChangedItem.Value, new Attribute[] { ExtendedTag = new ExtendedTagAttribute()
                {   Placeholders = ExtendedTag.Placeholders,
                    UIEditorPropertyValues = new Dictionary<string, object>()
                    { {"HtmlEnabled", false } }
                } });
            }
            // Any edit, including the operator row, marks the control dirty.
            OnValueChanged();
        }

        #endregion

        #region public properties

        /// <summary>
        /// Gets sets the service proxy to get information from a docuware server.
        /// </summary>
        public PlatformServicesProxy DocuwareProxy
        {
            get { return _dms; }
            set { _dms = value; }
        }

        /// <summary>
        /// Get sets the input or search result depending on the current mode operation.
        /// </summary>
        public MetadataCollection MetadataCollection
        {
            // Returns a newly built collection from the grid, not the instance given to the
            // setter.
            get { return GetSearchCriteria(); }
            // Null is rejected because the grid fill and GetSearchCriteria read this collection
            // without a null check.
            set { _metadataCollection = value ?? throw new ArgumentNullException(nameof(value)); }
        }

        /// <summary>
        /// Gets sets wether the user may determine wether to use this component for "search" or "indexing".
        /// </summary>
        public bool AllowVariableSelection
        {
            get { return _allowVariableSelection; }
            set { _allowVariableSelection = value; }
        }

        /// <summary>
        /// Gets sets the search mode
        /// </summary>
        public SearchMode SearchModeOperator
        {
            get
            {
                // Reads the live grid, so an operator chosen by the user is returned; with no
                // operator row, as in index mode or before a dialog is chosen, the result is Auto.
                foreach (CustomProperty item in gridFields.Item)
                {
                    if (item.Tag is string && (string)item.Tag == "SearchModeOperator")
                        return (SearchMode)item.Value;
                }
                return SearchMode.Auto;

            }
            // Takes effect only the next time the grid is rebuilt.
            set { _searchModeOperator = value; }
        }

        /// <summary>
        /// Gets or sets the operation of the component
        /// - True: Operates in searchmode
        /// - False: Operates in index mode (default)
        /// </summary>
        public bool IsSearchMode
        {
            get { return _isSearchMode; }
            // Read only when the grid is built, so changing it afterwards has no effect until
            // another dialog is selected.
            set { _isSearchMode = value; }
        }

        /// <summary>
        /// Gets wether the component has changed its value or not.
        /// </summary>
        public bool IsDirty
        {
            get { return _isDirty; }
        }

        /// <summary>
        /// Gets or sets the selected search dialog.
        /// </summary>
        public DocuwareDialog SelectedDialog
        {
            get
            {
                if (tsComboFileCabinets.ComboBox == null)
                    return new DocuwareDialog();
                return tsComboFileCabinets.ComboBox.SelectedItem as DocuwareDialog;
            }
            set
            {
                tsComboFileCabinets.ComboBox.SelectedItem = value;
            }
        }

        /// <summary>
        /// Gets or sets the selected search dialog guid.
        /// </summary>
        public Guid SelectedDialogGuid
        {
            get
            {
                if (tsComboFileCabinets.ComboBox == null)
                    return Guid.Empty;
                // The cast works because the combo's ValueMember is "Guid"; with nothing selected
                // the value is null and Guid.Empty is returned.
                return (Guid)(tsComboFileCabinets.ComboBox.SelectedValue ?? Guid.Empty);
            }
            set
            {
                // Clearing the index first keeps the previous dialog from remaining selected when
                // the new value matches no dialog.
                tsComboFileCabinets.ComboBox.SelectedIndex = -1;
                tsComboFileCabinets.ComboBox.SelectedValue = value;
            }
        }

        /// <summary>
        /// Hides or sets the Filecabinet Selection ComboBox.
        /// </summary>
        public bool HideFileCabinetSelection
        {
            get { return _hideFileCabinetSelection; }
            set
            {
                _hideFileCabinetSelection = value;
                // The separator stays visible either way.
                tsLabelFileCabinet.Visible = !value;
                tsComboFileCabinets.Visible = !value;
            }
        }

        /// <summary>
        /// Gets or sets the custom tag that determins the extended configuration.
        /// </summary>
        public ExtendedTagAttribute ExtendedTag { get; set; }

        /// <summary>
        /// Gets sets the display name that the user sees to set the search value.
        /// This property is especially helpful when using the component For Field insert.
        /// </summary>
        public string ValueDescriptionString
        {
            get { return _valueDescriptionString; }
            // Changing this after the grid is built leaves existing rows under the old label, so
            // their edits no longer match the label check in OnPropertyValueChanged.
            set { _valueDescriptionString = value; }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Gets the MetadataCollection from the UI to pass as return value.
        /// </summary>
        /// <returns></returns>
        private MetadataCollection GetSearchCriteria()
        {
            // Takes the cabinet guid from the selected dialog when there is one, otherwise from
            // the stored collection.
            var metaCollection = new MetadataCollection();
            if (SelectedDialog != null)
                metaCollection.FileCabinetGuid = SelectedDialog.AssociatedFileCabinetGuid;
            else
                metaCollection.FileCabinetGuid = _metadataCollection.FileCabinetGuid;

            foreach (CustomProperty item in gridFields.Item)
            {
                DocuwareField field = item.Tag as DocuwareField;
                // Blank or whitespace-only values are left out, so a field whose value row holds "
                // " is absent from the result; rows without a field tag, such as the operator and
                // database-name rows, are skipped too.
                if (field != null && !string.IsNullOrWhiteSpace((string)item.Value))
                    metaCollection.SetValue(field.DatabaseName, (string)item.Value, true);
            }

            return metaCollection;
        }

        private void DocuwareSearch_Load(object sender, EventArgs e)
        {
            _isLoading = true;
            List<DocuwareDialog> dialogs = GetAllDialogs();
            tsComboFileCabinets.ComboBox.DisplayMember = "Name";
            tsComboFileCabinets.ComboBox.ValueMember = "Guid";
            // Binding assigns a selection before the handler is attached on the next line, so that
            // first selection does not build the grid.
            tsComboFileCabinets.ComboBox.DataSource = dialogs;
            tsComboFileCabinets.ComboBox.SelectedValueChanged += ComboFileCabinetsOnSelectedValueChanged;
            if(SelectedDialog != null)
            {
                tsComboFileCabinets.ComboBox.SelectedValue=SelectedDialog.Guid;
            }
            _isLoading = false;

        }

        private List<DocuwareDialog> GetAllDialogs()
        {
            List<DocuwareDialog> allDialogs = new List<DocuwareDialog>();

            // One server call for the cabinet list plus one per cabinet for its search dialogs.
            var fileCabinets = _dms.GetFileCabinets(false);
            foreach (var fileCabinet in fileCabinets)
            {
                var cabDialogs = _dms.GetDialogs(fileCabinet.Guid, DialogType.Search, false);
                foreach (var dialog in cabDialogs)
                {
                    // Dialogs with an empty guid are left out, so Guid.Empty never matches an
                    // entry in the combo.
                    if (dialog.Guid == Guid.Empty)
                        continue; // "Suchen ohne Suchdialog"-Mock Dialog:
                    // Prefixing the cabinet name tells apart dialogs with the same name, as in
                    // "Cabinet A - Invoices" and "Cabinet B - Invoices".
                    dialog.Name = fileCabinet.Name + " - " + dialog.Name;
                    allDialogs.Add(dialog);
                }
            }

            return allDialogs;
        }

        #endregion

        #region designer

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.groupBox1 = new GroupBox();
            this.gridFields = new PropertyGridEx();
            this.toolStrip1 = new ToolStrip();
            this.tsLabelFileCabinet = new ToolStripLabel();
            this.tsComboFileCabinets = new ToolStripComboBox();
            this.tsSeparatorFileCabinet = new ToolStripSeparator();
            this.groupBox1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.groupBox1.Controls.Add(this.gridFields);
            this.groupBox1.Location = new Point(6, 28);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(471, 241);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Fields from selected Search Dialog";
            // 
            // gridFields
            // 
            this.gridFields.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.gridFields.DocCommentDescription.AutoEllipsis = true;
            this.gridFields.DocCommentDescription.Cursor = Cursors.Default;
            this.gridFields.DocCommentDescription.Location = new Point(3, 18);
            this.gridFields.DocCommentDescription.Name = "";
            this.gridFields.DocCommentDescription.Size = new Size(453, 37);
            this.gridFields.DocCommentDescription.TabIndex = 1;
            this.gridFields.DocCommentImage = null;
            this.gridFields.DocCommentTitle.Cursor = Cursors.Default;
            this.gridFields.DocCommentTitle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold);
            this.gridFields.DocCommentTitle.Location = new Point(3, 3);
            this.gridFields.DocCommentTitle.Name = "";
            this.gridFields.DocCommentTitle.Size = new Size(453, 15);
            this.gridFields.DocCommentTitle.TabIndex = 0;
            this.gridFields.DocCommentTitle.UseMnemonic = false;
            this.gridFields.LineColor = SystemColors.ControlDark;
            this.gridFields.Location = new Point(6, 19);
            this.gridFields.Name = "gridFields";
            this.gridFields.Size = new Size(459, 216);
            this.gridFields.TabIndex = 0;
            this.gridFields.ToolStrip.AccessibleName = "ToolBar";
            this.gridFields.ToolStrip.AccessibleRole = AccessibleRole.ToolBar;
            this.gridFields.ToolStrip.AllowMerge = false;
            this.gridFields.ToolStrip.AutoSize = false;
            this.gridFields.ToolStrip.CanOverflow = false;
            this.gridFields.ToolStrip.Dock = DockStyle.None;
            this.gridFields.ToolStrip.GripStyle = ToolStripGripStyle.Hidden;
            this.gridFields.ToolStrip.Location = new Point(0, 1);
            this.gridFields.ToolStrip.Name = "";
            this.gridFields.ToolStrip.Padding = new Padding(2, 0, 1, 0);
            this.gridFields.ToolStrip.Size = new Size(459, 25);
            this.gridFields.ToolStrip.TabIndex = 1;
            this.gridFields.ToolStrip.TabStop = true;
            this.gridFields.ToolStrip.Text = "PropertyGridToolBar";
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new ToolStripItem[] {
                this.tsLabelFileCabinet,
                this.tsComboFileCabinets,
                this.tsSeparatorFileCabinet});
            this.toolStrip1.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.toolStrip1.Location = new Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new Size(480, 25);
            this.toolStrip1.TabIndex = 3;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tsLabelFileCabinet
            // 
            this.tsLabelFileCabinet.Name = "tsLabelFileCabinet";
            this.tsLabelFileCabinet.Size = new Size(122, 22);
            this.tsLabelFileCabinet.Text = "Choose Search Dialog";
            // 
            // tsComboFileCabinets
            // 
            this.tsComboFileCabinets.DropDownStyle = ComboBoxStyle.DropDownList;
            this.tsComboFileCabinets.Name = "tsComboFileCabinets";
            this.tsComboFileCabinets.Size = new Size(200, 25);
            // 
            // tsSeparatorFileCabinet
            // 
            this.tsSeparatorFileCabinet.Name = "tsSeparatorFileCabinet";
            this.tsSeparatorFileCabinet.Size = new Size(6, 25);
            // 
            // DocuwareSearch
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.groupBox1);
            this.MinimumSize = new Size(480, 200);
            this.Name = "DocuwareSearch";
            this.Size = new Size(480, 269);
            this.Load += new EventHandler(this.DocuwareSearch_Load);
            this.groupBox1.ResumeLayout(false);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

    }
}
