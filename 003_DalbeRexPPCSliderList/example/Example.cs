// One window with a SliderList: a text item, check items with a thumbnail, a radio group, a
// group with sub-items and a parent item with child items (swipe left on it, right to return).
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DalbeRex.PPC.SliderList;

static class Example
{
	// A plain square picture; its magenta top-left pixel is the colour drawn transparent.
	static Bitmap Picture(Color color, int side)
	{
		Bitmap bitmap = new Bitmap(side, side);
		using (Graphics g = Graphics.FromImage(bitmap))
		{
			g.Clear(Color.Magenta);
			using (Brush brush = new SolidBrush(color))
				g.FillRectangle(brush, 1, 1, side - 2, side - 2);
		}
		return bitmap;
	}

	static T Item<T>(T item, string text) where T : TextItem
	{
		item.Text = text;
		item.Font = SystemFonts.DefaultFont;
		item.TextColor = Color.White;
		return item;
	}

	static Form form;

	static void ShowThumbnailClicked(IItem item)
	{
		form.Text = ((TextItem)item).Text + ": thumbnail";
	}

	static void Main()
	{
		form = new Form { Text = "SliderList example", ClientSize = new Size(240, 320) };
		SliderList list = new SliderList { Dock = DockStyle.Fill };
		form.Controls.Add(list);

		list.AddItem(Item(new TextItem(list), "Drag to scroll; tap a box to check it"));
		for (int i = 1; i <= 3; i++)
		{
			CheckItem check = Item(new CheckItem(list), "Check item " + i);
			check.Thumbnail = Picture(Color.SteelBlue, 32);
			check.IconChecked = Picture(Color.LimeGreen, 24);
			check.IconUnchecked = Picture(Color.DimGray, 24);
			check.OnThumbnailClicked += new ThumbnailClicked(ShowThumbnailClicked);
			list.AddItem(check);
		}

		RadioGroupItem radios = Item(new RadioGroupItem(list), "Radio group");
		list.AddItem(radios);
		GroupItem group = Item(new GroupItem(list), "Group (tap to collapse)");
		group.IconExpanded = Picture(Color.Gray, 16);
		group.IconCollapsed = Picture(Color.White, 16);
		list.AddItem(group);
		for (int i = 1; i <= 3; i++)
		{
			RadioItem radio = Item(new RadioItem(list), "Radio " + i);
			radio.IconChecked = Picture(Color.LimeGreen, 20);
			radio.IconUnchecked = Picture(Color.DimGray, 20);
			radios.AddSubItem(radio);
			group.AddSubItem(Item(new TextItem(list), "Sub-item " + i));
		}

		ParentItem parent = Item(new ParentItem(list), "Parent: swipe left");
		parent.IconShowMore = Picture(Color.Orange, 16);
		parent.ChildItems = new List<IItem> { Item(new TextItem(list), "Child 1: swipe right"), Item(new TextItem(list), "Child 2") };
		list.AddItem(parent);

		Application.Run(form);
	}
}
