/*
 * Acts as the console entry point that finds a settings file, checks the product license and then
 * runs configuration processing. The settings path comes from -settingsPath or, failing that, from
 * DefaultConfiguration.xml in the application data directory; a missing file ends the run before
 * any licensing work. Only after the license check passes does it run either the configuration
 * named by -config or the parameterless ProcessConfiguration overload. The -keepOpen switch
 * decides whether the console waits for a key before exiting.
 */
using System;
using System.IO;
using System.Reflection;
using Telmevio.Common;
using Telmevio.DocuRouter.Common;
using Telmevio.Licensing;
using log4net;

namespace Telmevio.DocuRouter
{
    class Program
    {
        private static readonly ILog _Log = LogManager.GetLogger(MethodBase.GetCurrentMethod()?.DeclaringType);

        private static ConfigurationProcessor _configurationProcessor;

        static void Main(string[] args)
        {
            CommandLineParser parser = new CommandLineParser();
            parser.throwInvalidOptionsException = false; // program should send the user a nice error message.
            parser.AddHelpOption();

            CommandLineParser.Option settingsFileOption = parser.AddStringParameter("-settingsPath", "The path where the settings file is located", false);
            CommandLineParser.Option registerOption = parser.AddBoolSwitch("-register", "Add this parameter to get the software registration/activation dialog.");
            CommandLineParser.Option configurationOption = parser.AddStringParameter("-config", "Add this parameter to process only this configuration", false);
            CommandLineParser.Option keepOpenOption = parser.AddBoolSwitch("-keepOpen", "Add this parameter to keep the console windows open after the application ended.");
                        
            // Environment.GetCommandLineArgs returns the executable path as its first element,
            // followed by the user's arguments.
            parser.Parse(System.Environment.GetCommandLineArgs());

            string configFile;
            // An explicit -settingsPath always takes precedence, and its file must exist or the
            // program exits.
            if (settingsFileOption.isMatched)
            {
                configFile = (string)settingsFileOption.Value;
                if (!File.Exists(configFile))
                {
                    Console.WriteLine("The Settings File provided by the command line does not exists.");
                    KeepOpen(keepOpenOption.isMatched);
                    return;
                }
            }
            else
            {
                configFile = Path.Combine(FileSystem.GetAppDataDirectory(), "DefaultConfiguration.xml");

                if (!File.Exists(configFile))
                {
                    Console.WriteLine("There is no configuration file at {0}", configFile);
                    KeepOpen(keepOpenOption.isMatched);
                    return;
                }
            } 

            // The processor is built before the license check, so an unreadable settings file
            // surfaces before licensing is consulted.
            _configurationProcessor = new ConfigurationProcessor(configFile);

            Console.WriteLine(Utils.GetProductName() + " - Version " + Assembly.GetExecutingAssembly().GetName().Version);
            Console.WriteLine("-----------------------------------------------------------\n");

            License lic = new License(1304);
            // The registration window opens before IsLicensed, so an activation done there counts
            // for the check that follows.
            if (registerOption.isMatched) lic.ShowRegistrationWindow();

            // This exit path waits for a key whether or not -keepOpen was given.
            if (!lic.IsLicensed(null))
            {
                _Log.Error("This product is not licensed. Please request a license code from your partner.");
                Console.ReadKey();
                return;
            }
            
            Console.WriteLine("Licensed to: " + lic.LicensedTo);
            Console.WriteLine("Status:      " + lic.Status);
            Console.WriteLine("-----------------------------------------------------------\n");
            if (configurationOption.isMatched) _configurationProcessor.ProcessConfiguration((string)configurationOption.Value, false);
            else _configurationProcessor.ProcessConfiguration();
            KeepOpen(keepOpenOption.isMatched);

        }

        /// <summary>
        /// Returns at once unless the switch matched; otherwise it prints a prompt and blocks until
        /// a key is pressed.
        /// </summary>
        private static void KeepOpen(bool keepOpen)
        {
            if (!keepOpen) return;

            Console.WriteLine();
            Console.WriteLine("Press any key to exit MailRobot...");
            Console.ReadKey();
        }

    }
}
