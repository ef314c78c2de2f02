using System.Drawing;

namespace BELLERO.Map
{
	public partial class CIsoLibrary
	{
		/// <summary>
		/// The map is a cylinder: a column past either side wraps by the map width, while a line
		/// above or below the map turns the point into the (-1,-1) error marker.
		/// </summary>
		public static void CheckError(ref Point point)
		{
			if (point.Y < 0 || point.Y >= mapSize.Height)
			{
				point = new Point(-1, -1);
				return;
			}
			if (point.X < 0)
				point.X += mapSize.Width;
			else if (point.X >= mapSize.Width)
				point.X -= mapSize.Width;
		}
	}
}
