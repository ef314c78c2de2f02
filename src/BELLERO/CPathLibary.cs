using System;

namespace BELLERO
{
	public class CPathLibary
	{
		public CPathLibary()
		{
		}

		/// <summary>
		/// Relative path from the reference folder to sPath, using backslash separators. The common
		/// prefix is taken by whole folder names.
		/// </summary>
		public static string GetRelativePath(string sPath, string sReferencePath)
		{
			// get current index
			int iCurrent = 0;
			char [] separators = { '\\', System.IO.Path.DirectorySeparatorChar };
			while(iCurrent < sPath.Length  && iCurrent < sReferencePath.Length &&sPath[iCurrent] == sReferencePath[iCurrent])
				iCurrent++;
			// A prefix that stops inside a folder name goes back to the start of that name.
			if((iCurrent < sPath.Length && Array.IndexOf(separators, sPath[iCurrent]) < 0) || (iCurrent < sReferencePath.Length && Array.IndexOf(separators, sReferencePath[iCurrent]) < 0))
				while(iCurrent > 0 && Array.IndexOf(separators, sPath[iCurrent - 1]) < 0)
					iCurrent--;
		
			sPath = sPath.Substring(iCurrent);
			if(iCurrent < sReferencePath.Length)
			{
				sReferencePath = sReferencePath.Substring(iCurrent);
			
				// get relative pathway back to current directory and add to import path
				string [] sArray = sReferencePath.Split(separators);
				// One parent folder per segment left in the reference path after the shared prefix.
				for(iCurrent = 0; iCurrent < sArray.Length; iCurrent++)
					sPath = ".." + System.IO.Path.DirectorySeparatorChar + sPath;
			
			
			}
			else
			{
				// When the reference is a full prefix, the remainder of sPath is expected to start
				// with a separator, giving ".\\...".
				sPath = "." + sPath;
			}
			
			return sPath;
		}
		
		


	}
}
