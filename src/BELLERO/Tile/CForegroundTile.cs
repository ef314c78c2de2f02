/*
 * Chooses and draws the sprites that overlay an isometric map: the background, and on top of it
 * relief, rivers, fortifications, farmland, buildings, villages and roads. Each tile class works
 * in two steps: a select method reads one map square and its neighbours and stores sheet indices,
 * and a Render method turns view coordinates into pixel positions and draws the stored sprite from
 * the matching canvas array. The two grid classes own one tile object per view cell and the canvas
 * arrays. Their SetMap walks the view window over a CWorldMap and calls the select methods.
 * ViewSize and ViewPoint must be set before SetMap, and SetMap must run before Render, because the
 * tile arrays are only created in SetMap.
 */
using System;
using System.Drawing;

using BELLERO.Map;

namespace BELLERO.Tile
{
  /// <summary>
  /// Contient la hiérarchie foreGroundTile
  /// SSSv1.0.1
  /// </summary>
  public class CRiverTile
  {
    /// <summary>
    /// Row and column in the river sprite sheet, each 0 to 3, built from which corners carry a
    /// flowing river.
    /// </summary>
    ushort line = 0;
    ushort column = 0;
    /// <summary>
    /// None means this cell draws no river; Render tests it before reading line and column.
    /// </summary>
    public CRiverCanvasArray.eIndex RiverCanvas = CRiverCanvasArray.eIndex.None;

    #region Public
    /// <summary>
    /// Picks the river sheet and the cell within it from the river state of the four corners. A
    /// major river on any corner outranks a minor one, and a delta on any corner forces the delta
    /// variant of that sheet.
    /// </summary>
    public void SelectTile(CSquare.eRiver NW, CSquare.eRiver NE, CSquare.eRiver SE, CSquare.eRiver SW, int MapLine, int MapColumn)
    {
      bool Mouth = false;
      int DryCornerCount = 0;

      // Counts the corners with no river at all; a delta corner does not count as dry.
      if (NW == CSquare.eRiver.None)
        DryCornerCount++;
      if (SE == CSquare.eRiver.None)
        DryCornerCount++;
      if (SW == CSquare.eRiver.None)
        DryCornerCount++;
      if (NE == CSquare.eRiver.None)
        DryCornerCount++;

      if (NW == CSquare.eRiver.Delta ||
          SE == CSquare.eRiver.Delta ||
          SW == CSquare.eRiver.Delta ||
          NE == CSquare.eRiver.Delta)
        Mouth = true;

      // Reset first so a cell with only None or Delta corners ends as None, and Render skips it.
      RiverCanvas = CRiverCanvasArray.eIndex.None;
      if (NW == CSquare.eRiver.MajorRiver ||
          SE == CSquare.eRiver.MajorRiver ||
          SW == CSquare.eRiver.MajorRiver ||
          NE == CSquare.eRiver.MajorRiver)
      {
        if (Mouth)
          RiverCanvas = CRiverCanvasArray.eIndex.MajorRiver_Delta;
        else
        {
          // Three dry corners means exactly one river corner, which always uses the plain sheet.
          if (DryCornerCount == 3)
            RiverCanvas = CRiverCanvasArray.eIndex.MajorRiver;
          else
          {
            if ((MapLine + MapColumn) % 2 == 0)
              RiverCanvas = CRiverCanvasArray.eIndex.MajorRiver;
            else
              RiverCanvas = CRiverCanvasArray.eIndex.MajorRiver_Delta;
          }
        }
      }
      else
      {
        if (NW == CSquare.eRiver.MinorRiver ||
            SE == CSquare.eRiver.MinorRiver ||
            SW == CSquare.eRiver.MinorRiver ||
            NE == CSquare.eRiver.MinorRiver)
        {
          if (Mouth)
            RiverCanvas = CRiverCanvasArray.eIndex.MinorRiver_Delta;
          else
          {
            if (DryCornerCount == 3)
              RiverCanvas = CRiverCanvasArray.eIndex.MinorRiver;
            else
            {
              if ((MapLine + MapColumn) % 2 == 0)
                RiverCanvas = CRiverCanvasArray.eIndex.MinorRiver;
              else
                RiverCanvas = CRiverCanvasArray.eIndex.MinorRiver_Delta;
            }
          }
        }
      }

      if (RiverCanvas != CRiverCanvasArray.eIndex.None)
      {
        switch (SE)
        {
          case CSquare.eRiver.None:
          case CSquare.eRiver.Delta:
            line = 0;
            break;

          default:
            line = 2;
            break;
        }
        switch (SW)
        {
          case CSquare.eRiver.None:
          case CSquare.eRiver.Delta:
            break;

          default:
            line += 1;
            break;
        }

        switch (NE)
        {
          case CSquare.eRiver.None:
          case CSquare.eRiver.Delta:
            column = 0;
            break;

          default:
            column = 2;
            break;
        }
        switch (NW)
        {
          case CSquare.eRiver.None:
          case CSquare.eRiver.Delta:
            break;

          default:
            column += 1;
            break;
        }
      }
    }

    /// <summary>
    /// Draws at the top-left corner of the cell: x = (columnMap - 1) * SquareHalfWidth, y = lineMap
    /// * SquareHeight - SquareHalfHeight. Odd columns move down half a square, e.g. columnMap 3,
    /// lineMap 2 gives x = 2 * SquareHalfWidth, y = 2 * SquareHeight.
    /// </summary>
    public void Render(ref Graphics graphics, int lineMap, int columnMap, ref CRiverCanvasArray riverCanvasArray)
    {
      if (RiverCanvas == CRiverCanvasArray.eIndex.None) return;

      int x, y;

      x = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
      y = lineMap * CIsoLibrary.SquareHeight - CIsoLibrary.SquareHalfHeight;
      if (columnMap % 2 != 0)
        y += CIsoLibrary.SquareHalfHeight;
      // An empty slot in the sheet is skipped rather than drawn.
      if (riverCanvasArray[RiverCanvas].TilesArray[line, column] != null)
        graphics.DrawImage(riverCanvasArray[RiverCanvas].TilesArray[line, column], x, y);

    }
    #endregion
  }

  /// <summary>
  /// 
  /// SSSV1.0.1
  /// </summary>
  public class CFortificationTile
  {
    /// <summary>
    /// Zero-based sheet index per side, set by SelectSprite; a negative value means that side has
    /// no fortification.
    /// </summary>
    int fortificationCanvas_NW;
    int fortificationCanvas_SW;
    int fortificationCanvas_SE;
    int fortificationCanvas_NE;

    /// <summary>
    /// True when this square has relief and the neighbour on that side also has relief. The sprite
    /// then comes from sheet column 1 instead of 0.
    /// </summary>
    bool Relief_NW = false;
    bool Relief_SW = false;
    bool Relief_SE = false;
    bool Relief_NE = false;

    #region Public
    /// <summary>
    /// Fortification levels are stored 1-based per side, and the -1 turns them into sprite-sheet
    /// indices, so level 0 becomes -1 and is skipped in Render.
    /// </summary>
    public void SelectSprite(CSquare current, CSquare.eRelief NW, CSquare.eRelief NE, CSquare.eRelief SE, CSquare.eRelief SW)
    {
      fortificationCanvas_NW = current.fortificationLevel[(int)CSquare.eBorderPosition.NorthWest] - 1;
      fortificationCanvas_SW = current.fortificationLevel[(int)CSquare.eBorderPosition.SouthWest] - 1;
      fortificationCanvas_SE = current.fortificationLevel[(int)CSquare.eBorderPosition.SouthEast] - 1;
      fortificationCanvas_NE = current.fortificationLevel[(int)CSquare.eBorderPosition.NorthEast] - 1;

      // Flat squares leave all four flags as they are; SetMap creates fresh tiles, so they start
      // false.
      if (current.relief == CSquare.eRelief.None) return;
      if (NW != CSquare.eRelief.None) Relief_NW = true;
      if (NE != CSquare.eRelief.None) Relief_NE = true;
      if (SE != CSquare.eRelief.None) Relief_SE = true;
      if (SW != CSquare.eRelief.None) Relief_SW = true;
    }

    /// <summary>
    /// Draws in two passes chosen by Top: the back sides (NW on sheet row 0, NE on row 1) and the
    /// front sides (SW on row 2, SE on row 3). The grid can then draw mountains, roads and
    /// buildings between them.
    /// </summary>
    public void Render(ref Graphics graphics, int lineMap, int columnMap, bool Top, ref CFortificationCanvasArray fortificationCanvasArray)
    {
      int x, y;
      x = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
      // The fixed 46-pixel lift puts fortification sprites above the cell origin; even columns
      // then move down half a square.
      y = lineMap * CIsoLibrary.SquareHeight - 46;
      if (columnMap % 2 == 0) y += CIsoLibrary.SquareHalfHeight;

      if (Top)
      {
        // Each side is drawn only when its level exists and the sheet holds a sprite for that side
        // and relief variant.
        if (fortificationCanvas_NW >= 0)
          if (fortificationCanvasArray[fortificationCanvas_NW].TilesArray[0, Relief_NW ? 1 : 0] != null)
            graphics.DrawImage(fortificationCanvasArray[fortificationCanvas_NW].TilesArray[0, Relief_NW ? 1 : 0], x, y);

        if (fortificationCanvas_NE >= 0)
          if (fortificationCanvasArray[fortificationCanvas_NE].TilesArray[1, Relief_NE ? 1 : 0] != null)
            graphics.DrawImage(fortificationCanvasArray[fortificationCanvas_NE].TilesArray[1, Relief_NE ? 1 : 0], x, y);
      }
      else
      {
        if (fortificationCanvas_SW >= 0)
          if (fortificationCanvasArray[fortificationCanvas_SW].TilesArray[2, Relief_SW ? 1 : 0] != null)
            graphics.DrawImage(fortificationCanvasArray[fortificationCanvas_SW].TilesArray[2,Relief_SW ? 1 : 0], x, y);

        if (fortificationCanvas_SE >= 0)
          if (fortificationCanvasArray[fortificationCanvas_SE].TilesArray[3, Relief_SE ? 1 : 0] != null)
            graphics.DrawImage(fortificationCanvasArray[fortificationCanvas_SE].TilesArray[3, Relief_SE ? 1 : 0], x, y);
      }
    }
    #endregion
  }

  public class CFarmingTile
  {
    /// <summary>
    /// Sheet row and column chosen from which diagonal neighbours are farmed.
    /// </summary>
    ushort line = 0;
    ushort column = 0;
    CFarmingCanvasArray.eIndex FarmingCanvasType;
    /// <summary>
    /// 1-based farming level of the square; 0 means nothing is drawn.
    /// </summary>
    int farmingLevel = 0;

    #region Public
    /// <summary>
    /// Farmland is only shown on flat land with no vegetation. Otherwise the method returns before
    /// touching farmingLevel, so a fresh tile keeps 0 and Render draws nothing.
    /// </summary>
    public void SelectTileFarming(CSquare square, ushort SW, ushort SE, ushort NE, ushort NW)
    {
      if (square.relief != CSquare.eRelief.None)
        return;
      if (square.vegetation != CSquare.eVegetation.None)
        return;
      if (square.Land == false)
        return;

      farmingLevel = square.farmingLevel;
      // Only grassland, desert and plain have farming sheets; any other background keeps the
      // previous FarmingCanvasType.
      if (square.background == CSquare.eBackground.Grassland)
        FarmingCanvasType = CFarmingCanvasArray.eIndex.Grassland;
      else if (square.background == CSquare.eBackground.Desert)
        FarmingCanvasType = CFarmingCanvasArray.eIndex.Desert;
      else if (square.background == CSquare.eBackground.Plain)
        FarmingCanvasType = CFarmingCanvasArray.eIndex.Plains;

      if (farmingLevel != 0)
      {
        // Dessus
        if (SW == 0 && SE == 0)
          line = 0;
        else
          if (SW != 0 && SE == 0)
            line = 1;
          else
            if (SW == 0 && SE != 0)
              line = 2;
            else
              if (SW != 0 && SE != 0)
                line = 3;

        // Dessous
        if (NW == 0 && NE == 0)
          column = 0;
        else
          if (NW != 0 && NE == 0)
            column = 1;
          else
            if (NW == 0 && NE != 0)
              column = 2;
            else
              if (NW != 0 && NE != 0)
                column = 3;
      }
    }

    public void Render(ref Graphics graphics, int lineMap, int columnMap, ref CFarmingCanvasArray farmingCanvasArray)
    {
      if (farmingLevel == 0) return;

      int x, y;
      int yOffset = 4;

      x = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
      // Farming, building, village and road sprites share this position: 4 pixels higher than the
      // cell origin, with even columns moved down half a square.
      y = lineMap * CIsoLibrary.SquareHeight - yOffset - CIsoLibrary.SquareHalfHeight;

      if (columnMap % 2 == 0) y += CIsoLibrary.SquareHalfHeight;
      // farmingLevel - 1 picks the zero-based level sheet, and FarmingCanvasType picks the
      // background variant within it.
      if (farmingCanvasArray[farmingLevel - 1, FarmingCanvasType].TilesArray[line, column] != null)
          graphics.DrawImage(farmingCanvasArray[farmingLevel - 1, FarmingCanvasType].TilesArray[line, column], x, y);
    }
    #endregion
  }

  public class CBuildingTile
  {
    /// <summary>
    /// Kind of structure shown on the square; None means Render draws nothing.
    /// </summary>
    public CBuildingCanvasArray.eType BuildingType = CBuildingCanvasArray.eType.None;
    /// <summary>
    /// Zero-based index within the sheet of that structure kind, derived from its level.
    /// </summary>
    public ushort BuildingCanvas = 0;

    #region Public
    /// <summary>
    /// Only one structure is shown per square, taken in a fixed priority. On water, a platform
    /// beats a harbour, and a harbour needs a Coast background. On land the order is colony,
    /// airbase (flat and without vegetation), fortress, outpost, then mine.
    /// </summary>
    public void SelectTileBuilding(CSquare square)
    {
      BuildingType = CBuildingCanvasArray.eType.None;

      if (square.Land == false)
      {
        if (square.plateformLevel > 0)
        {
          BuildingType = CBuildingCanvasArray.eType.Plateform;
          BuildingCanvas = square.plateformLevel;
        }
        else if ((square.harbourLevel > 0) && (square.background == CSquare.eBackground.Coast))
        {
          BuildingType = CBuildingCanvasArray.eType.Harbour;
          BuildingCanvas = square.harbourLevel;
        }
      }
      else if (square.colonyLevel > 0)
      {
        BuildingType = CBuildingCanvasArray.eType.Colony;
        BuildingCanvas = square.colonyLevel;
      }
      else if ((square.airbaseLevel > 0) && (square.relief == CSquare.eRelief.None) && (square.vegetation == CSquare.eVegetation.None))
      {
        BuildingType = CBuildingCanvasArray.eType.Airbase;
        BuildingCanvas = square.airbaseLevel;
      }
      else if (square.fortressLevel > 0)
      {
        BuildingType = CBuildingCanvasArray.eType.Fortress;
        BuildingCanvas = square.fortressLevel;
      }
      else if (square.outpostLevel > 0)
      {
        BuildingType = CBuildingCanvasArray.eType.Outpost;
        BuildingCanvas = square.outpostLevel;
      }
      else if (square.mineLevel > 0)
      {
        BuildingType = CBuildingCanvasArray.eType.Mine;
        BuildingCanvas = square.mineLevel;
      }

      // Levels are 1-based, so e.g. colonyLevel 2 becomes sprite index 1.
      if (BuildingType != CBuildingCanvasArray.eType.None)
        BuildingCanvas--;
    }

    public void Render(ref Graphics graphics, int lineMap, int columnMap, ref CBuildingCanvasArray buildingCanvasArray)
    {
      int x, y;
      int yOffset = 4;

      if (BuildingType == CBuildingCanvasArray.eType.None) return;

      // The position is only computed when the sheet has a sprite for this kind and level.
      if (buildingCanvasArray[BuildingType, BuildingCanvas].Tile != null)
      {
        x = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
        y = lineMap * CIsoLibrary.SquareHeight - yOffset - CIsoLibrary.SquareHalfHeight;
        if (columnMap % 2 == 0) y += CIsoLibrary.SquareHalfHeight;
        graphics.DrawImage(buildingCanvasArray[BuildingType, BuildingCanvas].Tile, x, y);
      }
    }
    #endregion
  }

  public class CVillageTile
  {
    /// <summary>
    /// Village sheet row (level) and column (variant).
    /// </summary>
    ushort line = 0;
    ushort column = 0;
    public CVillagesCanvasArray.eIndex VillageCanvas = CVillagesCanvasArray.eIndex.None;

    #region Public
    /// <summary>
    /// The village flags are tested in a fixed order and each later match overwrites the earlier
    /// one. If several are set, the last one tested wins, e.g. Mediterranean over Asian.
    /// </summary>
    public void SelectTileVillage(CSquare square, int MapLine, int MapColumn)
    {
      VillageCanvas = CVillagesCanvasArray.eIndex.None;
      if (square.Land == false) return;

      if (square.AmericanVillage)
        VillageCanvas = CVillagesCanvasArray.eIndex.American;
      if (square.ArabVillage)
        VillageCanvas = CVillagesCanvasArray.eIndex.Arab;
      if (square.AsianVillage)
        VillageCanvas = CVillagesCanvasArray.eIndex.Asian;
      if (square.EuropeanVillage)
        VillageCanvas = CVillagesCanvasArray.eIndex.European;
      if (square.MediterraneanVillage)
        VillageCanvas = CVillagesCanvasArray.eIndex.Mediterranean;

      if (VillageCanvas != CVillagesCanvasArray.eIndex.None)
      {
        // VillageLevel is 1-based, so level 1 uses sheet row 0.
        line = (ushort)(square.VillageLevel - 1);
        column = (ushort)((MapLine * MapColumn) % 8);
      }
    }

    public void Render(ref Graphics graphics, int lineMap, int columnMap, ref CVillagesCanvasArray villageCanvasArray)
    {
      int x = 0, y = 0;
      int yOffset = 4;

      if (VillageCanvas == CVillagesCanvasArray.eIndex.None)
        return;

      x = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
      y = lineMap * CIsoLibrary.SquareHeight - yOffset - CIsoLibrary.SquareHalfHeight;

      if (columnMap % 2 == 0) 
        y += CIsoLibrary.SquareHalfHeight;
      // Unlike the other layers, the sprite is drawn without a null check.
      graphics.DrawImage(villageCanvasArray[VillageCanvas].TilesArray[line,column], x, y);
    }
    #endregion
  }

  public class CRoadTile
  {
    /// <summary>
    /// One entry per road level, holding that level (1-based) when at least one direction carries
    /// it, else 0.
    /// </summary>
    public ushort[] RoadLevel = new ushort[RoadRules.RoadLevelArray.Count];
    ushort[] line = new ushort[RoadRules.RoadLevelArray.Count];
    ushort[] column = new ushort[RoadRules.RoadLevelArray.Count];
    #region Public
    /// <summary>
    /// For each road level, marks the directions (CIsoLibrary.Direction order, roads holding
    /// 1-based levels) whose road is of that level: N, NE, E and SE give the sheet line (bits 1, 2,
    /// 4, 8), S, SW, W and NW the column. A level with no road keeps RoadLevel 0.
    /// </summary>
    public void SelectTileRoad(CSquare square)
    {
      for (int i = 0; i < RoadLevel.Length; i++)
      {
        RoadLevel[i] = 0;
        line[i] = column[i] = 0;
        for (int d = 0; d < 8; d++)
        {
          if (square.roads[d] != i + 1) continue;
          RoadLevel[i] = (ushort)(i + 1);
          if (d < 4) line[i] |= (ushort)(1 << d);
          else column[i] |= (ushort)(1 << (d - 4));
        }
      }
    }

    public void Render(ref Graphics graphics, int lineMap, int columnMap, ref CRoadCanvasArray roadCanvasArray)
    {
      int x, y;
      int yOffset = 4;
      x = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
      y = lineMap * CIsoLibrary.SquareHeight - yOffset - CIsoLibrary.SquareHalfHeight;

      if (columnMap % 2 == 0) y += CIsoLibrary.SquareHalfHeight;

      // Levels are drawn in ascending order, so a higher road level is painted over a lower one in
      // the same cell.
      for (int i = 0; i < RoadRules.RoadLevelArray.Count; i++)
      {
        if (RoadLevel[i] == 0) continue;

        if (roadCanvasArray[i].TilesArray[line[i], column[i]] != null)
          graphics.DrawImage(roadCanvasArray[i].TilesArray[line[i], column[i]], x, y);
      }
    }
    #endregion
  }

  /// <summary>
  /// Affichage du fond de carte
  /// Background (Grassland, Plain, Desert,...)
  /// Gère les contours
  /// </summary>
  public class CBackgroundTileGrid
  {
    #region Attribute
    /// <summary>
    /// Background sprite sheets, shared by every tile of this grid.
    /// </summary>
    CBackgroundCanvasArray backgroundCanvasArray = new CBackgroundCanvasArray();

    /// <summary>
    /// Indexed [view row, view column], not by map position; sized by ViewSize in SetMap.
    /// </summary>
    public CBackgroundTile[,] TileArray;
    protected Size gridSize;
    protected Size viewSize;
    protected Point viewPoint;
    #endregion

    #region Accessor
    public Size GridSize
    {
      get { return gridSize; }
    }
    public Size ViewSize
    {
      get { return viewSize; }
      set { viewSize = value; }
    }
    public Point ViewPoint
    {
      get { return viewPoint; }
      set { viewPoint = value; }
    }
    #endregion

    #region Public
    /// <summary>
    /// Crée la grille à partir de la carte
    /// </summary>
    /// <param name="worldMap">Données de la carte</param>
    public void SetMap(ref CWorldMap worldMap)
    {
      gridSize = worldMap.MapSize;
      // ViewSize must already be set: it fixes the array size here and the loop bounds in Render.
      this.TileArray = new CBackgroundTile[ViewSize.Height, ViewSize.Width];

      #region Initialise Tiles
      for (int h = 0; h < ViewSize.Height; h++)
        for (int w = 0; w < ViewSize.Width; w++)
          this.TileArray[h, w] = new CBackgroundTile();
      #endregion

      #region Create Tiles
      // Maps each view cell to a map square and chooses its background from the four side
      // neighbours. Neighbours off the map count as Outside.
      for (int h = 0; h < ViewSize.Height; h++)
      {
        int row = h + this.viewPoint.Y;   //current position on map
        // The map wraps vertically once, so a row just past the bottom comes back from the top.
        if (row >= gridSize.Height) row -= gridSize.Height;
        for (int w = 0; w < ViewSize.Width; w++)
        {
          // ViewPoint.X counts pairs of columns. E.g. width 80, X 35, w 15 gives 85, which wraps
          // to 5.
          int column = w + this.viewPoint.X * 2; //current position on map
          if (column >= gridSize.Width) column -= gridSize.Width;
          Point pos = new Point(column, row);

          // A single wrap cannot fix values more than one map size out; those cells keep a default
          // tile.
          if (row < gridSize.Height && column < gridSize.Width)
          {
            CSquare.eBackground TopBackground;
            CSquare.eBackground LeftBackground;
            CSquare.eBackground RightBackground;
            CSquare.eBackground BottomBackground;
            Point d;

            d = CIsoLibrary.GetTop(pos);
            TopBackground = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            d = CIsoLibrary.GetLeft(pos);
            LeftBackground = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            d = CIsoLibrary.GetRight(pos);
            RightBackground = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            d = CIsoLibrary.GetBottom(pos);
            BottomBackground = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;

            // The tile receives the map row and column for its own variant choice.
            this.TileArray[h, w].SelectTileBackground(LeftBackground, RightBackground, TopBackground, BottomBackground, row, column);
          }
        }
      }
      #endregion
    }

    /// <summary>
    /// Affichage
    /// </summary>
    public void Render(Graphics graphics)
    {
      #region Background
      // Tiles get view coordinates, so the picture always starts at the top-left of the view,
      // whatever ViewPoint is.
      for (int h = 0; h < ViewSize.Height; h++)
        for (int w = 0; w < ViewSize.Width; w ++)
          this.TileArray[h, w].Render(ref graphics, h, w, ref backgroundCanvasArray);
      #endregion
    }
    #endregion
  }

  /// <summary>
  /// Surimpression relief et rivière sur toile de fond
  /// </summary>
  public class CForegroundTileGrid
  {
    #region Attribute
    /// <summary>
    /// One set of sprite sheets per overlay layer, held for the life of the grid and passed by
    /// reference to every tile Render.
    /// </summary>
    CReliefCanvasArray reliefCanvasArray = new CReliefCanvasArray();
    CRiverCanvasArray riverCanvasArray = new CRiverCanvasArray();
    CFortificationCanvasArray fortificationCanvasArray = new CFortificationCanvasArray();
    CFarmingCanvasArray farmingCanvasArray = new CFarmingCanvasArray();
    CBuildingCanvasArray buildingCanvasArray = new CBuildingCanvasArray();
    CVillagesCanvasArray villagesCanvasArray = new CVillagesCanvasArray();
    CRoadCanvasArray roadCanvasArray = new CRoadCanvasArray();

    /// <summary>
    /// All layer arrays are indexed [view row, view column] and sized by ViewSize in SetMap.
    /// </summary>
    public CReliefTile[,] ReliefTileArray;
    public CRiverTile[,] RiverTileArray;
    public CFortificationTile[,] FortificationTileArray;
    public CFarmingTile[,] FarmingTileArray;
    public CBuildingTile[,] BuildingTileArray;
    public CVillageTile[,] VillageTileArray;
    public CRoadTile[,] RoadTileArray;

    protected Size gridSize;
    protected Size viewSize;
    protected Point viewPoint;
    #endregion

    #region Accessor
    public Size GridSize
    {
      get { return gridSize; }
    }
    public Size ViewSize
    {
      get { return viewSize; }
      set { viewSize = value; }
    }
    public Point ViewPoint
    {
      get { return viewPoint; }
      set { viewPoint = value; }
    }
    #endregion

    #region Public
    /// <summary>
    /// Crée la grille à partir de la carte
    /// </summary>
    /// <param name="worldMap">Données de la carte</param>
    public void SetMap(ref CWorldMap worldMap)
    {
      // Fills the layers in three passes over the view: relief and fortification, then rivers,
      // then farming, buildings, villages and roads.
      gridSize = worldMap.MapSize;
      this.ReliefTileArray = new CReliefTile[ViewSize.Height, ViewSize.Width];
      this.RiverTileArray = new CRiverTile[ViewSize.Height, ViewSize.Width];
      this.FortificationTileArray = new CFortificationTile[ViewSize.Height, ViewSize.Width];
      this.FarmingTileArray = new CFarmingTile[ViewSize.Height, ViewSize.Width];
      this.BuildingTileArray = new CBuildingTile[ViewSize.Height, ViewSize.Width];
      this.VillageTileArray = new CVillageTile[ViewSize.Height, ViewSize.Width];
      this.RoadTileArray = new CRoadTile[ViewSize.Height, ViewSize.Width];
      #region Initialise Tiles
      for (int h = 0; h < ViewSize.Height; h++)
        for (int w = 0; w < ViewSize.Width; w++)
        {
          this.ReliefTileArray[h, w] = new CReliefTile();
          this.RiverTileArray[h, w] = new CRiverTile();
          this.FortificationTileArray[h, w] = new CFortificationTile();
          this.FarmingTileArray[h, w] = new CFarmingTile();
          this.BuildingTileArray[h, w] = new CBuildingTile();
          this.VillageTileArray[h, w] = new CVillageTile();
          this.RoadTileArray[h, w] = new CRoadTile();
        }
      #endregion

      #region Create Tiles
      for (int h = 0; h < ViewSize.Height; h++)
      {
        // Unlike the background grid, rows are not wrapped here, so rows past the bottom of the
        // map are skipped and keep default tiles.
        int row = h + this.viewPoint.Y;
        for (int w = 0; w < ViewSize.Width; w++)
        {
          // Columns wrap once around the map width, with ViewPoint.X counting pairs of columns as
          // in the background grid.
          int column = w + this.viewPoint.X * 2;
          if (column >= gridSize.Width) column -= gridSize.Width;

          if (row < gridSize.Height && column < gridSize.Width)
          {
            Point pos = new Point(column, row);
            Point d;
            CSquare.eRelief SW, SE, NW, NE;
            CSquare.eBackground TopBg, LeftBg, RightBg, BottomBg;
            bool Coast;

            // Diagonal neighbours give the relief on each side; a neighbour off the map counts as
            // flat.
            d = CIsoLibrary.GetSW(pos);
            SW = CIsoLibrary.Error(d) ? CSquare.eRelief.None : worldMap.GetSquare(d).relief;
            
            d = CIsoLibrary.GetSE(pos);
            SE = CIsoLibrary.Error(d) ? CSquare.eRelief.None : worldMap.GetSquare(d).relief;
            
            d = CIsoLibrary.GetNW(pos);
            NW = CIsoLibrary.Error(d) ? CSquare.eRelief.None : worldMap.GetSquare(d).relief;
            
            d = CIsoLibrary.GetNE(pos);
            NE = CIsoLibrary.Error(d) ? CSquare.eRelief.None : worldMap.GetSquare(d).relief;
            
            // Side neighbours give the background, with Outside off the map; these are used only
            // to decide Coast.
            d = CIsoLibrary.GetTop(pos);
            TopBg = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            d = CIsoLibrary.GetLeft(pos);
            LeftBg = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            d = CIsoLibrary.GetRight(pos);
            RightBg = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            d = CIsoLibrary.GetBottom(pos);
            BottomBg = CIsoLibrary.Error(d) ? CSquare.eBackground.Outside : worldMap.GetSquare(d).background;
            
            // The square counts as coastal when any of its four side neighbours has a Coast
            // background.
            Coast = (BottomBg == CSquare.eBackground.Coast || LeftBg == CSquare.eBackground.Coast ||
                    RightBg == CSquare.eBackground.Coast || TopBg == CSquare.eBackground.Coast);

            // Annule les reliefs qui ont une rivière dessus
            if (worldMap.GetSquare(pos).river[(int)CSquare.eBorderPosition.NorthWest] != CSquare.eRiver.None) NW = CSquare.eRelief.None;
            // Relief on a side that carries a river is dropped so the river is not covered by
            // relief edges.
            if (worldMap.GetSquare(pos).river[(int)CSquare.eBorderPosition.NorthEast] != CSquare.eRiver.None) NE = CSquare.eRelief.None;
            if (worldMap.GetSquare(pos).river[(int)CSquare.eBorderPosition.SouthWest] != CSquare.eRiver.None) SW = CSquare.eRelief.None;
            if (worldMap.GetSquare(pos).river[(int)CSquare.eBorderPosition.SouthEast] != CSquare.eRiver.None) SE = CSquare.eRelief.None;


            #region relief
            // Relief is chosen from the square's own background, relief and vegetation. It also
            // receives the neighbour relief after the river sides were cleared.
            this.ReliefTileArray[h, w].SelectTileRelief(worldMap.SquareArray[row, column].background,
                                                    worldMap.SquareArray[row, column].relief,
                                                    worldMap.SquareArray[row, column].vegetation,
                                                    SW, SE, NE, NW, Coast, row,
                                                    column);
            #endregion

            #region fortification
            // Fortification receives the same cleared neighbour relief, so a side with a river
            // never uses the relief variant.
            this.FortificationTileArray[h, w].SelectSprite(worldMap.GetSquare(pos), NW, NE, SE, SW);
            #endregion
          }
        }
      }
      #endregion

      #region Create Tiles
      for (int h = 0; h < ViewSize.Height; h++)
      {
        int lineMap = h + viewPoint.Y;   //current position on map
        for (int w = 0; w < ViewSize.Width; w ++)
        {
          int columnMap = w + viewPoint.X * 2; //current position on map
          if (columnMap >= gridSize.Width) columnMap -= gridSize.Width;

          if (lineMap < gridSize.Height && columnMap < gridSize.Width)
          {
            #region river
            CSquare SquareL, SquareR;
            CSquare.eRiver TopLeft, TopRight, BottomRight, BottomLeft;

            // River corners sit between two squares. In odd columns they are read from the current
            // square and the one below; in even columns from the one above and the current one.
            if (columnMap % 2 != 0)
            {
              SquareL = worldMap.SquareArray[lineMap, columnMap];
              // On the last two map rows SquareR is null and the right-hand corners count as dry.
              SquareR = lineMap >= gridSize.Height - 2 ? null : worldMap.SquareArray[lineMap + 1, columnMap];
            }
            else
            {
              // On the first map row there is no square above, so the left-hand corners count as
              // dry.
              SquareL = lineMap <= 0 ? null : worldMap.SquareArray[lineMap - 1, columnMap];
              SquareR = lineMap >= gridSize.Height - 1 ? null : worldMap.SquareArray[lineMap, columnMap];
            }
            if (SquareL != null)
            {
              TopLeft = SquareL.river[(int)CSquare.eBorderPosition.SouthWest];
              BottomLeft = SquareL.river[(int)CSquare.eBorderPosition.SouthEast];
            }
            else
              TopLeft = BottomLeft = CSquare.eRiver.None;
            if (SquareR != null)
            {
              BottomRight = SquareR.river[(int)CSquare.eBorderPosition.NorthWest];
              TopRight = SquareR.river[(int)CSquare.eBorderPosition.NorthEast];
            }
            else
              TopRight = BottomRight = CSquare.eRiver.None;

            // The corners are passed in the order SelectTile takes NW, NE, SE, SW: TopLeft,
            // BottomLeft, TopRight, BottomRight.
            RiverTileArray[h, w].SelectTile(TopLeft, BottomLeft, TopRight, BottomRight, lineMap, columnMap);
            #endregion
          }
        }
      }
      #endregion

      #region Create Tiles
      for (int h = 0; h < ViewSize.Height; h++)
      {
        int row = h + viewPoint.Y;   //current position on map
        for (int w = 0; w < ViewSize.Width; w ++)
        {
          int column = w + viewPoint.X * 2; //current position on map
          if (column >= gridSize.Width) column -= gridSize.Width;
          Point pos = new Point(column, row);

          if (row < gridSize.Height && column < gridSize.Width)
          {
            ushort SW, SE, NE, NW;
            Point d;

            #region Farming
            // Neighbour farming levels decide the farmland edge pieces; off-map neighbours count
            // as unfarmed.
            d = CIsoLibrary.GetSW(pos);
            SW = CIsoLibrary.Error(d) ? (ushort)0 : worldMap.GetSquare(d).farmingLevel;
            
            d = CIsoLibrary.GetSE(pos);
            SE = CIsoLibrary.Error(d) ? (ushort)0 : worldMap.GetSquare(d).farmingLevel;
            
            d = CIsoLibrary.GetNW(pos);
            NW = CIsoLibrary.Error(d) ? (ushort)0 : worldMap.GetSquare(d).farmingLevel;
            
            d = CIsoLibrary.GetNE(pos);
            NE = CIsoLibrary.Error(d) ? (ushort)0 : worldMap.GetSquare(d).farmingLevel;

            // Farming and buildings both read only the square itself, apart from the four farming
            // neighbours passed in.
            this.FarmingTileArray[h, w].SelectTileFarming(worldMap.GetSquare(pos), SW, SE, NE, NW);
            this.BuildingTileArray[h, w].SelectTileBuilding(worldMap.GetSquare(pos));
            #endregion

            #region Villages
            this.VillageTileArray[h, w].SelectTileVillage(worldMap.GetSquare(pos), row, column);
            #endregion

            #region Roads
            this.RoadTileArray[h, w].SelectTileRoad(worldMap.GetSquare(pos));
            #endregion
          }
        }
      }
      #endregion
    }

    /// <summary>
    /// Affichage
    /// </summary>
    public void Render(Graphics graphics)
    {
      #region Farming level 1 and relief on top
      // First pass, drawn under everything else: flat relief and farmland, odd view columns first
      // and then even ones in each row. Mountains are held back for the second pass.
      for (int h = 0; h < viewSize.Height; h++)
      {
        for (int w = 1; w < viewSize.Width; w += 2)
        {
          if (!this.ReliefTileArray[h, w].IsMountain())
            this.ReliefTileArray[h, w].Render(ref graphics, h, w, ref reliefCanvasArray);
          this.FarmingTileArray[h, w].Render(ref graphics, h, w, ref farmingCanvasArray);
        }

        // Par dessous
        for (int w = 0; w < viewSize.Width; w += 2)
        {
          if (!this.ReliefTileArray[h, w].IsMountain())
            this.ReliefTileArray[h, w].Render(ref graphics, h, w, ref reliefCanvasArray);
          this.FarmingTileArray[h, w].Render(ref graphics, h, w, ref farmingCanvasArray);
        }
      }
      #endregion
      
      #region Affichage des reliefs
      // Second pass, in painter's order per cell: river, back fortification sides, mountain, road,
      // building, village, then front fortification sides. Each later layer covers the earlier
      // ones.
      for (int h = 0; h < viewSize.Height; h++)
      {
        for (int w = 1; w < viewSize.Width; w += 2)
        {
          // For odd w the river drawn is the one of the cell to its left (w - 1); in the even loop
          // below it is the cell to its right (w + 1).
          this.RiverTileArray[h, w-1].Render(ref graphics, h, w-1, ref riverCanvasArray);

          this.FortificationTileArray[h, w].Render(ref graphics, h, w, true, ref fortificationCanvasArray);

          if (this.ReliefTileArray[h, w].IsMountain())
            this.ReliefTileArray[h, w].Render(ref graphics, h, w, ref reliefCanvasArray);

          this.RoadTileArray[h, w].Render(ref graphics, h, w, ref roadCanvasArray);
          this.BuildingTileArray[h, w].Render(ref graphics, h, w, ref buildingCanvasArray);
          this.VillageTileArray[h, w].Render(ref graphics, h, w, ref villagesCanvasArray);
          // Front fortification sides come last so they cover the mountain, road and structures of
          // the same cell.
          this.FortificationTileArray[h, w].Render(ref graphics, h, w, false, ref fortificationCanvasArray);
        }

        for (int w = 0; w < viewSize.Width; w += 2)
        {
          this.RiverTileArray[h, w + 1].Render(ref graphics, h, w + 1, ref riverCanvasArray);

          this.FortificationTileArray[h, w].Render(ref graphics, h, w, true, ref fortificationCanvasArray);

          if (this.ReliefTileArray[h, w].IsMountain())
            this.ReliefTileArray[h, w].Render(ref graphics, h, w, ref reliefCanvasArray);

          this.RoadTileArray[h, w].Render(ref graphics, h, w, ref roadCanvasArray);
          this.BuildingTileArray[h, w].Render(ref graphics, h, w, ref buildingCanvasArray);
          this.VillageTileArray[h, w].Render(ref graphics, h, w, ref villagesCanvasArray);
          this.FortificationTileArray[h, w].Render(ref graphics, h, w, false, ref fortificationCanvasArray);
        }
      }
      #endregion
    }
    #endregion
  }
}
