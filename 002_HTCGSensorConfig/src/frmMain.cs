using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.Collections;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.IO;
using System.Reflection;
using OpenNETCF.ToolHelp;

namespace HTCGSensorConfig {
	/// <summary>
	/// Main form listing the whitelisted applications.
	/// </summary>
	public class frmMain : System.Windows.Forms.Form
	{
		const int POWER_STATE_ON         = 0x00010000;  // on state
		const int POWER_STATE_OFF        = 0x00020000;  // no power, full off (system is off, but not stopped)
		const int POWER_STATE_SUSPEND    = 0x00200000;  // suspend state
        // note: POWER_STATE_CRITICAL is an internal state, you CAN NOT set
        //       the device to this state, because the system will not return
        //       from this call!!! - use PmTurnSystemOff or PmTurnSystemSuspend to
        //       put the device/system in a "critical off/suspend" state
		const int POWER_FORCE            = 0x00001000;
		const int POWER_STATE_RESET      = 0x00800000;  // reset state (hard reset)

		[DllImport("coredll.dll")]
		public static extern int SetSystemPowerState(string psState, int StateFlags, int Options);
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Value names the user unchecked. Only the keys matter; the values are always null.
		/// </summary>
		Hashtable removedKeys = new Hashtable();
		/// <summary>
		/// Value name to value data, as read from the registry at startup.
		/// </summary>
		Hashtable currentKeys = new Hashtable();
		/// <summary>
		/// Entries picked from running applications that are not yet written to the registry.
		/// </summary>
		Hashtable newKeys = new Hashtable();
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem miMenu;
		private System.Windows.Forms.MenuItem miClose;
		private System.Windows.Forms.MenuItem miAdd;

		/// <summary>
		/// Registry path of the whitelist, taken from the first line of Config.txt in the program's
		/// folder. If that file can't be opened or read, or is empty, the built-in path is kept. The
		/// file is read again on every access.
		/// </summary>
		static String WhitelistRegKey
		{
			get
			{
				string ret = @"Software\HTC\HTCSENSOR\GSensor\Whitelist";
				try
				{
					using (TextReader tr = File.OpenText(String.Format(@"{0}\Config.txt", System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))))
					{
						ret = tr.ReadLine() ?? ret;
					}
				}
				catch{}
				return ret;
			}
		}
		/// <summary>
		/// Opened writable because Apply deletes and sets values here. It is null when the key does
		/// not exist, and the constructor checks for that.
		/// </summary>
		RegistryKey WhitelistKey = Registry.CurrentUser.OpenSubKey(WhitelistRegKey, true);
		private System.Windows.Forms.MenuItem miApply;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.Panel panel2;
		private DalbeRex.PPC.SliderList.SliderList sliderList;
		private System.Windows.Forms.MenuItem menuItem3;
		private System.Windows.Forms.MenuItem menuItem1;
		public frmMain()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.sliderList.IndicatorBitmap	= @Resource.Scrollbar;
			this.sliderList.ShowIndicator = false;
			// Without the key there is nothing to list, so loading is skipped. Going on would
			// dereference the null key.
			if (WhitelistKey==null)
			{
				MessageBox.Show(String.Format("It seems your device does not support auto orientation,\r\n\r\nOr you can change the registry key in Config.txt file.\r\n\r\nCurrent key is:\r\n{0}", WhitelistRegKey));
				this.Close();
				return;
			}
			LoadCurrentItems();
			FillItems(currentKeys, newKeys);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.miMenu = new System.Windows.Forms.MenuItem();
			this.miAdd = new System.Windows.Forms.MenuItem();
			this.miApply = new System.Windows.Forms.MenuItem();
			this.miClose = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.panel2 = new System.Windows.Forms.Panel();
			this.sliderList = new DalbeRex.PPC.SliderList.SliderList();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.miMenu);
			this.mainMenu1.MenuItems.Add(this.miClose);
			// 
			// miMenu
			// 
			this.miMenu.MenuItems.Add(this.miAdd);
			this.miMenu.MenuItems.Add(this.miApply);
			this.miMenu.MenuItems.Add(this.menuItem3);
			this.miMenu.MenuItems.Add(this.menuItem1);
			this.miMenu.Text = "Menu";
			// 
			// miAdd
			// 
			this.miAdd.Text = "Add From Run Applications";
			this.miAdd.Click += new System.EventHandler(this.miAdd_Click);
			// 
			// miApply
			// 
			this.miApply.Text = "Apply Changes";
			this.miApply.Click += new System.EventHandler(this.miApply_Click);
			// 
			// miClose
			// 
			this.miClose.Text = "Close";
			this.miClose.Click += new System.EventHandler(this.miClose_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.Text = "Apply Changes";
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.sliderList);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel2.Location = new System.Drawing.Point(0, 0);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(240, 268);
			// 
			// sliderList
			// 
			this.sliderList.BackColor = System.Drawing.Color.FromArgb(222, 223, 222);
			this.sliderList.Dock = System.Windows.Forms.DockStyle.Fill;
			this.sliderList.IndicatorColor = System.Drawing.Color.Yellow;
			this.sliderList.Location = new System.Drawing.Point(0, 0);
			this.sliderList.Name = "sliderList";
			this.sliderList.Size = new System.Drawing.Size(240, 268);
			this.sliderList.TabIndex = 3;
			this.sliderList.TopIndex = 0;
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "About";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// menuItem3
			// 
			this.menuItem3.Text = "-";
			// 
			// frmMain
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.panel2);
			this.Menu = this.mainMenu1;
			this.Name = "frmMain";
			this.Text = "HTC GSensor Config";
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Every value under the whitelist key becomes one entry, and its data is kept for the
		/// caption.
		/// </summary>
		private void LoadCurrentItems()
		{
			foreach (String key in WhitelistKey.GetValueNames())
			{
				currentKeys.Add(key, WhitelistKey.GetValue(key));
			}
		}

		/// <summary>
		/// All entries start checked, meaning they stay in the whitelist. The tag holds the value
		/// name, which is what the check handler and Apply use.
		/// </summary>
		private void FillItems(Hashtable currentKeys, Hashtable newKeys)
		{
			Bitmap	bmpThumb		= Resource.Thumb; // The thumb indicating which item is selected
			Bitmap	bmpToggleOn		= Resource.ToggleOn; // Toggle Item: On (when double-clicked)
			Bitmap	bmpToggleOff	= Resource.ToggleOff; // Toggle Item: Off
			
			Bitmap	bmpIconChecked		= Resource.CheckOn; // Check Item: Checked
			Bitmap	bmpIconUnchecked	= Resource.CheckOff; // Check Item: Unchecked
			
			Bitmap	bmpItemBackground	= Resource.Item; // List background image (if any)
			Bitmap	bmpGroup			= Resource.Group; // Group (like Toggle Item)
			
			Bitmap	bmpIconRadioOn		= Resource.RadioOn; // Radio Item: On
			Bitmap	bmpIconRadioOff		= Resource.RadioOff; // Radio Item: Off
			
			Bitmap	bmpExpand			= Resource.Expand; // Item with children: Close State
			Bitmap	bmpCollapse			= Resource.Collapse; // Item with children: Opened state
			Bitmap	bmpHasChildren		= Resource.HasChildren; // Item has children
			sliderList.BeginUpdate();
			foreach (DictionaryEntry key in currentKeys)
			{
				DalbeRex.PPC.SliderList.CheckItem checkItem = new DalbeRex.PPC.SliderList.CheckItem(sliderList);
				checkItem.Background = bmpItemBackground; // Background of user selected
				checkItem.Font = this.Font;
				checkItem.Text =  String.Format("{0}\r\n({1})",key.Key, key.Value); // item caption
				checkItem.Tag = key.Key; // store additional data
				checkItem.TextColor = Color.Black; 
				// Set bitmaps
				checkItem.IconChecked = bmpIconChecked;
				checkItem.IconUnchecked = bmpIconUnchecked;
				checkItem.Checked = true;
				// When user has checked/unchecked item
				checkItem.OnItemChecked += new DalbeRex.PPC.SliderList.ItemChecked(checkItem_OnItemChecked);
				// Add item to list
				sliderList.AddItem(checkItem);
			}
			foreach (DictionaryEntry key in newKeys)
			{
				DalbeRex.PPC.SliderList.CheckItem checkItem = new DalbeRex.PPC.SliderList.CheckItem(sliderList);
				checkItem.Background = bmpItemBackground; // Background of user selected
				checkItem.Font = this.Font;
				checkItem.Text =  String.Format("{0}\r\n({1})",key.Key, key.Value); // item caption
				checkItem.Tag = key.Key; // store additional data
				checkItem.TextColor = Color.Black;
				// Set bitmaps
				checkItem.IconChecked = bmpIconChecked;
				checkItem.IconUnchecked = bmpIconUnchecked;
				checkItem.Checked = true;
				// When user has checked/unchecked item
				checkItem.OnItemChecked += new DalbeRex.PPC.SliderList.ItemChecked(checkItem_OnItemChecked);
				// Add item to list
				sliderList.AddItem(checkItem);
			}
			sliderList.EndUpdate();
		}

		/// <summary>
		/// Unchecking marks the value name for deletion, and checking again unmarks it. The
		/// ContainsKey guards keep Hashtable.Add from throwing on a duplicate key.
		/// </summary>
		private void checkItem_OnItemChecked(DalbeRex.PPC.SliderList.IItem Item, bool Checked)
		{
			if (Checked)
			{
				if (removedKeys.ContainsKey(Item.Tag))
				{
					removedKeys.Remove(Item.Tag);
				}
			}
			else
			{
				if (!removedKeys.ContainsKey(Item.Tag))
				{
					removedKeys.Add(Item.Tag, null);
				}
			}
		}

		/// <summary>
		/// Deletions run first, then new entries that are still checked are written with their data.
		/// </summary>
		private void miApply_Click(object sender, System.EventArgs e)
		{
			try
			{
				foreach (DictionaryEntry key in removedKeys)
				{
					// With false, a name that is not in the registry, such as an unchecked new
					// entry, raises no error.
					WhitelistKey.DeleteValue(key.Key.ToString(), false);
				}
				foreach (DictionaryEntry key in newKeys)
				{
					if (!removedKeys.ContainsKey(key.Key))
						WhitelistKey.SetValue(key.Key.ToString(), key.Value.ToString());
				}
			}
			catch (Exception e3)
			{
				MessageBox.Show(e3.Message);
			}
			// No is the default button, so a stray tap does not reset the device.
			if (MessageBox.Show("You should reset the device, reset now?", "Reset Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)== DialogResult.Yes)
			{
				SoftReset();
			}
			this.Close();
		}		
		private int SoftReset()
		{
			// The target state comes from the flags, so no state name is passed.
			return SetSystemPowerState(null, POWER_STATE_RESET, POWER_FORCE);
		}
	
		private void miClose_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// Merges the picks from the add form. Names already in the registry or already added are
		/// skipped so that Hashtable.Add does not throw.
		/// </summary>
		private void miAdd_Click(object sender, System.EventArgs e)
		{
			frmAdd frmAdd1 = new frmAdd();
			if (frmAdd1.ShowDialog() == DialogResult.OK)
			{
				Hashtable addedKeys = new Hashtable();
				foreach (DictionaryEntry key in frmAdd1.newKeys)
				{
					if ((!(this.newKeys.Contains(key.Key))) && (!(this.currentKeys.ContainsKey(key.Key))))
					{
						this.newKeys.Add(key.Key, key.Value);
						addedKeys.Add(key.Key, key.Value);
					}
				}
				// Only the rows of the values just added join the list when the add form returns OK.
				this.FillItems(new Hashtable(), addedKeys);
			}
			// The form's newKeys is read before the form is disposed.
			frmAdd1.Dispose();
		}


		private void menuItem1_Click(object sender, System.EventArgs e)
		{
			try
			{
				MessageBox.Show(string.Format("Programmer:\r\n   Sam Sample\r\nWebSite:\r\n   sample-author.example\r\nVersion:\r\n   {0}", Assembly.GetExecutingAssembly().GetName().Version));
			}
			catch
			{
			}
		}
	}
}
