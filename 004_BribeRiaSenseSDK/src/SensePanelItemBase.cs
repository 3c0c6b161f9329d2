using System;
using System.Collections.Generic;
using System.Drawing;
using Microsoft.Drawing;
using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// What every panel item shares: its place and state in the list, the pressed look, the
    /// separator, and the requests to the list. The list hands it mouse coordinates in its own
    /// client area, the same space as ClientRectangle.
    /// </summary>
    public abstract class SensePanelItemBase : SenseListControl.ISenseListItem
    {
        /// <summary>
        /// The default row height on a QVGA screen, doubled on VGA.
        /// </summary>
        internal const int DefaultHeight = 40;

        bool enabled = true, visible = true, showSeparator = true;
        Rectangle clientRectangle;

        protected SensePanelItemBase(string name)
        {
            Name = name;
            Height = Resolution.Scale(DefaultHeight);
            Children = new List<SenseListControl.ISenseListItem>();
        }

        /// <summary>
        /// RequestAction and RequestParent let the entry call back to the list that hosts it.
        /// These use SenseListControl's delegate types, so handlers must match those signatures.
        /// </summary>
        public event SenseListControl.RequestActionHandler RequestAction;
        public event SenseListControl.RequestParentHandler RequestParent;

        /// <summary>
        /// The parent list assigns the area this entry occupies and draws into.
        /// </summary>
        public Rectangle ClientRectangle
        {
            get { return clientRectangle; }
            set
            {
                bool resized = value.Size != clientRectangle.Size;
                clientRectangle = value;
                if (resized)
                    OnResize();
            }
        }

        public bool Enabled
        {
            get { return enabled; }
            set { Set(ref enabled, value); }
        }

        public int Height { get; set; }
        public int Width { get; set; }
        public int Index { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }

        public bool Visible
        {
            get { return visible; }
            set { Set(ref visible, value); }
        }

        /// <summary>
        /// Child entries use the list control's ISenseListItem type, so one entry can hold others.
        /// </summary>
        public List<SenseListControl.ISenseListItem> Children { get; set; }

        /// <summary>
        /// Shows the pressed look while the finger is down on the item.
        /// </summary>
        public bool ButtonAnimation { get; set; }

        /// <summary>
        /// Lets a tap anywhere on the row act, rather than only on the item's own button.
        /// </summary>
        public bool ProcessEntireButton { get; set; }

        public bool ShowSeparator
        {
            get { return showSeparator; }
            set { Set(ref showSeparator, value); }
        }

        protected bool Pressed { get; private set; }

        public virtual void Dispose()
        {
            if (Children != null)
                foreach (SenseListControl.ISenseListItem child in Children)
                    child.Dispose();
        }

        public void OnHandleCreated()
        {
        }

        public void OnHandleDisposed()
        {
        }

        /// <summary>
        /// handled is passed by reference so the caller can learn whether this item consumed the
        /// press.
        /// </summary>
        public virtual void OnMouseDown(int x, int y, ref bool handled)
        {
            if (!enabled)
                return;
            Pressed = true;
            handled = ButtonAnimation;
        }

        /// <summary>
        /// A release inside the item after a press on it is a tap; anywhere else it only ends the
        /// press.
        /// </summary>
        public virtual void OnMouseUp(int x, int y)
        {
            bool tapped = Pressed && clientRectangle.Contains(x, y);
            Pressed = false;
            Invalidate();
            if (tapped && enabled)
                OnTap(x - clientRectangle.X, y - clientRectangle.Y);
        }

        public virtual void OnMouseMove(int x, int y)
        {
        }

        /// <summary>
        /// Draws onto a Graphics the parent supplies; the entry holds no surface of its own.
        /// </summary>
        public void OnRender(Graphics graphics)
        {
            Rectangle rect = clientRectangle;
            if (Pressed && ButtonAnimation)
                SenseAPIs.SenseImage.Panel.Draw.SelectedImage(graphics, rect);
            Render(graphics, rect);
            if (showSeparator)
                SenseAPIs.SenseImage.Panel.Draw.SeparatorImage(graphics, rect);
        }

        public virtual void OnResize()
        {
        }

        // Focus shows no look of its own: a tap shows the pressed one.
        public void OnGotFocus(int x, int y)
        {
        }

        public void OnLostFocus(int x, int y)
        {
        }

        /// <summary>
        /// Draws the item's own content into rect, its place in the list.
        /// </summary>
        protected abstract void Render(Graphics g, Rectangle rect);

        /// <summary>
        /// A tap at x, y from the item's top left corner.
        /// </summary>
        protected virtual void OnTap(int x, int y)
        {
        }

        /// <summary>
        /// The part of a row at its right end that holds the item's switch, box or arrow.
        /// </summary>
        protected int ButtonWidth { get { return Resolution.Scale(DefaultHeight + 10); } }

        protected bool OnButton(int x)
        {
            return ProcessEntireButton || x >= clientRectangle.Width - ButtonWidth;
        }

        protected void Set<T>(ref T field, T value)
        {
            if (EqualityComparer<T>.Default.Equals(field, value))
                return;
            field = value;
            Invalidate();
        }

        protected void Invalidate()
        {
            if (RequestAction != null)
                RequestAction(this, new RequestActionEventArgs(RequestActionType.Invalidate));
        }

        protected void RequestShowChildren()
        {
            if (RequestAction != null)
                RequestAction(this, new RequestActionEventArgs(RequestActionType.ShowChildren));
        }

        protected void RequestShowParent()
        {
            if (RequestParent != null)
                RequestParent(this);
        }

        /// <summary>
        /// Draws the primary line, and the secondary one under it, into area; the thumbnail, when
        /// there is one, goes first at the left.
        /// </summary>
        protected void RenderPanelText(Graphics g, Rectangle area, string primary, string secondary, Image thumbnail, IImage iThumbnail)
        {
            int margin = Resolution.LRMargin;
            if (thumbnail != null || iThumbnail != null)
            {
                int side = clientRectangle.Height - 5;
                Size target = new Size(side, side);
                if (thumbnail != null)
                    SenseAPIs.SenseImage.Panel.Draw.ThumbnailImage(g, thumbnail, target, area);
                else
                    SenseAPIs.SenseImage.Panel.Draw.ThumbnailIImage(g, iThumbnail, target, area);
                area = Rectangle.FromLTRB(area.Left + margin + side, area.Top, area.Right, area.Bottom);
            }
            area = Rectangle.FromLTRB(area.Left + margin, area.Top, area.Right - margin, area.Bottom);
            if (string.IsNullOrEmpty(secondary))
            {
                SenseAPIs.SenseFont.Panel.Draw.LabelText(g, primary, StringAlignment.Near, area, enabled);
                return;
            }
            int half = area.Height / 2;
            SenseAPIs.SenseFont.Panel.Draw.LabelText(g, primary, StringAlignment.Near, new Rectangle(area.X, area.Y, area.Width, half), enabled);
            SenseAPIs.SenseFont.Panel.Draw.SecondaryText(g, secondary, new Rectangle(area.X, area.Y + half, area.Width, area.Height - half));
        }
    }

    /// <summary>
    /// An item with a primary and a secondary line and an on or off status, toggled by a tap on
    /// its button.
    /// </summary>
    public abstract class SensePanelStatusItem : SensePanelItemBase
    {
        string primaryText, secondaryText;
        ItemStatus status;

        protected SensePanelStatusItem(string name) : base(name)
        {
        }

        public string PrimaryText { get { return primaryText; } set { Set(ref primaryText, value); } }
        public string SecondaryText { get { return secondaryText; } set { Set(ref secondaryText, value); } }

        /// <summary>
        /// Assigning Status reports the new value through OnStatusChanged.
        /// </summary>
        public ItemStatus Status
        {
            get { return status; }
            set
            {
                if (status == value)
                    return;
                Set(ref status, value);
                ReportStatus(value);
            }
        }

        protected abstract void ReportStatus(ItemStatus status);

        /// <summary>
        /// Toggles the status when the tap at x is on the button, or anywhere with
        /// ProcessEntireButton; tells whether it did.
        /// </summary>
        protected bool ToggleOnButton(int x)
        {
            if (!OnButton(x))
                return false;
            Status = status == ItemStatus.On ? ItemStatus.Off : ItemStatus.On;
            return true;
        }
    }
}
