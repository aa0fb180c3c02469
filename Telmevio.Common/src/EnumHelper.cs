using System;
using System.Collections.Generic;
using System.Reflection;

namespace Telmevio.Common
{
    /// <summary>
    /// Helpers for enumerations.
    /// </summary>
    public static class EnumHelper
    {
        /// <summary>
        /// Lists the values of an enumeration as Key (the value) and Value (its <see cref="EnumDescriptionAttribute"/>
        /// text, else its name), e.g. as a data source of a combo box.
        /// </summary>
        public static List<KeyValuePair<object, string>> ToList(Type enumType)
        {
            var list = new List<KeyValuePair<object, string>>();
            foreach (var field in enumType.GetFields(BindingFlags.Public | BindingFlags.Static))
            {
                var description = field.GetCustomAttribute<EnumDescriptionAttribute>();
                list.Add(new KeyValuePair<object, string>(field.GetValue(null), description != null ? description.Description : field.Name));
            }
            return list;
        }
    }
}
