/*
 * Holds the product version and build label in one public static string.
 */
using System;

namespace Version
{
    public class ODriveVersion
    {
        public static string ODRIVEVERSIONSTR = "Nimbus Vault 10.2.0.0.34 (build 129)";

        public ODriveVersion()
        {
        }
    }
}
