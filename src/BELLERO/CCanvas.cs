/*
 * Fills the TilesArray grid from a zip package, taking pictures in entry order, column by column.
 * If the package won't open, the error is logged and every cell is set null; either way the
 * progress bar then advances one step.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CCanvas.
		/// </summary>
		public class CCanvas
		{
			// 
			// Fields
			// 
			public Bitmap[,]	TilesArray;
			protected Size		size;

			public virtual void SetPictureFile(Bitmap PictureFile)
			{
			}

			public virtual void SetPictureFile(string FileName)
			{
				// Load from package
				GraphicsPackage package = new GraphicsPackage();

				if (package.Open(FileName))
				{
					for (int Col = 0; Col < size.Width; Col++)
					{
						for (int Row = 0; Row < size.Height; Row++)
						{
							// Picture k goes to Row k % Height, Col k / Height: with Height 3, the
							// fourth picture (k = 3) lands at Row 0, Col 1.
							TilesArray[Row, Col] = package.GetNextPicture();
						}
					}

					package.Close();
				}
				else
				{
					Forms.Log.listBoxError.Items.Add("Cannot open file" + FileName);

					for (int Col = 0; Col < size.Width; Col++)
					{
						for (int Row = 0; Row < size.Height; Row++)
						{
							TilesArray[Row, Col] = null;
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
