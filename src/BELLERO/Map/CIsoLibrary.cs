/*
 * Computes neighbour coordinates on a staggered isometric grid: W and E are two columns away, N
 * and S are one row away, and the diagonal steps depend on whether the column is odd or even.
 * Every step result passes through CheckError. Error tests for (-1,-1), which marks a point with
 * no square. FindRelativePosition and GetInRange are built from the single-step functions. The
 * static map size is shared by all callers in the process.
 */
using System.Drawing;

namespace BELLERO.Map
{
	public partial class CIsoLibrary
	{
		/// <summary>
		/// CWorldMap indexes a square's road array by (int)Direction, so N through NW are slots 0
		/// to 7 and NotAdjacent is 8; reordering the values would move roads that are already
		/// stored.
		/// </summary>
		public enum Direction		{N, NE, E, SE, S, SW, W, NW, NotAdjacent}

		public const int SquareWidth = 128;
		public const int SquareHalfWidth = 64;
		public const int SquareHeight = 64;
		public const int SquareHalfHeight = 32;
		
		/// <summary>
		/// Static, so one size serves every map; the CWorldMap.MapSize setter writes it whenever a
		/// map is resized.
		/// </summary>
		protected static Size mapSize;

		public CIsoLibrary()
		{
		}

		/// <summary>
		/// Tries the eight neighbours of start in the order W, NW, N, NE, E, SE, S, SW, skips
		/// marker results and returns the first that equals end. Example: from (4,5), end (5,5)
		/// matches NE.
		/// </summary>
		public static Direction FindRelativePosition(Point start, Point end)
		{
			Point point = GetW(start);
			if(!Error(point) && point == end)
				return Direction.W;

			point = GetNW(start);
			if(!Error(point) && point == end)
				return Direction.NW;
		
			point = GetN(start);
			if(!Error(point) && point == end)
				return Direction.N;

			point = GetNE(start);
			if(!Error(point) && point == end)
				return Direction.NE;
		
			point = GetE(start);
			if(!Error(point) && point == end)
				return Direction.E;

			point = GetSE(start);
			if(!Error(point) && point == end)
				return Direction.SE;
		
			point = GetS(start);
			if(!Error(point) && point == end)
				return Direction.S;

			point = GetSW(start);
			if(!Error(point) && point == end)
				return Direction.SW;
		
			return Direction.NotAdjacent;
		}

		public static Size MapSize
		{
			get{return mapSize;}
			set{mapSize = value;}
		}

			
		/// <summary>
		/// Only the exact pair (-1,-1) counts; other negative points are not flagged here.
		/// </summary>
		public static bool Error(Point point)
		{
			return point.X == -1 && point.Y == -1;
		}

		public static Point GetW(Point point)
		{
			Point newPoint = new Point(point.X - 2, point.Y);
			CheckError(ref newPoint);
			return newPoint;
		}

		public static Point GetE(Point point)
		{
			Point newPoint = new Point(point.X + 2, point.Y);
			CheckError(ref newPoint);
			return newPoint;

		}
		
		public static Point GetN(Point point)
		{
			Point newPoint = new Point(point.X, point.Y - 1);
			CheckError(ref newPoint);
			return newPoint;
		}
		
		public static Point GetS(Point point)
		{
			// The error marker stays one: a line below (-1,-1) would wrap to the top-right square.
			Point newPoint = Error(point) ? point : new Point(point.X, point.Y + 1);
			CheckError(ref newPoint);
			return newPoint;
			
		}

		/// <summary>
		/// Odd columns sit half a row higher. From an odd X the step goes up a row, and from an
		/// even X it stays on the same row. Example: (3,5) gives (2,4) and (4,5) gives (3,5). A
		/// negative odd X also takes the odd branch, since -1 % 2 is -1.
		/// </summary>
		public static Point GetNW(Point point)
		{
			Point newPoint = new Point(point.X - 1, (point.X % 2) != 0 ? point.Y - 1: point.Y );
			CheckError(ref newPoint);
			return newPoint;
			
		}

		public static Point GetNE(Point point)
		{
			Point newPoint = new Point(point.X + 1, (point.X % 2) != 0 ? point.Y - 1: point.Y);
			CheckError(ref newPoint);
			return newPoint;
			
		}
		
		/// <summary>
		/// Mirror of the north diagonals: from an even X the row goes down by one, and from an odd
		/// X it stays. Example: (4,5) gives (3,6) and (3,5) gives (2,5).
		/// </summary>
		public static Point GetSW(Point point)
		{
			Point newPoint = new Point(point.X - 1, (point.X % 2) != 0 ? point.Y  : point.Y + 1);
			CheckError(ref newPoint);
			return newPoint;
			
		}
		
		public static Point GetSE(Point point)
		{
			Point newPoint = new Point(point.X + 1, (point.X % 2) != 0 ? point.Y : point.Y + 1);
			CheckError(ref newPoint);
			return newPoint;
			
		}
		
		/// <summary>
		/// For an even X this equals GetN; for an odd X the point comes back unchanged, e.g. (3,5)
		/// stays (3,5).
		/// </summary>
		public static Point GetTop(Point point)
		{
			Point newPoint = new Point(point.X , (point.X % 2) != 0 ? point.Y  : point.Y - 1);
			CheckError(ref newPoint);
			return newPoint;
			
		}
		
		/// <summary>
		/// Same as GetNW for an even X and GetSW for an odd X, since both of those keep the row.
		/// </summary>
		public static Point GetLeft(Point point)
		{
			Point newPoint = new Point(point.X - 1, point.Y);
			CheckError(ref newPoint);
			return newPoint;
			
		}
		
		public static Point GetRight(Point point)
		{
			Point newPoint = new Point(point.X + 1, point.Y);
			CheckError(ref newPoint);
			return newPoint;
			
		}

		
		/// <summary>
		/// For an odd X this equals GetS; for an even X the point comes back unchanged.
		/// </summary>
		public static Point GetBottom(Point point)
		{
			Point newPoint = new Point(point.X , (point.X % 2) != 0 ? point.Y + 1 : point.Y);
			CheckError(ref newPoint);
			return newPoint;
			
		}

		/// <summary>
		/// Ranges 1, 2 and 3 give 9, 25 and 49 points, with the centre first and indices 0 to 8
		/// always in the same order. Any other range, including 0 or a negative one, gives only the
		/// centre. Entries can be marker values, which the CWorldMap brush setters skip through
		/// their Error checks.
		/// </summary>
		public static Point[] GetInRange(Point point, int range)
		{

			Point[] pointArray = new Point[1];
			pointArray[0] = point;
			if(range == 1)
			{
				pointArray = new Point[9];
				pointArray[0] = point;
				pointArray[1] = GetNW(point);
				pointArray[2] = GetN(point);
				pointArray[3] = GetNE(point);
				pointArray[4] = GetW(point);
				pointArray[5] = GetE(point);
				pointArray[6] = GetSW(point);
				pointArray[7] = GetS(point);
				pointArray[8] = GetSE(point);
			}
			else if(range == 2)
			{
				pointArray = new Point[25];
				pointArray[0] = point;
				pointArray[1] = GetNW(point);
				pointArray[2] = GetN(point);
				pointArray[3] = GetNE(point);
				pointArray[4] = GetW(point);
				pointArray[5] = GetE(point);
				pointArray[6] = GetSW(point);
				pointArray[7] = GetS(point);
				pointArray[8] = GetSE(point);

				// Ring two is built outward from ring-one points; a step from a sentinel point
				// stays off the map.
				pointArray[9] = GetSW(pointArray[4]);
				// From (4,5), W of W is (0,5). The ring also reaches (8,5), (4,3) and (4,7),
				// adding 16 distinct points around the first nine.
				pointArray[10] = GetW(pointArray[4]);
				pointArray[11] = GetNW(pointArray[4]);
				pointArray[12] = GetN(pointArray[4]);

				pointArray[13] = GetN(pointArray[1]);
				pointArray[14] = GetN(pointArray[2]);
				pointArray[15] = GetN(pointArray[3]);

				pointArray[16] = GetN(pointArray[5]);
				pointArray[17] = GetNE(pointArray[5]);
				pointArray[18] = GetE(pointArray[5]);
				pointArray[19] = GetSE(pointArray[5]);
				
				pointArray[20] = GetS(pointArray[4]);
				pointArray[21] = GetS(pointArray[6]);
				pointArray[22] = GetS(pointArray[7]);
				pointArray[23] = GetS(pointArray[8]);
				pointArray[24] = GetS(pointArray[5]);
				

					
			}
			else if(range == 3)
			{
				pointArray = new Point[49];
				pointArray[0] = point;
				pointArray[1] = GetNW(point);
				pointArray[2] = GetN(point);
				pointArray[3] = GetNE(point);
				pointArray[4] = GetW(point);
				pointArray[5] = GetE(point);
				pointArray[6] = GetSW(point);
				pointArray[7] = GetS(point);
				pointArray[8] = GetSE(point);

				pointArray[9] = GetSW(pointArray[4]);
				pointArray[10] = GetW(pointArray[4]);
				pointArray[11] = GetNW(pointArray[4]);
				pointArray[12] = GetN(pointArray[4]);

				pointArray[13] = GetN(pointArray[1]);
				pointArray[14] = GetN(pointArray[2]);
				pointArray[15] = GetN(pointArray[3]);

				pointArray[16] = GetN(pointArray[5]);
				pointArray[17] = GetNE(pointArray[5]);
				pointArray[18] = GetE(pointArray[5]);
				pointArray[19] = GetSE(pointArray[5]);
				
				pointArray[20] = GetS(pointArray[4]);
				pointArray[21] = GetS(pointArray[6]);
				pointArray[22] = GetS(pointArray[7]);
				pointArray[23] = GetS(pointArray[8]);
				pointArray[24] = GetS(pointArray[5]);

				// Ring three repeats the ring-two pattern one step further out from the outer
				// points 9 to 24, adding 24 more points.
				pointArray[25] = GetSW(pointArray[10]);
				pointArray[26] = GetW(pointArray[10]);
				pointArray[27] = GetNW(pointArray[10]);
				pointArray[28] = GetN(pointArray[10]);
				
				pointArray[29] = GetN(pointArray[11]);
				pointArray[30] = GetN(pointArray[12]);
				pointArray[31] = GetN(pointArray[13]);
				pointArray[32] = GetN(pointArray[14]);
				pointArray[33] = GetN(pointArray[15]);
				pointArray[34] = GetN(pointArray[16]);
				pointArray[35] = GetN(pointArray[17]);
				pointArray[36] = GetN(pointArray[18]);
				

				pointArray[37] = GetNE(pointArray[18]);
				pointArray[38] = GetE(pointArray[18]);
				pointArray[39] = GetSE(pointArray[18]);
				
				pointArray[40] = GetS(pointArray[18]);

				pointArray[41] = GetS(pointArray[10]);
				pointArray[42] = GetS(pointArray[20]);
				pointArray[43] = GetS(pointArray[21]);
				pointArray[44] = GetS(pointArray[22]);
				pointArray[45] = GetS(pointArray[23]);				
				pointArray[46] = GetS(pointArray[24]);
				pointArray[47] = GetS(pointArray[19]);
				pointArray[48] = GetS(pointArray[9]);

			}

			return pointArray;
			
		}
		
		


	}

}
