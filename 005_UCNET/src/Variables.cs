/*
 * Supplies named system folders so that text can refer to them by fixed tokens. InitDictionary
 * fills a static dictionary once, under a lock, from Environment.GetFolderPath and from registry
 * strings read through RegUtil. Once values_ is no longer null, later calls return at once.
 * ReplaceEnvironmentSpecialFolders substitutes the folder for each token found in a string, and
 * GetAllVariables lists every token with its folder. Both call InitDictionary first, so no
 * separate setup call is needed.
 */
using System;
using System.Collections.Generic;

namespace UC_NET
{
    class Variables
    {
        private static object lockThis_ = new object();
        /// <summary>
        /// Null means the dictionary has not been built yet; InitDictionary is the only place that
        /// assigns it.
        /// </summary>
        private static Dictionary<string, string> values_ = null;

        public Variables()
        {
        }

        public static void InitDictionary()
        {
            string val;
            lock (lockThis_)
            {
                // Testing for null inside the lock makes concurrent first calls build the
                // dictionary just once.
                if (values_ == null)
                {
                    values_ = new Dictionary<string, string>();

                    val = string.Empty;

                    // Each lookup has its own try block, so a folder the platform cannot supply
                    // only leaves its token out while the others are still read.
                    try
                    {
                        // Values from Environment.GetFolderPath are stored even when empty, unlike
                        // the registry values below, which are kept only when non-empty.
                        val = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData); // \Application Data
                        Variables.values_["Environment.SpecialFolder.ApplicationData"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = Environment.GetFolderPath(Environment.SpecialFolder.Favorites);
                        Variables.values_["Environment.SpecialFolder.Favorites"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = Environment.GetFolderPath(Environment.SpecialFolder.Personal); // this system's Documents\ folder
                        Variables.values_["Environment.SpecialFolder.Personal"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = Environment.GetFolderPath(Environment.SpecialFolder.Programs);
                        Variables.values_["Environment.SpecialFolder.Programs"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = Environment.GetFolderPath(Environment.SpecialFolder.StartMenu);
                        Variables.values_["Environment.SpecialFolder.StartMenu"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = Environment.GetFolderPath(Environment.SpecialFolder.Startup);
                        Variables.values_["Environment.SpecialFolder.Startup"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        // A missing registry key or value comes back from RegUtil as an empty
                        // string, so the token is skipped rather than mapped to nothing.
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\StorageManager\Profiles\SDMemory", "Folder");
                        if (val.Length > 0) Variables.values_["StorageManager.Profiles.SDMemory"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\StorageManager\Profiles\MoviNand", "Folder");
                        if (val.Length > 0) Variables.values_["StorageManager.Profiles.MoviNand"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\StorageManager\Profiles\INAND", "Folder");
                        if (val.Length > 0) Variables.values_["StorageManager.Profiles.INAND"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        // The shell folder tokens follow the registry value names with spaces
                        // removed, so Program Files becomes ShellFolders.ProgramFiles and My
                        // Documents becomes ShellFolders.MyDocuments.
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Windows");
                        if (val.Length > 0) Variables.values_["ShellFolders.Windows"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "StartUp");
                        if (val.Length > 0) Variables.values_["ShellFolders.StartUp"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Recent");
                        if (val.Length > 0) Variables.values_["ShellFolders.Recent"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Programs");
                        if (val.Length > 0) Variables.values_["ShellFolders.Programs"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Program Files");
                        if (val.Length > 0) Variables.values_["ShellFolders.ProgramFiles"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "My Documents");
                        if (val.Length > 0) Variables.values_["ShellFolders.MyDocuments"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Fonts");
                        if (val.Length > 0) Variables.values_["ShellFolders.Fonts"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Favorites");
                        if (val.Length > 0) Variables.values_["ShellFolders.Favorites"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Desktop");
                        if (val.Length > 0) Variables.values_["ShellFolders.Desktop"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }

                    try
                    {
                        val = RegUtil.Reg_GetString(Microsoft.Win32.Registry.LocalMachine, @"System\Explorer\Shell Folders", "Application Data");
                        if (val.Length > 0) Variables.values_["ShellFolders.ApplicationData"] = val;
                    }
                    catch (Exception ex1)
                    {
                    }
                }
            }            
        }

        /// <summary>
        /// Replaces every occurrence of every known token with its folder. If ShellFolders.Fonts
        /// maps to folder F, the argument ShellFolders.Fonts\a.ttf becomes F\a.ttf. Text with no
        /// token comes back unchanged, and a token whose lookup failed stays in the text as
        /// written.
        /// </summary>
        public static string ReplaceEnvironmentSpecialFolders(string arg)
        {
            Variables.InitDictionary();
            foreach (KeyValuePair<string, string> kvp in Variables.values_)
            {
                if (arg.IndexOf(kvp.Key) != -1)
                {
                    arg = arg.Replace(kvp.Key, kvp.Value);
                }
            }

            return arg;
        }

        /// <summary>
        /// Builds one line per entry in the form Key: Value, joined with CRLF and placed under the
        /// line UC_NET system variables:. A separator goes only before the second and later
        /// entries, so there is no trailing line break. An empty dictionary still gives the header
        /// followed by one CRLF.
        /// </summary>
        public static string GetAllVariables()
        {
            string ret = "";

            Variables.InitDictionary();
            foreach (KeyValuePair<string, string> kvp in Variables.values_)
            {
                if (ret.Length > 0) ret += "\r\n";

                ret += kvp.Key;
                ret += ": ";
                ret += kvp.Value;
            }

            return "UC_NET system variables:" + "\r\n" + ret;
        }
    }
}
