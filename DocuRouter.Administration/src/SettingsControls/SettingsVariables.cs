/*
 * Edits the user-defined variables of a MailRobotConfiguration in a property grid, with one
 * category per variable holding Name, Default value, Type and Datasource rows. LoadSettings
 * rebuilds the grid from the configuration, skipping internal variables, and builds the
 * placeholder list that GetExtendedTagAttribute attaches to each datasource value for its editor.
 * Grid edits mark the control dirty, and changing a variable's type resets its datasource and
 * swaps its editor. SaveSettings first checks the placeholder references between datasources, then
 * copies the rows back onto the configuration's Variable objects, flags variables whose category
 * is gone as deleted, and saves. Adding a variable registers it in the configuration at once,
 * while deleting only removes grid rows until the next save.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Telmevio.Common;
using Telmevio.Configuration;
using Telmevio.Configuration.SettingTypes;
using Telmevio.Configuration.UIEditors;
using Telmevio.Controls.Telmevio.Controls;
using Telmevio.Docuware;
using Telmevio.Docuware.PlatformServices;
using Telmevio.DocuRouter.Common;

namespace DocuRouter.Administration.SettingsControls
{
    public partial class SettingsVariables : SettingsControlBase, ISettingsControl
    {
        /// <summary>
        /// Cache of the search dialog fields of the configured file cabinet. GetPlaceholders fills
        /// it once and refills it only while it is null or empty, so later loads do not call the
        /// proxy again.
        /// </summary>
        private List<DocuwareField> _docuwareFields;
        /// <summary>
        /// Placeholders offered to the datasource editors through the ExtendedTagAttribute. It is
        /// rebuilt on each LoadSettings and extended when a variable is added.
        /// </summary>
        private List<Placeholder> _placeholders;
        /// <summary>
        /// Fires once, shortly after construction, to register the grid's mouse message filter.
        /// </summary>
        private Timer _timerLoad;
        /// <summary>
        /// Guards the configuration PropertyChanged subscription so that repeated loads subscribe
        /// only once.
        /// </summary>
        private bool _isBound = false;

        #region ctor

        public SettingsVariables()
        {
            InitializeComponent();

            // The filter is registered on the first tick rather than in the constructor, which
            // gives construction and layout a chance to run before the grid's child at (40,40) is
            // looked up. The timer stops itself first, so the filter is added only once.
            _timerLoad = new Timer();
            _timerLoad.Tick += (sender, args) =>
                               {
                                   _timerLoad.Stop();
                                   Application.AddMessageFilter(
                                                                new PropertyGridMessageFilter(
                                                                                              gridVariables
                                                                                                  .GetChildAtPoint(new Point
                                                                                                                           (40,
                                                                                                                            40)),
                                                                                              gridVariables_MouseClick));
                               };
            _timerLoad.Start();
        }

        #endregion ctor

        #region ISettingsControl Members

        /// <summary>
        /// Returns the control's Name, which the designer sets to "SettingsVariables". It also
        /// serves as the caption of every message box here.
        /// </summary>
        public string DisplayName
        {
            get { return Name; }
        }

        /// <summary>
        /// Set by any grid edit, add or delete, and cleared by LoadSettings and by a successful
        /// SaveSettings.
        /// </summary>
        public bool IsDirty { get; private set; }

        #endregion ISettingsControl Members

        #region properties

        public MailRobotConfiguration CurrentConfiguration { get; set; }

        public PlatformServicesProxy DocuwareProxy { get; set; }

        #endregion properties

        /// <summary>
        /// Rebuilds the grid from scratch. CurrentConfiguration and DocuwareProxy must be set
        /// first, because the placeholders may query the proxy and the variable list is read from
        /// the configuration.
        /// </summary>
        public override void LoadSettings()
        {
            base.LoadSettings();

            // The placeholders are built before the grid rows, since AddVariableToGrid hands this
            // list to each datasource attribute.
            _placeholders = GetPlaceholders(true, true);

            // Removed first, so a repeated load keeps one subscription.
            gridVariables.PropertyValueChanged -= OnPropertyValueChanged;
            gridVariables.PropertyValueChanged += OnPropertyValueChanged;
            gridVariables.ShowCustomProperties = true;
            gridVariables.ToolbarVisible = false;
            // Clearing drops every row, including rows for variables added or deleted since the
            // last save. A reload therefore discards unsaved grid edits, while variables already
            // added to the configuration reappear.
            gridVariables.Item.Clear();

            foreach (var variable in CurrentConfiguration.Variables)
            {
                // Internal variables are never shown, so they cannot be edited, renamed or deleted
                // here.
                if (variable.IsInternal)
                    continue;

                AddVariableToGrid(variable);
            }

            gridVariables.Refresh();

            if (! _isBound)
            {
                CurrentConfiguration.PropertyChanged += CurrentConfigurationOnPropertyChanged;
                _isBound = true;
            }
            IsDirty = false;
        }

        /// <summary>
        /// Adds the four rows of one variable under a category named after it. That category name
        /// is the key the rest of the class uses: SaveSettings and the change handler look the
        /// variable up by it.
        /// </summary>
        private void AddVariableToGrid(Variable variable)
        {
            gridVariables.Item.Add("Name", variable.Name, variable.IsMandatory, variable.Name,
                                   "The name of the variable.", false);
            gridVariables.Item.Add("Default value", variable.DefaultValue, false, variable.Name,
                                   "The default value.", false);
            gridVariables.Item.Add("Type", variable.VariableType, false, variable.Name,
                                   "The type of the variable. This selection controls how the datasource will be evaluated.",
                                   true);

            // The attribute is attached to the datasource value object itself, not to the
            // property, so it travels with that instance into the custom editor.
            ExtendedTagAttribute attribute = GetExtendedTagAttribute(variable);

            if (attribute != null)
                TypeDescriptor.AddAttributes(variable.Value, new Attribute[] {attribute});

            // The Datasource row is built as a CustomProperty holding the variable's own Value
            // object, so its editor works on that instance until SaveSettings copies the row value
            // back.
            CustomProperty customProperty = new CustomProperty();
            customProperty.Name = "Datasource";
            customProperty.Value = variable.Value;
            customProperty.IsReadOnly = false;
            customProperty.Category = variable.Name;
            customProperty.Description = "This is the datasource of the variable.";
            customProperty.Visible = true;

            int index = gridVariables.Item.Add(customProperty);

            // Only Simple and Sql variables get a custom editor. Any other type is left with the
            // grid's default editing for its value.
            switch (variable.VariableType)
            {
                case SettingsType.Simple:
                    gridVariables.Item[index].CustomEditor = new UISimpleTypeEditor();
                    break;
                case SettingsType.Sql:
                    gridVariables.Item[index].CustomEditor = new UISqlQueryEditor();
                    break;
            }
        }

        /// <summary>
        /// Builds the editor settings for a variable's datasource, or returns null for a null
        /// variable. The placeholder list is always the shared _placeholders, and the editor
        /// options depend on the type. For example, a Simple variable named "Body" gets HtmlEnabled
        /// true, while any other Simple variable gets false. Types other than Simple and Sql get
        /// placeholders but no editor options.
        /// </summary>
        private ExtendedTagAttribute GetExtendedTagAttribute(Variable variable)
        {
            if (variable == null)
                return null;

            ExtendedTagAttribute attribute = new ExtendedTagAttribute
                                             {
                                                 Placeholders = _placeholders
                                             };

            switch (variable.VariableType)
            {
                case SettingsType.Simple:
                    attribute.UIEditorPropertyValues = new Dictionary<string, object>
                                                       {
                                                           { "HtmlEnabled", variable.Name == "Body" },
                                                           { "ShowFormatTools", true },
                                                           { "ShowAlignmentTools", true },
                                                           { "ShowFontTools", false },
                                                           { "ControlPlaceholderName", variable.Name }
                                                       };
                    break;

                case SettingsType.Sql:
                    // "Other" is the same category that GetPlaceholders and
                    // btnAddNewVariable_Click give to the placeholders of user variables.
                    attribute.UIEditorPropertyValues = new Dictionary<string, object>
                                                       {
                                                           { "RemovePlaceholderGroups", "Other" },
                                                           { "ControlPlaceholderName", variable.Name}
                                                       };
                    break;
            }

            return attribute;
        }

        /// <summary>
        /// Any edit clears the error lock set by a failed validation and marks the control dirty.
        /// The variable is found through the category label, which keeps the saved name until
        /// SaveSettings moves the rows, so a pending rename does not break the lookup.
        /// </summary>
        private void OnPropertyValueChanged(object o, PropertyValueChangedEventArgs args)
        {
            OnLockOnError(false);
            IsDirty = true;

            // A new datasource value is a different object from the one that carried the
            // attribute, so the attribute is attached again to keep the editor's placeholders and
            // options.
            if (args.ChangedItem.GridItemType == GridItemType.Property && args.ChangedItem.Label == "Datasource")
            {
                Variable variable = CurrentConfiguration.GetVariable(args.ChangedItem.Parent.Label);

                TypeDescriptor.AddAttributes(args.ChangedItem.Value, new Attribute[] { GetExtendedTagAttribute(variable) });
            }

            // Switching the type replaces the datasource, because the old value would not fit the
            // new type's editor.
            if (args.ChangedItem.GridItemType == GridItemType.Property && args.ChangedItem.Label == "Type")
            {
                DialogResult result = MessageBox.Show("You are changing the variable type. This will reset the datasource. Do you really want to proceed?", DisplayName, MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                // The grid takes the variable's type back, since the datasource stays.
                if (result == DialogResult.No)
                {
                    gridVariables.Item[gridVariables.Item.IndexOf(args.ChangedItem.Parent.Label, "Type")].Value = CurrentConfiguration.GetVariable(args.ChangedItem.Parent.Label).VariableType;
                    gridVariables.Refresh();
                    return;
                }

                // The datasource row is located by category and label, and the new type is read
                // from the changed row.
                int datasourceIndex = gridVariables.Item.IndexOf(args.ChangedItem.Parent.Label, "Datasource");
                SettingsType type = (SettingsType)args.ChangedItem.Value;
                Variable variable = CurrentConfiguration.GetVariable(args.ChangedItem.Parent.Label);

                switch (type)
                {
                    case SettingsType.Simple:
                        // The type is written to the configuration's Variable right away, before
                        // any save, so that GetExtendedTagAttribute sees the new type when
                        // building the editor options.
                        variable.VariableType = type;
                        gridVariables.Item[datasourceIndex].Value = string.Empty;
                        TypeDescriptor.AddAttributes(gridVariables.Item[datasourceIndex].Value, new Attribute[] { GetExtendedTagAttribute(variable) });
                        gridVariables.Item[datasourceIndex].CustomEditor = new UISimpleTypeEditor();
                        break;

                    // For Active Directory and Documentation types, neither the configuration nor
                    // the datasource changes here, while the grid row keeps the newly chosen type.
                    case SettingsType.ActiveDirectoryUsers:
                        break;

                    case SettingsType.ActiveDirectoryGroups:
                        break;

                    case SettingsType.Sql:
                        variable.VariableType = type;
                        gridVariables.Item[datasourceIndex].Value = new SqlType
                                                                {
                                                                    ConnectionString = string.Empty,
                                                                    DatabaseType = "SqlServer",
                                                                    Query = string.Empty
                                                                };
                        TypeDescriptor.AddAttributes(gridVariables.Item[datasourceIndex].Value, new Attribute[] { GetExtendedTagAttribute(variable) });
                        gridVariables.Item[datasourceIndex].CustomEditor = new UISqlQueryEditor();
                        break;

                    case SettingsType.Documentation:
                        break;
                }

                gridVariables.Refresh();
            }
        }

        /// <summary>
        /// Builds editor placeholders in up to three groups. File cabinet fields come first as
        /// "DW:"+DatabaseName, then appendix cabinet fields as "DWA:"+DatabaseName, then the names
        /// of non-internal variables. The appendix group does not depend on either flag and is
        /// fetched on every call. For example, a field with DatabaseName ORDER_NO yields the
        /// placeholder "DW:ORDER_NO" in category "File Cabinet Field".
        /// </summary>
        private List<Placeholder> GetPlaceholders(bool includeDocuwareVariables, bool includeOtherVariables)
        {
            List<Placeholder> placeholders = new List<Placeholder>();

            if (includeDocuwareVariables)
            {
                if (_docuwareFields == null || _docuwareFields.Count == 0)
                {
                    // An empty cabinet id means no cabinet is configured. In that case the proxy
                    // is not called and the cache stays null.
                    if (!CurrentConfiguration.DocuwareFileCabinet.Equals(Guid.Empty))
                    {
                        _docuwareFields = DocuwareProxy.GetDialogFields(CurrentConfiguration.DocuwareFileCabinet, CurrentConfiguration.DocuwareSearchDialog);
                        _docuwareFields.Sort();
                    }
                }

                if (_docuwareFields != null)
                    foreach (DocuwareField field in _docuwareFields)
                        placeholders.Add(new Placeholder
                                         {
                                             Category = "File Cabinet Field",
                                             Name = "DW:" + field.DatabaseName,
                                             Value = ""
                                         });
            }

            bool addAppendix = true;

            if (CurrentConfiguration.AppendixFilesFromFileCabinet)
            {
                Guid fileCabinetId;
                SearchMode searchMode;
                CurrentConfiguration.GetAppendixSearchCriteria(out fileCabinetId, out searchMode);

                // Any failure while reading the appendix dialog leaves that group out, and the
                // other groups are still returned.
                try
                {
                    List<DocuwareField> fields = DocuwareProxy.GetDialogFields(fileCabinetId, CurrentConfiguration.AppendixSearchDialog);
                    fields.Sort();

                    foreach (DocuwareField field in fields)
                        placeholders.Add(new Placeholder
                                         {
                                             Category = "Appendix File Cabinet Field",
                                             Name = "DWA:" + field.DatabaseName,
                                             Value = ""
                                         });
                }
                catch
                {
                    // no dialog fields
                }
            }

            if (includeOtherVariables)
            {
                foreach (Variable variable in CurrentConfiguration.Variables)
                {
                    if (variable.IsInternal)
                        continue;

                    placeholders.Add(new Placeholder
                                     {
                                         Category = "Other",
                                         Name = variable.Name,
                                         Value = ""
                                     });
                }
            }

            return placeholders;
        }

        private void CurrentConfigurationOnPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
        }

        /// <summary>
        /// Does nothing beyond the base call when validation fails, leaving both the grid and the
        /// configuration unchanged. Otherwise each grid category is written to the Variable of the
        /// same name, or to a new one when no variable of that name exists. The casts require the
        /// Name and Default value rows to hold strings and the Type row to hold a SettingsType.
        /// </summary>
        public override void SaveSettings()
        {
            base.SaveSettings();

            if (!ValidateInput())
                return;

            // Variables added with the button are already in the configuration, so createNew is
            // only reached when a category has no variable of that name.
            List<string> variableNames = gridVariables.Item.GetCategories();

            foreach (var variableName in variableNames)
            {
                Dictionary<string, CustomProperty> properties = gridVariables.Item.GetPropertiesByCategory(variableName);
                Variable variable = CurrentConfiguration.GetVariable(variableName);
                bool createNew = false;

                if (variable == null)
                {
                    createNew = true;
                    variable = new Variable();
                }

                variable.Name = (string)properties["Name"].Value;
                variable.VariableType = (SettingsType)properties["Type"].Value;
                variable.Value = properties["Datasource"].Value;
                variable.DefaultValue = (string)properties["Default value"].Value;

                // A renamed variable takes its rows along to a category of the new name.
                foreach (CustomProperty property in properties.Values)
                    property.Category = variable.Name;

                // Only variables created here get the flags set. Existing variables keep their
                // IsInternal and IsMandatory values.
                if (createNew)
                {
                    variable.IsInternal = false;
                    variable.IsMandatory = false;
                    CurrentConfiguration.Variables.Add(variable);
                }
            }

            // Variables whose category is gone from the grid are flagged IsDeleted, not removed
            // from the list. Internal ones are never flagged, since they never appear in the grid.
            // The categories are read again, since renamed variables have moved to new ones.
            variableNames = gridVariables.Item.GetCategories();
            for (int i = 0; i < CurrentConfiguration.Variables.Count; i++)
                if (!variableNames.Contains(CurrentConfiguration.Variables[i].Name))
                    if (!CurrentConfiguration.Variables[i].IsInternal)
                        CurrentConfiguration.Variables[i].IsDeleted = true;

            gridVariables.Refresh();
            CurrentConfiguration.SaveConfiguration();
            IsDirty = false;
        }

        /// <summary>
        /// A failed check sets the error lock, and a passed check leaves the lock as it is.
        /// OnPropertyValueChanged is what releases the lock on the next edit.
        /// </summary>
        private bool ValidateInput()
        {
            bool result = CheckInvalidVariableUsage();

            if (! result)
                OnLockOnError(! result);

            return result;
        }

        /// <summary>
        /// Looks in every non-internal datasource for placeholders of the form {Name}, made of
        /// letters, digits, '_' and '-'. Each name must be another grid category, and a datasource
        /// must not name its own variable. For example, variable "Order" with the datasource "id =
        /// {Customer}" reports Customer as undefined when no category "Customer" exists. All
        /// messages are shown together in one warning.
        /// </summary>
        private bool CheckInvalidVariableUsage()
        {
            string invalidVariable = "Variable {0} is not defined. Please check configuration of variable: {1}\n";
            string circularReference = "Circular reference in configuration of {0}.";
            List<string> messages = new List<string>();

            List<string> variableNames = gridVariables.Item.GetCategories();

            foreach (var variableName in variableNames)
            {
                Dictionary<string, CustomProperty> properties = gridVariables.Item.GetPropertiesByCategory(variableName);
                Variable variable = CurrentConfiguration.GetVariable(variableName);

                if (variable != null && variable.IsInternal)
                    continue;

                string regexp = @"\{(?<VarName>[A-Za-z0-9_\-]+)\}";

                // Non-string datasources such as SqlType are searched through their
                // Convert.ToString form.
                foreach (Match match in Regex.Matches(Convert.ToString(properties["Datasource"].Value), regexp))
                {
                    if (! variableNames.Contains(match.Value.Trim(new[] { '{', '}' })) && ! match.Value.StartsWith("{DW:"))
                        messages.Add(string.Format(invalidVariable, match.Value, variableName));

                    if (match.Value.Trim(new[] { '{', '}' }) == variableName)
                        messages.Add(string.Format(circularReference, variableName));
                }
            }

            if (messages.Count > 0)
                MessageBox.Show("Please check your variable configuration.\n\n" + messages.Aggregate((list, single) => list + single), DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Warning);

            return messages.Count == 0;
        }

        /// <summary>
        /// Rejects blank names and names already used by a grid category, comparing
        /// case-sensitively. A valid variable is added to the configuration, the grid and the
        /// placeholder list at once, so other datasources can refer to it before any save.
        /// </summary>
        private void btnAddNewVariable_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrWhiteSpace(txtNewVariableName.Text))
            {
                MessageBox.Show("Please enter a name for new variable.", DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                txtNewVariableName.Focus();
                return;
            }

            if (gridVariables.Item.GetCategories().Contains(txtNewVariableName.Text))
            {
                MessageBox.Show("The entered variable name is already in use. Please choose another name.", DisplayName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                txtNewVariableName.Focus();
                txtNewVariableName.SelectAll();
                return;
            }

            Variable variable = new Variable
                                {
                                    Name = txtNewVariableName.Text,
                                    Value = string.Empty,
                                    DefaultValue = string.Empty,
                                    VariableType = SettingsType.Simple
                                };

            TypeDescriptor.AddAttributes(variable.Value, new Attribute[] { GetExtendedTagAttribute(variable) });

            CurrentConfiguration.Variables.Add(variable);
            AddVariableToGrid(variable);

            _placeholders.Add(new Placeholder
                              {
                                  Category = "Other",
                                  Name = variable.Name,
                                  Value = ""
                              });

            gridVariables.Refresh();
            txtNewVariableName.Clear();
            IsDirty = true;
        }

        /// <summary>
        /// Only handles right clicks. It resolves the variable from the grid's selected item rather
        /// than from the point clicked: a property row yields its category, and a category row
        /// yields itself. When nothing resolves, no menu is shown.
        /// </summary>
        private void gridVariables_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button != MouseButtons.Right)
                return;

            GridItem selectedItem = gridVariables.SelectedGridItem;
            string categoryName = "";

            if (selectedItem?.GridItemType == GridItemType.Property)
                categoryName = selectedItem.Parent.Label;
            else if (selectedItem?.GridItemType == GridItemType.Category)
                categoryName = selectedItem.Label;

            if (string.IsNullOrEmpty(categoryName))
                return;

            // The category name is carried on the menu item's Tag to the delete handler.
            tsmiDeleteVariable.Tag = categoryName;
            contextGridVariables.Show(gridVariables.PointToScreen(e.Location));
            return;
        }

        /// <summary>
        /// Removes only the variable's grid rows. The configuration entry stays until SaveSettings
        /// flags it as deleted, and its placeholder stays in the list until the next load.
        /// </summary>
        private void tsmiDeleteVariable_Click(object sender, EventArgs e)
        {
            if (sender.As<ToolStripMenuItem>().Tag == null)
                return;

            string categoryName = (string)sender.As<ToolStripMenuItem>().Tag;

            DialogResult result = MessageBox.Show($"Do you really want to delete the variable {categoryName}", DisplayName, MessageBoxButtons.YesNo, MessageBoxIcon.Question);

            if (result == DialogResult.No)
                return;

            gridVariables.Item.RemoveByCategory(categoryName);
            gridVariables.Refresh();
            IsDirty = true;
        }
    }
}
