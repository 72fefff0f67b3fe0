// Part of the Office, Excel, MSProject and SnapshotViewer stand-ins (the others link this file): the
// port of a printer, found through WMI's Win32_Printer as Windows does.
using System;
using System.Management;

namespace StandIn
{
    internal static class Printer
    {
        // The port of the printer named, or of the default printer when no name is given; null
        // when there is none.
        internal static string Port(string name = null)
        {
            foreach (ManagementObject printer in new ManagementClass("Win32_Printer").GetInstances())
                if (name == null ? Convert.ToBoolean(printer["Default"]) : string.Equals(Convert.ToString(printer["Name"]), name, StringComparison.OrdinalIgnoreCase))
                    return Convert.ToString(printer["PortName"]).Replace('\\', '/');
            return null;
        }
    }
}
