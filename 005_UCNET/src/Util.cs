/*
 * Static helpers for the installer: walking a base folder and its numbered subfolders and summing
 * their steps through cached TaskList objects, path and file-list utilities, text readers that
 * turn read errors into empty results, comment detection for command files, and a recursive file
 * finder. Device calls into coredll and aygshell broadcast a settings change and reboot.
 * CheckSecurityIsRelaxed reads a security policy registry value and can set it, then offers a soft
 * reset.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Threading;
using BribeRia.SenseSDK;
using System.Windows.Forms;

namespace UC_NET
{
    class Util
    {
        [DllImport("coredll.dll")]
        private static extern int SendMessage(IntPtr hWnd, uint Msg, int wParam, int lParam);
        // Broadcast message to all the top windows in the system (for Today screen Refresh)
        public const int HWND_BROADCAST = 0xffff;
        // declaring WM_WININICHANGE (To refresh the Desktop)
        public const int WM_WININICHANGE = 0x001A;

        [DllImport("aygshell.dll")]
        private static extern bool ExitWindowsEx(uint uFlags, Int32 dwReserved);
        private const uint EWX_REBOOT = 0x00000002;
        private const uint EWX_POWEROFF = 0x00000008;

        public static string AppVersion()
        {
            return (Assembly.GetExecutingAssembly().GetName().Version).ToString();
        }

        /// <summary>
        /// Probes numbered subfolders 1 through 99, then the base folder, and returns false at the
        /// first folder with any steps. Each folder probed gets a cached TaskList as a side effect.
        /// Example: base "XDAUC" becomes "\XDAUC\", so \XDAUC\1 to \XDAUC\99 are probed.
        /// </summary>
        public static bool IsEmptyXDAUC(string basePath)
        {
            basePath = PathWithBackslash(basePath);

            for (int i = 1; i < 100; i++)
            {
                string subFolder = basePath + i.ToString();
                if (Directory.Exists(subFolder))
                {
                    if (TaskList.GetTaskList(new DirectoryInfo(subFolder)).GetStepsCount() > 0)
                    {
                        return false;
                    }
                }
            }
            if (TaskList.GetTaskList(new DirectoryInfo(basePath)).GetStepsCount() > 0)
            {
                return false;
            }
            return true;
        }

        public static int GetStepsCount(List<string> folders)
        {
            int iReturn = 0;

            foreach (string folder in folders)
            {
                iReturn += TaskList.GetTaskList(new DirectoryInfo(folder)).GetStepsCount();
            }

            return iReturn;
        }

        /// <summary>
        /// Returns the existing numbered subfolders 1 through 99 in ascending order, each with a
        /// trailing separator. The base folder is always added last, whether or not it exists.
        /// </summary>
        public static List<string> GetFolderAnd100Subfolders(string basePath)
        {
            List<string> result = new List<string>();

            basePath = PathWithBackslash(basePath);

            for (int i = 1; i < 100; i++)
            {
                string subFolder = basePath + i.ToString();
                if (Directory.Exists(subFolder))
                {
                    result.Add(PathWithBackslash(subFolder));
                }
            }

            result.Add(basePath);
            // so the last folder will be the same Root folder
            return result;
        }

        /// <summary>
        /// Send a message for all top windows to refresh
        /// </summary>
        public static void RefreshToday()
        {
            // Broadcasts WM_WININICHANGE to all top-level windows, then waits one second before
            // returning.
            SendMessage((IntPtr)HWND_BROADCAST, WM_WININICHANGE, 242, 0);
            Thread.Sleep(1000);
        }

        /// <summary>
        /// The folder must exist, since Directory.GetFiles throws otherwise; InitFromFolderXDAUC
        /// checks Directory.Exists first.
        /// </summary>
        static public bool IsDirectoryEmpty(string path)
        {
            string[] files = Directory.GetFiles(path);
            if (files.Length > 0) return false;
            string[] dirs = Directory.GetDirectories(path);
            if (dirs.Length > 0) return false;
            return true;
        }

        /// <summary>
        /// Return an array of file names
        /// </summary>
        /// <param name="basePath">Folder path</param>
        /// <param name="subFolder">Subfolder name (can be empty)</param>
        /// <param name="mask">File mask</param>
        /// <returns>Array of file names</returns>
        public static string[] GetFiles(string basePath, string subFolder, string mask)
        {
            // Example: "\XDAUC\1" and "Manual" give \XDAUC\1\Manual. A missing folder yields an
            // empty array rather than an exception.
            DirectoryInfo d = new DirectoryInfo(Util.PathWithBackslash(basePath) + subFolder);
            FileInfo[] Files = new FileInfo[0];
            if (d.Exists)
                Files = d.GetFiles(mask);
            return ConvertArray(Files);
        }

        /// <summary>
        /// Trims every leading and trailing slash or separator, then wraps what is left in single
        /// separators. Example: "Storage Card/" becomes "\Storage Card\". An empty string, or one
        /// made only of separators, becomes the root "\".
        /// </summary>
        public static string PathWithBackslash(string str)
        {
            char[] charsToTrim = { '/', Path.DirectorySeparatorChar };
            str = str.Trim(charsToTrim);

            if (str.Length == 0)
            {
                str = Path.DirectorySeparatorChar + "";
            }
            else
            {
                str = Path.DirectorySeparatorChar + str + Path.DirectorySeparatorChar;
            }

            return str;
        }

        public static void ShowLog(String logFileName)
        {
            if (logFileName == String.Empty) return;
            if (logFileName == null) return;
            if (logFileName.Length == 0) return;

            try
            {
                // Opens the log through its associated application. Any failure is shown in a
                // message box instead of being thrown.
                System.Diagnostics.Process.Start(logFileName, "");
            }
            catch (Exception e)
            {
                GUI_Util.MessageBox(String.Format(Properties.Resources.String_ERROR_Open_LOG, logFileName, e.Message));
            }
        }

        public static void SoftReset()
        {
            ExitWindowsEx(EWX_REBOOT, 0);
        }

        public static bool CheckSecurityIsRelaxed()
        {
            // Returns true only when this value is the integer 1. Otherwise the user is asked; on
            // Yes the value is written as DWORD 1 and a reboot is offered. Every path after this
            // check returns false, even after the value is written.
            object registryData = RegUtil.Reg_GetValue(Registry.LocalMachine, "Security\\Policies\\Policies", "0000101a");

            if (registryData != null)
            {
                if ((int)registryData == 1)
                {
                    return true;
                }
            }

            DialogResult result = GUI_Util.MessageBoxYesNo(Properties.Resources.String_SecurityIsNotRelaxed);

            if (result == DialogResult.Yes)
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey("Security\\Policies\\Policies", true);
                if (key == null)
                {
                    // Key doesn't exist; create it.
                    key = Registry.LocalMachine.CreateSubKey("Security\\Policies\\Policies");
                }

                key.SetValue("0000101a", 1, RegistryValueKind.DWord); //will create it if it does not exist

                key.Close();

                result = GUI_Util.MessageBoxYesNo(Properties.Resources.String_SecurityResetNow);
                if (result == DialogResult.Yes)
                {
                    SoftReset();
                }
            }

            return false;
        }

        public static bool IsVGA()
        {
            return BribeRia.SenseSDK.DrawingCE.Resolution.ScreenIsVGA;
        }

        // safely concat 2 arrays
        public static string[] AddArrays(string[] arr1, string[] arr2)
        {
            if ((arr1 == null) && (arr2 == null))
            {
                return new string[0];
            }

            if (arr1 == null)
            {
                return arr2;
            }

            if (arr2 == null)
            {
                return arr1;
            }

            string[] result = new string[arr1.Length + arr2.Length];

            int k = 0;
            for (int i = 0; i < arr1.Length; i++, k++)
            {
                result[k] = arr1[i];
            }

            for (int i = 0; i < arr2.Length; i++, k++)
            {
                result[k] = arr2[i];
            }

            return result;
        }

        public static string[] ConvertArray(FileInfo[] files)
        {
            if (files == null)
            {
                return new string[0];
            }

            string[] strResult = new string[files.Length];

            for (int i = 0; i < files.Length; i++)
            {
                strResult[i] = files[i].FullName;
            }

            return strResult;
        }

        public static string[] ReadTextFile(string fileName)
        {
            List<string> lines = new List<string>();

            // Any exception, including a missing file, keeps the lines read so far, so a missing
            // file reads as an empty array.
            try
            {
                using (TextReader reader = new StreamReader(fileName))
                {
                    // read file and add each line as a separate array item
                    string strTmp = string.Empty;
                    while ((strTmp = reader.ReadLine()) != null)
                    {
                        lines.Add(strTmp);
                    }
                }
            }
            catch (Exception)
            {
                // do nothing - treat as empty file
            }

            return lines.ToArray();
        }

        public static string ReadTextFileAsOneString(string fileName)
        {
            string result = "";

            try
            {
                using (TextReader reader = new StreamReader(fileName))
                {
                    string strTmp = string.Empty;
                    while ((strTmp = reader.ReadLine()) != null)
                    {
                        // Every line, the last one included, ends with CRLF in the result.
                        result += strTmp + "\r\n";
                    }
                }
            }
            catch (Exception)
            {
                // do nothing - treat as empty file
            }

            return result;
        }

        public static string GetTempFileName(string fileName, string ext)
        {
            string tmpFile = "";

            // Tries fileName0.ext, then fileName1.ext and so on, and returns the first name that
            // does not exist; the file itself is not created. Example: ("\Temp\reg", "bak") gives
            // \Temp\reg0.bak, or \Temp\reg1.bak if that exists. If all ten million names exist,
            // the result stays empty.
            for (int i = 0; i < 10000000; i++)
            {
                string tmpFileTmp = fileName + i.ToString() + "." + ext;

                if (!File.Exists(tmpFileTmp))
                {
                    tmpFile = tmpFileTmp;
                    break;
                }
            }

            return tmpFile;
        }

        /// <summary>
        /// A line is a comment when, after trimming, it starts with #, ; or //. Blank lines are not
        /// comments.
        /// </summary>
        public static bool IsComment(string str)
        {
            string strTmp = str.Trim();

            if (strTmp.StartsWith("#"))
            {
                return true;
            }
            if (strTmp.StartsWith(";"))
            {
                return true;
            }
            if (strTmp.StartsWith("//"))
            {
                return true;
            }
            return false;
        }

        public static string GetTempFileName(string fileName)
        {
            return GetTempFileName(fileName, "bak");
        }

        public static string GetAppFullPath()
        {
            // The first module of the executing assembly gives the running program's path;
            // GetAppFolder strips the file name from it.
            return Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName;
        }

        public static string GetAppFolder()
        {
            return Path.GetDirectoryName(GetAppFullPath());
        }

        public static string[] FindAllFiles(string strFolder, string strPattern, bool bRecursion, bool bFolders, bool bFiles)
        {
            List<string> result = new List<string>();

            // A missing folder yields an empty array. In each folder, matching files come before
            // matching folders. The search then descends depth-first into every subfolder,
            // matching or not, and applies the pattern to names at each level.
            if (Directory.Exists(strFolder))
            {
                if (bFiles)
                {
                    result.AddRange(Directory.GetFiles(strFolder, strPattern));
                }

                if (bFolders)
                {
                    result.AddRange(Directory.GetDirectories(strFolder, strPattern));
                }

                if (bRecursion)
                {
                    // find all folders (also empty) and find all matching files and folders
                    string[] directories = Directory.GetDirectories(strFolder);
                    foreach (string directoryPath in directories)
                    {
                        result.AddRange(FindAllFiles(directoryPath, strPattern, bRecursion, bFolders, bFiles));
                    }
                }
            }

            return result.ToArray();
        }
    }
}
