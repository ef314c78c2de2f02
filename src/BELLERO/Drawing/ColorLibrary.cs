using System.Drawing;

namespace BELLERO.Drawing
{
	public class ColorLibrary
	{
		public ColorLibrary()
		{
		}

		/// <summary>
		/// Clamps a channel to 0..255, e.g. 300 becomes 255 and -4 becomes 0.
		/// </summary>
		public static void RGB_Range(ref int RGB)
		{
			if(RGB > 255)
				RGB = 255;
			else if(RGB < 0)
				RGB = 0;
		}

		public static Color Offset(Color color, int RedOffset, int GreenOffset, int BlueOffset)
		{

			int i1 = color.R + RedOffset;
			int i2 = color.G + GreenOffset;
			int i3 = color.B + BlueOffset;

			RGB_Range(ref i1);
			RGB_Range(ref i2);
			RGB_Range(ref i3);

			// Alpha is always 255, so any transparency in the input colour is dropped.
			return Color.FromArgb(255, i1, i2, i3);

		}

		public static Color Offset(Color color, int Offset)
		{
			return ColorLibrary.Offset(color, Offset, Offset, Offset);
		}

		public static Color Invert(Color color)
		{
			// Alpha is forced opaque; each channel is mirrored, e.g. 200 becomes 55.
			return Color.FromArgb(255, 255 - color.R, 255 - color.G, 255 - color.B);
		}


	}



}
