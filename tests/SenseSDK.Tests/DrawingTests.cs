/*
 * Checks the drawing extensions and the static draw helpers by rendering onto bitmaps and reading
 * pixels back. Colour blends are checked with worked alpha values. Text and image helpers are
 * checked by Changed, which counts the pixels that differ from a plain ground inside a rectangle
 * and outside it, with a one-pixel ring left uncounted. Helpers that take no rectangle are clipped
 * to it first. The IImage tests build an image from PNG bytes that Png encodes in memory, and
 * release it after drawing.
 */
using System;
using System.Collections.Generic;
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
        /// <summary>
        /// White ground is what the blend checks expect. Half-alpha red over white gives about
        /// (255, 127, 127).
        /// </summary>
        static Bitmap White(int width = 20, int height = 20)
        {
            var bitmap = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(bitmap))
                g.Clear(Color.White);
            return bitmap;
        }

        /// <summary>
        /// A 3 by 2 bitmap in one ARGB colour, encoded as PNG bytes so that its alpha survives into
        /// the buffer-built image.
        /// </summary>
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
                // The blue left pixel must be skipped, so (0, 0) stays white while the red pixel
                // is copied.
                g.DrawImageTransparent(icon, new Rectangle(0, 0, 2, 1));
                // At alpha 128, red over white keeps red 255 and brings green and blue to about
                // 255 × (255 − 128) / 255 = 127, checked at (1, 5).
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
            // The black-to-white gradient is dark near its left end at x 2 and light near its
            // right end at x 97.
            Assert.True(target.GetPixel(2, 5).GetBrightness() < 0.2f);
            Assert.True(target.GetPixel(97, 5).GetBrightness() > 0.8f);
            // (1, 16) lies in the rounded corner cut from the rectangle at (0, 15), so it stays
            // white. The centre at (20, 25) takes the blue fill.
            Assert.Equal(Color.White.ToArgb(), target.GetPixel(1, 16).ToArgb());
            Assert.Equal(Color.Blue.ToArgb(), target.GetPixel(20, 25).ToArgb());
            Assert.True(Ui.Near(Color.Red, target.GetPixel(70, 25)));
        }

        [Fact]
        public void IImage_FromABufferReportsItsSizeAndDrawsWithItsAlpha()
        {
            IImage image;
            // The flag None leaves the byte array owned by the caller.
            ImagingFactory.GetImaging().CreateImageFromBuffer(Png(Color.FromArgb(128, Color.Red)), (uint)Png(Color.FromArgb(128, Color.Red)).Length, BufferDisposalFlag.BufferDisposalFlagNone, out image);
            Size size = Size.Empty;
            image.GetPhysicalDimension(ref size);
            // The physical size read from the image and the size reported by GetIImageSize both
            // match the 3 by 2 PNG.
            Assert.Equal(new Size(3, 2), size);
            Assert.Equal(new Size(3, 2), SenseAPIs.SenseImage.GetIImageSize(image));
            Bitmap target = White();
            using (Graphics g = Graphics.FromImage(target))
                g.DrawImageAlphaChannel(image, new Rectangle(0, 0, 10, 10));
            // Stretched to 10 by 10 over white, the half-alpha red blends to about (255, 127, 127)
            // in the middle.
            Assert.True(Ui.Near(Color.FromArgb(255, 127, 127), target.GetPixel(5, 5)));
            // The image is released only after its last use in drawing.
            SenseAPIs.SenseImage.ReleaseIImage(image);
        }

        [Fact]
        public void IImage_FromTheLibraryResources()
        {
            // The library's "about" resource loads at 400 by 160.
            IImage logo = SenseAPIs.SenseImage.GetIImageFromResource("about");
            Assert.Equal(new Size(400, 160), SenseAPIs.SenseImage.GetIImageSize(logo));
        }

        [Fact]
        public void Header_ShowsItsText()
        {
            var header = new SenseHeaderControl { Size = new Size(240, 25) };
            // The header is first drawn without text, so it gives a dark baseline, with (1, 1)
            // below half brightness.
            var blank = new Bitmap(240, 25);
            header.DrawToBitmap(blank, header.ClientRectangle);
            header.Text = "UC_NET";
            var titled = new Bitmap(240, 25);
            header.DrawToBitmap(titled, header.ClientRectangle);
            Assert.True(blank.GetPixel(1, 1).GetBrightness() < 0.5f);
            // Counts pixels in the left 80 columns that were dark without text and are near white
            // with it. More than 10 shows that the text was drawn there.
            int white = 0;
            for (int x = 0; x < 80; x++)
                for (int y = 0; y < 25; y++)
                    if (titled.GetPixel(x, y).GetBrightness() > 0.9f && blank.GetPixel(x, y).GetBrightness() < 0.5f)
                        white++;
            Assert.True(white > 10);
        }

        /// <summary>
        /// A ground colour that none of the helpers should draw, so every pixel unlike it was
        /// changed by the draw.
        /// </summary>
        static readonly Color Ground = Color.FromArgb(60, 120, 200);
        /// <summary>
        /// Leaves room on every side of the 240 by 80 canvas, so drawing that spills out can be
        /// counted.
        /// </summary>
        static readonly Rectangle Given = new Rectangle(20, 10, 160, 40);

        /// <summary>
        /// Draws on a plain ground and counts the pixels it changed inside the rectangle and
        /// outside it (one pixel of border allowed).
        /// </summary>
        static (int inside, int outside) Changed(Rectangle rect, Action<Graphics> draw)
        {
            var bitmap = new Bitmap(240, 80);
            using (Graphics g = Graphics.FromImage(bitmap))
            {
                g.Clear(Ground);
                draw(g);
            }
            int inside = 0, outside = 0;
            // Pixels in the one-pixel ring around rect count neither way, which allows for edges
            // smoothed just outside the rectangle.
            Rectangle border = Rectangle.Inflate(rect, 1, 1);
            for (int x = 0; x < bitmap.Width; x++)
                for (int y = 0; y < bitmap.Height; y++)
                    if (bitmap.GetPixel(x, y).ToArgb() != Ground.ToArgb())
                    {
                        if (rect.Contains(x, y))
                            inside++;
                        else if (!border.Contains(x, y))
                            outside++;
                    }
            return (inside, outside);
        }

        static void AssertDrawsIn(Rectangle rect, string name, Action<Graphics> draw)
        {
            (int inside, int outside) = Changed(rect, draw);
            // The message names the helper and both counts, so a failure inside the loops shows
            // which helper drew where.
            Assert.True(inside > 0 && outside == 0, name + ": " + inside + " inside, " + outside + " outside");
        }

        [Fact]
        public void TextHelpers_DrawTheirTextInTheRectangleGiven()
        {
            var helpers = new Dictionary<string, Action<Graphics>>
            {
                { "DayText", g => SenseAPIs.SenseFont.Calendar.Draw.DayText(g, "12", Given, true, true) },
                { "ComboDropdownText", g => SenseAPIs.SenseFont.Control.Draw.ComboDropdownText(g, "Entry", Given, false) },
                { "DefaultText", g => SenseAPIs.SenseFont.Control.Draw.DefaultText(g, "Text", Given, false) },
                { "Designer.OnOffText", g => SenseAPIs.SenseFont.Control.Draw.Designer.OnOffText(g, Given, true) },
                { "MessageBox.ButtonText", g => SenseAPIs.SenseFont.MessageBox.Draw.ButtonText(g, "OK", Given, true, false) },
                { "CaptionText", g => SenseAPIs.SenseFont.MessageBox.Draw.CaptionText(g, "Caption", Given) },
                { "Panel.NumericText", g => SenseAPIs.SenseFont.Panel.Draw.NumericText(g, "42", Given, false) },
                { "ScrollText", g => SenseAPIs.SenseFont.Panel.Draw.ScrollText(g, "A", Given, true) },
            };
            foreach (KeyValuePair<string, Action<Graphics>> helper in helpers)
                AssertDrawsIn(Given, helper.Key, helper.Value);

            // With both texts given, the secondary line lies below the primary and the text area
            // has a width.
            var layout = new SenseAPIs.SenseFont.PanelTextLayout("Primary", "Secondary");
            Assert.Equal((true, true), (layout.HasPrimaryText, layout.HasSecondaryText));
            Assert.True(layout.SecondaryTextTop > layout.PrimaryTextTop && layout.PanelTextWidth > 0);
            // The area spans from the top of the primary line to the bottom of the secondary line
            // across the layout's width. Both panel text and menu text must stay inside it.
            var laidOut = new Rectangle(layout.PanelTextLeft, layout.PrimaryTextTop, layout.PanelTextWidth, layout.SecondaryTextTop + layout.SecondaryTextHeight - layout.PrimaryTextTop);
            AssertDrawsIn(laidOut, "PanelText", g => SenseAPIs.SenseFont.Panel.Draw.PanelText(g, layout));
            AssertDrawsIn(laidOut, "MenuText", g => SenseAPIs.SenseFont.Panel.Draw.MenuText(g, layout));
            Assert.False(new SenseAPIs.SenseFont.PanelTextLayout(null, "Secondary").HasPrimaryText);
            // The time designator is drawn at top 30 across a width of 200 less the margin on each
            // side, one secondary-font line high.
            var designator = new Rectangle(Resolution.LRMargin, 30, 200 - 2 * Resolution.LRMargin, SenseAPIs.SenseFont.Panel.SecondaryFont.Height);
            AssertDrawsIn(designator, "TimeDesignator", g => SenseAPIs.SenseFont.Panel.Draw.TimeDesignator(g, "PM", 30, 200));

            // Too long for one line of the rectangle, the text goes on in the lower half.
            var tall = new Rectangle(20, 10, 60, 60);
            // The tall rectangle runs from y 10 to 69, and Changed over y 40 to 69 checks that its
            // lower half gets pixels too.
            AssertDrawsIn(tall, "MultilinedText", g => SenseAPIs.SenseFont.Control.Draw.MultilinedText(g, "one two three four five six", tall, true));
            Assert.True(Changed(new Rectangle(20, 40, 60, 30), g => SenseAPIs.SenseFont.Control.Draw.MultilinedText(g, "one two three four five six", tall, true)).inside > 0);
        }

        [Fact]
        public void ImageHelpers_DrawInTheRectangleGiven_TheDesignerOnesAsTheirTwins()
        {
            var helpers = new Dictionary<string, Action<Graphics>>
            {
                { "TrackbarImageBase", g => SenseAPIs.SenseImage.Control.Draw.TrackbarImageBase(g, Given, true) },
                { "Designer.ButtonImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.ButtonImage(g, Given) },
                { "Designer.ComboImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.ComboImage(g, Given) },
                { "Designer.HeaderImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.HeaderImage(g, Given) },
                { "Designer.NumericImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.NumericImage(g, Given, true) },
                { "Designer.OnOffImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.OnOffImage(g, Given, true, false) },
                { "Designer.TextboxImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.TextboxImage(g, Given) },
                { "Designer.TrackbarImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.TrackbarImage(g, Given, false, 50) },
                { "FSControl.TimeImage", g => SenseAPIs.SenseImage.FSControl.Draw.TimeImage(g, Given, true, false, false, true, true, false, Meridiem.AM) },
                { "FSControl.Designer.NumericImage", g => SenseAPIs.SenseImage.FSControl.Draw.Designer.NumericImage(g, Given, false) },
                { "FSControl.Designer.TimeImage", g => SenseAPIs.SenseImage.FSControl.Draw.Designer.TimeImage(g, Given, true, false, Meridiem.PM) },
                { "NumericImageState", g => SenseAPIs.SenseImage.Panel.Draw.NumericImageState(g, Given, true, true) },
                { "Panel.ScrollImage", g => SenseAPIs.SenseImage.Panel.Draw.ScrollImage(g, Given) },
                { "TimePanelNumbers", g => SenseAPIs.SenseImage.Panel.Draw.TimePanelNumbers(g, Given, new Time(7, 30, Meridiem.AM)) },
            };
            // The members without a rectangle draw on what the Graphics shows.
            var clipped = new Dictionary<string, Action<Graphics>>
            {
                { "ScrollImage", g => SenseAPIs.SenseImage.Control.Draw.ScrollImage(g) },
                { "ScrollImageShadow", g => SenseAPIs.SenseImage.Control.Draw.ScrollImageShadow(g) },
                { "Designer.CheckboxImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.CheckboxImage(g, false, true) },
                { "Designer.RadioImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.RadioImage(g, false, true) },
                { "Designer.ScrollImage", g => SenseAPIs.SenseImage.Control.Draw.Designer.ScrollImage(g) },
                { "Designer.ScrollImageShadow", g => SenseAPIs.SenseImage.Control.Draw.Designer.ScrollImageShadow(g) },
            };
            // Each helper here gets Given itself and must mark pixels in it and none beyond its
            // one-pixel ring.
            foreach (KeyValuePair<string, Action<Graphics>> helper in helpers)
                AssertDrawsIn(Given, helper.Key, helper.Value);
            // Clipping to Given means only what lands there shows. These helpers pass if they draw
            // something visible and nothing outside.
            foreach (KeyValuePair<string, Action<Graphics>> helper in clipped)
                AssertDrawsIn(Given, helper.Key, g => { g.SetClip(Given); helper.Value(g); });
            // The separator is one pixel tall at y 30 across 200 pixels, so the ring allows only
            // rows 29 to 31.
            AssertDrawsIn(new Rectangle(0, 30, 200, 1), "SeparatorImage", g => SenseAPIs.SenseImage.Panel.Draw.SeparatorImage(g, 30, 200));

            // Each designer variant draws as its twin in the normal state.
            Assert.Equal(Changed(Given, g => SenseAPIs.SenseImage.Control.Draw.NumericImage(g, Given, true, false, true)), Changed(Given, g => SenseAPIs.SenseImage.Control.Draw.Designer.NumericImage(g, Given, true)));
            // The pair must change the same number of pixels inside and outside Given, whether
            // drawn from a width and height or from the matching rectangle at the origin.
            Assert.Equal(Changed(Given, g => SenseAPIs.SenseImage.Control.Draw.HeaderImage(g, 100, 30)), Changed(Given, g => SenseAPIs.SenseImage.Control.Draw.Designer.HeaderImage(g, new Rectangle(0, 0, 100, 30))));
        }
    }
}
