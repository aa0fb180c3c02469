using System;

namespace Telmevio.Common
{
    /// <summary>
    /// Event arguments that carry one value of any type.
    /// </summary>
    /// <typeparam name="T">Type of the carried value.</typeparam>
    public class EventArgs<T> : EventArgs
    {
        /// <summary>
        /// Creates the arguments for the given value.
        /// </summary>
        public EventArgs(T value)
        {
            Value = value;
        }

        /// <summary>
        /// The carried value.
        /// </summary>
        public T Value { get; private set; }
    }
}
