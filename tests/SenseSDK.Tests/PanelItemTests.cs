/*
 * Drives each panel item type through a TestList 240 pixels wide: items are added, tapped by row
 * at a text or a button x, and their status, events and painted pixels are checked. A tap at
 * OnText lands on the label side of a row and one at OnButton on its control, so each test
 * contrasts the two, then flips ProcessEntireButton or Enabled to see the same tap act
 * differently. Tests that paint open a window through Paint and close it in a finally block, so a
 * failed assertion doesn't leave the form open.
 */
using System.Collections.Generic;
using System.Drawing;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Xunit;

namespace SenseSDK.Tests
{
    public class PanelItemTests
    {
        // The lists are 240 wide: the switch, box or arrow takes the right end of a row.
        const int OnText = 60, OnButton = 220;

        [Fact]
        public void OnOff_SwitchTogglesAndReportsTheStatus()
        {
            var list = new TestList();
            var item = new SensePanelOnOffItem("o") { PrimaryText = "Portable" };
            list.AddItem(item);
            var reported = new List<ItemStatus>();
            item.OnStatusChanged += (sender, status) => reported.Add(status);
            // A tap on the text leaves the switch Off and reports nothing; only the tap on the
            // switch end turns it on and reports On.
            list.Tap(item, OnText);
            Assert.Equal(ItemStatus.Off, item.Status);
            list.Tap(item, OnButton);
            Assert.Equal(ItemStatus.isON, item.Status);
            // With ProcessEntireButton set, the text tap acts like the switch and turns it back
            // off, so the reported list holds just the two changes, On then Off.
            item.ProcessEntireButton = true;
            list.Tap(item, OnText);
            Assert.Equal(new[] { ItemStatus.On, ItemStatus.Off }, reported.ToArray());
        }

        [Fact]
        public void Checkbox_BoxTogglesTextClicksAndThumbnailShows()
        {
            var list = new TestList();
            var thumbnail = new Bitmap(10, 10);
            using (Graphics g = Graphics.FromImage(thumbnail))
            {
                g.Clear(Color.White);
                g.FillRectangle(Brushes.Red, 3, 3, 4, 4);
            }
            // The thumbnail is 10x10 white with a red square covering 3 to 6 on each axis, so a
            // pixel inside that square identifies it in the painted list.
            var item = new SensePanelCheckboxItem("k") { PrimaryText = "Group", Status = ItemStatus.On, Thumbnail = thumbnail };
            list.AddItem(item);
            int clicks = 0;
            item.OnClick += sender => clicks++;
            // A text tap raises OnClick but leaves the checkbox as it was; only the box end
            // toggles it.
            list.Tap(item, OnText);
            Assert.Equal(1, clicks);
            Assert.Equal(ItemStatus.On, item.Status);
            list.Tap(item, OnButton);
            Assert.Equal(ItemStatus.Off, item.Status);
            // Once disabled, a tap on the box no longer changes the status.
            item.Enabled = false;
            list.Tap(item, OnButton);
            Assert.Equal(ItemStatus.Off, item.Status);
            try
            {
                // The test expects the thumbnail's left edge at x 17 in the first row, so x 23 (17
                // + 6) falls on the red square's last column.
                Assert.Equal(Color.Red.ToArgb(), list.Paint().GetPixel(6 + 17, 20).ToArgb());
            }
            finally
            {
                list.CloseWindow();
            }
        }

        [Fact]
        public void More_TextClicksAndArrowOpensTheChildren()
        {
            var list = new TestList();
            var item = new SensePanelMoreItem("m") { PrimaryText = "Errors" };
            item.Children.Add(new SensePanelTextboxItem { Text = "none" });
            list.AddItem(item);
            int clicks = 0;
            item.OnClick += sender => clicks++;
            // Without ProcessEntireButton the text tap only clicks and opens nothing, so
            // ParentFocusedItem stays null.
            list.Tap(item, OnText);
            Assert.Equal(1, clicks);
            Assert.Null(list.ParentFocusedItem);
            // The arrow end opens the children without a click: the count stays 1 and the item
            // becomes ParentFocusedItem.
            list.Tap(item, OnButton);
            Assert.Equal(1, clicks);
            Assert.Same(item, list.ParentFocusedItem);
            // ShowParent brings the item back so the next tap can reach it; with
            // ProcessEntireButton the text tap then both clicks and opens the children.
            list.ShowParent();
            item.ProcessEntireButton = true;
            list.Tap(item, OnText);
            Assert.Equal(2, clicks);
            Assert.Same(item, list.ParentFocusedItem);
        }

        [Fact]
        public void Combo_TapOffersTheItemsAndThePickIsSelected()
        {
            var list = new TestList();
            var combo = new SensePanelComboItem("c") { LabelText = "Folder" };
            combo.Items.Add(new SensePanelComboItem.Item("A", 1));
            combo.Items.Add(new SensePanelComboItem.Item("B", 2));
            // The divider above puts the combo at list[1], and after the pick it must be back at
            // that index.
            list.AddItem(new SensePanelDividerItem("d", "Folders"));
            list.AddItem(combo);
            var indexes = new List<int>();
            var values = new List<object>();
            combo.OnSelectedIndexChanged += (sender, index) => indexes.Add(index);
            combo.OnSelectedValueChanged += (sender, value) => values.Add(value);
            // Nothing is selected at first, shown as index -1.
            Assert.Equal(-1, combo.SelectedIndex);
            // Tapping the combo replaces the rows with its two options, A and B, and makes the
            // combo the parent.
            list.Tap(combo, OnText);
            Assert.Equal(2, list.Count);
            Assert.Same(combo, list.ParentFocusedItem);
            // Tapping option B at list[1] picks it and returns to the parent rows, where the combo
            // is list[1] again.
            list.Tap(list[1], OnText);
            Assert.Same(combo, list[1]);
            Assert.Equal("B", combo.SelectedText);
            Assert.Equal(2, combo.SelectedValue);
            // Setting SelectedValue finds the option holding that value, so 1 selects A at index 0
            // and raises both events; the logs then read indexes 1, 0 and values 2, 1.
            combo.SelectedValue = 1;
            Assert.Same(combo.Items[0], combo.SelectedItem);
            Assert.Equal(new[] { 1, 0 }, indexes);
            Assert.Equal(new object[] { 2, 1 }, values);
        }

        [Fact]
        public void Trackbar_DragSetsTheValueWithinRangeWhenEnabledAndAnimates()
        {
            var list = new TestList();
            var bar = new SensePanelTrackbarItem("Volume");
            list.AddItem(bar);
            var reported = new List<int>();
            bar.OnValueChanged += (sender, value) => reported.Add(value);
            // The test takes the slider to lie along the bottom of the row, 5 pixels above its
            // edge.
            int barY = bar.ClientRectangle.Bottom - 5;
            // A press at the middle of the 240-wide row reports 50 and the drag near the right end
            // reports 100; the release adds nothing.
            list.Press(120, barY);
            list.Move(230, barY);
            list.Release(230, barY);
            Assert.Equal(new[] { 50, 100 }, reported);
            // A disabled bar ignores a tap at the left end and keeps 100.
            bar.Enabled = false;
            list.Tap(20, barY);
            Assert.Equal(100, bar.Value);
            // Out-of-range values clamp: -5 becomes 0, and that change is reported as 0.
            bar.Value = -5;
            Assert.Equal(0, bar.Value);
            // AnimateValueTo leaves Value unchanged until window messages run its timer; pumping
            // then walks it up in steps of 5, each one reported, until it reaches 30.
            bar.AnimateValueTo(30);
            Assert.Equal(0, bar.Value);
            Ui.PumpUntil(() => bar.Value == 30);
            Assert.Equal(30, bar.Value);
            Assert.Equal(new[] { 50, 100, 0, 5, 10, 15, 20, 25, 30 }, reported);
        }

        [Fact]
        public void ButtonAndDivider_ClickOnlyWhenEnabledAndDrawTheirLooks()
        {
            var list = new TestList();
            var divider = new SensePanelDividerItem("d", "Options");
            var button = new SensePanelButtonItem("b") { Text = "Customize" };
            // The value text, set later, is expected to change pixels between x 100 and 200 on
            // this row's middle line, to the right of the 30-wide label.
            var text = new SensePanelTextboxItem("t") { LabelText = "Action", LabelWidth = 30 };
            list.AddItem(divider);
            list.AddItem(button);
            list.AddItem(text);
            int clicks = 0;
            button.OnClick += sender => clicks++;
            // The divider's tap counts nothing, and only the first, enabled button tap adds a
            // click.
            list.Tap(divider, OnText);
            list.Tap(button, OnText);
            button.Enabled = false;
            list.Tap(button, OnText);
            Assert.Equal(1, clicks);
            try
            {
                // The separator is taken to be the button row's last pixel line.
                int separatorY = button.ClientRectangle.Bottom - 1;
                Assert.Equal(Color.LightGray.ToArgb(), list.Paint().GetPixel(120, separatorY).ToArgb());
                button.ShowSeparator = false;
                Assert.Equal(SenseColors.List_Background.ToArgb(), list.Paint().GetPixel(120, separatorY).ToArgb());
                // The copy keeps the first picture's pixels fixed while the next Paint draws the
                // changed text and returns ListImage.
                Bitmap before = new Bitmap(list.Paint());
                text.Text = "Copying";
                Bitmap after = list.Paint();
                int textY = text.ClientRectangle.Top + text.Height / 2;
                // Any pixel that differs along the middle line shows the new text was drawn.
                bool changed = false;
                for (int x = 100; x < 200; x++)
                    changed |= before.GetPixel(x, textY) != after.GetPixel(x, textY);
                Assert.True(changed);
            }
            finally
            {
                list.CloseWindow();
            }
        }
    }
}
