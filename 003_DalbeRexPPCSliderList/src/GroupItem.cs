/*
 * Keeps a collapsible group row whose sub-items sit directly after it in the owning SliderList
 * while it is expanded and are removed from that list while it is collapsed. AddSubItem and
 * RemoveSubItem track the sub-items and subscribe to their visibility changes. They keep a count
 * of visible sub-items so the group hides itself when none remain. Toggling through the Expanded
 * property or a click calls InsertDeleteItems, which rebuilds the list positions in one
 * BeginUpdate/EndUpdate batch.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Drawing;

namespace DalbeRex.PPC.SliderList
{
	public class GroupItem : TextItem
	{
		#region Fields (2) 

		protected List<IItem> subItems = new List<IItem>();
		/// <summary>
		/// Kept in step by AddSubItem, RemoveSubItem and the visibility handler; CheckVisible hides
		/// the group when this reaches zero.
		/// </summary>
		protected int visibleSubItemsCount = 0;

		#endregion Fields 

		#region Constructors (1) 

		public GroupItem(SliderList SL)
			: base(SL)
		{
		}

		#endregion Constructors 

		#region Methods (5) 

		// Public Methods (2) 

		public virtual void AddSubItem(IItem SubItem)
		{
			subItems.Add(SubItem);
			SubItem.OnVisibleChanged += new VisibleChanged(SubItem_OnVisibleChanged);
			if (SubItem.Visible)
				visibleSubItemsCount++;

			// The new sub-item goes right after the existing ones: with the group at index 5 and
			// two sub-items already added, Count is now 3 and it lands at 8. A collapsed group
			// inserts it when it expands.
			if (expanded)
				sliderList.InsertItem(sliderList.IndexOf(this) + subItems.Count, SubItem);
		}

		public virtual void RemoveSubItem(IItem SubItem)
		{
			// Only an item that was actually in the group is unsubscribed and uncounted.
			if (subItems.Remove(SubItem))
			{
				SubItem.OnVisibleChanged -= new VisibleChanged(SubItem_OnVisibleChanged);
				if (SubItem.Visible)
				{
					visibleSubItemsCount--;
					CheckVisible();
				}
			}
		}

		// Protected Methods (1) 

		protected void InsertDeleteItems()
		{
			sliderList.BeginUpdate();
			if (!expanded)
			{
				foreach (IItem subItem in subItems)
				{
					sliderList.RemoveItem(subItem);
				}
			}
			else
			{
				int index = sliderList.IndexOf(this);
				for (int i = 0; i < subItems.Count; i++)
				{
					// Offsets start at one so the sub-items follow the group in their stored
					// order: a group at index 5 with three sub-items places them at 6, 7 and 8.
					sliderList.InsertItem(index + i + 1, subItems[i]);
				}
			}
			sliderList.EndUpdate();
		}




		// Other Methods (2) 

		private void CheckVisible()
		{
			// Example: hiding the last visible of two sub-items takes the count from 1 to 0 and
			// hides the group; any count above zero shows it again.
			if (visibleSubItemsCount == 0)
			{
				Visible = false;
				if (sliderList != null)
					sliderList.Invalidate();
			}
			else
			{
				Visible = true;
				if (sliderList != null)
					sliderList.Invalidate();
			}

		}


		/// <summary>
		/// Each notification moves the count by one toward the item's new Visible value, then
		/// re-evaluates the group's own visibility.
		/// </summary>
		protected void SubItem_OnVisibleChanged(IItem Item)
		{
			if (Item.Visible)
			{
				visibleSubItemsCount++;
				CheckVisible();
			}
			else
			{
				visibleSubItemsCount--;
				CheckVisible();
			}
		}

		#endregion Methods 

		#region Properties (3) 

		/// <summary>
		/// Starts true, so sub-items added before any toggle are inserted into the list
		/// immediately.
		/// </summary>
		bool expanded = true;

		Bitmap iconExpanded;

		public Bitmap IconExpanded
		{
			get { return iconExpanded; }
			set { iconExpanded = value; }
		}
		Bitmap iconCollapsed;

		public Bitmap IconCollapsed
		{
			get { return iconCollapsed; }
			set { iconCollapsed = value; }
		}

		public bool Expanded
		{
			get { return expanded; }
			set
			{
				// The guard skips a rebuild when the value is unchanged, which would otherwise
				// insert the sub-items a second time.
				if (expanded != value)
				{
					expanded = value;
					InsertDeleteItems();
				}
			}
		}

		#endregion Properties 

		#region "Paint & Click" (2) 

		protected Rectangle IconRect = new Rectangle(-1, -1, -1, -1);
		public override void Paint(Graphics G, int Top, int Width)
		{
			// Find image
			int textX = 3, imageWidth = 0;
			Bitmap image = null;
			if (IconExpanded != null && IconCollapsed != null)
			{
				image = IconExpanded;
				if (Expanded)
					image = IconCollapsed;

				int imageHeight = image.Height;
				imageWidth = image.Width;
				// The same margin centres the icon vertically and offsets it horizontally: height
				// 40 and a 16-pixel icon give 12, so the text begins at 2*12+16 = 40; without both
				// icons the text begins at 3.
				textX = (height - imageHeight) / 2;

				// Calculate icon rect
				IconRect = new Rectangle(textX, Top + textX, image.Width, image.Height);
			}

			// Calculate text rectangle
			this.textRect = new Rectangle(2 * textX + imageWidth, Top + 4, Width - 3, height - 9);

			// Paint text
			base.Paint(G, Top, Width);

			// Paint image
			if (image != null)
				G.DrawImageTransparent(image, IconRect);
		}


		/// <summary>
		/// Any position toggles, as long as both icons are set; the field is flipped directly
		/// because the value always changes here.
		/// </summary>
		public override void Click(Point Position)
		{
			if (IconExpanded != null && IconCollapsed != null)
			{
				expanded = !expanded;
				InsertDeleteItems();
			}
		}


		#endregion "Paint & Click" 
	}
}
