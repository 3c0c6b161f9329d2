/*
 * Extends the group so its RadioItem sub-items behave as one exclusive choice: checking one
 * unchecks every other RadioItem in the group and repaints the list.
 */
namespace DalbeRex.PPC.SliderList
{
	public class RadioGroupItem : GroupItem
	{
		public RadioGroupItem(SliderList SL)
			: base(SL)
		{
		}

		object lockObject = new object();
		public override void AddSubItem(IItem SubItem)
		{
			base.AddSubItem(SubItem);
			// Other item types still join the group but take no part in the exclusion.
			if (SubItem is RadioItem)
			{
				((RadioItem)SubItem).OnItemChecked += new ItemChecked(RadioGroupItem_OnItemChecked);
			}
		}

		public override void RemoveSubItem(IItem SubItem)
		{
			base.RemoveSubItem(SubItem);
			if (SubItem is RadioItem)
			{
				((RadioItem)SubItem).OnItemChecked -= new ItemChecked(RadioGroupItem_OnItemChecked);
			}
		}

		protected void RadioGroupItem_OnItemChecked(IItem Item, bool Checked)
		{
			// Notifications with Checked false are ignored, so only checking an item triggers the
			// sweep over the other sub-items.
			lock (lockObject)
			{
				// New item is checked
				if (Checked)
				{
					// Uncheck the old radio button, also one that was checked in code
					foreach (IItem subItem in subItems)
						if ((subItem != Item) && (subItem is RadioItem))
							((RadioItem)subItem).Checked = false;

					sliderList.Invalidate();
				}
			}
		}
	}
}
