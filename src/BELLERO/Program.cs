using System;
using System.Windows.Forms;

namespace BELLERO
{
	/// <summary>
	/// Starts the map editor. It reads its graphics relative to the working directory.
	/// </summary>
	public class Program
	{
		[STAThread]
		static void Main()
		{
			Application.Run(new MainWindow());
		}
	}
}
