using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using Telmevio.Common;
using Telmevio.Configuration;
using Telmevio.Configuration.SettingTypes;
using Telmevio.Docuware;

namespace Telmevio.DocuRouter.Common
{
    /// <summary>
    /// One configuration of the mail robot: DocuWare access and search, appendix, PDF, mail, simulation and
    /// write-back settings and the variables. Read from a <see cref="ConfigurationEntry"/> of the settings file
    /// and written back by <see cref="SaveConfiguration"/>. The main search criteria, the appendix search
    /// criteria and the values written back to DocuWare are kept as internal variables.
    /// </summary>
    public class MailRobotConfiguration : INotifyPropertyChanged
    {
        #region Private Members

        private const string SearchCriteriaVariable = "SearchCriteria";
        private const string AppendixSearchCriteriaVariable = "AppendixSearchCriteria";
        private const string MetadataUpdateVariable = "MetadataUpdate";

        private readonly ConfigurationEntry _entry;
        private readonly Dictionary<string, string> _settings;

        #endregion

        #region Constructors

        /// <summary>
        /// Reads the configuration from an entry of the settings file.
        /// </summary>
        public MailRobotConfiguration(ConfigurationEntry entry)
        {
            _entry = entry;
            _settings = new Dictionary<string, string>(entry.Settings);
            Variables = entry.Variables.Select(v => new Variable
            {
                Name = v.Name,
                DefaultValue = v.DefaultValue,
                VariableType = v.Type,
                IsMandatory = v.IsMandatory,
                IsInternal = v.IsInternal,
                Value = v.Value
            }).ToList();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Occurs when a setting changes.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Gets the entry of the settings file the configuration was read from.
        /// </summary>
        public ConfigurationEntry BaseConfiguration { get { return _entry; } }

        /// <summary>
        /// Gets the name of the configuration.
        /// </summary>
        public string Name { get { return _entry.Name; } }

        /// <summary>
        /// Gets the variables (internal ones included).
        /// </summary>
        public List<Variable> Variables { get; private set; }

        /// <summary>Gets or sets whether a run over all configurations processes this one.</summary>
        public bool IsActive { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets whether mails go to the test recipient (simulation).</summary>
        public bool IsTestmode { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets how many documents a simulation handles at most (0 = all).</summary>
        public int TestmodeLimit { get { return GetInt(); } set { Set(value); } }

        /// <summary>Gets or sets the recipient of all mails in simulation.</summary>
        public string TestmodeRecipient { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the text put before the subject in simulation.</summary>
        public string TestmodeSubjectPrefix { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the text put before the body in simulation.</summary>
        public string TestmodeBodyPrefix { get { return Get(); } set { Set(value); } }

        /// <summary>Gets how many documents a run handles at most (0 = all).</summary>
        public int SendLimit { get { return GetInt(); } }

        /// <summary>Gets or sets the URL of the DocuWare server.</summary>
        public string DocuwareServer { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the DocuWare organization.</summary>
        public string DocuwareOrganization { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the DocuWare user name.</summary>
        public string DocuwareUserName { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the DocuWare password.</summary>
        public string DocuwarePassword { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the file cabinet that is searched.</summary>
        public Guid DocuwareFileCabinet { get { return GetGuid(); } set { Set(value); } }

        /// <summary>Gets or sets the search dialog of the main search.</summary>
        public Guid DocuwareSearchDialog { get { return GetGuid(); } set { Set(value); } }

        /// <summary>Gets or sets whether the appendix comes from a file cabinet search (else from <see cref="AppendixFiles"/>).</summary>
        public bool AppendixFilesFromFileCabinet { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets the appendix files on disk, separated by ';'.</summary>
        public string AppendixFiles { get { return Get(); } set { Set(value); } }

        /// <summary>Gets or sets the search dialog of the appendix search.</summary>
        public Guid AppendixSearchDialog { get { return GetGuid(); } set { Set(value); } }

        /// <summary>Gets or sets whether the document is exported with its annotations.</summary>
        public bool AddAnnotations { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets whether the appendix documents are exported with their annotations.</summary>
        public bool AddAnnotationsToAppendix { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets whether the document is sent as its original files.</summary>
        public bool SendAsOriginal { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets whether the appendix documents are sent as their original files.</summary>
        public bool SendAttachmentAsOriginal { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets whether document and appendix are merged into one PDF.</summary>
        public bool MergeAttachments { get { return GetBool(); } set { Set(value); } }

        /// <summary>Gets or sets how files that get the same name are numbered.</summary>
        public RenameOption AttachmentFileIncrementation
        {
            get { RenameOption value; return Enum.TryParse(Get(), out value) ? value : RenameOption.Increment; }
            set { Set(value); }
        }

        /// <summary>Gets whether the PDF files are protected with <see cref="PasswordForPdfFiles"/>.</summary>
        public bool ProtectPdfFiles { get { return GetBool(); } }

        /// <summary>Gets the password of the PDF files: a text or one "{placeholder}".</summary>
        public string PasswordForPdfFiles { get { return Get(); } }

        /// <summary>Gets the SMTP server.</summary>
        public string SmtpServer { get { return Get(); } }

        /// <summary>Gets the SMTP port (0 = 25, or 587 with SSL).</summary>
        public int SmtpPort { get { return GetInt(); } }

        /// <summary>Gets the domain of the SMTP user.</summary>
        public string SmtpDomain { get { return Get(); } }

        /// <summary>Gets the SMTP user ("DOMAIN\user" allowed).</summary>
        public string SmtpUserName { get { return Get(); } }

        /// <summary>Gets the SMTP password.</summary>
        public string SmtpPassword { get { return Get(); } }

        /// <summary>Gets whether the SMTP connection uses SSL.</summary>
        public bool SmtpEnableSsl { get { return GetBool(); } }

        /// <summary>Gets whether the mail body is HTML (variable Body) or plain text (variable BodyPlainText).</summary>
        public bool SendAsHtml { get { return GetBool(); } }

        /// <summary>Gets whether the files are copied to <see cref="MailErrorFallbackLocation"/> when no mail is sent.</summary>
        public bool IsMailErrorFallback { get { return GetBool(); } }

        /// <summary>Gets the fallback folder; {Name} placeholders of the variables are filled.</summary>
        public string MailErrorFallbackLocation { get { return Get(); } }

        /// <summary>Gets the value of {EmailHasBeenSent} after a sent mail (empty = True).</summary>
        public string EmailSendStatusTrueValue { get { return Get(); } }

        /// <summary>Gets the value of {EmailHasBeenSent} when no mail was sent (empty = False).</summary>
        public string EmailSendStatusFalseValue { get { return Get(); } }

        /// <summary>Gets whether DocuWare is updated in simulation too.</summary>
        public bool UpdateDocuwareOnSimulation { get { return GetBool(); } }

        /// <summary>Gets whether DocuWare is updated when the mail failed too.</summary>
        public bool UpdateDocuwareOnMailError { get { return GetBool(); } }

        #endregion

        #region Public Methods

        /// <summary>
        /// Returns the variable with the given name, or null.
        /// </summary>
        public Variable GetVariable(string name)
        {
            return Variables.FirstOrDefault(v => v.Name == name);
        }

        /// <summary>
        /// Returns every variable's name, then every placeholder key found in the variables' values
        /// ("DW:Field", "DWA:Field", names), each mapped to null to be filled per document.
        /// </summary>
        public Dictionary<string, string> GetVariablesWithPlaceholders()
        {
            var result = new Dictionary<string, string>();
            foreach (var variable in Variables)
                result[variable.Name] = null;
            foreach (var variable in Variables)
                foreach (var placeholder in variable.GetPlaceholdersWithValues().Keys)
                    result[placeholder] = null;
            return result;
        }

        /// <summary>
        /// Returns a copy of the main search criteria and their mode.
        /// </summary>
        public MetadataCollection GetSearchCriteria(out SearchMode mode)
        {
            var search = GetVariable(SearchCriteriaVariable)?.Value as DocuwareSearchType;
            mode = search?.SearchMode ?? SearchMode.Auto;
            return Copy(search?.SearchCriteria);
        }

        /// <summary>
        /// Sets the main search criteria and their mode.
        /// </summary>
        public void SetSearchCriteria(MetadataCollection criteria, SearchMode mode)
        {
            SetInternal(SearchCriteriaVariable, SettingsType.DocuwareSearch, new DocuwareSearchType { SearchCriteria = criteria, SearchMode = mode });
        }

        /// <summary>
        /// Returns a copy of the appendix search criteria (empty when none were set), their file cabinet
        /// (empty = the main one) and their mode.
        /// </summary>
        public MetadataCollection GetAppendixSearchCriteria(out Guid fileCabinet, out SearchMode mode)
        {
            var search = GetVariable(AppendixSearchCriteriaVariable)?.Value as DocuwareSearchType;
            mode = search?.SearchMode ?? SearchMode.Auto;
            fileCabinet = search?.SearchCriteria?.FileCabinetGuid ?? Guid.Empty;
            return Copy(search?.SearchCriteria);
        }

        /// <summary>
        /// Sets the appendix search criteria (the file cabinet in their FileCabinetGuid) and their mode.
        /// </summary>
        public void SetAppendixSearchCriteria(MetadataCollection criteria, SearchMode mode)
        {
            SetInternal(AppendixSearchCriteriaVariable, SettingsType.DocuwareSearch, new DocuwareSearchType { SearchCriteria = criteria, SearchMode = mode });
        }

        /// <summary>
        /// Returns a copy of the values written back to a document.
        /// </summary>
        public MetadataCollection GetMetadataUpdateData()
        {
            return Copy((GetVariable(MetadataUpdateVariable)?.Value as DocuwareMetadataUpdateType)?.MetadataCollection);
        }

        /// <summary>
        /// Sets the values written back to a document.
        /// </summary>
        public void SetMetadataUpdateData(MetadataCollection metadata)
        {
            SetInternal(MetadataUpdateVariable, SettingsType.DocuwareMetadataUpdate, new DocuwareMetadataUpdateType { MetadataCollection = metadata });
        }

        /// <summary>
        /// Writes the configuration into its entry and saves the settings file; deleted variables are dropped.
        /// </summary>
        public void SaveConfiguration()
        {
            Variables.RemoveAll(v => v.IsDeleted);

            _entry.Settings.Clear();
            foreach (var setting in _settings)
                _entry.Settings[setting.Key] = setting.Value;

            _entry.Variables.Clear();
            _entry.Variables.AddRange(Variables.Select(v => new VariableSetting
            {
                Name = v.Name,
                DefaultValue = v.DefaultValue,
                Type = v.VariableType,
                IsMandatory = v.IsMandatory,
                IsInternal = v.IsInternal,
                Value = v.Value
            }));

            _entry.SettingsProvider.Save();
        }

        #endregion

        #region Private Methods

        private string Get([CallerMemberName] string name = null)
        {
            string value;
            return _settings.TryGetValue(name, out value) ? value : string.Empty;
        }

        private bool GetBool([CallerMemberName] string name = null)
        {
            bool value;
            return bool.TryParse(Get(name), out value) && value;
        }

        private int GetInt([CallerMemberName] string name = null)
        {
            int value;
            return int.TryParse(Get(name), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : 0;
        }

        private Guid GetGuid([CallerMemberName] string name = null)
        {
            Guid value;
            return Guid.TryParse(Get(name), out value) ? value : Guid.Empty;
        }

        private void Set(object value, [CallerMemberName] string name = null)
        {
            var text = Convert.ToString(value, CultureInfo.InvariantCulture);
            if (Get(name) == text)
                return;

            _settings[name] = text;
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }

        private void SetInternal(string name, SettingsType type, object value)
        {
            var variable = GetVariable(name);
            if (variable == null)
                Variables.Add(variable = new Variable { Name = name, VariableType = type, IsInternal = true });
            variable.Value = value;
        }

        private static MetadataCollection Copy(MetadataCollection source)
        {
            var copy = new MetadataCollection { FileCabinetGuid = source?.FileCabinetGuid ?? Guid.Empty };
            foreach (var metadata in source ?? new MetadataCollection())
                copy.SetValue(metadata.FieldName, metadata.FieldValue, true);
            return copy;
        }

        #endregion
    }
}
