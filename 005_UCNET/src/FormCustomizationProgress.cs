/*
 * Runs a device customization pass on a worker thread and shows its progress, the current action,
 * and error and warning counts in a list form. CustomizeThread gathers the root folder or the
 * chosen group folders with their subfolders. For each folder it asks TaskList for its tasks and
 * runs them in a fixed order: scripts, programs, XML, certificates, CABs, registry work, file
 * copy, move and delete, shortcuts, and a backup restore. It then saves the log and offers a soft
 * reset. Each step writes a log message stamped with the current folder and with the operation
 * label on top of a stack kept by SetCurrentOperation and RestoreOperation, and all UI changes go
 * through Invoke. StepProgressBar moves the bar and also blocks the worker while it is paused.
 * Files that cannot be deleted are renamed and listed in the registry for deletion at next boot,
 * and a startup link reruns the program to do it.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Threading;
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Security;


using Microsoft.Win32;
using Microsoft.WindowsMobile.Configuration;


using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;


namespace UC_NET
{
	/// <summary>
	/// Summary description for FormCustomizationProgress.
	/// </summary>
	public class FormCustomizationProgress : System.Windows.Forms.Form
	{
		/// <summary>
		/// Writes a link file at the first path pointing to the second; Feature_CreateShortcuts
		/// treats a nonzero return as success and zero as failure.
		/// </summary>
		[DllImport("coredll.dll")]
		private static extern int SHCreateShortcut(StringBuilder szShortcut, StringBuilder szTarget);		

		#region PIM.VOL vars

		/// <summary>
		/// Flags for CreateToolhelp32Snapshot in GetProcesses: take the process list and leave out
		/// heap lists.
		/// </summary>
		const uint TH32CS_SNAPPROCESS = 0x00000002;
		const uint TH32CS_SNAPNOHEAPS = 0x40000000;
		/// <summary>
		/// Value the snapshot and OpenProcess results are compared against to detect failure.
		/// </summary>
		readonly IntPtr INVALID_HANDLE_VALUE = new IntPtr(-1);
		
		/// <summary>
		/// Native process entry filled by Process32First and Process32Next; field order and sizes
		/// must match the platform layout, and dwSize must be set before the first call.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		struct PROCESSENTRY32
		{
			public uint	dwSize;
			public uint	cntUsage;
			public uint	th32ProcessID;
			public uint	th32DefaultHeapID;
			public uint	th32ModuleID;
			public uint	cntThreads;
			public uint	th32ParentProcessID;
			public Int32	pcPriClassBase;
			public uint	dwFlags;
	
			/// <summary>
			/// Executable name as an inline 260-character buffer; ProcessExistsByName and
			/// KillProcessByName compare this field case-insensitively.
			/// </summary>
			[MarshalAs (UnmanagedType.ByValTStr, SizeConst=260)]
			public string szExeFile;
			public uint	th32MemoryBase;
			public uint	th32AccessKey;
		}	
		
		/// <summary>
		/// IsFileInROM tests one bit of the mask this returns.
		/// </summary>
		[DllImport("coredll.dll",SetLastError=true)]
		static extern uint GetFileAttributes(string lpFileName);

		const int FILE_ATTRIBUTE_INROM = 0x00000040;  // file is in ROM

		[DllImport("toolhelp.dll")]
		static extern IntPtr CreateToolhelp32Snapshot([In]UInt32 dwFlags, [In]IntPtr th32ProcessID);

		/// <summary>
		/// GetProcesses passes a literal 0, which converts to uint but not to IntPtr, so its call
		/// binds to this overload.
		/// </summary>
		[DllImport("toolhelp.dll")]
		static extern IntPtr CreateToolhelp32Snapshot(uint dwFlags, uint th32ProcessID);
		
		[DllImport("toolhelp.dll")]
		static extern bool CloseToolhelp32Snapshot(IntPtr hSnapshot);
		
		[DllImport("toolhelp.dll")]
		static extern bool Process32First(IntPtr hSnapshot, ref PROCESSENTRY32 lppe);

		[DllImport("toolhelp.dll")]
		static extern bool Process32Next(IntPtr hSnapshot, ref PROCESSENTRY32 lppe);

		[DllImport("coredll.dll", SetLastError = true)]
		static extern int GetModuleFileName(uint hModule, StringBuilder lpFilename, int nSize);
		/* Parameters
			hModule
			Handle to the module. This function gets the version information of this module.
			If this parameter is NULL or omitted, the function gets information about the application file.
			lpFilename
			Pointer of an address where the filename of the module is stored.
			nSize
			Size, in bytes, of the lpFilename buffer
		*/

		private class ProcessItem
		{
			/// <summary>
			/// One entry of the list GetProcesses builds: ProcessId is what KillProcess opens,
			/// ExeFilename is what the name lookups match, and ExePath is what ToString shows.
			/// </summary>
			public uint ProcessId { get; set; }
			public string ExePath { get; set; }
			public string ExeFilename { get; set; }
			public string SlotNumber {get;set;}
			public override string ToString()
			{
				return ExePath;
			}
		}

		/// <summary>
		/// OpenProcess, TerminateProcess and CloseHandle are used together in KillProcess.
		/// </summary>
		[DllImport("coredll.Dll")]
		static extern IntPtr OpenProcess(Int32 fdwAccess, bool fInherit, UInt32 IDProcess);
		
		[DllImport("coredll.Dll")]
		static extern bool TerminateProcess(IntPtr hProcess, UInt32 uExitCode);
		
		[DllImport("coredll.dll")]
		static extern bool CloseHandle(IntPtr handle);

		#endregion

		#region Members

		/// <summary>
		/// Running counts that GUI_ShowError and GUI_ShowWarning raise on the worker thread; the
		/// errors and warnings items show them in their headers.
		/// </summary>
		private int errors_ = 0;
		private int warnings_ = 0;

		///
		/// List of Directories to be customized 
		///
		private List<string> selectedGroups_ = null;
	
		///
		/// true if Customization is Completed OK
		///
		private bool completed_ = false;

		///
		/// Thread that customize all XDA_UC dirs
		///
		Thread oThread = null;

		/// <summary>
		/// Shortcut tasks already handled in this run, keyed by the task's string after its paths
		/// are expanded; a repeat whose link exists and was created earlier is skipped.
		/// </summary>
		Dictionary <string, CreateShortcutTask> createShortcutTasks = new Dictionary<string,CreateShortcutTask>();
		/// <summary>
		/// Directory copies already done in this run, keyed the same way; CopyDirectoriesInternal
		/// skips a repeat whose destination folder still exists.
		/// </summary>
		Dictionary <string, TaskWith2Params> copyDirectoryTasks = new Dictionary<string, TaskWith2Params>();

		///
		/// Sorted list of previous Action string
		///
		private List <string> prevOperations_ = new List <string>();

		///
		/// Log that register all operations 
		///
		private UC_NET_Log log_ = new UC_NET_Log();

		/// <summary>
		/// Path of the saved log, set by StopLogAndSaveIt only when saving succeeds, and opened by
		/// the Show Log menu item.
		/// </summary>
		public string logFileName_ = "";
		/// <summary>
		/// Full paths of the two helper programs, empty while not found; InitHelperApps fills each
		/// one only once, so the first folder that has it wins.
		/// </summary>
		private string appPPCPimBackup_ = "";
		private string appFDCTaskManager_ = "";

		/// <summary>
		/// Folder being processed now; Log_NewAction stamps it on every message, and InitHelperApps
		/// and ProcessXDAUC change it.
		/// </summary>
		string basePath_ = "";
		/// <summary>
		/// Root folder given to the constructor; the worker is created only if it exists, and the
		/// log file is saved into it.
		/// </summary>
		string basePathXDAUC_ = "";
		/// <summary>
		/// Label shown above the action text and stamped on log messages; SetCurrentOperation
		/// pushes the old value onto prevOperations_ and RestoreOperation pops it back.
		/// </summary>
		string currentOperation_ = "";
		/// <summary>
		/// When false, the worker also runs the copy, delete and shortcut lists read through
		/// XDA_UC_Registry after all folders are done.
		/// </summary>
		bool portableMode_ = true;

		/// <summary>
		/// Steps counted before processing and steps done so far; StepProgressBar turns the pair
		/// into a percentage.
		/// </summary>
		int progressBarSteps_ = 0;
		int progressBarCurrentStep_ = 0;

		/// now it's true, if pim.vol replaced at the step Files2Move
		bool bPimVolCopied_ = false;
		/// now it's true, if pib backup completed
		bool bPimBackupUsed_ = false;
		/// <summary>
		/// Suppresses the soft-reset question at the end of the run.
		/// </summary>
		bool bDisableFinalMessage_ = false;

		/// <summary>
		/// Starts signaled; Pause resets it and StepProgressBar waits on it, so the worker halts at
		/// its next step until Resume sets it again.
		/// </summary>
		private ManualResetEvent customizeThreadEnabled_ = new ManualResetEvent(true);

		PowerOn powerOn_ = null;

		/// <summary>
		/// True while the errors or warnings item is expanded, which turns the left soft key into
		/// Back.
		/// </summary>
		bool bChildShown_ = false;
		/// <summary>
		/// In this mode the startup link made by Schedule_ChefCustomizationNextBoot is removed at
		/// start, and closing the form exits the application.
		/// </summary>
		bool bChefCustomizationMode_ = false;

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.MainMenu mainMenu1;
		private BribeRia.SenseSDK.SenseHeaderControl senseHeaderCtrl;
		private BribeRia.SenseSDK.SenseListControl senseListCtrl;
		private System.Windows.Forms.MenuItem mnuCancel;
		private System.Windows.Forms.MenuItem mnuPause;
		private System.Windows.Forms.MenuItem mnuAbort;
		private System.Windows.Forms.MenuItem menuItem_ShowLog;
		private BribeRia.SenseSDK.SensePanelMoreItem itmErrors;
		private BribeRia.SenseSDK.SensePanelMoreItem itmWarnings;
		private BribeRia.SenseSDK.SensePanelTextboxItem textAction;
		private BribeRia.SenseSDK.SensePanelTextboxItem textErrors;
		private BribeRia.SenseSDK.SensePanelTextboxItem textWarnings;
		private BribeRia.SenseSDK.SensePanelTrackbarItem itmProgressBar;

		#endregion

		#region Constructors
		/// <summary>
		/// The fields must be set before Init, because Init reads the mode and the root folder.
		/// </summary>
		public FormCustomizationProgress(bool bChef, string basePath, List <string> groups, bool portable, bool disableFinal)
		{
			bChefCustomizationMode_ = bChef;
			basePathXDAUC_ = basePath;
			selectedGroups_ = groups;
			portableMode_ = portable;
			bDisableFinalMessage_ = disableFinal;

			Init();
		}

		/// <summary>
		/// Used by CreateShortcut: the root stays empty, so no worker thread is made.
		/// </summary>
		public FormCustomizationProgress()
		{
			Init();
		}

		private void Init()
		{
			InitializeComponent();
			// The worker's Invoke calls need the window, which the device makes with the form;
			// here it is made now, also when no window is shown (the command line).
			CreateHandle();
			// Logging starts first, since the helper search below already writes log messages.
			log_.Start();

			if (bChefCustomizationMode_)
			{
				// The scheduled startup link has brought the program up in this mode, so it is
				// removed at once.
				Delete_ChefCustomizationStartup();
			}

			// The program's own folder is searched before the root, so a helper found there takes
			// priority.
			InitHelperApps(Util.GetAppFolder());

			if (basePathXDAUC_ != "" && Directory.Exists(basePathXDAUC_))
			{
				InitHelperApps(basePathXDAUC_);
				// The thread is only created here; frm_Load starts it after the list is built.
				oThread = new Thread(new ThreadStart(CustomizeThread));
			}
		}
		#endregion


		#region CustomizeThread

		//Customization Routines
		public void CustomizeThread()
		{

			// The finish in the outer finally block runs even when a step throws: saving the log,
			// updating the UI, the reset question and the completed flag.
			SetCurrentOperation(Properties.Resources.String_LOG_Set_Root);
			try
			{
				//XDA_UC.Root
				UC_NET_Log.LogMessage msg0 = Log_NewAction(basePathXDAUC_, true);
				// A missing root is logged and shown as an error, but processing still goes on to
				// the folder list.
				if (!Directory.Exists(basePathXDAUC_))
				{
					msg0.SetResultERROR(Properties.Resources.String_LOG_Set_Root_Error);
					GUI_ShowError(msg0);
				}
				else
				{
					msg0.SetResultSUCCSEEDED();
				}
			}
			finally
			{
				RestoreOperation();
			}

			//
			//Get List of all Directories
			//
			bool bSomethingIsCopied = false;
			try
			{
				List <string> pathes = new List <string>();
				// With groups chosen, the folders Util.GetFolderAnd100Subfolders returns for each
				// group are used; otherwise those it returns for the root.
				if (selectedGroups_ != null)
				{
					foreach (string path in selectedGroups_)
					{
						pathes.AddRange(Util.GetFolderAnd100Subfolders(path));
					}
				}
				else
				{
					pathes.AddRange(Util.GetFolderAnd100Subfolders(basePathXDAUC_));
				}

				//Calculate progressBarSteps_
				progressBarSteps_ = Util.GetStepsCount(pathes);

				//process all selected XDA_UC directories
				int countProcessed = 0;
				// Each folder gets a helper search first, so helpers shipped inside it are picked
				// up if they are still missing; its step count is added to countProcessed.
				foreach (string path in pathes)
				{
					InitHelperApps(path);
					countProcessed = countProcessed + ProcessXDAUC(new DirectoryInfo(path));
				}

				// Any counted step in any folder counts as something done, which later decides
				// whether the reset question is asked.
				bSomethingIsCopied = (countProcessed > 0);

				// In non-portable mode the reset question is always asked, and the registry lists
				// run in the order directories, deletes, files, shortcuts.
				if (!portableMode_)
				{
					bSomethingIsCopied = true;
					XDAUC_CopyDirectories();
					XDAUC_DeleteFiles();
					XDAUC_CopyFiles();
					XDAUC_CreateShortcuts();
				}

			}
			finally
			{
				// The log is saved before the UI finish, so the Show Log item added next already
				// has a file name to open.
				StopLogAndSaveIt();

				//UpdateNotUpdated
				Invoke(new EventHandler(delegate(object b, EventArgs e)
				{
					// Progress is forced to 100 even if fewer steps ran than were counted; Pause
					// is swapped for the Show Log item.
					itmProgressBar.Value = 100;
					mainMenu1.MenuItems.Remove(mnuPause);
					mainMenu1.MenuItems.Add(menuItem_ShowLog);
					Application.DoEvents();

					if (powerOn_ != null)
					{
						powerOn_.Close();
					}
				}));

				// The question runs on the UI thread through Invoke; Yes calls Util.SoftReset.
				if (bSomethingIsCopied && !bDisableFinalMessage_)
				{
					Invoke(new EventHandler(delegate(object b, EventArgs e)
					{
						if (DialogResult.Yes == GUI_Util.MessageBoxYesNo(Properties.Resources.String_Message_Completed))
						{
							Util.SoftReset();
						}
					}));
				}

				//Text = "Completed"
				Invoke(new EventHandler(delegate(object b, EventArgs e)
				{
					// Set on the UI thread after the last Invoke, so OK never closes the form while
					// the worker still waits on one.
					completed_ = true;
					if (!bChildShown_) { mnuCancel.Text = Properties.Resources.String_SoftButton_OK; }
				}));
			}

			// Runs last, after the form has been marked complete.
			TaskList.ClearAll();
		}

		private void menuItem_ShowLog_Click(object sender, EventArgs e)
		{
			// Opens the file saved by StopLogAndSaveIt; the item is only added to the menu after
			// that save.
			Util.ShowLog(logFileName_);


		}

		/// <summary>
		/// Sets the progress item's caption from the worker through Invoke; ProcessXDAUC puts the
		/// current folder there.
		/// </summary>
		private void SetProgressBarAction(string strText)
		{
			Invoke(new EventHandler(delegate(object b, EventArgs e)
			{
				itmProgressBar.Text = strText;
			}));

		}

		/// <summary>
		/// Called once per counted task. Example: with 8 steps, the third call sets 3*100/8 = 37 by
		/// integer division; calls past the count stay at 100, and nothing moves when the count is
		/// 0.
		/// </summary>
		void StepProgressBar()
		{
			Invoke(new EventHandler(delegate(object b, EventArgs e)
			{
				if (progressBarSteps_ > 0)
				{
					progressBarCurrentStep_ = progressBarCurrentStep_ + 1;
					int percentsCompleted = (progressBarCurrentStep_ * 100) / progressBarSteps_;
					if (percentsCompleted > 100) { percentsCompleted = 100; }
					itmProgressBar.Value = percentsCompleted;
					Application.DoEvents();
				}
			}));


			// Blocks here after the UI update while paused, so the worker halts only between
			// steps, never in the middle of one.
			customizeThreadEnabled_.WaitOne();//for pause button
		}
		#endregion


		#region frm events

		private void frm_Load(object sender, EventArgs e)
		{
			// Builds the list in a fixed order: a divider, the progress bar, the action text, an
			// errors divider, then the errors and warnings items whose children are their text
			// boxes.
			BackColor = SenseColors.List_Background;
			//
			// First, register the Before-ChildrenVisible eventhandler so that we can modify
			// items based in whether they currently visible (expanded)
			//
			senseListCtrl.OnBeforeShowItemChildren += new SenseListControl.BeforeShowItemChildrenHandler(OnBeforeShowItemChildren);

			//
			// Now the Set the Hide-/Show-Events of the Sense List Item
			//
			senseListCtrl.OnShowItemChildren += new SenseListControl.ShowItemChildrenHandler(OnShowItemChildren);
			// The show and hide handlers keep bChildShown_ and the left soft key's text in step
			// with the list.
			senseListCtrl.OnHideItemChildren += new SenseListControl.HideItemChildrenHandler(OnHideItemChildren);


			//
			// Lock the control for updating
			//
			senseListCtrl.BeginUpdate();

			//
			// Add a Divider
			//
			senseListCtrl.AddItem(new SensePanelDividerItem("DividerItem1", Properties.Resources.String_Divider_Customization));
			

			//
			// Add a Sense Panel Item
			//
			itmProgressBar.ButtonAnimation = true;
			itmProgressBar.ProcessEntireButton = false;
			// Disabled, so its value changes only from code.
			itmProgressBar.Enabled = false;
			itmProgressBar.Text = " ";
			itmProgressBar.Value = 0;
			senseListCtrl.AddItem(itmProgressBar);

			senseListCtrl.AddItem(textAction);

			//
			// Add a Divider
			//
			senseListCtrl.AddItem(new SensePanelDividerItem("DividerItem", Properties.Resources.String_Divider_Errors));

			//
			// Add a Sense More item
			//
			itmErrors.ButtonAnimation = true;
			itmErrors.ProcessEntireButton = false;
			itmErrors.Children.Add(textErrors);
			senseListCtrl.AddItem(itmErrors);


			itmWarnings.ButtonAnimation = true;
			itmWarnings.ProcessEntireButton = false;
			itmWarnings.Children.Add(textWarnings);
			senseListCtrl.AddItem(itmWarnings);

			// Shows counts of 0 before the worker starts.
			GUI_UpdateWarningsCount();
			GUI_UpdateErrorsCount();
			
			//
			// Unlock the control and update it
			//
			senseListCtrl.EndUpdate();

			// The worker starts only after the list is filled, since its Invoke calls write to
			// these items.
			oThread.Start();

			// Created with 3000 after the worker starts, and closed both when the worker finishes
			// and in frm_Closing.
			powerOn_ = new PowerOn(3000);
		}


		private void frm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// New delegates with the same target and method remove the handlers added in frm_Load.
			senseListCtrl.OnBeforeShowItemChildren -= new SenseListControl.BeforeShowItemChildrenHandler(OnBeforeShowItemChildren);
			senseListCtrl.OnShowItemChildren -= new SenseListControl.ShowItemChildrenHandler(OnShowItemChildren);
			senseListCtrl.OnHideItemChildren -= new SenseListControl.HideItemChildrenHandler(OnHideItemChildren);

			if (oThread != null)
			{
				// Closing during a run aborts the worker, and Join waits for it to end before the
				// list is cleared.
				oThread.Abort();
				oThread.Join();
			}

			if (powerOn_ != null)
			{
				powerOn_.Close();
			}

			senseListCtrl.Clear();
		}


		private void frm_Closed(object sender, System.EventArgs e)
		{
			senseListCtrl.Dispose();

			if (bChefCustomizationMode_)
			{
				// In chef mode, closing this form also ends the application.
				Application.Exit();
			}
		}


		private void mnuPause_Click(object sender, EventArgs e)
		{
			// A zero timeout only tests the event: signaled means running, so the click pauses;
			// otherwise it resumes. The label flips to match.
			if (customizeThreadEnabled_.WaitOne(0, false))
			{
				customizeThreadEnabled_.Reset();
				mnuPause.Text = Properties.Resources.String_Menu_Resume;
			}
			else
			{
				customizeThreadEnabled_.Set();
				mnuPause.Text = Properties.Resources.String_Menu_Pause;
			}
		}		

		
		/// <summary>
		/// The left soft key has three roles: Back while an item is expanded, OK to close once
		/// done, and starting a task manager while the run goes on.
		/// </summary>
		private void mnuCancel_Click(object sender, EventArgs e)
		{
			// Back collapses the item and sets the label to OK or Task Manager, depending on
			// whether the run is complete.
			if (bChildShown_)
			{
				bChildShown_ = false;
				if (completed_)
				{
					mnuCancel.Text = Properties.Resources.String_SoftButton_OK;//"OK";
				}
				else
				{
					mnuCancel.Text = Properties.Resources.String_Menu_TaskManager;//"Task Manager";
				}
				senseListCtrl.ShowParent();
				return;
			}

			if (completed_)
			{
				this.Close();
			}
			else
			{
                try
                {
                    // The helper found by InitHelperApps is started with /apps; without it
                    // \Windows\taskmgr.exe is tried, and a start failure is shown in a message
                    // box.
                    if (appFDCTaskManager_.Length > 0)
                    {
                        Process.Start(appFDCTaskManager_, "/apps");
                    }
                    else
                    {
                        Process.Start("\\Windows\\taskmgr.exe", "");
                    }
                }
                catch (System.Exception ex)
                {
                    GUI_Util.MessageBox(String.Format(Properties.Resources.String_Menu_TaskManager_ERROR, ex.Message));
                }
			}
		}
		#endregion


		#region UI_Errors
		private void OnShowItemChildren(SenseListControl.ISenseListItem Sender)
		{
			// Expanding an item turns the soft key into Back until OnHideItemChildren or
			// mnuCancel_Click resets it.
			bChildShown_ = true;
			mnuCancel.Text = Properties.Resources.String_Menu_Back;//"Back";
		}

		private void OnHideItemChildren(SenseListControl.ISenseListItem Sender)
		{
			bChildShown_ = false;
			if (completed_)
			{
				mnuCancel.Text = Properties.Resources.String_SoftButton_OK;//"OK";
			}
			else
			{
				mnuCancel.Text = Properties.Resources.String_Menu_TaskManager;//"Task Manager";
			}
		}

		/// <summary>
		/// Called before showing the Item's children (multi items).
		/// </summary>
		/// <param name="Sender"></param>
		/// <param name="Cancel"></param>
		private void OnBeforeShowItemChildren(SenseListControl.ISenseListItem Sender, ref bool Cancel)
		{
		}

		#endregion
									
		#region Helper Apps
		private string FindHelperApp(string fileName, string strXDAUCDir, string purpose)
		{
			// Looks in the given folder first, then in \Windows; a miss is logged as a warning and
			// returns an empty string, which callers compare against to mean not found.
			UC_NET_Log.LogMessage msg1 = Log_NewAction(fileName, true);
			string appPath = "";
			if (File.Exists(Util.PathWithBackslash(strXDAUCDir) + fileName))
			{
				appPath = Util.PathWithBackslash(strXDAUCDir) + fileName;
			}
			else if (File.Exists(@"\Windows\" + fileName))
			{
				appPath = @"\Windows\" + fileName;
			}			
			
			if (appPath == "")
			{
				msg1.SetResultWARNING(String.Format(Properties.Resources.String_LOG_HelperApp_Not_Found, fileName, purpose));
			}
			else
			{
				msg1.SetResultSUCCSEEDED(String.Format(Properties.Resources.String_LOG_HelperApp_OK, appPath));
			}
			return appPath;
		}

		private void InitHelperApps(string strXDAUCDir)
		{
			// Also sets basePath_, so the helper messages and those that follow carry this folder.
			basePath_ = strXDAUCDir;
			SetCurrentOperation(Properties.Resources.String_LOG_HelperApp);
			// Each helper is searched for only while its path is still empty, so once found it is
			// kept for the whole run.
			if (appPPCPimBackup_ == "") 
			{
				appPPCPimBackup_ = FindHelperApp("PPCPimBackup.exe", strXDAUCDir,Properties.Resources.String_LOG_HelperApp_PIB);				
			}
			if (appFDCTaskManager_ == "")
			{
				appFDCTaskManager_ = FindHelperApp("FS_TaskMgr.exe", strXDAUCDir,Properties.Resources.String_LOG_HelperApp_REG);
			}
			
			RestoreOperation();
		}
		#endregion

		#region GUI

		private void GUI_ShowError(UC_NET_Log.LogMessage msg)
		{
			try
			{
				// The counter rises on the calling thread and the text is added on the UI thread;
				// any exception is swallowed, so reporting never stops the caller.
				errors_ = errors_ + 1;

				Invoke(new EventHandler(delegate(object b, EventArgs e)
				{	
					textErrors.Text += "\r\n";
					textErrors.Text += msg.ToString();
				}));
				GUI_UpdateErrorsCount();
			}
			catch (System.Exception)
			{
			}
		}


		private void GUI_ShowWarning(UC_NET_Log.LogMessage msg)
		{
			try
			{
				warnings_ = warnings_ + 1;

				Invoke(new EventHandler(delegate(object b, EventArgs e)
				{	
					textWarnings.Text += "\r\n";
					textWarnings.Text += msg.ToString();
				}));
				GUI_UpdateWarningsCount();
			}
			catch (System.Exception)
			{
			}
		}

		private void GUI_UpdateErrorsCount()
		{
			try
			{
				Invoke(new EventHandler(delegate(object b, EventArgs e)
				{	
					// The resource string is filled with the current count.
					itmErrors.PrimaryText = String.Format(Properties.Resources.String_MoreItem_Errors, errors_.ToString());
				}));
				Application.DoEvents();
			}
			catch (System.Exception)
			{
			}
		}

		private void GUI_UpdateWarningsCount()
		{
			try
			{
				Invoke(new EventHandler(delegate(object b, EventArgs e)
				{	
					itmWarnings.PrimaryText = String.Format(Properties.Resources.String_MoreItem_Warnings, warnings_.ToString());
				}));
				Application.DoEvents();
			}
			catch (System.Exception)
			{
			}
		}
		#endregion

		#region SetCurrentOperation
		private void ClearCurrentOperation()
		{
			// Empties the label stack without changing the label shown.
			prevOperations_.Clear();
		}

		private void SetCurrentOperation(string msg)
		{
			// Pushes the current label even when it equals msg, so each call needs exactly one
			// RestoreOperation, usually in a finally block. Example: with label A, Set(B) pushes A
			// and shows B; Set(B) again pushes B; two restores bring back B, then A.
			try
			{
				//add previous operation
				prevOperations_.Add(currentOperation_);

				// The UI is touched only when the label actually changes.
				if (currentOperation_ != msg)
				{
					currentOperation_ = msg;
				
					Invoke(new EventHandler(delegate(object b, EventArgs e)
					{	
						textAction.LabelText = currentOperation_ + " ";
					}));
					Application.DoEvents();
				}
			}
			catch (System.Exception)
			{
			}
		}

		private void RestoreOperation()
		{
			try
			{
				// Pops the last pushed label and shows it; with an empty stack nothing changes.
				int last = prevOperations_.Count - 1;
				if (last >= 0)
				{
					currentOperation_ = prevOperations_.ElementAt(last);
					prevOperations_.RemoveAt(last);
				
					Invoke(new EventHandler(delegate(object b, EventArgs e)
					{	
						textAction.LabelText = currentOperation_ + " ";
					}));
					Application.DoEvents();
				}
			}
			catch (System.Exception)
			{
			}
		}
		#endregion

		#region New Log Action
		private UC_NET_Log.LogMessage Log_NewAction(string strItem, bool bShowInGUI)
		{
			// The message keeps the folder and label in force at this call, so they must be set
			// before it; shown messages also replace the action text.
			UC_NET_Log.LogMessage logItem = new UC_NET_Log.LogMessage(basePath_, currentOperation_, strItem);
			log_.Add(logItem);

			try
			{
				if (bShowInGUI)
				{
					Invoke(new EventHandler(delegate(object b, EventArgs e)
					{	
						textAction.Text = logItem.ToStringShort();
					}));
				}
				// DoEvents runs even when the message is not shown.
				Application.DoEvents();
			}
			catch (System.Exception)
			{
			}

			return logItem;
		}
		#endregion

		/// <summary>
		/// Only changes the flag; by then Init has already done its chef-mode link removal.
		/// </summary>
		public void SetChefCustomization(bool b)
		{
			bChefCustomizationMode_ = b;
		}

		#region XDA_UC: CreateShortcuts, CopyDirs, CopyFiles, DelFiles
		public void XDAUC_CreateShortcuts()
		{
			// These four read their lists through XDA_UC_Registry and pass them to the Feature_
			// methods; CustomizeThread calls them when not in portable mode.
			Feature_CreateShortcuts(XDA_UC_Registry.GetCreateShortcutParams());
		}
		
		public void XDAUC_CopyDirectories()
		{
			Feature_CopyDirectories(XDA_UC_Registry.GetCopyDirectoriesParams());
		}

		public void XDAUC_CopyFiles()
		{
			// false selects copy, not move.
			Feature_CopyFiles(XDA_UC_Registry.GetCopyFilesParams(),false);
		}

		public void XDAUC_DeleteFiles()
		{
			Feature_DeleteFiles(XDA_UC_Registry.GetDeleteFilesParams());
		}
		#endregion

		#region Chef Customization
		/// <summary>
		/// Compares the stored and system boot counts and returns true only when they are equal,
		/// which means this boot should run the chef pass.
		/// </summary>
		public bool XDAUC_ChefCustomization()
		{
			/*             Chef Customization Rule
			 * if BootCount == Registry(HKLM, Software\XDA\ChefCustomization,	BootCount)
					Run prog once
			 * else if BootCount > Registry(HKLM, Software\XDA\ChefCustomization,	BootCount)
			 *		Delete Startup
			 * else
			 *		Schedule Startup
			*/
			int chefCustomizationBootCount = 1;
			// Defaults when a value is missing: stored count 1 and system count 0, which leads to
			// scheduling.
			int systemBootCount = 0;

			Object oVal;
			oVal = RegUtil.Reg_GetValue(Registry.LocalMachine, @"Software\XDA\ChefCustomization", @"BootCount");
			if (oVal != null)
			{
				chefCustomizationBootCount = (int)oVal;
			}


			oVal = RegUtil.Reg_GetValue(Registry.LocalMachine, @"Comm", @"BootCount");
			if (oVal != null)
			{
				systemBootCount = (int)oVal;
			}


			// Example with a stored count of 3: system 2 schedules the startup link and returns
			// false, system 3 returns true, and system 4 removes the link and returns false.
			if (systemBootCount < chefCustomizationBootCount)
			{
				//! Schedule ChefCustomization!
				Schedule_ChefCustomizationNextBoot();
			}

			if (chefCustomizationBootCount == systemBootCount)
			{
				//Run ChefCustomization!
				return true;
			}

			if (chefCustomizationBootCount < systemBootCount)
			{
				//! Delete ChefCustomization!

				Delete_ChefCustomizationStartup();
			}

			return false;
		}
		#endregion
	//##################################################################################
		#region Feature Create Shortcuts
		private void Feature_CreateShortcuts(List <CreateShortcutTask> shortcuts)
		{
			// A null or empty list returns before any label or log entry is made.
			if (shortcuts == null) { return; }
			if (shortcuts.Count == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_Shortcuts);
				UC_NET_Log.LogMessage msg22 = Log_NewAction(
					String.Format(Properties.Resources.String_LOG_Shortcuts_Queue,shortcuts.Count.ToString()), 
					true);

				int errorCount = 0;
				foreach (CreateShortcutTask task in shortcuts)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(task.ToString(), true);
					try
					{
						CreateShortcutTask t = task;

						// A target that does not start with a quote is wrapped: \Windows\a.exe
						// becomes "\Windows\a.exe". One that already starts with a quote is left
						// as is, so it may carry arguments after the closing quote.
						if (!t.TargetPath.StartsWith("\"")) 
						{
							t.TargetPath = @"""" + t.TargetPath;
							if (!t.TargetPath.EndsWith(@"""")) 
							{ 
								t.TargetPath = t.TargetPath + @""""; 
							}
						}

						// Expands special-folder tokens in the paths before the key is taken and
						// the link is made.
						t.FixEnvironmentSpecialFolders();

						msg2.Text = t.ToString();

						//Must be done after new task is inited
						try
						{
							// The key comes from the expanded task, so the same link written with
							// and without a token maps to one key; Add throws on a repeat.
							createShortcutTasks.Add(t.ToString(), t);
						}
						catch (System.ArgumentException )
						{
							// A repeat is skipped only if its link file still exists and was
							// created earlier in this run; otherwise the link is made again.
							if (File.Exists(t.LnkPath) && createShortcutTasks[t.ToString()].Created)
							{
								msg2.SetResultSUCCSEEDED(Properties.Resources.String_LOG_Skip_Exists);
								continue;
							}
						}

						// An old link is removed or renamed aside first, and the link's folder is
						// created.
						EnsureFileDoesNotExist(t.LnkPath);

						Directory.CreateDirectory(Path.GetDirectoryName(t.LnkPath));

						int i = SHCreateShortcut(new StringBuilder(t.LnkPath), new StringBuilder(t.TargetPath));
						if (i != 0)
						{
							msg2.SetResultSUCCSEEDED();
							// Marks the entry held in the dictionary, which is what the repeat
							// check above reads.
							createShortcutTasks[t.ToString()].Created = true;
						}
						else
						{
							msg2.SetResultERROR(String.Format(Properties.Resources.String_LOG_Shortcuts_Error,i.ToString()));
							GUI_ShowError(msg2);
							errorCount = errorCount + 1;
						}
					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.Message);
						GUI_ShowError(msg2);
						errorCount = errorCount + 1;
					}
					StepProgressBar();
				}
				// Summary: success with no failures, error when every task failed, and a warning
				// when only some did.
				if (errorCount == 0)
				{
					msg22.SetResultSUCCSEEDED();
				}
				else
				{
					if (errorCount == shortcuts.Count)
					{
						msg22.SetResultERROR(String.Format(Properties.Resources.String_LOG_Shortcuts_ALL_Error, errorCount.ToString()));
					}
					else
					{
						msg22.SetResultWARNING(String.Format(Properties.Resources.String_LOG_Shortcuts_ALL_Error, errorCount.ToString()));
					}
				}
			}
			finally
			{
				RestoreOperation();
			}
		}
		#endregion
		#region Feature Copy Directories
		private void Feature_CopyDirectories(List <TaskWith2Params> tasks)
		{
			if (tasks == null) { return; }
			if (tasks.Count == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_Copy_Folders);
				UC_NET_Log.LogMessage msg3 = Log_NewAction(
					String.Format(Properties.Resources.String_LOG_Copy_Folders_Queue,tasks.Count.ToString()), 
					true);

				int errorCount = 0;

				foreach (TaskWith2Params task in tasks)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(task.ToString(), true);
					try
					{
						// Each pair goes through CopyDirectoriesInternal, which skips a pair
						// already copied whose destination still exists.
						CopyDirectoriesInternal(task.SrcPath, task.DstPath);
					}
					catch (System.Exception ex)
					{
						errorCount = errorCount + 1;
						msg2.SetResultERROR(ex.Message);
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
				if (errorCount == 0)
				{
					msg3.SetResultSUCCSEEDED();
				}
				else
				{
					if (errorCount == tasks.Count)
					{
						msg3.SetResultERROR(String.Format(Properties.Resources.String_LOG_Copy_Folders_ALL_Error, errorCount.ToString()));
					}
					else
					{
						msg3.SetResultWARNING(String.Format(Properties.Resources.String_LOG_Copy_Folders_ALL_Error, errorCount.ToString()));
					}
				}
			}
			finally
			{
				RestoreOperation();
			}
		}
		#endregion
		#region Feature Copy Files
		private void Feature_CopyFiles(List <TaskWith2Params> tasks, bool bMove)
		{
			if (tasks == null) { return; }
			if (tasks.Count == 0) { return; }

			try
			{
				if (bMove) 
				{ 
					SetCurrentOperation(Properties.Resources.String_LOG_Move_Files); 
				}
				else 
				{ 
					SetCurrentOperation(Properties.Resources.String_LOG_Copy_Files); 
				}

				UC_NET_Log.LogMessage msg4 = Log_NewAction(
					String.Format(Properties.Resources.String_LOG_Files_Queue,tasks.Count.ToString()), 
					true);

				int errorCount = 0;
				foreach (TaskWith2Params task in tasks)
				{
					// A destination of \pim.vol is never copied directly; Feature_CopyPimVol swaps
					// the file, and its failure counts as an error.
					if (task.DstPath == "\\pim.vol")
					{
						//! pim.vol Save
						bool bOK = Feature_CopyPimVol(task);
						if (!bOK) 
						{ 
							errorCount = errorCount + 1; 
						}
					}
					else
					{
					
						string logMsg = task.ToString();

						UC_NET_Log.LogMessage msg5 = Log_NewAction(logMsg, true);
						try
						{
							// A task whose source and destination are equal does nothing and is
							// logged as success.
							if (task.DstPath != task.SrcPath)
							{
								if (Directory.Exists(task.SrcPath))
								{
									// For a folder, a move first tries Directory.Move; if that
									// throws, the tree is copied and the source is deleted with
									// its contents.
									if (bMove)
									{
										try
										{
											Directory.Move(task.SrcPath, task.DstPath);
										}
										catch(System.Exception )
										{
											CopyDirectoriesInternal(task.SrcPath, task.DstPath);
											Directory.Delete(task.SrcPath, true);
										}
									}
									else
									{
										CopyDirectoriesInternal(task.SrcPath, task.DstPath);
									}
									msg5.SetResultSUCCSEEDED();
								}
								else
								{
									// For a file, an existing destination is removed or renamed
									// aside only when the source exists; a missing source then
									// fails in Copy or Move and counts as an error.
									if (File.Exists(task.SrcPath))
									{
										EnsureFileDoesNotExist(task.DstPath);
									}

									string dstDir = Path.GetDirectoryName(task.DstPath);
									if (!Directory.Exists(dstDir))
									{
										try
										{
											Directory.CreateDirectory(dstDir); 
										}
										catch (System.Exception ex)
										{
											msg5.SetResultERROR(String.Format(Properties.Resources.String_LOG_Create_Directory_Error, dstDir, ex.Message));
											GUI_ShowError(msg5);
											// The task counts as failed; continue skips the
											// StepProgressBar call below, so it steps here.
											errorCount = errorCount + 1;
											StepProgressBar();
											continue;
										}
									}

									// Copy overwrites an existing destination, while Move relies
									// on the removal above.
									if (bMove) 
									{ 
										File.Move(task.SrcPath, task.DstPath); 
									} 
									else 
									{ 
										File.Copy(task.SrcPath, task.DstPath,true); 
									}
								}
							}
							msg5.SetResultSUCCSEEDED();
						}
						catch (System.Exception ex)
						{
							errorCount = errorCount + 1;
							msg5.SetResultERROR(ex.Message);
							GUI_ShowError(msg5);
						}
					}
					StepProgressBar();
				}
				if (errorCount == 0)
				{
					msg4.SetResultSUCCSEEDED();
				}
				else
				{
					if (errorCount == tasks.Count)
					{
						if (bMove)
						{
							msg4.SetResultERROR(String.Format(Properties.Resources.String_LOG_Move_Files_ALL_Error, errorCount.ToString()));
						}
						else
						{
							msg4.SetResultERROR(String.Format(Properties.Resources.String_LOG_Copy_Files_ALL_Error, errorCount.ToString()));
						}
					}
					else
					{
						if (bMove)
						{
							msg4.SetResultWARNING(String.Format(Properties.Resources.String_LOG_Move_Files_ALL_Error, errorCount.ToString()));
						}
						else
						{
							msg4.SetResultWARNING(String.Format(Properties.Resources.String_LOG_Copy_Files_ALL_Error, errorCount.ToString()));
						}
					}
				}
			}
			finally
			{
				RestoreOperation();
			}		
		}
		#endregion
		#region Feature Delete File
		private void Feature_DeleteFiles(List <DeleteFileTask> tasks)
		{
			if (tasks == null) { return; }
			if (tasks.Count == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_Delete_Files);
				UC_NET_Log.LogMessage msg4 = Log_NewAction(
					String.Format(Properties.Resources.String_LOG_Files_Queue,tasks.Count.ToString()), 
					true);

				int errorCount = 0;
				foreach (DeleteFileTask task in tasks)
				{
					UC_NET_Log.LogMessage msg5 = Log_NewAction(task.ToString(), true);
					try
					{
						// A folder is deleted with its contents; any other path goes through
						// EnsureFileDoesNotExist, which does nothing when the file is missing.
						if (Directory.Exists(task.SrcPath)) 
						{
							Directory.Delete(task.SrcPath, true);
						}
						else
						{
							EnsureFileDoesNotExist(task.SrcPath);
						}
						// Any pending next-boot entry for the path, in either its stored or its
						// original form, is removed once the item has been handled.
						Reg_DeleteValue(
							Registry.LocalMachine, 				
							@"Software\XDA\DeleteNextBoot",
							task.SrcPath);
						Reg_DeleteValue(
							Registry.LocalMachine, 				
							@"Software\XDA\DeleteNextBoot",
							task.SrcPathOriginal);

						msg5.SetResultSUCCSEEDED();
					}
					catch (System.Exception ex)
					{
						errorCount = errorCount + 1;
						msg5.SetResultERROR(ex.Message);
						GUI_ShowError(msg5);
					}
					StepProgressBar();
				}
				if (errorCount == 0)
				{
					msg4.SetResultSUCCSEEDED();
				}
				else
				{
					if (errorCount == tasks.Count)
					{
						msg4.SetResultERROR(String.Format(Properties.Resources.String_LOG_Delete_Files_ALL_Error, errorCount.ToString()));
					}
					else
					{
						msg4.SetResultWARNING(String.Format(Properties.Resources.String_LOG_Delete_Files_ALL_Error, errorCount.ToString()));
					}
				}
			}
			finally
			{
				RestoreOperation();
			}
		}
		#endregion
		#region Helpers - FileIsInROM, EnsureFileDoesNotExist, CreateShortcutTask
		public static bool IsFileInROM(string fileName)
		{
			// Tests the ROM bit. A path whose attributes cannot be read returns all bits set
			// (0xFFFFFFFF), so a missing path also tests as in ROM.
			return ((GetFileAttributes(fileName) & FILE_ATTRIBUTE_INROM) == FILE_ATTRIBUTE_INROM);
		}

		private void EnsureFileDoesNotExist(string fileName)
		{//!
			// Missing files and files in ROM are left alone. First the attributes are cleared and
			// a delete is tried; if that fails, the file is renamed to a temporary name and listed
			// for deletion at next boot.
			if (File.Exists(fileName) && !IsFileInROM(fileName))
			{
				SetCurrentOperation(Properties.Resources.String_LOG_Delete_File);
				UC_NET_Log.LogMessage msg = Log_NewAction(fileName, false);

				// res records whether either way worked; the log entries here stay out of the
				// action box.
				bool res = false;
				try
				{
					FileInfo fi = new FileInfo(fileName);
					try
					{
						//blind file attributes check (Delete() may have an error for ReadOnly files)
						fi.Attributes = FileAttributes.Normal;
					}
					catch (System.Exception)
					{}

					fi.Delete();
					msg.SetResultSUCCSEEDED();

					res = true;
				}
				catch (System.Exception )
				{//in case we don't have write access to this file
				}

				if (!res)
				{
					try
					{
						FileInfo fi = new FileInfo(fileName);
						try
						{
							//blind file attributes check (Delete() may have an error for ReadOnly files)
							fi.Attributes = FileAttributes.Normal;
						}
						catch (System.Exception)
						{}

						// An empty name from Util.GetTempFileName is logged as an error, and the
						// file stays in place.
						string newName = Util.GetTempFileName(fileName);

						if (newName.Length > 0)
						{
							fi.MoveTo(newName);

							// The rename frees the original path now, while the renamed file waits
							// for the next-boot deletion.
							Schedule_DeleteNextBoot(newName);

							msg.SetResultSUCCSEEDED();

							res = true;
						}
						else
						{
							msg.SetResultERROR(Properties.Resources.String_LOG_Delete_File_Tmp_Error);
							GUI_ShowError(msg);
						}

					}
					catch (System.Exception ex)
					{
						msg.SetResultERROR(ex.Message);
						GUI_ShowError(msg);
					}			
				}
				// Pops the label pushed above; it sits inside the if, matching the push.
				RestoreOperation();
			}
		}

		public static void CreateShortcut(string lnkPath, string targetPath)
		{

			// A throwaway form supplies logging and the shortcut code; its root is empty, so no
			// worker starts.
			FormCustomizationProgress p = new FormCustomizationProgress();

			CreateShortcutTask task = new CreateShortcutTask();
			task.LnkPath = lnkPath;
			task.TargetPath = targetPath;	
			List <CreateShortcutTask> tasks = new List <CreateShortcutTask>();			
			tasks.Add(task);

			p.Feature_CreateShortcuts(tasks);		

		}
		#endregion
		#region Scheduled Startup related
		private void Schedule_DeleteNextBoot(string fileName)
		{
			// Does nothing for paths that test as in ROM. Otherwise the file and the startup link
			// are written as value names under Software\XDA\DeleteNextBoot, and a startup link is
			// made that runs this program with /DeleteFiles.
			if (!IsFileInROM(fileName))
			{
				//create a DeleteNextBoot_Task
				string taskLnkPath = @"Environment.SpecialFolder.Startup\UC_NET_DeleteNextBoot.lnk";

				// The link path keeps its token prefix in the registry name;
				// Feature_CreateShortcuts expands it only for the link it makes.
				Reg_SetValue(Registry.LocalMachine, 				
					@"Software\XDA\DeleteNextBoot",
					fileName,
					"", RegistryValueKind.String);

				Reg_SetValue(Registry.LocalMachine, 				
					@"Software\XDA\DeleteNextBoot",
					taskLnkPath,
					"", RegistryValueKind.String);

				// The target quotes this assembly's module path, so it starts with a quote and
				// Feature_CreateShortcuts leaves it as is.
				CreateShortcutTask task = new CreateShortcutTask();
				task.LnkPath = taskLnkPath;
				task.TargetPath = "\"" 
					+ Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName
					+ "\" /DeleteFiles";
				List <CreateShortcutTask> tasks = new List <CreateShortcutTask>();			
				tasks.Add(task);

				Feature_CreateShortcuts(tasks);		
			}
		}

		private void Delete_ChefCustomizationStartup()
		{
			// The token is expanded here before the delete, unlike the schedule methods, which
			// leave that to Feature_CreateShortcuts.
			string taskLnkPath = @"Environment.SpecialFolder.Startup\UC_NET_ChefCustomizationNextBoot.lnk";
			taskLnkPath  = Variables.ReplaceEnvironmentSpecialFolders(taskLnkPath);

			EnsureFileDoesNotExist(taskLnkPath);
		}

		private void Schedule_ChefCustomizationNextBoot()
		{
			//create a ChefCustomizationNextBoot_Task
			string taskLnkPath = @"Environment.SpecialFolder.Startup\UC_NET_ChefCustomizationNextBoot.lnk";

			// The link is also put on the next-boot deletion list, and its target passes
			// /ChefCustomization; XDAUC_ChefCustomization calls this while the system boot count
			// is below the stored one.
			Reg_SetValue(Registry.LocalMachine, 				
				@"Software\XDA\DeleteNextBoot",
				taskLnkPath,
				"", RegistryValueKind.String);

			CreateShortcutTask task = new CreateShortcutTask();
			task.LnkPath = taskLnkPath;


			task.TargetPath = "\"" 
				+ Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName
				+ "\" /ChefCustomization";
				List <CreateShortcutTask> tasks = new List <CreateShortcutTask>();			
				tasks.Add(task);

			Feature_CreateShortcuts(tasks);		
		
		}

		#endregion

		#region Reg_* Helper functions
		private void Reg_SetValue(Microsoft.Win32.RegistryKey rkey, string subKey, string valName, object val, RegistryValueKind valType)
		{
			// A null value writes nothing and logs nothing.
			if (val == null) { return; }

			UC_NET_Log.LogMessage msg2 = Log_NewAction(
				"RegKey.Set, " + rkey.ToString() + "\\" + subKey + @"\" + valName + "=" + val.ToString(), 
				false);

			try
			{
				// Opens the key for writing and creates it when missing; only a security exception
				// is caught and shown, and other exceptions go to the caller.
				RegistryKey key = rkey.OpenSubKey(subKey, true);
				if (key == null )
				{
					key = rkey.CreateSubKey(subKey);
				}
				key.SetValue(valName, val, valType);
				key.Close();
				msg2.SetResultSUCCSEEDED();
			}
			catch (System.Security.SecurityException ex)
			{
				msg2.SetResultERROR(ex.Message);
				GUI_ShowError(msg2);
			}
		}

		private void Reg_DeleteValue(Microsoft.Win32.RegistryKey rkey, string subKey, string valName)
		{
			// Does nothing when the value cannot be read, so an absent value leaves no log entry;
			// the false passed to DeleteValue keeps a missing value from throwing.
			if (RegUtil.Reg_GetValue(rkey, subKey, valName) != null)
			{
				UC_NET_Log.LogMessage msg2 = Log_NewAction(
					"RegKey.Delete, " + rkey.ToString() + "\\" + subKey + @"\" + valName, 
					false);

				try
				{
					RegistryKey key = rkey.OpenSubKey(subKey, true);
					if (key == null ) 
					{
						msg2.SetResultSUCCSEEDED(Properties.Resources.String_LOG_Delete_Reg_ERROR);
					}
					else
					{
						key.DeleteValue(valName, false);
					}
					key.Close();
					msg2.SetResultSUCCSEEDED();
				}
				catch (System.Security.SecurityException ex)
				{
					msg2.SetResultERROR(ex.Message);
					GUI_ShowError(msg2);
				}
			}
		}
		#endregion

		#region Customization Functions
		private int Run_Application(string appName, string appParams, bool bLogInGUI)
		{
			// Starts the program and polls every 500 ms until it exits, returning its exit code,
			// or -1 when starting or waiting throws; each poll while the program is not responding
			// logs a warning.
			UC_NET_Log.LogMessage msg = Log_NewAction(
				string.Format(Properties.Resources.String_LOG_Run_Application,appName,appParams),
				bLogInGUI);
			
			Process proc = null;
			try
			{
				// Mono splits the arguments as a shell does, where a backslash escapes the next
				// character: doubled, the device's separators reach the program.
				proc = Process.Start(appName, appParams.Replace("\\", "\\\\"));

				bool bWarningShown = false;
				while (!proc.HasExited)
				{
					if (proc.Responding)
					{
						proc.Refresh();
					}
					else
					{
						bWarningShown = true;
						msg.SetResultWARNING(String.Format(Properties.Resources.String_LOG_Run_Application_Hmm, appName));
						GUI_ShowWarning(msg);
					}

					Application.DoEvents();
					Thread.Sleep(500);					
				}

				// A warning already shown, or exit code 0, completes the message; other exit codes
				// leave the result for the caller to set.
				if (bWarningShown || proc.ExitCode == 0)
				{
					msg.Complete();
				}
				else
				{
					if (proc.ExitCode == 0)
					{
						msg.SetResultSUCCSEEDED();
					}
				}

				return proc.ExitCode;
			}
			catch (System.Exception ex)
			{
				msg.SetResultERROR(ex.Message);
				GUI_ShowError(msg);
			}
			finally
			{
				// The Process object is disposed on every path.
				if (proc != null) proc.Dispose();
			}
			return -1;
		}

		private void CopyDirectoriesInternal(string source, string target)
		{
			// The task is built only to get a key with special folders expanded; the copy itself
			// uses the raw paths.
			TaskWith2Params task = new TaskWith2Params(Properties.Resources.String_Copy_all_files_from);
			task.DstPath = target;
			task.SrcPath = source;
			task.FixEnvironmentSpecialFolders();
			try
			{
				// Add throws on a repeated key; the pair is then skipped if its destination
				// exists, or copied again if it does not.
				copyDirectoryTasks.Add(task.ToString(), task);
			}
			catch (System.ArgumentException )//Task is already completed
			{
				if (Directory.Exists(task.DstPath))
				{
					return;
				}

				//For some reason media may be removed, corrupted or replaced
				//so we process customization one more time
			}
			
			ProcessDirectory(source, target);
		}

		private void ProcessDirectory(string srcDirectory, string dstDirectory)
		{
			try
			{
				// Tokens are expanded and a trailing backslash is added, so file names can be
				// appended directly.
				dstDirectory = Variables.ReplaceEnvironmentSpecialFolders(dstDirectory);
	
				dstDirectory = Util.PathWithBackslash(dstDirectory);

				UC_NET_Log.LogMessage msg6 = null;
				// A missing source only creates the destination folder, which counts as success.
				bool dirOnly = !Directory.Exists(srcDirectory);
				if (dirOnly)
				{
					SetCurrentOperation(Properties.Resources.String_LOG_Create_Directory);
					msg6 = Log_NewAction("\r\n" + dstDirectory, true);
				}
				else
				{
					SetCurrentOperation(Properties.Resources.String_LOG_Copy_Directory);
					msg6 = Log_NewAction("\r\n" + srcDirectory + " >>> " + "\r\n" + dstDirectory, true);
				}

				// A destination that cannot be created ends this folder with an error, and its
				// files and subfolders are skipped.
				if (!Directory.Exists(dstDirectory))
				{
					try
					{
						Directory.CreateDirectory(dstDirectory);
					}
					catch (System.Exception ex)
					{
						msg6.SetResultERROR(String.Format(Properties.Resources.String_LOG_Create_Directory_Error, dstDirectory, ex.Message));
						GUI_ShowError(msg6);
						return;
					}
				}

				if (dirOnly) 
				{ 
					msg6.SetResultSUCCSEEDED(); 
					return;
				}

				// Files are copied before subfolders, each through ProcessFile.
				string[] files = Directory.GetFiles(srcDirectory);

				// Copy all the files & Replaces any files with the same name

				try
				{
					SetCurrentOperation(Properties.Resources.String_LOG_Copy_File);
					foreach (string file in files)
					{
						ProcessFile(file, dstDirectory);
						Application.DoEvents();
					}
				}
				finally
				{
					RestoreOperation();
				}		
				
				string[] directories = Directory.GetDirectories(srcDirectory);
				foreach (string subdirectory in directories)
				{
					// Example: destination \Temp\ and subfolder \Storage Card\Pics\2 give \Temp\2;
					// trailing separators are trimmed first, so no double backslash appears.
					ProcessDirectory(subdirectory, (dstDirectory.TrimEnd('/', Path.DirectorySeparatorChar)) + Path.DirectorySeparatorChar + Path.GetFileName(subdirectory));
				}
				// The folder reports success even if some files failed; those failures show as
				// their own errors.
				msg6.SetResultSUCCSEEDED();
			}
			finally
			{
				// Pops the label pushed at the top, also on the early returns; the file loop
				// pushed and popped its own.
				RestoreOperation();
			}
		}

		private void ProcessFile(string fileName, string copyToDir)
		{
			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_Copy_File);

				// The target folder plus the source's file name.
				string copyTo = Util.PathWithBackslash(copyToDir) + Path.GetFileName(fileName);
				// A file copied onto itself is skipped with a warning.
				if (copyTo == fileName) 
				{ 
					UC_NET_Log.LogMessage msg =Log_NewAction("\r\n" +fileName + " >>> "+ "\r\n" +copyTo, true);
					msg.SetResultWARNING(Properties.Resources.String_LOG_Copy_File_Same);
					GUI_ShowWarning(msg);
					return; 
				}

				// Copying to \pim.vol goes through the swap in Feature_CopyPimVol.
				if (copyTo == @"\pim.vol")
				{
					TaskWith2Params t = new TaskWith2Params(Properties.Resources.String_Copy_file);
					t.SrcPath = fileName;
					t.DstPath = copyTo;
					Feature_CopyPimVol(t);
				}
				else
				{
					UC_NET_Log.LogMessage msg =Log_NewAction("\r\n" +fileName + " >>> "+ "\r\n" +copyTo, true);
					try
					{
						// An existing destination is removed or renamed first, then Copy
						// overwrites.
						EnsureFileDoesNotExist(copyTo);
						File.Copy(fileName, copyTo, true);
						msg.SetResultSUCCSEEDED();
					}
					catch (System.Exception ex)
					{
						msg.SetResultERROR(ex.Message);
						GUI_ShowError(msg);
						return;
					}
				}
			}
			finally
			{
				RestoreOperation();
			}
		}

		/// <summary>
		/// Renames the file at t.DstPath to a temporary name, copies the source to the freed path,
		/// and lists the renamed file for deletion at next boot; returns true only then and sets
		/// bPimVolCopied_, so a later backup restore asks first.
		/// </summary>
		private bool Feature_CopyPimVol(TaskWith2Params t)
		{
			bool b = false;
			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_PimVol);
				UC_NET_Log.LogMessage msg4 = Log_NewAction(t.ToString(), true);

				// After a backup restore in this run the user must confirm; No logs a warning and
				// returns false.
				if (bPimBackupUsed_)
				{
					//! Dangerous action. Get user confirmation
					if (DialogResult.No == GUI_Util.MessageBoxYesNo(Properties.Resources.String_LOG_PimVol_WARNING))
					{
						msg4.SetResultWARNING(Properties.Resources.String_LOG_Canceled);
						GUI_ShowWarning(msg4);
						return b;
					}
				}

				try
				{//rename old pim.vol to new name
				
					string oldPath = t.DstPath;
					
					string newName = Util.GetTempFileName(oldPath);
										
					// Without a temporary name nothing is moved or copied.
					if (newName.Length > 0)
					{						
						FileInfo fi = new FileInfo(oldPath);
						fi.MoveTo(newName);

						//copy new PimVol
						File.Copy(t.SrcPath, t.DstPath,true);
						
						Schedule_DeleteNextBoot(newName);
						msg4.SetResultSUCCSEEDED();
						b = true;
						bPimVolCopied_ = true;
					}
					else
					{
						msg4.SetResultERROR(Properties.Resources.String_LOG_PimVol_Rename_Error);
						GUI_ShowError(msg4);
					}
				
				}
				catch (System.Exception ex)
				{
					msg4.SetResultERROR(ex.Message);
					GUI_ShowError(msg4);
				}
			}
			finally
			{
				RestoreOperation();
			}
			return b;
		}

		private int ProcessXDAUC(DirectoryInfo dirXDAUC)
		{
			// basePath_ is made rooted, so SD\UC becomes \SD\UC; every log line for this folder
			// carries it.
			basePath_ = dirXDAUC.ToString();
			if (!basePath_.StartsWith(@"\") && !basePath_.StartsWith("/")) { basePath_ = @"\" + basePath_; }

			// The folder's step count is returned, and CustomizeThread sums these to decide
			// whether anything was done.
			TaskList t = TaskList.GetTaskList(dirXDAUC);
			int ret = t.GetStepsCount();

			SetProgressBarAction(basePath_);
			// Sorted first, then run by kind in a fixed order: MSCR files, waited runs, plain
			// runs, XML, certificates, silent then manual CABs, registry backups before REG and
			// RGU imports, then folder copies, file copies, moves, deletes and shortcuts.
			t.SortTasks();				

			/// this order is strictly defined the customization process

			InstallMSCRs(t.mscrFiles);
			RunFiles(t.runWaitFiles, true);
			RunFiles(t.runFiles, false);
			InstallXMLs(t.xmlFiles);
			InstallCERTs(t.cerFiles);
			InstallCABs_silent(t.cabFiles);
			InstallCABs_manual(t.cabFilesManual);
			BackupREGs(t.backupRegKeysParams);
			InstallREGs(t.regFiles);
			InstallRGUs(t.rguFiles);

			Feature_CopyDirectories(t.copyDirectoriesParams);
			Feature_CopyFiles(t.copyFilesParams, false);
			Feature_CopyFiles(t.moveFilesParams, true);
			Feature_DeleteFiles(t.deleteFilesParams);
			Feature_CreateShortcuts(t.createShortcutsParams);
			
			// Only the first entry of pibFiles is used, and only after all other work in the
			// folder.
			if (t.pibFiles.Length > 0)
			{
				InstallPIB(t.pibFiles[0]);
			}
			if (t.bRefreshToday)
			{
				// Util.RefreshToday runs when the folder's task list sets bRefreshToday.
				Util.RefreshToday();
			}
			return ret;

		}// end of ProcessXDAUC

		private void InstallRGUs(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_RGUs);
				UC_NET_Log.LogMessage msg6 = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue, files.Length.ToString()), true);

				// Without the helper, one error is logged and the bar is stepped once per file, so
				// progress still matches the counted total.
				if (appFDCTaskManager_ == "")
				{
					msg6.SetResultERROR(Properties.Resources.String_LOG_RGUs_Error_TM);
					GUI_ShowError(msg6);
					for (int i=0;i<files.Length;i++)
					{
						StepProgressBar();
					}
					return;
				}

				for (int i=0; i<files.Length; i++)
				{
					UC_NET_Log.LogMessage msg7 = Log_NewAction(files[i], true);
					try
					{
						// Each file is copied to a temporary name made with "reg", and the helper
						// imports the copy with /silent; the finally removes the copy even when
						// the import fails.
						string newName = Util.GetTempFileName(files[i],"reg");
						if (newName.Length > 0)
						{						
							File.Copy(files[i],newName);
							try
							{
								int exitCode = 
									Run_Application(appFDCTaskManager_, newName + " /silent", false);
								
								if (exitCode == 0)
								{
									msg7.SetResultSUCCSEEDED();				
								}
								else
								{
									msg7.SetResultERROR(String.Format(Properties.Resources.String_LOG_Error_TM_Result, exitCode.ToString()));
									GUI_ShowError(msg7);
								}
							}
							finally 
							{
								EnsureFileDoesNotExist(newName);
							}
						}
						else
						{
							msg7.SetResultERROR(Properties.Resources.String_LOG_RGUs_Tmp_Error);
							GUI_ShowError(msg7);
						}
					}
					catch (System.Exception ex)
					{
						msg7.SetResultERROR(ex.ToString());
						GUI_ShowError(msg7);
					}
					StepProgressBar();
				}

			}
			finally 
			{
				RestoreOperation();
			}
		}

		/// <summary>
		/// Checks before the restore: the helper must be found, a pim.vol swap earlier in the run
		/// needs confirmation, and a running cprog.exe may be closed first and restarted with -n
		/// afterwards; the outer finally steps the bar once whatever happens.
		/// </summary>
		private void InstallPIB(string pibFileName)
		{
			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_PIB);
				
				UC_NET_Log.LogMessage msg6 = Log_NewAction(pibFileName, true);

				if (appPPCPimBackup_ == "")
				{
					msg6.SetResultERROR(Properties.Resources.String_LOG_PIB_PPCPimBackup_Error);
					GUI_ShowError(msg6);
					return;
				}        
				if (bPimVolCopied_)
				{
					//! Dangerous action. Get user confirmation
					if (DialogResult.No == GUI_Util.MessageBoxYesNo(Properties.Resources.String_LOG_PIB_PimVol_WARNING))
					{
						msg6.SetResultWARNING(Properties.Resources.String_LOG_Canceled);
						GUI_ShowWarning(msg6);
						return;
					}
				}

				
				DialogResult cprogResult = killCPROG();
				try
				{
					try
					{
					   int exitCode = Run_Application(appPPCPimBackup_, pibFileName, true);
						// Set even for a nonzero exit code, so a later pim.vol copy asks for
						// confirmation.
						bPimBackupUsed_ = true;
						if (exitCode == 0)
						{
							msg6.SetResultSUCCSEEDED();
						}
						else
						{
							msg6.SetResultWARNING(String.Format(Properties.Resources.String_LOG_PIB_WARNING, exitCode.ToString()));
							GUI_ShowWarning(msg6);
						}
					}
					catch (System.Exception ex)
					{
						msg6.SetResultERROR(ex.Message);
						GUI_ShowError(msg6);                    
					}
				}
				finally
				{
					if (cprogResult == DialogResult.Yes)
					{//restart cprog
						Process.Start("cprog.exe", "-n");		
					}
				}
			}
			finally
			{
				StepProgressBar();
				RestoreOperation();
			}
		}

		/// <summary>
		/// Each task exports registry key SrcPath to file DstPath through the helper's /regxpkey
		/// option; the file's folder is created first, and a missing key is a warning.
		/// </summary>
		private void BackupREGs(List <TaskWith2Params> tasks)
		{
			if (tasks == null) { return; }
			if (tasks.Count == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_Backup_REGs);
				UC_NET_Log.LogMessage msg6 = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue, tasks.Count.ToString()), true);

				if (appFDCTaskManager_ == "")
				{
					msg6.SetResultERROR(Properties.Resources.String_LOG_REGs_Error_TM2);
					GUI_ShowError(msg6);
					for (int i=0;i<tasks.Count;i++)
					{
						StepProgressBar();
					}
					return;
				}

				foreach(TaskWith2Params task in tasks)
				{
					UC_NET_Log.LogMessage msg7 = Log_NewAction(task.ToString(), true);
					try
					{
						if (RegUtil.keyExists(task.SrcPath))
						{
							string dir = Path.GetDirectoryName(task.DstPath);
							if (!Directory.Exists(dir))
							{
								try
								{
									Directory.CreateDirectory(dir);
								}
								catch (System.Exception ex)
								{
									msg7.SetResultERROR(String.Format(Properties.Resources.String_LOG_Create_Directory_Error, dir, ex.Message));
									GUI_ShowError(msg7);
									// continue skips the step at the end of the loop, so this
									// branch steps itself.
									StepProgressBar();
									continue;
								}
							}

							int exitCode = Run_Application(appFDCTaskManager_, "/regxpkey " + task.DstPath + " " + task.SrcPath, false);
							if (exitCode == 0)
							{
								msg7.SetResultSUCCSEEDED();				
							}
							else
							{
								msg7.SetResultERROR(String.Format(Properties.Resources.String_LOG_Error_TM_Result, exitCode.ToString()));
								GUI_ShowError(msg7);
							}
						}
						else
						{
							msg7.SetResultWARNING(Properties.Resources.String_Backup_RegKey_DOESNT_EXIST);
							GUI_ShowWarning(msg7);
						}
					}
					catch (System.Exception ex)
					{
						msg7.SetResultERROR(ex.ToString());
						GUI_ShowError(msg7);
					}
					StepProgressBar();
				}
			}
			finally 
			{
				RestoreOperation();
			}
		}


		private void InstallREGs(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_REGs);
				UC_NET_Log.LogMessage msg6 = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);

				if (appFDCTaskManager_ == "")
				{
					msg6.SetResultERROR(Properties.Resources.String_LOG_REGs_Error_TM);
					GUI_ShowError(msg6);
					for (int i=0;i<files.Length;i++)
					{
						StepProgressBar();
					}
					return;
				}

				for (int i=0; i<files.Length; i++)
				{
					UC_NET_Log.LogMessage msg7 = Log_NewAction(files[i], true);
					try
					{
						// Each file is imported in place by the helper with /silent; a nonzero
						// exit code is an error.
						int exitCode = Run_Application(appFDCTaskManager_, files[i] + " /silent", false);
						if (exitCode == 0)
						{
							msg7.SetResultSUCCSEEDED();				
						}
						else
						{
							msg7.SetResultERROR(String.Format(Properties.Resources.String_LOG_Error_TM_Result,exitCode.ToString()));
							GUI_ShowError(msg7);
						}
					}
					catch (System.Exception ex)
					{
						msg7.SetResultERROR(ex.ToString());
						GUI_ShowError(msg7);
					}
					StepProgressBar();
				}
			}
			finally 
			{
				RestoreOperation();
			}
		}

		private void InstallXMLs(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_XMLs);
				UC_NET_Log.LogMessage msg = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);
				// One XmlDocument is reused, and each Load replaces its content before it is
				// passed to ConfigurationManager.ProcessConfiguration.
				XmlDocument oXML = new XmlDocument();

				for (int i = 0; i < files.Length; i++)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(files[i], true);
					try
					{
						oXML.Load(files[i]); 
						ConfigurationManager.ProcessConfiguration(oXML, false);
						msg2.SetResultSUCCSEEDED();
					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.Message);
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
			}
			finally
			{
				RestoreOperation();
			}
		}

		private void InstallMSCRs(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }

			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_MSCRs);
				
				UC_NET_Log.LogMessage msg0 = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);

				for (int i = 0; i < files.Length; i++)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(files[i], true);
					try
					{
						// Each file is started as a program with no arguments and awaited; a
						// nonzero exit code is only a warning.
						int exitCode = Run_Application(files[i], "", false);
						if (exitCode == 0)
						{
							msg2.SetResultSUCCSEEDED();
						}
						else
						{
							msg2.SetResultWARNING(String.Format(Properties.Resources.String_LOG_MSCRs_WARNING,files[i], exitCode.ToString()));
							GUI_ShowWarning(msg2);
						}
					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.ToString());
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
			}
			finally
			{
				RestoreOperation();
			}
		}

		/// <summary>
		/// Returns None when cprog.exe is not running, otherwise the user's answer; only Yes kills
		/// it, and callers restart it only on Yes.
		/// </summary>
		private DialogResult killCPROG()
		{
			DialogResult res = DialogResult.None;
			if (ProcessExistsByName("cprog.exe"))
			{
				res = GUI_Util.MessageBoxYesNo(Properties.Resources.String_LOG_PIB_Cprog_WARNING);
			}

			if (DialogResult.Yes == res)
			{//KillProcess

				KillProcessByName("cprog.exe");

			}
			return res;
		}

		private void RunFiles(string[] files, bool bWait)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }

			try
			{
				if (bWait) 
				{
					SetCurrentOperation(Properties.Resources.String_LOG_RunWait);
				}
				else 
				{
					SetCurrentOperation(Properties.Resources.String_LOG_Run);
				}
				UC_NET_Log.LogMessage msg0 = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);

				for (int i = 0; i < files.Length; i++)
				{
					string sCmdLine = Variables.ReplaceEnvironmentSpecialFolders(files[i]);

					UC_NET_Log.LogMessage msg2 = Log_NewAction(sCmdLine, true);
					try
					{
						string sArguments = "";
						// A quoted command line is split at the closing quote. Example: "\A\b.exe"
						// -s gives program \A\b.exe and arguments " -s". An unquoted line, or one
						// without a closing quote, is used whole as the program with no arguments.
						if (sCmdLine.StartsWith(@""""))
						{
							int index = sCmdLine.IndexOf(@"""",1);
							if (index != -1)
							{
								if (index != sCmdLine.Length-1)
								{
									sArguments = sCmdLine.Substring(index+1);
								}
								sCmdLine = sCmdLine.Substring(1,index-1);
							}
						}

						if (bWait)
						{
							DialogResult res = DialogResult.None;
							try
							{
								// Running the backup helper from this list gets the same cprog.exe
								// prompt and restart as InstallPIB.
								if (Path.GetFileName(sCmdLine).ToLower() == "ppcpimbackup.exe")
								{
									res = killCPROG();
								}

								int exitCode = Run_Application(sCmdLine, sArguments, false);
								if (exitCode == 0)
								{
									msg2.SetResultSUCCSEEDED();
								}
								else
								{
									msg2.SetResultWARNING(String.Format(Properties.Resources.String_LOG_MSCRs_WARNING, sCmdLine, exitCode.ToString()));
									GUI_ShowWarning(msg2);
								}
							}
							finally
							{
								if (res == DialogResult.Yes)
								{//restart cprog
									Process.Start("cprog.exe", "-n");		
								}
							}
						}
						else
						{
							// Without waiting, success only means the process was started.
							Process p = Process.Start(sCmdLine, sArguments);
							if (p != null)
							{
								msg2.SetResultSUCCSEEDED();
							}
							else
							{
								msg2.SetResultERROR("");
								GUI_ShowError(msg2);
							}
						}

					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.ToString());
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
			}
			finally
			{
				RestoreOperation();
			}
		}
		private void InstallCERTs(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }
			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_CERTs);
				UC_NET_Log.LogMessage msg = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);

				for (int i = 0; i < files.Length; i++)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(files[i], true);
					try
					{
						// Certificates are installed by \windows\certinstaller.exe with /silent
						// followed by the file path.
						int exitCode = Run_Application(@"\windows\certinstaller.exe", "/silent " + files[i], false);
						if (exitCode == 0)
						{
							msg2.SetResultSUCCSEEDED();
						}
						else
						{
							msg2.SetResultERROR(String.Format(Properties.Resources.String_LOG_CERTs_ERROR,exitCode.ToString()));
							GUI_ShowError(msg2);
						}
					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.ToString());
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
			}
			finally
			{
				RestoreOperation();
			}
		}

		private void InstallCABs_silent(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }
			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_CAB_silent);
				UC_NET_Log.LogMessage msg = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);

				for (int i = 0; i < files.Length; i++)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(files[i], true);
					try
					{
						// The CAB path is quoted, and /nodelete and /silent are passed.
						int exitCode = Run_Application(@"\Windows\wceload.exe", "/nodelete /silent \"" + files[i] + "\"", false);
						if (exitCode == 0)
						{
							msg2.SetResultSUCCSEEDED();
						}
						else
						{
							msg2.SetResultERROR(String.Format(Properties.Resources.String_LOG_CAB_ERROR, exitCode.ToString()));
							GUI_ShowError(msg2);
						}
					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.ToString());
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
			}
			finally
			{
				RestoreOperation();
			}
		}

		private void InstallCABs_manual(string[] files)
		{
			if (files == null) { return; }
			if (files.Length == 0) { return; }
			try
			{
				SetCurrentOperation(Properties.Resources.String_LOG_CAB_Manual);
				UC_NET_Log.LogMessage msg = Log_NewAction(String.Format(Properties.Resources.String_LOG_Files_Queue,files.Length.ToString()), true);

				for (int i = 0; i < files.Length; i++)
				{
					UC_NET_Log.LogMessage msg2 = Log_NewAction(files[i], true);
					try
					{
						// Differs from the silent list only by leaving out /silent.
						int exitCode = Run_Application(@"\Windows\wceload.exe", "/nodelete \"" + files[i] + "\"", false);
						if (exitCode == 0)
						{
							msg2.SetResultSUCCSEEDED();
						}
						else
						{
							msg2.SetResultERROR(String.Format(Properties.Resources.String_LOG_CAB_ERROR,exitCode.ToString()));
							GUI_ShowError(msg2);
						}
					}
					catch (System.Exception ex)
					{
						msg2.SetResultERROR(ex.ToString());
						GUI_ShowError(msg2);
					}
					StepProgressBar();
				}
			}
			finally
			{
				RestoreOperation();
			}
		}

		#region Process Watcher Functions
		/// <summary>
		/// Takes a process snapshot, walks it with Process32First and Process32Next, and closes it;
		/// any exception gives an empty list.
		/// </summary>
		private List <ProcessItem> GetProcesses()
		{
			List <ProcessItem> processes = new List <ProcessItem>();

			try
			{

				IntPtr hSnapshot = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS | TH32CS_SNAPNOHEAPS, 0);

				if (hSnapshot != INVALID_HANDLE_VALUE)
				{
					PROCESSENTRY32 procInfo = new PROCESSENTRY32();
					// The marshalled size must be in dwSize before the first call.
					procInfo.dwSize = (uint)Marshal.SizeOf(procInfo);

					if (Process32First(hSnapshot, ref procInfo))
					{
						do 
						{
							//handle this one from snapshot here
							processes.Add(
								new ProcessItem { 
													ExePath = GetProcessPathname(procInfo.th32ProcessID),  
													ProcessId = procInfo.th32ProcessID, 
													SlotNumber="1",
													ExeFilename = procInfo.szExeFile
												}
							
							);
						} while (Process32Next(hSnapshot, ref procInfo));					
					}

					CloseToolhelp32Snapshot(hSnapshot);
				}
			}
			catch (System.Exception )
			{
				return new List <ProcessItem>();//empty
			}
			return processes;
		}

		public string GetProcessPathname(uint procId)
		{		
			// Calls GetModuleFileName with the process id and a buffer of capacity 1024, and
			// returns whatever the buffer then holds.
			StringBuilder path = new StringBuilder(1024);
			GetModuleFileName(procId, path, path.Capacity);
			return path.ToString();
		}

		/// <summary>
		/// Opens the process, terminates it with exit code 1 and closes the handle; returns whether
		/// termination reported success, and false on any exception.
		/// </summary>
		public bool KillProcess(uint procId)
		{
			//To terminate process forcefully with exit code, 1
			bool b = false;
			try
			{
				IntPtr processHandle = OpenProcess(0, false, procId);

				if (processHandle != INVALID_HANDLE_VALUE)
				{
					b = TerminateProcess(processHandle, 1);
					CloseHandle(processHandle);
				}
			}
			catch (System.Exception )
			{
			}
			return b;
		}

		/// <summary>
		/// Case-insensitive match on the snapshot's executable name only, not the full path.
		/// </summary>
		private bool ProcessExistsByName(string strName)
		{
			List <ProcessItem> processes = GetProcesses();
			foreach (ProcessItem process in processes)
			{
				if (process.ExeFilename.ToLower() == strName.ToLower())
				{
					return true;
				}
			}
			return false;
		}

		private bool KillProcessByName(string strName)
		{
			bool b = false;
			List <ProcessItem> processes = GetProcesses();
			foreach (ProcessItem process in processes)
			{
				if (process.ExeFilename.ToLower() == strName.ToLower())
				{
					// Each match is hit ten times, 10 ms apart; the result is true if any attempt
					// succeeded.
					for(int i=0;i<10;i++)
					{
						bool killed = KillProcess(process.ProcessId);
						if (!b) { b = killed;}
						Thread.Sleep(10);
					}
				}
			}
			return b;
		}
        #endregion
		#endregion

		#region End Log, Save to File
		/// <summary>
		/// Called from the worker's finally block; the final log lines are added before log_.Stop,
		/// and the save message comes after the save, so it shows on screen but not in the file.
		/// </summary>
		public void StopLogAndSaveIt()
		{
			SetCurrentOperation(Properties.Resources.String_LOG_Completed);
			Log_NewAction(Properties.Resources.String_LOG_Finished, true);
			log_.Stop();

			//
			//Save Log to UC_NET_LOG.txt
			//

			string fileName = basePathXDAUC_;
			// Example: root SD\UC gives \SD\UC\UC_NET_LOG.txt.
			if (!fileName.StartsWith(@"\") && !fileName.StartsWith("/")) { fileName = Path.DirectorySeparatorChar + fileName; }
			if (!fileName.EndsWith(@"" + Path.DirectorySeparatorChar)) { fileName = fileName + @"" + Path.DirectorySeparatorChar; }
			fileName = fileName + "UC_NET_LOG.txt";
			// An old log is removed or renamed first; if it is still there, the names
			// UC_NET_LOG(0).txt, UC_NET_LOG(1).txt and so on are tried until one is free.
			EnsureFileDoesNotExist(fileName);
			int count = 0;
			while (File.Exists(fileName))
			{
				fileName = @"UC_NET_LOG(" + count.ToString() + ").txt";
				count = count + 1;
			}

			if (log_.Save(fileName))
			{
				logFileName_ = fileName;
				Log_NewAction(String.Format(Properties.Resources.String_LOG_Saved,fileName), true);
			}
			else
			{
				Log_NewAction(String.Format(Properties.Resources.String_LOG_Save_ERROR,fileName), true);
			}
			// The log is emptied once it has been saved.
			log_.Clear();
		}
		#endregion
		/// 
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only the designer container is disposed here; the list control is disposed in
			// frm_Closed.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuCancel = new System.Windows.Forms.MenuItem();
			this.mnuPause = new System.Windows.Forms.MenuItem();
			this.mnuAbort = new System.Windows.Forms.MenuItem();
			this.menuItem_ShowLog = new System.Windows.Forms.MenuItem();
			//
			this.mainMenu1.MenuItems.Add(mnuCancel);
			this.mainMenu1.MenuItems.Add(mnuPause);
			//
			this.itmErrors = new BribeRia.SenseSDK.SensePanelMoreItem("Errors");
			this.itmWarnings = new BribeRia.SenseSDK.SensePanelMoreItem("Warnings");
			this.itmProgressBar = new BribeRia.SenseSDK.SensePanelTrackbarItem("ProgressBar1");
			//
			this.SuspendLayout();

			//
			// Notes
			//
			this.textAction = GUI_Util.CreateMultiLineTextboxRO(Properties.Resources.String_Textbox_Action_Label,100);
			this.textErrors = GUI_Util.CreateMultiLineTextboxRO(Properties.Resources.String_Textbox_Errors_Label, 220);
			this.textWarnings = GUI_Util.CreateMultiLineTextboxRO(Properties.Resources.String_Textbox_Warnings_Label, 220);
			// 
			// mnuCancel
			// 
			this.mnuCancel.Text = Properties.Resources.String_Menu_TaskManager;//"Task Manager";
			this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);
			// 
			// mnuPause
			// 
			this.mnuPause.Text = Properties.Resources.String_Menu_Pause;//"Pause";
			this.mnuPause.Click += new EventHandler(this.mnuPause_Click);
			//
			// Menu Item Show Log
			//
			this.menuItem_ShowLog.Text = Properties.Resources.String_SoftButton_LOG;//"LOG";
			this.menuItem_ShowLog.Click += new System.EventHandler(this.menuItem_ShowLog_Click);
					
			//Add A Sense-enabled Toolbar
			senseHeaderCtrl = GUI_Util.CreateHeader();

			//
			// Create the Sense Enabled List Control
			//
			senseListCtrl = GUI_Util.CreateListControl();

			//
			// connect
			//////////////////////////////////
			this.Load += new System.EventHandler(this.frm_Load);
			this.Closed += new System.EventHandler(this.frm_Closed);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.frm_Closing);
			
			//
			// Adding Control to Form
			//
			this.Menu = this.mainMenu1;
			this.Text = Properties.Resources.String_APP_NAME;
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.ControlBox = false;
			this.Controls.Add(this.senseListCtrl);
			this.Controls.Add(this.senseHeaderCtrl);

			this.ResumeLayout(false);
		}
		#endregion
	}
}
