/*
 * Builds the main window of a customization tool, where the user picks a folder, sets a Portable
 * switch and starts a customization run on that folder. Init fills the folder combo from registry
 * settings and storage cards, and the last folder added becomes the selected one. frm_Load then
 * places the combo, the buttons and the switch into the Sense list. Customizing may first ask for
 * groups, then hands the folder, the chosen group files and the option flags to a progress dialog
 * and keeps its log file name for the Show Log menu. In chef mode, registry values lock the
 * folder, the Portable switch and optionally the exit.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Windows.Forms;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Microsoft.Win32;
namespace UC_NET
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Stays true only if the registry gives a chef folder; Init clears it otherwise, so the
        /// progress dialog gets the final mode.
        /// </summary>
        private bool bChefCustomizationMode_;
        /// <summary>
        /// Only chef mode sets this from the registry; it is passed to the progress dialog.
        /// </summary>
        private bool bDisableFinalMessage_; // Don't show dialog at the end

        /// <summary>
        /// Chef entry point; Init decides whether chef mode really holds.
        /// </summary>
        public Form1(bool bChef)
        {
            bChefCustomizationMode_ = bChef;
            Init();
        }

        public Form1(string selectThisFolder)
        {
            // Stored before Init because Init adds it last, which makes it the selected folder.
            selectThisFolder_ = selectThisFolder;
            Init();
        }

        private void Init()
        {
            // InitializeComponent must run before the chef branch, because that branch changes the
            // menu items, the switch and the combo it creates.
            Util.CheckSecurityIsRelaxed();
            InitializeComponent();
            bool bInit = false;
            if (bChefCustomizationMode_)
            {
                // Check if ChefCustomization folder exists.
                string strChefFolder = Variables.ReplaceEnvironmentSpecialFolders(RegUtil.Reg_GetString(Registry.LocalMachine, "Software\\XDA\\ChefCustomization", "Folder"));
                // An empty folder value means chef mode is not set up, so the normal folder scan
                // runs instead.
                if (strChefFolder.Length > 0)
                {
                    // Registry values here are unboxed as int, so they are expected as DWORDs. A
                    // missing Portable value keeps the ON default set in InitializeComponent.
                    object objChefPortable = RegUtil.Reg_GetValue(Registry.LocalMachine, "Software\\XDA\\ChefCustomization", "Portable");
                    if (objChefPortable != null)
                        SetPortableMode((int)objChefPortable == 0 ? false : true);
                    itmOnOffPortable.Enabled = false; // Dont allow to edit Portable value in Chef Mode
                    object objChefDisableExit = RegUtil.Reg_GetValue(Registry.LocalMachine, "Software\\XDA\\ChefCustomization", "DisableExit");
                    if ((objChefDisableExit != null) && ((int)objChefDisableExit != 0))
                    {
                        // Exit is locked only when the chef folder exists, so a bad setting cannot
                        // leave the user with no way out.
                        if (System.IO.Directory.Exists(strChefFolder))
                        {
                            menuItem_EXIT.Enabled = false;
                            this.ControlBox = false;
                        }
                    }
                    object objChefDisableFinalMessage = RegUtil.Reg_GetValue(Registry.LocalMachine, "Software\\XDA\\ChefCustomization", "DisableFinalMessage");
                    if (objChefDisableFinalMessage != null)
                        bDisableFinalMessage_ = ((int)objChefDisableFinalMessage == 0 ? false : true);

                    // The chef folder becomes the only selectable entry, because the combo and the
                    // browse button are then disabled.
                    AddFolderToComboBox(strChefFolder);
                    comboFolders.Enabled = false;
                    btnSelectFolder.Enabled = false;
                    btnSelectFolder.Visible = false;
                    bInit = true;
                }
            }
            if (!bInit)
            {
                // Reached also when the chef constructor was used but no chef folder was found.
                bChefCustomizationMode_ = false;
                // Check storage folders.
                FindXDAUCPathOnCard(RegUtil.Reg_GetString(Registry.LocalMachine, "System\\StorageManager\\Profiles\\SDMemory", "Folder"));
                FindXDAUCPathOnCard(RegUtil.Reg_GetString(Registry.LocalMachine, "System\\StorageManager\\Profiles\\MoviNand", "Folder"));
                FindXDAUCPathOnCard(RegUtil.Reg_GetString(Registry.LocalMachine, "System\\StorageManager\\Profiles\\INAND", "Folder"));
                // The application folder is offered too, except when the tool runs from \Windows.
                if (Util.GetAppFolder() != "\\Windows")
                    AddFolderToComboBox(Util.GetAppFolder());
            }
            if (selectThisFolder_ != string.Empty)
                AddFolderToComboBox(selectThisFolder_);
        }

        private void frm_Load(object sender, EventArgs e)
        {
            this.BackColor = BribeRia.SenseSDK.DrawingCE.SenseColors.List_Background;

            senseListCtrl.BeginUpdate();
            // Items show in the order added: folder divider, combo, browse button, options
            // divider, Portable switch, customize divider, customize button.
            senseListCtrl.AddItem(new SensePanelDividerItem("DividerItem", Properties.Resources.String_Divider_XDA_UC_Folder));
            senseListCtrl.AddItem(comboFolders);
            // The handler is attached only here, after Init has already chosen folders. The
            // explicit call at the end then shows the welcome message for the first selection
            // exactly once.
            comboFolders.OnSelectedIndexChanged += new SensePanelComboItem.SelectedIndexChangedEventHandler(OnComboSelectedIndexChanged);

            btnSelectFolder.Text = Properties.Resources.String_Button_Browse;
            btnSelectFolder.OnClick += new SensePanelButtonItem.ClickEventHandler(setFolder_Click);
            senseListCtrl.AddItem(btnSelectFolder);

            senseListCtrl.AddItem(new SensePanelDividerItem("DividerItem2", Properties.Resources.String_Divider_Options));
            itmOnOffPortable.ButtonAnimation = true;
            itmOnOffPortable.ProcessEntireButton = false; // Do not toggle when the full button is pressed, must be only in the Portable label
            itmOnOffPortable.OnStatusChanged += new SensePanelOnOffItem.StatusEventHandler(OnPortableChanged);

            senseListCtrl.AddItem(itmOnOffPortable);
            senseListCtrl.AddItem(new SensePanelDividerItem("DividerItem3", Properties.Resources.String_Divider_Customize));

            SensePanelButtonItem btn = new SensePanelButtonItem("ButtonCustomize");
            btn.Text = Properties.Resources.String_Button_Customize ;
            btn.ShowSeparator = false;
            btn.OnClick += new SensePanelButtonItem.ClickEventHandler(btnCustomize_Click);
            senseListCtrl.AddItem(btn);
            senseListCtrl.EndUpdate();

            ShowWelcomeMessage();
        }

        private void frm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Unhooked first so that clearing the list below cannot trigger a welcome message
            // while the form closes.
            comboFolders.OnSelectedIndexChanged -= new SensePanelComboItem.SelectedIndexChangedEventHandler(OnComboSelectedIndexChanged);
            senseListCtrl.Clear(); // Avoid Dispose to be called twice in items
        }

        private void frm_Closed(object sender, EventArgs e)
        {
            // Disposed in Closed, after Closing has emptied the list, so items are not disposed
            // again.
            senseListCtrl.Dispose();
        }

        private void SetPortableMode(bool val)
        {
            // Also called from InitializeComponent to set the default (ON) before the registry or
            // the user changes it.
            itmOnOffPortable.PrimaryText = Properties.Resources.String_OnOff_Portable;
            if (val)
            {
                itmOnOffPortable.Status = ItemStatus.isON;
                itmOnOffPortable.SecondaryText = Properties.Resources.String_OnOff_Portable_On;
            }
            else
            {
                itmOnOffPortable.Status = ItemStatus.isOFF;
                itmOnOffPortable.SecondaryText = Properties.Resources.String_OnOff_Portable_Off;
            }
        }

        private void OnPortableChanged(object Sender, ItemStatus Status)
        {
            SensePanelOnOffItem _sender = Sender as SensePanelOnOffItem;
            // The status comes from the sender, not from the event argument, and only the
            // secondary text follows it.
            SetPortableMode(_sender.Status.Equals(ItemStatus.isON));
        }

        private string GetSelectedFolder()
        {
            string strFolder = "";
            // With no valid selection the folder is an empty string, which is still passed through
            // PathWithBackslash.
            if ((comboFolders.SelectedIndex >= 0) && (comboFolders.Items.Count > comboFolders.SelectedIndex))
                strFolder = comboFolders.Items[comboFolders.SelectedIndex].Text;
            // The result is used as a prefix for file names, as the welcome message file name is
            // appended directly.
            return Util.PathWithBackslash(strFolder);
        }

        private void ShowWelcomeMessage() 
        {
            string sText = Util.ReadTextFileAsOneString(GetSelectedFolder() + "UC_NET_WelcomeMessage.txt");
            // Nothing is shown when the read text is empty.
            if (sText.Length > 0)
                GUI_Util.MessageBox(sText);
        }

        private void OnComboSelectedIndexChanged(object Sender, int Index)
        {
            ShowWelcomeMessage();   
        }

        private void FindXDAUCPathOnCard(string pathCard)
        {
            // An empty string means the registry has no folder for that storage profile, so it is
            // skipped.
            if (pathCard.Length > 0)
            {
                 // For example, a card folder "\Storage Card" becomes "\Storage Card\XDA_UC". It
                 // is added only if that directory exists.
                 string pathXDAUCOnCard = Util.PathWithBackslash(pathCard) + "XDA_UC";
                 if (System.IO.Directory.Exists(pathXDAUCOnCard))
                     AddFolderToComboBox(pathXDAUCOnCard);
            }
        }

        private void AddFolderToComboBox(string folder)
        {
            // Case-insensitive search; n ends equal to Items.Count when no match is found.
            int n = 0;
            foreach (SensePanelComboItem.Item item in comboFolders.Items)
            {
                if (item.Value.ToString().ToLower() == folder.ToLower())
                    break;

                n++;
            }

            // For example, with items "\A" and "\B", adding "\b" matches at n = 1 and selects it
            // without making a duplicate.
            if (n < comboFolders.Items.Count) // Exists
                comboFolders.SelectedIndex = n;
            else
            {
                comboFolders.Items.Add(new SensePanelComboItem.Item(folder, folder));
                comboFolders.SelectedIndex = comboFolders.Items.Count - 1;
            }
        }

        private void menuItem_About_UC_NET_Click(object sender, EventArgs e)
        {
            GUI_Util.MessageBox(string.Format("{0} v{1}\r\nCopyright © 2010 by welrelin\r\n\r\nbased on XDA_UC by Rentevel.", Properties.Resources.String_APP_NAME, Util.AppVersion()));
        }
        
        private void menuItem_AboutSDK_Click(object sender, EventArgs e)
        {
            SenseAboutBox.Show();
        }

        //
        // Customize clicked.
        //
        private void menuItem_Customize_Click(object sender, System.EventArgs e)
        {
            // The menu command and the list button share one handler.
            btnCustomize_Click(sender);
        }

        //
        // Customize clicked.
        //
        private void btnCustomize_Click(object sender)
        {
            string pathFolder = GetSelectedFolder();

            if (!System.IO.Directory.Exists(GetSelectedFolder()))
            {
                // The form stays open so the user can choose another folder.
                GUI_Util.MessageBox(string.Format(Properties.Resources.String_ERROR_Folder_Doesnt_Exists, pathFolder));
                // Dont close dialog
            }
            else
            {
                List<string> groupFiles = null;
                // groupFiles stays null when the folder has no groups, and is passed that way to
                // the progress dialog.
                if (FormGroups.FolderHasGroups(pathFolder))
                {
                    FormGroups frmGroups = new FormGroups(pathFolder, true);
                    try
                    {
                        frmGroups.ShowDialog();
                        groupFiles = FormGroups.GetResults();
                        frmGroups.Dispose();
                        frmGroups = null;
                    }
                    catch (Exception) { }
                    // A failed or cancelled group dialog leaves no files, so customization stops
                    // and the main form stays open.
                    if ((groupFiles == null) || (groupFiles.Count == 0))
                        return; // Dont continue nor close dialog
                }

                // Group results are held statically by FormGroups and must be read before they are
                // cleared here.
                FormGroups.ClearResults();
                FormCustomizationProgress frmProgress = new FormCustomizationProgress(bChefCustomizationMode_, pathFolder, groupFiles, itmOnOffPortable.Status == ItemStatus.isON, bDisableFinalMessage_);
                try
                {
                    frmProgress.ShowDialog();
                    // The progress window's Application.Exit ends the chef run; under Mono it ends
                    // only the dialog's loop and leaves Program.Main waiting, so the run ends here.
                    if (bChefCustomizationMode_) Environment.Exit(0);
                }
                catch (Exception)
                {
                }
                // Read even if ShowDialog threw. An empty name keeps Show Log disabled.
                logFileName_ = frmProgress.logFileName_;
                frmProgress.Dispose();
                menuItem_ShowLog.Enabled = logFileName_.Length > 0;
           }

        }
       
        //
        // Folder clicked.
        //
        private void setFolder_Click(object sender)
        {
            OpenFolderDialog fp = new OpenFolderDialog();
            try
            {
                fp.ShowDialog();
            }
            catch (Exception)
            { }
            // An empty path means the dialog gave no folder; any other path is added or
            // reselected.
            if (fp.strPath_ != string.Empty)
                AddFolderToComboBox(fp.strPath_);
        }

        /// <summary>
        /// These hide the inherited members with public ones that just run the base form painting.
        /// </summary>
        new public void InvokePaint(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaint(e);
        }


        new public void InvokePaintBackground(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaintBackground(e);
        }

        private void menuItem_EXIT_Click(object sender, EventArgs e)
        {
            // Application.Exit follows Close so the whole message loop ends, not just this form.
            Close();
            Application.Exit();
        }

        private void menuItem_About_WWW_Click(object sender, EventArgs e)
        {
           System.Diagnostics.Process.Start( "http://forum.xda-developers.com/showthread.php?t=709557", "");
        }

        private void menuItem_ShowLog_Click(object sender, EventArgs e)
        {
            Util.ShowLog(logFileName_);
        }

        private void menuItem_Shortcut_Click(object sender, EventArgs e)
        {
            string pathFolder = GetSelectedFolder();
            // The trailing separator is removed so that GetFileName returns the last folder name;
            // "\Storage Card\XDA_UC\" gives "XDA_UC".
            pathFolder = pathFolder.TrimEnd(new char[] { System.IO.Path.DirectorySeparatorChar });
            string folderName = System.IO.Path.GetFileName(pathFolder);

            string lnkFile = "Environment.SpecialFolder.Programs\\UC_NET " + folderName + ".lnk";
            // The shortcut starts this executable with /base= set to the folder, both quoted so
            // paths with spaces stay whole.
            string parameters = "\"" + System.Reflection.Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName + "\" /base=\"" + pathFolder + "\"";
            FormCustomizationProgress.CreateShortcut( lnkFile, parameters);
        }
	}
}
