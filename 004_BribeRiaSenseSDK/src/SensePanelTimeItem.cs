using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// This is not a Control either. Its owner must forward painting and input through the On
    /// methods.
    /// </summary>
    public class SensePanelTimeItem
    {
        public delegate void ClickEventHandler(object item);
        /// <summary>
        /// The handler gets the item and a Time value.
        /// </summary>
        public delegate void TimeChangedEventHandler(object item, Time time);
        public bool AutoShowDialog { set { } }
        public bool ButtonAnimation { set { } }
        public List<SenseListControl.ISenseListItem> Children { set { } }
        public Rectangle ClientRectangle { set { } }
        public bool Enabled { set { } }
        public int Height { set { } }
        public int Index { set { } }
        public string Name { set { } }
        public IImage IThumbnail { set { } }
        public string PrimaryText { set { } }
        public string SecondaryText { set { } }
        public bool ShowSeparator { set { } }
        public object Tag { set { } }
        public Image Thumbnail { set { } }
        /// <summary>
        /// Time uses the SDK's Time type, not DateTime.
        /// </summary>
        public Time Time { set { } }
        public bool Visible { set { } }
        public int Width { set { } }
        public SensePanelTimeItem() { }
        public SensePanelTimeItem(string name) { }
        public event ClickEventHandler OnClick;
        public event TimeChangedEventHandler OnTimeChanged;
        public event SenseListControl.RequestActionHandler RequestAction;
        public event SenseListControl.RequestParentHandler RequestParent;
        public void Dispose() { }
        public void OnHandleCreated() { }
        public void OnHandleDisposed() { }
        public void OnGotFocus(int x, int y) { }
        public void OnLostFocus(int x, int y) { }
        /// <summary>
        /// handled is passed by reference so the caller can learn whether the item took the press.
        /// </summary>
        public void OnMouseDown(int x, int y, ref bool handled) { }
        public void OnMouseUp(int x, int y) { }
        public void OnMouseMove(int x, int y) { }
        public void OnRender(Graphics g) { }
        public void OnResize() { }
    }
}
