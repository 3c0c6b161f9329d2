/*
 * Tests the slider list and its item kinds through a TestList that fills a shown 240x300 window.
 * Add gives text items a font and white text, Square makes colour squares framed by one magenta
 * pixel for backgrounds and icons, and Picture paints the list into a bitmap whose pixels the
 * tests read. Finger input goes through Press, Move and Release, with Drag splitting a move into
 * four steps. Taps step through rows 60 pixels apart (y 30, 90, 150 and on), the spacing the radio
 * and group tests rely on, and each test disposes its list, which also disposes the window.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DalbeRex.PPC.SliderList;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SliderList.Tests
{
    /// <summary>
    /// A 240x300 list in a shown window, with finger input reachable from the tests.
    /// </summary>
    sealed class TestList : DalbeRex.PPC.SliderList.SliderList
    {
        /// <summary>
        /// The window the list fills; TestList creates it and disposes it along with itself.
        /// </summary>
        readonly Form form = new Form { ClientSize = new Size(240, 300) };

        public TestList()
        {
            // Docked to fill, the list takes the form's 240x300 client size.
            Dock = DockStyle.Fill;
            form.Controls.Add(this);
            form.Show();
        }

        public void Press(int x, int y) => OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
        public void Move(int x, int y) => OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, x, y, 0));
        public void Release(int x, int y) => OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
        public void Tap(int x, int y) { Press(x, y); Release(x, y); }

        /// <summary>
        /// Four even Move calls lead to the end point, and integer division puts the last one
        /// exactly on (toX, toY); when both ends match, every move lands on the same point.
        /// </summary>
        public void Drag(int x, int fromY, int toX, int toY)
        {
            Press(x, fromY);
            for (int step = 1; step <= 4; step++)
                Move(x + (toX - x) * step / 4, fromY + (toY - fromY) * step / 4);
            Release(toX, toY);
        }

        public Bitmap Picture()
        {
            // OnPaint is called straight into a bitmap the list's size, so the picture doesn't
            // depend on the window being drawn on screen.
            var bitmap = new Bitmap(Width, Height);
            using (var g = Graphics.FromImage(bitmap))
                OnPaint(new PaintEventArgs(g, ClientRectangle));
            return bitmap;
        }

        public T Add<T>(T item, string text) where T : TextItem
        {
            item.Text = text;
            item.Font = SystemFonts.DefaultFont;
            item.TextColor = Color.White;
            AddItem(item);
            return item;
        }

        /// <summary>
        /// The colour fills all but a one-pixel magenta frame; the tests read only inner pixels.
        /// </summary>
        public static Bitmap Square(Color color, int side)
        {
            var bitmap = new Bitmap(side, side);
            using (var g = Graphics.FromImage(bitmap))
            {
                g.Clear(Color.Magenta);
                using (var brush = new SolidBrush(color))
                    g.FillRectangle(brush, 1, 1, side - 2, side - 2);
            }
            return bitmap;
        }

        protected override void Dispose(bool disposing)
        {
            // The base list is disposed first, then the window it sits in.
            base.Dispose(disposing);
            form.Dispose();
        }
    }

    public class SliderListTests
    {
        /// <summary>
        /// Text rows named Row 0, Row 1 and so on, added in order.
        /// </summary>
        static List<TextItem> Rows(TestList list, int count) =>
            Enumerable.Range(0, count).Select(i => list.Add(new TextItem(list), "Row " + i)).ToList();

        [Fact]
        public void List_PaintsRowsAndIndicator_FlingScrollsOnAndSpringsBack_TapFocuses()
        {
            using (var list = new TestList())
            {
                var rows = Rows(list, 10);
                // The 60-high backgrounds make each row 60 high: ten rows give 600 pixels of
                // content in a 300-high window, so the last possible top index is 5.
                rows.ForEach(r => r.Background = TestList.Square(Color.Navy, 60));
                Bitmap picture = list.Picture();
                Assert.Equal(Color.Navy.ToArgb(), picture.GetPixel(100, 30).ToArgb());
                // The scroll indicator is drawn yellow at the right edge.
                Assert.Equal(Color.Yellow.ToArgb(), picture.GetPixel(235, 10).ToArgb());

                // The 200-pixel upward drag flings on to the end, top index 5, where the last row
                // covers the bottom at y 280.
                list.Drag(100, 250, 100, 50);
                Assert.Equal(5, list.TopIndex);
                Assert.Equal(Color.Navy.ToArgb(), list.Picture().GetPixel(100, 280).ToArgb());
                list.TopIndex = 0;
                // Dragging down while at the top springs back to index 0, with the first row again
                // under y 30.
                list.Drag(100, 20, 100, 220);
                Assert.Equal(0, list.TopIndex);
                Assert.Equal(Color.Navy.ToArgb(), list.Picture().GetPixel(100, 30).ToArgb());

                IItem focused = null;
                list.OnItemFocused += item => focused = item;
                // Clearing focus in code doesn't move the list.
                list.FocusedItem = null;
                Assert.Equal(0, list.TopIndex);
                list.Picture();
                // The test expects the row to keep its 60-pixel height after its background is
                // removed.
                rows[0].Background = null;
                Assert.Equal(60, rows[0].Height);
                int top = list.TopIndex;
                // y 70 falls in the second row (60 to 120), so the row after the top one gets
                // focus and OnItemFocused reports it.
                list.Tap(100, 70);
                Assert.Same(rows[top + 1], focused);
                Assert.Same(rows[top + 1], list.FocusedItem);
            }
        }

        [Fact]
        public void HiddenRows_TapsAndBackwardScrollSkipThem_IndicatorKeepsItsSize()
        {
            using (var list = new TestList())
            {
                // A tap on an empty list focuses nothing.
                list.Tap(100, 70);
                Assert.Null(list.FocusedItem);
                var rows = Rows(list, 4);
                rows[1].Visible = false;
                // Hidden rows[1] takes no space, so y 70 lands on rows[2], which is shown second.
                list.Tap(100, 70);
                Assert.Same(rows[2], list.FocusedItem);
                // A tap low in the window, at y 290, focuses rows[3], the last row.
                list.Tap(100, 290);
                Assert.Same(rows[3], list.FocusedItem);
                // Painting twice gives the same indicator pixel at y 70, so the indicator keeps
                // its size from one paint to the next.
                Assert.Equal(Color.Yellow.ToArgb(), list.Picture().GetPixel(235, 70).ToArgb());
                Assert.Equal(Color.Yellow.ToArgb(), list.Picture().GetPixel(235, 70).ToArgb());

                // Backgrounds fix the row heights: rows[0] 60, the hidden rows[1] 20, rows[2] 60.
                rows[0].Background = TestList.Square(Color.Navy, 60);
                rows[1].Background = TestList.Square(Color.Navy, 20);
                rows[2].Background = TestList.Square(Color.Maroon, 60);
                list.TopIndex = 2;
                // From top index 2, a 30-pixel downward move scrolls back past the hidden rows[1]
                // to rows[0], so TopIndex becomes 0 while rows[2] moves down by 30 and still
                // covers y 50.
                list.Press(100, 100);
                list.Move(100, 130);
                Assert.Equal(0, list.TopIndex);
                Assert.Equal(Color.Maroon.ToArgb(), list.Picture().GetPixel(100, 50).ToArgb());
            }
            // A list whose only item is hidden must paint without failing; the test asserts
            // nothing beyond that.
            using (var list = new TestList())
            {
                list.AddItem(new TextItem(list) { Visible = false });
                list.Picture();
            }
        }

        [Fact]
        public void CheckItem_TogglesOnItsIcon_ThumbnailClickReportsWithoutToggling()
        {
            using (var list = new TestList())
            {
                var check = list.Add(new CheckItem(list), "Check");
                // Thumbnail on the left, checkbox icons at the right; the unchecked gray icon is
                // expected at (193, 30).
                check.Thumbnail = TestList.Square(Color.SteelBlue, 32);
                check.IconChecked = TestList.Square(Color.Lime, 24);
                check.IconUnchecked = TestList.Square(Color.Gray, 24);
                var changes = new List<bool>();
                int thumbnails = 0;
                check.OnItemChecked += (item, isChecked) => changes.Add(isChecked);
                check.OnThumbnailClicked += item => thumbnails++;
                Assert.Equal(Color.Gray.ToArgb(), list.Picture().GetPixel(193, 30).ToArgb());

                // A tap on the icon checks the item and reports true; a tap on the thumbnail at x
                // 20 reports a thumbnail click without toggling.
                list.Tap(193, 30);
                list.Tap(20, 30);
                Assert.True(check.Checked);
                Assert.Equal(new[] { true }, changes);
                Assert.Equal(1, thumbnails);
                Assert.Equal(Color.Lime.ToArgb(), list.Picture().GetPixel(193, 30).ToArgb());
                // A tap on the text between the two leaves the item checked.
                list.Tap(120, 30);
                Assert.True(check.Checked);
            }
        }

        [Fact]
        public void RadioGroup_KeepsOneChecked_AlsoOneCheckedInCode()
        {
            using (var list = new TestList())
            {
                var group = list.Add(new RadioGroupItem(list), "Choose");
                var radios = Enumerable.Range(0, 3).Select(i => new RadioItem(list) { Text = "Radio " + i, Font = SystemFonts.DefaultFont }).ToList();
                // Radios added to the group appear under its row, at y 90, 150 and 210.
                radios.ForEach(group.AddSubItem);
                // With radios[2] checked in code, taps on radios[0] and then on radios[1] twice
                // must leave only radios[1] checked: a second tap on a checked radio keeps it
                // checked.
                radios[2].Checked = true;
                list.Tap(100, 90);
                list.Tap(100, 150);
                list.Tap(100, 150);
                Assert.Equal(new[] { false, true, false }, radios.Select(r => r.Checked).ToArray());
            }
        }

        [Fact]
        public void Group_CollapsesAndExpands_KeepsSubItemsAddedWhileCollapsed_HidesWhenNoSubItemIsVisible()
        {
            using (var list = new TestList())
            {
                var group = list.Add(new GroupItem(list), "Group");
                // Separate icons mark the expanded and the collapsed state.
                group.IconExpanded = TestList.Square(Color.Gray, 16);
                group.IconCollapsed = TestList.Square(Color.White, 16);
                var subItems = Enumerable.Range(0, 2).Select(i => new TextItem(list) { Text = "Sub " + i, Font = SystemFonts.DefaultFont }).ToList();
                subItems.ForEach(group.AddSubItem);
                var after = list.Add(new TextItem(list), "After");

                // A tap on the group row collapses it, so the row at y 90 is then the After item.
                list.Tap(100, 30);
                Assert.False(group.Expanded);
                list.Tap(100, 90);
                Assert.Same(after, list.FocusedItem);
                var late = new TextItem(list) { Text = "Late", Font = SystemFonts.DefaultFont };
                // An item added while the group is collapsed stays hidden with the others until
                // the group expands.
                group.AddSubItem(late);
                list.Tap(100, 90);
                Assert.Same(after, list.FocusedItem);
                // Expanded again, the rows read Group, Sub 0, Sub 1, Late, After in 60-pixel
                // steps, so taps at 90, 210 and 270 reach Sub 0, Late and After.
                list.Tap(100, 30);
                list.Tap(100, 90);
                Assert.Same(subItems[0], list.FocusedItem);
                list.Tap(100, 210);
                Assert.Same(late, list.FocusedItem);
                list.Tap(100, 270);
                Assert.Same(after, list.FocusedItem);

                // The group stays visible while any sub item is, hides once all of them are
                // hidden, and shows again when one comes back.
                late.Visible = false;
                subItems[0].Visible = false;
                Assert.True(group.Visible);
                subItems[1].Visible = false;
                Assert.False(group.Visible);
                subItems[1].Visible = true;
                Assert.True(group.Visible);
            }
        }

        [Fact]
        public void SwipeLeft_ShowsTheFocusedItemsChildren_SwipeRightReturnsWithFocus()
        {
            using (var list = new TestList())
            {
                // One row above puts the parent item second, at y 60 to 120.
                Rows(list, 1);
                var parent = list.Add(new ParentItem(list), "Parent");
                var child = new TextItem(list) { Text = "Child", Font = SystemFonts.DefaultFont };
                parent.ChildItems = new List<IItem> { child };

                // A drag that doesn't move acts as a tap and focuses the parent at y 90; the swipe
                // left then shows its children with nothing focused.
                list.Drag(200, 90, 200, 90);
                list.Drag(200, 90, 20, 90);
                Assert.Null(list.FocusedItem);
                // The child is now the first row.
                list.Tap(100, 30);
                Assert.Same(child, list.FocusedItem);
                // A swipe right returns to the parent rows and focuses the parent again.
                list.Drag(20, 30, 200, 30);
                Assert.Same(parent, list.FocusedItem);
            }
        }
    }
}
