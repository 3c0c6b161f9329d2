/*
 * Turns the UC_NET_* command files of a folder into task objects for TaskList. Each parser selects
 * files by a name mask, sorts them by full path, reads them with Util.ReadTextFile and skips
 * comment lines. Most parsers then split each line at its first '=': the left part is the
 * destination or shortcut path, and the right part is the source or target. Every task goes
 * through FixEnvironmentSpecialFolders, so working paths hold resolved folders while the raw text
 * stays in the *Original properties. Wildcard sources are expanded into one task per match while
 * parsing, not when the task runs.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace UC_NET
{
    class UC_NET_Portable
    {
        // ###############################################################
        /// <summary>
        /// Create params for CreateShortcut() functions WITHOUT magic targets
        /// </summary>
        /// <param name="dirXDAUC"></param>
        /// <returns></returns>
        public static List<CreateShortcutTask> GetCreateShortcutParams(DirectoryInfo dirXDAUC)
        {
            List<CreateShortcutTask> li = new List<CreateShortcutTask>();

            // This mask does not match UC_NET_Magic_CreateShortcuts files, because that name lacks
            // the contiguous text UC_NET_CreateShortcuts.
            string[] shortcutFiles = Util.ConvertArray(dirXDAUC.GetFiles("*UC_NET_CreateShortcuts*"));
            Array.Sort(shortcutFiles);    // Alphabetical order...
            foreach (string item in shortcutFiles)
            {
                string[] paramsArgs = Util.ReadTextFile(item);
                foreach (string line in paramsArgs)
                {
                    if (Util.IsComment(line)) continue;

                    int iEqualPos = line.IndexOf('=');
                    // A line needs an '=' with at least one character after it; the left side may
                    // be empty. Blank lines and lines without '=' are dropped. Example:
                    // "\Windows\Start Menu\App.lnk=\Program Files\App\app.exe" gives that .lnk as
                    // LnkPath and the .exe as TargetPath.
                    if ((iEqualPos != -1) && (iEqualPos < (line.Length - 1)))
                    {
                        string lnkPath = line.Substring(0, iEqualPos);
                        string targetPath = line.Substring(iEqualPos + 1);

                        CreateShortcutTask t = new CreateShortcutTask();
                        t.LnkPath = lnkPath;
                        t.TargetPath = targetPath;
                        t.FixEnvironmentSpecialFolders();
                        li.Add(t);
                    }
                }
            }

            return li;
        }

        // ###############################################################
        /// <summary>
        /// Create params for CreateShortcut() functions WITH magic targets
        /// -> expect files with name *magic*CreateShortcut*
        /// -> expect file content with lines like: [shortcut root]=[target folder to scan for binaries to create shortcuts]
        /// </summary>
        /// <param name="dirXDAUC"></param>
        /// <returns></returns>
        public static List<CreateShortcutTask> GetMagicCreateShortcutParams (DirectoryInfo dirXDAUC)
        {
            List<CreateShortcutTask> li = new List<CreateShortcutTask>();

            string[] shortcutFiles = Util.ConvertArray(dirXDAUC.GetFiles("*UC_NET_Magic_CreateShortcuts*"));
            Array.Sort(shortcutFiles);    // Alphabetical order...
            foreach (string item in shortcutFiles)
            {
                string[] paramsArgs = Util.ReadTextFile(item);
                foreach (string line in paramsArgs)
                {
                    if (Util.IsComment(line)) continue;

                    int iEqualPos = line.IndexOf('=');
                    // The left side is the folder that will hold the shortcuts. The right side is
                    // resolved before the scan, so the search runs on a real path.
                    if ((iEqualPos != -1) && (iEqualPos < (line.Length - 1)))
                    {
                        // First handle params...
                        // This is the root folder:
                        string dstPath = line.Substring(0, iEqualPos);
                        // This is a folder for which all contents (e.g. all executables) should be included into shortcuts:
                        string srcPath = Variables.ReplaceEnvironmentSpecialFolders(line.Substring(iEqualPos + 1));

                        // (and then a folder...)
                        if (!dstPath.EndsWith(Path.DirectorySeparatorChar.ToString()))
                        {
                            // A separator is appended so the .lnk name can be concatenated
                            // directly.
                            dstPath += Path.DirectorySeparatorChar.ToString();
                        }

                        // Find all the exes (can be more than one in each folder!)
                        string[] allExes = Util.FindAllFiles(srcPath, "*.exe", true, false, true);
                        // Every executable at any depth gets a shortcut named after it. Example:
                        // "\Windows\Start Menu\Programs\Games=\Program Files\Games" with \Program
                        // Files\Games\Chess\chess.exe gives LnkPath \Windows\Start
                        // Menu\Programs\Games\chess.lnk. A missing source folder gives no tasks.
                        foreach (string curExe in allExes)
                        {
                            // and now build a task:
                            CreateShortcutTask t = new CreateShortcutTask();
                            t.LnkPath = dstPath + Path.GetFileNameWithoutExtension(curExe) + ".lnk";
                            t.TargetPath = curExe;
                            // TargetPath is already resolved here, so TargetPathOriginal records
                            // the resolved path rather than the line text.
                            t.FixEnvironmentSpecialFolders();
                            li.Add(t);
                        }
                    }
                }
            }

            return li;
        }

        // ###############################################################
        public static List<TaskWith2Params> GetCopyParams(DirectoryInfo dirXDAUC, bool bMove)
        {
            List<TaskWith2Params> li = new List<TaskWith2Params>();

            // One parser serves both copy and move; bMove changes only the file mask and the log
            // texts.
            string baseCmdName = bMove ? "UC_NET_Move" : "UC_NET_Copy";
            string logStringFile = bMove ? UC_NET.Properties.Resources.String_Move_file : UC_NET.Properties.Resources.String_Copy_file;
            string logStringDirectory = bMove ? UC_NET.Properties.Resources.String_Move_folder : UC_NET.Properties.Resources.String_Copy_all_files_from;

            string[] copyFiles = Util.ConvertArray(dirXDAUC.GetFiles("*" + baseCmdName + "*"));
            Array.Sort(copyFiles);    // Alphabetical order...
            foreach (string item in copyFiles)
            {
                string srcFolderParamText = Path.GetFileName(item);
                bool bCopyFiles = false;
                bool bCopyDirectories = false;
                // The command file name sets what a wildcard source may match. A name containing
                // UC_NET_CopyFiles (or UC_NET_MoveFiles) matches files, UC_NET_CopyDirectories
                // matches folders, and a name with neither, such as UC_NET_Copy.txt, matches both.
                // These flags affect only wildcard expansion.
                if (srcFolderParamText.IndexOf(baseCmdName + "Files") != -1)
                {
                    bCopyFiles = true;
                }
                if (srcFolderParamText.IndexOf(baseCmdName + "Directories") != -1)
                {
                    bCopyDirectories = true;
                }
                if ((bCopyFiles == false) && (bCopyDirectories == false))
                {
                    bCopyFiles = true;
                    bCopyDirectories = true;
                }

                string[] paramsArgs = Util.ReadTextFile(item);
                foreach (string line in paramsArgs)
                {
                    if (Util.IsComment(line)) continue;

                    int iEqualPos = line.IndexOf('=');
                    if ((iEqualPos != -1) && (iEqualPos < (line.Length - 1)))
                    {
                        // The right side is the source and the left side the destination, e.g.
                        // "\Storage Card\Backup=\Windows\*.txt".
                        string dir = line.Substring(iEqualPos + 1);
                        bool bIsDir = Directory.Exists(dir);
                        TaskWith2Params t = new TaskWith2Params(bIsDir ? logStringDirectory : logStringFile);
                        t.SrcPath = dir;
                        t.DstPath = line.Substring(0, iEqualPos);
                        t.FixEnvironmentSpecialFolders();

                        // The log text is chosen again after special folders are resolved. This
                        // overwrites the constructor's choice, which was based on the raw text.
                        t.LogString = (Directory.Exists(t.SrcPath) == true) ? (logStringDirectory) : (logStringFile);

                        // Here, handle wildcard masks in source
                        bool bRecursionInfiniteComplete = false;
                        // A wildcard source is expanded now, non-recursively, in its parent
                        // folder. The exception is a destination that is an existing file: then
                        // the single task below keeps the wildcard in SrcPath.
                        if (t.SrcPath.IndexOfAny(new char[] { '*', '?' }) != -1)
                        {
                            if (Directory.Exists(t.DstPath) || !File.Exists(t.DstPath))
                            {
                                // In cases, like "C:\Windows\inf\*.HZ" if (Directory.Exists(t.DstPath) == false), we do not 
                                // generate a folder-based command here, save the work with calling this function, which again 
                                // will generate a folder-based command for the found files here...
                                // But, the "not Files" case, like "C:\Windows\inf\*.hz" with (File.Exists(t.DstPath) == false) 
                                // must also be checked to avoid doing nothing in such things :)
                                bRecursionInfiniteComplete = true;
                                // Each match is copied to the destination folder under its own
                                // name. In the example above, with \Windows\a.txt present, this
                                // gives Src \Windows\a.txt and Dst \Storage Card\Backup\a.txt. No
                                // match gives no task.
                                string path2 = Util.PathWithBackslash(t.DstPath);
                                string fromDir = System.IO.Path.GetDirectoryName(t.SrcPath);
                                string mask = System.IO.Path.GetFileName(t.SrcPath);
                                string[] filesOrDirs = Util.FindAllFiles(fromDir, mask, false, bCopyDirectories, bCopyFiles);
                                foreach (string curDir in filesOrDirs)
                                {
                                    TaskWith2Params t2 = new TaskWith2Params(Directory.Exists(curDir) ? logStringDirectory : logStringFile);
                                    t2.SrcPath = curDir;
                                    t2.DstPath = path2 + Path.GetFileName(curDir);
                                    t2.FixEnvironmentSpecialFolders();
                                    t2.LogString = (Directory.Exists(t2.SrcPath) == true) ? (logStringDirectory) : (logStringFile);
                                    li.Add(t2);
                                }
                            }
                        }  

                        if (bRecursionInfiniteComplete == false)
                        {
                            // Only an existing folder is treated as a folder destination. A
                            // destination that does not exist yet is taken as the full target
                            // path.
                            if (Directory.Exists(t.DstPath))
                            {
                                // Source path is "c:\xyz.abc" and Dest path is "F:\Anywhere\" -> we 
                                // must convert the destination to "F:\Anywhere\xyz.abc"!
                                t.DstPath = Util.PathWithBackslash(t.DstPath) + Path.GetFileName(t.SrcPath);
                            }
                            li.Add(t);
                        }

                    }
                }
            }

            return li;
        }

        // ###############################################################
        public static List<TaskWith2Params> GetBackupRegParams(DirectoryInfo dirXDAUC)
        {
            return Get2ParamsArgs(dirXDAUC, "UC_NET_BackupReg", UC_NET.Properties.Resources.String_Backup_RegKey);
        }

        // ###############################################################
        /// <summary>
        /// Generic command to provide a list of source and destination. Generic helper function.
        /// </summary>
        /// <param name="dirXDAUC"></param>
        /// <param name="baseCmdName">e.g. UC_NET_BackupReg</param>
        /// <param name="logString">e.g. Properties.Resources.String_Backup_RegKey [Defined as 'Copying registry tree to']</param>
        /// <returns></returns>
        public static List<TaskWith2Params> Get2ParamsArgs(DirectoryInfo dirXDAUC, string baseCmdName, string logString)
        {
            List<TaskWith2Params> li = new List<TaskWith2Params>();

            // The mask is wrapped in '*' unless it already starts with one, so UC_NET_BackupReg
            // becomes *UC_NET_BackupReg*.
            if (baseCmdName.IndexOf('*') != 0) 
            {
                baseCmdName = "*" + baseCmdName + "*";
            }
            string[] copyFiles = Util.ConvertArray(dirXDAUC.GetFiles(baseCmdName));
            Array.Sort(copyFiles);    // Alphabetical order...
            foreach (string item in copyFiles)
            {
                string[] paramsArgs = Util.ReadTextFile(item);
                foreach (string line in paramsArgs)
                {
                    if (Util.IsComment(line)) continue;

                    int iEqualPos = line.IndexOf('=');
                    if ((iEqualPos != -1) && (iEqualPos < (line.Length - 1)))
                    {
                        // There is no wildcard expansion or destination-folder handling here; each
                        // line maps straight to one task with the given log text.
                        TaskWith2Params t = new TaskWith2Params(logString);
                        t.SrcPath = line.Substring(iEqualPos + 1);
                        t.DstPath = line.Substring(0, iEqualPos);
                        t.FixEnvironmentSpecialFolders();
                        li.Add(t);
                    }
                }
            }

            return li;
        }

        // ###############################################################
        public static List<DeleteFileTask> GetDeleteFilesParams(DirectoryInfo dirXDAUC)
        {
            List<DeleteFileTask> li = new List<DeleteFileTask>();

            string[] copyFiles = Util.ConvertArray(dirXDAUC.GetFiles("*UC_NET_Delete*"));
            Array.Sort(copyFiles);    // Alphabetical order...
            foreach (string item in copyFiles)
            {
                // DeleteFileTask.fromCmdFile does the parsing, including file or folder scope and
                // wildcard expansion. This method only orders the command files.
                li.AddRange(DeleteFileTask.fromCmdFile(item));
            }

            return li;
        }

        // ###############################################################
        public static string[] GetParamsFromFiles(DirectoryInfo dirXDAUC, string mask)
        {
            List<string> li = new List<string>();

            string[] copyFiles = Util.ConvertArray(dirXDAUC.GetFiles(mask));
            Array.Sort(copyFiles);    // Alphabetical order...
            foreach (string item in copyFiles)
            {
                string[] paramsArgs = Util.ReadTextFile(item);
                foreach (string line in paramsArgs)
                {
                    // Lines are returned whole, without splitting at '='. Blank lines are not
                    // comments, so they are kept as empty entries.
                    if (Util.IsComment(line)) continue;
                    li.Add(line);
                }
            }

            return li.ToArray();
        }
    }
}
