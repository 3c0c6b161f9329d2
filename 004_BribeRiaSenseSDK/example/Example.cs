// One window: a SenseListControl with one item of each kind on the left, one of each stand-alone
// control on the right.
using System.Drawing;
using System.Windows.Forms;
using BribeRia.SenseSDK;

static class Example
{
	static void Main()
	{
		Form form = new Form { Text = "Sense SDK example", ClientSize = new Size(480, 560), BackColor = Color.White };
		// The list fills the left half of the 480-wide form at full height. The stand-alone
		// controls are placed from x 244 in the loop below.
		SenseListControl list = new SenseListControl { Bounds = new Rectangle(0, 0, 240, 560) };
		list.AddItem(new SensePanelDividerItem("divider", "Panel items"));
		list.AddItem(new SensePanelButtonItem("button") { Text = "Button item" });
		list.AddItem(new SensePanelOnOffItem("onoff") { PrimaryText = "On/off item" });
		list.AddItem(new SensePanelCheckboxItem("checkbox") { PrimaryText = "Checkbox item" });
		SensePanelMoreItem more = new SensePanelMoreItem("more") { PrimaryText = "More item", SecondaryText = "tap for its children" };
		more.Children.Add(new SensePanelCheckboxItem("child") { PrimaryText = "Child item" });
		list.AddItem(more);
		// Each combo entry pairs a shown text with a value. SelectedIndex 0 starts the item on
		// "First".
		SensePanelComboItem combo = new SensePanelComboItem("combo") { LabelText = "Combo item" };
		combo.Items.Add(new SensePanelComboItem.Item("First", 1));
		combo.Items.Add(new SensePanelComboItem.Item("Second", 2));
		combo.SelectedIndex = 0;
		list.AddItem(combo);
		list.AddItem(new SensePanelTextboxItem("textbox") { LabelText = "Textbox", LabelWidth = 40, Text = "one line of text" });
		list.AddItem(new SensePanelTrackbarItem("Trackbar item"));
		// Both radio items share GroupName "radio", and A is the one that starts On.
		list.AddItem(new SensePanelRadioItem("Radio item A") { GroupName = "radio", Status = ItemStatus.On });
		list.AddItem(new SensePanelRadioItem("Radio item B") { GroupName = "radio" });
		// This is 7:30 in the morning, given as a 12-hour time with its meridiem.
		list.AddItem(new SensePanelTimeItem("time") { PrimaryText = "Time item", Time = new Time(7, 30, Meridiem.AM) });
		form.Controls.Add(list);

		SenseComboControl comboControl = new SenseComboControl();
		comboControl.Items.Add(new SenseComboControl.Item("Red", Color.Red));
		comboControl.Items.Add(new SenseComboControl.Item("Green", Color.Green));
		comboControl.Items.Add(new SenseComboControl.Item("Blue", Color.Blue));
		comboControl.SelectedIndex = 0;
		SenseMaskedEditControl masked = new SenseMaskedEditControl { StdInputMask = SenseInputMaskType.Time };
		// The controls are stacked top to bottom in this order by the loop that follows.
		Control[] controls =
		{
			new SenseHeaderControl { Text = "Stand-alone controls" },
			new SenseButtonControl { Text = "Button" },
			new SenseCheckboxControl { Text = "Checkbox" },
			new SenseOnOffControl { Text = "On/off" },
			new SenseNumericControl { Minimum = 0, Maximum = 10, Value = 5 },
			new SenseNumericFSControl { Minimum = 0, Maximum = 100, Value = 50, Height = 60 },
			new SenseTimeFSControl { Value = new Time(13, 45), Height = 60 },
			comboControl,
			new SenseLabelControl { Text = "Label", TextAlign = HorizontalAlignment.Center },
			masked,
			new SenseTextboxControl { Text = "Textbox" },
			new SenseRadioControl { Text = "Radio A", GroupName = "radio", Status = ItemStatus.On },
			new SenseRadioControl { Text = "Radio B", GroupName = "radio" },
		};
		int top = 0;
		foreach (Control control in controls)
		{
			// A control taller than 40 keeps its own height as its slot. Any other control gets a
			// 36-pixel slot, so the two FS controls set to 60 get 60 and the rest get 36.
			int height = control.Height > 40 ? control.Height : 36;
			// The 2-pixel inset at the top and bottom leaves a 4-pixel gap between slots. For
			// example, the first control, with a slot of 36, lands at (244, 2, 232, 32). The x of
			// 244 and width of 232 leave 4 pixels on each side of the column (244 + 232 = 476 of
			// 480).
			control.Bounds = new Rectangle(244, top + 2, 232, height - 4);
			form.Controls.Add(control);
			// The next slot starts directly under this one, whatever this control's own height
			// ends up being.
			top += height;
		}
		Application.Run(form);
	}
}
