/*
 * Defines four concrete list rows built on SensePanelItemBase: a divider, a button, an on/off
 * switch and a textbox. Each one overrides Render to paint into the rectangle its list assigns.
 * The tappable rows override OnTap, which the base calls with row-relative coordinates after a
 * release inside a pressed, enabled row. Property setters go through Set, so only a changed value
 * asks the list to repaint. The on/off row builds on SensePanelStatusItem, whose Status setter
 * reports through ReportStatus.
 */
using System;
using System.Drawing;
using Microsoft.Drawing;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// A title bar between groups of rows; it takes no taps.
    /// </summary>
    public class SensePanelDividerItem : SensePanelItemBase
    {
        /// <summary>
        /// The divider's height on a QVGA screen, doubled on VGA.
        /// </summary>
        internal const int DividerHeight = 20;

        string text;

        public SensePanelDividerItem(string name, string text) : base(name)
        {
            this.text = text;
            // This replaces the base's default row height: 20 pixels on QVGA, 40 on VGA.
            Height = Resolution.Scale(DividerHeight);
            // Turning the separator off stops the base OnRender from drawing a line under the
            // divider.
            ShowSeparator = false;
        }

        /// <summary>
        /// Assigning an unchanged text does nothing. A new one asks the list to repaint the row.
        /// </summary>
        public string Text { get { return text; } set { Set(ref text, value); } }

        protected override void Render(Graphics g, Rectangle rect)
        {
            SenseAPIs.SenseImage.Panel.Draw.DividerImage(g, rect.Top, rect.Width);
            SenseAPIs.SenseFont.Panel.Draw.DividerText(g, text, rect);
        }
    }

    /// <summary>
    /// A row holding one push button; a tap on the row clicks it.
    /// </summary>
    public class SensePanelButtonItem : SensePanelItemBase
    {
        public delegate void ClickEventHandler(object sender);

        string text;

        public SensePanelButtonItem(string name) : base(name)
        {
        }

        public event ClickEventHandler OnClick;

        public string Text { get { return text; } set { Set(ref text, value); } }

        protected override void OnTap(int x, int y)
        {
            // This runs from OnTap, so a press that slides off the row before release fires
            // nothing.
            if (OnClick != null)
                OnClick(this);
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            int margin = Resolution.LRMargin;
            // The button is inset by the margin left and right, and by half the margin plus one at
            // the top and bottom. On QVGA, with a margin of 6, a row at (0, 0, 240, 40) gives a
            // button at (6, 4, 228, 32).
            Rectangle button = Rectangle.Inflate(rect, -margin, -margin / 2 - 1);
            // The rounded corners are twice the margin across, 12 by 12 on QVGA.
            g.DrawGradientRoundedRectangle(button, Color.DimGray, Color.White, Color.Gainsboro, new Size(margin * 2, margin * 2));
            SenseAPIs.SenseFont.Control.Draw.ButtonText(g, text, button, Enabled, false);
        }
    }

    /// <summary>
    /// A row with a primary and a secondary line and an on/off switch at its right end.
    /// </summary>
    public class SensePanelOnOffItem : SensePanelStatusItem
    {
        public delegate void StatusEventHandler(object sender, ItemStatus status);

        public SensePanelOnOffItem(string name) : base(name)
        {
        }

        public event StatusEventHandler OnStatusChanged;

        /// <summary>
        /// This is reached only from the Status setter, after the value has actually changed.
        /// </summary>
        protected override void ReportStatus(ItemStatus status)
        {
            if (OnStatusChanged != null)
                OnStatusChanged(this, status);
        }

        /// <summary>
        /// Only a tap on the switch toggles it, unless ProcessEntireButton lets the whole row.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            // The bool result of ToggleOnButton is not needed here. A tap off the switch simply
            // leaves Status as it was.
            ToggleOnButton(x);
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            int margin = Resolution.LRMargin;
            // ButtonWidth is 50 on QVGA. A row at (0, 0, 240, 40) gives a toggle at (190, 10, 44,
            // 20), centred vertically, with the text area ending at x 190.
            Rectangle toggle = new Rectangle(rect.Right - ButtonWidth, rect.Top + rect.Height / 4, ButtonWidth - margin, rect.Height / 2);
            // Passing no thumbnail means the text starts right after the left margin.
            RenderPanelText(g, Rectangle.FromLTRB(rect.Left, rect.Top, toggle.Left, rect.Bottom), PrimaryText, SecondaryText, null, null);
            bool on = Status == ItemStatus.On;
            SenseAPIs.SenseImage.Control.Draw.OnOffImage(g, toggle, on, Pressed, Enabled);
            SenseAPIs.SenseFont.Panel.Draw.OnOffText(g, toggle, on, Enabled);
        }
    }

    /// <summary>
    /// A label and a text, on one line or on several.
    /// </summary>
    public class SensePanelTextboxItem : SensePanelItemBase
    {
        string labelText, text;
        int labelWidth;
        bool multiline, wordWrap;

        /// <summary>
        /// The parameterless constructor leaves the row without a name.
        /// </summary>
        public SensePanelTextboxItem() : this(null)
        {
        }

        public SensePanelTextboxItem(string name) : base(name)
        {
        }

        public string LabelText { get { return labelText; } set { Set(ref labelText, value); } }

        /// <summary>
        /// The share of the row's width, in percent, that the label takes.
        /// </summary>
        public int LabelWidth { get { return labelWidth; } set { Set(ref labelWidth, value); } }

        public string Text { get { return text; } set { Set(ref text, value); } }

        public bool ReadOnly { get; set; }
        public bool Multiline { get { return multiline; } set { Set(ref multiline, value); } }
        public bool WordWrap { get { return wordWrap; } set { Set(ref wordWrap, value); } }

        protected override void Render(Graphics g, Rectangle rect)
        {
            int margin = Resolution.LRMargin;
            Rectangle area = Rectangle.Inflate(rect, -margin, -margin / 2);
            // LabelWidth is a percentage of the inset area. For example, a 240x40 row on QVGA
            // gives an area of (6, 3, 228, 34). With LabelWidth 40 the label ends at 6 + 228 * 40
            // / 100 = 97, using integer division. With the default of 0 the label has no width.
            int labelRight = area.Left + area.Width * labelWidth / 100;
            // In multiline mode the label keeps only a 20-pixel (scaled) strip at the top, so the
            // text can run down the full height beside it.
            Rectangle label = Rectangle.FromLTRB(area.Left, area.Top, labelRight, multiline ? area.Top + Resolution.Scale(20) : area.Bottom);
            SenseAPIs.SenseFont.Panel.Draw.LabelText(g, labelText, StringAlignment.Near, label, Enabled);
            Rectangle textArea = Rectangle.FromLTRB(labelRight + margin, area.Top, area.Right, area.Bottom);
            // Wrapping happens only when both Multiline and WordWrap are set. Every other
            // combination draws without wrapping, trimmed with an ellipsis.
            StringFormatFlags flags = multiline ? (wordWrap ? 0 : StringFormatFlags.NoWrap) : StringFormatFlags.NoWrap;
            using (SolidBrush brush = new SolidBrush(Enabled ? Color.Black : Color.DarkGray))
            using (StringFormat format = new StringFormat(flags) { LineAlignment = multiline ? StringAlignment.Near : StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
                g.DrawString(multiline ? text ?? "" : FirstLine(text), SenseAPIs.SenseFont.Control.DefaultFont, brush, textArea, format);
        }

        static string FirstLine(string text)
        {
            // Splitting on either CR or LF means "a\r\nb" shows "a". A null text shows as empty.
            return (text ?? "").Split('\r', '\n')[0];
        }
    }
}
