/*
 * Lets the user pick running windowed programs to whitelist. It walks the ToolHelp process list,
 * keeps each process that has a main window, and reads that window's class name and title. Each
 * one becomes an unchecked check row, and runningApp maps the title to the class name. Checking or
 * unchecking a row adds or removes that title-to-class pair in newKeys. "Add Selected" closes the
 * dialog with OK, while "Back" empties newKeys and closes with Cancel, so the caller reads newKeys
 * only after OK.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using OpenNETCF.ToolHelp;

namespace HTCGSensorConfig
{
	/// <summary>
	/// Lists the running applications that can be added to the whitelist.
	/// </summary>
	public class frmAdd : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.MainMenu mainMenu1;
		private DalbeRex.PPC.SliderList.SliderList sliderList;
		private System.Windows.Forms.MenuItem miBack;
		private System.Windows.Forms.MenuItem miAdd;
		/// <summary>
		/// Maps window title to window class for every row checked now; the caller reads it after
		/// the dialog returns.
		/// </summary>
		public Hashtable newKeys = new Hashtable();
		/// <summary>
		/// Maps each listed window title to its class name; when two windows share a title, the
		/// first one seen keeps its class.
		/// </summary>
		Hashtable runningApp = new Hashtable();
		[DllImport("coredll.dll", SetLastError=true, CharSet=CharSet.Auto)]
		private static extern int GetClassName(IntPtr hWnd, [Out] System.Text.StringBuilder lpString, int nMaxCount);
		public frmAdd()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.sliderList.IndicatorBitmap	= @Resource.Scrollbar;
			this.sliderList.ShowIndicator = false;
			InitItems();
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
			this.miBack = new System.Windows.Forms.MenuItem();
			this.miAdd = new System.Windows.Forms.MenuItem();
			this.sliderList = new DalbeRex.PPC.SliderList.SliderList();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.miBack);
			this.mainMenu1.MenuItems.Add(this.miAdd);
			// 
			// miBack
			// 
			this.miBack.Text = "Back";
			this.miBack.Click += new System.EventHandler(this.miBack_Click);
			// 
			// miAdd
			// 
			this.miAdd.Text = "Add Selected";
			this.miAdd.Click += new System.EventHandler(this.miAdd_Click);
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
			// frmAdd
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.sliderList);
			this.Menu = this.mainMenu1;
			this.MinimizeBox = false;
			this.Name = "frmAdd";
			this.Text = "Add to list";
			this.ResumeLayout(false);
		}
		#endregion

		private void miBack_Click(object sender, System.EventArgs e)
		{
			// Emptied first so that a caller reading newKeys after Cancel finds no picks.
			this.newKeys.Clear();
			this.DialogResult = DialogResult.Cancel;
		}
		private void InitItems()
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
			ProcessEntry[] p = ProcessEntry.GetProcesses();
			foreach (ProcessEntry pes in p)
			{
				Process p1 = Process.GetProcessById((int)pes.ProcessID);
				// Processes without a main window get no row.
				if (p1.MainWindowHandle != IntPtr.Zero)
				{
					System.Text.StringBuilder buffer = new System.Text.StringBuilder(100);
					// Class names longer than the 100-character buffer come back cut short.
					GetClassName(p1.MainWindowHandle, buffer, buffer.Capacity);
					string processTitle = OpenNETCF.Win32.Win32Window.GetWindowText(p1.MainWindowHandle);
					// Rows with the same title still each get a row, but all of them share one
					// runningApp entry.
					if (!runningApp.ContainsKey(processTitle))
					{
						runningApp.Add(processTitle, buffer.ToString());
					}
					DalbeRex.PPC.SliderList.CheckItem checkItem = new DalbeRex.PPC.SliderList.CheckItem(sliderList);
					
					checkItem.Background = bmpItemBackground; // Background of user selected
					checkItem.Font = this.Font;
					// A window titled "Notes" from notes.exe with class "NOTESCLASS" shows as
					// "Notes (notes.exe)" and then " NOTESCLASS" on a second line.
					checkItem.Text =  string.Format("{0} ({1})\r\n {2}",processTitle, pes.ExeFile, buffer.ToString()); // item caption
					// The title is the key that links this row to runningApp and newKeys.
					checkItem.Tag = processTitle; // store additional data
					checkItem.TextColor = Color.Black;
					// Set bitmaps
					checkItem.IconChecked = bmpIconChecked;
					checkItem.IconUnchecked = bmpIconUnchecked;
					checkItem.Checked = false;
					// When user has checked/unchecked item
					checkItem.OnItemChecked += new DalbeRex.PPC.SliderList.ItemChecked(checkItem_OnItemChecked);
					// Add item to list
					sliderList.AddItem(checkItem);
				}
			}
			sliderList.EndUpdate();
		}

		private void checkItem_OnItemChecked(DalbeRex.PPC.SliderList.IItem Item, bool Checked)
		{
			if (Checked)
			{
				if (runningApp.ContainsKey(Item.Tag.ToString()))
				{
					// The indexer is used instead of Add, so checking the same title again does
					// not throw.
					newKeys[Item.Tag.ToString()] = runningApp[Item.Tag.ToString()];
				}
			}
			else
			{
				if (newKeys.ContainsKey(Item.Tag.ToString()))
				{
					newKeys.Remove(Item.Tag.ToString());
				}
			}
		}

		private void miAdd_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.OK;
		}
	}
}
