/*
 * Shifts or inverts the red, green and blue channels of a colour, clamping each channel to 0–255;
 * every result is fully opaque, so the source alpha is dropped.
 */
using System.Drawing;

namespace BELLERO.Drawing
{
	public class ColorLibrary
	{
		public ColorLibrary()
		{
		}

		public static void RGB_Range(ref int RGB)
		{
			if(RGB > 255)
				RGB = 255;
			else if(RGB < 0)
				RGB = 0;
		}

		/// <summary>
		/// Example: (250, 10, 100) offset by (10, 10, 10) gives (255, 20, 110) after clamping.
		/// </summary>
		public static Color Offset(Color color, int RedOffset, int GreenOffset, int BlueOffset)
		{

			int red = color.R + RedOffset;
			int green = color.G + GreenOffset;
			int blue = color.B + BlueOffset;

			RGB_Range(ref red);
			RGB_Range(ref green);
			RGB_Range(ref blue);

			return Color.FromArgb(255, red, green, blue);

		}

		public static Color Offset(Color color, int Offset)
		{
			return ColorLibrary.Offset(color, Offset, Offset, Offset);
		}

		public static Color Invert(Color color)
		{
			return Color.FromArgb(255, 255 - color.R, 255 - color.G, 255 - color.B);
		}


	}



}
