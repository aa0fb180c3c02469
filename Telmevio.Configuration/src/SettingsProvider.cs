/*
 * Loads an XML settings file into a dictionary of ConfigurationEntry objects keyed by name, and
 * writes the whole dictionary back. Loading walks each Configuration element, copying Setting
 * elements as text and turning each Variable element into a VariableSetting whose Value depends on
 * its Type: a SqlType, a DocuwareSearchType, a DocuwareMetadataUpdateType or plain text. Save
 * reverses this, but picks the element shape from the runtime type of Value. Create, delete and
 * rename each rewrite the full file at once from memory, so Configurations is the only state that
 * counts.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Telmevio.Configuration.SettingTypes;
using Telmevio.Docuware;

namespace Telmevio.Configuration
{
    /// <summary>
    /// Reads and writes the named configurations of an XML settings file:
    /// <code>
    /// &lt;Settings&gt;
    ///   &lt;Configuration Name="Invoices"&gt;
    ///     &lt;Setting Name="IsActive"&gt;True&lt;/Setting&gt;
    ///     &lt;Variable Name="Subject" Type="Static"&gt;Invoice {DW:INVOICE_NO}&lt;/Variable&gt;
    ///     &lt;Variable Name="Customer" Type="Sql" DefaultValue="customer"&gt;
    ///       &lt;Sql DatabaseType="MySql" ConnectionString="..."&gt;select name from customers where id = '{DW:CUSTOMER_NO}'&lt;/Sql&gt;
    ///     &lt;/Variable&gt;
    ///     &lt;Variable Name="SearchCriteria" Type="DocuwareSearch" IsInternal="True"&gt;
    ///       &lt;Search Mode="And" FileCabinet="(guid)"&gt;&lt;Field Name="STATUS"&gt;new&lt;/Field&gt;&lt;/Search&gt;
    ///     &lt;/Variable&gt;
    ///     &lt;Variable Name="MetadataUpdate" Type="DocuwareMetadataUpdate" IsInternal="True"&gt;
    ///       &lt;Update&gt;&lt;Field Name="STATUS"&gt;{EmailHasBeenSent}&lt;/Field&gt;&lt;/Update&gt;
    ///     &lt;/Variable&gt;
    ///   &lt;/Configuration&gt;
    /// &lt;/Settings&gt;
    /// </code>
    /// A missing file starts empty and is written on the first save.
    /// </summary>
    public class SettingsProvider
    {
        #region Private Members

        /// <summary>
        /// The variables a new configuration holds: the ones the console reads for every document.
        /// </summary>
        private static readonly string[] _defaultVariables =
        {
            "SendByEmailAllowed", "Filename", "AppendixFilename", "Recipient", "Subject", "Body", "BodyPlainText",
            "Sender", "CC", "BCC", "ReplyTo"
        };

        /// <summary>
        /// Kept as given, so a relative path is resolved against the process's current directory
        /// each time the file is read or written.
        /// </summary>
        private readonly string _settingsFile;

        #endregion

        #region Constructors

        /// <summary>
        /// Reads the configurations of the settings file.
        /// </summary>
        public SettingsProvider(string settingsFile)
        {
            _settingsFile = settingsFile;
            // Loading runs in the constructor, so malformed XML or an unknown Type or Mode value
            // throws here.
            InitializeSettingProvider();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the configurations by name, in the order of the file.
        /// </summary>
        public Dictionary<string, ConfigurationEntry> Configurations { get; private set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// Reads the settings file again; unsaved changes are dropped.
        /// </summary>
        public void InitializeSettingProvider()
        {
            // Replaced before the existence check, so a missing file leaves an empty set, and
            // entries handed out earlier are detached: their later edits are not saved.
            Configurations = new Dictionary<string, ConfigurationEntry>();
            if (!File.Exists(_settingsFile))
                return;

            foreach (var element in XElement.Load(_settingsFile).Elements("Configuration"))
            {
                // A Configuration without a Name gets a null key and Add below throws; a repeated
                // name also makes Add throw.
                var entry = new ConfigurationEntry(this, (string)element.Attribute("Name"));
                // For repeated Setting names the indexer keeps the last value.
                foreach (var setting in element.Elements("Setting"))
                    entry.Settings[(string)setting.Attribute("Name")] = setting.Value;
                foreach (var variable in element.Elements("Variable"))
                    entry.Variables.Add(ReadVariable(variable));
                Configurations.Add(entry.Name, entry);
            }
        }

        /// <summary>
        /// Adds a configuration that holds the variables the console reads (empty and inactive), and saves.
        /// </summary>
        public void CreateConfiguration(string name)
        {
            var entry = new ConfigurationEntry(this, name);
            // Each default variable is Static, mandatory and empty; no Settings are added.
            foreach (var variable in _defaultVariables)
                entry.Variables.Add(new VariableSetting { Name = variable, Type = SettingsType.Static, IsMandatory = true, Value = string.Empty });
            // A duplicate name throws here, before Save, so the file stays untouched.
            Configurations.Add(name, entry);
            Save();
        }

        /// <summary>
        /// Removes a configuration and saves.
        /// </summary>
        public void DeleteConfiguration(string name)
        {
            // Removing an unknown name does nothing, but the file is still rewritten.
            Configurations.Remove(name);
            Save();
        }

        /// <summary>
        /// Gives a configuration another name (its place in the file stays) and saves.
        /// </summary>
        public void RenameConfiguration(string oldName, string newName)
        {
            // If newName already names another configuration, ToDictionary throws a duplicate-key
            // exception before Configurations is reassigned.
            Configurations = Configurations.ToDictionary(c => c.Key == oldName ? newName : c.Key, c => c.Value);
            // The key and the entry's own Name must agree, because Save writes entry.Name, not the
            // key.
            Configurations[newName].Name = newName;
            Save();
        }

        /// <summary>
        /// Writes all configurations to the settings file.
        /// </summary>
        public void Save()
        {
            // Null setting values are written as empty text, so they read back as "" rather than
            // null.
            var root = new XElement("Settings",
                Configurations.Values.Select(entry => new XElement("Configuration",
                    new XAttribute("Name", entry.Name),
                    entry.Settings.Select(s => new XElement("Setting", new XAttribute("Name", s.Key), s.Value ?? string.Empty)),
                    entry.Variables.Select(WriteVariable))));

            // GetFullPath comes first because a bare file name such as "settings.xml" has an empty
            // directory part, which CreateDirectory rejects.
            var directory = Path.GetDirectoryName(Path.GetFullPath(_settingsFile));
            Directory.CreateDirectory(directory);
            root.Save(_settingsFile);
        }

        #endregion

        #region Private Methods

        private static VariableSetting ReadVariable(XElement element)
        {
            // A missing Type reads as Static and is matched ignoring case. A missing DefaultValue
            // reads as null but is saved as "", so after one round trip it is "". Non-boolean text
            // in IsMandatory or IsInternal makes the cast throw.
            var variable = new VariableSetting
            {
                Name = (string)element.Attribute("Name"),
                DefaultValue = (string)element.Attribute("DefaultValue"),
                Type = (SettingsType)Enum.Parse(typeof(SettingsType), (string)element.Attribute("Type") ?? "Static", true),
                IsMandatory = (bool?)element.Attribute("IsMandatory") ?? false,
                IsInternal = (bool?)element.Attribute("IsInternal") ?? false,
            };

            // Udf, the Active Directory kinds, Documentation and the text kinds all take the
            // default branch and keep the element's whole text content.
            switch (variable.Type)
            {
                case SettingsType.Sql:
                    // A missing Sql child is replaced by an empty one, so the variable still gets
                    // a SqlType with null database type and connection string and an empty query.
                    var sql = element.Element("Sql") ?? new XElement("Sql");
                    variable.Value = new SqlType
                    {
                        DatabaseType = (string)sql.Attribute("DatabaseType"),
                        ConnectionString = (string)sql.Attribute("ConnectionString"),
                        Query = sql.Value
                    };
                    break;
                case SettingsType.DocuwareSearch:
                    // A missing FileCabinet gives Guid.Empty and a missing Mode reads as Auto;
                    // FileCabinet text that is not a GUID makes the cast throw.
                    var search = element.Element("Search") ?? new XElement("Search");
                    variable.Value = new DocuwareSearchType
                    {
                        SearchCriteria = ReadFields(search, (Guid?)search.Attribute("FileCabinet") ?? Guid.Empty),
                        SearchMode = (SearchMode)Enum.Parse(typeof(SearchMode), (string)search.Attribute("Mode") ?? "Auto", true)
                    };
                    break;
                case SettingsType.DocuwareMetadataUpdate:
                    // Update fields carry no file cabinet, so their collection is tagged with
                    // Guid.Empty.
                    variable.Value = new DocuwareMetadataUpdateType { MetadataCollection = ReadFields(element.Element("Update") ?? new XElement("Update"), Guid.Empty) };
                    break;
                default:
                    variable.Value = element.Value;
                    break;
            }
            return variable;
        }

        /// <summary>
        /// Copies every Field child into a new collection tagged with the given file cabinet; a
        /// Field without a Name passes null as the field name.
        /// </summary>
        private static MetadataCollection ReadFields(XElement element, Guid fileCabinet)
        {
            var fields = new MetadataCollection { FileCabinetGuid = fileCabinet };
            foreach (var field in element.Elements("Field"))
                fields.SetValue((string)field.Attribute("Name"), field.Value, true);
            return fields;
        }

        private static XElement WriteVariable(VariableSetting variable)
        {
            var element = new XElement("Variable",
                                       new XAttribute("Name", variable.Name),
                                       new XAttribute("Type", variable.Type),
                                       new XAttribute("DefaultValue", variable.DefaultValue ?? string.Empty),
                                       new XAttribute("IsMandatory", variable.IsMandatory),
                                       new XAttribute("IsInternal", variable.IsInternal));

            // The written shape follows the runtime type of Value, not Type: a Sql variable whose
            // Value was set to a string is saved as text, and on reload it finds no Sql child and
            // comes back as an empty SqlType.
            var sql = variable.Value as SqlType;
            var search = variable.Value as DocuwareSearchType;
            var update = variable.Value as DocuwareMetadataUpdateType;
            // Any other Value, null included, goes through Convert.ToString, so null is saved as
            // empty text.
            if (sql != null)
                element.Add(new XElement("Sql", new XAttribute("DatabaseType", sql.DatabaseType ?? string.Empty),
                                         new XAttribute("ConnectionString", sql.ConnectionString ?? string.Empty), sql.Query ?? string.Empty));
            else if (search != null)
                element.Add(new XElement("Search", new XAttribute("Mode", search.SearchMode),
                                         new XAttribute("FileCabinet", search.SearchCriteria?.FileCabinetGuid ?? Guid.Empty),
                                         WriteFields(search.SearchCriteria)));
            else if (update != null)
                element.Add(new XElement("Update", WriteFields(update.MetadataCollection)));
            else
                element.Add(Convert.ToString(variable.Value));
            return element;
        }

        private static IEnumerable<XElement> WriteFields(MetadataCollection fields)
        {
            // A null collection writes no Field elements, and null field values are written as
            // empty text.
            return (fields ?? new MetadataCollection()).Select(m => new XElement("Field", new XAttribute("Name", m.FieldName), m.FieldValue ?? string.Empty));
        }

        #endregion
    }
}
