/*
 * A panel row with text, an optional thumbnail and an arrow at the right end that leads to child
 * items. OnTap checks once whether the tap hit the arrow strip, and from that it raises OnClick,
 * asks for the children, or does both. Render lays out the text to the left of that strip and
 * draws an arrow icon inside it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Drawing;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    public class SensePanelMoreItem : SensePanelItemBase
    {
        public delegate void ClickEventHandler(object item);
        Image moreImage, thumbnail;
        IImage moreIImage, iThumbnail;
        string primaryText, secondaryText;
        public Image MoreImage { get { return moreImage; } set { Set(ref moreImage, value); } }
        public IImage MoreIImage { get { return moreIImage; } set { Set(ref moreIImage, value); } }
        public string PrimaryText { get { return primaryText; } set { Set(ref primaryText, value); } }
        public DrawingCE.TextAlignment PrimaryTextAlignment { get; set; }
        public DrawingCE.TextLineHeight PrimaryTextLineHeight { get; set; }
        public string SecondaryText { get { return secondaryText; } set { Set(ref secondaryText, value); } }
        public DrawingCE.TextAlignment SecondaryTextAlignment { get; set; }
        public Image Thumbnail { get { return thumbnail; } set { Set(ref thumbnail, value); } }
        public IImage IThumbnail { get { return iThumbnail; } set { Set(ref iThumbnail, value); } }
        public SensePanelMoreItem() : this(null) { }
        public SensePanelMoreItem(string name) : base(name) { }
        public event ClickEventHandler OnClick;

        /// <summary>
        /// A tap on the arrow opens the children; elsewhere on the row it is a click. With
        /// ProcessEntireButton the whole row does both.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            // This is computed once so both decisions below use the same answer. When both apply,
            // OnClick runs before RequestShowChildren.
            bool onArrow = OnButton(x);
            if (ProcessEntireButton || !onArrow)
                if (OnClick != null)
                    OnClick(this);
            if (onArrow)
                RequestShowChildren();
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            Rectangle arrow = new Rectangle(rect.Right - ButtonWidth, rect.Top, ButtonWidth, rect.Height);
            RenderPanelText(g, Rectangle.FromLTRB(rect.Left, rect.Top, arrow.Left, rect.Bottom), primaryText, secondaryText, thumbnail, iThumbnail);
            int side = Resolution.Scale(16);
            // The icon is a square of the scaled side, centered in the arrow strip.
            Rectangle icon = new Rectangle(arrow.Left + (arrow.Width - side) / 2, arrow.Top + (arrow.Height - side) / 2, side, side);
            // An Image wins over an IImage. With neither, a chevron is drawn with a scaled pen,
            // DimGray when enabled and LightGray when disabled. With side 16 it runs from (left+5,
            // top) to (right-5, top+8) and back to (left+5, bottom), using integer thirds and
            // halves.
            if (moreImage != null)
                g.DrawImageTransparent(moreImage, icon);
            else if (moreIImage != null)
                g.DrawImageAlphaChannel(moreIImage, icon);
            else
                using (Pen pen = new Pen(Enabled ? Color.DimGray : Color.LightGray, Resolution.Scale(3)))
                    g.DrawLines(pen, new[] { new Point(icon.Left + side / 3, icon.Top), new Point(icon.Right - side / 3, icon.Top + side / 2), new Point(icon.Left + side / 3, icon.Bottom) });
        }
    }
}
