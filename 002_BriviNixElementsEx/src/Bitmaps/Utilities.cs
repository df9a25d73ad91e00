using System.Drawing;

namespace BriviNix.ElementsEx.Bitmaps
{
	/// <summary>
	/// Anchor of the toolbox bitmaps, and loader of the library's embedded bitmaps
	/// (BriviNix.ElementsEx.Bitmaps.name).
	/// </summary>
	public class Utilities
	{
		public static Bitmap LoadBitmap(string name)
		{
			return new Bitmap(typeof(Utilities), name);
		}
	}
}
