/*
 * An exception that carries a message, an optional inner exception, the name of a referenced
 * variable and an arbitrary details object, and whose ToString adds the variable name to the base
 * text.
 */
using System;

namespace Telmevio.DocuRouter.Common
{
    public class DocRouterException : Exception
    {
        /// <summary>
        /// Null unless one of the variable-taking constructors ran or a caller set it through the
        /// public setter.
        /// </summary>
        public string VariableName { get; set; }
        /// <summary>
        /// Not part of ToString output, so callers must read it directly.
        /// </summary>
        public object ExtendedDetails { get; set; }

        public DocRouterException(string message)
            : base(message)
        {
        }

        public DocRouterException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Constructor for exceptions that have a referenced variable.
        /// </summary>
        public DocRouterException(string message, string variableName, Exception innerException)
            : base(message, innerException)
        {
            this.VariableName = variableName;
        }

        /// <summary>
        /// Constructor for exceptions that specify extended details and have a referenced variable.
        /// </summary>
        public DocRouterException(string message, string variableName, object extendedDetails, Exception innerException)
            : base(message, innerException)
        {
            this.VariableName = variableName;
            this.ExtendedDetails = extendedDetails;
        }

        public override string ToString()
        {
            // A null VariableName concatenates as empty, so the result then just ends with a
            // trailing space.
            return base.ToString() + " " + this.VariableName ;
        }
    }
}
