using System;

namespace Version
{
    /// <summary>
    /// A <see cref="Version.ODriveVersion"/> class defines the version of Oracle Drive
    /// </summary>
    public class ODriveVersion 
    {

        /// <summary>
        /// A static version string for Version info of Oracle drive  ODWSFramework provide.
        /// </summary>
        public static string ODRIVEVERSIONSTR = @"Oracle Drive 10.2.0.0.34 (build 129)"; 
      
    } //class ends
}
