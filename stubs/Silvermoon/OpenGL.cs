// Stand-in for Silvermoon's OpenGL layer: textures are GDI+ bitmaps, transformations act on
// the GDI+ graphics a control is drawn with.
using System.Drawing;
using System.IO;

namespace Silvermoon.OpenGL
{
    public class Renderer
    {
        public Color BackgroundColor { get; set; }
        public bool Perspective { get; set; }
    }

    public class Texture
    {
        internal Bitmap Bitmap;

        public void LoadFromStream(Stream stream)
        {
            MemoryStream copy = new MemoryStream();
            stream.CopyTo(copy);
            copy.Position = 0;
            Bitmap old = Bitmap;
            Bitmap = new Bitmap(copy);
            if (old != null)
                old.Dispose();
        }
    }

    public enum Alignment
    {
        docenter
    }

    public enum LineMode
    {
        SolidLine
    }

    public enum RotateAxis
    {
        Z
    }

    public abstract class Transformation
    {
        internal abstract void Apply(Graphics g, Point location);
    }

    // A translation by nothing: the code only places it before the rotation.
    public class TranslateTransform : Transformation
    {
        internal override void Apply(Graphics g, Point location)
        {
        }
    }

    public class RotateTransform : Transformation
    {
        public Point RotationPoint { get; set; }
        public RotateAxis Axis { get; set; }
        public float Angle { get; set; }

        // Turns clockwise on the screen by Angle degrees about RotationPoint, which is relative
        // to the control's location.
        internal override void Apply(Graphics g, Point location)
        {
            float x = location.X + RotationPoint.X, y = location.Y + RotationPoint.Y;
            g.TranslateTransform(x, y);
            g.RotateTransform(Angle);
            g.TranslateTransform(-x, -y);
        }
    }
}
