using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using Telmevio.Common;
using Telmevio.Configuration;
using Telmevio.Database;
using SettingTypes = Telmevio.Configuration.SettingTypes;
using Telmevio.Docuware;
using Telmevio.Docuware.PlatformServices;
using Telmevio.Imaging;
using log4net;
using log4net.Config;

namespace Telmevio.DocuRouter.Common
{
    public class ConfigurationProcessor
    {
        #region Private Members

        private static readonly ILog _Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private List<MailRobotConfiguration> _configurations = new List<MailRobotConfiguration>();
        private PlatformServicesProxy _dms;

        private SettingsProvider _sp;
        private Dictionary<string, string> _variables;

        #endregion

        #region Constructors

        private ConfigurationProcessor()
        {
            XmlConfigurator.ConfigureAndWatch(
                new FileInfo(Path.GetDirectoryName(Assembly.GetAssembly(typeof(ConfigurationProcessor)).Location) + "\\log4net.config"));
        }

        public ConfigurationProcessor(string settingsFile)
            : this()
        {
            _sp = new SettingsProvider(settingsFile);

            foreach (var conf in _sp.Configurations.Values)
            {
                var configuration = new MailRobotConfiguration(conf);

                if (_configurations == null)
                    _configurations = new List<MailRobotConfiguration>();

                _configurations.Add(configuration);
            }
        }

        public ConfigurationProcessor(MailRobotConfiguration configuration)
            : this()
        {
            if (configuration == null)
                throw new ArgumentNullException("configuration");

            _sp = configuration.BaseConfiguration.SettingsProvider;
            _configurations.Add(configuration);
        }

        #endregion

        private void CleanupAndDispose()
        {
            FileSystem.CleanupAllTemporaryLocations();
        }

        private Dictionary<string, string> GetAllVariables()
        {
            return _variables.ToDictionary(variable => variable.Key, variable => variable.Value);
        }

        private string GetVariableValue(string name)
        {
            if (_variables.ContainsKey(name))
                return _variables[name];
            else
                throw new ArgumentOutOfRangeException("name");
        }

        private void InitializeVariableCollections(MailRobotConfiguration configuration)
        {
            if (_variables != null)
                _variables.Clear();
            _variables = configuration.GetVariablesWithPlaceholders();
        }

        private void ReplaceMetadataCollectionPlaceholders(ref MetadataCollection metadataCollection)
        {
            foreach (Metadata field in metadataCollection)
            {
                field.FieldValue = ReplacePlaceholders(field.FieldValue, _variables);
            }
        }

        private string ReplacePlaceholders(string originalString, Dictionary<string, string> variables, bool ignoreDWA = false)
        {
            if (string.IsNullOrWhiteSpace(originalString) || !originalString.Contains("{") || !originalString.Contains("}"))
                return originalString;

            var ret = originalString;
            foreach (var variable in variables)
            {
                if (ignoreDWA && variable.Key.StartsWith("DWA:", StringComparison.InvariantCultureIgnoreCase))
                {
                }
                else
                    ret = ret.Replace(string.Format("{{{0}}}", variable.Key), variable.Value);
            }
            return ret;
        }

        public void ProcessConfiguration()
        {
            foreach (var configuration in _configurations)
            {
                if (!configuration.IsActive)
                {
                    _Log.WarnFormat("Configuration {0} is not active.", configuration.Name);
                    continue;
                }

                ProcessConfiguration(configuration);
            }
        }

        public void ProcessConfiguration(MailRobotConfiguration configuration)
        {
            _Log.Info("Processing configuration: " + configuration.Name + (configuration.IsTestmode ? " SIMULATION " : string.Empty));
            try
            {
                _Log.Info("Cleaning temporary folder");
                FileSystem.CleanupAllTemporaryLocations();
            }
            catch (Exception ex)
            {
                _Log.Warn("Cannot clean temporary folder. Next cleanup will be done at the end of the current execution. " + ex.Message);
            }

            _dms = new PlatformServicesProxy
                       {
                           UserName = configuration.DocuwareUserName,
                           Password = configuration.DocuwarePassword,
                           Organization = configuration.DocuwareOrganization,
                           DocuwareServer = configuration.DocuwareServer,
                       };

            try
            {
                _dms.Login("");

                var counter = 0;
                SearchMode mode;
                var documents = _dms.SearchFileCabinetFast(configuration.DocuwareFileCabinet, configuration.DocuwareSearchDialog,
                                                                 configuration.GetSearchCriteria(out mode),
                                                                 mode);

                foreach (var document in documents)
                {
                    if ((configuration.IsTestmode && configuration.TestmodeLimit > 0 && ++counter > configuration.TestmodeLimit))
                    {
                        break;
                    }

                    if (!configuration.IsTestmode && configuration.SendLimit > 0 && ++counter > configuration.SendLimit)
                    {
                        _Log.Info(string.Format("SendLimit of {0} reached.", configuration.SendLimit));
                        break;
                    }

                    try
                    {
                        _Log.InfoFormat("Document DOCID: {0}", document.DocumentId);

                        #region Replace Date place holders

                        FileSystem.DirectoryParserCustomVariables.Clear();
                        FileSystem.DirectoryParserCustomVariables.Add("ConfigurationName", configuration.Name);

                        InitializeVariableCollections(configuration);

                        // if a password is defined for attached pdf's, we need to add a variable for it
                        if (configuration.ProtectPdfFiles && configuration.PasswordForPdfFiles.Contains("{"))
                            _variables[configuration.PasswordForPdfFiles.TrimStart('{').TrimEnd('}')] = string.Empty;

                        foreach (Metadata item in document.MetadataList)
                        {
                            var variableName = "DW:" + item.FieldName;

                            if (("{" + variableName + "}").Equals(configuration.PasswordForPdfFiles))
                                _Log.DebugFormat("Assign document field \"{0}\" with value \"{1}\".", item.FieldName, "*******");
                            else
                                _Log.DebugFormat("Assign document field \"{0}\" with value \"{1}\".", item.FieldName, item.FieldValue);

                            if (_variables.ContainsKey(variableName))
                                _variables[variableName] = item.FieldValue;
                        }

                        // Set placeholders in Variables
                        foreach (var variable in configuration.Variables)
                        {
                            try
                            {
                                switch (variable.VariableType)
                                {
                                    case SettingsType.Sql:
                                        {
                                            _Log.DebugFormat("Set placeholders in Sql Variable: \"{0}\" Value: \"{1}\"",
                                                             variable.Name,
                                                             variable.Value);

                                            var sqlVariable = (SettingTypes.SqlType)variable.Value;
                                            var databaseType = sqlVariable.DatabaseType.ToEnumValue<Database.DatabaseType>();

                                            // Execute scalar command to gather a value
                                            using (var sqlProvider = new SqlProvider(databaseType, sqlVariable.ConnectionString))
                                            {
                                                // Replace all placeholders in query by parameters ('{Name}' with its quotes)
                                                var parameterCount = 0;
                                                var query = Regex.Replace(sqlVariable.Query, @"('?)\{([^{}]+)\}\1", match =>
                                                {
                                                    if (!_variables.ContainsKey(match.Groups[2].Value))
                                                        return match.Value;
                                                    var parameterName = "@p" + parameterCount++;
                                                    sqlProvider.AddParameter(parameterName, ReplacePlaceholders(_variables[match.Groups[2].Value], _variables) ?? string.Empty);
                                                    return databaseType == Database.DatabaseType.OleDb || databaseType == Database.DatabaseType.Odbc ? "?" : parameterName;
                                                });
                                                var value = sqlProvider.ExecuteScalar(query, variable.DefaultValue);
                                                _variables[variable.Name] = value;
                                            }

                                            break;
                                        }

                                    case SettingsType.Static:
                                        {
                                            if (!variable.Name.StartsWith("DWA:"))
                                            {
                                                var value = (string)variable.Value;
                                                if (value != null)
                                                    _variables[variable.Name] = value;
                                            }

                                            break;
                                        }

                                }
                            }
                            catch (Exception ex)
                            {
                                throw new DocRouterException(ex.Message, variable.Name, variable.Value, ex);
                            }
                        }

                        var variableNames = new List<string>(_variables.Keys);

                        // Process static variables
                        foreach (var variableName in variableNames)
                        {
                            // ignore appendix variables
                            if (variableName.StartsWith("DWA:", StringComparison.InvariantCultureIgnoreCase))
                            {
                                _Log.DebugFormat("Ignoring Variable: \"{0}\". This will filled by appendix processing.", variableName, _variables[variableName]);
                                continue;
                            }

                            _Log.DebugFormat("Set placeholders in Static Variable: \"{0}\" Value: \"{1}\"",
                                             variableName, _variables[variableName]);

                            // replace placeholders
                            var value = ReplacePlaceholders(_variables[variableName], _variables, true);

                            // save value
                            _variables[variableName] = value;
                        }


                        // Insert variables as directories name parser
                        foreach (var keyValue in GetAllVariables())
                            FileSystem.DirectoryParserCustomVariables.Add(keyValue.Key, keyValue.Value);


                        #endregion

                        var shouldSendMail = !string.IsNullOrWhiteSpace(GetVariableValue("SendByEmailAllowed"));

                        var appendixFiles = new List<TelmevioFile>();

                        #region Process Appendix

                        if (configuration.AppendixFilesFromFileCabinet)
                        {
                            var appendixFilenames = new Dictionary<string, string>();

                            // Prepare appendix search
                            Guid fileCabinet;
                            SearchMode appendixSearchMode;
                            var appendixSearchCriteria = configuration.GetAppendixSearchCriteria(out fileCabinet, out appendixSearchMode);

                            if (appendixSearchCriteria != null)
                            {
                                _Log.Info("Retrieve appendix documents...");

                                if (fileCabinet == Guid.Empty)
                                    fileCabinet = configuration.DocuwareFileCabinet;

                                // Replace placeholders
                                ReplaceMetadataCollectionPlaceholders(ref appendixSearchCriteria);

                                // Execute search
                                var attachmentDocuments = _dms.SearchFileCabinet(fileCabinet, appendixSearchCriteria, appendixSearchMode);

                                var attachmentResultPath = FileSystem.GetUniqueTemporaryDirectory(true);

                                // Backup variables
                                var variableBackup = new Dictionary<string, string>(_variables);


                                foreach (var attachmentDocument in attachmentDocuments)
                                {
                                    // Replace placeholders
                                    foreach (Metadata item in attachmentDocument.MetadataList)
                                    {
                                        _Log.DebugFormat("Assign appendix search field \"{0}\" with value \"{1}\".", item.FieldName, item.FieldValue);

                                        var variableName = "DWA:" + item.FieldName;
                                        if (_variables.ContainsKey(variableName))
                                            _variables[variableName] = item.FieldValue;
                                    }

                                    // Set placeholders in Variables
                                    foreach (var variableName in variableNames)
                                    {
                                        // replace placeholders
                                        var value = ReplacePlaceholders(_variables[variableName], _variables, false);

                                        // save value
                                        _variables[variableName] = value;
                                    }

                                    _Log.Debug("Exporting document to " + attachmentResultPath);
                                    var resultDocument = _dms.ExportDocumentWithAnnotations(fileCabinet, attachmentDocument.DocumentId, configuration.AddAnnotationsToAppendix);

                                    if (configuration.ProtectPdfFiles && !configuration.MergeAttachments)
                                    {
                                        Imaging.Converter.ProtectPdfFile(resultDocument, ReplacePlaceholders(configuration.PasswordForPdfFiles, this._variables, false));
                                    }

                                    _Log.Debug("Exported documents: " + resultDocument);

                                    if (configuration.SendAttachmentAsOriginal)
                                    {
                                        var originalAttachmentDocuments = _dms.ExportDocument(fileCabinet, attachmentDocument.DocumentId, null);
                                        appendixFiles.AddRange(originalAttachmentDocuments);

                                        foreach (var attachmentPath in originalAttachmentDocuments)
                                            appendixFilenames.Add(attachmentPath,
                                                FileSystem.RemoveInvalidChars(GetVariableValue("AppendixFilename") ?? string.Empty));
                                    }
                                    else
                                    {
                                        appendixFilenames.Add(resultDocument,
                                            FileSystem.RemoveInvalidChars(GetVariableValue("AppendixFilename") ?? string.Empty));

                                        appendixFiles.Add(resultDocument);
                                    }

                                    // Restore variables
                                    _variables = new Dictionary<string, string>(variableBackup);
                                }

                                // rename attachments (if defined)
                                if (!GetVariableValue("AppendixFilename").Contains("DWA:"))
                                {
                                    _Log.Info("Processing attachments with static name");
                                    FileSystem.NormalizeFiles(ref appendixFiles,
                                                          FileSystem.RemoveInvalidChars(GetVariableValue("AppendixFilename") ?? string.Empty),
                                                          RenameOption.Increment);
                                }
                                else
                                {
                                    _Log.Info("Processing attachments with individual names");
                                    var workingDirectory = Path.Combine(FileSystem.GetTemporaryDirectory(), StringHelper.GetRandomString(8));
                                    try
                                    {
                                        FileSystem.CleanTemporaryDirectory(workingDirectory, true, false);
                                    }
                                    catch
                                    {
                                        _Log.Debug("Cannot clean temporary location.");
                                    }

                                    if (!Directory.Exists(workingDirectory))
                                    {
                                        _Log.Debug("Create new working folder: " + workingDirectory);
                                        Directory.CreateDirectory(workingDirectory);
                                    }

                                    // remove random generated filenames
                                    else
                                    {
                                        _Log.Debug("Working folder already exists. Deleting files now. Usually this should not required.");
                                        foreach (var file in Directory.GetFiles(workingDirectory))
                                            File.Delete(file);
                                    }

                                    var finalAppendixFiles = new List<TelmevioFile>(appendixFiles.Count);
                                    foreach (TelmevioFile sourceFile in appendixFiles)
                                    {
                                        var filename = Path.GetFileNameWithoutExtension(sourceFile);
                                        if (appendixFilenames.ContainsKey(sourceFile.Path) && !string.IsNullOrWhiteSpace(appendixFilenames[sourceFile.Path]))
                                            filename = appendixFilenames[sourceFile.Path];

                                        var destinationFile = Path.Combine(workingDirectory, filename + sourceFile.FileInfo.Extension);
                                        for (var i = 1; File.Exists(destinationFile); i++)
                                            destinationFile = Path.Combine(workingDirectory, filename + "_" + i + sourceFile.FileInfo.Extension);

                                        _Log.DebugFormat("Copy attachment {0} to {1}...", sourceFile.Path, destinationFile);
                                        _Log.DebugFormat("Target already exists (False=good!): {0}", File.Exists(destinationFile));

                                        File.Copy(sourceFile.Path, destinationFile, true);

                                        finalAppendixFiles.Add(new TelmevioFile
                                        {
                                            Convertible = sourceFile.Convertible,
                                            Path = destinationFile
                                        });
                                    }

                                    appendixFiles = new List<TelmevioFile>(finalAppendixFiles);
                                }
                            }
                        }

                        #endregion

                        #region Process static appendix files

                        else
                        {
                            foreach (var filename in configuration.AppendixFiles.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
                            {
                                if (!File.Exists(filename.Trim()))
                                {
                                    _Log.WarnFormat("Appendix File {0} does not exists and will be skipped.", filename.Trim());
                                    continue;
                                }

                                appendixFiles.Add(new TelmevioFile
                                                     {
                                                         Path = filename.Trim(),
                                                         Convertible = true
                                                     });

                            }
                        }

                        #endregion

                        #region Export document and appendix

                        _Log.Info("Preparing document for delivery...");
                        var documentsToSend = new List<TelmevioFile>();

                        // main document -> original or annotated?
                        if (configuration.SendAsOriginal)
                        {
                            documentsToSend = _dms.ExportDocument(configuration.DocuwareFileCabinet, document.DocumentId, null);
                        }
                        else
                        {
                            var annotatedFilePath = _dms.ExportDocumentWithAnnotations(configuration.DocuwareFileCabinet,
                                                                                       document.DocumentId,
                                                                                       configuration.AddAnnotations);
                            if (configuration.ProtectPdfFiles && !configuration.MergeAttachments)
                            {
                                Imaging.Converter.ProtectPdfFile(annotatedFilePath, ReplacePlaceholders(configuration.PasswordForPdfFiles, this._variables, false));
                            }

                            documentsToSend.Add(annotatedFilePath);
                        }

                        FileSystem.NormalizeFiles(ref documentsToSend,
                                                  FileSystem.RemoveInvalidChars(GetVariableValue("Filename") ?? string.Empty),
                                                  configuration.AttachmentFileIncrementation);


                        #endregion

                        #region Sending mail

                        _Log.InfoFormat("Document with {0} appendix documents will be sent.", appendixFiles.Count);

                        documentsToSend.AddRange(appendixFiles);

                        if (configuration.MergeAttachments && !configuration.SendAsOriginal && !configuration.SendAttachmentAsOriginal)
                        {
                            var result = Imaging.Converter.MergePdfFiles(documentsToSend);
                            if (configuration.ProtectPdfFiles)
                                Imaging.Converter.ProtectPdfFile(result, ReplacePlaceholders(configuration.PasswordForPdfFiles, this._variables, false));

                            documentsToSend.Clear();
                            documentsToSend.Add(result);

                            FileSystem.NormalizeFiles(ref documentsToSend,
                                                  FileSystem.RemoveInvalidChars(GetVariableValue("Filename") ?? string.Empty),
                                                  configuration.AttachmentFileIncrementation);
                        }

                        var mailStatus = false;

                        if (documentsToSend.Count == 0)
                        {
                            _Log.Warn("No documents available to send. This could be due to other settings like ignoring or storing unconvertible files");
                        }
                        else if (shouldSendMail)
                        {
                            _Log.InfoFormat("Sending document to: {0}", GetVariableValue("Recipient"));
                            try
                            {
                                var mailClient = new MailProvider()
                                {
                                    SmtpHost = configuration.SmtpServer,
                                    SmtpPort = configuration.SmtpPort,
                                    SmtpDomain = configuration.SmtpDomain,
                                    SmtpUsername = configuration.SmtpUserName,
                                    SmtpPassword = configuration.SmtpPassword,
                                    EnableSsl = configuration.SmtpEnableSsl,
                                };

                                foreach (var attachment in documentsToSend)
                                {
                                    mailClient.Attachments.Add(new AttachmentFile()
                                    {
                                        Path = attachment.Path,
                                        AliasName = Path.GetFileName(attachment.Path)
                                    });
                                }

                                mailClient.ReportStatus += (sender, args) =>
                                {
                                    _Log.Info(args.Value);
                                };

                                // set mail recipient(s)
                                var recipient = configuration.IsTestmode
                                                    ? configuration.TestmodeRecipient
                                                    : GetVariableValue("Recipient");

                                // check, if recipient is mpty, since standard-mailer will sent this to the user, which executes this command
                                if (string.IsNullOrWhiteSpace(recipient))
                                    throw new Exception("Recipient does not contain a value. Cannot send email.");

                                // set mail subject
                                var subject = (configuration.IsTestmode ? configuration.TestmodeSubjectPrefix : string.Empty) +
                                              GetVariableValue("Subject");

                                // set mail body
                                var body = configuration.IsTestmode ? configuration.TestmodeBodyPrefix : string.Empty;
                                body += configuration.SendAsHtml ? GetVariableValue("Body") : GetVariableValue("BodyPlainText");

                                _Log.DebugFormat("MailRecipient: {0}", recipient);
                                _Log.DebugFormat("MailSubject: {0}", subject);
                                _Log.DebugFormat("MailBody: {0}", body);

                                if (configuration.IsTestmode)
                                    _Log.Info("CC and BCC recipients will be ignored in test mode.");

                                // send the e-mail
                                mailStatus = mailClient.SendMail(GetVariableValue("Sender"),
                                                                 recipient,
                                                                 !configuration.IsTestmode ? GetVariableValue("CC") : String.Empty,
                                                                 !configuration.IsTestmode ? GetVariableValue("BCC") : string.Empty,
                                                                 GetVariableValue("ReplyTo"),
                                                                 subject,
                                                                 body,
                                                                 configuration.SendAsHtml);
                            }
                            catch (Exception ex)
                            {
                                _Log.Error("A email sent error occured: " + ex.Message, ex);
                                try
                                {
                                    _Log.DebugFormat("MailErrorFallbacks are set to {0}",
                                                     configuration.IsMailErrorFallback);
                                    if (configuration.IsMailErrorFallback)
                                    {
                                        _Log.Debug("Attachments will be copied to: " +
                                                   FileSystem.ParseDirectoryName(
                                                       configuration.MailErrorFallbackLocation));

                                        FileSystem.CopyTelmevioFiles(documentsToSend,
                                                                     configuration.MailErrorFallbackLocation,
                                                                     TelmevioFileCopyOption.CopyAndOverwrite,
                                                                     FileSystem.RemoveInvalidChars(GetVariableValue("AppendixFilename") ?? string.Empty));
                                    }
                                }
                                catch (Exception ex2)
                                {
                                    _Log.Debug("Error in Handle Mail Fallback: " + ex2.Message);
                                }
                            }
                        }
                        else
                        {
                            _Log.Info("It is not allowed to send the current document by email. If this is not correct, please check the settings of variable SendByEmailAllowed");
                            try
                                                {
                                                    _Log.DebugFormat("MailErrorFallbacks are set to {0}",
                                                                     configuration.IsMailErrorFallback);
                                                    if (configuration.IsMailErrorFallback)
                                                    {
                                                        _Log.Debug("Attachments will be copied to: " +
                                                                   FileSystem.ParseDirectoryName(
                                                                       configuration.MailErrorFallbackLocation));

                                                        FileSystem.CopyTelmevioFiles(documentsToSend,
                                                                                     configuration.MailErrorFallbackLocation,
                                                                                     TelmevioFileCopyOption.CopyAndOverwrite,
                                                                                     FileSystem.RemoveInvalidChars(GetVariableValue("AppendixFilename") ?? string.Empty));
                                                    }
                                                }
                                                catch (Exception ex2)
                                                {
                                                    _Log.Debug("Error in copy files on email is not allowed: " + ex2.Message);
                                                }
                        }

                        #endregion

                        var statusValue = mailStatus.ToString();
                        if (mailStatus && !string.IsNullOrWhiteSpace(configuration.EmailSendStatusTrueValue))
                            statusValue = configuration.EmailSendStatusTrueValue;
                        if (!mailStatus && !string.IsNullOrWhiteSpace(configuration.EmailSendStatusFalseValue))
                            statusValue = configuration.EmailSendStatusFalseValue;

                        if (!configuration.IsTestmode || configuration.UpdateDocuwareOnSimulation)
                        {
                            if (mailStatus || configuration.UpdateDocuwareOnMailError)
                            {
                                #region Update Document Metadata

                                // Get metadata to update
                                var metadata = configuration.GetMetadataUpdateData();

                                _variables["EmailHasBeenSent"] = statusValue;

                                ReplaceMetadataCollectionPlaceholders(ref metadata);

                                foreach (Metadata field in metadata)
                                {
                                    _Log.DebugFormat("Prepare update field \"{0}\" with value \"{1}\".", field.FieldName, field.FieldValue);
                                    document.MetadataList.SetValue(field.FieldName, field.FieldValue, true);
                                }

                                _Log.Debug("Update current document with new Metadata");
                                _dms.ModifyDocumentMetadata(configuration.DocuwareFileCabinet, document);

                                #endregion
                            }
                        }

                        CleanupAndDispose();

                        _Log.InfoFormat("Document DOCID {0} done.", document.DocumentId);
                    }
                    catch (DocRouterException ex)
                    {
                        var variableName = ex.VariableName;

                        if (!string.IsNullOrWhiteSpace(variableName))
                            _Log.Error(
                                string.Format("Error with Variable '{0}' occured: {1}", variableName,
                                              ex.Message), ex.InnerException);


                        if (ex.ExtendedDetails != null)
                            _Log.Debug(ex.ExtendedDetails);
                    }
                    catch (Exception ex)
                    {
                        _Log.Error(string.Format("Error occured with DOCID {0}. Message: {1}", document.DocumentId, ex.Message),
                                   ex);
                    }
                }
            }
            catch (Exception ex)
            {
                _Log.Error("A general error occured: " + ex.Message, ex);
            }
            finally
            {
                CleanupAndDispose();

                try
                {
                    _Log.Info("Cleaning temporary folder");
                    FileSystem.CleanupAllTemporaryLocations();
                }
                catch (Exception ex)
                {
                    _Log.Warn("Cannot clean temporary folder. Next cleanup will be done on the next execution. " + ex.Message);
                }

                _dms.Logout();
            }

            _Log.InfoFormat("Configuration {0} done.", configuration.Name);
        }

        public void ProcessConfiguration(string name, bool processInactive = false)
        {
            if (string.IsNullOrEmpty(name))
            {
                ProcessConfiguration();
                return;
            }

            foreach (var mailRobotConfiguration in _configurations)
            {
                if (mailRobotConfiguration.Name == name)
                {
                    if (!processInactive && !mailRobotConfiguration.IsActive)
                    {
                        _Log.WarnFormat("Configuration {0} is not active.", mailRobotConfiguration.Name);
                        return;
                    }
                    ProcessConfiguration(mailRobotConfiguration);
                    return;
                }
            }
        }
    }

    public struct AttachmentFile
    {
        public string Path { get; set; }
        public string AliasName { get; set; }
    }
}
