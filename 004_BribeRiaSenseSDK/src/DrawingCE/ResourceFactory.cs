/*
 * An abstract base type with only a public parameterless constructor.
 */
using Microsoft.Drawing;

namespace BribeRia.SenseSDK.DrawingCE
{
    public abstract class ResourceFactory
    {
        public ResourceFactory() { }
    }
}
