/*
 * Drives the library's custom controls as a user would, without showing most of them. Protected
 * mouse and paint handlers are called through reflection, and the tests then check the reported
 * events, the resulting state and chosen pixels of the painted image. The combo and menu tests
 * need a shown form, and the panel-item test needs a running list window. A timer answers the
 * modal time dialog that a tap opens while the tap is still running. The masked edit is typed into
 * through its own key handler, so each character is either refused or inserted as a real keystroke
 * would be.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Xunit;

namespace SenseSDK.Tests
{
    /// <summary>
    /// The masked edit with typing reachable from the tests: each key goes through the control's
    /// own handler, and the inner box takes what the handler lets through.
    /// </summary>
    sealed class TypedMaskedEdit : SenseMaskedEditControl
    {
        /// <summary>
        /// Single throws unless the control holds exactly one TextBox child, so the tests fail
        /// early if the masked edit is built differently.
        /// </summary>
        public TextBox Inner { get { return Controls.OfType<TextBox>().Single(); } }

        /// <summary>
        /// Feeds the keys one at a time in order and returns the inner box's text after the last
        /// one.
        /// </summary>
        public string Type(string keys)
        {
            TextBox inner = Inner;
            foreach (char key in keys)
            {
                // A fresh KeyPressEventArgs starts unhandled, so a character counts as accepted
                // unless the handler sets Handled.
                var e = new KeyPressEventArgs(key);
                _tb_KeyPress(inner, e);
                // Assigning SelectedText inserts at the caret, replacing any selection, and moves
                // the caret past the insert. Characters the mask itself adds, such as the colon in
                // a time, are left to the handler.
                if (!e.Handled)
                    inner.SelectedText = key.ToString();
            }
            return inner.Text;
        }
    }

    public class ControlTests
    {
        /// <summary>
        /// The protected handlers the tests invoke are non-public instance members of Control.
        /// </summary>
        const BindingFlags NonPublic = BindingFlags.NonPublic | BindingFlags.Instance;
        // The selection greens, light and dark.
        static readonly Color Green = Color.FromArgb(156, 211, 43), DarkGreen = Color.FromArgb(94, 158, 15);

        /// <summary>
        /// The handler is looked up on Control, but invoking a virtual method through reflection
        /// dispatches to the control's override. The event is a single left-button press at (x, y).
        /// </summary>
        static void Mouse(Control control, string handler, int x, int y) =>
            typeof(Control).GetMethod(handler, NonPublic).Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });

        /// <summary>
        /// Down and up at the same point, which the button test shows is what produces a click.
        /// </summary>
        static void Tap(Control control, int x, int y)
        {
            Mouse(control, "OnMouseDown", x, y);
            Mouse(control, "OnMouseUp", x, y);
        }

        /// <summary>
        /// The control is never shown, so its OnPaint is called on a white bitmap of its own size,
        /// and the pixels the tests sample are read from that.
        /// </summary>
        static Bitmap Paint(Control control)
        {
            var bitmap = new Bitmap(control.Width, control.Height);
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.White);
                typeof(Control).GetMethod("OnPaint", NonPublic).Invoke(control, new object[] { new PaintEventArgs(g, control.ClientRectangle) });
            }
            return bitmap;
        }

        [Fact]
        public void Button_LooksPressedWhileDown_ClicksOnlyOnARelease_InsideWhileEnabled()
        {
            var button = new SenseButtonControl { Text = "OK", Size = new Size(100, 30) };
            int clicks = 0;
            button.Click += (sender, e) => clicks++;
            // While the button is held, its top-left area paints near the selection green. After
            // release it is back to white.
            Mouse(button, "OnMouseDown", 50, 15);
            Assert.True(Ui.Near(Green, Paint(button).GetPixel(20, 8), 60));
            Mouse(button, "OnMouseUp", 50, 15);
            Assert.True(Ui.Near(Color.White, Paint(button).GetPixel(20, 8)));
            // Pressing inside and releasing outside at x 150, past the 100-pixel width, must not
            // click. The tap after disabling must not click either, so only the first
            // press-release counts and clicks ends at 1.
            Mouse(button, "OnMouseDown", 50, 15);
            Mouse(button, "OnMouseUp", 150, 15);
            button.Enabled = false;
            Tap(button, 50, 15);
            Assert.Equal(1, clicks);
            Assert.False(((Control)button).Enabled);
        }

        [Fact]
        public void CheckboxAndOnOff_TapTogglesTheStatusAndReportsIt()
        {
            var checkbox = new SenseCheckboxControl { Text = "Check", Size = new Size(120, 30) };
            var onOff = new SenseOnOffControl { Text = "Switch", Size = new Size(120, 30) };
            var reported = new List<ItemStatus>();
            checkbox.OnStatusChanged += (sender, status) => reported.Add(status);
            onOff.OnStatusChanged += (sender, status) => reported.Add(status);
            // The checkbox goes On once. The switch goes On, then Off on the second tap, which
            // gives the three reports in order. The checkbox then paints dark green in its box.
            Tap(checkbox, 10, 15);
            Tap(onOff, 100, 15);
            Tap(onOff, 100, 15);
            Assert.Equal(new[] { ItemStatus.On, ItemStatus.On, ItemStatus.Off }, reported.ToArray());
            Assert.True(Ui.Near(DarkGreen, Paint(checkbox).GetPixel(8, 17), 60));
        }

        [Fact]
        public void Radio_CheckingOneUnchecksTheOthersOfItsGroupOnTheSameParent()
        {
            var panel = new Panel();
            var other = new Panel();
            SenseRadioControl Radio(Control parent, string group)
            {
                var radio = new SenseRadioControl { GroupName = group, Size = new Size(100, 30) };
                parent.Controls.Add(radio);
                return radio;
            }
            // a and b share group "g" on panel, c is in group "h" on the same panel, and elsewhere
            // is in "g" on another parent. Only a's status should be touched by tapping b.
            SenseRadioControl a = Radio(panel, "g"), b = Radio(panel, "g"), c = Radio(panel, "h"), elsewhere = Radio(other, "g");
            // Statuses are set before any handler is attached, so these assignments report
            // nothing.
            a.Status = c.Status = elsewhere.Status = ItemStatus.On;
            var reported = new List<string>();
            foreach (SenseRadioControl radio in new[] { a, b, c, elsewhere })
                radio.OnStatusChanged += (sender, status) => reported.Add(((Control)sender).Name + (status == ItemStatus.On ? " on" : " off"));
            a.Name = "a";
            b.Name = "b";
            // The first tap reports a off and then b on. The second tap on the already-on b
            // reports nothing, so the list holds only those two entries.
            Tap(b, 10, 15);
            Tap(b, 10, 15);
            Assert.Equal(new[] { "a off", "b on" }, reported.ToArray());
        }

        [Fact]
        public void Numeric_KeepsTheValueInRange_TapsOnEachHalfStepIt()
        {
            // The initializer sets Value 15 above Maximum 10. Only 9 is reported after one
            // downward step, so the value was held at 10, and no handler was attached yet to see
            // that.
            var numeric = new SenseNumericControl { Size = new Size(120, 30), Minimum = 0, Maximum = 10, Value = 15 };
            var values = new List<int>();
            numeric.OnValueChanged += (sender, value) => values.Add(value);
            // A tap on the right half at the maximum reports nothing. The left-half tap steps 10
            // down to 9. Raising Minimum to 12 then pulls the value up to 12 and reports it.
            Tap(numeric, 110, 15);
            Tap(numeric, 10, 15);
            numeric.Minimum = 12;
            Assert.Equal(new[] { 9, 12 }, values.ToArray());

            var fullScreen = new SenseNumericFSControl { Size = new Size(240, 100), Maximum = 3, Value = 3 };
            var fullScreenValues = new List<int>();
            fullScreen.OnValueChanged += (sender, value) => fullScreenValues.Add(value);
            // The same rule on the full-screen variant: at Maximum 3 the right-side tap is silent,
            // and the left-side tap reports 2.
            Tap(fullScreen, 200, 50);
            Tap(fullScreen, 20, 50);
            Assert.Equal(new[] { 2 }, fullScreenValues.ToArray());
        }

        [Fact]
        public void TimeFS_TapsMoveHourAndMinuteRoundTheClock_InTheValuesForm()
        {
            var picker = new SenseTimeFSControl { Size = new Size(240, 100), Value = new Time(23, 59) };
            var reported = new List<Time>();
            picker.OnValueChanged += (sender, time) => reported.Add(time);
            // From 23:59 the top-left tap steps the hour and wraps to 00:59. The bottom-right tap
            // steps the minute down to 00:58.
            Tap(picker, 60, 20);
            Tap(picker, 180, 80);
            Assert.Equal(new[] { "00:59", "00:58" }, reported.Select(t => $"{t.Hour:00}:{t.Minute:00}").ToArray());
            // The reported Time is the very object now held in Value, not a copy.
            Assert.Same(picker.Value, reported.Last());

            picker.Value = new Time(11, 30, Meridiem.AM);
            // Stepping 11:30 AM up an hour crosses noon to 12:30 PM and keeps the 12-hour form.
            Tap(picker, 60, 20);
            Assert.Equal((12, 30, Meridiem.PM, false), (picker.Value.Hour, picker.Value.Minute, picker.Value.AmPm, picker.Value.Is24HrFormat));
        }

        [Theory]
        [InlineData(0, 12, Meridiem.AM)]
        [InlineData(12, 12, Meridiem.PM)]
        [InlineData(13, 1, Meridiem.PM)]
        public void Time_ConvertsBetween12And24HoursInPlace(int hour24, int hour12, Meridiem amPm)
        {
            // A Time built from a DateTime starts in 24-hour form. The rows check midnight
            // becoming 12 AM, noon 12 PM and 13 becoming 1 PM, and the way back.
            var time = new Time(new DateTime(2026, 1, 1, hour24, 5, 0));
            Assert.True(time.Is24HrFormat);
            time.ConvertTo12HrFormat();
            Assert.Equal((hour12, 5, amPm, amPm.ToString(), false), (time.Hour, time.Minute, time.AmPm, time.AmPmString, time.Is24HrFormat));
            time.ConvertTo24HrFormat();
            Assert.Equal((hour24, true), (time.Hour, time.Is24HrFormat));
        }

        [Fact]
        public void Combo_TapOffersTheItems_PickingOneSelectsAndReportsIt()
        {
            var form = new Form { ClientSize = new Size(240, 200) };
            // Three items with MaxDropdowns 2 make the dropdown shorter than three item heights.
            var combo = new SenseComboControl { Bounds = new Rectangle(0, 0, 240, 30), MaxDropdowns = 2 };
            combo.Items.Add(new SenseComboControl.Item("Red", 1));
            combo.Items.Add(new SenseComboControl.Item("Green", 2));
            combo.Items.Add(new SenseComboControl.Item("Blue", 3) { Tag = "b" });
            form.Controls.Add(combo);
            form.Show();
            try
            {
                var reported = new List<object>();
                combo.OnSelectedIndexChanged += (sender, index) => reported.Add(index);
                combo.OnSelectedValueChanged += (sender, value) => reported.Add(value);
                Tap(combo, 100, 15);
                // The tap puts the dropdown as a ListBox among the form's controls. Picking an
                // entry must remove it again.
                ListBox dropdown = form.Controls.OfType<ListBox>().Single();
                Assert.Equal(new[] { "Red", "Green", "Blue" }, dropdown.Items.Cast<string>());
                Assert.True(dropdown.Height < 3 * dropdown.ItemHeight);
                // Selecting index 2 reports the index first and then the item's value, 3, and
                // closes the dropdown.
                dropdown.SelectedIndex = 2;
                Assert.Empty(form.Controls.OfType<ListBox>());
                Assert.Equal(new object[] { 2, 3 }, reported.ToArray());
                Assert.Equal(("Blue", (object)"b"), (combo.SelectedText, combo.SelectedItem.Tag));
                // Setting SelectedValue 1 finds Red, so index 0 and value 1 follow the earlier
                // reports. Setting SelectedText "Green" makes the value 2.
                combo.SelectedValue = 1;
                Assert.Equal(new object[] { 2, 3, 0, 1 }, reported.ToArray());
                combo.SelectedText = "Green";
                Assert.Equal(2, combo.SelectedValue);
            }
            finally
            {
                // Closing in finally keeps a failed assertion from leaving the shown form open for
                // later tests.
                form.Close();
            }
        }

        [Fact]
        public void Label_DrawsItsTextAtItsAlignment()
        {
            var label = new SenseLabelControl { Text = "Label", Size = new Size(200, 30), TextAlign = HorizontalAlignment.Right };
            // A column range counts as dark when any pixel in its full 30-pixel height has red
            // below 128, which is where the text was drawn.
            bool Dark(Bitmap b, int from, int to) => Enumerable.Range(from, to - from).Any(x => Enumerable.Range(0, 30).Any(y => b.GetPixel(x, y).R < 128));
            Bitmap right = Paint(label);
            label.TextAlign = HorizontalAlignment.Left;
            Bitmap left = Paint(label);
            // Right-aligned text marks only columns 100 to 199. Left-aligned text marks only
            // columns 0 to 99.
            Assert.Equal((false, true), (Dark(right, 0, 100), Dark(right, 100, 200)));
            Assert.Equal((true, false), (Dark(left, 0, 100), Dark(left, 100, 200)));
        }

        [Fact]
        public void Textbox_InnerBoxCarriesTheTextAndItsEventsReachTheControls()
        {
            var textbox = new SenseTextboxControl { MaxLength = 5, PasswordChar = '*' };
            TextBox inner = textbox.Controls.OfType<TextBox>().Single();
            int changes = 0;
            textbox.TextChanged += (sender, e) => changes++;
            // Six characters go through even with MaxLength 5, since the TextBox limit applies to
            // typing rather than to assigning Text. The one change reaches the outer control's
            // TextChanged.
            textbox.Text = "secret";
            Assert.Equal(('*', 5, 6, 1), (inner.PasswordChar, inner.MaxLength, textbox.TextLength, changes));
            // Selecting from 1 for 3 characters of "secret" in the inner box gives "ecr".
            textbox.Select(1, 3);
            Assert.Equal("ecr", inner.SelectedText);
            textbox.SelectAll();
            Assert.Equal(6, inner.SelectionLength);
        }

        [Theory]
        [InlineData(SenseInputMaskType.Integer, "-12a3", "-123", true)]
        [InlineData(SenseInputMaskType.Float, "1.2.3", "1.23", true)]
        [InlineData(SenseInputMaskType.PositiveInteger, "-5", "5", true)]
        [InlineData(SenseInputMaskType.PositiveFloat, "-2.", "2.", false)]
        [InlineData(SenseInputMaskType.Time, "1234", "12:34", true)]
        [InlineData(SenseInputMaskType.Time, "2560", "25:60", false)]
        [InlineData(SenseInputMaskType.DateGb, "31122026", "31/12/2026", true)]
        [InlineData(SenseInputMaskType.DateUs, "31122026", "31/12/2026", false)]
        [InlineData(SenseInputMaskType.PhoneUk, "01234x5678901", "01234 567890", true)]
        [InlineData(SenseInputMaskType.Postcode, "SW1A 1AA!", "SW1A 1AA", true)]
        public void MaskedEdit_TakesOnlyInputThatFitsItsMask(SenseInputMaskType mask, string typed, string text, bool valid)
        {
            // Each row shows what the mask refuses: the letter in an integer, a second point, a
            // minus where only positives fit, the x and the twelfth digit of the phone number, and
            // the exclamation mark after the postcode. The time mask inserts the colon and the
            // date masks insert the slashes. "25:60" and a US date with month 31 are taken but not
            // valid.
            var edit = new TypedMaskedEdit { StdInputMask = mask };
            Assert.Equal(text, edit.Type(typed));
            Assert.Equal(valid, edit.IsValid);
        }

        [Fact]
        public void MaskedEdit_CustomMaskPutsItsOwnCharactersIn()
        {
            // In "AA-99" the 1 typed at a letter place is refused, the dash is accepted at its own
            // place, and then the digits are taken, giving "ab-12".
            var edit = new TypedMaskedEdit { InputMask = "AA-99" };
            Assert.Equal("ab-12", edit.Type("a1b-12"));
            Assert.True(edit.IsValid);
            // Setting Value without the dash still shows the mask's dash in the inner box.
            edit.Value = "xy34";
            Assert.Equal("xy-34", edit.Inner.Text);
        }

        [Fact]
        public void PanelRadioAndTimeItems_ShowTheirStateAndReport()
        {
            var list = new TestList();
            SensePanelRadioItem a = new SensePanelRadioItem("A") { GroupName = "g", Status = ItemStatus.On }, b = new SensePanelRadioItem("B") { GroupName = "g" };
            var time = new SensePanelTimeItem("t") { PrimaryText = "Alarm", Time = new Time(7, 30, Meridiem.AM), AutoShowDialog = false };
            list.AddItem(a);
            list.AddItem(b);
            list.AddItem(time);
            var events = new List<string>();
            a.OnStatusChanged += (sender, status) => events.Add("a " + status);
            b.OnClick += sender => events.Add("b click");
            time.OnClick += sender => events.Add("time click");
            time.OnTimeChanged += (sender, t) => events.Add("time " + t.Hour);
            // From the events, the first tap on b turns a off, with b not hooked for status, and
            // the second tap raises b's click. With AutoShowDialog off, the time item only reports
            // its click.
            list.Tap(b, 220);
            list.Tap(b, 60);
            list.Tap(time, 60);
            Assert.Equal(new[] { "a isOFF", "b click", "time click" }, events);
            Assert.Equal((ItemStatus.Off, ItemStatus.On), (a.Status, b.Status));

            time.AutoShowDialog = true;
            // With AutoShowDialog on, the tap opens a modal dialog and does not return until it
            // closes. This timer polls for the form holding a time picker, taps its hour-up
            // corner, 7 to 8, and then taps the dialog's only button.
            var timer = new Timer { Interval = 50 };
            timer.Tick += (sender, e) =>
            {
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Controls.OfType<SenseTimeFSControl>().Any());
                if (dialog == null)
                    return;
                timer.Stop();
                SenseTimeFSControl picker = dialog.Controls.OfType<SenseTimeFSControl>().Single();
                Tap(picker, 10, 10);
                Tap(dialog.Controls.OfType<SenseButtonControl>().Single(), 10, 10);
            };
            timer.Start();
            // The tap runs the dialog's loop, so the timer's ticks fire during this call. The
            // timer is disposed only after the dialog has closed.
            list.Tap(time, 60);
            timer.Dispose();
            Assert.Equal("time 8", events.Last());
            Assert.Equal(Meridiem.AM, time.Time.AmPm);
            try
            {
                // Some pixel in columns 200 to 229, at the vertical middle of b, must paint close
                // to dark green now that b is on.
                Assert.Contains(Enumerable.Range(200, 30), x => Ui.Near(DarkGreen, list.Paint().GetPixel(x, b.ClientRectangle.Top + b.ClientRectangle.Height / 2), 30));
            }
            finally
            {
                list.CloseWindow();
            }
        }

        [Fact]
        public void Menu_OffersTheItems_ReportsTheChosenOnesName()
        {
            var form = new Form();
            form.Show();
            // SenseMenu is shown while a form is open, and both are released in finally.
            var menu = new SenseAPIs.SenseMenu();
            try
            {
                string chosen = null;
                menu.OnClick += name => chosen = name;
                menu.Show(new[] { new SenseAPIs.SenseMenu.MenuItem("Open", "open", true, true), new SenseAPIs.SenseMenu.MenuItem("Delete", "delete", false, false) });
                // The private field menu holds the ContextMenuStrip that Show built, read so that
                // its items can be checked directly.
                var shown = (ContextMenuStrip)typeof(SenseAPIs.SenseMenu).GetField("menu", NonPublic).GetValue(menu);
                Assert.True(shown.Visible);
                Assert.Equal(new[] { ("Open", true, true), ("Delete", false, false) }, shown.Items.Cast<ToolStripMenuItem>().Select(m => (m.Text, m.Checked, m.Enabled)));
                // Clicking the first entry reports its name, "open", and not its text.
                shown.Items[0].PerformClick();
                Assert.Equal("open", chosen);
            }
            finally
            {
                menu.Dispose();
                form.Close();
            }
        }
    }
}
