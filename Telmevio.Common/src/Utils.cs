using System.Reflection;

namespace Telmevio.Common
{
    /// <summary>
    /// General helpers.
    /// </summary>
    public static class Utils
    {
        /// <summary>
        /// The product name of the running program: its AssemblyProduct, else its assembly name.
        /// </summary>
        public static string GetProductName()
        {
            var assembly = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
            var product = assembly.GetCustomAttribute<AssemblyProductAttribute>();
            return product != null && !string.IsNullOrWhiteSpace(product.Product) ? product.Product : assembly.GetName().Name;
        }
    }
}
