/*
 * Keeps file extensions and the display names of terrain backgrounds, relief, vegetation and
 * border types as string constants. Because they are const, each value is copied into its callers
 * at compile time, so a changed value reaches other assemblies only when they are rebuilt.
 */
namespace BELLERO.Constants
{
	public class CConstant_String
	{
		public const string FileExt_Zip = ".zip";
		
		// terrain
		public const string FileExt_GfxTerrain = ".Gfx_Terrain";
		public const string FileExt_GfxHill = ".Gfx_Hill";
		public const string FileExt_GfxMountain = ".Gfx_Mountain";
		public const string FileExt_GfxVegetation = ".Gfx_Vegetation";
		public const string FileExt_GfxRiver = ".Gfx_River";
		public const string FileExt_GfxFarming = ".Gfx_Farming";
		public const string FileExt_GfxRoad = ".Gfx_Road";
		public const string FileExt_GfxFortification = ".Gfx_Fortification";

		// rules
		public const string FileExt_Rules = ".bellero_Rules";
		/// <summary>
		/// Map and scenario files share the bellero_ prefix used for rules, while graphics files
		/// use Gfx_.
		/// </summary>
		public const string FileExt_Map = ".bellero_Map";
		
		public const string FileExt_Scenario = ".bellero_Scenario";

		/// <summary>
		/// The value follows the Gfx_ pattern of the terrain graphics files, not the word
		/// UnitAnimation.
		/// </summary>
		public const string FileExt_UnitAnimation = ".Gfx_Unit";


		// terrain
		public const string TerrainBackground_Outside = "Outside";
		public const string TerrainBackground_Grassland = "Grassland";
		public const string TerrainBackground_Desert = "Desert";
		public const string TerrainBackground_Plain = "Plain";
		public const string TerrainBackground_Tundra = "Tundra";
		public const string TerrainBackground_Coast = "Coast";
		public const string TerrainBackground_Sea = "Sea";
		public const string TerrainBackground_Ocean = "Ocean";

		/// <summary>
		/// The no-relief entry is shown as Flat, not None.
		/// </summary>
		public const string TerrainRelief_None = "Flat";
		public const string TerrainRelief_Hill = "Hill";
		public const string TerrainRelief_Mountain = "Mountain";
		public const string TerrainRelief_HighMountain = "High Mountain";
		public const string TerrainRelief_Volcano = "Volcano";

		/// <summary>
		/// Vegetation None and border type None are the same string, so the text alone does not
		/// tell which category it came from.
		/// </summary>
		public const string TerrainVegetation_None = "None";
		public const string TerrainVegetation_Forest = "Forest";
		public const string TerrainVegetation_PineForest = "Pine forest";
		public const string TerrainVegetation_Jungle = "Jungle";
		public const string TerrainVegetation_Marsh = "Marsh";
		public const string TerrainVegetation_Swamp = "Swamp";

		public const string TerrainBorderType_None = "None";
		public const string TerrainBorderType_MinorRiver = "Minor river";
		public const string TerrainBorderType_MajorRiver = "Major river";
		public const string TerrainBorderType_FortificationWood = "Wooden walls";


	}
}
