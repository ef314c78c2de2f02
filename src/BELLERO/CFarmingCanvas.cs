using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CFarmingCanvas.
		/// </summary>
		public class CFarmingCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CFarmingCanvas()
			{
				// 4 by 4 tiles of 128x64: line SW+SE, column NW+NE (CFarmingTile).
				size = new Size(4, 4);
				TilesArray = new Bitmap[size.Height, size.Width];
			}
		}
	}
}
