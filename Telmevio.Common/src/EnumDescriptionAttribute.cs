using System;

namespace Telmevio.Common
{
    /// <summary>
    /// A display text for an enumeration value.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class EnumDescriptionAttribute : Attribute
    {
        /// <summary>
        /// Creates the attribute with its display text.
        /// </summary>
        public EnumDescriptionAttribute(string description)
        {
            Description = description;
        }

        /// <summary>
        /// The display text.
        /// </summary>
        public string Description { get; private set; }
    }
}
