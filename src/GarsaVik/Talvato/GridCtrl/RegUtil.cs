/*
 * Opens the help file for the installed language and reports whether that language lays out right
 * to left. Both depend on GetInstalledLanguage, which returns a fixed code.
 */
using System;
using System.Resources;
using System.Runtime.InteropServices;

namespace Talvato.GridCtrl
{
    public abstract class RegUtil
    {
        private const int HH_DISPLAY_TOPIC = 0x00;

        [DllImport("hhctrl.ocx", EntryPoint = "HtmlHelpW", CharSet = CharSet.Unicode)]
        static extern int HtmlHelp(IntPtr hwndCaller, string strHelpFilePath, uint command, uint data);

        /// <summary>
        /// Opens the topic of the help file that lies beside this assembly, talvato.{language}.chm.
        /// </summary>
        public static void ShowHelpFile(IntPtr hWnd, string strTopic)
        {
            // The path is built from the folder of this assembly, so with "en" the file is
            // talvato.en.chm beside it.
            string strHelpFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location),
                                                        String.Format(Macro.RESOURCE_NAME, GetInstalledLanguage()) + ".chm");
            // The "::/" separator picks a topic inside the chm file.
            HtmlHelp(hWnd, strHelpFile + "::/" + strTopic, HH_DISPLAY_TOPIC, 0);
        }

        public static string GetInstalledLanguage()
        {
            return "en";
        }

        public static bool IsLayoutRTL()
        {
            string strLanguage = GetInstalledLanguage();

            // Only the codes "ar" and "iw", compared in lower case, give a right-to-left layout.
            // With the fixed "en" this returns false.
            if (strLanguage.ToLower() == "ar" || strLanguage.ToLower() == "iw")
            {
                return true;
            }

            return false;
        }
    }
}
