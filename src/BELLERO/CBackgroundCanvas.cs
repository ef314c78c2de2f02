using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CBackgroundCanvas.
		/// </summary>
		public class CBackgroundCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CBackgroundCanvas()
			{
				// 9 by 9 tiles of 128x64: line 3*Bottom+Right, column 3*Left+Top (CBackgroundTile).
				size = new Size(9, 9);
				TilesArray = new Bitmap[size.Height, size.Width];
			}
		}
	}
}
