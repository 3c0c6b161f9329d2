/*
 * Task types produced by the command-file parsers: shortcut creation, two-path operations such as
 * copy, move and registry backup, and deletion, all derived from the empty UC_NET_Task base. Each
 * type keeps its paths twice. FixEnvironmentSpecialFolders saves the current text into the
 * *Original property the first time, then replaces special-folder names in the working path.
 * DeleteFileTask can also build itself from a command file, expanding wildcards into one task per
 * match.
 */
using System;

namespace UC_NET
{
	public class UC_NET_Task
	{
		public  UC_NET_Task()
		{
		}
	}

	public class CreateShortcutTask : UC_NET_Task
	{
		public CreateShortcutTask()
		{
			Created = false;
		}
		public string LnkPath { get; set; }
		public string TargetPath { get; set; }
		public bool Created { get; set; }
		public string LnkPathOriginal { get; set; }
		public string TargetPathOriginal { get; set; }

		// for debug only
		public override string ToString()
		{
            return "\r\n" + LnkPath + "\r\n" + Properties.Resources.String_Target_is + "\r\n" + TargetPath;
		}

		public void FixEnvironmentSpecialFolders()
		{
            // The original is captured only while it is null or empty. A second call therefore
            // keeps the first text, while the working path goes through the replacement again.
            if ((LnkPathOriginal == null) || (LnkPathOriginal.Length == 0))
			{
				LnkPathOriginal = LnkPath;
			}

            if ((TargetPathOriginal == null) || (TargetPathOriginal.Length == 0))
            {
                TargetPathOriginal = TargetPath;
            }


            LnkPath = Variables.ReplaceEnvironmentSpecialFolders(LnkPath);
            TargetPath = Variables.ReplaceEnvironmentSpecialFolders(TargetPath);
		}
	}
    
	public class TaskWith2Params : UC_NET_Task
	{
		public TaskWith2Params(string logString)
		{
			LogString = logString;
		}

		public string LogString { get; set; }
        public string SrcPath { get; set; }
        public string DstPath { get; set; }

        public string SrcPathOriginal { get; set; }
        public string DstPathOriginal { get; set; }


		// for debug only
		public override string ToString()
		{
			return LogString + "\r\n" + SrcPath + "\r\n>>>\r\n" + DstPath;
		}

		public void FixEnvironmentSpecialFolders()
		{
            if ((SrcPathOriginal == null) || (SrcPathOriginal.Length == 0))
            {
                SrcPathOriginal = SrcPath;
            }

            if ((DstPathOriginal == null) || (DstPathOriginal.Length == 0))
            {
                DstPathOriginal = DstPath;
            }

			SrcPath = Variables.ReplaceEnvironmentSpecialFolders(SrcPath);
			DstPath = Variables.ReplaceEnvironmentSpecialFolders(DstPath);
		}
	}

	public class DeleteFileTask : UC_NET_Task
	{
		public string SrcPath { get; set; }
		public string SrcPathOriginal { get; set; }
		public string LogString { get; set; }

		// for debug only
		public override string ToString()
		{
			return LogString + "\r\n" + SrcPath;
		}

		public void FixEnvironmentSpecialFolders()
		{
            if ((SrcPathOriginal == null) || (SrcPathOriginal.Length == 0))
            {
                SrcPathOriginal = SrcPath;
            }

			SrcPath = Variables.ReplaceEnvironmentSpecialFolders(SrcPath);
			// The log text follows the resolved path: an existing folder is logged as a folder
			// deletion, and anything else, including a missing path, as a file deletion.
			LogString = System.IO.Directory.Exists(SrcPath) ? Properties.Resources.String_Delete_Folder : Properties.Resources.String_Delete_File;
		}

		static public System.Collections.Generic.List<DeleteFileTask> fromCmdFile(string strCmdFile)
		{
			string[]  lines = Util.ReadTextFile(strCmdFile);
			// An empty or unreadable command file gives an empty list.
			if (lines.Length > 0)
			{
				string strShortFileName = System.IO.Path.GetFileName(strCmdFile);

				bool bCheckForFiles = false;
				bool bCheckForFolders = false;

				// As in GetCopyParams, UC_NET_DeleteFiles in the name limits wildcard matches to
				// files, UC_NET_DeleteDirectories limits them to folders, and a name with neither
				// allows both.
				if (strShortFileName.IndexOf("UC_NET_DeleteFiles") != -1)
				{
					bCheckForFiles = true;
				}

				if (strShortFileName.IndexOf("UC_NET_DeleteDirectories") != -1)
				{
					bCheckForFolders = true;
				}

				if ((bCheckForFiles == false) && (bCheckForFolders == false))
				{
					bCheckForFiles = true;
					bCheckForFolders = true;
				}

				return DeleteFileTask.fromArray(lines, bCheckForFiles, bCheckForFolders);
			}
			return new System.Collections.Generic.List<DeleteFileTask>();

		}

		static public System.Collections.Generic.List<DeleteFileTask> fromArray(string[] strArray, bool bFiles, bool bFolders)
		{
			System.Collections.Generic.List<DeleteFileTask> result = new System.Collections.Generic.List<DeleteFileTask>();

			foreach (string str in strArray)
			{
				if (!Util.IsComment(str))
				{
					DeleteFileTask newItem = new DeleteFileTask();
					newItem.SrcPath = str;
					newItem.FixEnvironmentSpecialFolders();
					// The wildcard test runs on the resolved path. A path without * or ? becomes
					// one task even if it does not exist. A masked path is expanded
					// non-recursively in its parent folder: \Temp\*.log gives one task per
					// matching entry in \Temp, or none if nothing matches.
					if (newItem.SrcPath.IndexOfAny(new char[] { '*', '?' }) == -1)
					{
						// no * or ? symbol
						result.Add(newItem);
					}
					else
					{
						// has mask - look through all matching files
						string path = System.IO.Path.GetDirectoryName(newItem.SrcPath);
						string mask = System.IO.Path.GetFileName(newItem.SrcPath);

						string[] matchingFiles = Util.FindAllFiles(path, mask, false, bFolders, bFiles);
						foreach (string matchingFileOrFolder in matchingFiles)
						{
							DeleteFileTask newItem2 = new DeleteFileTask();
							newItem2.SrcPath = matchingFileOrFolder;
							// Each expanded task records the matched, already resolved path as its
							// original.
							newItem2.FixEnvironmentSpecialFolders();
							result.Add(newItem2);
						}
					}
				}
			}

			return result;
		}
	}
}
