/*
 * Checks that the settings file round-trips through SettingsProvider. Configurations are created,
 * renamed and deleted, and are already in the file when a new provider reads it. One configuration
 * is then edited through MailRobotConfiguration, saved, and read back through a third provider to
 * compare each changed value.
 */
using System;
using System.IO;
using System.Linq;
using Telmevio.Common;
using Telmevio.Configuration;
using Telmevio.Configuration.SettingTypes;
using Telmevio.DocuRouter.Common;
using Telmevio.Docuware;
using Xunit;

namespace Telmevio.Tests.Runner
{
    /// <summary>
    /// The settings file as the administration tool and the console use it.
    /// </summary>
    public class SettingsTests
    {
        [Fact]
        public void ConfigurationsAreCreatedRenamedDeletedAndSavedInTheFile()
        {
            // The directory does not exist yet, so the provider must create it when saving.
            var file = Path.Combine(Path.GetTempPath(), "settings-" + Guid.NewGuid().ToString("N"), "Settings.xml");
            var provider = new SettingsProvider(file);
            Assert.Empty(provider.Configurations);
            // Reading a missing file gives no configurations and does not create the file.
            Assert.False(File.Exists(file));
            provider.CreateConfiguration("A");
            provider.CreateConfiguration("B");
            provider.RenameConfiguration("A", "First");
            provider.DeleteConfiguration("B");

            // A fresh provider sees the changes, so create, rename and delete were written without
            // a separate save.
            var configuration = new MailRobotConfiguration(new SettingsProvider(file).Configurations.Values.Single());
            Assert.Equal("First", configuration.Name);
            // The default variables of a new configuration, in order.
            Assert.Equal("SendByEmailAllowed Filename AppendixFilename Recipient Subject Body BodyPlainText Sender CC BCC ReplyTo",
                         string.Join(" ", configuration.Variables.Select(v => v.Name)));
            var changed = 0;
            // Counts change notices for TestmodeLimit only; exactly one is expected.
            configuration.PropertyChanged += (sender, args) => changed += args.PropertyName == "TestmodeLimit" ? 1 : 0;
            var cabinet = Guid.NewGuid();
            configuration.TestmodeLimit = 3;
            configuration.AttachmentFileIncrementation = RenameOption.IncrementWholeFilename;
            var criteria = new MetadataCollection { FileCabinetGuid = cabinet };
            criteria.SetValue("STATUS", "new", true);
            configuration.SetAppendixSearchCriteria(criteria, SearchMode.Or);
            configuration.Variables.Add(new Variable { Name = "Contact", VariableType = SettingsType.Sql, Value = new SqlType { Query = "select 1" } });
            // Variables marked deleted must be missing after saving.
            configuration.GetVariable("CC").IsDeleted = true;
            configuration.SaveConfiguration();

            var read = new MailRobotConfiguration(new SettingsProvider(file).Configurations["First"]);
            Assert.Equal(1, changed);
            Assert.Equal(3, read.TestmodeLimit);
            Assert.Equal(RenameOption.IncrementWholeFilename, read.AttachmentFileIncrementation);
            Assert.Null(read.GetVariable("CC"));
            Assert.Equal("select 1", read.GetVariable("Contact").Value.ToString());
            Guid appendixCabinet;
            SearchMode mode;
            Assert.Equal("new", read.GetAppendixSearchCriteria(out appendixCabinet, out mode)["STATUS"].FieldValue);
            // The appendix search keeps its cabinet and its Or mode.
            Assert.Equal(cabinet + " Or", appendixCabinet + " " + mode);
            Directory.Delete(Path.GetDirectoryName(file), true);
        }
    }
}
