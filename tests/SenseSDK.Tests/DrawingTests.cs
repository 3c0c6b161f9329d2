using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using BribeRia.SenseSDK;
using BribeRia.SenseSDK.DrawingCE;
using Microsoft.Drawing;
using Xunit;

namespace SenseSDK.Tests
{
    public class DrawingTests
    {
        static Bitmap White(int width = 20, int height = 20)
        {
            var bitmap = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bitmap))
                g.Clear(Color.White);
            return bitmap;
        }

        static byte[] Png(Color color)
        {
            using (var picture = new Bitmap(3, 2, PixelFormat.Format32bppArgb))
            using (var stream = new MemoryStream())
            {
                using (Graphics g = Graphics.FromImage(picture))
                    g.Clear(color);
                picture.Save(stream, ImageFormat.Png);
                return stream.ToArray();
            }
        }

        [Fact]
        public void TransparentAndAlphaDrawing_SkipTheKeyColourAndBlend()
        {
            Bitmap target = White();
            using (Bitmap icon = new Bitmap(2, 1))
            using (Graphics g = Graphics.FromImage(target))
            {
                icon.SetPixel(0, 0, Color.Blue);
                icon.SetPixel(1, 0, Color.Red);
                g.DrawImageTransparent(icon, new Rectangle(0, 0, 2, 1));
                g.DrawAlpha(icon, 128, 0, 5);
            }
            Assert.Equal(Color.White.ToArgb(), target.GetPixel(0, 0).ToArgb());
            Assert.Equal(Color.Red.ToArgb(), target.GetPixel(1, 0).ToArgb());
            Assert.True(Ui.Near(Color.FromArgb(255, 127, 127), target.GetPixel(1, 5)));
        }

        [Fact]
        public void GradientsAndRoundedRectangles_FillTheirShapes()
        {
            Bitmap target = White(100, 40);
            using (Graphics g = Graphics.FromImage(target))
            {
                g.FillGradientRectangle(new Rectangle(0, 0, 100, 10), Color.Black, Color.White, FillDirection.LeftToRight);
                g.DrawRoundedRectangle(Color.Black, Color.Blue, new Rectangle(0, 15, 40, 20), new Size(16, 16));
                g.DrawGradientRoundedRectangle(new Rectangle(50, 15, 40, 20), Color.Black, Color.Red, Color.Red, new Size(16, 16));
            }
            Assert.True(target.GetPixel(2, 5).GetBrightness() < 0.2f);
            Assert.True(target.GetPixel(97, 5).GetBrightness() > 0.8f);
            Assert.Equal(Color.White.ToArgb(), target.GetPixel(1, 16).ToArgb());
            Assert.Equal(Color.Blue.ToArgb(), target.GetPixel(20, 25).ToArgb());
            Assert.True(Ui.Near(Color.Red, target.GetPixel(70, 25)));
        }

        [Fact]
        public void IImage_FromABufferReportsItsSizeAndDrawsWithItsAlpha()
        {
            IImage image;
            ImagingFactory.GetImaging().CreateImageFromBuffer(Png(Color.FromArgb(128, Color.Red)), (uint)Png(Color.FromArgb(128, Color.Red)).Length, BufferDisposalFlag.BufferDisposalFlagNone, out image);
            Size size = Size.Empty;
            image.GetPhysicalDimension(ref size);
            Assert.Equal(new Size(3, 2), size);
            Assert.Equal(new Size(3, 2), SenseAPIs.SenseImage.GetIImageSize(image));
            Bitmap target = White();
            using (Graphics g = Graphics.FromImage(target))
                g.DrawImageAlphaChannel(image, new Rectangle(0, 0, 10, 10));
            Assert.True(Ui.Near(Color.FromArgb(255, 127, 127), target.GetPixel(5, 5)));
            SenseAPIs.SenseImage.ReleaseIImage(image);
        }

        [Fact]
        public void IImage_FromTheLibraryResources()
        {
            IImage logo = SenseAPIs.SenseImage.GetIImageFromResource("about");
            Assert.Equal(new Size(400, 160), SenseAPIs.SenseImage.GetIImageSize(logo));
        }

        [Fact]
        public void Header_ShowsItsText()
        {
            var header = new SenseHeaderControl { Size = new Size(240, 25) };
            var blank = new Bitmap(240, 25);
            header.DrawToBitmap(blank, header.ClientRectangle);
            header.Text = "UC_NET";
            var titled = new Bitmap(240, 25);
            header.DrawToBitmap(titled, header.ClientRectangle);
            Assert.True(blank.GetPixel(1, 1).GetBrightness() < 0.5f);
            int white = 0;
            for (int x = 0; x < 80; x++)
                for (int y = 0; y < 25; y++)
                    if (titled.GetPixel(x, y).GetBrightness() > 0.9f && blank.GetPixel(x, y).GetBrightness() < 0.5f)
                        white++;
            Assert.True(white > 10);
        }
    }
}
