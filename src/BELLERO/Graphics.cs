/*
 * Keeps the terrain graphics file paths that the editor works with, and the lists of farming,
 * road, fortification and building entries that each carry their own paths. Each Default method
 * builds relative paths under the default set folder and adds to the shared progress bar's
 * Maximum, one step per file it names, so ProgressWindow.progressBar must exist before any Default
 * runs. Each setter stores the new path, calls SetRules on the matching canvas array class and
 * sets Rules.Changed. The level lists are ArrayLists created only by Default, so AddLevel must not
 * run before the matching Default.
 */
using System;
using System.Runtime.Serialization.Formatters.Binary;
using System.Collections;
using System.Windows.Forms;
using BELLERO.Tile;
using BELLERO.Forms;

namespace BELLERO
{
	/// <summary>
	/// Everything here is static, so the constructor below is never needed to reach the paths. The
	/// BI_ constants hold folder and file names, and Default joins them into the public fields. The
	/// public fields can then be replaced one at a time through the three indexed setters.
	/// </summary>
	public class LandscapeGraphics
	{
		/// <summary>
		/// Each folder ends in a backslash, so Default can join it to a file name with plain
		/// concatenation. For example, FowUnknown becomes
		/// ".\GFX\Terrain\_DefaultSet\FogOfWar\Unknown.zip". No setter below takes either fog of
		/// war path.
		/// </summary>
		protected const string BI_FolderTerrainFogOfWar = ".\\GFX\\Terrain\\_DefaultSet\\FogOfWar\\";
		protected const string BI_FowUnknown = "Unknown.zip";
		protected const string BI_FowUnseen  = "FogOfWar";
		protected const string BI_FolderTerrainBackground = ".\\GFX\\Terrain\\_DefaultSet\\Background\\";
		/// <summary>
		/// These nine background names are reached through SetBackgroundGfxFile with indices 0 to
		/// 8, in the order they are declared here.
		/// </summary>
		protected const string BI_BgCoastSeaOcean			= "WCSO.Gfx_Terrain";
		protected const string BI_BgOceanOceanOcean			= "WOOO.Gfx_Terrain";
		protected const string BI_BgSeaSeaSea				= "WSSS.Gfx_Terrain";
		protected const string BI_BgDesertGrasslandCoast	= "XDGC.Gfx_Terrain";
		protected const string BI_BgDesertGrasslandPlain	= "XDGP.Gfx_Terrain";
		protected const string BI_BgDesertPlainCoast		= "XDPC.Gfx_Terrain";
		protected const string BI_BgGrasslandGrasslandCoast	= "XGGC.Gfx_Terrain";
		protected const string BI_BgPlainGrasslandCoast		= "XPGC.Gfx_Terrain";
		protected const string BI_BgTundraGrasslandCoast	= "XTGC.Gfx_Terrain"; 

		protected const string BI_FolderTerrainReliefVegetation = ".\\GFX\\Terrain\\_DefaultSet\\Relief_Vegetation\\";
		/// <summary>
		/// These thirty-nine relief and vegetation names match indices 9 to 47 of SetReliefGfxFile,
		/// in declaration order. They also match the 39 that Default adds to the progress bar for
		/// this group.
		/// </summary>
		protected const string BI_RvHills_Grassland				= "hills_grassland.Gfx_Hill";
		protected const string BI_RvHills_Tundra				= "hills_tundra.Gfx_Hill";
		protected const string BI_RvHills_Desert				= "hills_desert.Gfx_Hill";
		protected const string BI_RvHills_Plain					= "hills_Plain.Gfx_Hill";
		protected const string BI_RvHills_Grassland_Forest		= "hills_grassland_forest.Gfx_Hill";
		protected const string BI_RvHills_Grassland_PineForest	= "hills_grassland_Pineforest.Gfx_Hill";
		protected const string BI_RvHills_Grassland_Jungle		= "hills_grassland_Jungle.Gfx_Hill";
		protected const string BI_RvHills_Plain_Forest			= "hills_plain_forest.Gfx_Hill";
		protected const string BI_RvHills_Plain_PineForest		= "hills_plain_PineForest.Gfx_Hill";
		protected const string BI_RvHills_Tundra_Forest			= "hills_tundra_forest.Gfx_Hill";
		protected const string BI_RvHills_Tundra_PineForest		= "hills_tundra_PineForest.Gfx_Hill";
		protected const string BI_RvMountains_Grassland	 		= "mountains_grassland.Gfx_Mountain";
		protected const string BI_RvMountains_Plain		 		= "mountains_Plain.Gfx_Mountain";
		protected const string BI_RvMountains_Tundra	 		= "mountains_tundra.Gfx_Mountain";
		protected const string BI_RvMountains_Desert	 		= "mountains_desert.Gfx_Mountain";
		protected const string BI_RvMountains_Grassland_Forest  = "mountains_grassland_forest.Gfx_Mountain";
		protected const string BI_RvMountains_Grassland_Jungle  = "mountains_grassland_jungle.Gfx_Mountain";
		protected const string BI_RvMountains_Plain_Forest  	= "mountains_Plain_forest.Gfx_Mountain";
		protected const string BI_RvMountains_Tundra_Forest  	= "mountains_tundra_forest.Gfx_Mountain";
		protected const string BI_RvHighMountains_Grassland	 	= "highMountains_Grassland.Gfx_Mountain";
		protected const string BI_RvHighMountains_Plain		 	= "highMountains_Plain.Gfx_Mountain";
		protected const string BI_RvHighMountains_Tundra	 	= "highMountains_Tundra.Gfx_Mountain";
		protected const string BI_RvHighMountains_Desert	 	= "highMountains_Desert.Gfx_Mountain";
		/// <summary>
		/// Several volcano entries share a file name. Plain and Desert use the same file as
		/// Grassland, and Plain_Forest and Tundra_Forest use the Grassland_Forest file. Until one
		/// of them is set through SetReliefGfxFile, those entries hold identical paths.
		/// </summary>
		protected const string BI_RvVolcano_Grassland	 		= "Volcanos_Grassland.Gfx_Mountain";
		protected const string BI_RvVolcano_Plain	 			= "Volcanos_Grassland.Gfx_Mountain";
		protected const string BI_RvVolcano_Tundra	 			= "Volcanos_Snow.Gfx_Mountain";
		protected const string BI_RvVolcano_Desert      		= "Volcanos_Grassland.Gfx_Mountain";
		protected const string BI_RvVolcano_Grassland_Forest     = "Volcanos_Grassland_Forest.Gfx_Mountain";
		protected const string BI_RvVolcano_Grassland_Jungle     = "Volcanos_Grassland_Jungle.Gfx_Mountain";
		protected const string BI_RvVolcano_Plain_Forest     	 = "Volcanos_Grassland_Forest.Gfx_Mountain";
		protected const string BI_RvVolcano_Tundra_Forest     	 = "Volcanos_Grassland_Forest.Gfx_Mountain";
		protected const string BI_RvGrassland_Forest	  		= "Grassland_Forest.Gfx_Vegetation";
		protected const string BI_RvGrassland_PineForest  		= "Grassland_PineForest.Gfx_Vegetation";
		protected const string BI_RvGrassland_Jungle	  		= "Grassland_Jungle.Gfx_Vegetation";
		protected const string BI_RvPlain_Forest	  			= "Plain_Forest.Gfx_Vegetation";
		protected const string BI_RvTundra_Forest	  			= "Tundra_Forest.Gfx_Vegetation";
		protected const string BI_RvTundra_PineForest	  		= "Tundra_PineForest.Gfx_Vegetation";
		protected const string BI_RvMarsh	  					= "marsh.Gfx_Vegetation";
		protected const string BI_RvSwamp	  					= "swamp.Gfx_Vegetation";

		protected const string BI_FolderTerrainRivers = ".\\GFX\\Terrain\\_DefaultSet\\Rivers\\";
		/// <summary>
		/// Rivers carry on the shared index scheme at 48 to 51, after the relief entries.
		/// </summary>
		protected const string BI_RiverMinor  = "River_Minor.Gfx_River";
		protected const string BI_RiverMajor  = "River_Major.Gfx_River";
		protected const string BI_RiverMinorDelta  = "River_delta_Minor.Gfx_River";
		protected const string BI_RiverMajorDelta  = "River_delta_Major.Gfx_River";

		/// <summary>
		/// These public paths stay null until Default runs. After that, the setters below replace
		/// them one at a time.
		/// </summary>
		public static string FowUnknown;
		public static string FowUnseen;

		public static string BgCoastSeaOcean;
		public static string BgOceanOceanOcean;
		public static string BgSeaSeaSea;
		public static string BgDesertGrasslandCoast;
		public static string BgDesertGrasslandPlain;
		public static string BgDesertPlainCoast;
		public static string BgGrasslandGrasslandCoast;
		public static string BgPlainGrasslandCoast;
		public static string BgTundraGrasslandCoast; 

		public static string RvHills_Grassland;
		public static string RvHills_Tundra;
		public static string RvHills_Desert;
		public static string RvHills_Plain;
		public static string RvHills_Grassland_Forest;
		public static string RvHills_Grassland_PineForest;
		public static string RvHills_Grassland_Jungle;
		public static string RvHills_Plain_Forest;
		public static string RvHills_Plain_PineForest;
		public static string RvHills_Tundra_Forest;
		public static string RvHills_Tundra_PineForest;
		public static string RvMountains_Grassland;
		public static string RvMountains_Plain;
		public static string RvMountains_Tundra;
		public static string RvMountains_Desert;
		public static string RvMountains_Grassland_Forest;
		public static string RvMountains_Grassland_Jungle;
		public static string RvMountains_Plain_Forest;
		public static string RvMountains_Tundra_Forest;
		public static string RvHighMountains_Grassland;
		public static string RvHighMountains_Plain;
		public static string RvHighMountains_Tundra;
		public static string RvHighMountains_Desert;
		public static string RvVolcano_Grassland;
		public static string RvVolcano_Plain;
		public static string RvVolcano_Tundra;
		public static string RvVolcano_Desert;
		public static string RvVolcano_Grassland_Forest; 
		public static string RvVolcano_Grassland_Jungle;  
		public static string RvVolcano_Plain_Forest;     
		public static string RvVolcano_Tundra_Forest;    
		public static string RvGrassland_Forest;
		public static string RvGrassland_PineForest;
		public static string RvGrassland_Jungle;
		public static string RvPlain_Forest;
		public static string RvTundra_Forest;
		public static string RvTundra_PineForest;
		public static string RvMarsh;
		public static string RvSwamp;

		public static string RiverMinor;
		public static string RiverMajor;
		public static string RiverMinorDelta;
		public static string RiverMajorDelta;

		public LandscapeGraphics()
		{
		}
		/// <summary>
		/// Indices 48 to 51 continue the numbering used by the background setter (0 to 8) and the
		/// relief setter (9 to 47). Callers can therefore use one index range of 0 to 51 across all
		/// three setters. For example, Index 50 replaces RiverMinorDelta.
		/// </summary>
		public static void SetRiverGfxFile(int Index,string NewPath)
		{
			if(Index==48) RiverMinor = NewPath;
			else if(Index==49) RiverMajor = NewPath;
			else if(Index==50) RiverMinorDelta = NewPath;
			else if(Index==51) RiverMajorDelta = NewPath;
			// This runs even when Index matches none of the four cases. In that case no path
			// changes, but SetRules is still called and the rules are still marked changed.
			CRiverCanvasArray.SetRules();
			Rules.Changed = true;
		}
		/// <summary>
		/// Index 0 to 8 picks one background path, in the order the fields are declared. Any other
		/// index leaves every path as it was, but still falls through to the two calls at the end.
		/// </summary>
		public static void SetBackgroundGfxFile(int Index,string NewPath)
		{
			if(Index==0)
				BgCoastSeaOcean = NewPath;
			else if(Index==1)
				BgOceanOceanOcean = NewPath;
			else if(Index==2)
				BgSeaSeaSea = NewPath;
			else if(Index==3)
				BgDesertGrasslandCoast = NewPath;
			else if(Index==4)
				BgDesertGrasslandPlain = NewPath;
			else if(Index==5)
				BgDesertPlainCoast = NewPath;
			else if(Index==6)
				BgGrasslandGrasslandCoast = NewPath;
			else if(Index==7)
				BgPlainGrasslandCoast = NewPath;
			else if(Index==8)
				BgTundraGrasslandCoast = NewPath;

			// The canvas array is told about the change first, and then the rules are flagged as
			// changed. Every setter in this file keeps that order except the ImprovmentLevel
			// subclasses.
			CBackgroundCanvasArray.SetRules();
			Rules.Changed = true;
		}
		/// <summary>
		/// Index 9 to 47 maps one to one onto the relief and vegetation fields. For example, Index
		/// 32 replaces RvVolcano_Grassland and Index 47 replaces RvSwamp. An index outside this
		/// range changes nothing here, but SetRules and Rules.Changed still run.
		/// </summary>
		public static void SetReliefGfxFile(int Index,string NewPath)
		{
			if(Index==9) RvHills_Grassland = NewPath;
			else if(Index==10) RvHills_Tundra = NewPath;
			else if(Index==11) RvHills_Desert = NewPath;
			else if(Index==12) RvHills_Plain = NewPath;
			else if(Index==13) RvHills_Grassland_Forest = NewPath;
			else if(Index==14) RvHills_Grassland_PineForest = NewPath;
			else if(Index==15) RvHills_Grassland_Jungle = NewPath;
			else if(Index==16) RvHills_Plain_Forest = NewPath;
			else if(Index==17) RvHills_Plain_PineForest = NewPath;
			else if(Index==18) RvHills_Tundra_Forest = NewPath;
			else if(Index==19) RvHills_Tundra_PineForest = NewPath;
			else if(Index==20) RvMountains_Grassland = NewPath;
			else if(Index==21) RvMountains_Plain = NewPath;
			else if(Index==22) RvMountains_Tundra = NewPath;
			else if(Index==23) RvMountains_Desert = NewPath;
			else if(Index==24) RvMountains_Grassland_Forest = NewPath;
			else if(Index==25) RvMountains_Grassland_Jungle = NewPath;
			else if(Index==26) RvMountains_Plain_Forest = NewPath;
			else if(Index==27) RvMountains_Tundra_Forest = NewPath;
			else if(Index==28) RvHighMountains_Grassland = NewPath;
			else if(Index==29) RvHighMountains_Plain = NewPath;
			else if(Index==30) RvHighMountains_Tundra = NewPath;
			else if(Index==31) RvHighMountains_Desert = NewPath;
			else if(Index==32) RvVolcano_Grassland = NewPath;
			else if(Index==33) RvVolcano_Plain = NewPath;
			else if(Index==34) RvVolcano_Tundra = NewPath;
			else if(Index==35) RvVolcano_Desert = NewPath;
			else if(Index==36) RvVolcano_Grassland_Forest = NewPath;
			else if(Index==37) RvVolcano_Grassland_Jungle = NewPath;
			else if(Index==38) RvVolcano_Plain_Forest = NewPath;
			else if(Index==39) RvVolcano_Tundra_Forest = NewPath;
			else if(Index==40) RvGrassland_Forest = NewPath;
			else if(Index==41) RvGrassland_PineForest = NewPath;
			else if(Index==42) RvGrassland_Jungle = NewPath;
			else if(Index==43) RvPlain_Forest = NewPath;
			else if(Index==44) RvTundra_Forest = NewPath;
			else if(Index==45) RvTundra_PineForest = NewPath;
			else if(Index==46) RvMarsh = NewPath;
			else if(Index==47) RvSwamp = NewPath;
			
			CReliefCanvasArray.SetRules();
			Rules.Changed = true;
		}
		/// <summary>
		/// Restores every landscape path from the BI_ constants and raises the progress bar's
		/// Maximum by 2 + 9 + 39 + 4 = 54, one step per path. Unlike the setters, it calls no
		/// SetRules and leaves Rules.Changed alone.
		/// </summary>
		public static void Default()
		{
			//++ Fog of war ++
			ProgressWindow.progressBar.Maximum+=2;
			FowUnknown 	= BI_FolderTerrainFogOfWar + BI_FowUnknown;
			FowUnseen 	= BI_FolderTerrainFogOfWar + BI_FowUnseen;

			//++ Backgrounds ++
			ProgressWindow.progressBar.Maximum+=9;
			// Each line joins the background folder and one file name. For example, BgSeaSeaSea
			// becomes ".\GFX\Terrain\_DefaultSet\Background\WSSS.Gfx_Terrain".
			BgCoastSeaOcean 		= BI_FolderTerrainBackground + BI_BgCoastSeaOcean;
			BgOceanOceanOcean 		= BI_FolderTerrainBackground + BI_BgOceanOceanOcean;
			BgSeaSeaSea 			= BI_FolderTerrainBackground + BI_BgSeaSeaSea;
			BgDesertGrasslandCoast 	= BI_FolderTerrainBackground + BI_BgDesertGrasslandCoast;
			BgDesertGrasslandPlain 	= BI_FolderTerrainBackground + BI_BgDesertGrasslandPlain;
			BgDesertPlainCoast 		= BI_FolderTerrainBackground + BI_BgDesertPlainCoast;
			BgGrasslandGrasslandCoast= BI_FolderTerrainBackground + BI_BgGrasslandGrasslandCoast;
			BgPlainGrasslandCoast 	= BI_FolderTerrainBackground + BI_BgPlainGrasslandCoast;
			BgTundraGrasslandCoast 	= BI_FolderTerrainBackground + BI_BgTundraGrasslandCoast; 

			//++ Relief and vegetation ++
			ProgressWindow.progressBar.Maximum+=39;
			// Because of the shared file names in the constants, RvVolcano_Plain, RvVolcano_Desert
			// and RvVolcano_Grassland all get the same full path here.
			RvHills_Grassland				= BI_FolderTerrainReliefVegetation + BI_RvHills_Grassland;
			RvHills_Tundra					= BI_FolderTerrainReliefVegetation + BI_RvHills_Tundra;
			RvHills_Desert					= BI_FolderTerrainReliefVegetation + BI_RvHills_Desert;
			RvHills_Plain					= BI_FolderTerrainReliefVegetation + BI_RvHills_Plain;
			RvHills_Grassland_Forest		= BI_FolderTerrainReliefVegetation + BI_RvHills_Grassland_Forest;
			RvHills_Grassland_PineForest	= BI_FolderTerrainReliefVegetation + BI_RvHills_Grassland_PineForest;
			RvHills_Grassland_Jungle		= BI_FolderTerrainReliefVegetation + BI_RvHills_Grassland_Jungle;
			RvHills_Plain_Forest			= BI_FolderTerrainReliefVegetation + BI_RvHills_Plain_Forest;
			RvHills_Plain_PineForest		= BI_FolderTerrainReliefVegetation + BI_RvHills_Plain_PineForest;
			RvHills_Tundra_Forest			= BI_FolderTerrainReliefVegetation + BI_RvHills_Tundra_Forest;
			RvHills_Tundra_PineForest		= BI_FolderTerrainReliefVegetation + BI_RvHills_Tundra_PineForest;
			RvMountains_Grassland	        = BI_FolderTerrainReliefVegetation + BI_RvMountains_Grassland;
			RvMountains_Plain		        = BI_FolderTerrainReliefVegetation + BI_RvMountains_Plain;
			RvMountains_Tundra		        = BI_FolderTerrainReliefVegetation + BI_RvMountains_Tundra;
			RvMountains_Desert		        = BI_FolderTerrainReliefVegetation + BI_RvMountains_Desert;
			RvMountains_Grassland_Forest    = BI_FolderTerrainReliefVegetation + BI_RvMountains_Grassland_Forest;
			RvMountains_Grassland_Jungle    = BI_FolderTerrainReliefVegetation + BI_RvMountains_Grassland_Jungle;
			RvMountains_Plain_Forest  		= BI_FolderTerrainReliefVegetation + BI_RvMountains_Plain_Forest;
			RvMountains_Tundra_Forest  		= BI_FolderTerrainReliefVegetation + BI_RvMountains_Tundra_Forest;
			RvHighMountains_Grassland	 	= BI_FolderTerrainReliefVegetation + BI_RvHighMountains_Grassland;
			RvHighMountains_Plain		 	= BI_FolderTerrainReliefVegetation + BI_RvHighMountains_Plain;
			RvHighMountains_Tundra	 		= BI_FolderTerrainReliefVegetation + BI_RvHighMountains_Tundra;
			RvHighMountains_Desert	 		= BI_FolderTerrainReliefVegetation + BI_RvHighMountains_Desert;
			RvVolcano_Grassland	 			= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Grassland;
			RvVolcano_Plain	 				= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Plain;
			RvVolcano_Tundra	 			= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Tundra;
			RvVolcano_Desert      			= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Desert;
			RvVolcano_Grassland_Forest    	= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Grassland_Forest;
			RvVolcano_Grassland_Jungle    	= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Grassland_Jungle;
			RvVolcano_Plain_Forest      	= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Plain_Forest;
			RvVolcano_Tundra_Forest      	= BI_FolderTerrainReliefVegetation + BI_RvVolcano_Tundra_Forest;
			RvGrassland_Forest	  			= BI_FolderTerrainReliefVegetation + BI_RvGrassland_Forest;
			RvGrassland_PineForest  		= BI_FolderTerrainReliefVegetation + BI_RvGrassland_PineForest;
			RvGrassland_Jungle	  			= BI_FolderTerrainReliefVegetation + BI_RvGrassland_Jungle;
			RvPlain_Forest	  				= BI_FolderTerrainReliefVegetation + BI_RvPlain_Forest;
			RvTundra_Forest	  				= BI_FolderTerrainReliefVegetation + BI_RvTundra_Forest;
			RvTundra_PineForest  			= BI_FolderTerrainReliefVegetation + BI_RvTundra_PineForest;
			RvMarsh  						= BI_FolderTerrainReliefVegetation + BI_RvMarsh;
			RvSwamp							= BI_FolderTerrainReliefVegetation + BI_RvSwamp;

			//++ Rivers ++
			ProgressWindow.progressBar.Maximum+=4;
			// The river paths come last, matching their place at the end of the shared setter
			// index range.
			RiverMinor  		= BI_FolderTerrainRivers + BI_RiverMinor;
			RiverMajor  		= BI_FolderTerrainRivers + BI_RiverMajor;
			RiverMinorDelta  	= BI_FolderTerrainRivers + BI_RiverMinorDelta;
			RiverMajorDelta  	= BI_FolderTerrainRivers + BI_RiverMajorDelta;
		}

	} // End of LandscapeGraphics

	/// <summary>
	/// Marked Serializable so that FarmingLevel objects can go through .NET serialization. Each
	/// level holds one graphics path for each of three terrains, and all three start null until
	/// Default or AddLevel fills them.
	/// </summary>
	[System.Serializable()]
	public class FarmingLevel
	{
		public string Name;
		public string	GraphicsPathDesert;
		public string	GraphicsPathGrassland;
		public string	GraphicsPathPlains;
		public FarmingLevel()
		{
		}
		/// <summary>
		/// Returns Name, so anything that shows a level as text shows its name rather than the type
		/// name.
		/// </summary>
		public override string ToString()
		{
			return this.Name;
		}

		/// <summary>
		/// Changes only the desert path of this one level. It then calls the same static
		/// CFarmingCanvasArray.SetRules that the other two setters call.
		/// </summary>
		public void SetDesertGfxFile(string NewPath)
		{
			this.GraphicsPathDesert = NewPath;
			CFarmingCanvasArray.SetRules();
			Rules.Changed = true;
		}

		public void SetGrasslandGfxFile(string NewPath)
		{
			this.GraphicsPathGrassland = NewPath;
			CFarmingCanvasArray.SetRules();
			Rules.Changed = true;
		}

		/// <summary>
		/// Same pattern as the desert and grassland setters. Each one changes a single path, then
		/// calls SetRules and sets Rules.Changed.
		/// </summary>
		public void SetPlainsGfxFile(string NewPath)
		{
			this.GraphicsPathPlains = NewPath;
			CFarmingCanvasArray.SetRules();
			Rules.Changed = true;
		}

	} // End of Class FarmingLevel

		
		
	/// <summary>
	/// Summary description for FarmingRules.
	/// </summary>
	public class FarmingRules
	{
		/// <summary>
		/// Holds FarmingLevel objects and stays null until Default creates it. Both AddLevel and
		/// the progress count read from it.
		/// </summary>
		public static ArrayList FarmingLevelArray;

		public FarmingRules()
		{
		}
		/// <summary>
		/// Must run after Default, because it reads FarmingLevelArray.Count and the list is null
		/// before then. The name comes from the current count plus one: with the three default
		/// levels, the new level is "Level 4".
		/// </summary>
		public static void AddLevel()
		{
			FarmingLevel newLevel = new FarmingLevel();
			newLevel.Name = "Level " + (FarmingRules.FarmingLevelArray.Count + 1);
			// Each terrain path starts as the "<Not specified>" text rather than null, so the
			// level always has a printable value for every terrain.
			newLevel.GraphicsPathDesert = "<Not specified>";
			newLevel.GraphicsPathGrassland = "<Not specified>";
			newLevel.GraphicsPathPlains = "<Not specified>";
			FarmingLevelArray.Add(newLevel);
			CFarmingCanvasArray.SetRules();
			Rules.Changed = true;
		}
				
		public static void Default()
		{
			// Replaces any earlier list, so calling Default again drops all added or edited
			// levels.
			FarmingLevelArray = new ArrayList(3);
			FarmingLevelArray.Clear();
			FarmingLevel newLevel;

			newLevel = new FarmingLevel();
			newLevel.Name = "Level 1";
			newLevel.GraphicsPathDesert		=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level1\\Desert.Gfx_Farming";
			newLevel.GraphicsPathGrassland	=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level1\\Grassland.Gfx_Farming";
			newLevel.GraphicsPathPlains		=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level1\\Plains.Gfx_Farming";
			FarmingLevelArray.Add(newLevel);

			newLevel = new FarmingLevel();
			newLevel.Name = "Level 2";
			newLevel.GraphicsPathDesert		=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level2\\Desert.Gfx_Farming";
			newLevel.GraphicsPathGrassland	=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level2\\Grassland.Gfx_Farming";
			newLevel.GraphicsPathPlains		=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level2\\Plains.Gfx_Farming";
			FarmingLevelArray.Add(newLevel);

			newLevel = new FarmingLevel();
			newLevel.Name = "Level 3";
			newLevel.GraphicsPathDesert		=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level3\\Desert.Gfx_Farming";
			newLevel.GraphicsPathGrassland	=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level3\\Grassland.Gfx_Farming";
			newLevel.GraphicsPathPlains		=".\\GFX\\Terrain\\_DefaultSet\\Farming\\Level3\\Plains.Gfx_Farming";
			FarmingLevelArray.Add(newLevel);

			// Adds three progress steps per level, one for each terrain path. With the three
			// default levels, that is 9.
			ProgressWindow.progressBar.Maximum += (FarmingLevelArray.Count * 3);
		}

	} // End of Class FarmingRules


	/// <summary>
	/// Base type for entries that carry a single graphics path. It is marked Serializable like
	/// FarmingLevel.
	/// </summary>
	[System.Serializable()]
	public class ImprovmentLevel
	{
		public string	Name;
		public string	GraphicsPath;
		public ImprovmentLevel()
		{
		}
		public override string ToString()
		{
			return this.Name;
		}
		/// <summary>
		/// The base version only stores the path and sets Rules.Changed. Each subclass overrides it
		/// to also call SetRules on its own canvas array.
		/// </summary>
		public virtual void SetGfxFile(string NewPath)
		{
			this.GraphicsPath = NewPath;
			Rules.Changed = true;
		}
	} // End of Class ImprovmentLevel
	[System.Serializable()]
	public class RoadLevel:ImprovmentLevel
	{
		public RoadLevel()
		{
		}
		/// <summary>
		/// Calls the base first, so Rules.Changed is already true when CRoadCanvasArray.SetRules
		/// runs. This is the reverse of the order used by the setters in LandscapeGraphics and
		/// FarmingLevel.
		/// </summary>
		public override void SetGfxFile(string NewPath)
		{
			base.SetGfxFile(NewPath);
			CRoadCanvasArray.SetRules();
		}
	} // End of Class RoadLevel
	/// <summary>
	/// Summary description for RoadRules.
	/// </summary>
	public class RoadRules
	{
		/// <summary>
		/// Holds RoadLevel objects and stays null until Default creates it.
		/// </summary>
		public static ArrayList RoadLevelArray;

		public RoadRules()
		{
		}
		/// <summary>
		/// Needs Default to have run first, since it reads RoadLevelArray.Count. After the three
		/// defaults, the new entry is named "Level 4" and gets the "&lt;Not specified&gt;" path.
		/// </summary>
		public static void AddLevel()
		{
			RoadLevel newLevel = new RoadLevel();
			newLevel.Name = "Level " + (RoadRules.RoadLevelArray.Count + 1);
			newLevel.GraphicsPath = "<Not specified>";
			RoadLevelArray.Add(newLevel);
			CRoadCanvasArray.SetRules();
			Rules.Changed = true;
		}
				
		/// <summary>
		/// Rebuilds the road list with three named entries, replacing any earlier list. It then
		/// adds one progress step per entry, which is 3.
		/// </summary>
		public static void Default()
		{
			RoadLevelArray = new ArrayList(3);
			RoadLevelArray.Clear();
			RoadLevel newRoad;
			newRoad = new RoadLevel();
			newRoad.Name = "Tracks";
			newRoad.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Roads\\roads_minor.Gfx_Road";
			RoadLevelArray.Add(newRoad);
			newRoad = new RoadLevel();
			newRoad.Name = "Roads";
			newRoad.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Roads\\roads_medium.Gfx_Road";
			RoadLevelArray.Add(newRoad);
			newRoad = new RoadLevel();
			newRoad.Name = "Highways";
			newRoad.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Roads\\roads_major.Gfx_Road";
			RoadLevelArray.Add(newRoad);

			ProgressWindow.progressBar.Maximum += RoadLevelArray.Count;
		}
	} // End of Class RoadRules

	[System.Serializable()]
	public class FortificationLevel:ImprovmentLevel
	{
		public FortificationLevel()
		{
		}
		/// <summary>
		/// Calls the base first and then CFortificationCanvasArray.SetRules, the same order as
		/// RoadLevel.
		/// </summary>
		public override void SetGfxFile(string NewPath)
		{
			base.SetGfxFile(NewPath);
			CFortificationCanvasArray.SetRules();
		}
	} // End of Class FortificationLevel
	/// <summary>
	/// Summary description for FortificationRules.
	/// </summary>
	public class FortificationRules
	{
		/// <summary>
		/// Holds FortificationLevel objects and stays null until Default creates it.
		/// </summary>
		public static ArrayList FortificationLevelArray;

		public FortificationRules()
		{
		}
				
		/// <summary>
		/// Rebuilds the list with four entries and adds 4 to the progress bar Maximum, one step per
		/// graphics path. Any earlier list and its added levels are replaced.
		/// </summary>
		public static void Default()
		{
			FortificationLevelArray = new ArrayList(4);
			FortificationLevelArray.Clear();
			FortificationLevel newFort;
			newFort = new FortificationLevel();
			newFort.Name = "Wooden palissade";
			newFort.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Fortification\\Wood.Gfx_Fortification";
			FortificationLevelArray.Add(newFort);
			newFort = new FortificationLevel();
			newFort.Name = "Brick wall";
			newFort.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Fortification\\brick.Gfx_Fortification";
			FortificationLevelArray.Add(newFort);
			newFort = new FortificationLevel();
			newFort.Name = "Stone wall";
			newFort.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Fortification\\stone.Gfx_Fortification";
			FortificationLevelArray.Add(newFort);
			newFort = new FortificationLevel();
			newFort.Name = "Concrete wall";
			newFort.GraphicsPath = ".\\GFX\\Terrain\\_DefaultSet\\Fortification\\modern.Gfx_Fortification";
			FortificationLevelArray.Add(newFort);
			ProgressWindow.progressBar.Maximum += FortificationLevelArray.Count;
		}
		/// <summary>
		/// Reads the count first, so Default must have run before this. After the four defaults,
		/// the new entry is named "Level 5" and gets the "&lt;Not specified&gt;" path.
		/// </summary>
		public static void AddLevel()
		{
			FortificationLevel newLevel = new FortificationLevel();
			newLevel.Name = "Level " + (FortificationRules.FortificationLevelArray.Count + 1);
			newLevel.GraphicsPath = "<Not specified>";
			FortificationLevelArray.Add(newLevel);
			CFortificationCanvasArray.SetRules();
			Rules.Changed = true;
		}
	} // End of Class FortificationRules

	/// <summary>
	/// Same single-path shape as the other ImprovmentLevel subclasses. No list or Default for
	/// buildings is kept in this class.
	/// </summary>
	[System.Serializable()]
	public class CBuilding:ImprovmentLevel
	{
		public 	CBuilding()
		{
		}
		/// <summary>
		/// Stores the path and sets Rules.Changed through the base. It then calls
		/// CBuildingCanvasArray.SetRules, keeping the same order as the road and fortification
		/// overrides.
		/// </summary>
		public override void SetGfxFile(string NewPath)
		{
			base.SetGfxFile(NewPath);
			
			CBuildingCanvasArray.SetRules();
		}
	} // End of Class CBuilding
}
