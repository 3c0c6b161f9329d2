namespace DalbeRex.PPC.SliderList
{
	/// <summary>
	/// A group whose radio sub-items allow only one checked entry at a time.
	/// </summary>
	public class RadioGroupItem : GroupItem
	{
		public RadioGroupItem(SliderList SL)
			: base(SL)
		{
		}

		RadioItem oldChecked = null;
		object lockObject = new object();
		public override void AddSubItem(IItem SubItem)
		{
			base.AddSubItem(SubItem);
			if (SubItem is RadioItem)
			{
				((RadioItem)SubItem).OnItemChecked += new ItemChecked(RadioGroupItem_OnItemChecked);
			}
		}

		protected void RadioGroupItem_OnItemChecked(IItem Item, bool Checked)
		{
			lock (lockObject)
			{
				// New item is checked
				if (Checked)
				{
					// Uncheck the old radio button
					if ((oldChecked != null) && (oldChecked != Item))
						oldChecked.Checked = false;

					oldChecked = (RadioItem)Item;
					sliderList.Invalidate();
				}
			}
		}
	}
}
