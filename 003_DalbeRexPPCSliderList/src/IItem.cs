using System.Collections.Generic;
using System.Drawing;

namespace DalbeRex.PPC.SliderList
{
	public delegate void VisibleChanged(IItem Item);
	public delegate void ItemChecked(IItem Item, bool Checked);
	public delegate void ItemFocused(IItem Item);
	/// <summary>
	/// A row in a SliderList; Height and Paint define how it is laid out and drawn.
	/// </summary>
	public interface IItem
	{
		#region Method (1) 

		void Paint(Graphics G, int Top, int Width);

		#endregion Method 

		#region Events (1) 

		/// <summary>
		/// Groups count visible sub-items from this event, so it should fire only when Visible
		/// actually changes.
		/// </summary>
		event VisibleChanged OnVisibleChanged;

		#endregion Events 

		#region Properties (7) 

		int Height { get; }

		bool Selected
		{
			get; // return true if this is the selected item
			set; // Set the item as the selected one
		}

		List<IItem> ChildItems
		{
			get;
			set;
		}

		bool Visible
		{
			get; // Return true is item is visible
			set; // Show / hide item
            
		}

		bool Enabled
		{
			get; 
			set;
		}

		void Click(Point Position); // User clicked on the item
		object Tag
		{
			get; // get the user data
			set; // set the user data
		}
		#endregion Properties
	}
}
