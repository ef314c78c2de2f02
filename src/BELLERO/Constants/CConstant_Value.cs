/*
 * Tile size as integers: the width, 128, is twice the height, 64.
 */
namespace BELLERO.Constants
{
	public class CConstant_Value
	{
		public const int TileHeight = 64;
		public const int TileWidth = 128;
	}
}
