/*
 * Builds a checklist of group folders found under a base folder and keeps the user's choices in a
 * static dictionary that outlives the form. The constructor scans the base folder through
 * readFolder and createItemFromFolder, so the items exist before Load puts them into the list
 * control and SetSelection can preset their check marks. On closing, OK copies each item's path
 * and checked state into the shared dictionary, while Cancel empties it; callers then read the
 * checked paths with GetResults. FolderHasGroups runs the same scan in a test mode that stops at
 * the first match.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;

namespace UC_NET
{
	public class FormGroups : System.Windows.Forms.Form
	{
		private   bool cancelPressed_ = false;

        private string basePath_ = string.Empty;
        private List<SensePanelCheckboxItem> subdirectoryEntries_ = new List<SensePanelCheckboxItem>();

        /// <summary>
        /// Static, so every instance of the form and the static result methods share one lock
        /// around values_.
        /// </summary>
        private static object lockThis_ = new object();
        /// <summary>
        /// Maps an item's full folder path to whether it was checked. Entries are dropped only by
        /// ClearResults, so OK results from earlier dialogs remain and a path written again is
        /// overwritten.
        /// </summary>
        private static Dictionary<string, bool> values_ = new Dictionary<string, bool>();

        private bool bShowBase_ = true;
		public FormGroups(string basePath, bool bShowBase)
		{
			InitializeComponent();

            cancelPressed_ = false;
			basePath_ = basePath;
			bShowBase_ = bShowBase;

            // Scanning in the constructor rather than in Load lets SetSelection be called before
            // the form is shown.
            subdirectoryEntries_ = readFolder(basePath_, false, bShowBase_);
        }

		private void frm_Load(object sender, EventArgs e)
		{
            BackColor = SenseColors.List_Background;

            senseListCtrl.BeginUpdate();
            
            lock (lockThis_)
            {
                foreach (SensePanelCheckboxItem item in subdirectoryEntries_)
                {
                    string dir = item.Tag.ToString();
                    senseListCtrl.AddItem(item);
                }
            }

            senseListCtrl.EndUpdate();
		}

		/// <summary>
		/// Unchecks every item, then checks each item whose Tag, the folder's full path, equals one
		/// of the given folders ignoring case. Folders that match no item are ignored, and because
		/// only Off items are switched, duplicates in the list change nothing.
		/// </summary>
		public void SetSelection(List<string> folders)
		{
            //clear all..
            foreach (SensePanelCheckboxItem item in subdirectoryEntries_)
            {
                item.Status = ItemStatus.Off;
            }

            string folderLower;
            foreach (string folder in folders)
            {
                folderLower = folder.ToLower();
                foreach (SensePanelCheckboxItem item in subdirectoryEntries_)
                {
                    if (item.Status == ItemStatus.Off && 
                        item.Tag.ToString().ToLower() == folderLower
                        )
                    {
                        item.Status = ItemStatus.On;
                    }
                }
            }
		}		

        private void frm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Cancel discards all stored results, including those left by earlier dialogs. OK
            // writes every item, checked or not, so an unchecked path is stored as false and
            // GetResults leaves it out.
            if (cancelPressed_)
            {
                FormGroups.ClearResults(); //no result
            }
            else
            {
                //add the results to the property collection

                foreach (SensePanelCheckboxItem item in subdirectoryEntries_)
                {
                    lock (lockThis_)
                    {
                        FormGroups.AddFolder(item.Tag.ToString(), item.Status == ItemStatus.On);
                    }
                }
            }

            subdirectoryEntries_.Clear();
            senseListCtrl.Clear();
        }

		private void frm_Closed(object sender, System.EventArgs e)
		{
            senseListCtrl.Dispose();
		}

		private void mnuOK_Click(object sender, EventArgs e)
		{
			Close();
        }

		private void mnuCancel_Click(object sender, EventArgs e)
		{
            cancelPressed_ = true;
			Close();
		}

		private static void SetItemIcon(SensePanelCheckboxItem itm, string fileName)
		{
			try 
			{
				if (System.IO.File.Exists(fileName))
				{
					
					// The limit is the item height minus 5. For a height of 40 that is 35, so a
					// 32x32 image is used as is, while a 48x40 image becomes 35x35 because both
					// sides are set to the limit. Any error is swallowed and the item simply has
					// no icon.
					int iconSize = itm.Height - 4 - 1;

					Microsoft.Drawing.IImage img = GUI_Util.GetIImageFromFile(fileName);
                    if (img != null)
					{
						Size sz = Size.Empty;
						img.GetPhysicalDimension(ref sz);

						if (sz.Height <= iconSize && sz.Width <= iconSize) //no resize needed..
						{
							itm.IThumbnail = img;
						}
						else
						{                        
							Size newSize = sz;
							newSize.Height = newSize.Width = iconSize;

							using (Bitmap bmp = new Bitmap(fileName))
								itm.Thumbnail = GUI_Util.ResizePicture(bmp, newSize);
						}
					}
				}
			}
			catch (Exception ex2)
			{
			}
        }


		/// <summary>
		/// Returns null unless the directory exists, Util.IsEmptyXDAUC is false for it, and it is
		/// forced, holds a UC_NET_Group.txt file, or has a name starting with uc_net_group in any
		/// case. With bReadFiles the text file's first line is the label and the second the
		/// comment; a blank or missing label falls back to strFolder.
		/// </summary>
		private static SensePanelCheckboxItem createItemFromFolder(
            string strFolder, string fullPath,
            int nSubDir, bool bForce, bool bReadFiles
            )
		{
			SensePanelCheckboxItem itm = null;

			if (System.IO.Directory.Exists(fullPath))
			{
				string fileName = Util.PathWithBackslash(fullPath) + "UC_NET_Group.txt";
				bool fileNotExists = !System.IO.File.Exists(fileName);

				if (fileNotExists && strFolder.ToLower().StartsWith("uc_net_group")) fileNotExists = false;
				
				if (bForce || !fileNotExists)
				{
					if (!Util.IsEmptyXDAUC(fullPath))
					{
						string[] list = bReadFiles ? Util.ReadTextFile(fileName) : new string[] {};

						string itemLabel = list.Length > 0 ? list[0] : strFolder;
						string itemComment = list.Length > 1 ? list[1] : string.Empty;

                        itemLabel = itemLabel.Trim();
                        if (itemLabel.Length == 0) itemLabel = strFolder;

						// The 0# format pads to two digits: 1 gives CheckItem01, 12 gives
						// CheckItem12, and the base folder's 0 gives CheckItem00.
						itm = new SensePanelCheckboxItem("CheckItem" + nSubDir.ToString("0#"));
						itm.ButtonAnimation = true;
						itm.ProcessEntireButton = true;

						itm.PrimaryText = itemLabel;
						itm.Enabled = true;
						itm.Status = ItemStatus.On;

                        if (list.Length > 2)
						{
                            string itemEnabled = list[2]; //if the 3rd row of the group file is "Off", the item starts unchecked
                            if (itemEnabled.ToLower().Trim() == "off")
                            {
                                itm.Status = ItemStatus.Off;
                            }
						}

						if (bReadFiles)
						{
							SetItemIcon(itm, Util.PathWithBackslash(fullPath) + "UC_NET_Group.png");
						}

						// This full path is the key that SetSelection matches and that frm_Closing
						// stores in the results.
						itm.Tag = fullPath;

                        if (itemComment != string.Empty)
                        {
                            itm.SecondaryText = itemComment.Trim();
                        }
					}
				}
			}

            return itm;
		}

        /// <summary>
        /// Subfolders are sorted by path and counted only when accepted, so item names stay
        /// consecutive. In test mode no group files are read, the loop stops at the first group
        /// found, and the base folder is never added. Otherwise bShowBase appends the base folder
        /// last as a forced item.
        /// </summary>
        private static List<SensePanelCheckboxItem> readFolder(string baseFolder, bool bTestOnly, bool bShowBase)
		{
			List<SensePanelCheckboxItem> ret = new List<SensePanelCheckboxItem>();

			string fullPath, strFolder;
			string[] dirs = System.IO.Directory.GetDirectories(baseFolder);
			Array.Sort(dirs);

			int nSubDir = 1;
			foreach (string dir in dirs)
			{
				fullPath = dir;
				fullPath = fullPath.TrimEnd(System.IO.Path.DirectorySeparatorChar);
				strFolder = System.IO.Path.GetFileName(fullPath);
                
                SensePanelCheckboxItem itm = createItemFromFolder(strFolder, dir, nSubDir, false, !bTestOnly);
                if (itm != null)
                {
                    nSubDir++;
                    ret.Add(itm);
                    if (bTestOnly) break; //!!! PERFORMANCE!
                }
			}

            if (!bTestOnly)
            {
                if (bShowBase)
                {
                    // For the base folder strFolder is the whole base path, so the name prefix
                    // test and the fallback label both use that path.
                    SensePanelCheckboxItem itm = createItemFromFolder(baseFolder, baseFolder, 0, true, true);
                    if (itm != null) ret.Add(itm);
				}
			}

			return ret;
		}

        private static void AddFolder(string path, bool enabled)
        {
            lock (lockThis_)
            {
                FormGroups.values_[path] = enabled;
            }
        }

        public static void ClearResults()
        {
            lock (lockThis_)
            {
                FormGroups.values_ = new Dictionary<string, bool>();
            }
        }
        /// <summary>
        /// Returns only the paths stored as checked, read under the lock.
        /// </summary>
        public static List<String> GetResults()
        {
            List<String> ret = new List<string>();

            lock (lockThis_)
            {
                foreach (KeyValuePair<string, bool> kvp in FormGroups.values_)
                {
                    if (kvp.Value) ret.Add(kvp.Key); //add only enabled keys..
                }
            }

            return ret;
        }
        /// <summary>
        /// True when at least one subfolder qualifies as a group.
        /// </summary>
        public static bool FolderHasGroups(string baseFolder)
        {
            List<SensePanelCheckboxItem> list = readFolder(baseFolder, true, false);
            return list.Count > 0;
        }


		#region Windows Forms Designer generated code for the FormGroups class 
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}

		private MainMenu mainMenu1;
        private BribeRia.SenseSDK.SenseListControl senseListCtrl;
        private BribeRia.SenseSDK.SenseHeaderControl senseHeaderCtrl;
        private MenuItem mnuOK;
        private MenuItem mnuCancel;

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuOK = new System.Windows.Forms.MenuItem();
			this.mnuCancel = new System.Windows.Forms.MenuItem();

			this.SuspendLayout();

			this.mainMenu1.MenuItems.Add(this.mnuOK);
			this.mainMenu1.MenuItems.Add(this.mnuCancel);
			
			this.mnuOK.Text = Properties.Resources.String_SoftButton_OK;
			this.mnuOK.Click += new EventHandler(this.mnuOK_Click);

			this.mnuCancel.Text = Properties.Resources.String_Menu_Cancel;
			this.mnuCancel.Click += new EventHandler(this.mnuCancel_Click);
            
            this.senseHeaderCtrl = GUI_Util.CreateHeader();
            this.senseListCtrl = GUI_Util.CreateListControl();

			this.Load += new System.EventHandler(this.frm_Load);
			this.Closed += new System.EventHandler(this.frm_Closed);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.frm_Closing);

			this.Menu = this.mainMenu1;
			
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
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
