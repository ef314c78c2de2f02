/*
 * Builds and serves lookup tables of canvas objects for the map's drawing layers, plus a tile that
 * picks and draws a visibility overlay sprite. Most table classes keep public static arrays that a
 * static SetRules fills. Each slot gets a new canvas and a picture path from LandscapeGraphics or
 * from a rules collection, so SetRules must run after those rules load and before any lookup. The
 * indexers only read the shared arrays and return null for an out-of-range index. The village
 * table instead builds its own array per instance. CVisibilityTile maps four neighbour visibility
 * states to a sprite-grid cell and draws it.
 */
using System;

using System.Drawing;
using System.Drawing.Imaging;

using BELLERO.Map;

namespace BELLERO.Tile
{
	////////////////////////////////////////////////////////////////
	// CBackgroundCanvasArray

	public class CBackgroundCanvasArray
	{
		/// <summary>
		/// The values start at zero and double as array positions, so NbBackgroundCanvas (9) is the
		/// slot count, not a canvas. A new entry must go before it and be given a picture in
		/// SetRules.
		/// </summary>
		public enum eIndex
		{ 
			CoastSeaOcean,
			OceanOceanOcean,
			SeaSeaSea,
			DesertGrasslandCoast,
			DesertGrasslandPlain,
			DesertPlainCoast,
			GrasslandGrasslandCoast,
			PlainGrasslandCoast,
			TundraGrasslandCoast,
			NbBackgroundCanvas
		};

		/// <summary>
		/// Shared by every CBackgroundCanvasArray instance; stays null until SetRules runs.
		/// </summary>
		public static CBackgroundCanvas[] backgroundCanvasArray = null;
		
		////////////////////////////////////////////////////////////////

		public CBackgroundCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			// Sized from the sentinel, so all nine slots exist and each gets a canvas before any
			// picture is assigned. Calling SetRules again replaces the whole array.
			backgroundCanvasArray = new CBackgroundCanvas[(int)eIndex.NbBackgroundCanvas];
			for(int iCounter= 0; iCounter<(int)eIndex.NbBackgroundCanvas; iCounter++)
			{
				backgroundCanvasArray[iCounter] = new CBackgroundCanvas();
			}

			backgroundCanvasArray[(int)eIndex.CoastSeaOcean].SetPictureFile(LandscapeGraphics.BgCoastSeaOcean);
			backgroundCanvasArray[(int)eIndex.OceanOceanOcean].SetPictureFile(LandscapeGraphics.BgOceanOceanOcean);
			backgroundCanvasArray[(int)eIndex.SeaSeaSea].SetPictureFile(LandscapeGraphics.BgSeaSeaSea);
			backgroundCanvasArray[(int)eIndex.DesertGrasslandCoast].SetPictureFile(LandscapeGraphics.BgDesertGrasslandCoast);
			backgroundCanvasArray[(int)eIndex.DesertGrasslandPlain].SetPictureFile(LandscapeGraphics.BgDesertGrasslandPlain);
			backgroundCanvasArray[(int)eIndex.DesertPlainCoast].SetPictureFile(LandscapeGraphics.BgDesertPlainCoast);
			backgroundCanvasArray[(int)eIndex.GrasslandGrasslandCoast].SetPictureFile(LandscapeGraphics.BgGrasslandGrasslandCoast);
			backgroundCanvasArray[(int)eIndex.PlainGrasslandCoast].SetPictureFile(LandscapeGraphics.BgPlainGrasslandCoast);
			backgroundCanvasArray[(int)eIndex.TundraGrasslandCoast].SetPictureFile(LandscapeGraphics.BgTundraGrasslandCoast);
		}

		/// <summary>
		/// Any integer cast to eIndex can arrive here, so the range test matters: values below zero
		/// or at or above the sentinel give null instead of an exception. An in-range index before
		/// SetRules throws, since the array is still null.
		/// </summary>
		public CBackgroundCanvas this [CBackgroundCanvasArray.eIndex index]
		{ 
	    get 
			{ 
	      if( (int)index >=0 && (int)index<(int)eIndex.NbBackgroundCanvas)
					{ 
	      return backgroundCanvasArray[(int)index]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CReliefCanvasArray

	public class CReliefCanvasArray
	{

		/// <summary>
		/// Slot 0, None, holds a canvas but is never given a picture in SetRules. Swamp is slot 39
		/// and NbReliefCanvas (40) is the count sentinel.
		/// </summary>
		public enum eIndex
		{ 
			None,
			Hills_Grassland, 
			Hills_Plain, 
			Hills_Tundra, 
			Hills_Desert, 
			Hills_Grassland_Forest, 
			Hills_Grassland_PineForest, 
			Hills_Grassland_Jungle, 
			Hills_Plain_Forest, 
			Hills_Plain_PineForest, 
			Hills_Tundra_Forest, 
			Hills_Tundra_PineForest, 
			Mountains_Grassland, 
			Mountains_Plain, 
			Mountains_Tundra, 
			Mountains_Desert, 
			Mountains_Grassland_Forest, 
			Mountains_Grassland_Jungle, 
			Mountains_Plain_Forest, 
			Mountains_Tundra_Forest, 
			HighMountains_Grassland, 
			HighMountains_Plain, 
			HighMountains_Tundra, 
			HighMountains_Desert, 
			Volcano_Grassland, 
			Volcano_Plain, 
			Volcano_Tundra, 
			Volcano_Desert, 
			Volcano_Grassland_Forest, 
			Volcano_Grassland_Jungle, 
			Volcano_Plain_Forest, 
			Volcano_Tundra_Forest, 
			Grassland_Forest, 
			Grassland_PineForest, 
			Grassland_Jungle, 
			Plain_Forest, 
			Tundra_Forest,
			Tundra_PineForest, 
			Marsh, 
			Swamp,
			NbReliefCanvas
		};

		/// <summary>
		/// Shared by all instances; null until SetRules runs.
		/// </summary>
		public static CReliefCanvas[] reliefCanvasArray = null;

		////////////////////////////////////////////////////////////////

		public CReliefCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			// Creates canvases for all 40 slots including None, so looking up None returns an
			// object rather than null.
			reliefCanvasArray = new CReliefCanvas[(int)eIndex.NbReliefCanvas];
			for(int iCounter= 0; iCounter<(int)eIndex.NbReliefCanvas; iCounter++)
			{
				reliefCanvasArray[iCounter] = new CReliefCanvas();
			}

			reliefCanvasArray[(int)eIndex.Hills_Grassland].SetPictureFile(LandscapeGraphics.RvHills_Grassland);
			reliefCanvasArray[(int)eIndex.Hills_Plain].SetPictureFile(LandscapeGraphics.RvHills_Plain);
			reliefCanvasArray[(int)eIndex.Hills_Tundra].SetPictureFile(LandscapeGraphics.RvHills_Tundra);
			reliefCanvasArray[(int)eIndex.Hills_Desert].SetPictureFile(LandscapeGraphics.RvHills_Desert);
			reliefCanvasArray[(int)eIndex.Hills_Grassland_Forest].SetPictureFile(LandscapeGraphics.RvHills_Grassland_Forest);
			reliefCanvasArray[(int)eIndex.Hills_Grassland_PineForest].SetPictureFile(LandscapeGraphics.RvHills_Grassland_PineForest);
			reliefCanvasArray[(int)eIndex.Hills_Grassland_Jungle].SetPictureFile(LandscapeGraphics.RvHills_Grassland_Jungle);
			reliefCanvasArray[(int)eIndex.Hills_Plain_Forest].SetPictureFile(LandscapeGraphics.RvHills_Plain_Forest);
			reliefCanvasArray[(int)eIndex.Hills_Plain_PineForest].SetPictureFile(LandscapeGraphics.RvHills_Plain_PineForest);
			reliefCanvasArray[(int)eIndex.Hills_Tundra_Forest].SetPictureFile(LandscapeGraphics.RvHills_Tundra_Forest);
			reliefCanvasArray[(int)eIndex.Hills_Tundra_PineForest].SetPictureFile(LandscapeGraphics.RvHills_Tundra_PineForest);
			reliefCanvasArray[(int)eIndex.Mountains_Grassland].SetPictureFile(LandscapeGraphics.RvMountains_Grassland);
			reliefCanvasArray[(int)eIndex.Mountains_Plain].SetPictureFile(LandscapeGraphics.RvMountains_Plain);
			reliefCanvasArray[(int)eIndex.Mountains_Tundra].SetPictureFile(LandscapeGraphics.RvMountains_Tundra);
			reliefCanvasArray[(int)eIndex.Mountains_Desert].SetPictureFile(LandscapeGraphics.RvMountains_Desert);
			reliefCanvasArray[(int)eIndex.Mountains_Grassland_Forest].SetPictureFile(LandscapeGraphics.RvMountains_Grassland_Forest);
			reliefCanvasArray[(int)eIndex.Mountains_Grassland_Jungle].SetPictureFile(LandscapeGraphics.RvMountains_Grassland_Jungle);
			reliefCanvasArray[(int)eIndex.Mountains_Plain_Forest].SetPictureFile(LandscapeGraphics.RvMountains_Plain_Forest);
			reliefCanvasArray[(int)eIndex.Mountains_Tundra_Forest].SetPictureFile(LandscapeGraphics.RvMountains_Tundra_Forest);
			reliefCanvasArray[(int)eIndex.HighMountains_Grassland].SetPictureFile(LandscapeGraphics.RvHighMountains_Grassland);
			reliefCanvasArray[(int)eIndex.HighMountains_Plain].SetPictureFile(LandscapeGraphics.RvHighMountains_Plain);
			reliefCanvasArray[(int)eIndex.HighMountains_Tundra].SetPictureFile(LandscapeGraphics.RvHighMountains_Tundra);
			reliefCanvasArray[(int)eIndex.HighMountains_Desert].SetPictureFile(LandscapeGraphics.RvHighMountains_Desert);
			reliefCanvasArray[(int)eIndex.Volcano_Grassland].SetPictureFile(LandscapeGraphics.RvVolcano_Grassland);
			reliefCanvasArray[(int)eIndex.Volcano_Plain].SetPictureFile(LandscapeGraphics.RvVolcano_Plain);
			reliefCanvasArray[(int)eIndex.Volcano_Tundra].SetPictureFile(LandscapeGraphics.RvVolcano_Tundra);
			reliefCanvasArray[(int)eIndex.Volcano_Desert].SetPictureFile(LandscapeGraphics.RvVolcano_Desert);
			reliefCanvasArray[(int)eIndex.Volcano_Grassland_Forest].SetPictureFile(LandscapeGraphics.RvVolcano_Grassland_Forest);
			reliefCanvasArray[(int)eIndex.Volcano_Grassland_Jungle].SetPictureFile(LandscapeGraphics.RvVolcano_Grassland_Jungle);
			reliefCanvasArray[(int)eIndex.Volcano_Plain_Forest].SetPictureFile(LandscapeGraphics.RvVolcano_Plain_Forest);
			reliefCanvasArray[(int)eIndex.Volcano_Tundra_Forest].SetPictureFile(LandscapeGraphics.RvVolcano_Tundra_Forest);
			reliefCanvasArray[(int)eIndex.Grassland_Forest].SetPictureFile(LandscapeGraphics.RvGrassland_Forest);
			reliefCanvasArray[(int)eIndex.Grassland_PineForest].SetPictureFile(LandscapeGraphics.RvGrassland_PineForest);
			reliefCanvasArray[(int)eIndex.Grassland_Jungle].SetPictureFile(LandscapeGraphics.RvGrassland_Jungle);
			reliefCanvasArray[(int)eIndex.Plain_Forest].SetPictureFile(LandscapeGraphics.RvPlain_Forest);
			reliefCanvasArray[(int)eIndex.Tundra_Forest].SetPictureFile(LandscapeGraphics.RvTundra_Forest);
			reliefCanvasArray[(int)eIndex.Tundra_PineForest].SetPictureFile(LandscapeGraphics.RvTundra_PineForest);
			reliefCanvasArray[(int)eIndex.Marsh].SetPictureFile(LandscapeGraphics.RvMarsh);
			reliefCanvasArray[(int)eIndex.Swamp].SetPictureFile(LandscapeGraphics.RvSwamp);
		}

		public CReliefCanvas this [CReliefCanvasArray.eIndex index]
		{ 
	    get 
			{ 
	      // Same rule as the background indexer: out of range gives null, while in range before
	      // SetRules throws.
	      if( (int)index >=0 && (int)index<(int)eIndex.NbReliefCanvas)
					{ 
	      return reliefCanvasArray[(int)index]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CRiverCanvasArray

	public class CRiverCanvasArray
	{

		/// <summary>
		/// None (0) gets a canvas without a picture. The four river sprites fill slots 1 to 4, and
		/// NbRiverCanvas (5) is the count.
		/// </summary>
		public enum eIndex
		{ 
			None,
			MinorRiver,
			MajorRiver,
			MinorRiver_Delta,
			MajorRiver_Delta,
			NbRiverCanvas
		};

		/// <summary>
		/// Shared by all instances; null until SetRules runs.
		/// </summary>
		public static CRiverCanvas[] riverCanvasArray = null;

		////////////////////////////////////////////////////////////////

		public CRiverCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			riverCanvasArray = new CRiverCanvas[(int)eIndex.NbRiverCanvas];
			for(int iCounter= 0; iCounter<(int)eIndex.NbRiverCanvas; iCounter++)
			{
				riverCanvasArray[iCounter] = new CRiverCanvas();
			}

			riverCanvasArray[(int)eIndex.MinorRiver].SetPictureFile(LandscapeGraphics.RiverMinor);
			riverCanvasArray[(int)eIndex.MajorRiver].SetPictureFile(LandscapeGraphics.RiverMajor);
			riverCanvasArray[(int)eIndex.MinorRiver_Delta].SetPictureFile(LandscapeGraphics.RiverMinorDelta);
			riverCanvasArray[(int)eIndex.MajorRiver_Delta].SetPictureFile(LandscapeGraphics.RiverMajorDelta);
		}

		public CRiverCanvas this [CRiverCanvasArray.eIndex index]
		{ 
	    get 
			{ 
	      // Out-of-range values give null; slot 0 returns the picture-less None canvas.
	      if( (int)index >=0 && (int)index<(int)eIndex.NbRiverCanvas)
					{ 
	      return riverCanvasArray[(int)index]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CFortificationCanvasArray

	public class CFortificationCanvasArray
	{
		/// <summary>
		/// One canvas per fortification level, in the same order as
		/// FortificationRules.FortificationLevelArray, so a level's position is its canvas index.
		/// </summary>
		public static CFortificationCanvas[] fortificationCanvasArray = null;

		////////////////////////////////////////////////////////////////

		public CFortificationCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			// Sized from the rules collection at the time of the call. An empty collection yields
			// an empty array, and every lookup then returns null.
			fortificationCanvasArray = new CFortificationCanvas[FortificationRules.FortificationLevelArray.Count];

			for(int iCounter= 0; iCounter<FortificationRules.FortificationLevelArray.Count; iCounter++)
			{
				// Each element is cast to FortificationLevel, so any other type in the collection
				// throws InvalidCastException here.
				FortificationLevel fortificationLevel = (FortificationLevel)FortificationRules.FortificationLevelArray[iCounter];
				fortificationCanvasArray[iCounter] = new CFortificationCanvas();
				fortificationCanvasArray[iCounter].SetPictureFile( fortificationLevel.GraphicsPath);
			}
		}

		public CFortificationCanvas this [int index]
		{ 
	    get 
			{ 
	      // The bound is read from the rules collection on each call rather than from the array,
	      // so the collection must keep the length it had when SetRules ran.
	      if( index >=0 && index<FortificationRules.FortificationLevelArray.Count)
					{ 
	      return fortificationCanvasArray[index]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CFarmingCanvasArray

	public class CFarmingCanvasArray
	{

		/// <summary>
		/// Terrain column of the farming table. There is no count member, so the literal 3 below
		/// and in the indexer must track the number of values here.
		/// </summary>
		public enum eIndex
		{
			Grassland,
			Plains,
			Desert,
		};

		/// <summary>
		/// Rows are farming levels and columns the three terrains; null until SetRules runs.
		/// </summary>
		public static CFarmingCanvas[,] farmingCanvasArray;

		////////////////////////////////////////////////////////////////

		public CFarmingCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			int farmingArrayCount = FarmingRules.FarmingLevelArray.Count;
			// The second dimension is fixed at 3 to match the three eIndex terrains.
			farmingCanvasArray = new CFarmingCanvas[farmingArrayCount, 3];

			// Each level row gets three canvases, one per terrain, whose pictures come from that
			// level's three terrain-specific paths.
			for (int iCounter=0; iCounter<farmingArrayCount; iCounter++)
			{ 
				FarmingLevel farmingLevel = (FarmingLevel)FarmingRules.FarmingLevelArray[iCounter];

				farmingCanvasArray[iCounter, (int)eIndex.Grassland] = new CFarmingCanvas();
				farmingCanvasArray[iCounter, (int)eIndex.Plains] = new CFarmingCanvas();
				farmingCanvasArray[iCounter, (int)eIndex.Desert] = new CFarmingCanvas();

				farmingCanvasArray[iCounter, (int)eIndex.Grassland].SetPictureFile( farmingLevel.GraphicsPathGrassland);
				farmingCanvasArray[iCounter, (int)eIndex.Plains].SetPictureFile( farmingLevel.GraphicsPathPlains);
				farmingCanvasArray[iCounter, (int)eIndex.Desert].SetPictureFile( farmingLevel.GraphicsPathDesert);
			}
		}

		public CFarmingCanvas this [int i, CFarmingCanvasArray.eIndex index]
		{ 
	    get 
			{ 
	      // Checks both dimensions: the terrain against the fixed 3 and the level against the
	      // current farming rules count. Example: level 2 with Desert reads farmingCanvasArray[2,
	      // 2], while level -1 or a terrain cast from 3 returns null.
	      if( (int)index >=0 && (int)index<3 && i>=0 && i<FarmingRules.FarmingLevelArray.Count)
					{ 
	      return farmingCanvasArray[i, (int)index]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CBuildingCanvasArray

	public class CBuildingCanvasArray
	{
		/// <summary>
		/// Building categories for the indexer. None and NbBuildingsType have no table and fall to
		/// the default case.
		/// </summary>
		public enum eType
		{ 
			None,
			Airbase,
			Harbour,
			Colony,
			Mine,
			Plateform,
			Outpost,
			Fortress,
			NbBuildingsType
		};

		/// <summary>
		/// One table per category, each in the same order as its BuildingRules collection.
		/// </summary>
		public static CBuildingCanvas[] AirbaseCanvasArray = null;
		public static CBuildingCanvas[] HarbourCanvasArray = null;
		public static CBuildingCanvas[] ColonyCanvasArray = null;
		public static CBuildingCanvas[] MineCanvasArray = null;
		public static CBuildingCanvas[] PlateformCanvasArray = null;
		public static CBuildingCanvas[] OutpostCanvasArray = null;
		public static CBuildingCanvas[] FortressCanvasArray = null;

		////////////////////////////////////////////////////////////////

		public CBuildingCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			// The seven tables are built the same way: size from the rules collection, cast each
			// entry to CBuilding, and load its GraphicsPath. The order between categories does not
			// matter, since no table reads another.
			AirbaseCanvasArray = new CBuildingCanvas[BuildingRules.AirbaseArray.Count];
			for(int i=0; i<BuildingRules.AirbaseArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.AirbaseArray[i];
				AirbaseCanvasArray[i] = new CBuildingCanvas();
				AirbaseCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
			
			HarbourCanvasArray = new CBuildingCanvas[BuildingRules.HarbourArray.Count];
			for(int i=0; i<BuildingRules.HarbourArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.HarbourArray[i];
				HarbourCanvasArray[i] = new CBuildingCanvas();
				HarbourCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
			
			ColonyCanvasArray = new CBuildingCanvas[BuildingRules.ColonyArray.Count];
			for(int i=0; i<BuildingRules.ColonyArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.ColonyArray[i];
				ColonyCanvasArray[i] = new CBuildingCanvas();
				ColonyCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
			
			MineCanvasArray = new CBuildingCanvas[BuildingRules.MineArray.Count];
			for(int i=0; i<BuildingRules.MineArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.MineArray[i];
				MineCanvasArray[i] = new CBuildingCanvas();
				MineCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
			
			PlateformCanvasArray = new CBuildingCanvas[BuildingRules.PlateformArray.Count];
			for(int i=0; i<BuildingRules.PlateformArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.PlateformArray[i];
				PlateformCanvasArray[i] = new CBuildingCanvas();
				PlateformCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
			
			FortressCanvasArray = new CBuildingCanvas[BuildingRules.FortressArray.Count];
			for(int i=0; i<BuildingRules.FortressArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.FortressArray[i];
				FortressCanvasArray[i] = new CBuildingCanvas();
				FortressCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
			
			OutpostCanvasArray = new CBuildingCanvas[BuildingRules.OutpostArray.Count];
			for(int i=0; i<BuildingRules.OutpostArray.Count; i++)
			{ 
				CBuilding building = (CBuilding)BuildingRules.OutpostArray[i];
				OutpostCanvasArray[i] = new CBuildingCanvas();
				OutpostCanvasArray[i].SetPictureFile(building.GraphicsPath);
			}
		}



		/// <summary>
		/// Picks the table by category, then bounds-checks i against that category's rules
		/// collection. Example: (Mine, 0) returns the first mine canvas if at least one mine is
		/// defined, and (None, 0) returns null.
		/// </summary>
		public CBuildingCanvas this [CBuildingCanvasArray.eType type, int i]
		{ 
	    get 
			{ 
				switch (type)
				{
					case CBuildingCanvasArray.eType.Airbase:
					if(i>=0 && i<BuildingRules.AirbaseArray.Count)
						return AirbaseCanvasArray[i]; 
	      else 
					 return null; 
					
					case CBuildingCanvasArray.eType.Harbour:
					if(i>=0 && i<BuildingRules.HarbourArray.Count)
						return HarbourCanvasArray[i]; 
	      else 
					 return null; 

					case CBuildingCanvasArray.eType.Colony:
					if(i>=0 && i<BuildingRules.ColonyArray.Count)
						return ColonyCanvasArray[i]; 
	      else 
					 return null; 

					case CBuildingCanvasArray.eType.Mine:
	      if(i>=0 && i<BuildingRules.MineArray.Count)
						return MineCanvasArray[i]; 
	      else 
					 return null; 

					case CBuildingCanvasArray.eType.Plateform:
	      if(i>=0 && i<BuildingRules.PlateformArray.Count)
						return PlateformCanvasArray[i]; 
	      else 
					 return null; 

					case CBuildingCanvasArray.eType.Fortress:
	      if(i>=0 && i<BuildingRules.FortressArray.Count)
						return FortressCanvasArray[i]; 
	      else 
					 return null; 

					case CBuildingCanvasArray.eType.Outpost:
	      if(i>=0 && i<BuildingRules.OutpostArray.Count)
						return OutpostCanvasArray[i]; 
	      else 
					 return null; 

					default:
					 return null; 
				}
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CVillagesCanvasArray

	public class CVillagesCanvasArray
	{
		// Types
		public enum eIndex
		{ 
			/// <summary>
			/// None is slot 0 and NbVillagesCanvas (6) is the count.
			/// </summary>
			None,
			American,
			Arab,
			Asian,
			European,
			Mediterranean,
			NbVillagesCanvas
		};

		////////////////////////////////////////////////////////////////

		protected CVillagesCanvas[] villagesCanvasArray;

		/// <summary>
		/// Unlike the other tables, this one is built per instance with no SetRules. Each of the
		/// six slots gets a fresh canvas, but no picture file is set here.
		/// </summary>
		public CVillagesCanvasArray()
		{
			villagesCanvasArray = new CVillagesCanvas[(int)eIndex.NbVillagesCanvas];
			for(int iCounter= 0; iCounter<(int)eIndex.NbVillagesCanvas; iCounter++)
			{
				villagesCanvasArray[iCounter] = new CVillagesCanvas();
			}
		}

		public CVillagesCanvas this [CVillagesCanvasArray.eIndex index]
		{ 
	    get 
			{ 
	      // Out-of-range values give null. The array exists from construction, so no setup call is
	      // needed before a lookup.
	      if( (int)index >=0 && (int)index<(int)eIndex.NbVillagesCanvas)
					{ 
	      return villagesCanvasArray[(int)index]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CRoadCanvasArray

	public class CRoadCanvasArray
	{
		/// <summary>
		/// Indexed by road level, matching the order of RoadRules.RoadLevelArray; null until
		/// SetRules runs.
		/// </summary>
		public static CRoadCanvas[] roadCanvasArray = null;

		////////////////////////////////////////////////////////////////

		public CRoadCanvasArray()
		{
		}

		// Functions
		public static void SetRules()
		{
			// Same build pattern as fortifications: one canvas per level, each entry cast to
			// RoadLevel and loaded from its GraphicsPath.
			roadCanvasArray = new CRoadCanvas[RoadRules.RoadLevelArray.Count];

			for(int iCounter= 0; iCounter<RoadRules.RoadLevelArray.Count; iCounter++)
			{
				RoadLevel roadLevel = (RoadLevel)RoadRules.RoadLevelArray[iCounter];
				roadCanvasArray[iCounter] = new CRoadCanvas();
				roadCanvasArray[iCounter].SetPictureFile( roadLevel.GraphicsPath);
			}
		}

		public CRoadCanvas this [int i]
		{ 
	    get 
			{ 
	      // Bounded by the current rules count, so RoadLevelArray must keep the length it had when
	      // SetRules ran.
	      if( i >=0 && i<RoadRules.RoadLevelArray.Count)
					{ 
	      return roadCanvasArray[i]; } 
	      else 
					{ 
	      return null; 
					} 
			}
		}
	}

	////////////////////////////////////////////////////////////////
	// CVisibilityTile

	public class CVisibilityTile
	{
		/// <summary>
		/// Sprite-grid row and column read by Render. They start at 5 and keep that cell until
		/// SelectSprite first runs, after which each lies between 0 and 8.
		/// </summary>
		ushort line = 5; 
		ushort column = 5;
		
		public static System.Random random = null;
		
		public CVisibilityCanvasArray.eIndex VisibilityCanvas;
		
		////////////////////////////////////////////////////////////////

		public void SelectSprite(CSquare.eVisibility Left, CSquare.eVisibility Right, CSquare.eVisibility Top, CSquare.eVisibility Bottom)
		{
			line = 0;
			column = 0;
				
			if (Left == CSquare.eVisibility.Unseen)
				column = 3;
	    else if (Left == CSquare.eVisibility.Seen)
        column = 6;
			
			// Top is added to rather than assigned, so this test must come after the Left test;
			// the same holds for Right after Bottom.
			if (Top == CSquare.eVisibility.Unseen)
				column += 1;
	    else if (Top == CSquare.eVisibility.Seen)
        column += 2;

			if (Bottom == CSquare.eVisibility.Unseen)
				line = 3;
	    else if (Bottom == CSquare.eVisibility.Seen)
        line = 6;

			if (Right == CSquare.eVisibility.Unseen)
				line += 1;
	    else if (Right == CSquare.eVisibility.Seen)
        line += 2;
		}

		/// <summary>
		/// Records the SeenUnseenUnknown canvas as the tile's overlay and then derives the grid
		/// cell from the four neighbours.
		/// </summary>
		public void SelectTileVisibility(CSquare.eVisibility Left, CSquare.eVisibility Right, CSquare.eVisibility Top, CSquare.eVisibility Bottom)
		{
			this.VisibilityCanvas = CVisibilityCanvasArray.eIndex.SeenUnseenUnknown;
			this.SelectSprite(Left, Right, Top, Bottom);
		}

    /// <summary>
    /// Draws the chosen cell at the map square's screen position in two layers. The
    /// SeenUnseenUnknown sprite goes first at 70% opacity, then the Total sprite at full opacity on
    /// top, and a null cell in either layer is skipped.
    /// </summary>
    public void Render(ref System.Drawing.Graphics graphics, int lineMap, int columnMap,ref CVisibilityCanvasArray visibilityCanvasArray)
    {
			ColorMatrix cm = new ColorMatrix();

			// An otherwise identity colour matrix whose alpha scale is 0.7, so colours stay
			// unchanged and every pixel's opacity is multiplied by 0.7.
			cm.Matrix33 = 0.7f; 

			ImageAttributes ia = new ImageAttributes();
			ia.SetColorMatrix(cm);

			// Columns sit half a square width apart and start half a width left of zero, so column
			// c begins at (c − 1) half widths.
			int leftTile = columnMap * CIsoLibrary.SquareHalfWidth - CIsoLibrary.SquareHalfWidth;
			// Rows are a full square height apart and start half a height above zero; odd columns
			// move back down by that half. Example: lineMap 2 and columnMap 3 give a left edge of
			// 2 half widths and a top of exactly 2 square heights.
			int topTile = lineMap * CIsoLibrary.SquareHeight - CIsoLibrary.SquareHalfHeight;
			if (columnMap%2 != 0)
	      topTile = topTile + CIsoLibrary.SquareHalfHeight; // odd columns scrolling down half a square

			if ( visibilityCanvasArray[CVisibilityCanvasArray.eIndex.SeenUnseenUnknown].TilesArray[line, column] != null )
			{
				// The destination and source rectangles are both SquareWidth × SquareHeight, so
				// only the sprite's top-left square is drawn, unscaled, through the translucent
				// attributes.
				graphics.DrawImage(visibilityCanvasArray[CVisibilityCanvasArray.eIndex.SeenUnseenUnknown].TilesArray[line, column],
	                          new System.Drawing.Rectangle(leftTile, topTile, CIsoLibrary.SquareWidth, CIsoLibrary.SquareHeight),
	                          0, 0,
	                          CIsoLibrary.SquareWidth, CIsoLibrary.SquareHeight,
	                          GraphicsUnit.Pixel,
	                          ia);
			}
			if ( visibilityCanvasArray[CVisibilityCanvasArray.eIndex.Total].TilesArray[line, column] != null )
			{
				// This overload takes no attributes and no target size, so the Total sprite is
				// drawn opaque at the image's own size.
				graphics.DrawImage(visibilityCanvasArray[CVisibilityCanvasArray.eIndex.Total].TilesArray[line, column],
	                          leftTile, topTile);
			}
			// Releases the attributes built for this call; Render creates a new set each time it
			// runs.
			ia.Dispose();
		}

	}
}
