/*
 * Cuts a village sheet into a 4-row, 8-column grid of TileWidth by TileHeight tiles. Tile (Row,
 * Col) comes from pixel offset (Col times TileWidth, Row times TileHeight), so the sheet must span
 * 8 tiles across and 4 down for every Clone to succeed.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CVillagesCanvas.
		/// </summary>
		public class CVillagesCanvas : CCanvas
		{
			//
			// Constructors
			//
			public CVillagesCanvas()
			{
				TilesArray = new Bitmap[4, 8];
			}

			//
			// Methods
			//
			// Overide
			public override void SetPictureFile(Bitmap PictureFile)
			{
				for (int Col = 0; Col < 8; Col++)
				{
					for (int Row = 0; Row < 4; Row++)
					{
						Rectangle rectRegion = new Rectangle(
							Col * Constants.CConstant_Value.TileWidth,
							Row * Constants.CConstant_Value.TileHeight,
							Constants.CConstant_Value.TileWidth,
							Constants.CConstant_Value.TileHeight
						);

						TilesArray[Row, Col] = PictureFile.Clone(rectRegion, PictureFile.PixelFormat);
					}
				}
			}
		}
	}
}
