/*
 * Reads task lists from value entries under the Software\XDA keys of HKEY_LOCAL_MACHINE and turns
 * each entry into a task object. Each reader returns an empty list when its key is missing or
 * opening it fails. A value that cannot be turned into a task is skipped without stopping the
 * rest. For shortcuts and copies, the value name and the value data give the two paths, and
 * FixEnvironmentSpecialFolders is called on each task before it is added. Delete tasks are built
 * from value names alone.
 */
using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace UC_NET
{
    class XDA_UC_Registry
    {
        // ###############################################################
        public static List<CreateShortcutTask> GetCreateShortcutParams()
        {
            List<CreateShortcutTask> li = new List<CreateShortcutTask>();

            try
            {
                // Each value name is the shortcut's link path, and its data is the target path.
                RegistryKey regShortcuts = Registry.LocalMachine.OpenSubKey(@"Software\XDA\AutoShortCut");
                if (regShortcuts != null)
                {
                    foreach (string value in regShortcuts.GetValueNames())
                    {
                        try
                        {
                            CreateShortcutTask t = new CreateShortcutTask();
                            t.LnkPath = value;
                            // A value whose data is null throws here on ToString, and the inner
                            // catch skips just that entry.
                            t.TargetPath = regShortcuts.GetValue(value).ToString();
                            t.FixEnvironmentSpecialFolders();
                            li.Add(t);
                        }
                        catch (Exception)
                        {
                        }

                    }
                    regShortcuts.Close();
                }
            }
            catch (Exception)
            {
            }
            return li; 

        }

        // ###############################################################
        public static List<TaskWith2Params> GetCopyDirectoriesParams()
        {
            List<TaskWith2Params> li = new List<TaskWith2Params>();

            try
            {
                RegistryKey regDirCopy = Registry.LocalMachine.OpenSubKey(@"Software\XDA\DirCopy");
                if (regDirCopy != null)
                {
                    foreach (string value in regDirCopy.GetValueNames())
                    {
                        try
                        {
                            // Unlike shortcuts, the value name here is the destination and the
                            // data is the source.
                            TaskWith2Params t = new TaskWith2Params(Properties.Resources.String_Copy_all_files_from);
                            t.SrcPath = regDirCopy.GetValue(value).ToString();
                            t.DstPath = value;
                            t.FixEnvironmentSpecialFolders();
                            li.Add(t);
                        }
                        catch (Exception)
                        {
                        }

                    }
                    regDirCopy.Close();
                }
            }
            catch (Exception)
            {
            }

            return li;
        }

        // ###############################################################
        public static List<TaskWith2Params> GetCopyFilesParams()
        {
            List<TaskWith2Params> li = new List<TaskWith2Params>();

            try
            {
                RegistryKey regFileCopy = Registry.LocalMachine.OpenSubKey(@"Software\XDA\FileCopy");
                if (regFileCopy != null)
                {
                    foreach (string value in regFileCopy.GetValueNames())
                    {
                        try
                        {
                            // Same layout as the directory copy key, with name as destination and
                            // data as source; only the description text passed to the task
                            // differs.
                            TaskWith2Params t = new TaskWith2Params(Properties.Resources.String_Copy_file);
                            t.SrcPath = regFileCopy.GetValue(value).ToString();
                            t.DstPath = value;
                            t.FixEnvironmentSpecialFolders();
                            li.Add(t);
                        }
                        catch (Exception)
                        {
                        }

                    }
                    regFileCopy.Close();
                }
            }
            catch (Exception)
            {
            }

            return li;
        }

        // ###############################################################
        public static List<DeleteFileTask> GetDeleteFilesParams()
        {
            List<DeleteFileTask> li = new List<DeleteFileTask>();

            try
            {
                RegistryKey regDelete = Registry.LocalMachine.OpenSubKey(@"Software\XDA\Delete");
                if (regDelete != null)
                {
                    // Only the value names are used under these keys; any value data is ignored.
                    li.AddRange(DeleteFileTask.fromArray(regDelete.GetValueNames(), true, true));
                    regDelete.Close();
                }

                // Entries from both keys go into one list with the same arguments to fromArray, so
                // nothing in this method separates tasks from the two keys.
                RegistryKey regDeleteNextBoot = Registry.LocalMachine.OpenSubKey(@"Software\XDA\DeleteNextBoot");
                if (regDeleteNextBoot != null)
                {
                    li.AddRange(DeleteFileTask.fromArray(regDeleteNextBoot.GetValueNames(), true, true));
                    regDeleteNextBoot.Close();
                }
            }
            catch (Exception)
            {
            }
            return li;
        }

    }
}
