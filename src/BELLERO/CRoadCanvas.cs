using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CRoadCanvas.
		/// </summary>
		public class CRoadCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CRoadCanvas()
			{
				// 16 by 16 tiles of 128x64: four direction bits each for the line and the column
				// (CRoadTile.SelectTileRoad).
				size = new Size(16, 16);
				TilesArray = new Bitmap[size.Height, size.Width];
			}
		}
	}
}
