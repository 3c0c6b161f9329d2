/*
 * A panel row that shows a time of day at its right end and can let the user change it in a
 * full-screen picker. The current Time starts at the moment of construction and is replaced only
 * through the Time setter, which skips null or equal values and otherwise raises OnTimeChanged. A
 * tap raises OnClick and, when AutoShowDialog is set, builds a borderless maximized form holding a
 * SenseTimeFSControl and a Done button. The picker's value is then copied back through that
 * setter.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Drawing;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    public class SensePanelTimeItem : SensePanelItemBase
    {
        public delegate void ClickEventHandler(object item);
        public delegate void TimeChangedEventHandler(object item, Time time);
        string primaryText, secondaryText;
        IImage iThumbnail;
        Image thumbnail;
        /// <summary>
        /// Taken from DateTime.Now when the item is created, so an item shows its creation time
        /// until Time is set.
        /// </summary>
        Time time = new Time(DateTime.Now);
        /// <summary>
        /// Whether a tap offers the full-screen time picker.
        /// </summary>
        public bool AutoShowDialog { get; set; } = true;
        public IImage IThumbnail { get { return iThumbnail; } set { Set(ref iThumbnail, value); } }
        public string PrimaryText { get { return primaryText; } set { Set(ref primaryText, value); } }
        public string SecondaryText { get { return secondaryText; } set { Set(ref secondaryText, value); } }
        public Image Thumbnail { get { return thumbnail; } set { Set(ref thumbnail, value); } }
        /// <summary>
        /// Time uses the SDK's Time type, not DateTime. A new time is reported through OnTimeChanged.
        /// </summary>
        public Time Time
        {
            get { return time; }
            set
            {
                // A null value is ignored, so time never becomes null, and a value equal by ==
                // raises no OnTimeChanged.
                if (value == null || value == time)
                    return;
                Set(ref time, value);
                if (OnTimeChanged != null)
                    OnTimeChanged(this, value);
            }
        }
        public SensePanelTimeItem() : this(null) { }
        public SensePanelTimeItem(string name) : base(name) { }
        public event ClickEventHandler OnClick;
        public event TimeChangedEventHandler OnTimeChanged;

        /// <summary>
        /// A tap is a click; with AutoShowDialog it then offers the full-screen picker, whose time
        /// the item takes when the picker is closed with Done.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            if (OnClick != null)
                OnClick(this);
            if (!AutoShowDialog)
                return;
            // The using block disposes the form, and with it the picker and button it holds, once
            // the dialog returns.
            using (Form dialog = new Form { Text = primaryText, FormBorderStyle = FormBorderStyle.None, WindowState = FormWindowState.Maximized, BackColor = SenseColors.List_Background })
            {
                SenseTimeFSControl picker = new SenseTimeFSControl { Value = time };
                picker.Dock = DockStyle.Fill;
                SenseButtonControl done = new SenseButtonControl { Text = "Done", Height = Resolution.Scale(DefaultHeight) };
                done.Dock = DockStyle.Bottom;
                // Setting DialogResult on a modal form closes it, so Done ends ShowDialog with OK.
                done.Click += delegate(object sender, EventArgs e) { dialog.DialogResult = DialogResult.OK; };
                dialog.Controls.Add(picker);
                dialog.Controls.Add(done);
                // Any other result leaves time as it was, and an unchanged picker value raises
                // nothing either.
                if (dialog.ShowDialog() == DialogResult.OK)
                    Time = picker.Value;
            }
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            int width = Resolution.Scale(90);
            // The time text sits right-aligned in a strip Scale(90) wide, inset by LRMargin at the
            // right. With rect.Right 240, width 90 and margin 8, it spans 150 to 232.
            Rectangle shown = Rectangle.FromLTRB(rect.Right - width, rect.Top, rect.Right - Resolution.LRMargin, rect.Bottom);
            RenderPanelText(g, Rectangle.FromLTRB(rect.Left, rect.Top, shown.Left, rect.Bottom), primaryText, secondaryText, thumbnail, iThumbnail);
            SenseAPIs.SenseFont.Panel.Draw.LabelText(g, time.Text, StringAlignment.Far, shown, Enabled);
        }
    }
}
