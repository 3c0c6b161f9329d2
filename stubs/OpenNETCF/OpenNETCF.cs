// Stand-in for OpenNETCF's Smart Device Framework: only the members the programs call. The
// process list is this machine's; window text is read from this process's windows.
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Windows.Forms;

namespace OpenNETCF.ToolHelp
{
    public class ProcessEntry
    {
        public uint ProcessID { get; private set; }
        public string ExeFile { get; private set; }

        /// <summary>
        /// A snapshot of the running processes; one that ends while it is taken is left out.
        /// </summary>
        public static ProcessEntry[] GetProcesses()
        {
            List<ProcessEntry> entries = new List<ProcessEntry>();
            foreach (Process process in Process.GetProcesses())
            {
                try
                {
                    ProcessEntry entry = new ProcessEntry();
                    entry.ExeFile = process.ProcessName;
                    entry.ProcessID = (uint)process.Id;
                    entries.Add(entry);
                }
                catch (InvalidOperationException)
                {
                }
            }
            return entries.ToArray();
        }
    }
}

namespace OpenNETCF.Win32
{
    public static class Win32Window
    {
        /// <summary>
        /// The text of the window behind the handle, when it is one of this process's; else empty.
        /// </summary>
        public static string GetWindowText(IntPtr hWnd)
        {
            Control window = Control.FromHandle(hWnd);
            return window == null ? "" : window.Text;
        }
    }
}
