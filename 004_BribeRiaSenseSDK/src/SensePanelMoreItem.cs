using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Drawing;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// This is not a Control and gets no window messages. Its owner must call the On methods to
    /// drive painting, focus and touch.
    /// </summary>
    public class SensePanelMoreItem
    {
        public delegate void ClickEventHandler(object item);
        public bool ButtonAnimation { set { } }
        public List<SenseListControl.ISenseListItem> Children { set { } }
        public Rectangle ClientRectangle { set { } }
        public bool Enabled { set { } }
        public int Height { set { } }
        public int Index { set { } }
        public Image MoreImage { set { } }
        /// <summary>
        /// The more image comes in two forms: a System.Drawing Image and a COM IImage.
        /// </summary>
        public IImage MoreIImage { set { } }
        public string Name { set { } }
        public bool ProcessEntireButton { set { } }
        public string PrimaryText { set { } }
        public DrawingCE.TextAlignment PrimaryTextAlignment { set { } }
        public DrawingCE.TextLineHeight PrimaryTextLineHeight { set { } }
        public string SecondaryText { set { } }
        public DrawingCE.TextAlignment SecondaryTextAlignment { set { } }
        public bool ShowSeparator { set { } }
        public object Tag { set { } }
        public Image Thumbnail { set { } }
        public bool Visible { set { } }
        public int Width { set { } }
        /// <summary>
        /// IThumbnail is the COM IImage form of Thumbnail.
        /// </summary>
        public IImage IThumbnail { set { } }
        public SensePanelMoreItem() { }
        public SensePanelMoreItem(string name) { }
        public event ClickEventHandler OnClick;
        /// <summary>
        /// These use SenseListControl's delegate types, so handlers must match those signatures.
        /// </summary>
        public event SenseListControl.RequestParentHandler RequestParent;
        public event SenseListControl.RequestActionHandler RequestAction;
        public void Dispose() { }
        public void OnHandleCreated() { }
        public void OnHandleDisposed() { }
        public void OnGotFocus(int x, int y) { }
        public void OnLostFocus(int x, int y) { }
        /// <summary>
        /// handled is passed by reference so the item can report back to its caller that it took
        /// the press.
        /// </summary>
        public void OnMouseDown(int x, int y, ref bool handled) { }
        public void OnMouseUp(int x, int y) { }
        public void OnMouseMove(int x, int y) { }
        public void OnRender(Graphics g) { }
        public void OnResize() { }
    }
}
