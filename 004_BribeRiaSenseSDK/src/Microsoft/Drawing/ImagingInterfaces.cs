using System;
using System.Runtime.InteropServices;
using System.Drawing;

namespace Microsoft.Drawing
{
    /// <summary>
    /// For ComImport interfaces, member order must match the native vtable. Reordering or inserting
    /// members calls the wrong native slots.
    /// </summary>
    // No COM here, so not a ComImport.
    public interface IBitmapImage
    {
        UInt32 GetSize(ref Size size);
        UInt32 GetPixelFormatID(ref PixelFormatID format);
        UInt32 LockBits(ref Rectangle rect, UInt32 flags, PixelFormatID format, ref BitmapData bitmapData);
        UInt32 UnlockBits(ref BitmapData bitmapData);
        UInt32 GetPalette();
        UInt32 SetPalette();
    }

    /// <summary>
    /// Member order here is bound to the native vtable in the same way.
    /// </summary>
    // No COM here: implemented by the library itself (ImagingFactory), so not a ComImport.
    public interface IImage
    {
        UInt32 GetPhysicalDimension(out Size size);
        UInt32 GetImageInfo(ref ImageInfo imageInfo);
        UInt32 SetImageFlags(UInt32 flags);
        UInt32 Draw(IntPtr hdc, ref Rectangle bounds, IntPtr imgAttributes);
        UInt32 PushIntoSink();
        UInt32 GetThumbnail(UInt32 width, UInt32 height, ref IImage thumbnail);
    }
}
