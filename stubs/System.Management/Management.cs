// Stand-in for WMI's System.Management under Mono (which throws NotImplementedException there).
// Holds only what the programs call: ManagementClass(path).GetInstances(), ManagementObject's
// properties, Put() and InvokeMethod(). Two classes are served:
//   Win32_process  this machine's running processes (from /proc): Caption, ProcessId.
//   Win32_Printer  the printers, kept where Windows keeps them, in the registry (Mono's registry
//                  here): HKLM\SYSTEM\CurrentControlSet\Control\Print\Printers\<name> with Name, Port,
//                  Attributes (0x2 = direct) and PaperSize, and the default printer in HKCU\
//                  Software\Microsoft\Windows NT\CurrentVersion\Windows, value Device
//                  ("name,winspool,port"). Properties: Name, PortName, Default, Direct,
//                  DefaultPaperType; methods SetDefaultPrinter; Put() stores PortName, Direct and
//                  DefaultPaperType.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;

namespace System.Management
{
    public class ManagementBaseObject
    {
        internal readonly Dictionary<string, object> props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object this[string propertyName]
        {
            get { return GetPropertyValue(propertyName); }
            set { props[propertyName] = value; }
        }

        public object GetPropertyValue(string propertyName)
        {
            object v;
            if (!props.TryGetValue(propertyName, out v))
                throw new ManagementException("Not found");
            return v;
        }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal string className;

        /// <summary>
        /// Put returns nothing here, unlike System.Management, where it returns the ManagementPath
        /// of the stored object; only Win32_Printer objects can be stored.
        /// </summary>
        public void Put()
        {
            if (className != "Win32_Printer")
                throw new ManagementException("Not supported");
            RegistryKey key = Printers.Key((string)props["Name"], true);
            if (key == null)
                throw new ManagementException("Not found");
            key.SetValue("Port", Convert.ToString(props["PortName"]));
            int attributes = Convert.ToInt32(key.GetValue("Attributes", 0));
            attributes = Convert.ToBoolean(props["Direct"]) ? attributes | Printers.DIRECT : attributes & ~Printers.DIRECT;
            key.SetValue("Attributes", attributes, RegistryValueKind.DWord);
            if (props["DefaultPaperType"] != null)
                key.SetValue("PaperSize", Convert.ToString(props["DefaultPaperType"]));
            key.Flush();
            key.Close();
        }

        /// <summary>
        /// Only SetDefaultPrinter on Win32_Printer is served, and any other method throws, whereas
        /// the real InvokeMethod reaches every method of the WMI class.
        /// </summary>
        public object InvokeMethod(string methodName, object[] args)
        {
            if (className == "Win32_Printer" && methodName == "SetDefaultPrinter")
            {
                RegistryKey key = Printers.Key((string)props["Name"], false);
                if (key == null)
                    return 1801U; // ERROR_INVALID_PRINTER_NAME
                Printers.SetDefault((string)props["Name"], (string)key.GetValue("Port", ""));
                key.Close();
                return 0U;
            }
            throw new ManagementException("Invalid method");
        }
    }

    public class ManagementClass : ManagementObject
    {
        /// <summary>
        /// The namespace part of the path is dropped, so that only the class name after the last
        /// colon is kept.
        /// </summary>
        public ManagementClass(string path)
        {
            className = path.Substring(path.LastIndexOf(':') + 1);
        }

        public ManagementObjectCollection GetInstances()
        {
            if (string.Equals(className, "Win32_process", StringComparison.OrdinalIgnoreCase))
                return new ManagementObjectCollection(Processes());
            if (string.Equals(className, "Win32_Printer", StringComparison.OrdinalIgnoreCase))
                return new ManagementObjectCollection(Printers.All());
            throw new ManagementException("Invalid class");
        }

        static List<ManagementObject> Processes()
        {
            var list = new List<ManagementObject>();
            foreach (string dir in Directory.GetDirectories("/proc"))
            {
                int pid;
                if (!int.TryParse(Path.GetFileName(dir), out pid))
                    continue;
                string caption;
                try
                {
                    string cmd = File.ReadAllText(Path.Combine(dir, "cmdline"));
                    int nul = cmd.IndexOf('\0');
                    caption = Path.GetFileName(nul >= 0 ? cmd.Substring(0, nul) : cmd);
                    if (caption.Length == 0)
                        caption = File.ReadAllText(Path.Combine(dir, "comm")).Trim();
                }
                catch (IOException) { continue; }
                catch (UnauthorizedAccessException) { continue; }
                // Only Caption and ProcessId are set, so reading any other Win32_Process property
                // throws ManagementException from GetPropertyValue.
                var o = new ManagementObject { className = "Win32_Process" };
                o.props["Caption"] = caption;
                o.props["ProcessId"] = (uint)pid;
                list.Add(o);
            }
            return list;
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        readonly List<ManagementObject> items;

        internal ManagementObjectCollection(List<ManagementObject> items) { this.items = items; }

        public int Count { get { return items.Count; } }

        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }

        /// <summary>
        /// Dispose does nothing, because the objects hold no WMI resources here.
        /// </summary>
        public void Dispose() { }
    }

    public class ManagementException : SystemException
    {
        public ManagementException(string message) : base(message) { }
    }

    static class Printers
    {
        internal const int DIRECT = 0x2;
        const string PRINTERS = @"SYSTEM\CurrentControlSet\Control\Print\Printers";
        const string WINDOWS = @"Software\Microsoft\Windows NT\CurrentVersion\Windows";

        internal static RegistryKey Key(string name, bool writable)
        {
            if (string.IsNullOrEmpty(name))
                return null;
            return Registry.LocalMachine.OpenSubKey(PRINTERS + "\\" + name, writable);
        }

        internal static string DefaultName()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(WINDOWS))
                return (key == null ? "" : (string)key.GetValue("Device", "")).Split(',')[0];
        }

        internal static void SetDefault(string name, string port)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(WINDOWS))
            {
                key.SetValue("Device", name + ",winspool," + port);
                key.Flush();
            }
        }

        internal static List<ManagementObject> All()
        {
            var list = new List<ManagementObject>();
            string[] names;
            using (RegistryKey printers = Registry.LocalMachine.OpenSubKey(PRINTERS))
                names = printers == null ? new string[0] : printers.GetSubKeyNames();
            string def = DefaultName();
            foreach (string keyName in names)
            {
                RegistryKey key = Key(keyName, false);
                var o = new ManagementObject { className = "Win32_Printer" };
                string name = (string)key.GetValue("Name", keyName);
                o.props["Name"] = name;
                o.props["PortName"] = (string)key.GetValue("Port", "");
                o.props["Default"] = string.Equals(name, def, StringComparison.OrdinalIgnoreCase);
                o.props["Direct"] = (Convert.ToInt32(key.GetValue("Attributes", 0)) & DIRECT) != 0;
                o.props["DefaultPaperType"] = key.GetValue("PaperSize");
                key.Close();
                list.Add(o);
            }
            return list;
        }
    }
}
