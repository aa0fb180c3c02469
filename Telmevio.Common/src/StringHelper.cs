using System;
using System.Text;

namespace Telmevio.Common
{
    /// <summary>
    /// Helpers for strings.
    /// </summary>
    public static class StringHelper
    {
        private const string Characters = "abcdefghijklmnopqrstuvwxyz0123456789";
        private static readonly Random _random = new Random();

        /// <summary>
        /// Creates a random string of lower-case letters and digits, e.g. for a folder name.
        /// </summary>
        public static string GetRandomString(int length)
        {
            var builder = new StringBuilder(length);
            lock (_random)
            {
                for (var i = 0; i < length; i++)
                    builder.Append(Characters[_random.Next(Characters.Length)]);
            }
            return builder.ToString();
        }
    }
}
