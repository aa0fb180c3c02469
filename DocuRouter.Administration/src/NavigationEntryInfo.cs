using System.Collections.Generic;

namespace DocuRouter.Administration
{
    /// <summary>
    /// What the navigator hands to a settings page. The configurations page reads its
    /// SettingsProvider from Parameters[0].
    /// </summary>
    public class NavigationEntryInfo
    {
        /// <summary>
        /// The objects the page works on.
        /// </summary>
        public List<object> Parameters { get; } = new List<object>();
    }
}
