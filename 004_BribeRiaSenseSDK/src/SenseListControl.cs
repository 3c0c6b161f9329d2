/*
 * Scrolls a list of touch items and provides the radio, numeric, time and trackbar controls and
 * drawing helpers that go with it. In SenseListControl a press finds the item under the finger
 * through ItemAt. A move past MinimumMovement turns the press into a drag that shifts
 * scrollOffset, and a release starts the timer whose ticks fling the list and spring it back into
 * bounds. Scroll and content changes go through Relayout, which places the items and invalidates;
 * OnPaint then renders them into a reused bitmap. Showing an item's children pushes the shown
 * level onto parents and shows the Children list itself, attaching items only while their level is
 * on screen.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

using BribeRia.SenseSDK.DrawingCE;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    public partial class SenseListControl : System.Windows.Forms.Control
    {
        #region Events

        #region Delegates

        /// <summary>
        /// A handler sets cancel to true to keep the current level. ShowChildren raises this before
        /// it checks the child count, so a handler can also fill an empty Children list just in
        /// time.
        /// </summary>
        public delegate void BeforeShowItemChildrenHandler(SenseListControl.ISenseListItem item, ref bool cancel);
        public delegate void HideItemChildrenHandler(SenseListControl.ISenseListItem item);
        /// <summary>
        /// The list sets Index, Width and ClientRectangle in Relayout and reads Height and Visible
        /// there. It passes mouse positions in control coordinates and calls OnHandleCreated and
        /// OnHandleDisposed as the item's level is attached and detached.
        /// </summary>
        public interface ISenseListItem
        {
            /// <summary>
            /// The list subscribes to both events only while the item's level is shown, so requests
            /// from items on hidden levels go unanswered.
            /// </summary>
            event SenseListControl.RequestActionHandler RequestAction;
            event SenseListControl.RequestParentHandler RequestParent;
          
            Rectangle ClientRectangle { get; set; }
            bool Enabled { get; set; }
            int Height { get; set; }
            int Width { get; set; }
            int Index { get; set; }
            string Name { get; set; }
            object Tag { get; set; }
            bool Visible { get; set; }
            /// <summary>
            /// ShowChildren shows this very list object, so AddItem and RemoveItem at that level
            /// change the parent's Children list.
            /// </summary>
            List<SenseListControl.ISenseListItem> Children { get; set; }
            void Dispose();
            void OnHandleCreated();
            void OnHandleDisposed();
            /// <summary>
            /// Set invalidate to true to have the list repaint after the press.
            /// </summary>
            void OnMouseDown(int x, int y, ref bool invalidate);
            void OnMouseUp(int x, int y);
            void OnMouseMove(int x, int y);
            void OnRender(Graphics graphics);
            void OnResize();
            void OnGotFocus(int x, int y);
            void OnLostFocus(int x, int y);
        }
        public delegate void ItemFocusedHandler(SenseListControl.ISenseListItem item);
        public delegate void RequestActionHandler(SenseListControl.ISenseListItem item, RequestActionEventArgs e);
        public delegate void RequestParentHandler(SenseListControl.ISenseListItem item);
        public delegate void ShowItemChildrenHandler(SenseListControl.ISenseListItem item);

        #endregion

        #endregion

        #region Public

        /// <summary>
        /// The timer is only configured here; it first starts on a mouse release. With a 40 ms
        /// interval, a speed of 0.5 px/ms moves the list 20 pixels per tick.
        /// </summary>
        public SenseListControl()
        {
            base.BackColor = SenseColors.List_Background;
            animation.Interval = 40;
            animation.Tick += new EventHandler(OnAnimationTick);
        }

        #region Properties

        /// <summary>
        /// One level of the list: its items, the focused one and how far it was scrolled.
        /// </summary>
        sealed class Level
        {
            /// <summary>
            /// The list object itself is kept, and it is restored as the shown list when the level
            /// is popped.
            /// </summary>
            internal List<ISenseListItem> Items;
            /// <summary>
            /// This is the item whose children were shown from this level; it becomes the focus
            /// again when the level comes back.
            /// </summary>
            internal ISenseListItem Focused;
            internal int ScrollOffset;
        }

        // The level shown; the levels above it while an item's children are shown.
        List<ISenseListItem> items = new List<ISenseListItem>();
        /// <summary>
        /// The top entry is the level directly above the shown one; it is empty on the first level.
        /// </summary>
        readonly Stack<Level> parents = new Stack<Level>();
        /// <summary>
        /// focused is the item that last got focus. pressed receives the current press, and it is
        /// set to null as soon as the press becomes a drag.
        /// </summary>
        ISenseListItem focused, pressed;
        // How far the content is scrolled up, in pixels; outside 0..MaxScroll while it springs back.
        int scrollOffset, contentHeight, updating;
        // The press and drag: where it began, the last finger position and time, the speed in
        // pixels per millisecond.
        Point pressPoint;
        /// <summary>
        /// These hold the finger's previous Y and tick count, used to work out the speed of each
        /// move.
        /// </summary>
        int lastY, lastTime;
        /// <summary>
        /// The speed is in pixels per millisecond. It is positive when the finger moves up, which
        /// raises scrollOffset.
        /// </summary>
        float speed;
        /// <summary>
        /// indicatorShown is switched on when a drag starts and off when the animation comes to
        /// rest, so the scroll bar only shows around scrolling.
        /// </summary>
        bool mouseDown, dragging, indicatorShown, showScrollIndicator = true;
        /// <summary>
        /// A press must move more than 15 pixels vertically before it becomes a drag; horizontal
        /// movement never counts.
        /// </summary>
        int minimumMovement = 15;
        /// <summary>
        /// At 0.9, a fling keeps 90% of its speed per tick, and an overscroll keeps 10% of its
        /// distance per tick.
        /// </summary>
        float velocity = 0.9f, springback = 0.9f;
        readonly Timer animation = new Timer();
        /// <summary>
        /// This is the off-screen buffer that OnPaint draws into. It is created on the first paint
        /// and replaced whenever the client size changes.
        /// </summary>
        Bitmap listImage;

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public int Count { get { return items.Count; } }

        /// <summary>
        /// The index applies to the shown level; an index out of range throws as List does.
        /// </summary>
        public SenseListControl.ISenseListItem this[int index] { get { return items[index]; } }

        /// <summary>
        /// The search is linear and returns the first item on the shown level whose Name matches,
        /// or null.
        /// </summary>
        public SenseListControl.ISenseListItem this[string name]
        {
            get
            {
                foreach (ISenseListItem item in items)
                    if (item.Name == name)
                        return item;
                return null;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public SenseListControl.ISenseListItem FocusedItem
        {
            // The coordinates 0,0 go to the items' focus handlers. A null value clears the focus
            // and skips scrolling; the item is not checked for membership.
            set
            {
                SetFocus(value, 0, 0);
                if (value != null)
                    ScrollIntoView(value);
            }
        }

        /// <summary>
        /// How far, in pixels, a finger must move before a press becomes a drag.
        /// </summary>
        public int MinimumMovement { set { minimumMovement = value; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public SenseListControl.ISenseListItem ParentFocusedItem { get { return parents.Count > 0 ? parents.Peek().Focused : null; } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [DefaultValue(true)]
        [AmbientValue(true)]
        [Category("Appearance")]
        public bool ShowScrollIndicator { set { showScrollIndicator = value; } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public bool IsSecondaryScrollType { set { } }

        public bool IsMenuScrollType { set { } }

      

        /// <summary>
        /// Only setters are exposed for this and the following tuning values, so callers can change
        /// them but never read them back. Springback is the share of an overscroll taken back at
        /// each animation step.
        /// </summary>
        public float Springback { set { springback = value; } }

        /// <summary>
        /// The milliseconds between two steps of the scroll animation.
        /// </summary>
        public int ThreadSleep { set { animation.Interval = Math.Max(1, value); } }

        

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public int TopIndex
        {
            set
            {
                // An out-of-range index is ignored.
                if (value >= 0 && value < items.Count)
                {
                    // The offset is capped at MaxScroll, so asking for one of the last items
                    // leaves no empty space below the list.
                    scrollOffset = Math.Min(MaxScroll, TopOf(items[value]));
                    Relayout();
                }
            }
        }

        /// <summary>
        /// The share of its speed a flung list keeps at each animation step.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public float Velocity { set { velocity = value; } }


        /// <summary>
        /// This is the bitmap from the last paint. It is null before the first paint and after
        /// disposal, and it is disposed and replaced on resize.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public Bitmap ListImage { get { return listImage; } }


        [Browsable(false)]
        public new virtual Color BackColor { set { base.BackColor = value; } }
        [Browsable(false)]
        public new virtual Font Font { set { base.Font = value; } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { base.ForeColor = value; } }
        [Browsable(false)]
        public new virtual string Text { set { base.Text = value; } }
        #endregion

        #region Methods

        /// <summary>
        /// Takes any ISenseListItem: the panel items declare the interface through
        /// SensePanelItemBase.
        /// </summary>
        public void AddItem(ISenseListItem item)
        {
            // The item is added before Attach, so a radio's Siblings list already contains it.
            items.Add(item);
            Attach(item);
            Relayout();
        }

        /// <summary>
        /// Removes an object from the ListView
        /// </summary>
        /// <param name="item">An object of the type ISenseListItem</param>
        public void RemoveItem(ISenseListItem item)
        {
            // An item not on the shown level is left alone and is not detached.
            if (!items.Remove(item))
                return;
            Detach(item);
            // The focus is dropped directly, without OnLostFocus or OnItemFocused.
            if (focused == item)
                focused = null;
            if (pressed == item)
                pressed = null;
            Relayout();
        }

        /// <summary>
        /// Removes the item from the given index of the list view control
        /// </summary>
        /// <param name="index">Index of the item to be removed</param>
        public void RemoveItem(int index)
        {
            // Throws for an index outside the shown level.
            RemoveItem(items[index]);
        }

        /// <summary>
        /// Removes an item from the list view control; if item present.
        /// </summary>
        /// <param name="itemName">Name of the item to be removed.</param>
        public void RemoveItem(string itemName)
        {
            ISenseListItem item = this[itemName];
            if (item != null)
                RemoveItem(item);
        }

        /// <summary>
        /// Clears all the items from the List, going back to its first level; the items are not
        /// disposed.
        /// </summary>
        public void Clear()
        {
            // Going back to the first level first makes items the top-level list, so it is the
            // top-level list that gets detached and emptied.
            ReturnToFirstLevel();
            foreach (ISenseListItem item in items)
                Detach(item);
            items.Clear();
            focused = pressed = null;
            scrollOffset = 0;
            Relayout();
        }

        /// <summary>
        /// Call this function to perform a large number of updates, before
        /// calling EndUpdate
        /// </summary>
        public void BeginUpdate()
        {
            // The counter nests, so only the outermost EndUpdate lets Relayout repaint again.
            updating++;
        }

        /// <summary>
        /// Call afterwards, to end the updates started with BeginUpdate
        /// </summary>
        public void EndUpdate()
        {
            // Extra EndUpdate calls leave the counter at zero rather than negative.
            if (updating > 0)
                updating--;
            // The layout runs on every call, but it only invalidates once the counter is back at
            // zero.
            Relayout();
        }

        /// <summary>
        /// Takes the specified item and scrolls the list view control
        /// so that it is visible.
        /// </summary>
        /// <param name="item">The item to scroll into view</param>
        public void ScrollIntoView(ISenseListItem item)
        {
            // Items from other levels and hidden items are ignored.
            if (!items.Contains(item) || !item.Visible)
                return;
            int top = TopOf(item);
            // For example, an item at top 200 with height 50 in a 180-pixel list scrolled to 0
            // ends at 250, beyond 180. The offset becomes min(200, 70) = 70, which aligns the
            // item's bottom with the list's bottom. An item taller than the list is aligned by its
            // top instead.
            if (top < scrollOffset)
                scrollOffset = top;
            else if (top + item.Height > scrollOffset + ClientSize.Height)
                scrollOffset = Math.Min(top, top + item.Height - ClientSize.Height);
            Relayout();
        }


        /// <summary>
        /// Scrolls the list items
        /// </summary>
        /// <param name="yMovement">Number of pixels to scroll; positive value for scroll downs
        /// negative value to scroll up.</param>
        public void ScrollList(int yMovement)
        {
            // Unlike a drag, this never overscrolls: the result stays within 0..MaxScroll.
            scrollOffset = Math.Max(0, Math.Min(MaxScroll, scrollOffset + yMovement));
            Relayout();
        }

        public void ShowChildren()
        {
            // This acts on the focused item; OnItemRequestAction focuses the requesting item
            // before calling it.
            ISenseListItem item = focused;
            if (item == null || item.Children == null)
                return;
            bool cancel = false;
            if (OnBeforeShowItemChildren != null)
                OnBeforeShowItemChildren(item, ref cancel);
            // Both a cancel and a still-empty child list leave the level, the focus and the events
            // untouched.
            if (cancel || item.Children.Count == 0)
                return;
            // The shown items are detached before their list is stored, so the hidden level raises
            // no requests.
            foreach (ISenseListItem shown in items)
                Detach(shown);
            parents.Push(new Level { Items = items, Focused = item, ScrollOffset = scrollOffset });
            items = item.Children;
            foreach (ISenseListItem child in items)
                Attach(child);
            // The new level starts with no focus and at the top.
            focused = pressed = null;
            scrollOffset = 0;
            Relayout();
            // This is raised after the new level is laid out, with the item whose children are now
            // shown.
            if (OnShowItemChildren != null)
                OnShowItemChildren(item);
        }

        public void ShowParent()
        {
            if (parents.Count == 0)
                return;
            // PopLevel restores the items, focus and scroll position of the level above and
            // returns the item whose children were shown.
            ISenseListItem parent = PopLevel();
            Relayout();
            // The handler receives the item whose children were just hidden.
            if (OnHideItemChildren != null)
                OnHideItemChildren(parent);
        }
        #endregion

        #region Events

        public event ItemFocusedHandler OnItemFocused;
        public event BeforeShowItemChildrenHandler OnBeforeShowItemChildren;
        public event ShowItemChildrenHandler OnShowItemChildren;
        public event HideItemChildrenHandler OnHideItemChildren;

        #endregion

        #endregion

        #region Protected

        #region Methods

        /// <summary>
        /// Disposes the items of the first level, and with them their children.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The timer is disposed first, so no tick can touch the items while they are being
                // disposed.
                animation.Dispose();
                // Child levels are popped first, so the top-level list is the one whose items get
                // disposed.
                ReturnToFirstLevel();
                foreach (ISenseListItem item in items)
                    item.Dispose();
                items.Clear();
                if (listImage != null)
                    listImage.Dispose();
                listImage = null;
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// A press stops the scrolling, focuses the item under it and reaches that item.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // A press stops any fling or springback where it is; the release starts the animation
            // again.
            animation.Stop();
            mouseDown = true;
            dragging = false;
            pressPoint = e.Location;
            lastY = e.Y;
            // Environment.TickCount gives milliseconds, the unit that speed is measured in.
            lastTime = Environment.TickCount;
            speed = 0;
            pressed = ItemAt(e.Y);
            if (pressed == null)
                return;
            // The item gets focus before its own press handler runs.
            SetFocus(pressed, e.X, e.Y);
            bool invalidate = false;
            pressed.OnMouseDown(e.X, e.Y, ref invalidate);
            if (invalidate)
                Invalidate();
        }

        /// <summary>
        /// Past MinimumMovement up or down, the press becomes a drag that scrolls the list and no
        /// longer reaches the item: it is released away from it.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!mouseDown)
                return;
            // Only vertical distance from the press point counts toward starting a drag.
            if (!dragging && Math.Abs(e.Y - pressPoint.Y) > minimumMovement)
            {
                dragging = true;
                indicatorShown = true;
                // The coordinates int.MinValue lie outside any item.
                if (pressed != null)
                    pressed.OnMouseUp(int.MinValue, int.MinValue);
                pressed = null;
            }
            if (!dragging)
            {
                if (pressed != null)
                    pressed.OnMouseMove(e.X, e.Y);
                return;
            }
            int now = Environment.TickCount;
            int moved = lastY - e.Y;
            // For example, lastY 300, a new Y of 280 and 20 ms elapsed give moved = 20 and speed
            // 1.0 px/ms. The Math.Max guards two moves in the same tick from dividing by zero.
            speed = (float)moved / Math.Max(1, now - lastTime);
            lastY = e.Y;
            lastTime = now;
            // The offset is not clamped during a drag, so the list can be pulled past its ends;
            // the animation springs it back after release.
            scrollOffset += moved;
            Relayout();
        }

        /// <summary>
        /// Every release lets the list run on with the finger's speed and spring back into its
        /// bounds (a press stopped it); the end of a press reaches the pressed item.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            mouseDown = false;
            // The animation starts even for a still list inside its bounds; its first tick then
            // stops the timer and hides the indicator.
            animation.Start();
            if (dragging)
            {
                dragging = false;
                return;
            }
            ISenseListItem item = pressed;
            pressed = null;
            if (item != null)
                item.OnMouseUp(e.X, e.Y);
            // The item's release can reach caller code that disposes the control, so Invalidate is
            // skipped in that case.
            if (!IsDisposed)
                Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // While updating, or with an empty client area, the paint is skipped entirely;
            // OnPaintBackground draws nothing, so the old pixels stay.
            if (updating > 0 || ClientSize.Width <= 0 || ClientSize.Height <= 0)
                return;
            // The buffer is kept between paints and only recreated when the size changes.
            if (listImage == null || listImage.Size != ClientSize)
            {
                if (listImage != null)
                    listImage.Dispose();
                listImage = new Bitmap(ClientSize.Width, ClientSize.Height);
            }
            using (Graphics g = Graphics.FromImage(listImage))
            {
                g.Clear(base.BackColor);
                Rectangle client = ClientRectangle;
                // Hidden items and items scrolled fully out of view are not rendered.
                foreach (ISenseListItem item in items)
                    if (item.Visible && item.ClientRectangle.IntersectsWith(client))
                        item.OnRender(g);
                int height = ClientSize.Height;
                // The indicator only appears when the content is taller than the list, which also
                // keeps MaxScroll above zero for the division below.
                if (indicatorShown && showScrollIndicator && contentHeight > height)
                {
                    // The length is proportional to the visible share. For example, a 300-pixel
                    // list with 900 pixels of content gives 300*300/900 = 100, but never less than
                    // the scaled 20.
                    int length = Math.Max(Resolution.Scale(20), height * height / contentHeight);
                    // The offset is clamped so the bar stays inside during overscroll, and the
                    // long arithmetic avoids overflow. Continuing the example, an offset of 300 of
                    // 600 gives (300-100)*300/600 = 100.
                    int top = (int)((long)(height - length) * Math.Max(0, Math.Min(MaxScroll, scrollOffset)) / MaxScroll);
                    int width = Resolution.Scale(4);
                    SenseAPIs.SenseImage.Control.Draw.ScrollIndicator(g, new Rectangle(ClientSize.Width - 2 * width, top, width, length));
                }
            }
            e.Graphics.DrawImageUnscaled(listImage, 0, 0);
        }

        // OnPaint covers the whole control.
        protected override void OnPaintBackground(PaintEventArgs e) { }

        protected override void OnParentChanged(EventArgs e)
        {
            base.OnParentChanged(e);
            // Relayout reads ClientSize, so a change of parent or size re-places every item at the
            // new width.
            Relayout();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            Relayout();
        }

        #endregion

        #endregion

        #region Private

        /// <summary>
        /// For example, 150 pixels of content in a 100-pixel list allow 50; content shorter than
        /// the list gives 0.
        /// </summary>
        int MaxScroll { get { return Math.Max(0, contentHeight - ClientSize.Height); } }

        void Attach(ISenseListItem item)
        {
            // Each item's requests are routed to this list's own handlers.
            item.RequestAction += new RequestActionHandler(OnItemRequestAction);
            item.RequestParent += new RequestParentHandler(OnItemRequestParent);
            SensePanelRadioItem radio = item as SensePanelRadioItem;
            // A radio on the shown level gets the shown list, within which a checked radio
            // unchecks the others of its group.
            if (radio != null)
                radio.Siblings = items;
            item.OnHandleCreated();
        }

        void Detach(ISenseListItem item)
        {
            // A fresh delegate removes the earlier one because delegates compare equal by target
            // and method.
            item.RequestAction -= new RequestActionHandler(OnItemRequestAction);
            item.RequestParent -= new RequestParentHandler(OnItemRequestParent);
            item.OnHandleDisposed();
        }

        /// <summary>
        /// Places the visible items one under the other, at their height and the list's width,
        /// from the scroll position; repaints unless an update is under way.
        /// </summary>
        void Relayout()
        {
            // y starts above the top by the scroll offset, so the first visible item sits at
            // -scrollOffset.
            int y = -scrollOffset, index = 0, width = ClientSize.Width;
            foreach (ISenseListItem item in items)
            {
                // Hidden items still get an index and the width, but they keep their old rectangle
                // and take no space.
                item.Index = index++;
                item.Width = width;
                if (!item.Visible)
                    continue;
                item.ClientRectangle = new Rectangle(0, y, width, item.Height);
                y += item.Height;
            }
            // This is the total height of the visible items. For example, three 50-pixel items
            // with an offset of 30 end at y = 120, giving a content height of 150.
            contentHeight = y + scrollOffset;
            if (updating == 0)
                Invalidate();
        }

        int TopOf(ISenseListItem item)
        {
            // This adds up the heights of the visible items before the given one. An item not in
            // the list gets the height of all visible items.
            int top = 0;
            foreach (ISenseListItem other in items)
            {
                if (other == item)
                    break;
                if (other.Visible)
                    top += other.Height;
            }
            return top;
        }

        ISenseListItem ItemAt(int y)
        {
            // This goes by the rectangles from the last Relayout. A Y above or below every item,
            // or on a hidden item, gives null.
            foreach (ISenseListItem item in items)
                if (item.Visible && y >= item.ClientRectangle.Top && y < item.ClientRectangle.Bottom)
                    return item;
            return null;
        }

        void SetFocus(ISenseListItem item, int x, int y)
        {
            // Focusing the focused item again raises nothing.
            if (focused == item)
                return;
            // The coordinates that caused the change are passed to both the old and the new item.
            if (focused != null)
                focused.OnLostFocus(x, y);
            focused = item;
            if (item != null)
                item.OnGotFocus(x, y);
            // This is raised with null too, when the focus is cleared.
            if (OnItemFocused != null)
                OnItemFocused(item);
            Invalidate();
        }

        ISenseListItem PopLevel()
        {
            // The child level is detached before the parent level is reattached, so exactly one
            // level is subscribed at a time.
            foreach (ISenseListItem item in items)
                Detach(item);
            Level level = parents.Pop();
            items = level.Items;
            // The focus is restored directly, without OnGotFocus or OnItemFocused.
            focused = level.Focused;
            scrollOffset = level.ScrollOffset;
            pressed = null;
            foreach (ISenseListItem item in items)
                Attach(item);
            return level.Focused;
        }

        void ReturnToFirstLevel()
        {
            // Each pass pops one level, reattaching every intermediate level on the way.
            while (parents.Count > 0)
                PopLevel();
        }

        /// <summary>
        /// One step of the scroll animation: an overscroll shrinks by Springback, else a flung
        /// list moves on and slows down by Velocity, until it stands still.
        /// </summary>
        void OnAnimationTick(object sender, EventArgs e)
        {
            // Only one branch runs per tick: overscroll first, then fling, then stop.
            int max = MaxScroll;
            if (scrollOffset < 0 || scrollOffset > max)
            {
                int bound = scrollOffset < 0 ? 0 : max;
                // Integer truncation toward zero ensures the bound is reached. For example, with
                // springback 0.9, an offset of -40 becomes -4, then 0.
                scrollOffset = bound + (int)((scrollOffset - bound) * (1 - springback));
                // Zeroing the speed here means a fling that runs past an end turns into a
                // springback.
                speed = 0;
            }
            else if (Math.Abs(speed * animation.Interval) >= 1)
            {
                scrollOffset += (int)(speed * animation.Interval);
                speed *= velocity;
            }
            else
            {
                animation.Stop();
                indicatorShown = false;
            }
            Relayout();
        }

        void OnItemRequestAction(ISenseListItem item, RequestActionEventArgs e)
        {
            // ShowChildren works on the focused item, so the requesting item is focused first.
            if (e.Action == RequestActionType.ShowChildren)
            {
                SetFocus(item, 0, 0);
                ShowChildren();
            }
            else
                Relayout();
        }

        void OnItemRequestParent(ISenseListItem item)
        {
            // The requesting item is not used; the list always goes up one level from the shown
            // one.
            ShowParent();
        }

        #endregion
    }
    /// <summary>
    /// A checkable list row whose check unchecks the other radios of the same GroupName on its list
    /// level.
    /// </summary>
    public class SensePanelRadioItem : SensePanelStatusItem
    {

        public SensePanelRadioItem() : this(null) { }
        /// <summary>
        /// The base gets null, and the text becomes the primary line.
        /// </summary>
        public SensePanelRadioItem(string text) : base(null) { PrimaryText = text; }

        #region Properties

        IImage iThumbnail;
        Image thumbnail;

        /// <summary>
        /// The image is drawn beside the text by RenderPanelText.
        /// </summary>
        public Microsoft.Drawing.IImage IThumbnail { get { return iThumbnail; } set { Set(ref iThumbnail, value); } }

        public Image Thumbnail { get { return thumbnail; } set { Set(ref thumbnail, value); } }

        /// <summary>
        /// Radios match on equal names, so all radios with a null name form one group.
        /// </summary>
        public string GroupName { get; set; }

        public bool ReadOnly { get; set; }

        /// <summary>
        /// The items that share this one's list level, where a checked radio unchecks the others
        /// of its group; the list sets it when it adds the item.
        /// </summary>
        internal List<SenseListControl.ISenseListItem> Siblings;

        #endregion

        #region Methods

        /// <summary>
        /// A tap on the radio, or anywhere with ProcessEntireButton, checks it; elsewhere on the
        /// row it is a click.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            // On a ReadOnly radio every tap is treated as a click.
            if (!ReadOnly && OnButton(x))
                Status = ItemStatus.On;
            else
                if (OnClick != null)
                    OnClick(this);
        }

        protected override void ReportStatus(ItemStatus status)
        {
            // Only turning on affects others. Turning them Off cannot come back through this loop,
            // because the loop only runs for On.
            if (status == ItemStatus.On && Siblings != null)
                foreach (SensePanelRadioItem other in Siblings.OfType<SensePanelRadioItem>())
                    if (other != this && other.GroupName == GroupName)
                        other.Status = ItemStatus.Off;
            // The other radios of the group are switched before this one's own change is reported.
            if (OnStatusChanged != null)
                OnStatusChanged(this, status);
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            // The circle is centred in the ButtonWidth strip at the row's right edge. For example,
            // with ButtonWidth 60 and side 18 it spans Right-39 to Right-21, centred at Right-30.
            int side = Resolution.Scale(18);
            Rectangle radio = new Rectangle(rect.Right - (ButtonWidth + side) / 2, rect.Top + (rect.Height - side) / 2, side, side);
            // The text gets everything to the left of the circle.
            RenderPanelText(g, Rectangle.FromLTRB(rect.Left, rect.Top, radio.Left, rect.Bottom), PrimaryText, SecondaryText, thumbnail, iThumbnail);
            SenseAPIs.SenseImage.Control.Draw.RadioImage(g, radio, Status == ItemStatus.On, Enabled);
        }

        #endregion

        #region Events

        public delegate void ClickEventHandler(object sender);

        public event ClickEventHandler OnClick;

        public delegate void StatusEventHandler(object sender, ItemStatus status);
        public event StatusEventHandler OnStatusChanged;

        #endregion
    }
    /// <summary>
    /// A standalone radio button whose check unchecks the sibling controls of the same group under
    /// its parent.
    /// </summary>
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseRadioControl : System.Windows.Forms.Control
    {
        readonly SenseTouch touch;
        ItemStatus status;
        /// <summary>
        /// A null group is stored as "", so null and empty name the same group.
        /// </summary>
        string groupName = "";

        public SenseRadioControl()
        {
            touch = new SenseTouch(this);
        }

        #region Events
        public delegate void StatusEventHandler(object sender, ItemStatus status);
        #endregion


        #region Public

        #region Properties
        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [AmbientValue("")]
        [Browsable(true)]
        [DefaultValue("")]
        [Category("Appearance")]
        public string GroupName { set { groupName = value ?? ""; } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public ItemStatus Status
        {
            set
            {
                // The early return keeps an unchanged value from repainting, and keeps unchecking
                // from going round in circles.
                if (status == value)
                    return;
                status = value;
                Invalidate();
                // Without a parent there are no siblings to uncheck. Each sibling that was turned
                // Off raises its own OnStatusChanged before this control raises its own.
                if (value == ItemStatus.On && Parent != null)
                    foreach (SenseRadioControl other in Parent.Controls.OfType<SenseRadioControl>())
                        if (other != this && other.groupName == groupName)
                            other.Status = ItemStatus.Off;
                if (OnStatusChanged != null)
                    OnStatusChanged(this, value);
            }
        }

        public new bool Enabled { set { base.Enabled = value; Invalidate(); } }

        #endregion
        #region Events
        public event StatusEventHandler OnStatusChanged;

        #endregion
        #endregion

        #region Protected
        [Browsable(false)]
        public new virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual Font Font { set { base.Font = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }
        public new string Text { set { base.Text = value; Invalidate(); } }

        #region Methods

        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

        protected override void OnPaint(PaintEventArgs e)
        {
            // The circle is drawn in the rectangle that touch.PaintMarked returns.
            Rectangle circle = touch.PaintMarked(e.Graphics, base.Text);
            SenseAPIs.SenseImage.Control.Draw.RadioImage(e.Graphics, circle, status == ItemStatus.On, base.Enabled);
        }

        protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }

        /// <summary>
        /// A tap checks the radio, and so unchecks the others of its group.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            // Only a release that touch.Up accepts checks the radio; a tap never unchecks it.
            if (touch.Up(e))
                Status = ItemStatus.On;
            base.OnMouseUp(e);
        }

        #endregion

        #endregion
    }
    /// <summary>
    /// An hour and minute in one of two forms: 24-hour, or 12-hour with an AM or PM half. The
    /// constructors do not check ranges.
    /// </summary>
    public class Time
    {
        int hour, minute;
        Meridiem amPm;
        bool is24HrFormat;

        /// <summary>
        /// This is the 24-hour form; the amPm field stays unused until a conversion to 12-hour form
        /// sets it.
        /// </summary>
        public Time(int hr, int min)
        {
            hour = hr;
            minute = min;
            is24HrFormat = true;
        }

        /// <summary>
        /// This is the 12-hour form; the hour is expected in 1..12.
        /// </summary>
        public Time(int hr, int min, Meridiem amPm)
        {
            hour = hr;
            minute = min;
            this.amPm = amPm;
        }
        public Time(DateTime time) : this(time.Hour, time.Minute) { }

        #region Properties
        public int Hour { get { return hour; } }

        public int Minute { get { return minute; } }

        /// <summary>
        /// In 24-hour form, the half of the day the hour falls in.
        /// </summary>
        public Meridiem AmPm { get { return is24HrFormat ? (hour >= 12 ? Meridiem.PM : Meridiem.AM) : amPm; } }

        /// <summary>
        /// This is the enum member's name of AmPm.
        /// </summary>
        public string AmPmString { get { return AmPm.ToString(); } }

        public bool Is24HrFormat { get { return is24HrFormat; } }

        #endregion


        #region Methods
        public void ConvertTo12HrFormat()
        {
            // In 24-hour form the stored amPm field is stale, so it is taken from the hour first.
            if (!is24HrFormat)
                return;
            amPm = AmPm;
            // For example, 0 becomes 12 AM, 12 becomes 12 PM and 13 becomes 1 PM.
            hour = hour % 12 == 0 ? 12 : hour % 12;
            is24HrFormat = false;
        }

        public void ConvertTo24HrFormat()
        {
            if (is24HrFormat)
                return;
            // For example, 12 AM becomes 0, 12 PM stays 12 and 1 PM becomes 13.
            hour = hour % 12 + (amPm == Meridiem.PM ? 12 : 0);
            is24HrFormat = true;
        }

        /// <summary>
        /// This time moved by the minutes, round the clock, in the same form.
        /// </summary>
        internal Time AddMinutes(int minutes)
        {
            // This works on a copy, so the original keeps its form and value.
            Time time = new Time(hour, minute, amPm) { is24HrFormat = is24HrFormat };
            time.ConvertTo24HrFormat();
            // The double modulo wraps negatives. For example, 0:00 minus one minute gives -1, then
            // 1439, which is 23:59.
            int total = ((time.hour * 60 + time.minute + minutes) % 1440 + 1440) % 1440;
            // Working through 24-hour form keeps 12-hour times right. For example, 12:30 AM minus
            // 60 minutes gives 23:30, which is shown as 11:30 PM.
            time = new Time(total / 60, total % 60);
            if (!is24HrFormat)
                time.ConvertTo12HrFormat();
            return time;
        }

        /// <summary>
        /// "h:mm AM" in 12-hour form, "hh:mm" in 24-hour form.
        /// </summary>
        internal string Text
        {
            // For example, 9:05 gives "09:05" in 24-hour form and "9:05 AM" in 12-hour form.
            get { return is24HrFormat ? string.Format("{0:00}:{1:00}", hour, minute) : string.Format("{0}:{1:00} {2}", hour, minute, AmPmString); }
        }

        #endregion
    }
    /// <summary>
    /// A numeric control whose value, bounds and stepping belong to a SenseNumericRange, with
    /// touches read through SenseTouch.
    /// </summary>
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseNumericFSControl : System.Windows.Forms.Control
    {
        readonly SenseTouch touch;
        readonly SenseNumericRange range;

        public SenseNumericFSControl()
        {
            touch = new SenseTouch(this);
            // The range gets ReportValue as its callback, which forwards values through
            // OnValueChanged.
            range = new SenseNumericRange(this, new Action<int>(ReportValue));
        }

        void ReportValue(int value)
        {
            if (OnValueChanged != null)
                OnValueChanged(this, value);
        }


        #region Events
        public delegate void ValueChangedEventHandler(object sender, int value);

        #endregion



        #region Public

        #region Properties

        /// <summary>
        /// Sets this control as enable, UI will be active.
        /// </summary>
        public new bool Enabled { set { base.Enabled = value; Invalidate(); } }



        /// <summary>
        /// Each setter passes the range's other two current settings along unchanged.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Value { set { range.Set(range.Minimum, range.Maximum, value); } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Minimum { set { range.Set(value, range.Maximum, range.Value); } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Maximum { set { range.Set(range.Minimum, value, range.Value); } }

        #endregion

        #region Events
        public event ValueChangedEventHandler OnValueChanged;
        #endregion
        #endregion

        #region Protected
        [Browsable(false)]
        public new virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual Font Font { set { base.Font = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual string Text { set { base.Text = value; Invalidate(); } }


        #region Methods

        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }
        /// <summary>
        /// The rectangle is one pixel smaller than the control, so a right or bottom edge stays
        /// inside it.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) { range.Paint(e.Graphics, new Rectangle(0, 0, Width - 1, Height - 1), base.Enabled, touch, true); }
        protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (touch.Up(e))
                Value = range.Stepped(e.X, Width);
            base.OnMouseUp(e);
        }

        #endregion
        #endregion
    }
    /// <summary>
    /// A time control that shows hours and minutes in two halves and steps them on taps.
    /// </summary>
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseTimeFSControl : System.Windows.Forms.Control
    {
        readonly SenseTouch touch;
        /// <summary>
        /// It starts at the time the control is created, in 24-hour form.
        /// </summary>
        Time value = new Time(DateTime.Now);

        public SenseTimeFSControl()
        {
            touch = new SenseTouch(this);
        }

        #region Events
        public delegate void ValueChangedEventHandler(object sender, Time time);
        #endregion


        #region Public

        #region Properties

        /// <summary>
        /// Sets this control as enable, UI will be active.
        /// </summary>
        public new bool Enabled { set { base.Enabled = value; Invalidate(); } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [DefaultValue("")]
        [AmbientValue("")]
        [Category("Appearance")]
        public Time Value
        {
            get { return value; }
            set
            {
                // Time declares no equality operator, so this compares references. Since
                // AddMinutes always returns a new object, every tap is reported.
                if (value == null || value == this.value)
                    return;
                this.value = value;
                Invalidate();
                if (OnValueChanged != null)
                    OnValueChanged(this, value);
            }
        }

        #endregion
        #region Events
        public event ValueChangedEventHandler OnValueChanged;

        #endregion
        #endregion

        #region Protected
        [Browsable(false)]
        public new virtual Color BackColor { set { base.BackColor = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual DockStyle Dock { set { base.Dock = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual Font Font { set { base.Font = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { base.ForeColor = value; Invalidate(); } }
        [Browsable(false)]
        public new virtual string Text { set { base.Text = value; Invalidate(); } }

        #region Methods

        protected override void OnResize(EventArgs e) { base.OnResize(e); Invalidate(); }
        protected override void OnPaintBackground(PaintEventArgs e) { base.OnPaintBackground(e); }

        /// <summary>
        /// The hour on the left half and the minutes (with AM or PM in 12-hour form) on the right;
        /// the half under the finger is highlighted.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // touch.At is the press position; the pressed half is highlighted.
            bool hourPressed = touch.Pressed && touch.At.X < Width / 2;
            // Minutes are zero-padded, and the AM or PM part follows only in 12-hour form.
            string minutes = value.Minute.ToString("00") + (value.Is24HrFormat ? "" : " " + value.AmPmString);
            SenseAPIs.SenseFont.FSControl.Draw.TimeText(e.Graphics, false, value.Is24HrFormat ? value.Hour.ToString("00") : value.Hour.ToString(), minutes, value.AmPm, ClientRectangle, hourPressed, touch.Pressed && !hourPressed);
        }

        protected override void OnMouseDown(MouseEventArgs e) { touch.Down(e); base.OnMouseDown(e); }

        /// <summary>
        /// A tap on the upper half of the hour or the minutes moves it on by one, on the lower half
        /// back by one.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            // For example, at 23:30 a tap on the upper left gives 0:30 by wrapping round the
            // clock, and a tap on the lower right gives 23:29.
            if (touch.Up(e))
                Value = value.AddMinutes((e.X < Width / 2 ? 60 : 1) * (e.Y < Height / 2 ? 1 : -1));
            base.OnMouseUp(e);
        }

        #endregion
        #endregion
    }
}
namespace Microsoft.Drawing
{
    public sealed class GradientFill
    {
        public GradientFill() { }
    }
}
namespace BribeRia.SenseSDK
{
    /// <summary>
    /// A list row with a label above a 0..100 bar that the finger can drag or that can slide to a
    /// value.
    /// </summary>
    public class SensePanelTrackbarItem : SensePanelItemBase
    {

        #region Constructors

        public SensePanelTrackbarItem() : this(null) { }
        public SensePanelTrackbarItem(string text) : base(null)
        {
            this.text = text;
        }
        #endregion

        #region Events
        public delegate void ClickEventHandler(object sender);

        public event ClickEventHandler OnClick;

        public delegate void ValueEventHandler(object sender, int value);

        public event ValueEventHandler OnValueChanged;
        #endregion

        #region Public

        #region Properties

        string text;
        int value;
        /// <summary>
        /// This is the value the slide animation moves toward.
        /// </summary>
        int animationTarget;
        /// <summary>
        /// The timer is created on the first AnimateValueTo and stays null until then.
        /// </summary>
        Timer animation;

        public string Text { get { return text; } set { Set(ref text, value); } }

        /// <summary>
        /// Kept within 0..100; a new value is reported through OnValueChanged.
        /// </summary>
        public int Value
        {
            get { return value; }
            set
            {
                // For example, 130 is stored as 100 and -5 as 0.
                int clamped = Math.Max(0, Math.Min(100, value));
                // An unchanged value neither stores nor reports anything.
                if (clamped == this.value)
                    return;
                Set(ref this.value, clamped);
                if (OnValueChanged != null)
                    OnValueChanged(this, clamped);
            }
        }

        #endregion

        #region Methods

        public override void Dispose()
        {
            // Only a timer that AnimateValueTo created needs disposing.
            if (animation != null)
                animation.Dispose();
            base.Dispose();
        }

        public void AnimateValueTo(int value)
        {
            // The target is clamped like Value, so the slide can always reach it.
            animationTarget = Math.Max(0, Math.Min(100, value));
            if (animation == null)
            {
                // The timer is reused by later calls; calling again during a slide just changes
                // the target.
                animation = new Timer { Interval = 30 };
                animation.Tick += new EventHandler(OnAnimationTick);
            }
            animation.Start();
        }

        /// <summary>
        /// One step of the slide: at most 5 towards the target.
        /// </summary>
        void OnAnimationTick(object sender, EventArgs e)
        {
            // For example, going from 0 to 12 gives the steps 5, 5 and 2; each step is reported
            // through OnValueChanged.
            int step = Math.Sign(animationTarget - this.value) * Math.Min(5, Math.Abs(animationTarget - this.value));
            Value = this.value + step;
            if (this.value == animationTarget)
                animation.Stop();
        }

        /// <summary>
        /// While enabled, a press or a drag on the bar moves the value under the finger.
        /// </summary>
        public override void OnMouseDown(int x, int y, ref bool invalidate)
        {
            base.OnMouseDown(x, y, ref invalidate);
            // The Pressed flag left by the base class decides whether the press lands on the bar's
            // value.
            if (Pressed)
                Value = ValueAt(x);
        }

        public override void OnMouseMove(int x, int y)
        {
            // Values left or right of the bar fall out of 0..100 and are clamped by Value.
            if (Pressed && Enabled)
                Value = ValueAt(x);
        }

        /// <summary>
        /// A tap reports a click as well, after the value has followed the finger.
        /// </summary>
        protected override void OnTap(int x, int y)
        {
            if (OnClick != null)
                OnClick(this);
        }

        protected override void Render(Graphics g, Rectangle rect)
        {
            // The label takes the upper half of the row.
            int half = rect.Height / 2;
            SenseAPIs.SenseFont.Panel.Draw.LabelText(g, text, StringAlignment.Near, Rectangle.FromLTRB(rect.Left + Resolution.LRMargin, rect.Top, rect.Right, rect.Top + half), Enabled);
            Rectangle bar = BarRectangle(rect);
            SenseAPIs.SenseImage.Panel.Draw.TrackbarImageBase(g, bar, Pressed);
            // For example, a 200-pixel bar at value 30 fills 60 pixels.
            int filled = bar.Width * value / 100;
            if (filled > 0)
                g.FillGradientRectangle(new Rectangle(bar.Left, bar.Top + bar.Height * 3 / 8, filled, bar.Height / 4), SenseColors.Selection_Light, SenseColors.Selection_Dark, FillDirection.TopToBottom);
            int knob = bar.Height / 2;
            // The round knob, half the bar's height, is centred on the end of the fill and drawn
            // only while enabled.
            if (Enabled)
                g.DrawRoundedRectangle(Color.DimGray, Color.White, new Rectangle(bar.Left + filled - knob / 2, bar.Top + bar.Height / 4, knob, knob), new Size(knob, knob));
        }

        /// <summary>
        /// The bar fills the lower half of the row, within the margins.
        /// </summary>
        static Rectangle BarRectangle(Rectangle rect)
        {
            // The bar is inset by twice the margin on both sides.
            int margin = Resolution.LRMargin * 2;
            return new Rectangle(rect.Left + margin, rect.Top + rect.Height / 2, rect.Width - 2 * margin, rect.Height / 2);
        }

        int ValueAt(int x)
        {
            Rectangle bar = BarRectangle(ClientRectangle);
            // For example, a bar starting at 20 and 200 pixels wide maps x = 120 to 50. An empty
            // bar gives 0 to avoid dividing by zero.
            return bar.Width <= 0 ? 0 : (x - bar.Left) * 100 / bar.Width;
        }

        #endregion

        #endregion
    }
}
namespace BribeRia.SenseSDK.DrawingCE
{
    public abstract class SenseMouse
    {
        #region Constructors



        public SenseMouse() { }

        #endregion


    }
}
namespace BribeRia.SenseSDK.DrawingCE
{
    public abstract class SenseFontNames
    {
        public SenseFontNames() { }
    }
}
namespace BribeRia.SenseSDK.DrawingCE
{
    public abstract class SenseFontSizes
    {
        public SenseFontSizes() { }
    }
}
namespace BribeRia.SenseSDK.DrawingCE
{
    public abstract class SenseColors
    {
        public SenseColors() { }

        /// <summary>
        /// This is the default background of SenseListControl.
        /// </summary>
        public static Color List_Background { get; } = Color.White;

        // The green of a pressed or selected row, from its top to its bottom.
        internal static readonly Color Selection_Light = Color.FromArgb(156, 211, 43);
        internal static readonly Color Selection_Dark = Color.FromArgb(94, 158, 15);
    }
}
namespace BribeRia.SenseSDK.Localization
{
    public abstract class SenseStrings
    {
        public SenseStrings() { }
    }
}
namespace BribeRia.SenseSDK.Localization
{
    public sealed class ResourceManager
    {
        /// <summary>
        /// One shared instance is created with the class. The constructor stays public, so further
        /// instances can exist, each with its own culture.
        /// </summary>
        static readonly ResourceManager instance = new ResourceManager();

        public static ResourceManager Instance { get { return instance; } }

        /// <summary>
        /// The culture is read once, when the instance is made.
        /// </summary>
        System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.CurrentUICulture;

        public System.Globalization.CultureInfo Culture { set { culture = value; } }

        public ResourceManager() { }
    }
}
namespace Microsoft.Drawing
{
    public class PlatformAPIs
    {

        /// <summary>
        /// Windows CE's GDI blend, exported by coredll.dll. SetLastError lets
        /// Marshal.GetLastWin32Error read the failure code.
        /// </summary>
        [DllImport("coredll.dll", SetLastError=true)]
        public static extern int AlphaBlend(System.IntPtr hdcDest, int xDest, int yDest, int cxDest, int cyDest, System.IntPtr hdcSrc, int xSrc, int ySrc, int cxSrc, int cySrc, BlendFunction blend);

        /// <summary>
        /// Copies pixels between device contexts using the given raster operation.
        /// </summary>
        [DllImport("coredll.dll", EntryPoint="BitBlt", SetLastError=true)]
        public static extern bool BitBlt(System.IntPtr hdcDest, int xDest, int yDest, int cxDest, int cyDest, System.IntPtr hdcSrc, int xSrc, int ySrc, TernaryRasterOperations rop);

        public PlatformAPIs() { }
        /// <summary>
        /// Forwards to the GraphicsExtension method of the same name.
        /// </summary>
        public static void DrawAlpha(System.Drawing.Graphics gDst, System.Drawing.Bitmap imgSrc, byte alpha, int x, int y)
        {
            gDst.DrawAlpha(imgSrc, alpha, x, y);
        }
    }
}
namespace Microsoft.Drawing
{
    public static class GraphicsExtension
    {
        #region Methods

        public static void DrawAlpha(this System.Drawing.Graphics gDst, System.Drawing.Bitmap imgSrc, byte alpha, int x, int y)
        {
            using (ImageAttributes attributes = new ImageAttributes())
            {
                // The default matrix is the identity, and Matrix33 scales each pixel's alpha. For
                // example, alpha 128 draws at about half opacity.
                attributes.SetColorMatrix(new ColorMatrix { Matrix33 = alpha / 255f });
                // The image is drawn at its own pixel size, without stretching.
                gDst.DrawImage(imgSrc, new Rectangle(x, y, imgSrc.Width, imgSrc.Height), 0, 0, imgSrc.Width, imgSrc.Height, GraphicsUnit.Pixel, attributes);
            }
        }

        public static void DrawImageAlphaChannel(this System.Drawing.Graphics gDst, IImage image, int x, int y)
        {
            Size size = Size.Empty;
            // The image supplies its own dimensions, which become the drawing rectangle's size.
            image.GetPhysicalDimension(ref size);
            gDst.DrawImageAlphaChannel(image, new Rectangle(new Point(x, y), size));
        }

        public static void DrawImageAlphaChannel(this System.Drawing.Graphics gDst, IImage image, Rectangle rect)
        {
            // While the HDC is held, the Graphics may not be used for anything else.
            IntPtr hdc = gDst.GetHdc();
            try
            {
                image.Draw(hdc, ref rect, IntPtr.Zero);
            }
            finally
            {
                // The HDC is released in finally, so a failing Draw still gives the Graphics back.
                gDst.ReleaseHdc(hdc);
            }
        }

        public static void DrawGradientRoundedRectangleAlpha(this System.Drawing.Graphics gDst, Rectangle rect, Color shadowLight, Color shadowStart, Color shadowEnd, Size corners, byte alpha)
        {
            // The alpha replaces each colour's own alpha for the light, start and end colours.
            gDst.DrawGradientRoundedRectangle(rect, Color.FromArgb(alpha, shadowLight), Color.FromArgb(alpha, shadowStart), Color.FromArgb(alpha, shadowEnd), corners);
        }

        /// <summary>
        /// The colour of the image's top left pixel is the transparent one.
        /// </summary>
        public static void DrawImageTransparent(this System.Drawing.Graphics gDst, System.Drawing.Image image, Rectangle rect)
        {
            // Images that are not bitmaps have no pixel to read, so they are drawn without a
            // transparent colour.
            Bitmap bitmap = image as Bitmap;
            if (bitmap == null)
                gDst.DrawImage(image, rect);
            else
                gDst.DrawImageTransparent(image, rect, bitmap.GetPixel(0, 0));
        }

        public static void DrawImageTransparent(this System.Drawing.Graphics gDst, System.Drawing.Image image, Rectangle rect, Color transparentColor)
        {
            using (ImageAttributes attributes = new ImageAttributes())
            {
                // With the same low and high values, only that exact colour becomes transparent.
                attributes.SetColorKey(transparentColor, transparentColor);
                // libgdiplus stretches through the corner-points form only.
                Point[] corners = { new Point(rect.Left, rect.Top), new Point(rect.Right, rect.Top), new Point(rect.Left, rect.Bottom) };
                // The three points are the upper-left, upper-right and lower-left corners of the
                // target rectangle.
                gDst.DrawImage(image, corners, new Rectangle(0, 0, image.Width, image.Height), GraphicsUnit.Pixel, attributes);
            }
        }

        public static void FillGradientRectangle(this System.Drawing.Graphics gDst, Rectangle rect, Color colorStart, Color colorFinish, FillDirection direction)
        {
            // A rectangle with no width or height is skipped, because LinearGradientBrush rejects
            // one.
            if (rect.Width <= 0 || rect.Height <= 0)
                return;
            // Every direction other than LeftToRight gives a vertical gradient.
            LinearGradientMode mode = direction == FillDirection.LeftToRight ? LinearGradientMode.Horizontal : LinearGradientMode.Vertical;
            using (LinearGradientBrush brush = new LinearGradientBrush(rect, colorStart, colorFinish, mode))
                gDst.FillRectangle(brush, rect);
        }

        /// <summary>
        /// Fills the rounded rectangle with a top to bottom gradient and outlines it in shadowLight.
        /// </summary>
        public static void DrawGradientRoundedRectangle(this System.Drawing.Graphics gDst, Rectangle rect, Color shadowLight,
            Color shadowStart, Color shadowEnd, Size corners)
        {
            if (rect.Width <= 0 || rect.Height <= 0)
                return;
            using (GraphicsPath path = RoundedPath(rect, corners))
            using (LinearGradientBrush brush = new LinearGradientBrush(rect, shadowStart, shadowEnd, LinearGradientMode.Vertical))
            using (Pen pen = new Pen(shadowLight))
            {
                // The fill comes first, so the outline is drawn over its edge.
                gDst.FillPath(brush, path);
                gDst.DrawPath(pen, path);
            }
        }

        public static void DrawRoundedRectangle(this System.Drawing.Graphics gDst, Color pen, Color bgColor, Rectangle rect, Size corners)
        {
            // The pen is disposed after drawing; the fill colour goes to a brush in
            // DrawRoundedRect.
            using (Pen p = new Pen(pen))
                gDst.DrawRoundedRect(p, bgColor, rect, corners);
        }

        public static void DrawRectandleAlpha(this System.Drawing.Graphics gDst, Color pen, Color bgColor, Rectangle rect, byte alpha)
        {
            // Size.Empty gives square corners through RoundedPath.
            gDst.DrawRoundedRectangleAlpha(pen, bgColor, rect, Size.Empty, alpha);
        }

        public static void DrawRoundedRectangleAlpha(this System.Drawing.Graphics gDst, Color pen, Color bgColor, Rectangle rect, Size corners, byte alpha)
        {
            // The alpha replaces the own alpha of both the outline and the fill colour.
            using (Pen p = new Pen(Color.FromArgb(alpha, pen)))
                gDst.DrawRoundedRect(p, Color.FromArgb(alpha, bgColor), rect, corners);
        }

        public static void DrawRoundedRect(this System.Drawing.Graphics g, System.Drawing.Pen p, Color bgColor, Rectangle r, Size s)
        {
            // The path and brush are disposed after use; the pen belongs to the caller.
            using (GraphicsPath path = RoundedPath(r, s))
            using (SolidBrush brush = new SolidBrush(bgColor))
            {
                g.FillPath(brush, path);
                g.DrawPath(p, path);
            }
        }

        /// <summary>
        /// The outline of rect with corners of the given width and height; square corners for an
        /// empty size.
        /// </summary>
        static GraphicsPath RoundedPath(Rectangle r, Size corners)
        {
            GraphicsPath path = new GraphicsPath();
            // Corners are limited to the rectangle's size. For example, 30 by 30 corners on a 40
            // by 20 rectangle become 30 by 20.
            int w = Math.Min(corners.Width, r.Width), h = Math.Min(corners.Height, r.Height);
            // Any corner size of zero or less gives a plain rectangle.
            if (w <= 0 || h <= 0)
            {
                path.AddRectangle(r);
                return path;
            }
            // The arcs run clockwise from the top-left corner, and each starts where the path
            // turns. GraphicsPath joins consecutive arcs with straight edges.
            path.AddArc(r.Left, r.Top, w, h, 180, 90);
            path.AddArc(r.Right - w, r.Top, w, h, 270, 90);
            path.AddArc(r.Right - w, r.Bottom - h, w, h, 0, 90);
            path.AddArc(r.Left, r.Bottom - h, w, h, 90, 90);
            // Closing the figure draws the left edge back to the start.
            path.CloseFigure();
            return path;
        }

        #endregion
    }
}
