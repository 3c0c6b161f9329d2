/*
 * A list row that stores its height, selection, enabled and visibility state, and repaints the
 * owning SliderList when any of them changes. An optional background bitmap is drawn stretched to
 * the full row width at the given top. When a bitmap is assigned, its height becomes the row
 * height. A visibility change also raises OnVisibleChanged. Paint and Click are virtual, so
 * subclasses can add drawing and click handling on top of this state.
 */
using System.Collections.Generic;
using System.Drawing;
using Microsoft.Drawing;

namespace DalbeRex.PPC.SliderList
{
    public class BaseItem : IItem
    {
        /// <summary>
        /// May be null; every setter checks it before asking the list to redraw.
        /// </summary>
        protected SliderList sliderList;

        #region Events
        public event VisibleChanged OnVisibleChanged;
        #endregion
        #region Member
        private Bitmap background = null;
        public Bitmap Background
        {
            get { return background; }
            set
            {
                background = value;
                // The row height follows the picture, so a new picture changes the row's height;
                // removing the picture keeps the height.
                if (Background != null) height = Background.Height;
                if (sliderList != null) sliderList.Invalidate();
            }
        }

        private object tag;
        public object Tag
        {
            get { return tag; }
            set { tag = value; }
        }
        #endregion

        // wird benötigt, um die Höhe eines ungezeichneten Eintrages zu bermitteln
        protected int height = 60;
        protected bool isSelected = false;
        protected bool isEnabled = true;
        protected bool isVisible = true;
        protected List<IItem> childItems = null;

        /// <summary>
        /// The row keeps the default height of 60 until a background is assigned.
        /// </summary>
        public BaseItem(SliderList Parent)
        {
            sliderList = Parent;
            if (Background != null) height = Background.Height;
        }

        public BaseItem(SliderList Parent, int Height)
        {
            sliderList = Parent;
            height = Height;
            if (Background != null) height = Background.Height;
        }

        public virtual void Paint(Graphics G, int Top, int Width)
        {
            // The bitmap is drawn into the row's own height and the supplied width, so it is
            // stretched rather than drawn at its natural size.
            if (Background != null) G.DrawImageTransparent(Background, new Rectangle(0, Top, Width, height));
        }

        #region Properties
        public int Height
        {
            get { return height; }
        }

        public bool Selected
        {
            get { return isSelected; }
            set
            {
                // Only a real change triggers a repaint, so assigning the current value again
                // costs nothing.
                if (isSelected != value)
                {
                    isSelected = value;
                    if (sliderList != null) sliderList.Invalidate();
                }
            }
        }

        public bool Visible
        {
            get { return isVisible; }
            set
            {
                if (isVisible != value)
                {
                    isVisible = value;
                    if (sliderList != null) sliderList.Invalidate();
                    // The event fires after the redraw request and passes this item as the sender.
                    if (OnVisibleChanged != null) OnVisibleChanged(this);
                }
            }
        }

        public bool Enabled
        {
            get { return isEnabled; }
            set
            {
                if (isEnabled != value)
                {
                    isEnabled = value;
                    if (sliderList != null) sliderList.Invalidate();
                }
            }
        }

        /// <summary>
        /// This is null unless a list is assigned; the setter keeps the given list reference as it
        /// is.
        /// </summary>
        public List<IItem> ChildItems
        {
            get { return childItems; }
            set { childItems = value; }
        }
        #endregion

        /// <summary>
        /// The base row ignores clicks; subclasses override this to react to a tap position.
        /// </summary>
        public virtual void Click(Point Position) { }
    }
}
