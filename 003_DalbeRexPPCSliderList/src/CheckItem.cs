/*
 * Draws a text row with an optional thumbnail on the left and a two-state check icon on the right,
 * and reacts to taps on either. Paint works out both image areas from the row height and bitmap
 * sizes, narrows the text area between them, lets the base class draw, then draws the images on
 * top. Click hit-tests against the areas stored by the latest Paint.
 */
namespace DalbeRex.PPC.SliderList
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;


	public class CheckItem : TextItem
	{
		public event ItemChecked OnItemChecked;
		public event ThumbnailClicked OnThumbnailClicked;

		private Bitmap thumbnail = null;
		public Bitmap Thumbnail
		{
			get
			{
				return thumbnail;
			}
			set
			{
				thumbnail = value;
			}
		}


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


		/// <summary>
		/// Set by Paint in control coordinates and read by Click; until Paint has set them, their
		/// negative size makes Contains false for every point.
		/// </summary>
		protected Rectangle ThumbRect = new Rectangle(-1, -1, -1 , -1);
		protected Rectangle CheckRect = new Rectangle(-1, -1, -1 , -1);

		
		public CheckItem(SliderList SL) : base(SL){;}


		/// <summary>
		/// Each image is centred vertically and inset horizontally by the same margin. With height
		/// 40, a 32x32 thumbnail, a 24x24 icon and width 200: thumbnail at x 4, icon at x 200 - 8 -
		/// 24 = 168, text from x 40 with width 200 - 40 - 40 = 120.
		/// </summary>
		public override void Paint(Graphics G, int Top, int Width)
		{
			// Thumb
			int i = 3;
			int j = 0;
			if(Thumbnail != null)
			{
				int y = Thumbnail.Height;
				j = thumbnail.Width;
				i = (this.height - y) / 2;
				ThumbRect = new Rectangle(i, Top + i, thumbnail.Width, thumbnail.Height);
			}

			// Check
			int k = 3;
			int l = 0;
			Bitmap bmp = null;
			// Both icons must be set; with only one, no check icon is drawn and CheckRect is not
			// updated.
			if(IconUnchecked != null && IconChecked != null)
			{
				bmp = isChecked ? IconChecked : IconUnchecked;
				int x = bmp.Height;
				l = bmp.Width;
				k = (this.height - x) / 2;
				CheckRect = new Rectangle(Width - k - bmp.Width, Top + k, bmp.Width, bmp.Height);
			}		

			// Text			
			this.textRect = new Rectangle(2 * i + j, Top + 4, Width - (2 * i + j) - (2 * k + l), this.height - 9);

			// Basisklasse
			base.Paint (G, Top, Width);

			// Thumb
			if(Thumbnail != null)
				Microsoft.Drawing.GraphicsExtension.DrawImageTransparent(G, thumbnail, ThumbRect);

			// Check
			if(IconUnchecked != null && IconChecked != null)
				Microsoft.Drawing.GraphicsExtension.DrawImageTransparent(G, bmp, CheckRect);
		}


		/// <summary>
		/// A tap on the thumbnail only raises OnThumbnailClicked. A tap on the check icon toggles
		/// the state, repaints the list and reports the new state.
		/// </summary>
		public override void Click(Point Position)
		{
			base.Click(Position);
			if(this.ThumbRect.Contains(Position))
			{
				if(this.OnThumbnailClicked != null)
					this.OnThumbnailClicked(this);
			}
			else
				if(this.CheckRect.Contains(Position))
				{
					this.Checked = !Checked;
					if(this.sliderList != null)
						sliderList.Invalidate();
					if(this.OnItemChecked != null)
						this.OnItemChecked(this, Checked);
				}
		}
	}
}
