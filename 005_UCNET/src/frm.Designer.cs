using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Microsoft.Drawing;
using Microsoft.WindowsMobile.Configuration;
namespace UC_NET {
    partial class Form1 {
        private System.ComponentModel.IContainer components;

        private MainMenu mainMenu1;
        private MenuItem menuItem_About;
        private MenuItem menuItem_EXIT;
        private MenuItem menuItem2;
        private MenuItem menuItem_ShowLog;
        private MenuItem menuItem_Shortcut;
        private MenuItem menuItem_Customize;
        private MenuItem menuItem1;
        private MenuItem menuItem_AboutSDK;
        private MenuItem menuItem_About_UC_NET;
        private MenuItem menuItem_About_WWW;


        private string logFileName_ = string.Empty;
        private string selectThisFolder_ = string.Empty;

        private SenseHeaderControl senseHeaderCtrl;
        private SenseListControl senseListCtrl;

        // LIST items
        private SensePanelComboItem comboFolders;
        private SensePanelButtonItem btnSelectFolder;
        private SensePanelOnOffItem itmOnOffPortable;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        //
        // Initialise form.
        //
        private void InitializeComponent()
        {
            this.mainMenu1      = new System.Windows.Forms.MainMenu();

            this.menuItem_Customize = new System.Windows.Forms.MenuItem();

            this.menuItem1          = new System.Windows.Forms.MenuItem();
            this.menuItem_ShowLog   = new System.Windows.Forms.MenuItem();
            this.menuItem_Shortcut  = new System.Windows.Forms.MenuItem();
            this.menuItem_About     = new System.Windows.Forms.MenuItem();

            this.menuItem2         = new System.Windows.Forms.MenuItem();
            this.menuItem_EXIT     = new System.Windows.Forms.MenuItem();

            this.menuItem_AboutSDK      = new System.Windows.Forms.MenuItem();
            this.menuItem_About_UC_NET  = new System.Windows.Forms.MenuItem();
            this.menuItem_About_WWW     = new System.Windows.Forms.MenuItem();
           
            this.btnSelectFolder = new BribeRia.SenseSDK.SensePanelButtonItem("ButtonBrowse");

            this.comboFolders = new BribeRia.SenseSDK.SensePanelComboItem("comboFOlders");  // UI element that holds UC folders
           
            this.itmOnOffPortable = new BribeRia.SenseSDK.SensePanelOnOffItem("OnOffItemPortable");

            //
            // SUSPEND LAYOUT
            //
            this.SuspendLayout();
            // 
            // Main menu Menu
            // 
            SetPortableMode(true);

            this.mainMenu1.MenuItems.Add(this.menuItem_Customize);

            this.mainMenu1.MenuItems.Add(this.menuItem1);

            // 
            // menuItem_Customize
            // 
            this.menuItem_Customize.Text = Properties.Resources.String_Menu_Customize;
            this.menuItem_Customize.Click += new System.EventHandler(this.menuItem_Customize_Click);

            // menuItem1
            // 
            this.menuItem1.MenuItems.Add(this.menuItem_ShowLog);
            this.menuItem1.MenuItems.Add(this.menuItem_Shortcut);
            this.menuItem1.MenuItems.Add(this.menuItem_About);

            this.menuItem1.MenuItems.Add(this.menuItem2);
            this.menuItem1.MenuItems.Add(this.menuItem_EXIT);
            this.menuItem1.Text = Properties.Resources.String_Menu;

            // 
            // menuItem_ShowLog
            // 
            menuItem_ShowLog.Enabled = false;
            this.menuItem_ShowLog.Text = Properties.Resources.String_Menu_LOG;
            this.menuItem_ShowLog.Click += new System.EventHandler(this.menuItem_ShowLog_Click);
            // 
            // menuItem_Shortcut
            // 
            this.menuItem_Shortcut.Text = Properties.Resources.String_Menu_Shortcut;
            this.menuItem_Shortcut.Click += new System.EventHandler(this.menuItem_Shortcut_Click);

            // 
            // menuItem_About
            // 
            this.menuItem_About.MenuItems.Add(this.menuItem_AboutSDK);
            this.menuItem_About.MenuItems.Add(this.menuItem_About_UC_NET);
            this.menuItem_About.MenuItems.Add(this.menuItem_About_WWW);
           
            this.menuItem_About .Text = Properties.Resources.String_Menu_About;

            // 
            // menuItem_AboutSDK
            // 
            this.menuItem_AboutSDK.Text = Properties.Resources.String_Menu_About_SenseSDK;
            this.menuItem_AboutSDK.Click += new System.EventHandler(this.menuItem_AboutSDK_Click);

            // 
            // menuItem_About_UC_NET
            // 
            this.menuItem_About_UC_NET.Text = Properties.Resources.String_Menu_About_UC_NET;
            this.menuItem_About_UC_NET.Click += new System.EventHandler(this.menuItem_About_UC_NET_Click);

            // 
            // menuItem_About_WWW
            // 
            this.menuItem_About_WWW.Text = Properties.Resources.String_Menu_About_UC_NET_WWW;
            this.menuItem_About_WWW.Click += new System.EventHandler(this.menuItem_About_WWW_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "-";
            // 
            // menuItem_EXIT
            // 
            this.menuItem_EXIT.Text = Properties.Resources.String_Menu_Exit;
            this.menuItem_EXIT.Click += new System.EventHandler(this.menuItem_EXIT_Click);
          
            //
            // Header
            //
            this.senseHeaderCtrl = GUI_Util.CreateHeader();
            // Create a new SenseListControl

            this.senseListCtrl = GUI_Util.CreateListControl();

            // comboFolders UI element that holds UC folders
            comboFolders.LabelText = Properties.Resources.String_Combo_Folders_Label;
            comboFolders.ShowSeparator = false;
            //
            // frm
            //
            this.Load += new System.EventHandler(this.frm_Load);
            this.Closed += new System.EventHandler(this.frm_Closed);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frm_Closing);

            // FORM
            this.Menu = this.mainMenu1;
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.Text = Properties.Resources.String_APP_NAME;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
           
            this.Controls.Add(this.senseListCtrl);
            this.Controls.Add(this.senseHeaderCtrl);
            // 
            // RESUME LAYOUT
            //
            this.ResumeLayout(false);

        }

    }

    internal sealed class SenseAboutBox

    {
        static DialogResult _dr; // This is an ugly hack, should use a better approach if consuming this dialog from a CF1 application

        internal static DialogResult Show()
        {
            _dr = DialogResult.None;
            using (ITranslucentForm form = new ITranslucentForm())
            {
                form.SuspendLayout();
                form.AutoScaleMode = AutoScaleMode.Inherit;
                form.ClientSize = new System.Drawing.Size(240, 320);
                form.ControlBox = false;
                form.FormBorderStyle = FormBorderStyle.None;
                form.Location = new System.Drawing.Point(0, 0);
                form.MinimizeBox = false;
                form.Name = "SenseAboutBox";
                form.WindowState = FormWindowState.Maximized;
                form.ResumeLayout(false);

                form.OnRender += new ITranslucentForm.OnRenderEventHandler(OnRender);
                form.OnSenseClick += new ITranslucentForm.OnMouseClickEventHandler(OnSenseClick);

                form.ShowDialog(); // This basically will block as we are performing ShowDialog()
            }

            // Not nice, but works no matter how the user closes this dialog, not just tapping the about box
            return _dr;
        }

        static void OnSenseClick(object sender)
        {
            _dr = DialogResult.OK;
            (sender as Form).Close();
        }

        static void OnRender(Graphics g)
        {
            System.Drawing.Rectangle screenBounds = Screen.PrimaryScreen.Bounds;

            int screenHeight = screenBounds.Height;
            int screenWidth = Screen.PrimaryScreen.Bounds.Width;
            int halfScreenHeight = screenHeight / 2;

            // draw logo
            Microsoft.Drawing.IImage logo = SenseAPIs.SenseImage.GetIImageFromResource("about");
            System.Drawing.Size LogoSize = SenseAPIs.SenseImage.GetIImageSize(logo);
            if (!Resolution.ScreenIsVGA)
            {
                LogoSize.Width /= 2;
                LogoSize.Height /= 2;
            }

            int x = (int)Math.Round(screenWidth / 2d - LogoSize.Width / 2d);
            int y = (int)Math.Round(halfScreenHeight / 2d - LogoSize.Height / 2d);

            g.DrawImageAlphaChannel(logo, new Rectangle(x, y, LogoSize.Width, LogoSize.Height));
            SenseAPIs.SenseImage.ReleaseIImage(logo);

            // Render the version
            using (System.Drawing.Font font = new System.Drawing.Font("Helvetica Neue OTS", 5.5F, System.Drawing.FontStyle.Regular))
            {
                string version = "Version: " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
                System.Drawing.SizeF sizeF = g.MeasureString(version, font);
                System.Drawing.Rectangle rc = new System.Drawing.Rectangle(x, y + LogoSize.Height/2+5, LogoSize.Width-10, (int)sizeF.Height);
                using (System.Drawing.Brush fntBrush = new System.Drawing.SolidBrush(Color.White))
                {
                    using (System.Drawing.StringFormat sFormat = new System.Drawing.StringFormat())
                    {
                        sFormat.Alignment = System.Drawing.StringAlignment.Far;
                        sFormat.FormatFlags = System.Drawing.StringFormatFlags.NoWrap; // Draw only the first line
                        g.DrawString(version, font, fntBrush, rc, sFormat);
                    }
                }
            }
            
            // Line 1
            int fontSize = 7;
            string sLine;
            using (System.Drawing.Font font = new System.Drawing.Font("Helvetica Neue OTS", fontSize, System.Drawing.FontStyle.Regular))
            {
                sLine = "Copyright ©2009-2010 Stedy Software and Systems";

                System.Drawing.SizeF sizeF = g.MeasureString(sLine, font);
                System.Drawing.Rectangle rc = new System.Drawing.Rectangle(Resolution.LRMargin, halfScreenHeight - (int)sizeF.Height, screenWidth - Resolution.LRMargin * 2, (int)sizeF.Height);
                using (System.Drawing.Brush fntBrush = new System.Drawing.SolidBrush(Color.White))
                {
                    using (System.Drawing.StringFormat sFormat = new System.Drawing.StringFormat())
                    {
                        sFormat.Alignment = System.Drawing.StringAlignment.Center;
                        sFormat.FormatFlags = System.Drawing.StringFormatFlags.NoWrap; // Draw only the first line
                        g.DrawString(sLine, font, fntBrush, rc, sFormat);
                    }
                }
            }


            // Line 2
            using (System.Drawing.Font font = new System.Drawing.Font("Helvetica Neue OTS", fontSize, System.Drawing.FontStyle.Regular))
            {
                sLine = "All Rights Reserved.";

                System.Drawing.SizeF sizeF = g.MeasureString(sLine, font);
                System.Drawing.Rectangle rc = new System.Drawing.Rectangle(Resolution.LRMargin, halfScreenHeight, screenWidth - Resolution.LRMargin * 2, (int)sizeF.Height);
                using (System.Drawing.Brush fntBrush = new System.Drawing.SolidBrush(Color.White))
                {
                    using (System.Drawing.StringFormat sFormat = new System.Drawing.StringFormat())
                    {
                        sFormat.Alignment = System.Drawing.StringAlignment.Center;
                        sFormat.FormatFlags = System.Drawing.StringFormatFlags.NoWrap; // Draw only the first line
                        g.DrawString(sLine, font, fntBrush, rc, sFormat);
                    }
                }
            }

            // Line 3: Legal but unreadable text (nobody's ever going to use it anyway)
            fontSize = 6;

            using (System.Drawing.Font font = new System.Drawing.Font("Helvetica Neue OTS", fontSize, System.Drawing.FontStyle.Regular))
            {
                sLine = "WARNING: This software SDK is protected by copyright law and international treaties. Unauthorized duplication or distribution of this SDK, or any portion of it, may result in severe civil or criminal penalties, and will be prosecuted to the maximum extent possible under the law.";

                // Center the wrapped text vertically in the lower half of the screen
                System.Drawing.SizeF sizeF = g.MeasureString(sLine, font);
                int lineCount = (int)Math.Ceiling((sizeF.Width + 1f) / (screenWidth - Resolution.LRMargin * 2));
                int topMargin = (int)((screenHeight / 2 - lineCount * sizeF.Height) / 2f);
                System.Drawing.Rectangle rc = new System.Drawing.Rectangle(Resolution.LRMargin, screenHeight / 2 + topMargin, screenWidth - Resolution.LRMargin * 2 - 1, screenHeight / 2 - 1 - 2 * topMargin);
                using (System.Drawing.Brush fntBrush = new System.Drawing.SolidBrush(Color.White))
                {
                    using (System.Drawing.StringFormat sFormat = new System.Drawing.StringFormat())
                    {
                        sFormat.Alignment = System.Drawing.StringAlignment.Center;
                        g.DrawString(sLine, font, fntBrush, rc, sFormat);
                    }
                }
            }
        }
    }
    #region Extern function wrapper

    /// <summary>
    /// turn off or on power time out functions
    /// </summary>
    public class PowerOn
    {
        //Declare SystemIdleTimerReset(Win32 API) 
        [DllImport("coredll.dll", EntryPoint = "SystemIdleTimerReset")]
        public static extern void SystemIdleTimerReset();

        private System.Windows.Forms.Timer timer_ = new System.Windows.Forms.Timer();

      
        /// <summary>
        /// Timer to call SystemIdleTimerReset
        /// </summary>
        /// <param name="t">[ms]interval</param>
        public PowerOn(int t)//[ms]timer loop interval
        {
            //timer Start
            timer_.Enabled     = true;
            timer_.Interval    = t;
            timer_.Tick        += new EventHandler(_timer_Tick);
        }

        /// <summary>
        /// Abort the system idle timer
        /// </summary>
        public void Close()
        {
            //Timer Stop
            timer_.Enabled = false;
        }
        /// <summary>
        /// interval event
        /// </summary>
        private void _timer_Tick(object sender, EventArgs e)
        {
            //Reset the System idle timer
            SystemIdleTimerReset();
        }
 
    }// end of class
    #endregion //Extern function
}
