/*
 * Holds the two visibility canvases in a static array indexed by eIndex. SetRules must run first:
 * it replaces the array, loading SeenUnseenUnknown from the FowUnseen sheet and Total from the
 * FowUnknown package. The indexer then returns that canvas, or null for an index outside the
 * range.
 */
using System.Drawing.Imaging;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for CVisibilityCanvasArray.
		/// </summary>
		public class CVisibilityCanvasArray
		{
			public enum eIndex
			{
				SeenUnseenUnknown = 0,
				Total = 1,
				/// <summary>
				/// This is the count of canvases, not a canvas; it sizes the array and bounds the
				/// indexer.
				/// </summary>
				NbVisibilityCanvas = 2
			};

			public static CVisibilityCanvas[] visibilityCanvasArray;

			public CVisibilityCanvasArray()
			{
			}

			public static void SetRules()
			{
				visibilityCanvasArray = new CVisibilityCanvas[(int)eIndex.NbVisibilityCanvas];
				for(int i = 0; i < (int)eIndex.NbVisibilityCanvas; i++)
				{
					visibilityCanvasArray[i] = new CVisibilityCanvas();
				}

				// SeenUnseenUnknown
				visibilityCanvasArray[(int)eIndex.SeenUnseenUnknown].SetPictureFile(true, LandscapeGraphics.FowUnseen);

				// Total
				visibilityCanvasArray[(int)eIndex.Total].SetPictureFile(false, LandscapeGraphics.FowUnknown);
			}
				
			public CVisibilityCanvas this[eIndex index] 
			{
			get 
				{  
					if ((int)index >= 0 && (int)index < (int)CVisibilityCanvasArray.eIndex.NbVisibilityCanvas)
					{
						return visibilityCanvasArray[(int)index];
					}
				return null;
				}
			}
		}
	}
}
