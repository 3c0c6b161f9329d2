using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// This item is driven by its owner through the On methods, like the other panel items.
    /// </summary>
    public class SensePanelCheckboxItem
    {
        public delegate void ClickEventHandler(object item);
        /// <summary>
        /// This is a separate delegate type from the controls' StatusEventHandler. Handlers for
        /// both must be attached through their own delegate types.
        /// </summary>
        public delegate void StatusEventHandler(object item, ItemStatus status);
        public bool ButtonAnimation { set { } }
        public List<SenseListControl.ISenseListItem> Children { set { } }
        public Rectangle ClientRectangle { set { } }
        public bool Enabled { set { } }
        public int Height { set { } }
        public int Index { set { } }
        public IImage IThumbnail { set { } }
        public string Name { set { } }
        public bool ProcessEntireButton { set { } }
        public string PrimaryText { set { } }
        public string SecondaryText { set { } }
        public bool ShowSeparator { set { } }
        /// <summary>
        /// Status is the state that OnStatusChanged passes to handlers.
        /// </summary>
        public ItemStatus Status { set { } }
        public object Tag { set { } }
        public Image Thumbnail { set { } }
        public bool Visible { set { } }
        public int Width { set { } }
        public SensePanelCheckboxItem() { }
        public SensePanelCheckboxItem(string name) { }
        public event ClickEventHandler OnClick;
        public event StatusEventHandler OnStatusChanged;
        public event SenseListControl.RequestActionHandler RequestAction;
        public event SenseListControl.RequestParentHandler RequestParent;
        public void Dispose() { }
        public void OnHandleCreated() { }
        public void OnHandleDisposed() { }
        public void OnGotFocus(int x, int y) { }
        public void OnLostFocus(int x, int y) { }
        /// <summary>
        /// handled is passed by reference so the caller can learn whether this item consumed the
        /// press.
        /// </summary>
        public void OnMouseDown(int x, int y, ref bool handled) { }
        public void OnMouseUp(int x, int y) { }
        public void OnMouseMove(int x, int y) { }
        public void OnRender(Graphics g) { }
        public void OnResize() { }
    }
}
