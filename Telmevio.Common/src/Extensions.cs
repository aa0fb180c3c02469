using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Telmevio.Common
{
    /// <summary>
    /// Extension methods for strings and objects.
    /// </summary>
    public static class Extensions
    {
        /// <summary>
        /// Tells whether the string contains the value, ignoring the case.
        /// </summary>
        public static bool ContainsInvariant(this string s, string value)
        {
            return s != null && value != null && CultureInfo.InvariantCulture.CompareInfo.IndexOf(s, value, CompareOptions.IgnoreCase) >= 0;
        }

        /// <summary>
        /// Parses the name of an enumeration value.
        /// </summary>
        public static T ToEnumValue<T>(this string s) where T : struct
        {
            return (T)Enum.Parse(typeof(T), s.Trim(), true);
        }

        /// <summary>
        /// Casts the object to the given type.
        /// </summary>
        public static T As<T>(this object o)
        {
            return (T)o;
        }

        /// <summary>
        /// Keeps only the parts of the string that match the regular expression.
        /// </summary>
        public static string FilterByRegex(this string s, string regex)
        {
            if (s == null || string.IsNullOrEmpty(regex)) return s;
            var result = string.Empty;
            foreach (Match match in Regex.Matches(s, regex))
                result += match.Value;
            return result;
        }

        /// <summary>
        /// Removes all white space from the string.
        /// </summary>
        public static string TrimInline(this string s)
        {
            return s == null ? null : Regex.Replace(s, @"\s+", string.Empty);
        }
    }
}
