namespace BELLERO.GameData
{
	// Named by a using line in Tile/Tiles_Array.cs; nothing in the editor takes a type from it yet.
}
