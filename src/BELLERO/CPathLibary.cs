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
		/// prefix is compared character by character, not by folder name.
		/// </summary>
		public static string GetRelativePath(string sPath, string sReferencePath)
		{
			// get current index
			int iCurrent = 0;
			while(iCurrent < sPath.Length  && iCurrent < sReferencePath.Length &&sPath[iCurrent] == sReferencePath[iCurrent])
				iCurrent++;
		
			sPath = sPath.Substring(iCurrent);
			if(iCurrent < sReferencePath.Length)
			{
				sReferencePath = sReferencePath.Substring(iCurrent);
			
				// get relative pathway back to current directory and add to import path
				string [] sArray = sReferencePath.Split('\\', System.IO.Path.DirectorySeparatorChar);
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
