/*
 * Static helpers for the device UI: scaling a picture into a fixed box, decoding an image file
 * through the imaging factory, showing message boxes captioned with the application name, and
 * building preset header, list and read-only textbox controls. The header is 25 pixels high and
 * the list control starts at y=25, so the two stack without overlap.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.Drawing;
using BribeRia.SenseSDK;

namespace UC_NET
{
    class GUI_Util
    {
        /// <summary>
        /// When the image already fits inside maxSize, the input object itself is returned, not a
        /// copy. Only the larger case allocates a new bitmap.
        /// </summary>
        public static Image ResizePicture(Image image, Size maxSize)
        {
            if (image.Width > maxSize.Width || image.Height > maxSize.Height)
            {
                // The result is always exactly maxSize. The scaled picture is drawn at the
                // top-left corner, and any uncovered area stays white from the Clear below.
                Image newImage = new Bitmap(maxSize.Width, maxSize.Height);
                using (Graphics g = Graphics.FromImage(newImage))
                {
                    g.Clear(Color.White);
                    // The smaller of the two per-axis factors is used for both axes, so the aspect
                    // ratio is kept. Example: a 480x320 image into 240x240 gives kx=0.5 and
                    // ky=0.75. The else branch then sets the height to ceil(320*0.5)=160, and the
                    // width stays 240. Equal factors leave both sides at maxSize.
                    float kx = (float)maxSize.Width / image.Width;
                    float ky = (float)maxSize.Height / image.Height;
                    int iNewImageWidth = maxSize.Width;
                    int iNewImageHeigth = maxSize.Height;
                    if (kx > ky)
                    {
                        iNewImageWidth = (int)Math.Ceiling(image.Width * ky);
                    }
                    else
                        if (ky > kx)
                        {
                            iNewImageHeigth = (int)Math.Ceiling(image.Height * kx);
                        }

                    g.DrawImage(image, new Rectangle(0, 0, iNewImageWidth, iNewImageHeigth), new Rectangle(0, 0, image.Width, image.Height), GraphicsUnit.Pixel);
                }
                return newImage;
            }
            else
                return image;
        }

        /// <summary>
        /// Reads the whole file into memory and hands the buffer to the imaging factory. An empty
        /// file leaves the result null, and any exception while opening, reading or decoding also
        /// returns null, so callers must check for null.
        /// </summary>
        public static IImage GetIImageFromFile(string fileName)
        {
            IImage decodedImage = null;

            try
            {
                using (FileStream fs = File.OpenRead(fileName))
                {
                    if (fs.Length > 0)
                    {
                        Byte[] fileBuffer = new Byte[fs.Length];
                        fs.Read(fileBuffer, 0, fileBuffer.Length);
                        Microsoft.Drawing.ImagingFactory.GetImaging().CreateImageFromBuffer(fileBuffer, (uint)fileBuffer.Length, Microsoft.Drawing.BufferDisposalFlag.BufferDisposalFlagNone, out decodedImage);
                    }
                }
            }
            catch (Exception)
            {
                return null;
            }

            return decodedImage;
        }

        public static void MessageBox(String message)
        {
            System.Windows.Forms.MessageBox.Show(message, Properties.Resources.String_APP_NAME);
        }

        public static DialogResult MessageBoxYesNo(String message)
        {
            // Button1, which is Yes in this button set, is the default.
            return System.Windows.Forms.MessageBox.Show(message, Properties.Resources.String_APP_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button1);
        }

        public static SensePanelTextboxItem CreateMultiLineTextboxRO(string label, int height)
        {
            // On VGA screens the requested height is doubled, e.g. 60 becomes 120.
            if (Util.IsVGA())
            {
                height *= 2;
            }

            return new SensePanelTextboxItem() { ReadOnly = true, LabelWidth = 25, Height = height, LabelText = label, Multiline = true, ShowSeparator = false, WordWrap = true };
        }

        public static SenseHeaderControl CreateHeader()
        {
            return new SenseHeaderControl()
            {
                Dock = DockStyle.Top,
                Location = new Point(0, 0),
                Name = "senseHeaderCtrl",
                Size = new Size(240, 25),
                TabIndex = 0,
                Text = Properties.Resources.String_APP_NAME
            };

        }

        public static SenseListControl CreateListControl()
        {

            // Fills the space below the header. At the base 240-pixel width, the header's 25 plus
            // this control's 243 gives 268 pixels; Dock.Fill then sizes it to the real form.
            return new SenseListControl()
            {
                Dock = DockStyle.Fill,
                FocusedItem = null,
                IsSecondaryScrollType = false,
                Location = new Point(0, 25),
                MinimumMovement = 15,
                Name = "senseListCtrl",
                ShowScrollIndicator = true,
                Size = new Size(240, 243),
                Springback = 0.9F,
                TabIndex = 1,
                ThreadSleep = 100,
                TopIndex = 0,
                Velocity = 0.9F
            };

        }


    }
}
