using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CFortificationCanvas.
		/// </summary>
		public class CFortificationCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CFortificationCanvas()
			{
				// 4 rows (NW, NE, SW, SE walls) by 2 columns (flat, relief) of 128x82 tiles
				// (CFortificationTile).
				size = new Size(2, 4);
				TilesArray = new Bitmap[size.Height, size.Width];
			}
		}
	}
}
