using System;
using System.Drawing;
using System.Windows.Forms;

namespace BribeRia.SenseSDK
{
    /// <summary>
    /// The state of a check, on/off or radio item. isON and isOFF are the same states under the
    /// names some callers use.
    /// </summary>
    public enum ItemStatus
    {
        Off,
        On,
        isOFF = Off,
        isON = On
    }

    /// <summary>
    /// The half of the day a 12-hour Time is in.
    /// </summary>
    public enum Meridiem
    {
        AM,
        PM
    }

    /// <summary>
    /// What an item asks its list to do for it.
    /// </summary>
    public enum RequestActionType
    {
        /// <summary>The item's look changed: repaint it.</summary>
        Invalidate,
        /// <summary>Focus the item and show its Children.</summary>
        ShowChildren
    }

    public class RequestActionEventArgs : EventArgs
    {
        public RequestActionEventArgs(RequestActionType action)
        {
            Action = action;
        }

        public RequestActionType Action { get; }
    }
}

namespace BribeRia.SenseSDK.DrawingCE
{
    public enum TextAlignment
    {
        Left,
        Center,
        Right
    }

    public enum TextLineHeight
    {
        Single,
        Double
    }

    /// <summary>
    /// The screen the controls are laid out for: QVGA (96 dpi) sizes are doubled on VGA (192 dpi)
    /// screens.
    /// </summary>
    public static class Resolution
    {
        static readonly bool screenIsVGA = ReadScreenIsVGA();

        public static bool ScreenIsVGA { get { return screenIsVGA; } }

        /// <summary>
        /// The left and right margin of text on a full-width surface, in pixels.
        /// </summary>
        public static int LRMargin { get { return Scale(6); } }

        internal static int Scale(int qvgaPixels)
        {
            return screenIsVGA ? qvgaPixels * 2 : qvgaPixels;
        }

        static bool ReadScreenIsVGA()
        {
            using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
                return g.DpiX >= 192f;
        }
    }
}
