using System;
using System.Runtime.InteropServices;
using System.Drawing;

namespace Microsoft.Drawing
{
    /// <summary>
    /// The imaging engine's bitmap interface. There is no COM here, so it is a plain interface, not
    /// a ComImport bound to a native vtable.
    /// </summary>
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
    /// The imaging engine's picture interface, a plain interface as well; the imaging stand-in
    /// (ImagingFactory) hands out its one implementation.
    /// </summary>
    public interface IImage
    {
        UInt32 GetPhysicalDimension(ref Size size);
        UInt32 GetImageInfo(ref ImageInfo imageInfo);
        UInt32 SetImageFlags(UInt32 flags);
        UInt32 Draw(IntPtr hdc, ref Rectangle bounds, IntPtr imgAttributes);
        UInt32 PushIntoSink();
        UInt32 GetThumbnail(UInt32 width, UInt32 height, ref IImage thumbnail);
    }
}
