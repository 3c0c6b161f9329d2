/*
 * A panel row with text, an optional thumbnail and a checkbox at the right end. The status itself
 * lives in the SensePanelStatusItem base, and ReportStatus forwards each reported change to
 * OnStatusChanged. On a tap, ToggleOnButton decides whether the tap toggled the status, and only
 * when it returns false is OnClick raised.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Drawing;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    public class SensePanelCheckboxItem : SensePanelStatusItem
    {
        public delegate void ClickEventHandler(object item);
        public delegate void StatusEventHandler(object item, ItemStatus status);
        IImage iThumbnail;
        Image thumbnail;
        public IImage IThumbnail { get { return iThumbnail; } set { Set(ref iThumbnail, value); } }
        public Image Thumbnail { get { return thumbnail; } set { Set(ref thumbnail, value); } }
        public SensePanelCheckboxItem() : this(null) { }
        public SensePanelCheckboxItem(string name) : base(name) { }
        public event ClickEventHandler OnClick;
        public event StatusEventHandler OnStatusChanged;

        protected override void ReportStatus(ItemStatus status)
        {
            if (OnStatusChanged != null)
                OnStatusChanged(this, status);
        }

        /// <summary>
        /// A tap on the box, or anywhere with ProcessEntireButton, toggles the status; elsewhere
        /// on the row it is a click.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            if (!ToggleOnButton(x))
                if (OnClick != null)
                    OnClick(this);
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            int side = Resolution.Scale(18);
            // The box is centered vertically and within the rightmost ButtonWidth strip. With
            // rect.Right 240, ButtonWidth 40 and side 18, its left is 240 - 29 = 211, so it covers
            // 211 to 229 around x 220.
            Rectangle box = new Rectangle(rect.Right - (ButtonWidth + side) / 2, rect.Top + (rect.Height - side) / 2, side, side);
            RenderPanelText(g, Rectangle.FromLTRB(rect.Left, rect.Top, box.Left, rect.Bottom), PrimaryText, SecondaryText, thumbnail, iThumbnail);
            SenseAPIs.SenseImage.Control.Draw.CheckboxImage(g, box, Status == ItemStatus.On, Enabled);
        }
    }
}
