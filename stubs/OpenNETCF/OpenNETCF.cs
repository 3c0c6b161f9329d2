// Stand-in for OpenNETCF's Smart Device Framework: only the members the programs call. The
// process list is this machine's; window text is read from this process's windows.
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;

namespace OpenNETCF.ToolHelp
{
    public class ProcessEntry
    {
        public uint ProcessID { get; private set; }
        public string ExeFile { get; private set; }

        public static ProcessEntry[] GetProcesses()
        {
            return Process.GetProcesses().Select(p => new ProcessEntry { ProcessID = (uint)p.Id, ExeFile = p.ProcessName }).ToArray();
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
