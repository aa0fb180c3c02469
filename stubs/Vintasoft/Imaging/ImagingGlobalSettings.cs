// Part of the stand-in for the Vintasoft Imaging SDK (not served): licence registration and debug settings.
// Registration does nothing: the stand-in has no licensing of its own.

namespace Vintasoft.Imaging
{
    /// <summary>
    /// Global settings of the imaging library.
    /// </summary>
    public static class ImagingGlobalSettings
    {
        /// <summary>Name of the licence server; none is configured.</summary>
        public static string ServerName => null;

        /// <summary>Registers the imaging library (does nothing).</summary>
        public static void RegisterImaging(string name, string email, string key) { }

        /// <summary>Registers the PDF reader (does nothing).</summary>
        public static void RegisterPdfReader(string key) { }

        /// <summary>Registers the PDF writer (does nothing).</summary>
        public static void RegisterPdfWriter(string key) { }

        /// <summary>Registers OCR (does nothing).</summary>
        public static void RegisterOcr(string key) { }

        /// <summary>Registers document clean-up (does nothing).</summary>
        public static void RegisterDocCleanup(string key) { }
    }

    /// <summary>
    /// Debugging switch of the imaging library.
    /// </summary>
    public static class ImagingEnvironment
    {
        /// <summary>True after <see cref="EnableDebugging"/>.</summary>
        public static bool IsDebuggingEnabled { get; private set; }

        /// <summary>Turns debugging on.</summary>
        public static void EnableDebugging(string logFile)
        {
            IsDebuggingEnabled = true;
        }

        /// <summary>Turns debugging off.</summary>
        public static void DisableDebugging()
        {
            IsDebuggingEnabled = false;
        }
    }
}
