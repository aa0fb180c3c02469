using System;
using System.IO;
using System.Windows.Forms;
using Telmevio.Common;

namespace DocuRouter.Administration
{
    /// <summary>
    /// Starts the administration tool on the settings file that the console program reads by default.
    /// </summary>
    public static class Program
    {
        /// <summary>
        /// The main entry point of the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(CreateMainForm());
        }

        /// <summary>
        /// The main form on DefaultConfiguration.xml in the application data directory.
        /// </summary>
        public static MainForm CreateMainForm()
        {
            return new MainForm(Path.Combine(FileSystem.GetAppDataDirectory(), "DefaultConfiguration.xml"));
        }
    }
}
