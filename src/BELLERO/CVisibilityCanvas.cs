/*
 * Fills a 9 by 9 tile grid either by cutting a single .gif sheet into TileWidth by TileHeight
 * pieces or by reading 81 pictures in order from a zip package, as the Alpha flag selects. A
 * missing file or an unopenable package is logged and leaves all 81 cells null, and every call
 * advances the shared progress bar one step, capped at its Maximum.
 */
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CVisibilityCanvas.
		/// </summary>
		public class CVisibilityCanvas : CCanvas
		{
			// 
			// Constructors
			// 
			public CVisibilityCanvas()
			{
				TilesArray = new Bitmap[9, 9];
			}

			// 
			// Methods
			// 
			public void SetPictureFile(bool Alpha, string FileName)
			{
				if (Alpha)
				{
					if (File.Exists(FileName + ".gif"))
					{
						Bitmap pictureFile = new Bitmap((FileName + ".gif").Replace('\\', Path.DirectorySeparatorChar));

						for (int Col = 0; Col < 9; Col++)
						{
							for (int Row = 0; Row < 9; Row++)
							{
								Rectangle rectRegion = new Rectangle(Col * Constants.CConstant_Value.TileWidth, Row * Constants.CConstant_Value.TileHeight, Constants.CConstant_Value.TileWidth, Constants.CConstant_Value.TileHeight);

								TilesArray[Row, Col] = pictureFile.Clone(rectRegion, pictureFile.PixelFormat);
							}
						}
						// The sheet is disposed once all 81 tiles have been cloned from it; only
						// the clones are kept in TilesArray.
						pictureFile.Dispose();
					}
					else
					{
						Forms.Log.listBoxError.Items.Add("Cannot open file" + FileName + ".gif");

						for (int Col = 0; Col < 9; Col++)
						{
							for (int Row = 0; Row < 9; Row++)
							{
								TilesArray[Row, Col] = null;
							}
						}
					}
				}
				else
				{
					// Load from package
					GraphicsPackage package = new GraphicsPackage();

					if (package.Open(FileName))
					{
						for (int Col = 0; Col < 9; Col++)
						{
							for (int Row = 0; Row < 9; Row++)
							{
								// Package pictures fill the grid column by column: entry k goes to
								// Row k % 9, Col k / 9, so the tenth picture lands at Row 0, Col
								// 1.
								TilesArray[Row, Col] = package.GetNextPicture();
							}
						}

						package.Close();
					}
					else
					{
						Forms.Log.listBoxError.Items.Add("Cannot open file" + FileName);

						for (int Col = 0; Col < 9; Col++)
						{
							for (int Row = 0; Row < 9; Row++)
							{
								TilesArray[Row, Col] = null;
							}
						}
					}
				}

				// Update progress bar
				if (Forms.ProgressWindow.progressBar.Value < Forms.ProgressWindow.progressBar.Maximum)
				{
					Forms.ProgressWindow.progressBar.Value += 1;
				}
			}
		}
	}
}
