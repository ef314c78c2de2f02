/*
 * Loads one building picture from a file into Tile. A missing file is written to the error log and
 * leaves Tile null; either way the shared progress bar moves one step, never past its Maximum.
 */
using System.IO;
using System.Drawing;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CBuildingCanvas.
		/// </summary>
		public class CBuildingCanvas
		{
			// 
			// Fields
			// 
			public Bitmap Tile;

			// 
			// Constructors
			// 
			public CBuildingCanvas()
			{
			}

			// 
			// Methods
			// 
			public void SetPictureFile(string FileName)
			{
				if (!File.Exists(FileName))
				{
					Forms.Log.listBoxError.Items.Add("Cannot open file" + FileName);
					this.Tile = null;
				}
				else
				{
					this.Tile = new Bitmap(FileName.Replace('\\', Path.DirectorySeparatorChar));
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
