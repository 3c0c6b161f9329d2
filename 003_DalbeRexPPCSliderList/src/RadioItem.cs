/*
 * Draws a text row with a left-hand icon that reflects Checked. A tap anywhere on the row sets it
 * checked, repaints the owning list and raises OnItemChecked. Click only ever sets true, so only
 * the Checked setter can clear it.
 */
namespace DalbeRex.PPC.SliderList
{
	using System.Drawing;
	using System.Windows.Forms;


	public class RadioItem : TextItem
	{
		public event ItemChecked OnItemChecked;

		private Bitmap iconUnchecked = null;
		public Bitmap IconUnchecked
		{
			get
			{
				return iconUnchecked;
			}
			set
			{
				iconUnchecked = value;
			}
		}

		private Bitmap iconChecked = null;
		public Bitmap IconChecked
		{
			get
			{
				return iconChecked;
			}
			set
			{
				iconChecked = value;
			}
		}

		private bool isChecked = false;
		public bool Checked
		{
			get
			{
				return isChecked;
			}
			set
			{
				isChecked = value;
			}
		}


		protected Rectangle CheckRect = new Rectangle(-1, -1, -1 , -1);


		public RadioItem(SliderList SL) : base(SL){;}


		public override void Paint(Graphics G, int Top, int Width)
		{	
			// Check
			int k = 3;
			int l = 0;
			Bitmap bmp = null;
			if(IconUnchecked != null && IconChecked != null)
			{
				bmp = Checked ? IconChecked : IconUnchecked;
				int x = bmp.Height;
				l = bmp.Width;
				k = (this.height - x) / 2;
				// The icon is centred vertically with the same left margin. With height 40 and a
				// 20-pixel icon, k is 10 and the text starts at x 40.
				CheckRect = new Rectangle(k, Top + k, bmp.Width, bmp.Height);
			}
			// Text
			this.textRect = new Rectangle(2 * k + l, Top + 4, Width - 3, this.height - 9);

			// Basisklasse
			base.Paint (G, Top, Width);

			// Check
			if(IconUnchecked != null && IconChecked != null)
				Microsoft.Drawing.GraphicsExtension.DrawImageTransparent(G, bmp, CheckRect);
		}


		public override void Click(Point Position)
		{
			base.Click(Position);
			// Unlike CheckItem, there is no hit test, so any point on the row counts.
			Checked = true;
			if(this.sliderList != null)
				sliderList.Invalidate();
			if(this.OnItemChecked != null)
				this.OnItemChecked(this, Checked);
		}
	}
}
