/*
 * Exercises the map's Set methods on a fresh sea map of MainWindow.NewMapSize, checks the squares
 * they change, and checks what CWorldView draws into a 640x480 bitmap. The static constructor
 * loads the built-in rules once, because the canvases and rule arrays the tests read are static.
 * xUnit builds a new instance for each test, so each test gets its own map, screen and view. At,
 * Count and Pixel read the results back, and Pixel calls SetMap before Render so each drawing sees
 * the map's current squares.
 */
using System;
using System.IO;
using System.Drawing;
using BELLERO;
using BELLERO.Map;
using BELLERO.Tile;
using BELLERO.WorldView;
using Xunit;

namespace EditorTests
{
    // The main window paints the square that CWorldView.FindMapTile finds under the mouse through
    // the CWorldMap Set method of the tool chosen in the tool box, then draws the map again through
    // CWorldView; these tests take the same calls on a new map.
    public class MapPaintingTests
    {
        /// <summary>
        /// Not readonly, because SetMap takes it by ref.
        /// </summary>
        private CWorldMap map = new CWorldMap();
        /// <summary>
        /// The view draws into this bitmap through the Graphics made in the constructor, so Pixel
        /// reads whatever Render last drew.
        /// </summary>
        private readonly Bitmap screen = new Bitmap(640, 480);
        private readonly CWorldView view;

        static MapPaintingTests()
        {
            // This must be set before Rules.Load. It is done once for the class, because the
            // loaded rules are static and shared by every test here.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            Rules.Load("<Built in rules>");
        }

        public MapPaintingTests()
        {
            // Every test starts from the editor's new-map size, which is all sea until painted;
            // the sea-pixel checks below rely on that.
            map.MapSize = MainWindow.NewMapSize;
            view = new CWorldView(Graphics.FromImage(screen), new Rectangle(0, 0, 640, 480));
        }

        private CSquare At(Point point)
        {
            return map.GetSquare(point);
        }

        private int Count(CSquare.eBackground background)
        {
            // Walks every square in SquareArray, so a brush can be checked by how many squares it
            // set. The result is 0 when none match.
            int count = 0;
            foreach (CSquare square in map.SquareArray)
                if (square.background == background)
                    count++;
            return count;
        }

        private int Pixel(int x, int y)
        {
            // SetMap is called before each Render so the view works on the map as painted so far.
            view.SetMap(ref map);
            view.Render();
            return screen.GetPixel(x, y).ToArgb();
        }

        [Fact]
        public void ClickPaintsTheSquareDrawnUnderTheMouse()
        {
            // Moving the view point means the square found under the mouse is not simply the one
            // at the view's origin.
            view.ViewPoint = new Point(1, 2);
            view.SetMap(ref map);
            int line, column, localX, localY;
            // FindMapTile returns false when the point hits no square. On true it gives the
            // square's line and column, plus the point's position inside the tile;
            // GetMousePosition later turns that position into a border.
            Assert.True(view.FindMapTile(300, 200, out line, out column, out localX, out localY));
            // Point takes (column, line), the x and y order that GetSquare uses.
            map.SetBackground(0, new Point(column, line), CSquare.eBackground.Grassland);

            // A lone grassland square among sea is drawn from the GrasslandGrasslandCoast canvas.
            // Its tile is compared at (64, 32) with the screen pixel under the mouse.
            Bitmap grassland = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.GrasslandGrasslandCoast].TilesArray[4, 4];
            Assert.Equal(grassland.GetPixel(64, 32).ToArgb(), Pixel(300, 200));
            // The same local coordinates tell which border of the square the mouse is near; here
            // it is the south-west one.
            Assert.Equal(CSquare.eBorderPosition.SouthWest, At(new Point(column, line)).GetMousePosition(localX, localY));
        }

        [Fact]
        public void TerrainBrushPaintsItsSquaresAndTurnsTheSeaAroundToCoast()
        {
            Point centre = new Point(20, 20);
            // A brush of size 3 covers a 7x7 block, (2 * 3 + 1) squared = 49 squares of grassland.
            map.SetBackground(3, centre, CSquare.eBackground.Grassland);

            Assert.Equal(49, Count(CSquare.eBackground.Grassland));
            // (20, 16) lies just outside the brush, so it borders the new land and becomes coast,
            // while its northern neighbour stays sea.
            Point outside = new Point(20, 16);
            Assert.Equal(CSquare.eBackground.Coast, At(outside).background);
            Assert.Equal(CSquare.eBackground.Sea, At(CIsoLibrary.GetN(outside)).background);
        }

        [Fact]
        public void TundraBesideDesertTurnsItToGrassland()
        {
            // Desert is painted first. Setting tundra two columns away must change it, which shows
            // that painting rewrites neighbours that were already painted.
            map.SetBackground(0, new Point(20, 20), CSquare.eBackground.Desert);
            map.SetBackground(0, new Point(22, 20), CSquare.eBackground.Tundra);

            Assert.Equal(CSquare.eBackground.Grassland, At(new Point(20, 20)).background);
        }

        [Fact]
        public void BrushWrapsEastWestButStopsAtTheTopAndBottom()
        {
            // A size-1 brush at column 0 reaches across the west edge into columns 62 and 63 of
            // the 64-wide map, so the map wraps east to west.
            map.SetBackground(1, new Point(0, 10), CSquare.eBackground.Desert);
            Assert.Equal(CSquare.eBackground.Desert, At(new Point(62, 10)).background);
            Assert.Equal(CSquare.eBackground.Desert, At(new Point(63, 11)).background);

            // A 7x7 brush on the bottom line reaches below the map, which is no square: the top
            // line stays sea.
            map.SetBackground(3, new Point(30, 47), CSquare.eBackground.Grassland);
            for (int column = 0; column < MainWindow.NewMapSize.Width; column++)
                Assert.Equal(CSquare.eBackground.Sea, At(new Point(column, 0)).background);
        }

        [Fact]
        public void ReliefStandsOnLandOnlyAndClearsFarms()
        {
            Point land = new Point(20, 20), sea = new Point(40, 40);
            map.SetBackground(0, land, CSquare.eBackground.Grassland);
            // The farm is set before the relief so the test can see SetRelief clear it back to 0.
            map.SetFarming(0, land, 1);
            map.SetRelief(0, land, CSquare.eRelief.Volcano);
            // (40, 40) is still sea, so this hill is refused and the square keeps None.
            map.SetRelief(0, sea, CSquare.eRelief.Hill);

            Assert.Equal(CSquare.eRelief.Volcano, At(land).relief);
            Assert.Equal(0, At(land).farmingLevel);
            Assert.Equal(CSquare.eRelief.None, At(sea).relief);
        }

        [Fact]
        public void VegetationFollowsTheGroundUnderIt()
        {
            Point hill = new Point(20, 20), tundra = new Point(30, 20), desert = new Point(40, 20);
            map.SetBackground(0, hill, CSquare.eBackground.Grassland);
            map.SetRelief(0, hill, CSquare.eRelief.Hill);
            map.SetBackground(0, tundra, CSquare.eBackground.Tundra);
            map.SetBackground(0, desert, CSquare.eBackground.Desert);
            // Each vegetation asked for is adjusted to the ground. Swamp on a grassland hill
            // becomes jungle, jungle on tundra becomes pine forest, and forest on desert is
            // refused.
            map.SetVegetation(0, hill, CSquare.eVegetation.Swamp);
            map.SetVegetation(0, tundra, CSquare.eVegetation.Jungle);
            map.SetVegetation(0, desert, CSquare.eVegetation.Forest);

            Assert.Equal(CSquare.eVegetation.Jungle, At(hill).vegetation);
            Assert.Equal(CSquare.eVegetation.PineForest, At(tundra).vegetation);
            Assert.Equal(CSquare.eVegetation.None, At(desert).vegetation);
        }

        [Fact]
        public void RiverIsMirroredOnTheNeighbourAndEndsInADeltaOnTheCoast()
        {
            Point land = new Point(20, 20);
            map.SetBackground(1, land, CSquare.eBackground.Grassland);
            // The river on this square's north-east border is copied onto the neighbour's
            // south-west border, which is the same edge seen from the other side.
            map.SetRiver(land, CSquare.eBorderPosition.NorthEast, CSquare.eRiver.MajorRiver, true);
            Point neighbour = CIsoLibrary.GetNE(land);
            // This second river runs toward the coast square beyond the neighbour, and that
            // square's facing border becomes Delta. The neighbour's south-west border keeps the
            // major river mirrored by the first call.
            map.SetRiver(neighbour, CSquare.eBorderPosition.NorthEast, CSquare.eRiver.MinorRiver, true);

            Assert.Equal(CSquare.eRiver.MajorRiver, At(land).river[(int)CSquare.eBorderPosition.NorthEast]);
            Assert.Equal(CSquare.eRiver.MajorRiver, At(neighbour).river[(int)CSquare.eBorderPosition.SouthWest]);
            Assert.Equal(CSquare.eRiver.Delta, At(CIsoLibrary.GetNE(neighbour)).river[(int)CSquare.eBorderPosition.SouthWest]);
        }

        [Fact]
        public void WallsStandOnLandBordersWithoutRiver()
        {
            Point land = new Point(20, 20), sea = new Point(40, 40);
            map.SetBackground(0, land, CSquare.eBackground.Grassland);
            // The river on the north-east border keeps a wall off that border, so only the
            // south-west wall is set.
            map.SetRiver(land, CSquare.eBorderPosition.NorthEast, CSquare.eRiver.MinorRiver, false);
            map.SetFortification(land, CSquare.eBorderPosition.SouthWest, 2);
            map.SetFortification(land, CSquare.eBorderPosition.NorthEast, 2);
            // The sea square takes no wall.
            map.SetFortification(sea, CSquare.eBorderPosition.SouthWest, 2);

            // fortificationLevel holds one level per border, indexed by eBorderPosition, so the 2
            // at index 0 is the south-west wall.
            Assert.Equal(new ushort[] { 2, 0, 0, 0 }, At(land).fortificationLevel);
            Assert.Equal(0, At(sea).fortificationLevel[(int)CSquare.eBorderPosition.SouthWest]);
        }

        [Fact]
        public void FarmsNeedFlatBareLandOutOfTundraAndAKnownLevel()
        {
            Point land = new Point(20, 20), tundra = new Point(40, 20);
            // A size-1 brush of plain makes every square that the size-1 farming brush reaches
            // flat, bare land.
            map.SetBackground(1, land, CSquare.eBackground.Plain);
            map.SetBackground(0, tundra, CSquare.eBackground.Tundra);
            map.SetFarming(1, land, 2);
            map.SetFarming(0, tundra, 2);

            // GetInRange(land, 1) yields the squares the size-1 brush reached, and each must hold
            // level 2.
            foreach (Point point in CIsoLibrary.GetInRange(land, 1))
                Assert.Equal(2, At(point).farmingLevel);
            Assert.Equal(0, At(tundra).farmingLevel);
            // A level one past the count of FarmingLevelArray is not a known level. The square
            // ends with no farm (0), not its earlier level 2.
            map.SetFarming(0, land, (ushort)(FarmingRules.FarmingLevelArray.Count + 1));
            Assert.Equal(0, At(land).farmingLevel);
        }

        [Fact]
        public void RoadJoinsAdjacentLandSquaresBothWaysAndIsDrawnTowardsTheNeighbour()
        {
            Point start = new Point(4, 4), end = CIsoLibrary.GetNE(start);
            map.SetBackground(2, start, CSquare.eBackground.Grassland);
            // GetNE gives the adjacent north-east square, which the size-2 grassland brush has
            // already made land.
            map.SetRoad(start, end, 1);
            // This second road adds nothing, as the roads array asserted below shows.
            map.SetRoad(start, new Point(4, 2), 1);

            // roads holds one level per direction, indexed by CIsoLibrary.Direction. The
            // north-east road is at index 1, and the end square gets the same level on its
            // south-west entry.
            Assert.Equal(new ushort[] { 0, 1, 0, 0, 0, 0, 0, 0 }, At(start).roads);
            Assert.Equal(1, At(end).roads[(int)CIsoLibrary.Direction.SW]);
            // The square is drawn from (192, 252); its NE road is sheet line 2 (bit 2), column 0.
            Bitmap road = CRoadCanvasArray.roadCanvasArray[0].TilesArray[2, 0];
            Assert.Equal(road.GetPixel(80, 24).ToArgb(), Pixel(192 + 80, 252 + 24));
        }

        [Fact]
        public void BuildingsStandWhereTheirSetMethodAllows()
        {
            Point land = new Point(20, 20), coast = new Point(20, 19), sea = new Point(40, 40), forest = new Point(30, 20);
            map.SetBackground(0, land, CSquare.eBackground.Grassland);
            map.SetBackground(0, forest, CSquare.eBackground.Grassland);
            map.SetVegetation(0, forest, CSquare.eVegetation.Forest);
            map.SetAirbase(land, 1);
            map.SetAirbase(forest, 1);
            map.SetHarbour(coast, 1);
            map.SetHarbour(sea, 1);
            map.SetPlateform(sea, 1);
            map.SetPlateform(land, 1);
            map.SetColony(land, 3);
            map.SetColony(sea, 3);
            map.SetMine(land, 2);
            map.SetMine(coast, 2);
            map.SetFortress(land, 4);
            map.SetOutpost(land, 2);

            Assert.Equal(new int[] { 1, 0, 1, 0, 1, 0, 3, 0, 2, 0, 0, 2 }, new int[] {
                At(land).airbaseLevel, At(forest).airbaseLevel, At(coast).harbourLevel, At(sea).harbourLevel,
                At(sea).plateformLevel, At(land).plateformLevel, At(land).colonyLevel, At(sea).colonyLevel,
                At(land).mineLevel, At(coast).mineLevel, At(land).fortressLevel, At(land).outpostLevel });
        }

        [Fact]
        public void VisibilityBrushIsDrawnAsFogWhileTheViewShowsIt()
        {
            Point centre = new Point(4, 4);
            // Size 1 marks the centre and every square within range 1 as unknown.
            map.SetVisibility(1, centre, CSquare.eVisibility.Unknown);
            foreach (Point point in CIsoLibrary.GetInRange(centre, 1))
                Assert.Equal(CSquare.eVisibility.Unknown, At(point).visibility);

            // The middle of square (4, 4) is at (256, 288).
            int sea = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.SeaSeaSea].TilesArray[0, 0].GetPixel(64, 32).ToArgb();
            // While visibility is shown, the unknown square is drawn differently from open sea.
            // With ShowVisibility off, the plain sea tile shows there again.
            Assert.NotEqual(sea, Pixel(256, 288));
            view.ShowVisibility = false;
            Assert.Equal(sea, Pixel(256, 288));
        }

        [Fact]
        public void GridIsDrawnOverTheMapWhenShown()
        {
            // The pixel at (64, 32) turns red only once ShowGrid is set, so the grid is drawn over
            // the rendered tiles.
            Assert.NotEqual(Color.Red.ToArgb(), Pixel(64, 32));
            view.ShowGrid = true;
            Assert.Equal(Color.Red.ToArgb(), Pixel(64, 32));
        }

        [Fact]
        public void GlobalViewShowsEachSquareInItsColour()
        {
            map.SetBackground(0, new Point(10, 5), CSquare.eBackground.Desert);
            map.SetRelief(0, new Point(10, 5), CSquare.eRelief.Mountain);
            view.SetMap(ref map);

            // GlobalView has one pixel per square, a 64x48 picture for the 64x48 new map.
            Assert.Equal(new Size(64, 48), view.GlobalView.Size);
            // The desert mountain at (10, 5) comes out gold, and the sea square at (10, 4) sky
            // blue.
            Assert.Equal(Color.Gold.ToArgb(), view.GlobalView.GetPixel(10, 5).ToArgb());
            Assert.Equal(Color.SkyBlue.ToArgb(), view.GlobalView.GetPixel(10, 4).ToArgb());
        }
    }
}
