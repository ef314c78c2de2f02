/*
 * Keeps the editable rule set in static state and converts it to and from a serializable snapshot.
 * BuildingRules holds one ArrayList of CBuilding levels per building kind: Default fills them with
 * built-in levels, and AddLevel appends a placeholder level, re-runs the building canvas setup and
 * sets Rules.Changed. SerializableRules.Save copies the LandscapeGraphics picture paths and the
 * road, farming, fortification and building lists into its own fields. Load writes them back, then
 * re-runs the tile canvas arrays' SetRules under a progress window. Scenario bundles such a
 * snapshot with a world map.
 */
using System;
using System.Collections;

namespace BELLERO
{
	/// <summary>
	/// Summary description for BuildingRules.
	/// </summary>
	public class BuildingRules
	{
		/// <summary>
		/// Each list holds one CBuilding per level, with index 0 as the first level. The lists are
		/// null until Default assigns them, so Default has to run before AddLevel,
		/// SerializableRules.Save or SerializableRules.Load touches them.
		/// </summary>
		public static ArrayList	AirbaseArray;
		public static ArrayList	HarbourArray;
		public static ArrayList ColonyArray;

		public static ArrayList	FortressArray;
		public static ArrayList	MineArray;
		public static ArrayList	OutpostArray;
		public static ArrayList	PlateformArray;

		public BuildingRules()
		{
		}

		/// <summary>
		/// Appends one level to the end of list. Its name is numbered from the count before the
		/// add, so a list holding 4 levels gets "Level 5", and its GraphicsPath is placeholder text
		/// rather than a file path. The list is only added to and never reassigned, so the static
		/// field passed by ref keeps the same ArrayList.
		/// </summary>
		public static void AddLevel(ref ArrayList list)
		{
			CBuilding building = new CBuilding();
			// Default name
			building.Name = "Level " + (list.Count + 1) ;
			// Default picture
			building.GraphicsPath = "<Not specified>";

			// The entry is added before Tile.CBuildingCanvasArray.SetRules is re-run, so that call
			// runs with the list already grown; Rules.Changed is set last to mark the rules as
			// modified.
			list.Add(building);

			// Update building canvas array
			Tile.CBuildingCanvasArray.SetRules();

			// Flag rules as changed
			Rules.Changed = true;
		}

		/// <summary>
		/// Each of these wrappers passes a different static list by ref to AddLevel; apart from
		/// that choice they behave identically.
		/// </summary>
		public static void AddFortressLevel()
		{
			AddLevel(ref FortressArray);
		}
		public static void AddOutpostLevel()
		{
			AddLevel(ref OutpostArray);
		}
		public static void AddAirbaseLevel()
		{
			AddLevel(ref AirbaseArray);
		}
		public static void AddHarbourLevel()
		{
			AddLevel(ref HarbourArray);
		}
		public static void AddMineLevel()
		{
			AddLevel(ref MineArray);
		}
		public static void AddPlateformLevel()
		{
			AddLevel(ref PlateformArray);
		}
		public static void AddColonyLevel()
		{
			AddLevel(ref ColonyArray);
		}

		/// <summary>
		/// Replaces every building list with a new ArrayList of built-in levels, discarding any
		/// levels added earlier. Paths are written with backslashes, which
		/// CBuildingCanvas.SetPictureFile swaps for the platform separator before opening. After
		/// each kind, progressBar.Maximum grows by that list's Count, in step with the single
		/// progress step CBuildingCanvas.SetPictureFile takes per call. Maximum is only added to
		/// here, never reset, so each call raises it by 19 over its previous value.
		/// </summary>
		public static void Default()
		{
			AirbaseArray = new ArrayList(2);
			AirbaseArray.Clear();
			CBuilding building = new CBuilding();
			building.Name = "Airfield";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Airbase\\Level1.gif";
			AirbaseArray.Add(building);

			building = new CBuilding();
			building.Name = "Airbase";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Airbase\\Level2.gif";
			AirbaseArray.Add(building);

			// Airbase adds 2 steps; the notes below trace the running sum that Default adds.
			Forms.ProgressWindow.progressBar.Maximum += AirbaseArray.Count;

			HarbourArray = new ArrayList(1);
			HarbourArray.Clear();
			building = new CBuilding();
			building.Name = "Harbour";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Harbour\\Level1.gif";
			HarbourArray.Add(building);

			Forms.ProgressWindow.progressBar.Maximum += HarbourArray.Count;

			ColonyArray = new ArrayList(4);
			ColonyArray.Clear();
			building = new CBuilding();
			building.Name = "Level 1 ";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Colony\\Level1.gif";
			ColonyArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 2";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Colony\\Level2.gif";
			ColonyArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 3";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Colony\\Level3.gif";
			ColonyArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 4";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Colony\\Level4.gif";
			ColonyArray.Add(building);

			// Running total so far: 2 + 1 + 4 = 7.
			Forms.ProgressWindow.progressBar.Maximum += ColonyArray.Count;

			FortressArray = new ArrayList(4);
			FortressArray.Clear();
			building = new CBuilding();
			building.Name = "Level 1";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Fortress\\Level1.gif";
			FortressArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 2";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Fortress\\Level2.gif";
			FortressArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 3";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Fortress\\Level3.gif";
			FortressArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 4";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Fortress\\Level4.gif";
			FortressArray.Add(building);

			// Running total so far: 11.
			Forms.ProgressWindow.progressBar.Maximum += FortressArray.Count;

			OutpostArray = new ArrayList(4);
			OutpostArray.Clear();
			building = new CBuilding();
			building.Name = "Level 1";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Outpost\\Level1.gif";
			OutpostArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 2";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Outpost\\Level2.gif";
			OutpostArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 3";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Outpost\\Level3.gif";
			OutpostArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 4";
			// The fourth outpost level points at Radar.gif rather than a Level4 file.
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Outpost\\Radar.gif";
			OutpostArray.Add(building);

			// Running total so far: 15.
			Forms.ProgressWindow.progressBar.Maximum += OutpostArray.Count;

			MineArray = new ArrayList(3);
			MineArray.Clear();
			building = new CBuilding();
			building.Name = "Level 1";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Mines\\Level1.gif";
			MineArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 2";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Mines\\Level2.gif";
			MineArray.Add(building);

			building = new CBuilding();
			building.Name = "Level 3";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Mines\\Level3.gif";
			MineArray.Add(building);

			// Running total so far: 18.
			Forms.ProgressWindow.progressBar.Maximum += MineArray.Count;

			PlateformArray = new ArrayList(1);
			PlateformArray.Clear();
			building = new CBuilding();
			building.Name = "Plateform";
			building.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Buildings\\Plateform\\Level1.gif";
			PlateformArray.Add(building);

			// The single Plateform level brings the total added by Default to 19.
			Forms.ProgressWindow.progressBar.Maximum += PlateformArray.Count;
		}
	}

	/// <summary>
	/// Serializable snapshot of the otherwise static rule state. Static fields are not part of a
	/// serialized object graph, so Save copies them into these instance fields first. Every type
	/// stored here, including RoadLevel, FarmingLevel, FortificationLevel and CBuilding, must
	/// itself be serializable for the formatter to write it.
	/// </summary>
	[ Serializable ] public class SerializableRules
	{
		/// <summary>
		/// Each string mirrors the LandscapeGraphics field of the same name and is copied one to
		/// one by Save and Load, so a new picture path needs a field here plus a line in both
		/// methods.
		/// </summary>
		public string FowUnknown;
		public string FowUnseen;
		public string BgCoastSeaOcean;
		public string BgOceanOceanOcean;
		public string BgSeaSeaSea;
		public string BgDesertGrasslandCoast;
		public string BgDesertGrasslandPlain;
		public string BgDesertPlainCoast;
		public string BgGrasslandGrasslandCoast;
		public string BgPlainGrasslandCoast;
		public string BgTundraGrasslandCoast;
		public string RvHills_Grassland;
		public string RvHills_Tundra;
		public string RvHills_Desert;
		public string RvHills_Plain;
		public string RvHills_Grassland_Forest;
		public string RvHills_Grassland_PineForest;
		public string RvHills_Grassland_Jungle;
		public string RvHills_Plain_Forest;
		public string RvHills_Plain_PineForest;
		public string RvHills_Tundra_Forest;
		public string RvHills_Tundra_PineForest;
		public string RvMountains_Grassland;
		public string RvMountains_Plain;
		public string RvMountains_Tundra;
		public string RvMountains_Desert;
		public string RvMountains_Grassland_Forest;
		public string RvMountains_Grassland_Jungle;
		public string RvMountains_Plain_Forest;
		public string RvMountains_Tundra_Forest;
		public string RvHighMountains_Grassland;
		public string RvHighMountains_Plain;
		public string RvHighMountains_Tundra;
		public string RvHighMountains_Desert;
		public string RvVolcano_Grassland;
		public string RvVolcano_Plain;
		public string RvVolcano_Tundra;
		public string RvVolcano_Desert;
		public string RvVolcano_Grassland_Forest;
		public string RvVolcano_Grassland_Jungle;
		public string RvVolcano_Plain_Forest;
		public string RvVolcano_Tundra_Forest;
		public string RvGrassland_Forest;
		public string RvGrassland_PineForest;
		public string RvGrassland_Jungle;
		public string RvPlain_Forest;
		public string RvTundra_Forest;
		public string RvTundra_PineForest;
		public string RvMarsh;
		public string RvSwamp;
		public string RiverMinor;
		public string RiverMajor;
		public string RiverMinorDelta;
		public string RiverMajorDelta;

		/// <summary>
		/// Typed arrays take the place of the static ArrayLists and hold their elements in list
		/// order. Save sizes each array to its list's Count, so a kind with no levels is stored as
		/// an empty array rather than null, which Load's foreach loops depend on.
		/// </summary>
		public RoadLevel[]	roadLevels;
		public FarmingLevel[]	farmingLevels;
		public FortificationLevel[]	fortificationLevels;
		public CBuilding[]		airbaseLevels;
		public CBuilding[]		harbourLevels;
		public CBuilding[]		outpostLevels;
		public CBuilding[]		colonyLevels;
		public CBuilding[]		fortressLevels;
		public CBuilding[]		mineLevels;
		public CBuilding[]		plateformLevels;

		public SerializableRules()
		{
		}

		/// <summary>
		/// Copies the current static rule state into this object. The snapshot reflects the moment
		/// of the call: levels added to or removed from the lists afterwards are not reflected
		/// until Save runs again. No files are read and no canvases are touched.
		/// </summary>
		public void Save()
		{
			// Landscape graphics
			FowUnknown = LandscapeGraphics.FowUnknown;
			FowUnseen = LandscapeGraphics.FowUnseen;
			BgCoastSeaOcean = LandscapeGraphics.BgCoastSeaOcean;
			BgOceanOceanOcean = LandscapeGraphics.BgOceanOceanOcean;
			BgSeaSeaSea = LandscapeGraphics.BgSeaSeaSea;
			BgDesertGrasslandCoast = LandscapeGraphics.BgDesertGrasslandCoast;
			BgDesertGrasslandPlain = LandscapeGraphics.BgDesertGrasslandPlain;
			BgDesertPlainCoast = LandscapeGraphics.BgDesertPlainCoast;
			BgGrasslandGrasslandCoast = LandscapeGraphics.BgGrasslandGrasslandCoast;
			BgPlainGrasslandCoast = LandscapeGraphics.BgPlainGrasslandCoast;
			BgTundraGrasslandCoast = LandscapeGraphics.BgTundraGrasslandCoast;
			RvHills_Grassland = LandscapeGraphics.RvHills_Grassland;
			RvHills_Tundra = LandscapeGraphics.RvHills_Tundra;
			RvHills_Desert = LandscapeGraphics.RvHills_Desert;
			RvHills_Plain = LandscapeGraphics.RvHills_Plain;
			RvHills_Grassland_Forest = LandscapeGraphics.RvHills_Grassland_Forest;
			RvHills_Grassland_PineForest = LandscapeGraphics.RvHills_Grassland_PineForest;
			RvHills_Grassland_Jungle = LandscapeGraphics.RvHills_Grassland_Jungle;
			RvHills_Plain_Forest = LandscapeGraphics.RvHills_Plain_Forest;
			RvHills_Plain_PineForest = LandscapeGraphics.RvHills_Plain_PineForest;
			RvHills_Tundra_Forest = LandscapeGraphics.RvHills_Tundra_Forest;
			RvHills_Tundra_PineForest = LandscapeGraphics.RvHills_Tundra_PineForest;
			RvMountains_Grassland = LandscapeGraphics.RvMountains_Grassland;
			RvMountains_Plain = LandscapeGraphics.RvMountains_Plain;
			RvMountains_Tundra = LandscapeGraphics.RvMountains_Tundra;
			RvMountains_Desert = LandscapeGraphics.RvMountains_Desert;
			RvMountains_Grassland_Forest = LandscapeGraphics.RvMountains_Grassland_Forest;
			RvMountains_Grassland_Jungle = LandscapeGraphics.RvMountains_Grassland_Jungle;
			RvMountains_Plain_Forest = LandscapeGraphics.RvMountains_Plain_Forest;
			RvMountains_Tundra_Forest = LandscapeGraphics.RvMountains_Tundra_Forest;
			RvHighMountains_Grassland = LandscapeGraphics.RvHighMountains_Grassland;
			RvHighMountains_Plain = LandscapeGraphics.RvHighMountains_Plain;
			RvHighMountains_Tundra = LandscapeGraphics.RvHighMountains_Tundra;
			RvHighMountains_Desert = LandscapeGraphics.RvHighMountains_Desert;
			RvVolcano_Grassland = LandscapeGraphics.RvVolcano_Grassland;
			RvVolcano_Plain = LandscapeGraphics.RvVolcano_Plain;
			RvVolcano_Tundra = LandscapeGraphics.RvVolcano_Tundra;
			RvVolcano_Desert = LandscapeGraphics.RvVolcano_Desert;
			RvVolcano_Grassland_Forest = LandscapeGraphics.RvVolcano_Grassland_Forest;
			RvVolcano_Grassland_Jungle = LandscapeGraphics.RvVolcano_Grassland_Jungle;
			RvVolcano_Plain_Forest = LandscapeGraphics.RvVolcano_Plain_Forest;
			RvVolcano_Tundra_Forest = LandscapeGraphics.RvVolcano_Tundra_Forest;
			RvGrassland_Forest = LandscapeGraphics.RvGrassland_Forest;
			RvGrassland_PineForest = LandscapeGraphics.RvGrassland_PineForest;
			RvGrassland_Jungle = LandscapeGraphics.RvGrassland_Jungle;
			RvPlain_Forest = LandscapeGraphics.RvPlain_Forest;
			RvTundra_Forest = LandscapeGraphics.RvTundra_Forest;
			RvTundra_PineForest = LandscapeGraphics.RvTundra_PineForest;
			RvMarsh = LandscapeGraphics.RvMarsh;
			RvSwamp = LandscapeGraphics.RvSwamp;
			RiverMinor = LandscapeGraphics.RiverMinor;
			RiverMajor = LandscapeGraphics.RiverMajor;
			RiverMinorDelta = LandscapeGraphics.RiverMinorDelta;
			RiverMajorDelta = LandscapeGraphics.RiverMajorDelta;

		// Roads
		roadLevels = new RoadLevel[RoadRules.RoadLevelArray.Count];
		// Each ArrayList is turned into a typed array element by element; the cast throws
		// InvalidCastException if a list holds an object of another type.
		for (int i = 0; i < RoadRules.RoadLevelArray.Count; i++)
		{
			roadLevels[i] = (RoadLevel)RoadRules.RoadLevelArray[i];
		}

		// Farmings
		farmingLevels = new FarmingLevel[FarmingRules.FarmingLevelArray.Count];
		for (int i = 0; i < FarmingRules.FarmingLevelArray.Count; i++)
		{
			farmingLevels[i] = (FarmingLevel)FarmingRules.FarmingLevelArray[i];
		}

		// Fortifications
		fortificationLevels = new FortificationLevel[FortificationRules.FortificationLevelArray.Count];
		for (int i = 0; i < FortificationRules.FortificationLevelArray.Count; i++)
		{
			fortificationLevels[i] = (FortificationLevel)FortificationRules.FortificationLevelArray[i];
		}

		// Buildings
		airbaseLevels = new CBuilding[BuildingRules.AirbaseArray.Count];
		// Building lists are copied the same way, one array per kind. Reading Count needs each
		// list to exist, which holds once BuildingRules.Default has run.
		for (int i = 0; i < BuildingRules.AirbaseArray.Count; i++)
		{
			airbaseLevels[i] = (CBuilding)BuildingRules.AirbaseArray[i];
		}
		harbourLevels = new CBuilding[BuildingRules.HarbourArray.Count];
		for (int i = 0; i < BuildingRules.HarbourArray.Count; i++)
		{
			harbourLevels[i] = (CBuilding)BuildingRules.HarbourArray[i];
		}
		colonyLevels = new CBuilding[BuildingRules.ColonyArray.Count];
		for (int i = 0; i < BuildingRules.ColonyArray.Count; i++)
		{
			colonyLevels[i] = (CBuilding)BuildingRules.ColonyArray[i];
		}
		fortressLevels = new CBuilding[BuildingRules.FortressArray.Count];
		for (int i = 0; i < BuildingRules.FortressArray.Count; i++)
		{
			fortressLevels[i] = (CBuilding)BuildingRules.FortressArray[i];
		}
		mineLevels = new CBuilding[BuildingRules.MineArray.Count];
		for (int i = 0; i < BuildingRules.MineArray.Count; i++)
		{
			mineLevels[i] = (CBuilding)BuildingRules.MineArray[i];
		}
		outpostLevels = new CBuilding[BuildingRules.OutpostArray.Count];
		for (int i = 0; i < BuildingRules.OutpostArray.Count; i++)
		{
			outpostLevels[i] = (CBuilding)BuildingRules.OutpostArray[i];
		}
		plateformLevels = new CBuilding[BuildingRules.PlateformArray.Count];
		for (int i = 0; i < BuildingRules.PlateformArray.Count; i++)
		{
			plateformLevels[i] = (CBuilding)BuildingRules.PlateformArray[i];
		}
	}

		/// <summary>
		/// Restores the static rule state from this snapshot and reloads the tile graphics while a
		/// progress window is shown. Order matters: the LandscapeGraphics paths and all level lists
		/// are written first, and the canvas arrays' SetRules run only afterwards. For example,
		/// CVisibilityCanvasArray.SetRules reads LandscapeGraphics.FowUnseen and FowUnknown.
		/// </summary>
		public void Load()
		{
			// Display progress bar
			Forms.ProgressWindow form = new Forms.ProgressWindow();
			form.Show();
			// The Log form is created before any loading starts and is shown only at the end
			// through ShowError, after every canvas array has been set up.
			Forms.Log log = new Forms.Log();

			Forms.ProgressWindow.progressBar.Minimum = 0;
            // The bar starts at 0 with a base Maximum of 44, and each level restored below adds
            // one more step. CBuildingCanvas, CCanvas and CVisibilityCanvas only advance Value
            // while it is below Maximum, so a total that falls short leaves the bar full instead
            // of overflowing it.
            Forms.ProgressWindow.progressBar.Maximum = 44;

			// Landscape graphics
			LandscapeGraphics.FowUnknown = FowUnknown;
			LandscapeGraphics.FowUnseen = FowUnseen;
			LandscapeGraphics.BgCoastSeaOcean = BgCoastSeaOcean;
			LandscapeGraphics.BgOceanOceanOcean = BgOceanOceanOcean;
			LandscapeGraphics.BgSeaSeaSea = BgSeaSeaSea;
			LandscapeGraphics.BgDesertGrasslandCoast = BgDesertGrasslandCoast;
			LandscapeGraphics.BgDesertGrasslandPlain = BgDesertGrasslandPlain;
			LandscapeGraphics.BgDesertPlainCoast = BgDesertPlainCoast;
			LandscapeGraphics.BgGrasslandGrasslandCoast = BgGrasslandGrasslandCoast;
			LandscapeGraphics.BgPlainGrasslandCoast = BgPlainGrasslandCoast;
			LandscapeGraphics.BgTundraGrasslandCoast = BgTundraGrasslandCoast;
			LandscapeGraphics.RvHills_Grassland = RvHills_Grassland;
			LandscapeGraphics.RvHills_Tundra = RvHills_Tundra;
			LandscapeGraphics.RvHills_Desert = RvHills_Desert;
			LandscapeGraphics.RvHills_Plain = RvHills_Plain;
			LandscapeGraphics.RvHills_Grassland_Forest = RvHills_Grassland_Forest;
			LandscapeGraphics.RvHills_Grassland_PineForest = RvHills_Grassland_PineForest;
			LandscapeGraphics.RvHills_Grassland_Jungle = RvHills_Grassland_Jungle;
			LandscapeGraphics.RvHills_Plain_Forest = RvHills_Plain_Forest;
			LandscapeGraphics.RvHills_Plain_PineForest = RvHills_Plain_PineForest;
			LandscapeGraphics.RvHills_Tundra_Forest = RvHills_Tundra_Forest;
			LandscapeGraphics.RvHills_Tundra_PineForest = RvHills_Tundra_PineForest;
			LandscapeGraphics.RvMountains_Grassland = RvMountains_Grassland;
			LandscapeGraphics.RvMountains_Plain = RvMountains_Plain;
			LandscapeGraphics.RvMountains_Tundra = RvMountains_Tundra;
			LandscapeGraphics.RvMountains_Desert = RvMountains_Desert;
			LandscapeGraphics.RvMountains_Grassland_Forest = RvMountains_Grassland_Forest;
			LandscapeGraphics.RvMountains_Grassland_Jungle = RvMountains_Grassland_Jungle;
			LandscapeGraphics.RvMountains_Plain_Forest = RvMountains_Plain_Forest;
			LandscapeGraphics.RvMountains_Tundra_Forest = RvMountains_Tundra_Forest;
			LandscapeGraphics.RvHighMountains_Grassland = RvHighMountains_Grassland;
			LandscapeGraphics.RvHighMountains_Plain = RvHighMountains_Plain;
			LandscapeGraphics.RvHighMountains_Tundra = RvHighMountains_Tundra;
			LandscapeGraphics.RvHighMountains_Desert = RvHighMountains_Desert;
			LandscapeGraphics.RvVolcano_Grassland = RvVolcano_Grassland;
			LandscapeGraphics.RvVolcano_Plain = RvVolcano_Plain;
			LandscapeGraphics.RvVolcano_Tundra = RvVolcano_Tundra;
			LandscapeGraphics.RvVolcano_Desert = RvVolcano_Desert;
			LandscapeGraphics.RvVolcano_Grassland_Forest = RvVolcano_Grassland_Forest;
			LandscapeGraphics.RvVolcano_Grassland_Jungle = RvVolcano_Grassland_Jungle;
			LandscapeGraphics.RvVolcano_Plain_Forest = RvVolcano_Plain_Forest;
			LandscapeGraphics.RvVolcano_Tundra_Forest = RvVolcano_Tundra_Forest;
			LandscapeGraphics.RvGrassland_Forest = RvGrassland_Forest;
			LandscapeGraphics.RvGrassland_PineForest = RvGrassland_PineForest;
			LandscapeGraphics.RvGrassland_Jungle = RvGrassland_Jungle;
			LandscapeGraphics.RvPlain_Forest = RvPlain_Forest;
			LandscapeGraphics.RvTundra_Forest = RvTundra_Forest;
			LandscapeGraphics.RvTundra_PineForest = RvTundra_PineForest;
			LandscapeGraphics.RvMarsh = RvMarsh;
			LandscapeGraphics.RvSwamp = RvSwamp;
			LandscapeGraphics.RiverMinor = RiverMinor;
			LandscapeGraphics.RiverMajor = RiverMajor;
			LandscapeGraphics.RiverMinorDelta = RiverMinorDelta;
			LandscapeGraphics.RiverMajorDelta = RiverMajorDelta;

			// Roads
		RoadRules.RoadLevelArray.Clear();
		// Each list is cleared and refilled from its array in the same order, adding one progress
		// step per element. Clear acts on the existing ArrayList, so the static list must already
		// exist when Load runs, and a null array here makes the foreach throw.
		foreach (RoadLevel level in roadLevels)
		{
			RoadRules.RoadLevelArray.Add(level);
			Forms.ProgressWindow.progressBar.Maximum += 1;
		}

		// Farmings
		FarmingRules.FarmingLevelArray.Clear();
		foreach (FarmingLevel level in farmingLevels)
		{
			FarmingRules.FarmingLevelArray.Add(level);
			Forms.ProgressWindow.progressBar.Maximum += 1;
		}

		// Fortifications
		FortificationRules.FortificationLevelArray.Clear();
		foreach (FortificationLevel level in fortificationLevels)
		{
			FortificationRules.FortificationLevelArray.Add(level);
			Forms.ProgressWindow.progressBar.Maximum += 1;
		}
		
		// Buildings
		BuildingRules.AirbaseArray.Clear();
		// Building lists are refilled the same way, one per kind. The lists are independent of
		// each other, so the order of the kinds here does not change the result.
		foreach (CBuilding level in airbaseLevels)
		{
			BuildingRules.AirbaseArray.Add(level);
			Forms.ProgressWindow.progressBar.Maximum += 1;
		}
		BuildingRules.HarbourArray.Clear();
		foreach (CBuilding level in harbourLevels)
		{
			BuildingRules.HarbourArray.Add(level);
				Forms.ProgressWindow.progressBar.Maximum += 1;
			}
			BuildingRules.OutpostArray.Clear();
			foreach (CBuilding level in outpostLevels)
			{
				BuildingRules.OutpostArray.Add(level);
				Forms.ProgressWindow.progressBar.Maximum += 1;
			}
			BuildingRules.FortressArray.Clear();
			foreach (CBuilding level in fortressLevels)
			{
				BuildingRules.FortressArray.Add(level);
				Forms.ProgressWindow.progressBar.Maximum += 1;
			}
			BuildingRules.MineArray.Clear();
			foreach (CBuilding level in mineLevels)
			{
				BuildingRules.MineArray.Add(level);
				Forms.ProgressWindow.progressBar.Maximum += 1;
			}
			BuildingRules.PlateformArray.Clear();
			foreach (CBuilding level in plateformLevels)
			{
				BuildingRules.PlateformArray.Add(level);
				Forms.ProgressWindow.progressBar.Maximum += 1;
			}
			BuildingRules.ColonyArray.Clear();
			foreach (CBuilding level in colonyLevels)
			{
				BuildingRules.ColonyArray.Add(level);
				Forms.ProgressWindow.progressBar.Maximum += 1;
			}

			// Update tile canvases
			Tile.CFarmingCanvasArray.SetRules();
			Tile.CFortificationCanvasArray.SetRules();
			Tile.CBuildingCanvasArray.SetRules();
			Tile.CRoadCanvasArray.SetRules();
			Tile.CBackgroundCanvasArray.SetRules();
			Tile.CReliefCanvasArray.SetRules();
			Tile.CRiverCanvasArray.SetRules();
			// Canvas arrays are set up only after every path and list above is in place; the
			// visibility one allocates a fresh two-element array and loads it from FowUnseen and
			// FowUnknown. Afterwards the rules are flagged as changed, errors collected in the log
			// are shown, and the progress window is disposed.
			Tile.CVisibilityCanvasArray.SetRules();

			// Flag rules as changed
			Rules.Changed = true;

			// Show error report
			log.ShowError();

			// End progress bar
			form.Dispose();
		}
	}

	/// <summary>
	/// Serializable bundle of a rule snapshot and a world map, written and read as one object.
	/// Scenario calls neither Save nor Load, so the caller fills rules with Save before writing and
	/// calls rules.Load after reading to push the values back into the static classes.
	/// </summary>
	[ Serializable ] public class Scenario
	{
		public SerializableRules rules;
		public BELLERO.Map.CWorldMap map;

		public Scenario()
		{
		}
	}
}
