using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CRiverCanvas.
		/// </summary>
		public class CRiverCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CRiverCanvas()
			{
				// 4 by 4 tiles of 128x64: line SE+SW, column NE+NW (CRiverTile).
				size = new Size(4, 4);
				TilesArray = new Bitmap[size.Height, size.Width];
			}
		}
	}
}
