/*
 * Exposes the list's embedded PNG pictures as bitmaps. Each property passes its own name to Load,
 * which builds the manifest resource name from it and decodes that stream into a Bitmap.
 */
using System.Drawing;

namespace HTCGSensorConfig
{
	/// <summary>
	/// The list's pictures, embedded from Resources/*.png (placeholders: each picture's top-left
	/// pixel is the colour drawn transparent).
	/// </summary>
	internal static class Resource
	{
		/// <summary>
		/// For example, Load("Thumb") reads the resource HTCGSensorConfig.Resources.Thumb.png from
		/// this assembly.
		/// </summary>
		static Bitmap Load(string name)
		{
			return new Bitmap(typeof(Resource).Assembly.GetManifestResourceStream("HTCGSensorConfig.Resources." + name + ".png"));
		}

		/// <summary>
		/// Every read of these properties decodes a new Bitmap. A caller that keeps a picture
		/// should read it once and dispose of it when done.
		/// </summary>
		internal static Bitmap Scrollbar { get { return Load("Scrollbar"); } }
		internal static Bitmap Thumb { get { return Load("Thumb"); } }
		internal static Bitmap ToggleOn { get { return Load("ToggleOn"); } }
		internal static Bitmap ToggleOff { get { return Load("ToggleOff"); } }
		internal static Bitmap CheckOn { get { return Load("CheckOn"); } }
		internal static Bitmap CheckOff { get { return Load("CheckOff"); } }
		internal static Bitmap Item { get { return Load("Item"); } }
		internal static Bitmap Group { get { return Load("Group"); } }
		internal static Bitmap RadioOn { get { return Load("RadioOn"); } }
		internal static Bitmap RadioOff { get { return Load("RadioOff"); } }
		internal static Bitmap Expand { get { return Load("Expand"); } }
		internal static Bitmap Collapse { get { return Load("Collapse"); } }
		internal static Bitmap HasChildren { get { return Load("HasChildren"); } }
	}
}
