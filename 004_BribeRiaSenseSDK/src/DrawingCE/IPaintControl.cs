/*
 * Lets callers trigger a control's paint and background-paint steps with given event arguments.
 */
using Microsoft.Drawing;

namespace BribeRia.SenseSDK.DrawingCE
{
    public interface IPaintControl
    {
        void InvokePaint(System.Windows.Forms.PaintEventArgs e);
        void InvokePaintBackground(System.Windows.Forms.PaintEventArgs e);
    }
}
