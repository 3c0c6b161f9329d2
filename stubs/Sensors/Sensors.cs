// Stand-in for the HTC G-sensor library (the accelerometer is a device): the vector comes from
// the environment variable GSENSOR_VECTOR ("x y z" in m/s²); without it the device lies flat.
using System;
using System.Globalization;

namespace Sensors
{
    public struct GVector
    {
        public double X, Y, Z;
    }

    public interface IGSensor
    {
        GVector GetGVector();
    }

    public static class GSensorFactory
    {
        public static IGSensor CreateGSensor()
        {
            return new EnvironmentGSensor();
        }
    }

    class EnvironmentGSensor : IGSensor
    {
        public GVector GetGVector()
        {
            GVector flat = new GVector { X = 0, Y = 0, Z = -9.8 };
            string text = Environment.GetEnvironmentVariable("GSENSOR_VECTOR");
            if (string.IsNullOrWhiteSpace(text))
                return flat;
            string[] parts = text.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries);
            double x, y, z;
            if (parts.Length != 3
                || !double.TryParse(parts[0], NumberStyles.Float, CultureInfo.InvariantCulture, out x)
                || !double.TryParse(parts[1], NumberStyles.Float, CultureInfo.InvariantCulture, out y)
                || !double.TryParse(parts[2], NumberStyles.Float, CultureInfo.InvariantCulture, out z))
                return flat;
            return new GVector { X = x, Y = y, Z = z };
        }
    }
}
