using System;
using System.Windows.Forms;
using System.Drawing;

using BELLERO.Tile;
using BELLERO.Map;

namespace BELLERO.WorldView
{
    /// <summary>
    /// Last reviewed 2 sept 2009, 00:10
    /// </summary>
    public class CWorldView
    {
        private Graphics graphicsMap;
        private Bitmap memoryMap;

        /// <summary>
        /// Point on the map corresponding to the top-left of the view
        /// Unit : tile
        /// </summary>
        public Point ViewPoint
        {
            get { return viewPoint; }
            set
            {
                // Only negative values are clamped; there is no upper bound here. The same point
                // is then pushed to all three grids so they stay aligned.
                viewPoint = value;
                if (viewPoint.X < 0)
                {
                    viewPoint.X = 0;
                }
                if (viewPoint.Y < 0)
                {
                    viewPoint.Y = 0;
                }
                this.visibility.ViewPoint = this.foreground.ViewPoint = this.background.ViewPoint = viewPoint;
            }
        }
        /// <summary>
        /// Point on the map corresponding to the top-left of the view
        /// Unit : tile
        /// </summary>
        protected Point viewPoint;

        /// <summary>
        /// Size of the map in tiles
        /// </summary>
        public Size MapSize
        {
            get { return mapSize; }
            set { mapSize = value; }
        }
        protected Size mapSize;

        /// <summary>
        /// Underground grid
        /// </summary>
        public CBackgroundTileGrid background;

        /// <summary>
        /// Upperground grid
        /// </summary>
        public CForegroundTileGrid foreground;

        /// <summary>
        /// Display "fog of war"
        /// </summary>
        public CVisibilityTileGrid visibility;

        /// <summary>
        /// same info than MapFile
        /// </summary>
        public object ViewObject;

        #region Viewport

        /// <summary>
        /// panel on which we draw
        /// </summary>
        private Graphics pViewport;
        /// <summary>
        /// area that must be rendered
        /// </summary>
        private Rectangle pClientArea;
        /// <summary>
        /// artefact free rendering
        /// </summary>
        private Image pBackBuffer;
        private Point pOrigin;
        private Image pBackground;

        #endregion

        /// <summary>
        /// Get the same size that the map used by FinalSun for this function.
        /// I have simplify it for less grid computing
        /// </summary>
        public Bitmap GlobalView;

        /// <summary>
        /// Does the view shows grid or not
        /// </summary>
        public bool ShowGrid
        {
            get { return showGrid; }
            set { showGrid = value; }
        }
        protected bool showGrid = false;

        /// <summary>
        /// Does the view shows visibility or not
        /// </summary>
        public bool ShowVisibility
        {
            get { return showVisibility; }
            set { showVisibility = value; }
        }
        protected bool showVisibility = true;

        /// <summary>
        /// The view draws on viewport over clientArea. The grids cover that area in tiles, a
        /// column every 64 pixels and a line every 64 pixels plus the tiles cut by the edges, with
        /// an even number of columns since the foreground draws them in pairs.
        /// </summary>
        public CWorldView(Graphics viewport, Rectangle clientArea)
        {
            pViewport = viewport;
            pClientArea = clientArea;
            pBackBuffer = new Bitmap(clientArea.Width, clientArea.Height);

            background = new CBackgroundTileGrid();
            foreground = new CForegroundTileGrid();
            visibility = new CVisibilityTileGrid();
            Size viewSize = new Size((clientArea.Width / CIsoLibrary.SquareHalfWidth + 3) / 2 * 2, clientArea.Height / CIsoLibrary.SquareHeight + 2);
            background.ViewSize = foreground.ViewSize = visibility.ViewSize = viewSize;
        }

        public void CreateMap()
        {
            if (memoryMap != null)
            {
                memoryMap.Dispose();
                memoryMap = null;
            }
            if (graphicsMap != null)
            {
                graphicsMap.Dispose();
                graphicsMap = null;
            }

            // Sized from pClientArea, which must already be set. The old bitmap and graphics are
            // disposed above so repeated calls don't keep them alive.
            memoryMap = new Bitmap(pClientArea.Width, pClientArea.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb);
            graphicsMap = Graphics.FromImage(memoryMap);

            // Drawing order sets layering: background, then foreground, then fog on top.
            background.Render(graphicsMap);
            foreground.Render(graphicsMap);

            if (ShowVisibility)
            {
                visibility.Render(graphicsMap);
            }
        }

        /// <summary>
        /// Render the whole view
        /// </summary>
        public void Render()
        {
            Graphics graphics = Graphics.FromImage(this.pBackBuffer);
            graphics.Clear(Color.Black);
            if (memoryMap != null)
            {
                // Source and destination are the same rectangle, so the cached map is copied 1:1
                // with no scaling.
                graphics.DrawImage(memoryMap, this.pClientArea, this.pClientArea, GraphicsUnit.Pixel);
            }

            if (ShowGrid)
            {
                DrawGrid();
            }
            
            this.pViewport.DrawImage(pBackBuffer, this.pClientArea);
            graphics.Dispose();
        }

        /// <summary>
        /// Display the map,
        /// Set size of tilegrid also.
        /// @warning do not forget to construct the other parts of the view after it.
        /// </summary>        
        public void SetMap(ref CWorldMap WorldMap)
        {
            MapSize = WorldMap.MapSize;

            // The grids must receive the map before CreateMap renders them.
            background.SetMap(ref WorldMap);
            foreground.SetMap(ref WorldMap);
            visibility.SetMap(ref WorldMap);

            SetGlobalView(ref WorldMap);

            CreateMap();
        }

        /// <summary>
        /// Create the global view, in the same size than the map
        /// </summary>
        public void SetGlobalView(ref CWorldMap WorldMap)
        {
            // Allocation, releasing the picture made for the map before
            if (GlobalView != null)
            {
                GlobalView.Dispose();
            }
            GlobalView = new Bitmap(WorldMap.MapSize.Width, WorldMap.MapSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppPArgb);
            for (Int32 i = 0; i < WorldMap.MapSize.Height; i++)
            {
                for (Int32 j = 0; j < WorldMap.MapSize.Width; j++)
                {
                    // get the color 
                    Color squarecolor = WorldMap.SquareArray[i, j].GlobalViewColor;
                    // draw a pixel
                    GlobalView.SetPixel(j, i, squarecolor);
                }
            }                     
        }  
              

        /// <summary>
        /// OBSOLETE
        /// Find the Square at position X and Y
        /// </summary>
        /// <param name="X"></param>
        /// <param name="Y"></param>
        /// <param name="line">Resulting line</param>
        /// <param name="column">Resulting column</param>
        /// <param name="pLocalX">Position on the tile (unit:pixel)</param>
        /// <param name="pLocalY">Position on the tile (unit:pixel)</param>
        /// <returns>True if OK</returns>
        public bool FindMapTile(int X, int Y, out int line, out int column, out int pLocalX, out int pLocalY)
        {
            // Works on 128x64 pixel blocks after a 32-pixel vertical shift. For example X=200,
            // Y=100 gives line 1, local TX 72, TY 4 and column 2, then line 2 and column 3 once a
            // zero view point is added.
            Y -= 32;
            line = Y / 64;
            column = X / 128;
            int TY = Y - line * 64;
            int TX = X - column * 128;
            column = column * 2;
            if (TX < 64 && TY < 32)
            {
                // Each corner test checks whether the point lies outside the central diamond; if
                // it does, the square is moved to the neighbouring one on that side.
                if (TX < 2 * (32 - TY))
                {
                    line = line - 1;
                    column = column - 1;
                }
            }
            else if (TX >= 64 && TY < 32)
            {
                if (TX - 64 > 2 * TY)
                {
                    line = line - 1;
                    column = column + 1;
                }
            }
            else if (TX < 64 && TY >= 32)
            {
                if (TX < 2 * (TY - 32))
                {
                    //line
                    column = column - 1;
                }
            }
            else if (TX >= 64 && TY >= 32)
            {
                if (TX - 64 > 2 * (64 - TY))
                {
                    //line
                    column = column + 1;
                }
            }
            // On odd columns the local position is moved by half a block, 64 horizontally and 32
            // vertically, so that it is relative to the shifted diamond.
            if (column % 2 != 0)
            {
                TX = TX >= 64 ? TX - 64 : TX + 64;
                if (TY < 0)
                {
                    TY += 32;
                }
                else
                {
                    TY = TY >= 32 ? TY - 32 : TY + 32;
                }
                if (line == 0)
                {
                    if (TX < 64 && TY < 32 && TX < 2 * (32 - TY) || TX >= 64 && TY < 32 && TX - 64 > 2 * TY)
                    {
                        line = -1;
                    }
                }
            }
            column = column + (ViewPoint.X * 2 + 1);
            line = line + (ViewPoint.Y + 1);
            // Columns wrap around the map once; lines do not wrap and fall outside the map
            // instead, which makes the method return false.
            if (column >= MapSize.Width)
            {
                column = column - MapSize.Width;
            }
            pLocalX = TX;
            pLocalY = TY;
            return line >= 0 && column >= 0 && line < this.MapSize.Height && column < MapSize.Width;
        }

        #region Rendering

        /// <summary>
        /// draw the map grid (in red) from the iso grid dimensions
        /// </summary>
        private void DrawGrid()
        {
            // compute grid
            Graphics g = Graphics.FromImage(this.pBackBuffer);
            Pen MyPenLeftRightGrid = new Pen(Color.Red);
            Pen MyPenOverOnGrid = new Pen(Color.Green);
            Int32 gridHeight = background.GridSize.Height;
            Int32 gridWidth = background.GridSize.Width;
            // The grid spacing is fixed at 128x64 pixels, the same block size FindMapTile uses.
            Int32 g_height = CIsoLibrary.SquareHeight;
            Int32 g_width = CIsoLibrary.SquareWidth;

            // LeftRightGrid
            // left-top to bottom-right diagonal lines
            for (Int32 i = 0; i < gridWidth + gridHeight; i++)
            {
                Point FromP = new Point(g_width * i, 0);
                Point DestP = new Point(0, g_height * i);
                g.DrawLine(MyPenLeftRightGrid, FromP, DestP);
            }
            // right-top to bottom-left lines
            for (Int32 i = 0; i < 2 * gridWidth + gridHeight; i++)
            {
                Point FromP = new Point((gridWidth + gridHeight - i) * g_width, 0);
                Point DestP = new Point((gridWidth + gridHeight) * g_width, g_height * i);
                g.DrawLine(MyPenLeftRightGrid, FromP, DestP);
            }
            MyPenLeftRightGrid.Dispose();
            MyPenOverOnGrid.Dispose();
            g.Dispose();
        }

        #endregion
    }
}
