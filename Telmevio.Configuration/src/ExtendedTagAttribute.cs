using System;
using System.Collections.Generic;

namespace Telmevio.Configuration
{
    /// <summary>
    /// Extra data attached to an edited value (through TypeDescriptor.AddAttributes) for its editor:
    /// the placeholders to offer and the editor's options by name.
    /// </summary>
    public class ExtendedTagAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the placeholders the editor offers (the list itself is kept, not a copy).
        /// </summary>
        public List<Placeholder> Placeholders { get; set; }

        /// <summary>
        /// Gets or sets the editor's options by name (e.g. HtmlEnabled, RemovePlaceholderGroups).
        /// </summary>
        public Dictionary<string, object> UIEditorPropertyValues { get; set; }
    }
}
