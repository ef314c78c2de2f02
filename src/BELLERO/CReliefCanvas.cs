using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CReliefCanvas.
		/// </summary>
		public class CReliefCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CReliefCanvas()
			{
				// 4 by 4 tiles (hills 128x72, mountains, volcanoes and vegetation 128x88): line SW+SE,
				// column NW+NE (CReliefTile).
				size = new Size(4, 4);
				TilesArray = new Bitmap[size.Height, size.Width];
			}
		}
	}
}
