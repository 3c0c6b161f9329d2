/*
 * Checks SenseListControl through TestList, mostly with rows of buttons from AddButtons: lookup
 * and removal by name, layout of visible items, painting after BeginUpdate and EndUpdate, taps,
 * drags, flings, scrolling limits, showing and hiding children, and which items Dispose reaches.
 * With ten buttons in the 200-high list, ScrollList(1000) stops with the first row at -200, so the
 * rows stack to 400 pixels; the scroll, drag and fling tests rely on that bottom limit. Tests that
 * move the list over time pump window messages through Ui.PumpUntil, which gives up after three
 * seconds.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Xunit;

namespace SenseSDK.Tests
{
    public class SenseListControlTests
    {
        /// <summary>
        /// A button that counts its Dispose calls, so the test can tell which items the list
        /// disposed.
        /// </summary>
        sealed class CountingItem : SensePanelButtonItem
        {
            public int Disposed;

            public CountingItem(string name) : base(name) { }

            public override void Dispose()
            {
                Disposed++;
                base.Dispose();
            }
        }

        static List<SensePanelButtonItem> AddButtons(SenseListControl list, int count)
        {
            // Buttons are named b0, b1 and so on, so tests can look them up by name, and they are
            // added in that order.
            var buttons = Enumerable.Range(0, count).Select(i => new SensePanelButtonItem("b" + i) { Text = "Button " + i }).ToList();
            foreach (SensePanelButtonItem button in buttons)
                list.AddItem(button);
            return buttons;
        }

        [Fact]
        public void Items_AreFoundAndRemovedByName_ClearLeavesNone()
        {
            var list = new TestList();
            List<SensePanelButtonItem> b = AddButtons(list, 3);
            Assert.Same(b[2], list["b2"]);
            Assert.Null(list["none"]);
            // Removing by name takes the item out of lookups; Clear then empties the rest.
            list.RemoveItem("b1");
            Assert.Null(list["b1"]);
            list.Clear();
            Assert.Equal(0, list.Count);
        }

        [Fact]
        public void Layout_StacksTheVisibleItemsAtTheirHeightAndTheListWidth()
        {
            var list = new TestList();
            var divider = new SensePanelDividerItem("d", "Title");
            var hidden = new SensePanelButtonItem("h") { Visible = false };
            var tall = new SensePanelButtonItem("t") { Height = 60 };
            list.AddItem(divider);
            // The hidden button gets no space: the tall one starts right under the divider, at
            // divider.Height.
            list.AddItem(hidden);
            list.AddItem(tall);
            Assert.Equal(new Rectangle(0, 0, 240, divider.Height), divider.ClientRectangle);
            Assert.Equal(new Rectangle(0, divider.Height, 240, 60), tall.ClientRectangle);
            // Index still counts the hidden item, so the third one added is 2.
            Assert.Equal(2, tall.Index);
            // Making it visible lays the list out again and pushes the tall item down by the
            // hidden item's height.
            hidden.Visible = true;
            Assert.Equal(divider.Height + hidden.Height, tall.ClientRectangle.Top);
            // Widening the list stretches each item to the new width.
            list.Width = 300;
            Assert.Equal(300, tall.ClientRectangle.Width);
        }

        [Fact]
        public void Paint_DrawsEachItemOverTheListBackgroundOnceTheUpdateEnds()
        {
            var list = new TestList();
            // Between BeginUpdate and EndUpdate the list draws nothing, so Paint hands back a null
            // ListImage.
            list.BeginUpdate();
            list.AddItem(new SensePanelDividerItem("d", "Title"));
            list.AddItem(new SensePanelButtonItem("b") { Text = "Go" });
            try
            {
                Assert.Null(list.Paint());
                list.EndUpdate();
                Bitmap image = list.Paint();
                // The top-left pixel lies on the divider, which the test expects darker than half
                // brightness, while y 190 lies below both items, on the background.
                Assert.True(image.GetPixel(2, 2).GetBrightness() < 0.5f);
                Assert.Equal(SenseColors.List_Background.ToArgb(), image.GetPixel(120, 190).ToArgb());
            }
            finally
            {
                list.CloseWindow();
            }
        }

        [Fact]
        public void Tap_FocusesAndClicksTheItemUnderTheFinger()
        {
            var list = new TestList();
            List<SensePanelButtonItem> b = AddButtons(list, 2);
            var clicked = new List<object>();
            var focused = new List<SenseListControl.ISenseListItem>();
            b.ForEach(button => button.OnClick += sender => clicked.Add(sender));
            list.OnItemFocused += item => focused.Add(item);
            // Each tap both clicks and focuses the item under it, in tap order.
            list.Tap(b[1], 100);
            list.Tap(b[0], 100);
            Assert.Equal(new object[] { b[1], b[0] }, clicked);
            Assert.Equal(new SenseListControl.ISenseListItem[] { b[1], b[0] }, focused);
            // Setting FocusedItem in code also raises OnItemFocused.
            list.FocusedItem = b[1];
            Assert.Same(b[1], focused.Last());
        }

        [Fact]
        public void Drag_ScrollsPastMinimumMovementWithoutClickingThenSpringsBackAlsoAfterATap()
        {
            // MinimumMovement 15 sets how far the finger must travel before the list starts to
            // scroll.
            var list = new TestList { MinimumMovement = 15, Springback = 0.9f, ThreadSleep = 10 };
            List<SensePanelButtonItem> b = AddButtons(list, 10);
            bool clicked = false;
            b[1].OnClick += sender => clicked = true;
            try
            {
                list.Press(100, 60);
                // A 10-pixel move is under the 15-pixel minimum, so nothing moves yet.
                list.Move(100, 70);
                Assert.Equal(0, b[0].ClientRectangle.Top);
                // Past the minimum the list follows the finger from the press point: 120 − 60 =
                // 60, pulling the first row 60 pixels below the top.
                list.Move(100, 90);
                list.Move(100, 120);
                Assert.Equal(60, b[0].ClientRectangle.Top);
                // The scroll indicator shows at the right edge while dragging.
                Assert.NotEqual(SenseColors.List_Background.ToArgb(), list.Paint().GetPixel(233, 5).ToArgb());
                // A release after a drag doesn't click the button under the finger.
                list.Release(100, 120);
                Assert.False(clicked);
                // A tap that stops the spring-back lets it go on when the finger lifts.
                list.Tap(100, 200);
                Ui.PumpUntil(() => b[0].ClientRectangle.Top == 0);
                Assert.Equal(0, b[0].ClientRectangle.Top);
            }
            finally
            {
                list.CloseWindow();
            }
        }

        [Fact]
        public void Fling_RunsOnAfterReleaseAndStopsAtTheEnd()
        {
            // A Velocity near 1 keeps the fling going after release until it reaches the end.
            var list = new TestList { Velocity = 0.99f, Springback = 0.5f, ThreadSleep = 10 };
            List<SensePanelButtonItem> b = AddButtons(list, 10);
            // The finger moves 50 up, from 190 to 140, so the first row sits at -50 on release;
            // the fling then carries it to -200, the lowest top for 400 pixels of rows in a
            // 200-high list.
            list.Press(100, 190);
            list.Move(100, 170);
            list.Move(100, 140);
            list.Release(100, 140);
            int released = b[0].ClientRectangle.Top;
            Ui.PumpUntil(() => b[0].ClientRectangle.Top == -200);
            Assert.Equal(-50, released);
            Assert.Equal(-200, b[0].ClientRectangle.Top);
            list.Dispose();
        }

        [Fact]
        public void Scrolling_StaysWithinTheContentAndBringsItemsIntoView()
        {
            var list = new TestList();
            List<SensePanelButtonItem> b = AddButtons(list, 10);
            // Positive amounts scroll down and clamp at the end of the content, so 1000 stops at
            // -200.
            list.ScrollList(1000);
            Assert.Equal(-200, b[0].ClientRectangle.Top);
            // A negative amount scrolls back: from -200, a scroll of -50 gives -150.
            list.ScrollList(-50);
            Assert.Equal(-150, b[0].ClientRectangle.Top);
            // TopIndex puts that item's top at the list's top edge.
            list.TopIndex = 2;
            Assert.Equal(0, b[2].ClientRectangle.Top);
            // ScrollIntoView moves only as far as needed: the last item's bottom meets the list's
            // 200-pixel bottom, and the first item's top meets 0.
            list.ScrollIntoView(b[9]);
            Assert.Equal(200, b[9].ClientRectangle.Bottom);
            list.ScrollIntoView(b[0]);
            Assert.Equal(0, b[0].ClientRectangle.Top);
            // Scrolling back past the start clamps at 0.
            list.ScrollList(-1000);
            Assert.Equal(0, b[0].ClientRectangle.Top);
        }

        [Fact]
        public void Children_ShowAfterTheBeforeEventUnlessCancelledAndGoBackToTheParent()
        {
            var list = new TestList();
            var more = new SensePanelMoreItem("m") { PrimaryText = "More" };
            var child = new SensePanelButtonItem("c");
            more.Children.Add(child);
            list.AddItem(new SensePanelDividerItem("d", "Title"));
            list.AddItem(more);
            var log = new List<string>();
            bool cancel = true;
            // The handler logs each call and sets the ref flag from cancel, so the first
            // ShowChildren is refused and the list keeps its two rows.
            list.OnBeforeShowItemChildren += delegate (SenseListControl.ISenseListItem item, ref bool c) { log.Add("before " + item.Name); c = cancel; };
            list.OnShowItemChildren += item => log.Add("show " + item.Name);
            list.OnHideItemChildren += item => log.Add("hide " + item.Name);
            // ShowChildren opens the children of the focused item, so the More item is focused
            // first.
            list.FocusedItem = more;
            list.ShowChildren();
            Assert.Equal(2, list.Count);
            cancel = false;
            // With cancel cleared, the child replaces the rows and the More item becomes
            // ParentFocusedItem.
            list.ShowChildren();
            Assert.Same(child, list[0]);
            Assert.Same(more, list.ParentFocusedItem);
            // ShowParent restores both rows and clears ParentFocusedItem; the log holds the
            // refused try, the granted one, its show and the hide.
            list.ShowParent();
            Assert.Equal(2, list.Count);
            Assert.Null(list.ParentFocusedItem);
            Assert.Equal(new[] { "before m", "before m", "show m", "hide m" }, log);
        }

        [Fact]
        public void Dispose_DisposesTheItemsButClearDoesNot()
        {
            var list = new TestList();
            var kept = new CountingItem("k");
            var removed = new CountingItem("r");
            list.AddItem(kept);
            list.AddItem(removed);
            // A removed item no longer belongs to the list, so the list's Dispose reaches only the
            // kept one.
            list.RemoveItem(removed);
            list.Dispose();
            Assert.Equal(1, kept.Disposed);
            Assert.Equal(0, removed.Disposed);
            var cleared = new TestList();
            cleared.AddItem(removed);
            // Clear drops the item without disposing it, so disposing the emptied list leaves its
            // count at 0.
            cleared.Clear();
            cleared.Dispose();
            Assert.Equal(0, removed.Disposed);
        }
    }
}
