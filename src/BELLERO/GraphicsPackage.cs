using System.IO;
using System.Drawing;
using ICSharpCode.SharpZipLib.Zip;

namespace BELLERO
{
	namespace Tile
	{
		/// <summary>
		/// Summary description for GraphicsPackage.
		/// </summary>
		public class GraphicsPackage
		{
			/// <summary>
			/// The stream stays open between Open and Close. Pictures are read one at a time, in
			/// the order the entries appear in the archive.
			/// </summary>
			private ZipInputStream s;
			private ZipEntry theEntry;
			
			// Open package file
			public bool Open(string FileName)
			{
				// Any failure to open the file returns false instead of throwing, so callers can
				// log the error and fall back to empty tiles.
				try
				{
					s = new ZipInputStream(File.OpenRead(FileName));
					return true;
				}
				catch
				{
					return false;
				}
			}

			// Get next bitmap in package
			public Bitmap GetNextPicture()
			{
				// The entry is not checked. When the archive runs out of entries, the read or the
				// Bitmap constructor below fails.
				theEntry = s.GetNextEntry();

				MemoryStream memStream = new MemoryStream();
				int size = 2048;
				byte[] data = new byte[2048];

				// The stream is read in 2048-byte chunks until Read returns 0, which marks the end
				// of the current entry, not the end of the archive.
				while (true)
				{
					size = s.Read(data, 0, data.Length);
					if (size > 0)
					{
						memStream.Write(data, 0, size);
					}
					else
					{
						break;
					}
				}

				// The Bitmap is read from the start of the memory stream, which stays open for as
				// long as the Bitmap lives.
				memStream.Position = 0;
				Bitmap bitmap = new Bitmap(memStream);

				return bitmap;
			}

			// Close package file
			public void Close()
			{
				s.Close();
			}
		}
	}
}
