using System.Collections.Generic;

namespace Telmevio.Configuration
{
    /// <summary>
    /// One named configuration of a settings file: its plain settings and its variables.
    /// </summary>
    public class ConfigurationEntry
    {
        #region Constructors

        internal ConfigurationEntry(SettingsProvider settingsProvider, string name)
        {
            SettingsProvider = settingsProvider;
            Name = name;
            Settings = new Dictionary<string, string>();
            Variables = new List<VariableSetting>();
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the provider of the settings file the configuration belongs to.
        /// </summary>
        public SettingsProvider SettingsProvider { get; private set; }

        /// <summary>
        /// Gets the name of the configuration.
        /// </summary>
        public string Name { get; internal set; }

        /// <summary>
        /// Gets the plain settings by name, as text.
        /// </summary>
        public Dictionary<string, string> Settings { get; private set; }

        /// <summary>
        /// Gets the variables.
        /// </summary>
        public List<VariableSetting> Variables { get; private set; }

        #endregion
    }

    /// <summary>
    /// A variable of a configuration as the settings file keeps it.
    /// </summary>
    public class VariableSetting
    {
        /// <summary>
        /// Gets or sets the name of the variable.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the value used when the variable's source gives none.
        /// </summary>
        public string DefaultValue { get; set; }

        /// <summary>
        /// Gets or sets the kind of the variable.
        /// </summary>
        public SettingsType Type { get; set; }

        /// <summary>
        /// Gets or sets whether the variable is mandatory.
        /// </summary>
        public bool IsMandatory { get; set; }

        /// <summary>
        /// Gets or sets whether the variable is kept by the program and hidden from the user.
        /// </summary>
        public bool IsInternal { get; set; }

        /// <summary>
        /// Gets or sets the value: text, or the SettingTypes object that <see cref="Type"/> names.
        /// </summary>
        public object Value { get; set; }
    }
}
