/*
 * Draws a row's text over the base background, wrapped inside a rectangle inset from the row
 * edges. When the text needs fewer lines than the rectangle holds, the text is shifted down toward
 * the vertical middle.
 */
using System.Drawing;

namespace DalbeRex.PPC.SliderList
{
    public class TextItem : BaseItem
    {
        #region Member
        private string text = null;
        public string Text
        {
            get { return text; }
            set { text = value; }
        }

        private Font font = null;
        public Font Font
        {
            get { return font; }
            set { font = value; }
        }

        private Color color;
        public Color TextColor
        {
            get { return color; }
            set { color = value; }
        }
        protected Rectangle textRect = new Rectangle(-1, -1, -1, -1);
        #endregion

        public TextItem(SliderList SL) : base(SL) { }

        public override void Paint(Graphics G, int Top, int Width)
        {
            base.Paint(G, Top, Width);
            bool draweall = false;
            // An X of -1 means no rectangle is set yet. One is then built from this row's Top: 3
            // px in from the left, 4 px down, and 9 px shorter than the row.
            if (textRect.X == -1) textRect = new Rectangle(3, Top + 4, Width - 3, height - 9);
            else draweall = true;
            Brush brush = new SolidBrush(TextColor);

            SizeF size = G.MeasureString(Text, Font);
            // For example, with text 250 wide in a rectangle 117 wide, lines = 2 + 1 = 3. With a
            // 51-high rectangle and a 12-high font, rlines = 4. That gives fill = 1, so the text
            // moves down by 6 and the rectangle shrinks by 6.
            int lines = (int)(size.Width / textRect.Width) + 1;
            int rlines = (int)(textRect.Height / size.Height);
            if (rlines > lines)
            {
                int fill = rlines - lines;
                textRect.Y += (int)(fill * size.Height / 2);
                textRect.Height -= (int)(fill * size.Height / 2);
            }

            G.DrawString(Text, Font, brush, textRect);
            brush.Dispose();
            // Resetting the marker makes the next paint rebuild the rectangle for that call's Top.
            if (!draweall) textRect.X = -1;
            
        }
    }
}
