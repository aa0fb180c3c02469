using System;
using System.Collections.Generic;
using System.Linq;

namespace Telmevio.Common
{
    /// <summary>
    /// Parses command line options that start with '-': string parameters that take the next argument as
    /// their value, and bool switches. The first argument is the program path and is skipped.
    /// </summary>
    public class CommandLineParser
    {
        #region nested types

        /// <summary>
        /// One option of the command line.
        /// </summary>
        public class Option
        {
            public string Name;
            public string Description;
            public bool IsSwitch;
            public bool Required;

            /// <summary>True when the option was given on the command line.</summary>
            public bool isMatched;

            /// <summary>The given value: the string of a parameter, true for a switch.</summary>
            public object Value;
        }

        #endregion

        private readonly List<Option> _options = new List<Option>();
        private Option _helpOption;

        /// <summary>
        /// When true, Parse throws an ArgumentException for an invalid command line; otherwise it prints
        /// the error and the options.
        /// </summary>
        public bool throwInvalidOptionsException = true;

        /// <summary>
        /// Adds the switch -help, which prints the options.
        /// </summary>
        public Option AddHelpOption()
        {
            _helpOption = AddBoolSwitch("-help", "Shows this help.");
            return _helpOption;
        }

        /// <summary>
        /// Adds a parameter whose value is the next argument.
        /// </summary>
        public Option AddStringParameter(string name, string description, bool required)
        {
            var option = new Option { Name = name, Description = description, Required = required };
            _options.Add(option);
            return option;
        }

        /// <summary>
        /// Adds a switch without value.
        /// </summary>
        public Option AddBoolSwitch(string name, string description)
        {
            var option = new Option { Name = name, Description = description, IsSwitch = true };
            _options.Add(option);
            return option;
        }

        /// <summary>
        /// Parses the arguments; the first one is the program path.
        /// </summary>
        /// <returns>False when the command line is invalid.</returns>
        public bool Parse(string[] args)
        {
            var errors = new List<string>();
            for (var i = 1; i < args.Length; i++)
            {
                var option = _options.FirstOrDefault(o => string.Equals(o.Name, args[i], StringComparison.OrdinalIgnoreCase));
                if (option == null)
                {
                    errors.Add("Unknown option: " + args[i]);
                    continue;
                }

                option.isMatched = true;
                if (option.IsSwitch)
                    option.Value = true;
                else if (i + 1 < args.Length)
                    option.Value = args[++i];
                else
                    errors.Add("The option " + option.Name + " needs a value.");
            }

            errors.AddRange(_options.Where(o => o.Required && !o.isMatched).Select(o => "The option " + o.Name + " is required."));

            if (errors.Count > 0 && throwInvalidOptionsException)
                throw new ArgumentException(string.Join(Environment.NewLine, errors));

            foreach (var error in errors)
                Console.WriteLine(error);

            if (errors.Count > 0 || (_helpOption != null && _helpOption.isMatched))
                PrintHelp();

            return errors.Count == 0;
        }

        /// <summary>
        /// Prints the options and their descriptions.
        /// </summary>
        public void PrintHelp()
        {
            Console.WriteLine("Options:");
            foreach (var option in _options)
                Console.WriteLine("  {0,-24}{1}", option.Name + (option.IsSwitch ? string.Empty : " <value>"), option.Description);
        }
    }
}
