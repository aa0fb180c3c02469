using Telmevio.DocuRouter.Common;
using Telmevio.Docuware.PlatformServices;

namespace DocuRouter.Administration
{
    /// <summary>
    /// A settings page that the main form shows in its navigator, loads and saves.
    /// </summary>
    public interface ISettingsControl
    {
        #region Properties

        /// <summary>
        /// Name of the settings control in navigator.
        /// </summary>
        string DisplayName { get; }

        /// <summary>
        /// True when a value has been changed and not yet saved.
        /// </summary>
        bool IsDirty { get; }

        /// <summary>
        /// The configuration the page edits; set before the page loads.
        /// </summary>
        MailRobotConfiguration CurrentConfiguration { get; set; }

        /// <summary>
        /// Logged-in proxy to DocuWare; set before the page loads.
        /// </summary>
        PlatformServicesProxy DocuwareProxy { get; set; }

        #endregion

        #region Methods

        /// <summary>
        /// Fills the page from the configuration.
        /// </summary>
        void LoadSettings();

        /// <summary>
        /// Writes the page's values into the configuration and saves it.
        /// </summary>
        void SaveSettings();

        #endregion
    }
}
