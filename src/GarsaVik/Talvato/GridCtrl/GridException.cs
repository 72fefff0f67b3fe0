using System;

namespace Talvato.GridCtrl
{
    /// <summary>
    /// This class is used in the case of an error in grid control
    /// </summary>
    public class GridException : Exception
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="message">message to display</param>
        public GridException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="message">message to display</param>
        /// <param name="inner">inner exception</param>
        public GridException(string message, Exception inner)
            : base(message, inner)
        {
        }
    }
}
