/*
 * Stores a map as a grid of CSquare objects indexed [Y, X] and applies editing rules that keep
 * each square's features consistent with its terrain. MapSize must be set first: it builds the
 * grid and copies the size into CIsoLibrary, whose neighbour steps the setters use. Most setters
 * clear a value and then store the requested one only where the square's land, background, relief
 * or vegetation allow it. Brush overloads repeat a setter over CIsoLibrary.GetInRange, and
 * SetBackground ripples changes to neighbours through CheckBackground.
 */
using System;
using System.Drawing;

namespace BELLERO.Map
{
	[Serializable()]
	public class CWorldMap
	{
		public Point currentPoint;
		public CSquare[,] SquareArray;
		protected Size mapSize;

		/// <summary>
		/// X wraps once around the width, so with width 40, X = -2 reads column 38 and X = 41 reads
		/// column 1. A Y outside 0..Height-1 gives null, so callers that use the result directly
		/// need the point inside the row range.
		/// </summary>
		public CSquare GetSquare(Point point)
		{
			
			if(point.Y < 0 || point.Y >= MapSize.Height)
				return null;

			if(point.X < 0)
				point.X = point.X + MapSize.Width;

			if(point.X >= MapSize.Width)
				point.X = point.X - MapSize.Width;
			
			return SquareArray[point.Y,point.X];
		}


		/// <summary>
		/// Visits every cell by the array's own bounds and relies on the MapSize setter having
		/// filled each cell with a CSquare.
		/// </summary>
		public void CleanDeleted()
		{
			int Yupper, Xupper, Ylower, Xlower, Y, X;
			CSquare square;
			CSquare[,] sArray = SquareArray;
			Yupper = sArray.GetUpperBound(0);
			Xupper = sArray.GetUpperBound(1);
			Ylower = sArray.GetLowerBound(0);
			Xlower = sArray.GetLowerBound(1);
			for(Y = Ylower; Y <= Yupper; Y++)
			{
				for(X = Xlower; X <= Xupper; X++)
				{
					square = sArray[Y,X];
					square.CleanDeleted();
				}
			}
		}


		public Size MapSize
		{
			// Replaces the whole grid, dropping every existing square, then fills each cell with a
			// new CSquare. The size also goes to CIsoLibrary, so the neighbour steps follow the
			// most recently sized map.
			set
			{
				mapSize = value;
				SquareArray = new CSquare[this.MapSize.Height, this.MapSize.Width];
				CIsoLibrary.MapSize = value;
				int i, j;
				for(i = 0; i < mapSize.Height; i++)
				{
					for(j = 0; j < mapSize.Width; j++)
					{
						SquareArray[i,j] = new CSquare();
					}
				}

			}

			get{return mapSize;}
		}


		/// <summary>
		/// Writes one road value on both ends of a link: start's slot is the direction to end, and
		/// end's slot is the direction back. Example: (4,5) to (5,5) sets slot NE on (4,5) and slot
		/// SW on (5,5). If either square is not land, the value written is 0. Points that are not
		/// adjacent change nothing.
		/// </summary>
		public void SetRoad(Point pointStart, Point pointEnd, ushort road)
		{
			if(CIsoLibrary.Error(pointStart) || CIsoLibrary.Error(pointEnd))
				return;

			if(!GetSquare(pointStart).Land || !GetSquare(pointEnd).Land)
				road = 0;

			CIsoLibrary.Direction direction;
		
			direction = CIsoLibrary.FindRelativePosition(pointStart, pointEnd);
			if(direction != CIsoLibrary.Direction.NotAdjacent)
			{
				 GetSquare(pointStart).roads[(int)direction] = road;

				direction = CIsoLibrary.FindRelativePosition(pointEnd, pointStart);
				if(direction != CIsoLibrary.Direction.NotAdjacent)
				{
					 GetSquare(pointEnd).roads[(int)direction] = road;
				}
				
			}

		}


		/// <summary>
		/// On land the border gets the river and its fortification is cleared, keeping the two
		/// exclusive. On Coast any river becomes Delta, and elsewhere the border is cleared. With
		/// Adjacent true, the facing border of the diagonal neighbour is set too: NorthEast of
		/// (4,5) also sets SouthWest of (5,5). The nested call passes false, so it stops there.
		/// </summary>
		public void SetRiver(Point point, CSquare.eBorderPosition borderPosition, CSquare.eRiver river, bool Adjacent)
		{
			if(CIsoLibrary.Error(point))
				return;

			if(GetSquare(point).Land)
			{
				GetSquare(point).river[(int)borderPosition] = river;
				GetSquare(point).fortificationLevel[(int)borderPosition] = 0;
			}
			else if(GetSquare(point).background == CSquare.eBackground.Coast)
			{
				GetSquare(point).river[(int)borderPosition] = CSquare.eRiver.Delta;
			}
			else
			{
				GetSquare(point).river[(int)borderPosition] = CSquare.eRiver.None;
			}

		
			if(!Adjacent)
				return;

			// Only the four diagonal borders are mirrored, and the neighbour receives the river
			// value that was passed in, not the Delta substitute.
			if(borderPosition == CSquare.eBorderPosition.NorthEast)
				SetRiver(CIsoLibrary.GetNE(point), CSquare.eBorderPosition.SouthWest, river, false);
			else if(borderPosition == CSquare.eBorderPosition.NorthWest)
				SetRiver(CIsoLibrary.GetNW(point), CSquare.eBorderPosition.SouthEast, river, false);
			else if(borderPosition == CSquare.eBorderPosition.SouthWest)
				SetRiver(CIsoLibrary.GetSW(point), CSquare.eBorderPosition.NorthEast, river, false);
			else if(borderPosition == CSquare.eBorderPosition.SouthEast)
				SetRiver(CIsoLibrary.GetSE(point), CSquare.eBorderPosition.NorthWest, river, false);

		}


		/// <summary>
		/// A land border keeps its level unchanged while a river is on it; off land the level is
		/// forced to 0. Nothing is mirrored to the neighbour.
		/// </summary>
		public void SetFortification(Point point, CSquare.eBorderPosition borderPosition, ushort FortificationLevel)
		{
			if(CIsoLibrary.Error(point))
				return;

			if(GetSquare(point).Land)
			{
				if(GetSquare(point).river[(int)borderPosition] == CSquare.eRiver.None)
					GetSquare(point).fortificationLevel[(int)borderPosition] = FortificationLevel;
			}
			else
			{
				GetSquare(point).fortificationLevel[(int)borderPosition] = 0;
			}
		}


		public void SetRelief(int BrushSize, Point point, CSquare.eRelief relief)
		{
			Point[] pointArray = CIsoLibrary.GetInRange(point, BrushSize);
			foreach(Point brushPoint in pointArray)
				SetRelief(brushPoint, relief);
		}

		/// <summary>
		/// Farming and airbase are cleared whenever the requested relief is not None, even when the
		/// square is not land and its relief was forced to None.
		/// </summary>
		public void SetRelief(Point point, CSquare.eRelief relief)
		{
			if(CIsoLibrary.Error(point))
				return;


			if(GetSquare(point).Land)
			{
				GetSquare(point).relief = relief;
			}
			else
			{
				GetSquare(point).relief = CSquare.eRelief.None;
			}

			if(relief != CSquare.eRelief.None)
			{
				SetFarming(point, 0);
				SetAirbase(point, 0);
			}
		}


		public void SetVegetation(int BrushSize, Point point, CSquare.eVegetation vegetation)
		{
			Point[] pointArray = CIsoLibrary.GetInRange(point, BrushSize);
			foreach(Point brushPoint in pointArray)
				SetVegetation(brushPoint, vegetation);
		}

		/// <summary>
		/// Desert and non-land squares take no vegetation. On relief, Marsh and Swamp become
		/// Jungle, and on Tundra, Jungle becomes PineForest, so Swamp on hilly tundra ends up as
		/// PineForest.
		/// </summary>
		public void SetVegetation(Point point, CSquare.eVegetation vegetation)
		{
			if(CIsoLibrary.Error(point))
				return;

	

			if(GetSquare(point).Land && GetSquare(point).background != CSquare.eBackground.Desert)
			{
				if(GetSquare(point).relief != CSquare.eRelief.None)
				{
					if(vegetation == CSquare.eVegetation.Marsh || vegetation == CSquare.eVegetation.Swamp)
						vegetation = CSquare.eVegetation.Jungle;
				}

				if(GetSquare(point).background  == CSquare.eBackground.Tundra && vegetation == CSquare.eVegetation.Jungle)
					vegetation = CSquare.eVegetation.PineForest;

				GetSquare(point).vegetation = vegetation;
			}
			else
			{
				GetSquare(point).vegetation = CSquare.eVegetation.None;
			}

			// Tests the local value after substitution. On desert or non-land the square gets
			// None, but a request other than None still clears farming and airbase.
			if(vegetation != CSquare.eVegetation.None)
			{
				SetFarming(point, 0);
				SetAirbase(point, 0);
			}

		}	

		public void SetFarming(int BrushSize, Point point, ushort farmingLevel)
		{
			Point[] pointArray = CIsoLibrary.GetInRange(point, BrushSize);
			foreach(Point brushPoint in pointArray)
				SetFarming(brushPoint, farmingLevel);
		}


		/// <summary>
		/// The level is zeroed first, so a rejected request leaves no farming. Levels above the
		/// count of FarmingRules.FarmingLevelArray are refused, while a level equal to the count
		/// passes. Only flat, vegetation-free land that is not tundra keeps the level.
		/// </summary>
		public void SetFarming(Point point, ushort farmingLevel)
		{
			if(CIsoLibrary.Error(point))
				return;

	
			GetSquare(point).farmingLevel = 0;
			if(farmingLevel > FarmingRules.FarmingLevelArray.Count)
				return;

			if(GetSquare(point).Land
				&& GetSquare(point).background != CSquare.eBackground.Tundra
				&& GetSquare(point).relief == CSquare.eRelief.None
				&& GetSquare(point).vegetation == CSquare.eVegetation.None)
				GetSquare(point).farmingLevel = farmingLevel;
		}


		/// <summary>
		/// Has no marker check, so callers must pass a point inside the row range. The level
		/// survives only on flat land without vegetation.
		/// </summary>
		public void SetAirbase(Point point, ushort Level)
		{
			GetSquare(point).airbaseLevel = 0;
			if(GetSquare(point).Land && GetSquare(point).relief == CSquare.eRelief.None && GetSquare(point).vegetation == CSquare.eVegetation.None)
				GetSquare(point).airbaseLevel = Level;
		}


		public void SetHarbour(Point point, ushort Level)
		{
			GetSquare(point).harbourLevel = 0;
			if(GetSquare(point).background == CSquare.eBackground.Coast)
				GetSquare(point).harbourLevel = Level;
		}


		/// <summary>
		/// Fortress and outpost are exclusive on land: storing either one zeroes the other, even
		/// when the new level is 0. Off land, only the setter's own level is zeroed.
		/// </summary>
		public void SetFortress(Point point, ushort Level)
		{
			GetSquare(point).fortressLevel = 0;
			if(GetSquare(point).Land)
			{
				GetSquare(point).fortressLevel = Level;
				GetSquare(point).outpostLevel = 0;
			}
		}

		public void SetOutpost(Point point, ushort Level)
		{
			GetSquare(point).outpostLevel = 0;
			if(GetSquare(point).Land)
			{
				GetSquare(point).fortressLevel = 0;
				GetSquare(point).outpostLevel = Level;
			}
		}

		public void SetVillages(int BrushSize, Point point, CSquare.eVillages village)
		{
			Point[] pointArray = CIsoLibrary.GetInRange(point, BrushSize);
			foreach(Point brushPoint in pointArray)
				SetVillages(brushPoint, village);
		}

		public void SetVillages(Point point, CSquare.eVillages village)
		{
			if(CIsoLibrary.Error(point))
				return;

	
		
			GetSquare(point).village = CSquare.eVillages.None;
			if(GetSquare(point).Land)
				GetSquare(point).village = village;
		}



		public void SetColony(Point point, ushort Level)
		{
			GetSquare(point).colonyLevel = 0;
			if(GetSquare(point).Land)
				GetSquare(point).colonyLevel = Level;
		}


		public void SetMine(Point point, ushort Level)
		{
			GetSquare(point).mineLevel = 0;
			if(GetSquare(point).Land)
				GetSquare(point).mineLevel = Level;
		}


		/// <summary>
		/// The reverse of the land-only setters: a platform level is kept only where the square is
		/// not land.
		/// </summary>
		public void SetPlateform(Point point, ushort Level)
		{
			GetSquare(point).plateformLevel = 0;
			if(!GetSquare(point).Land)
				GetSquare(point).plateformLevel = Level;
		}

		public void SetVisibility(int BrushSize, Point point, CSquare.eVisibility visibility)
		{
			Point[] pointArray = CIsoLibrary.GetInRange(point, BrushSize);
			foreach(Point brushPoint in pointArray)
				SetVisibility(brushPoint, visibility);
		}

		public void SetVisibility(Point point, CSquare.eVisibility visibility)
		{
			if(CIsoLibrary.Error(point))
				return;

	

			GetSquare(point).visibility = visibility;
		}


		public void SetBackground(int BrushSize, Point point, CSquare.eBackground background)
		{
			Point[] pointArray = CIsoLibrary.GetInRange(point, BrushSize);
			foreach(Point brushPoint in pointArray)
				SetBackground(brushPoint, background);
		}

		/// <summary>
		/// Land is read after the new background is stored. Non-land squares lose vegetation,
		/// relief, villages, farming, colony, mine, airbase, fortress and outpost. Desert loses
		/// vegetation, and land loses platform and harbour. Each of the eight neighbours then goes
		/// to CheckBackground with the new background.
		/// </summary>
		public void SetBackground(Point point, CSquare.eBackground background)
		{
			if(CIsoLibrary.Error(point))
				return;

			GetSquare(point).background = background;

			if(background == CSquare.eBackground.Desert || !GetSquare(point).Land)
			{		
				SetVegetation(point, CSquare.eVegetation.None);
				if(!GetSquare(point).Land)
				{
					SetRelief(point, CSquare.eRelief.None);
					SetVillages(point, CSquare.eVillages.None);
					SetFarming(point, 0);
					SetColony(point, 0);
					SetMine(point, 0);
					SetAirbase(point, 0);
					SetFortress(point, 0);
					SetOutpost(point, 0);
				}
			}

			if(GetSquare(point).Land)
			{
				SetPlateform(point, 0);
				SetHarbour(point, 0);
			}

			// Converts jungle already on the square when it turns to Tundra, matching the rule
			// SetVegetation applies to new vegetation.
			if(background == CSquare.eBackground.Tundra && GetSquare(point).vegetation == CSquare.eVegetation.Jungle)
				SetVegetation(point, CSquare.eVegetation.PineForest);

			
			CheckBackground(CIsoLibrary.GetW(point), background);
			CheckBackground(CIsoLibrary.GetE(point), background);
			CheckBackground(CIsoLibrary.GetN(point), background);
			CheckBackground(CIsoLibrary.GetS(point), background);
			CheckBackground(CIsoLibrary.GetNW(point), background);
			CheckBackground(CIsoLibrary.GetNE(point), background);
			CheckBackground(CIsoLibrary.GetSW(point), background);
			CheckBackground(CIsoLibrary.GetSE(point), background);
		

		}

		/// <summary>
		/// New Grassland, Desert, Plain or Tundra turns a Sea or Ocean neighbour into Coast, and
		/// new Sea or Ocean turns a land neighbour into Coast. New Desert or Plain turns a Tundra
		/// neighbour into Grassland, and new Tundra turns a Desert or Plain neighbour into
		/// Grassland. Each change calls SetBackground, which checks that square's neighbours in
		/// turn. The chain ends within two steps, because Coast checks nothing and Grassland only
		/// turns Sea or Ocean into Coast.
		/// </summary>
		public void CheckBackground(Point point, CSquare.eBackground background)
		{
			if(CIsoLibrary.Error(point))
				return;
		
			if(background == CSquare.eBackground.Grassland)
			{
				if(GetSquare(point).background == CSquare.eBackground.Sea || GetSquare(point).background == CSquare.eBackground.Ocean)
				{
					SetBackground(point, CSquare.eBackground.Coast);
					return;
				}

			}	
			else if(background == CSquare.eBackground.Desert)
			{
				if(GetSquare(point).background == CSquare.eBackground.Sea || GetSquare(point).background == CSquare.eBackground.Ocean)
				{
					SetBackground(point, CSquare.eBackground.Coast);
					return;
				}
				else if(GetSquare(point).background == CSquare.eBackground.Tundra)
				{
					SetBackground(point, CSquare.eBackground.Grassland);
					return;
				}
			}
			else if(background == CSquare.eBackground.Plain)
			{
				if(GetSquare(point).background == CSquare.eBackground.Sea || GetSquare(point).background == CSquare.eBackground.Ocean)
				{
					SetBackground(point, CSquare.eBackground.Coast);
					return;
				}
				else if(GetSquare(point).background == CSquare.eBackground.Tundra)
				{
					SetBackground(point, CSquare.eBackground.Grassland);
					return;
				}
			}
			else if(background == CSquare.eBackground.Tundra)
			{
				if(GetSquare(point).background == CSquare.eBackground.Sea || GetSquare(point).background == CSquare.eBackground.Ocean)
				{
					SetBackground(point, CSquare.eBackground.Coast);
					return;
				}
				else if(GetSquare(point).background == CSquare.eBackground.Desert || GetSquare(point).background == CSquare.eBackground.Plain)
				{
					SetBackground(point, CSquare.eBackground.Grassland);
					return;
				}
			}
			else if(background == CSquare.eBackground.Coast)
			{
			}
			else if(background == CSquare.eBackground.Sea || background == CSquare.eBackground.Ocean)
			{
				if(GetSquare(point).Land)
					SetBackground(point, CSquare.eBackground.Coast);
			}


		}

		/// <summary>
		/// Gives every square a random background from Next(7) + 1, so enum values 1 to 7 occur and
		/// 0 never does. It writes the field directly and skips SetBackground, so no clearing or
		/// coast changes happen.
		/// </summary>
		public void Randomize()
		{
			Random rnd = new Random();
			
			for(int Y = 0; Y < mapSize.Height; Y++)
				for(int X = 0; X < mapSize.Width; X++)
					SquareArray[Y,X].background = (CSquare.eBackground)(rnd.Next(7) + 1);



		}


	}
}
