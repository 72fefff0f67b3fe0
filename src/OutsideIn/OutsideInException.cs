using System;

namespace OutsideIn
{
    /// <summary>
    /// The exception every failure of the library is reported with.
    /// </summary>
    public class OutsideInException : Exception
    {
        public OutsideInException(string message)
            : base(message)
        {}

        public OutsideInException(string message, Exception inner)
            : base(message, inner)
        {}

        public OutsideInException(Exception inner)
            : base(inner.Message, inner)
        {}
    }
}
