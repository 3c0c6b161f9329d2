// Stand-in for the .NET Compact Framework designer attributes: they only mark controls for
// the Visual Studio device designer and do nothing at run time.
using System;

namespace Microsoft.CompactFramework.Design
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class DesktopCompatibleAttribute : Attribute
    {
        public DesktopCompatibleAttribute(bool desktopCompatible)
        {
        }
    }

    [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
    public sealed class ApplyDeviceDefaultsAttribute : Attribute
    {
        public ApplyDeviceDefaultsAttribute(object defaults, string propertyName, bool apply)
        {
        }
    }
}
