/*
 * Collects the install steps found in one folder: files grouped by extension, command lines from
 * UC_NET_* text files, and copy, move, delete, shortcut and registry-backup tasks parsed by
 * UC_NET_Portable. Instances are created only through GetTaskList, which scans the folder once in
 * the private constructor and caches the result by path under a static lock. Later calls return
 * the same object until ClearAll drops the cache. Callers count the work with GetStepsCount and
 * call SortTasks to put the file arrays in order.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace UC_NET
{
    public class TaskList
    {
        // lock this to access to static member variables
        private static object lockThis = new object();
        // store TaskList for each instance
        private static Dictionary<string, TaskList> cache_ = new Dictionary<string, TaskList>();

        /// <summary>
        /// The key is the directory text with a backslash prefixed when it starts with neither a
        /// backslash nor a slash, so "XDAUC\1" is stored as "\XDAUC\1". The text is not otherwise
        /// normalised, so one folder written with and without a trailing separator gets two entries
        /// and two scans.
        /// </summary>
        public static TaskList GetTaskList(DirectoryInfo dirXDAUC)
        {
            string absolutePath = dirXDAUC.ToString();
            if (!(absolutePath.StartsWith("\\") || absolutePath.StartsWith("/")))
            {
                // store this item as an absolute path (this machine's start with /) even if it is not
                absolutePath = "\\" + absolutePath;
            }

            TaskList newTaskList = null;
            // check if this path is already stored as a TaskList
            lock (lockThis)
            {
                // The folder scan runs while the lock is held, so two threads asking for the same
                // path never build two lists.
                if (!cache_.TryGetValue(absolutePath, out newTaskList))
                {
                    // create
                    newTaskList = new TaskList(dirXDAUC);
                    cache_[absolutePath] = newTaskList;
                }
            }
            return newTaskList;
        }

        /// <summary>
        /// Delete all stored TaskLists
        /// </summary>
        public static void ClearAll()
        {
            lock (lockThis)
            {
                // Replacing the dictionary leaves any TaskList already handed out intact. Only
                // later GetTaskList calls rescan.
                cache_ = new Dictionary<string, TaskList>();
            }
        }

        /// <summary>
        /// Every list starts empty, so GetStepsCount and SortTasks work even when a category finds
        /// nothing.
        /// </summary>
        public string[] mscrFiles = new string[0];
        public string[] regFiles = new string[0];
        public string[] rguFiles = new string[0];
        public string[] xmlFiles = new string[0];
        public string[] cerFiles = new string[0];
        public string[] cabFiles = new string[0];

        // cab files in folder "Manual"
        public string[] cabFilesManual = new string[0];

        // commands from UC_NET* files in folder "Execute"
        public string[] runFiles = new string[0];
        // commands from UC_NET* files in folder "Run"
        public string[] runWaitFiles = new string[0];

        // shortcut files and target files to create
        public List<CreateShortcutTask> createShortcutsParams = new List<CreateShortcutTask>();
        public List<TaskWith2Params> copyDirectoriesParams = new List<TaskWith2Params>();
        // list of registry keys to backup
        public List<TaskWith2Params> backupRegKeysParams = new List<TaskWith2Params>();
        public List<TaskWith2Params> copyFilesParams = new List<TaskWith2Params>();
        public List<TaskWith2Params> moveFilesParams = new List<TaskWith2Params>();
        public List<DeleteFileTask> deleteFilesParams = new List<DeleteFileTask>();

        public string[] pibFiles = new string[0];

        public bool bRefreshToday = false;

        /// <summary>
        /// Makes SortTasks run its sort once per instance.
        /// </summary>
        private bool bSorted = false;
        private TaskList(DirectoryInfo dirXDAUC)
        {
            InitFromFolderXDAUC(dirXDAUC);
        }

        /// <summary>
        /// Sorts each file array ascending, then reverses pibFiles so they run from the last name
        /// to the first. The task lists keep the order in which they were parsed.
        /// </summary>
        public void SortTasks()
        {
            if (!bSorted)
            {
                Array.Sort(mscrFiles);
                Array.Sort(regFiles);
                Array.Sort(rguFiles);
                Array.Sort(xmlFiles);
                Array.Sort(cerFiles);
                Array.Sort(runFiles);
                Array.Sort(runWaitFiles);
                Array.Sort(cabFiles);
                Array.Sort(cabFilesManual);
                Array.Sort(pibFiles);
                // .pib files should be processed in reverse order
                Array.Reverse(pibFiles);
                bSorted = true;
            }
        }
        public int GetStepsCount()
        {
            // Counts one step per file, command line and task, except that all .pib files together
            // count as one step. Example: 2 .reg files, 1 copy task and 3 .pib files give 2+1+1=4.
            int iRet = mscrFiles.Length + backupRegKeysParams.Count + regFiles.Length + rguFiles.Length + xmlFiles.Length + cerFiles.Length + runFiles.Length + runWaitFiles.Length + cabFiles.Length + cabFilesManual.Length + createShortcutsParams.Count + copyDirectoriesParams.Count + copyFilesParams.Count + moveFilesParams.Count + deleteFilesParams.Count;

            if (pibFiles.Length > 0) iRet++;

            return iRet;
        }

        private void InitFromFolderXDAUC(DirectoryInfo dirXDAUC)
        {
            string absolutePath = dirXDAUC.ToString();
            if (!(absolutePath.StartsWith("\\") || absolutePath.StartsWith("/")))
            {
                // store this item as an absolute path (this machine's start with /) even if it is not
                absolutePath = "\\" + absolutePath;
            }

            // Plain shortcut lines come first, and magic-expanded ones are appended after them.
            createShortcutsParams = UC_NET_Portable.GetCreateShortcutParams(dirXDAUC);
            createShortcutsParams.AddRange(UC_NET_Portable.GetMagicCreateShortcutParams(dirXDAUC));

            backupRegKeysParams = UC_NET_Portable.GetBackupRegParams(dirXDAUC);
            copyFilesParams = UC_NET_Portable.GetCopyParams(dirXDAUC, false);
            moveFilesParams = UC_NET_Portable.GetCopyParams(dirXDAUC, true);
            deleteFilesParams = UC_NET_Portable.GetDeleteFilesParams(dirXDAUC);

            // A non-empty Copy2Root subfolder becomes one folder copy to the device root. An empty
            // or missing one adds nothing.
            string folderCopyToRoot = Util.PathWithBackslash(absolutePath) + "Copy2Root";
            if (Directory.Exists(folderCopyToRoot) && (!Util.IsDirectoryEmpty(folderCopyToRoot)))
            {
                TaskWith2Params newCopyParams = new TaskWith2Params(Properties.Resources.String_Copy_all_files_from);
                newCopyParams.DstPath = "\\";
                newCopyParams.SrcPath = folderCopyToRoot;
                newCopyParams.FixEnvironmentSpecialFolders();
                copyDirectoriesParams.Add(newCopyParams);
            }

            cabFilesManual = Util.GetFiles(absolutePath, "Manual", "*.cab");
            // Execute and Run are subfolders. The names of the files in each are followed by the
            // lines read from the matching UC_NET_Execute or UC_NET_Run command files.
            runFiles = Util.GetFiles(absolutePath, "Execute", "*");
            runFiles = Util.AddArrays(runFiles, UC_NET_Portable.GetParamsFromFiles(dirXDAUC, "*UC_NET_Execute*"));
            runWaitFiles = Util.GetFiles(absolutePath, "Run", "*");
            runWaitFiles = Util.AddArrays(runWaitFiles, UC_NET_Portable.GetParamsFromFiles(dirXDAUC, "*UC_NET_Run*"));

            mscrFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.mscr"));
            regFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.reg"));
            rguFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.rgu"));
            // .cereg files are appended to the .rgu list.
            rguFiles = Util.AddArrays(rguFiles, Util.ConvertArray(dirXDAUC.GetFiles("*.cereg")));
            // The mask *.*xml matches any extension ending in xml, including .xml itself.
            xmlFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.*xml"));
            cerFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.cer"));
            cabFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.cab"));
            pibFiles = Util.ConvertArray(dirXDAUC.GetFiles("*.pib"));
            // A pim.vol file becomes one copy task to \pim.vol in the root. Only the first match
            // is used.
            string[] pimVolFiles = Util.ConvertArray(dirXDAUC.GetFiles("pim.vol"));
            if (pimVolFiles.Length > 0)
            {
                TaskWith2Params pimVolCopyParams = new TaskWith2Params(Properties.Resources.String_Copy_file);
                pimVolCopyParams.DstPath = "\\pim.vol";
                pimVolCopyParams.SrcPath = pimVolFiles[0];
                pimVolCopyParams.FixEnvironmentSpecialFolders();
                copyFilesParams.Add(pimVolCopyParams);
            }


            bRefreshToday = File.Exists(Util.PathWithBackslash(absolutePath) + "UC_NET_RefreshToday.txt");
        }
    }
}
