/*
 * Tests a command-line parser that NewParser sets up with a help option, a string parameter and a
 * boolean switch. The first test checks that the leading argument is skipped as the program path.
 * The second checks that an unknown option throws, or, with throwing turned off, makes Parse
 * return false and print the errors and option list to standard output.
 */
using System;
using System.IO;
using Telmevio.Common;
using Xunit;

namespace Telmevio.Tests.Common
{
    public class CommandLineParserTests
    {
        /// <summary>
        /// Parse records its matches on the Option objects, so each test builds a fresh parser and
        /// gets those objects back through the out parameters to assert on.
        /// </summary>
        private static CommandLineParser NewParser(out CommandLineParser.Option settings, out CommandLineParser.Option keepOpen)
        {
            var parser = new CommandLineParser();
            parser.AddHelpOption();
            settings = parser.AddStringParameter("-settingsPath", "The path where the settings file is located", false);
            keepOpen = parser.AddBoolSwitch("-keepOpen", "Keep the window open.");
            return parser;
        }

        [Fact]
        public void Parse_SkipsProgramPathAndReadsParametersAndSwitches()
        {
            CommandLineParser.Option settings, keepOpen;
            var parser = NewParser(out settings, out keepOpen);

            Assert.True(parser.Parse(new[] { "/opt/MailRobot.exe", "-keepOpen", "-settingsPath", "/tmp/a.xml" }));

            Assert.True(settings.isMatched);
            Assert.Equal("/tmp/a.xml", (string)settings.Value);
            Assert.True(keepOpen.isMatched);

            // When only one argument is given, it is taken as the program path, so the switch
            // stays unmatched.
            CommandLineParser.Option settings2, keepOpen2;
            var parser2 = NewParser(out settings2, out keepOpen2);
            parser2.Parse(new[] { "-keepOpen" });
            Assert.False(keepOpen2.isMatched);
        }

        [Fact]
        public void Parse_UnknownOptionOrMissingValue_ThrowsOrPrintsHelp()
        {
            CommandLineParser.Option settings, keepOpen;
            var parser = NewParser(out settings, out keepOpen);
            Assert.Throws<ArgumentException>(() => parser.Parse(new[] { "prog", "-unknown" }));

            parser = NewParser(out settings, out keepOpen);
            parser.throwInvalidOptionsException = false;
            var output = new StringWriter();
            var previous = Console.Out;
            // Console output is captured so the help text can be checked. Restoring it in finally
            // means a failing assertion can't leave later tests writing into this writer.
            Console.SetOut(output);
            try
            {
                Assert.False(parser.Parse(new[] { "prog", "-unknown", "-settingsPath" }));
            }
            finally
            {
                Console.SetOut(previous);
            }

            Assert.Contains("Unknown option: -unknown", output.ToString());
            Assert.Contains("-settingsPath needs a value", output.ToString());
            Assert.Contains("-keepOpen", output.ToString());
            Assert.False(settings.isMatched && settings.Value != null);
        }
    }
}
