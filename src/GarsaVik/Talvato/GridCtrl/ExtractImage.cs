using System;
using System.Runtime.InteropServices;
using System.IO;

namespace Talvato.GridCtrl
{
    /// <summary>
    /// this class is extracting image pointer object from pathname.
    /// <example>
    /// c:\abc  ---> folder image
    /// c:\abc.doc ---> doc icon...
    /// </example>
    /// </summary>
    public class ExtractImage
    {
        /// <summary>
        /// Standard Win32 file attribute values, passed so the shell need not read the disk.
        /// </summary>
        private const int FILE_ATTRIBUTE_NORMAL = 0x80;
        private const int FILE_ATTRIBUTE_DIRECTORY = 0x10;

        /// <summary>
        /// image loading type. image is loaded as file image or folder image.
        /// </summary>
        public enum FileType
        {
            TYPE_FOLDER = 0,
            TYPE_FILE = 1
        }

        /// <summary>
        /// Sequential layout mirrors the shell's SHFILEINFO, and its marshalled size is passed as
        /// cbSizeFileInfo. 260 and 80 are character counts, with 260 being MAX_PATH.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SHFILEINFO
        {
            //Use for returning the handle of icon image
            public IntPtr hIcon;

            /// <summary>
            /// index of icon image
            /// </summary>
            public IntPtr iIcon;

            /// <summary>
            /// attributes of icon object. if icon object is directory then this value is 16.
            /// </summary>
            public uint dwAttributes;

            /// <summary>
            /// Display name of icon
            /// <example>
            /// C:\Windows
            /// </example>
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;

            /// <summary>
            /// type name of icon
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        };

        [Flags]
        private enum SHGetFileInfoConstants
        {
            SHGFI_ICON = 0x100,
            SHGFI_DISPLAYNAME = 0x200,
            SHGFI_TYPENAME = 0x400,
            SHGFI_ATTRIBUTES = 0x800,
            SHGFI_ICONLOCATION = 0x1000,
            SHGFI_EXETYPE = 0x2000,
            SHGFI_SYSICONINDEX = 0x4000,
            SHGFI_LINKOVERLAY = 0x8000,
            SHGFI_SELECTED = 0x10000,
            SHGFI_ATTR_SPECIFIED = 0x20000,
            SHGFI_LARGEICON = 0x0,
            SHGFI_SMALLICON = 0x1,
            SHGFI_OPENICON = 0x2,
            SHGFI_SHELLICONSIZE = 0x4,
            SHGFI_PIDL = 0x8,
            SHGFI_USEFILEATTRIBUTES = 0x10,
            SHGFI_ADDOVERLAYS = 0x20,
            SHGFI_OVERLAYINDEX = 0x40
        }

        [DllImport("shell32.dll", SetLastError = true)]
        static extern IntPtr SHGetFileInfo(
            string pszPath, uint dwFileAttributes,
            ref SHFILEINFO psfi, uint cbSizeFileInfo, uint uFlags
          );

        [DllImport("user32.dll", SetLastError = true)]
        static extern int DestroyIcon(IntPtr hIcon);

        /// <summary>
        /// this function returns image pointer specified by pathname.
        /// <example>
        /// only pathname(c:\abc.doc)      --> return only Document icon
        /// only directory(c:\windows)  --> return only Folder icon
        /// </example>
        /// </summary>
        /// <param name="strFilePath">full image path</param>
        /// <param name="oType">separate directory and a image of file name</param>
        /// <returns>icon handle </returns>
        public static IntPtr GetImage(string strFilePath, FileType oType)
        {
            // Appending to an empty string turns a null path into an empty one, so
            // Path.GetExtension never receives null.
            string strFile = "";
            strFile += strFilePath;

            IntPtr hImage = new IntPtr(0);

            // Small icon. With SHGFI_USEFILEATTRIBUTES the shell uses only the name and the
            // attribute passed in and never touches the disk, so a bare extension or a path that
            // does not exist still gets its type's icon.
            SHGetFileInfoConstants attribute = SHGetFileInfoConstants.SHGFI_ICON;
            attribute |= SHGetFileInfoConstants.SHGFI_SMALLICON;
            attribute |= SHGetFileInfoConstants.SHGFI_USEFILEATTRIBUTES;

            if (oType == FileType.TYPE_FILE)
            {
                SHFILEINFO shfi = new SHFILEINFO();
                // Only the extension is passed, so every file of one type gets the same icon.
                hImage = SHGetFileInfo(Path.GetExtension(strFile),
                             (uint)FILE_ATTRIBUTE_NORMAL,
                             ref shfi,
                             (uint)Marshal.SizeOf(shfi),
                             (uint)attribute);

                // The icon handle comes back in the structure, not in the return value. It is zero
                // on failure, and a non-zero handle belongs to the caller, who must free it with
                // DestroyImage.
                hImage = shfi.hIcon;
                int nError = Marshal.GetLastWin32Error();
            }
            else if (oType == FileType.TYPE_FOLDER)
            {
                SHFILEINFO shfi = new SHFILEINFO();
                // strFilePath is not used here. With the directory attribute, every folder gets
                // the same generic folder icon.
                hImage = SHGetFileInfo(System.Environment.CurrentDirectory,
                             (uint)FILE_ATTRIBUTE_DIRECTORY,
                             ref shfi,
                             (uint)Marshal.SizeOf(shfi),
                             (uint)attribute);

                hImage = shfi.hIcon;
                int nError = Marshal.GetLastWin32Error();
            }

            // Zero when oType matches neither enum value.
            return hImage;
        }

        /// <summary>
        /// Destroy image pointer object
        /// </summary>
        /// <param name="hImage">image pointer</param>
        public static void DestroyImage(System.IntPtr hImage)
        {
            DestroyIcon(hImage);
        }
    }
}
