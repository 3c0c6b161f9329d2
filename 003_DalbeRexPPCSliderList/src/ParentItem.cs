/*
 * Draws a text row with an optional thumbnail on the left and a show-more icon on the right, and
 * routes clicks by where they land. Paint stores the thumbnail and icon rectangles in fields, and
 * Click hit-tests against them, so a click is matched against the positions from the latest Paint.
 * A thumbnail hit raises OnThumbnailClicked, and an icon hit asks the SliderList to slide to the
 * children.
 */
using System;
using System.Drawing;
using Microsoft.Drawing;

namespace DalbeRex.PPC.SliderList
{
	public delegate void ThumbnailClicked(IItem Item);
	public class ParentItem : TextItem
	{
		#region Fields (1) 

		ThumbnailClicked thumbnailClicked;

		#endregion Fields 

		#region Constructors (1) 

		public ParentItem(SliderList SL)
			: base(SL)
		{
		}

		#endregion Constructors 

		#region Events (1) 

		public event ThumbnailClicked OnThumbnailClicked
		{
			add { thumbnailClicked += value; }
			remove { thumbnailClicked -= value; }
		}

		#endregion Events 

		#region Properties (2) 

		Bitmap thumbnail;

		public Bitmap Thumbnail
		{
			get { return thumbnail; }
			set { thumbnail = value; }
		}

		Bitmap iconShowMore;

		public Bitmap IconShowMore
		{
			get { return iconShowMore; }
			set { iconShowMore = value; }
		}

		#endregion Properties 

		#region "Paint & Click" (2) 

		/// <summary>
		/// Negative width and height make Contains return false, so neither region matches before
		/// it is first painted.
		/// </summary>
		protected Rectangle ChildRect = new Rectangle(-1, -1, -1, -1);
		protected Rectangle ThumbRect = new Rectangle(-1, -1, -1, -1);
		public override void Paint(Graphics G, int Top, int Width)
		{
			int textX = 3, imageWidth = 0;
			// Find thumbnail
			if (Thumbnail != null)
			{
				int imageHeight = Thumbnail.Height;
				imageWidth = Thumbnail.Width;
				textX = (height - imageHeight) / 2;

				// Calculate icon rect
				ThumbRect = new Rectangle(textX, Top + textX, Thumbnail.Width, Thumbnail.Height);
			}

			// Find Icon
			int childX = 3, childWidth = 0;
			if (IconShowMore != null)
			{
				int childHeight = IconShowMore.Height;
				childWidth = IconShowMore.Width;
				childX = (height - childHeight) / 2;

				// Calculate icon rect
				ChildRect = new Rectangle(Width - childX - IconShowMore.Width, Top + childX, IconShowMore.Width, IconShowMore.Height);
			}

			// Calculate text rectangle
			this.textRect = new Rectangle(2 * textX + imageWidth, Top + 4, Width - (2 * textX + imageWidth) - (2 * childX + childWidth), height - 9);

			// Paint text
			base.Paint(G, Top, Width);

			// Paint thumbnail
			if (Thumbnail != null)
				G.DrawImageTransparent(Thumbnail, ThumbRect);

			// Paint children icon
			if (IconShowMore != null)
				G.DrawImageTransparent(IconShowMore, ChildRect);
		}

		public override void Click(Point Position)
		{
			// The base click runs before the hit test; the thumbnail is tested first, so it wins
			// if the two regions overlap.
			base.Click(Position);

			// Thumbnail clicked
			if (ThumbRect.Contains(Position))
			{
				// Raised only when a handler is attached.
				if (thumbnailClicked != null)
					thumbnailClicked(this);
			}
			// Child clicked
			else if (ChildRect.Contains(Position))
			{
				sliderList.SlideToChildren();
			}
		}

		#endregion "Paint & Click" 
	}
}
