// Stand-in for the device's imaging engine (the Windows Mobile COM imaging factory, which cannot
// be had here: there is no COM): the types its interfaces and the library's calls name, and a
// factory that decodes pictures with System.Drawing into IImages that draw themselves with GDI+.
// Compiled into the Sense SDK library from here.
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;

namespace Microsoft.Drawing
{
    /// <summary>
    /// Imaging pixel formats; the values are those of GDI+'s PixelFormat.
    /// </summary>
    public enum PixelFormatID
    {
        PixelFormat24bppRGB = 0x00021808,
        PixelFormat32bppRGB = 0x00022009,
        PixelFormat32bppARGB = 0x0026200A
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct BitmapData
    {
        public uint Width;
        public uint Height;
        public int Stride;
        public PixelFormatID PixelFormat;
        public IntPtr Scan0;
        public IntPtr Reserved;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct ImageInfo
    {
        public Guid RawDataFormat;
        public PixelFormatID PixelFormat;
        public uint Width;
        public uint Height;
        public uint TileWidth;
        public uint TileHeight;
        public double Xdpi;
        public double Ydpi;
        public uint Flags;
    }

    /// <summary>
    /// What the factory does with the caller's buffer once the image is made.
    /// </summary>
    public enum BufferDisposalFlag
    {
        BufferDisposalFlagNone
    }

    public enum FillDirection
    {
        LeftToRight,
        TopToBottom
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct BlendFunction
    {
        public byte BlendOp;
        public byte BlendFlags;
        public byte SourceConstantAlpha;
        public byte AlphaFormat;
    }

    public enum TernaryRasterOperations : uint
    {
        SRCCOPY = 0x00CC0020
    }

    /// <summary>
    /// Makes IImages from encoded pictures (PNG, JPEG, GIF, BMP), decoded and drawn with
    /// System.Drawing.
    /// </summary>
    public sealed class ImagingFactory
    {
        static readonly ImagingFactory imaging = new ImagingFactory();

        public static ImagingFactory GetImaging()
        {
            return imaging;
        }

        /// <summary>
        /// Decodes the first size bytes of buffer; the buffer is copied, so the caller keeps it.
        /// Returns 0 (S_OK), or throws when the data is no picture.
        /// </summary>
        public uint CreateImageFromBuffer(byte[] buffer, uint size, BufferDisposalFlag disposalFlag, out IImage image)
        {
            using (MemoryStream stream = new MemoryStream(buffer, 0, (int)size))
                image = CreateImageFromStream(stream);
            return 0;
        }

        internal static IImage CreateImageFromStream(Stream stream)
        {
            using (Bitmap decoded = new Bitmap(stream))
                return new BitmapImage(new Bitmap(decoded));
        }
    }

    /// <summary>
    /// An IImage over a decoded bitmap: it answers what the callers read (its size in pixels) and
    /// draws itself; the members nothing calls report that they are not implemented.
    /// </summary>
    internal sealed class BitmapImage : IImage, IDisposable
    {
        const uint NotImplemented = 0x80004001;
        readonly Bitmap bitmap;

        internal BitmapImage(Bitmap bitmap)
        {
            this.bitmap = bitmap;
        }

        public uint GetPhysicalDimension(ref Size size)
        {
            size = bitmap.Size;
            return 0;
        }

        public uint GetImageInfo(ref ImageInfo imageInfo)
        {
            imageInfo.Width = (uint)bitmap.Width;
            imageInfo.Height = (uint)bitmap.Height;
            return 0;
        }

        public uint SetImageFlags(uint flags)
        {
            return NotImplemented;
        }

        /// <summary>
        /// Draws the picture, with its alpha channel, scaled into bounds on the device context.
        /// </summary>
        public uint Draw(IntPtr hdc, ref Rectangle bounds, IntPtr imgAttributes)
        {
            using (Graphics g = Graphics.FromHdc(hdc))
                g.DrawImage(bitmap, bounds);
            return 0;
        }

        public uint PushIntoSink()
        {
            return NotImplemented;
        }

        public uint GetThumbnail(uint width, uint height, ref IImage thumbnail)
        {
            return NotImplemented;
        }

        public void Dispose()
        {
            bitmap.Dispose();
        }
    }
}
