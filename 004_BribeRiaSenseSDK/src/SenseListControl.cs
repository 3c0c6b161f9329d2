using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using BribeRia.SenseSDK.DrawingCE;

namespace BribeRia.SenseSDK
{
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    public partial class SenseListControl : System.Windows.Forms.Control
    {
        #region Events

        #region Delegates

        /// <summary>
        /// Handlers may set cancel to true to veto showing the item's children; the control sees
        /// the final value after all subscribers have run.
        /// </summary>
        public delegate void BeforeShowItemChildrenHandler(SenseListControl.ISenseListItem item, ref bool cancel);
        public delegate void HideItemChildrenHandler(SenseListControl.ISenseListItem item);
        /// <summary>
        /// Contract for every row the list hosts. Coordinates passed to the mouse and focus
        /// callbacks are plain ints supplied by the list, and Children lets an item hold a nested
        /// level of rows.
        /// </summary>
        public interface ISenseListItem
        {
            /// <summary>
            /// Raised by an item to ask the hosting list to act on its behalf; the kind of action
            /// travels in RequestActionEventArgs.
            /// </summary>
            event SenseListControl.RequestActionHandler RequestAction;
            /// <summary>
            /// Raised by an item to ask the list to step back up to the parent level.
            /// </summary>
            event SenseListControl.RequestParentHandler RequestParent;
          
            Rectangle ClientRectangle { get; set; }
            bool Enabled { get; set; }
            int Height { get; set; }
            int Width { get; set; }
            int Index { get; set; }
            string Name { get; set; }
            object Tag { get; set; }
            bool Visible { get; set; }
            List<SenseListControl.ISenseListItem> Children { get; set; }
            void Dispose();
            void OnHandleCreated();
            void OnHandleDisposed();
            /// <summary>
            /// The item sets invalidate to true when the press changed its look, so the list knows
            /// a repaint is needed.
            /// </summary>
            void OnMouseDown(int x, int y, ref bool invalidate);
            void OnMouseUp(int x, int y);
            void OnMouseMove(int x, int y);
            /// <summary>
            /// Draws onto the Graphics the list passes in; the item does not own that object and
            /// must not dispose it.
            /// </summary>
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

        #region Properties

        /// <summary>
        /// The designer serializes this, but it is kept out of the property grid.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public int Count { get { return 0; } }

        /// <summary>
        /// Two indexers, by position and by Name. Name lookup relies on items carrying distinct
        /// names.
        /// </summary>
        public SenseListControl.ISenseListItem this[int index] { get { return null; } }

        public SenseListControl.ISenseListItem this[string name] { get { return null; } }

        /// <summary>
        /// Write-only; assigning moves focus to the given item.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public SenseListControl.ISenseListItem FocusedItem { set { } }

        public int MinimumMovement { set { } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public SenseListControl.ISenseListItem ParentFocusedItem { get { return null; } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [DefaultValue(true)]
        [AmbientValue(true)]
        [Category("Appearance")]
        public bool ShowScrollIndicator { set { } }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public bool IsSecondaryScrollType { set { } }

        public bool IsMenuScrollType { set { } }

      

        /// <summary>
        /// Only setters are exposed for this and the following tuning values, so callers can change
        /// them but never read them back.
        /// </summary>
        public float Springback { set { } }

        public int ThreadSleep { set { } }

        

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public int TopIndex { set { } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public float Velocity { set { } }


        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(false)]
        public Bitmap ListImage { get { return null; } }


        /// <summary>
        /// This and the next three members use 'new', not 'override'. A call made through a Control
        /// reference reaches the base Control member, not these.
        /// </summary>
        [Browsable(false)]
        public new virtual Color BackColor { set { } }
        [Browsable(false)]
        public new virtual Font Font { set { } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { } }
        [Browsable(false)]
        public new virtual string Text { set { } }
        #endregion

        #region Methods

        /// <summary>
        /// The item types in this file have the same members as ISenseListItem but do not declare
        /// the interface, so the compiler accepts them here only through a type that does.
        /// </summary>
        public void AddItem(ISenseListItem item) { }

        /// <summary>
        /// Removes an object from the ListView
        /// </summary>
        /// <param name="item">An object of the type ISenseListItem</param>
        public void RemoveItem(ISenseListItem item) { }

        /// <summary>
        /// Removes the item from the given index of the list view control
        /// </summary>
        /// <param name="index">Index of the item to be removed</param>
        public void RemoveItem(int index) { }

        /// <summary>
        /// Removes an item from the list view control; if item present.
        /// </summary>
        /// <param name="itemName">Name of the item to be removed.</param>
        public void RemoveItem(string itemName) { }

        /// <summary>
        /// Clears all the items from the List
        /// </summary>
        public void Clear() { }

        /// <summary>
        /// Call this function to perform a large number of updates, before
        /// calling EndUpdate
        /// </summary>
        public void BeginUpdate() { }

        /// <summary>
        /// Call afterwards, to end the updates started with BeginUpdate
        /// </summary>
        public void EndUpdate() { }

        /// <summary>
        /// Takes the specified item and scrolls the list view control
        /// so that it is visible.
        /// </summary>
        /// <param name="item">The item to scroll into view</param>
        public void ScrollIntoView(ISenseListItem item) { }


        /// <summary>
        /// Scrolls the list items
        /// </summary>
        /// <param name="yMovement">Number of pixels to scroll; positive value for scroll downs
        /// negative value to scroll up.</param>
        public void ScrollList(int yMovement) { }

        /// <summary>
        /// Opens the children of the focused item. Subscribers to OnBeforeShowItemChildren may
        /// cancel this through its ref parameter.
        /// </summary>
        public void ShowChildren() { }

        /// <summary>
        /// Returns from a child level to the level holding ParentFocusedItem.
        /// </summary>
        public void ShowParent() { }
        #endregion

        #region Events

        /// <summary>
        /// The four public events follow the ItemFocused, BeforeShow, Show and Hide delegate
        /// signatures declared above.
        /// </summary>
        public event ItemFocusedHandler OnItemFocused;
        public event BeforeShowItemChildrenHandler OnBeforeShowItemChildren;
        public event ShowItemChildrenHandler OnShowItemChildren;
        public event HideItemChildrenHandler OnHideItemChildren;

        #endregion

        #endregion

        #region Protected

        #region Methods

        protected override void Dispose(bool disposing) { }

        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseMove(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }

        protected override void OnPaint(PaintEventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }

        protected override void OnParentChanged(EventArgs e) { }

        protected override void OnResize(EventArgs e) { }

        #endregion

        #endregion
    }
    /// <summary>
    /// A radio row for the list. Rows sharing a GroupName are grouped together.
    /// </summary>
    public class SensePanelRadioItem
    {

        public SensePanelRadioItem() { }
        public SensePanelRadioItem(string text) { }

        #region Properties

        public int Width { set { } }
        public int Height { set { } }

        public Rectangle ClientRectangle { set { } }

        public bool Visible { set { } }

        public bool Enabled { set { } }

        public int Index { set { } }

        public string Name { set { } }

        public object Tag { set { } }

        public List<SenseListControl.ISenseListItem> Children { set { } }

        public string PrimaryText { set { } }

        public string SecondaryText { set { } }

        /// <summary>
        /// Assigning Status reports the new value through OnStatusChanged.
        /// </summary>
        public ItemStatus Status { set { } }

        /// <summary>
        /// Two thumbnail setters: IImage for imaging-API images and Image for ordinary GDI bitmaps.
        /// </summary>
        public Microsoft.Drawing.IImage IThumbnail { set { } }

        public Image Thumbnail { set { } }

        public string GroupName { set { } }

        public bool ButtonAnimation { set { } }
        public bool ProcessEntireButton { set { } }
        public bool ShowSeparator { set { } }
        public bool ReadOnly { set { } }


        #endregion

        #region Methods

        public void Dispose() { }
        public void OnHandleCreated() { }
        public void OnHandleDisposed() { }
        public void OnGotFocus(int x, int y) { }
        public void OnLostFocus(int x, int y) { }
        public void OnMouseDown(int x, int y, ref bool invalidate) { }
        public void OnMouseUp(int x, int y) { }
        public void OnMouseMove(int x, int y) { }
        public void OnRender(Graphics g) { }
        public void OnResize() { }

        #endregion

        #region Events

        public delegate void ClickEventHandler(object sender);

        public event ClickEventHandler OnClick;

        /// <summary>
        /// Declared inside this class, so it is a different type from
        /// SenseRadioControl.StatusEventHandler even though the signature matches. Handlers cannot
        /// be shared as delegate instances between the two.
        /// </summary>
        public delegate void StatusEventHandler(object sender, ItemStatus status);
        public event StatusEventHandler OnStatusChanged;

        public event SenseListControl.RequestActionHandler RequestAction;

        public event SenseListControl.RequestParentHandler RequestParent;

        #endregion
    }
    /// <summary>
    /// The stand-alone radio button. It is grouped by GroupName, like SensePanelRadioItem.
    /// </summary>
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseRadioControl : System.Windows.Forms.Control
    {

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
        public string GroupName { set { } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public ItemStatus Status { set { } }

        /// <summary>
        /// 'new' hides Control.Enabled, so setting it through a base Control reference skips this
        /// setter.
        /// </summary>
        public new bool Enabled { set { } }

        #endregion
        #region Events
        public event StatusEventHandler OnStatusChanged;

        #endregion
        #endregion

        #region Protected
        [Browsable(false)]
        public new virtual Color BackColor { set { } }
        [Browsable(false)]
        public new virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public new virtual Font Font { set { } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { } }
        public new string Text { set { } }

        #region Methods

        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }

        #endregion

        #endregion
    }
    /// <summary>
    /// Time of day as hour and minute with an optional Meridiem. The two-argument constructor takes
    /// no AM/PM, and Is24HrFormat reports which form the value holds.
    /// </summary>
    public class Time
    {
        public Time(int hr, int min) { }
        public Time(int hr, int min, Meridiem amPm) { }
        /// <summary>
        /// Only the hour and minute of the DateTime are taken.
        /// </summary>
        public Time(DateTime time) { }

        #region Properties
        public int Hour { get { return 0; } }

        public int Minute { get { return 0; } }

        public Meridiem AmPm { get { return default(Meridiem); } }

        public string AmPmString { get { return null; } }

        public bool Is24HrFormat { get { return false; } }

        #endregion


        #region Methods
        /// <summary>
        /// Conversions change this instance in place instead of returning a new Time.
        /// </summary>
        public void ConvertTo12HrFormat() { }

        public void ConvertTo24HrFormat() { }

        #endregion
    }
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseNumericFSControl : System.Windows.Forms.Control
    {

        #region Events
        /// <summary>
        /// The new value is passed directly as an int, so handlers need not read back the control's
        /// property.
        /// </summary>
        public delegate void ValueChangedEventHandler(object sender, int value);

        #endregion



        #region Public

        #region Properties

        /// <summary>
        /// Sets this control as enable, UI will be active.
        /// </summary>
        public new bool Enabled { set { } }



        /// <summary>
        /// Value, Minimum and Maximum are set independently. Setting them in the order Minimum,
        /// Maximum, Value keeps each assignment inside the range already in force.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Value { set { } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Minimum { set { } }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [Category("Appearance")]
        public int Maximum { set { } }

        #endregion

        #region Events
        public event ValueChangedEventHandler OnValueChanged;
        #endregion
        #endregion

        #region Protected
        [Browsable(false)]
        public new virtual Color BackColor { set { } }
        [Browsable(false)]
        public new virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public new virtual Font Font { set { } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { } }
        [Browsable(false)]
        public new virtual string Text { set { } }


        #region Methods

        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }

        #endregion
        #endregion
    }
    [Microsoft.CompactFramework.Design.DesktopCompatible(true)]
    [Microsoft.CompactFramework.Design.ApplyDeviceDefaults(null, "Size", false)]
    public class SenseTimeFSControl : System.Windows.Forms.Control
    {

        #region Events
        /// <summary>
        /// The handler receives a Time, which is a reference type, so the handler sees the same
        /// object the control holds.
        /// </summary>
        public delegate void ValueChangedEventHandler(object sender, Time time);
        #endregion


        #region Public

        #region Properties

        /// <summary>
        /// Sets this control as enable, UI will be active.
        /// </summary>
        public new bool Enabled { set { } }

        /// <summary>
        /// The property is typed Time, but its designer default and ambient value are the string
        /// "".
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [RefreshProperties(RefreshProperties.All)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        [Browsable(true)]
        [DefaultValue("")]
        [AmbientValue("")]
        [Category("Appearance")]
        public Time Value { set { } }

        #endregion
        #region Events
        public event ValueChangedEventHandler OnValueChanged;

        #endregion
        #endregion

        #region Protected
        [Browsable(false)]
        public new virtual Color BackColor { set { } }
        [Browsable(false)]
        public new virtual DockStyle Dock { set { } }
        [Browsable(false)]
        public new virtual Font Font { set { } }
        [Browsable(false)]
        public new virtual Color ForeColor { set { } }
        [Browsable(false)]
        public new virtual string Text { set { } }

        #region Methods

        protected override void OnResize(EventArgs e) { }
        protected override void OnPaintBackground(PaintEventArgs e) { }
        protected override void OnPaint(PaintEventArgs e) { }
        protected override void OnMouseDown(MouseEventArgs e) { }
        protected override void OnMouseUp(MouseEventArgs e) { }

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
    /// A slider row for the list. OnValueChanged reports an int value.
    /// </summary>
    public class SensePanelTrackbarItem
    {

        #region Constructors

        public SensePanelTrackbarItem() { }
        public SensePanelTrackbarItem(string text) { }
        #endregion

        #region Events
        public delegate void ClickEventHandler(object sender);

        public event ClickEventHandler OnClick;

        public delegate void ValueEventHandler(object sender, int value);

        public event ValueEventHandler OnValueChanged;

        public event SenseListControl.RequestActionHandler RequestAction;

        public event SenseListControl.RequestParentHandler RequestParent;
        #endregion

        #region Public

        #region Properties

        public int Width { set { } }

        public int Height { set { } }

        public Rectangle ClientRectangle { set { } }

        public bool Visible { set { } }

        public bool Enabled { set { } }

        public int Index { set { } }

        public string Name { set { } }

        public object Tag { set { } }

        public List<SenseListControl.ISenseListItem> Children { set { } }

        public string Text { set { } }

        public int Value { set { } }

        public bool ButtonAnimation { set { } }
        public bool ProcessEntireButton { set { } }
        public bool ShowSeparator { set { } }

        #endregion

        #region Methods

        public void Dispose() { }
        /// <summary>
        /// Moves the slider to the value over time instead of jumping there at once.
        /// </summary>
        public void AnimateValueTo(int value) { }
        public void OnHandleCreated() { }
        public void OnHandleDisposed() { }
        public void OnGotFocus(int x, int y) { }
        public void OnLostFocus(int x, int y) { }
        public void OnMouseDown(int x, int y, ref bool invalidate) { }
        public void OnMouseUp(int x, int y) { }
        public void OnMouseMove(int x, int y) { }
        public void OnRender(Graphics g) { }
        public void OnResize() { }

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
    /// <summary>
    /// A singleton reached through Instance. Culture is write-only, and setting it selects the
    /// language for the localized strings.
    /// </summary>
    public sealed class ResourceManager
    {
        public static ResourceManager Instance { get { return null; } }

        public System.Globalization.CultureInfo Culture { set { } }

        public ResourceManager() { }
    }
}
namespace Microsoft.Drawing
{
    public class PlatformAPIs
    {

        /// <summary>
        /// Direct P/Invoke to GDI AlphaBlend in coredll. A zero result means failure, and because
        /// SetLastError is true the cause can be read with Marshal.GetLastWin32Error right after
        /// the call.
        /// </summary>
        [DllImport("coredll.dll", SetLastError=true)]
        public static extern int AlphaBlend(System.IntPtr hdcDest, int xDest, int yDest, int cxDest, int cyDest, System.IntPtr hdcSrc, int xSrc, int ySrc, int cxSrc, int cySrc, BlendFunction blend);

        /// <summary>
        /// Plain BitBlt. A false result means failure, and rop selects how the source and
        /// destination pixels combine.
        /// </summary>
        [DllImport("coredll.dll", EntryPoint="BitBlt", SetLastError=true)]
        public static extern bool BitBlt(System.IntPtr hdcDest, int xDest, int yDest, int cxDest, int cyDest, System.IntPtr hdcSrc, int xSrc, int ySrc, TernaryRasterOperations rop);

        public PlatformAPIs() { }
        /// <summary>
        /// alpha is a byte, so 0 draws fully transparent and 255 fully opaque.
        /// </summary>
        public static void DrawAlpha(System.Drawing.Graphics gDst, System.Drawing.Bitmap imgSrc, byte alpha, int x, int y) { }
    }
}
namespace Microsoft.Drawing
{
    public abstract class GraphicsExtension
    {
        #region Methods

        public static void DrawAlpha(System.Drawing.Graphics gDst, System.Drawing.Bitmap imgSrc, byte alpha, int x, int y) { }

        public static void DrawImageAlphaChannel(System.Drawing.Graphics gDst, IImage image, int x, int y) { }

        public static void DrawImageAlphaChannel(System.Drawing.Graphics gDst, IImage image, Rectangle rect) { }

        public static void DrawGradientRoundedRectangleAlpha(System.Drawing.Graphics gDst, Rectangle rect, Color shadowLight, Color shadowStart, Color shadowEnd, Size corners, byte alpha) { }

        public static void DrawImageTransparent(System.Drawing.Graphics gDst, System.Drawing.Image image, Rectangle rect) { }

        /// <summary>
        /// Pixels of transparentColor are skipped. The shorter overload takes no color argument.
        /// </summary>
        public static void DrawImageTransparent(System.Drawing.Graphics gDst, System.Drawing.Image image, Rectangle rect, Color transparentColor) { }

        public static void FillGradientRectangle(System.Drawing.Graphics gDst, Rectangle rect, Color colorStart, Color colorFinish, FillDirection direction) { }

        public static void DrawGradientRoundedRectangle(System.Drawing.Graphics gDst, Rectangle rect, Color shadowLight,
            Color shadowStart, Color shadowEnd, Size corners) { }

        public static void DrawRoundedRectangle(System.Drawing.Graphics gDst, Color pen, Color bgColor, Rectangle rect, Size corners) { }

        /// <summary>
        /// The name is spelled "Rectandle"; callers must use that exact spelling.
        /// </summary>
        public static void DrawRectandleAlpha(System.Drawing.Graphics gDst, Color pen, Color bgColor, Rectangle rect, byte alpha) { }

        public static void DrawRoundedRectangleAlpha(System.Drawing.Graphics gDst, Color pen, Color bgColor, Rectangle rect, Size corners, byte alpha) { }

        public static void DrawRoundedRect(System.Drawing.Graphics g, System.Drawing.Pen p, Color bgColor, Rectangle r, Size s) { }


        #endregion

        #region Constructors
        public GraphicsExtension() { }
        #endregion
    }
}
