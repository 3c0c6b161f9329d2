/*
 * Lets the user pick a folder by drilling down from the file system root and returns the choice in
 * strPath_. That field is set only when an item is clicked, so it stays empty if the dialog is
 * left through Cancel or Back. Each level is read by readFolder into expandable items whose Name
 * is the full path, and children are loaded only the first time an item is expanded. The header
 * shows the current folder, and prevFolders_ works as a stack of earlier header texts:
 * DisplayParentFolderInHeader pushes on the way down and OnHideItemChildren pops on the way up.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;

namespace UC_NET
{
	public class OpenFolderDialog : System.Windows.Forms.Form
	{
        public string strPath_ = string.Empty;

		//---------------------------------------------------------
		public OpenFolderDialog()
		{
			InitializeComponent();
		}

		private void frm_Load(object sender, EventArgs e)
		{
            BackColor = SenseColors.List_Background;

            //add our event handlers
            senseListCtrl.OnBeforeShowItemChildren += new BribeRia.SenseSDK.SenseListControl.BeforeShowItemChildrenHandler(OnBeforeShowItemChildren);
            // These handlers are removed again in frm_Closing.
            senseListCtrl.OnShowItemChildren += new BribeRia.SenseSDK.SenseListControl.ShowItemChildrenHandler(OnShowItemChildren);
            senseListCtrl.OnHideItemChildren += new BribeRia.SenseSDK.SenseListControl.HideItemChildrenHandler(OnHideItemChildren);

			// Reading the root also sets the header to the root folder, without pushing anything
			// onto prevFolders_.
			List<SensePanelMoreItem> items = readFolder(Path.DirectorySeparatorChar.ToString());

            senseListCtrl.BeginUpdate();

            senseListCtrl.AddItem(new SensePanelDividerItem("DividerItem", Properties.Resources.String_Divider_Select_Folder));

            foreach (SensePanelMoreItem item in items)
            {
                senseListCtrl.AddItem(item);
            }
 
			senseListCtrl.EndUpdate();
        }

        /// <summary>
        /// Header texts to restore when going back up; empty means the top level is shown.
        /// </summary>
        List<string> prevFolders_ = new List<string>();

        private void frm_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            //remove previously appended event handlers..
            senseListCtrl.OnBeforeShowItemChildren -= new BribeRia.SenseSDK.SenseListControl.BeforeShowItemChildrenHandler(OnBeforeShowItemChildren);
            senseListCtrl.OnShowItemChildren -= new BribeRia.SenseSDK.SenseListControl.ShowItemChildrenHandler(OnShowItemChildren);
            senseListCtrl.OnHideItemChildren -= new BribeRia.SenseSDK.SenseListControl.HideItemChildrenHandler(OnHideItemChildren);

            //Release any RAM
            senseListCtrl.Clear();
		}

		private void frm_Closed(object sender, System.EventArgs e)
		{
            senseListCtrl.Dispose();
		}

		private void OnClickFolder(object Sender)
		{
			if (Sender is SensePanelMoreItem)
			{
                string fullPath = (Sender as SensePanelMoreItem).Name;
                strPath_ = fullPath;

                Close();
			}
		}

		private void OnShowItemChildren(BribeRia.SenseSDK.SenseListControl.ISenseListItem Sender)
		{
		}

		/// <summary>
		/// Restores the header that was saved when this level was entered; with nothing saved the
		/// header is left alone.
		/// </summary>
		private void OnHideItemChildren(BribeRia.SenseSDK.SenseListControl.ISenseListItem Sender)
		{
			int size = prevFolders_.Count-1;
            if (size >= 0)
            {
                senseHeaderCtrl.Text = prevFolders_.ElementAt(size);
                prevFolders_.RemoveAt(size);
            }
		}

		/// <summary>
		/// On the first expansion the subfolders are read and added after a divider. A folder with
		/// no subfolders cancels the expansion, and since readFolder returns before touching the
		/// header, no header text is pushed. Later expansions reuse the children and only update
		/// the header.
		/// </summary>
		private void OnBeforeShowItemChildren(BribeRia.SenseSDK.SenseListControl.ISenseListItem Sender, ref bool Cancel)
		{
			SensePanelMoreItem senseMore = Sender as SensePanelMoreItem;
			
			//child folders not added yet, so we read the folder and add the subfolders
            if (senseMore.Children.Count == 0) 
            {
				List<SensePanelMoreItem> subFolders = readFolder(senseMore.Name);
			    Cancel = subFolders.Count == 0;
                if (!Cancel)
                {
					senseMore.Children.Add(new SensePanelDividerItem("DividerItem", Properties.Resources.String_Divider_Select_Folder));
					foreach (SensePanelMoreItem item in subFolders)
					{
						senseMore.Children.Add(item);
					}
                }
			}
			else
			{
				//child folders are already added, we just display the parent in the header..
				DisplayParentFolderInHeader(senseMore.Name);
			}
		}

		private void mnuBack_Click(object sender, EventArgs e)
		{
			// At the top level Back closes the dialog with no folder chosen; otherwise it asks the
			// list to go up one level.
			if (prevFolders_.Count == 0)
			{
				Close();
			}
			else
			{
				senseListCtrl.ShowParent();
			}
		}

		private void mnuCancel_Click(object sender, EventArgs e)
		{
			Close();
		}

		private void DisplayParentFolderInHeader(string folder)
		{
			// The root is not pushed, so returning to the top leaves nothing to pop. The folder is
			// then shown with a trailing separator, so \A becomes \A\.
			if (folder != @"\" && folder != "/") prevFolders_.Add(senseHeaderCtrl.Text);

			senseHeaderCtrl.Text = folder;
			if (!senseHeaderCtrl.Text.EndsWith(Path.DirectorySeparatorChar.ToString())) 
				senseHeaderCtrl.Text += Path.DirectorySeparatorChar;
		}

        private List<SensePanelMoreItem> readFolder(string folder)
        {
            List<SensePanelMoreItem> ret = new List<SensePanelMoreItem>();
            string[] dirs = Directory.GetDirectories(folder);

			// Returns before the header changes, which OnBeforeShowItemChildren relies on when it
			// cancels an expansion.
			if (dirs.Length == 0) return ret;

			DisplayParentFolderInHeader(folder);

            Array.Sort(dirs);
            SensePanelMoreItem item;

            foreach (string dir in dirs)
            {
                item = new SensePanelMoreItem(dir);
                item.ButtonAnimation = true;
                item.ProcessEntireButton = false;
                item.PrimaryText = Path.GetFileName(item.Name);
                
				item.OnClick += new SensePanelMoreItem.ClickEventHandler(this.OnClickFolder);
                
                ret.Add(item);
            }

            return ret;

		}


		#region Windows Forms Designer generated code for the OpenFolderDialog class 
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
		private MenuItem mnuBack;
        private MenuItem mnuCancel;

  		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.mnuBack = new System.Windows.Forms.MenuItem();
			this.mnuCancel = new System.Windows.Forms.MenuItem();

			this.SuspendLayout();

			this.mainMenu1.MenuItems.Add(this.mnuBack);
			this.mainMenu1.MenuItems.Add(this.mnuCancel);
			
			this.mnuBack.Text = Properties.Resources.String_Menu_Back;
			this.mnuBack.Click += new EventHandler(this.mnuBack_Click);

			this.mnuCancel.Text = Properties.Resources.String_Menu_Cancel;
			this.mnuCancel.Click += new EventHandler(this.mnuCancel_Click);

			this.senseHeaderCtrl = GUI_Util.CreateHeader();
			this.senseListCtrl = GUI_Util.CreateListControl();

			this.Load += new EventHandler(this.frm_Load);
			this.Closed += new EventHandler(this.frm_Closed);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.frm_Closing);

			this.Menu = this.mainMenu1;
			
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.Text = Properties.Resources.String_APP_NAME;

			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.senseListCtrl);
			this.Controls.Add(this.senseHeaderCtrl);

			this.ResumeLayout(false);
		}
		#endregion
	}
}
