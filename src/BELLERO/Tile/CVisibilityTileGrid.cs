using System;
using System.Drawing;//Bitmap
using System.Windows.Forms;//Screen

using BELLERO.Map;

namespace BELLERO.Tile
{
    /// <summary>
    /// Last reviewed 5 sept 2009, 20:00
    /// </summary>
    public class CVisibilityTileGrid
    {
        #region Preloaded

        private CVisibilityCanvasArray visibilityCanvasArray = new CVisibilityCanvasArray();

        #endregion

        /// <summary>
        /// Array of tile
        /// </summary>
        public CVisibilityTile[,] TileArray;

        public Size GridSize
        {
            get { return gridSize; }
        }
        /// <summary>
        /// Size in tiles
        /// </summary>
        protected Size gridSize;

        /// <summary>
        /// Global size of the map that can be shown in the CViewPort 
        /// </summary>
        public Size ViewSize
        {
            get { return viewSize; }
            set { viewSize = value; }
        }
        /// <summary>
        /// Global size of the map that can be shown in the CViewPort 
        /// </summary>
        protected Size viewSize;

        /// <summary>
        /// The top left corner of the view (in pixels)
        /// </summary>
        public Point ViewPoint
        {
            get { return viewPoint; }
            set { viewPoint = value; }
        }
        /// <summary>
        /// The top left corner of the view (in pixels)
        /// </summary>
        protected Point viewPoint;

        /// <summary>
        /// Set the differents element of the tilegrid from a worldmap,
        /// </summary>        
        public void SetMap(ref CWorldMap worldMap)
        {
            gridSize = worldMap.MapSize;
            // The array is sized by ViewSize, not by the map, so ViewSize must be set before
            // SetMap. Render walks the same viewSize, so changing ViewSize without calling SetMap
            // again makes the two disagree.
            TileArray = new CVisibilityTile[(uint)ViewSize.Height, (uint)ViewSize.Width];
            // allocation
            for (Int32 i = 0; i < ViewSize.Height; i++)
            {
                for (Int32 j = 0; j < ViewSize.Width; j++)
                {
                    // Every cell gets a tile before any visibility is chosen, so cells skipped by
                    // the range check below still render in their default state.
                    TileArray[i, j] = new CVisibilityTile();
                }
            }           

            //pick up the tile element that correspond to the square element (assuming that the tile and square have the same size, otherwise it will be messy)
            for (Int32 i = 0; i < ViewSize.Height; i++)
            {
                // The view wraps vertically only once: a y past the bottom is moved back by one
                // map height. A viewPoint further out than that leaves y out of range, and the
                // check below skips the tile.
                Int32 y = i + viewPoint.Y;
                if (y >= gridSize.Height)
                {
                    y -= gridSize.Height;
                }

                for (int j = 0; j < ViewSize.Width; j++)
                {
                    // Unlike Y, the view point's X is doubled here. For example, viewPoint.X 3 and
                    // j 0 give x 6.
                    Int32 x = j + viewPoint.X*2;
                    if (x >= gridSize.Width)
                    {
                        x -= gridSize.Width;
                    }

                    Point pWorldPos = new Point(x, y);

                    // Even after the single wrap, x or y can still be past the map; those tiles
                    // keep their default visibility.
                    if(y < gridSize.Height && x < gridSize.Width)
                    {
                        Point pSearchedPos;
                        CSquare.eVisibility eTopVisibility;
                        CSquare.eVisibility eLeftVisibility;
                        CSquare.eVisibility eRightVisibility;
                        CSquare.eVisibility eBottomVisibility;

                        // A neighbour that CIsoLibrary reports as an error counts as Unknown and
                        // is never looked up in the map.
                        pSearchedPos = CIsoLibrary.GetTop(pWorldPos);
                        eTopVisibility = CIsoLibrary.Error(pSearchedPos) ? CSquare.eVisibility.Unknown : worldMap.GetSquare(pSearchedPos).visibility;

                        pSearchedPos = CIsoLibrary.GetLeft(pWorldPos);
                        eLeftVisibility = CIsoLibrary.Error(pSearchedPos) ? CSquare.eVisibility.Unknown : worldMap.GetSquare(pSearchedPos).visibility;

                        pSearchedPos = CIsoLibrary.GetRight(pWorldPos);
                        eRightVisibility = CIsoLibrary.Error(pSearchedPos) ? CSquare.eVisibility.Unknown : worldMap.GetSquare(pSearchedPos).visibility;

                        pSearchedPos = CIsoLibrary.GetBottom(pWorldPos);
                        eBottomVisibility = CIsoLibrary.Error(pSearchedPos) ? CSquare.eVisibility.Unknown : worldMap.GetSquare(pSearchedPos).visibility;

                        // Arguments go in the order left, right, top, bottom, which is not the
                        // order they were looked up in.
                        TileArray[i, j].SelectTileVisibility(eLeftVisibility, eRightVisibility, eTopVisibility, eBottomVisibility);
                    }
                }
            }
        }

        /// <summary>
        /// Draw the grid in graphics
        /// </summary>
        public void Render(Graphics graphics)
        {
            // Renders exactly viewSize cells, so TileArray must have been allocated by SetMap with
            // the same size.
            for (int i = 0; i < viewSize.Height; i++)
            {
                for (int j = 0; j < viewSize.Width; j++)
                {
                    // the render is done out of the tile in order the extra part to be shown
                    TileArray[i,j].Render(ref graphics, i, j, ref visibilityCanvasArray);
                }
            }
        }        
    }
}
