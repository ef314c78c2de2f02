/*
 * Chooses and draws the ground sprite for one map square from the ground types of its four
 * neighbours. SelectTileBackground first fills in sides that have no ground. It then picks a
 * three-ground canvas by a fixed precedence (tundra, desert, plain, coast, grassland, sea, then
 * ocean), using the sum of map line and column to vary the choice where several canvases fit.
 * SelectSprite turns the sides into a line and column in that canvas. Render reads
 * BackgroundCanvas, line and column, so SelectTileBackground must run first for the square to show
 * its chosen sprite.
 */
using System;

using BELLERO.Map;

namespace BELLERO.Tile
{
	public class CBackgroundTile
	{
		/// <summary>
		/// Canvas picked by the last SelectTileBackground call; Render looks it up in the canvas
		/// array passed to it.
		/// </summary>
		public CBackgroundCanvasArray.eIndex BackgroundCanvas;

		/// <summary>
		/// Row and column of the sprite inside the chosen canvas, each 0 to 8 after SelectSprite;
		/// until a selection runs they point at 5, 5.
		/// </summary>
		ushort line = 5, column = 5;

		/// <summary>
		/// Shared by every tile and created on first use in SelectTileBackground; it only feeds the
		/// random sprite row for sea and ocean tiles.
		/// </summary>
		public static Random random = null;

		/// <summary>
		/// True when at least one of the four sides carries the given ground.
		/// </summary>
		private bool HasBackground(CSquare.eBackground background,
			CSquare.eBackground Left, CSquare.eBackground Right, CSquare.eBackground Top, CSquare.eBackground Bottom)
		{
			return (Left == background || Right == background || Top == background || Bottom == background);
		}

		public void SelectSprite(CSquare.eBackground bg1, CSquare.eBackground bg2, CSquare.eBackground bg3,
			CSquare.eBackground Left, CSquare.eBackground Right, CSquare.eBackground Top, CSquare.eBackground Bottom)
		{
			// Both values are reset so the additions below start from zero.
			line = column = 0;
			// bg2 is tested before bg3, so when a canvas repeats a ground in bg1 and bg2, as
			// GrasslandGrasslandCoast does, that ground counts 1.
			if (Left == bg2)
				column = 3;
			else if (Left == bg3)
				column = 6;

			if (Top == bg2)
				column += 1;
			else if (Top == bg3)
				column += 2;

			if (Bottom == bg2)
				line = 3;
			else if (Bottom == bg3)
				line = 6;

			if (Right == bg2)
				line += 1;
			else if (Right == bg3)
				line += 2;
		}

		/// <summary>
		/// Sets BackgroundCanvas, line and column for a square from the ground of its four
		/// neighbours; MapLine and MapColumn only vary the canvas where more than one fits. Sides
		/// are passed by value, so the filling below does not reach the caller.
		/// </summary>
		public void SelectTileBackground(CSquare.eBackground Left, CSquare.eBackground Right,
			CSquare.eBackground Top, CSquare.eBackground Bottom, int MapLine, int MapColumn)
		{
			//Border pas de contact
			if (Left == CSquare.eBackground.None)
			{
				// A side with no ground copies the first present side in the order listed. The
				// blocks run in sequence, so later sides can copy a side filled just before: with
				// all four None, Left becomes Ocean and Right, Top and Bottom then copy it.
				if (Top != CSquare.eBackground.None)
					Left = Top;
				else if (Bottom != CSquare.eBackground.None)
					Left = Bottom;
				else if (Right != CSquare.eBackground.None)
					Left = Right;
				else
					Left = CSquare.eBackground.Ocean;
			}

			if (Right == CSquare.eBackground.None)
			{
				if (Top != CSquare.eBackground.None)
					Right = Top;
				else if (Bottom != CSquare.eBackground.None)
					Right = Bottom;
				else if (Left != CSquare.eBackground.None)
					Right = Left;
				else
					Right = CSquare.eBackground.Ocean;
			}

			if (Top == CSquare.eBackground.None)
			{
				if (Left != CSquare.eBackground.None)
					Top = Left;
				else if (Right != CSquare.eBackground.None)
					Top = Right;
				else if (Bottom != CSquare.eBackground.None)
					Top = Bottom;
				else
					Top = CSquare.eBackground.Ocean;
			}

			if (Bottom == CSquare.eBackground.None)
			{
				if (Left != CSquare.eBackground.None)
					Bottom = Left;
				else if (Right != CSquare.eBackground.None)
					Right = Bottom;
				else if (Top != CSquare.eBackground.None)
					Bottom = Top;
				else
					Bottom = CSquare.eBackground.Ocean;
			}

			// Created here rather than per tile so all tiles draw from one generator.
			if (random == null)
				random = new Random();
		
			// Tundra wins over every other ground, whatever else the sides hold.
			if (HasBackground(CSquare.eBackground.Tundra, Left, Right, Top, Bottom))//contient tundra
			{
				BackgroundCanvas = CBackgroundCanvasArray.eIndex.TundraGrasslandCoast;
				SelectSprite(CSquare.eBackground.Tundra, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
			}
			else if (HasBackground(CSquare.eBackground.Desert, Left, Right, Top, Bottom))//contient désert
			{
				if (HasBackground(CSquare.eBackground.Grassland, Left, Right, Top, Bottom))
				{
					if (HasBackground(CSquare.eBackground.Coast, Left, Right, Top, Bottom))
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else if (HasBackground(CSquare.eBackground.Plain, Left, Right, Top, Bottom))
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);
					}
					else
					{
						// With desert and grassland but neither coast nor plain, the parity of
						// line plus column alternates between the two canvases that hold both, so
						// squares whose sums differ by one get different canvases; an even sum
						// such as 4 + 6 takes the coast canvas.
						if ((MapLine + MapColumn) % 2 == 0)
						{
							BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandCoast;
							SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
						}
						else
						{
							BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
							SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);						
						}
					}
				}
				else if (HasBackground(CSquare.eBackground.Plain, Left, Right, Top, Bottom))//contient plaine
				{
					if (HasBackground(CSquare.eBackground.Coast, Left, Right, Top, Bottom))
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertPlainCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Plain, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						if ((MapLine + MapColumn) % 2 == 0)
						{
							BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertPlainCoast;
							SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Plain, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
						}
						else
						{
							BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
							SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);
						}
					}
				}
				else if (HasBackground(CSquare.eBackground.Coast, Left, Right, Top, Bottom))
				{
					if ((MapLine + MapColumn) % 2 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertPlainCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Plain, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
				}
				else
				{
					// Desert alone cycles through three canvases by (MapLine + MapColumn) mod 3. A
					// sum of 9 gives remainder 0 and DesertPlainCoast; a sum of 8 gives
					// DesertGrasslandCoast, since 8 + 1 is a multiple of 3; a sum of 7 falls to
					// DesertGrasslandPlain.
					if ((MapLine + MapColumn) % 3 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertPlainCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Plain, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else if ((MapLine + MapColumn + 1) % 3 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);
					}
				}
			}
			else if (HasBackground(CSquare.eBackground.Plain, Left, Right, Top, Bottom))//contient plaine 
			{
				if (HasBackground(CSquare.eBackground.Grassland, Left, Right, Top, Bottom))
				{
					if (HasBackground(CSquare.eBackground.Coast, Left, Right, Top, Bottom))
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.PlainGrasslandCoast;
						SelectSprite(CSquare.eBackground.Plain, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						// Plain and grassland without coast alternate by parity between the two
						// canvases that hold both grounds.
						if ((MapLine + MapColumn) % 2 == 0)
						{
							BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
							SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);						
						}
						else
						{
							BackgroundCanvas = CBackgroundCanvasArray.eIndex.PlainGrasslandCoast;
							SelectSprite(CSquare.eBackground.Plain, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);						
						}
					}
				}
				else if (HasBackground(CSquare.eBackground.Coast, Left, Right, Top, Bottom))
				{
					if ((MapLine + MapColumn) % 2 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.PlainGrasslandCoast;
						SelectSprite(CSquare.eBackground.Plain, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertPlainCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Plain, CSquare.eBackground.Coast, Left, Right, Top, Bottom);					
					}
				}
				else
				{
					// Plain alone cycles through the three canvases containing plain, using the
					// same mod 3 test as the desert-only case.
					if ((MapLine + MapColumn) % 3 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);
					}
					else if ((MapLine + MapColumn + 1) % 3 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.PlainGrasslandCoast;
						SelectSprite(CSquare.eBackground.Plain, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertPlainCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Plain, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
				}
			}
			else if (HasBackground(CSquare.eBackground.Coast, Left, Right, Top, Bottom))//contient coast
			{
				if (HasBackground(CSquare.eBackground.Grassland, Left, Right, Top, Bottom))
				{
					// Coast with grassland rotates through the four canvases holding both by
					// (MapLine + MapColumn) mod 4; for a sum of 6, 6 + 2 = 8 is a multiple of 4,
					// so TundraGrasslandCoast is used.
					if ((MapLine + MapColumn) % 4 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.GrasslandGrasslandCoast;
						SelectSprite(CSquare.eBackground.Grassland, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else if ((MapLine + MapColumn + 1) % 4 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandCoast;
						SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else if ((MapLine + MapColumn + 2) % 4 == 0)
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.TundraGrasslandCoast;
						SelectSprite(CSquare.eBackground.Tundra, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
					else
					{
						BackgroundCanvas = CBackgroundCanvasArray.eIndex.PlainGrasslandCoast;
						SelectSprite(CSquare.eBackground.Plain, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
					}
				}
				else
				{
					// By now no side is tundra, desert, plain or grassland, so the sides are
					// matched against the coast, sea and ocean canvas.
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.CoastSeaOcean;
					SelectSprite(CSquare.eBackground.Coast, CSquare.eBackground.Sea, CSquare.eBackground.Ocean, Left, Right, Top, Bottom);
				}
			}
			else if (HasBackground(CSquare.eBackground.Grassland, Left, Right, Top, Bottom))
			{
				//GRASSLAND
				if ((MapLine + MapColumn) % 5 == 0)
				{
					// Grassland with no coast, plain, desert or tundra spreads over five canvases
					// by (MapLine + MapColumn) mod 5; a sum of 12 gives 12 + 3 = 15, so
					// PlainGrasslandCoast is used.
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.GrasslandGrasslandCoast;
					SelectSprite(CSquare.eBackground.Grassland, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
				}
				else if ((MapLine + MapColumn + 1) % 5 == 0)
				{
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandCoast;
					SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
				}
				else if ((MapLine + MapColumn + 2) % 5 == 0)
				{
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.TundraGrasslandCoast;
					SelectSprite(CSquare.eBackground.Tundra, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
				}
				else if ((MapLine + MapColumn + 3) % 5 == 0)
				{
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.PlainGrasslandCoast;
					SelectSprite(CSquare.eBackground.Plain, CSquare.eBackground.Grassland, CSquare.eBackground.Coast, Left, Right, Top, Bottom);
				}
				else
				{
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.DesertGrasslandPlain;
					SelectSprite(CSquare.eBackground.Desert, CSquare.eBackground.Grassland, CSquare.eBackground.Plain, Left, Right, Top, Bottom);
				}
			}
			else if (HasBackground(CSquare.eBackground.Sea, Left, Right, Top, Bottom))
			{
				// Sea next to ocean takes the canvas that holds coast, sea and ocean; squares
				// whose sides show sea but no ocean use the uniform sea canvas.
				if (HasBackground(CSquare.eBackground.Ocean, Left, Right, Top, Bottom))
				{
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.CoastSeaOcean;
					SelectSprite(CSquare.eBackground.Coast, CSquare.eBackground.Sea, CSquare.eBackground.Ocean, Left, Right, Top, Bottom);
				}
				else
				{
					BackgroundCanvas = CBackgroundCanvasArray.eIndex.SeaSeaSea;
					// Only the row is drawn at random, 0 to 8, picking one of nine rows of the
					// uniform canvas.
					line = (ushort)random.Next(9);
				}
			}
			else
			{
				// Reached when no side is tundra, desert, plain, coast, grassland or sea, for
				// example when all four sides were None and became Ocean.
				BackgroundCanvas = CBackgroundCanvasArray.eIndex.OceanOceanOcean;
				line = (ushort)random.Next(9);
			}
		}

		public void Render(ref System.Drawing.Graphics graphics, int lineMap, int columnMap, 
			ref CBackgroundCanvasArray backgroundCanvasArray)
		{
			int PosX = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
			int PosY = lineMap * CIsoLibrary.SquareHeight - CIsoLibrary.SquareHalfHeight;
			if (columnMap % 2 != 0)
				PosY += CIsoLibrary.SquareHalfHeight;

			// A canvas cell without an image leaves the square undrawn.
			if (backgroundCanvasArray[BackgroundCanvas].TilesArray[line, column] != null)
				graphics.DrawImage(
					backgroundCanvasArray[BackgroundCanvas].TilesArray[line, column],
					PosX, PosY);
		}
	}

}
