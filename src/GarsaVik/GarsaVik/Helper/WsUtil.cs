using System;
using GarsaVik.Webservices;

namespace GarsaVik.Helper
{
    /// <summary>
    /// Builds the arrays the service calls take.
    /// </summary>
    public sealed class WsUtil
    {
        /// <summary>
        /// One NamedValue per row of { name, value }.
        /// </summary>
        public static NamedValue[] newNamedValueArray(object[,] nameValues)
        {
            NamedValue[] nv = new NamedValue[nameValues.GetLength(0)];
            for (int i = 0; i < nv.Length; i++)
                nv[i] = new NamedValue((string)nameValues[i, 0], nameValues[i, 1]);
            return nv;
        }

        /// <summary>
        /// The values as the one set of a single-item call (copy, move, delete); null stays null.
        /// </summary>
        public static NamedValueSet[] newNamedValueSetArray(NamedValue[] nv)
        {
            if (nv == null)
                return null;
            NamedValueSet nvs = new NamedValueSet();
            nvs.setNamedValues(nv);
            return new NamedValueSet[] { nvs };
        }
    }
}
