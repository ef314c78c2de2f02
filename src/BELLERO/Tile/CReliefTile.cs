/*
 * Chooses and draws the overlay drawn above a square's ground: hills, mountains, volcanoes or high
 * mountains, or else forest, jungle, marsh or swamp. SelectTileRelief sets ReliefCanvas from the
 * square's relief, ground and vegetation. For relief overlays it picks the sprite row and column
 * from the neighbouring reliefs; for vegetation overlays it uses the coast flag and the map
 * position. Render skips squares left at None and raises relief sprites above the ground grid.
 */
using BELLERO.Map;

namespace BELLERO.Tile
{
	public class CReliefTile
	{
		/// <summary>
		/// None means the square has no overlay, and Render then draws nothing.
		/// </summary>
		public CReliefCanvasArray.eIndex ReliefCanvas;
		/// <summary>
		/// Row and column inside the chosen canvas; every path that sets them keeps both in 0 to 3,
		/// and they are left unchanged when ReliefCanvas ends up None.
		/// </summary>
		ushort line = 0, column = 0;

		/// <summary>
		/// Relief canvases up to Volcano_Tundra_Forest are treated as mountain-type overlays. This
		/// depends on the order of CReliefCanvasArray.eIndex.
		/// </summary>
		public bool IsMountain()
		{
			return (ReliefCanvas <= CReliefCanvasArray.eIndex.Volcano_Tundra_Forest && ReliefCanvas != CReliefCanvasArray.eIndex.None);
		}

		/// <summary>
		/// Resets ReliefCanvas, then tests relief first; vegetation alone is used only when the
		/// relief branch leaves None, as on flat land or on a ground that no relief canvas covers.
		/// SW, SE, NE and NW are the reliefs of the neighbours, and only whether each is None
		/// matters.
		/// </summary>
		public void SelectTileRelief(CSquare.eBackground background, CSquare.eRelief relief, CSquare.eVegetation vegetation, CSquare.eRelief SW, CSquare.eRelief SE, CSquare.eRelief NE, CSquare.eRelief NW, bool Coast, int MapLine, int MapColumn)
		{
			ReliefCanvas = CReliefCanvasArray.eIndex.None;

			if (relief == CSquare.eRelief.Hill)
			{
				if (background == CSquare.eBackground.Grassland)
				{
					if (vegetation == CSquare.eVegetation.Forest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Grassland_Forest;
					else if (vegetation == CSquare.eVegetation.PineForest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Grassland_PineForest;
					else if (vegetation == CSquare.eVegetation.Jungle)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Grassland_Jungle;
					else
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Grassland;
				}
				else 
				if (background == CSquare.eBackground.Tundra)
				{
					// Tundra hills have no jungle sprite, so jungle falls back to the forest one.
					if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.Jungle)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Tundra_Forest;
					else if (vegetation == CSquare.eVegetation.PineForest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Tundra_PineForest;
					else
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Tundra;
				}
				else 
				if (background == CSquare.eBackground.Plain)
				{
					if (vegetation == CSquare.eVegetation.Forest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Plain_Forest;
					else if (vegetation == CSquare.eVegetation.PineForest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Plain_PineForest;
					else
						ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Plain;
				}
				else 
				if (background == CSquare.eBackground.Desert)
				{
					// Desert hills ignore vegetation.
					ReliefCanvas = CReliefCanvasArray.eIndex.Hills_Desert;
				}
			}
			else
				if (relief == CSquare.eRelief.Mountain)
				{
					if (background == CSquare.eBackground.Grassland)
					{
						// Grassland mountains use one forest sprite for both forest and pine
						// forest.
						if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.PineForest)
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Grassland_Forest;
						else if (vegetation == CSquare.eVegetation.Jungle)
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Grassland_Jungle;
						else
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Grassland;
					}
					if (background == CSquare.eBackground.Plain)
					{
						if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.PineForest || vegetation == CSquare.eVegetation.Jungle)
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Plain_Forest;
						else
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Plain;
					}
					if (background == CSquare.eBackground.Tundra)
					{
						if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.PineForest || vegetation == CSquare.eVegetation.Jungle)
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Tundra_Forest;
						else
							ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Tundra;
					}
					if (background == CSquare.eBackground.Desert)
					{
						ReliefCanvas = CReliefCanvasArray.eIndex.Mountains_Desert;
					}
				}
				else 
					if (relief == CSquare.eRelief.Volcano)
					{
						if (background == CSquare.eBackground.Grassland)
						{
							if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.PineForest)
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Grassland_Forest;
							else if (vegetation == CSquare.eVegetation.Jungle)
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Grassland_Jungle;
							else
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Grassland;
						}
						if (background == CSquare.eBackground.Plain)
						{
							if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.PineForest || vegetation == CSquare.eVegetation.Jungle)
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Plain_Forest;
							else
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Plain;
						}
						if (background == CSquare.eBackground.Tundra)
						{
							if (vegetation == CSquare.eVegetation.Forest || vegetation == CSquare.eVegetation.PineForest || vegetation == CSquare.eVegetation.Jungle)
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Tundra_Forest;
							else
								ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Tundra;
						}
						if (background == CSquare.eBackground.Desert)
						{
							ReliefCanvas = CReliefCanvasArray.eIndex.Volcano_Desert;
						}
					}
					else
						if (relief == CSquare.eRelief.HighMountain)
						{
							// High mountains ignore vegetation; grounds other than these four
							// leave None.
							if (background == CSquare.eBackground.Grassland)
								ReliefCanvas = CReliefCanvasArray.eIndex.HighMountains_Grassland;
							if (background == CSquare.eBackground.Plain)
								ReliefCanvas = CReliefCanvasArray.eIndex.HighMountains_Plain;
							if (background == CSquare.eBackground.Tundra)
								ReliefCanvas = CReliefCanvasArray.eIndex.HighMountains_Tundra;
							if (background == CSquare.eBackground.Desert)
								ReliefCanvas = CReliefCanvasArray.eIndex.HighMountains_Desert;
						}

			if (ReliefCanvas != CReliefCanvasArray.eIndex.None)
			{
				if (SW == CSquare.eRelief.None && SE == CSquare.eRelief.None)
					line = 0;
				else if (SW != CSquare.eRelief.None && SE == CSquare.eRelief.None)
					line = 1;
				else if (SW == CSquare.eRelief.None && SE != CSquare.eRelief.None)
					line = 2;
				else if (SW != CSquare.eRelief.None && SE != CSquare.eRelief.None)
					line = 3;

				if (NW == CSquare.eRelief.None && NE == CSquare.eRelief.None)
					column = 0;
				else if (NW != CSquare.eRelief.None && NE == CSquare.eRelief.None)
					column = 1;
				else if (NW == CSquare.eRelief.None && NE != CSquare.eRelief.None)
					column = 2;
				else if (NW != CSquare.eRelief.None && NE != CSquare.eRelief.None)
					column = 3;
			}
			else
			{
				// Flat overlays: only grassland, plain and tundra have forest, marsh or swamp
				// sprites, and any other vegetation or ground leaves None.
				if (background == CSquare.eBackground.Grassland)
				{
					if (vegetation == CSquare.eVegetation.Forest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Grassland_Forest;
					else if (vegetation == CSquare.eVegetation.PineForest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Grassland_PineForest;
					else if (vegetation == CSquare.eVegetation.Jungle)
						ReliefCanvas = CReliefCanvasArray.eIndex.Grassland_Jungle;
					else if (vegetation == CSquare.eVegetation.Marsh)
						ReliefCanvas = CReliefCanvasArray.eIndex.Marsh;
					else if (vegetation == CSquare.eVegetation.Swamp)
						ReliefCanvas = CReliefCanvasArray.eIndex.Swamp;
				}
				if (background == CSquare.eBackground.Plain)
				{
					if (vegetation == CSquare.eVegetation.Forest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Plain_Forest;
					else if (vegetation == CSquare.eVegetation.PineForest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Grassland_PineForest;
					else if (vegetation == CSquare.eVegetation.Marsh)
						ReliefCanvas = CReliefCanvasArray.eIndex.Marsh;
					else if (vegetation == CSquare.eVegetation.Swamp)
						ReliefCanvas = CReliefCanvasArray.eIndex.Swamp;
				}
				if (background == CSquare.eBackground.Tundra)
				{
					if (vegetation == CSquare.eVegetation.Forest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Tundra_Forest;
					else if (vegetation == CSquare.eVegetation.PineForest)
						ReliefCanvas = CReliefCanvasArray.eIndex.Tundra_PineForest;
					else if (vegetation == CSquare.eVegetation.Marsh)
						ReliefCanvas = CReliefCanvasArray.eIndex.Marsh;
					else if (vegetation == CSquare.eVegetation.Swamp)
						ReliefCanvas = CReliefCanvasArray.eIndex.Swamp;
				}
				if (ReliefCanvas != CReliefCanvasArray.eIndex.None)
				{
					// Coastal squares use rows 2 and 3, alternating on the parity of MapLine +
					// MapColumn; inland squares use rows 0 and 1 by the parity of MapLine alone.
					if (Coast)
					{
						if ((MapLine + MapColumn) % 2 == 0)
							line = 2;
						else
							line = 3;
					}
					else
						if (MapLine % 2 == 0)
						line = 0;
					else
						line = 1;
					column = (ushort)((MapLine + MapColumn) % 4);
				}
	
			}
		}

		public void Render(ref System.Drawing.Graphics graphics, int lineMap, int columnMap,
			ref CReliefCanvasArray reliefCanvasArray)
		{
			// Squares with no overlay draw nothing.
			if (ReliefCanvas == CReliefCanvasArray.eIndex.None)
				return;

			// Sprites from Mountains_Grassland on are raised 20 pixels instead of 4, which depends
			// on the eIndex order.
			int yOffset = 4;
			if (ReliefCanvas >= CReliefCanvasArray.eIndex.Mountains_Grassland)
				yOffset = 20;

			// Uses the same 64-pixel grid as the ground tile, but here the 32-pixel drop applies
			// to even columns. For example, line 2, column 4 with yOffset = 20 gives x = 192 and y = 128
			// - 20 - 32 + 32 = 108.
			int PosX = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
			int PosY = lineMap * CIsoLibrary.SquareHeight - yOffset - CIsoLibrary.SquareHalfHeight;
			if (columnMap % 2 == 0)
				PosY += CIsoLibrary.SquareHalfHeight;

			// Cells without an image are skipped, as for the ground tile.
			if (reliefCanvasArray[ReliefCanvas].TilesArray[line, column] != null)
				graphics.DrawImage(reliefCanvasArray[ReliefCanvas].TilesArray[line, column], PosX, PosY);
		}
	}
}
