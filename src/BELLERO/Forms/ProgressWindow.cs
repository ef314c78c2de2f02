using System;
using System.Drawing;
using System.Windows.Forms;

namespace BELLERO.Forms
{
	/// <summary>
	/// Shows the progress of a rules load. The bar is static, like Log.listBoxError, so the canvases
	/// step it while they read their files; each new window replaces it.
	/// </summary>
	public class ProgressWindow : System.Windows.Forms.Form
	{
		public static System.Windows.Forms.ProgressBar progressBar;

		public ProgressWindow()
		{
			progressBar = new System.Windows.Forms.ProgressBar();
			progressBar.Location = new System.Drawing.Point(8, 8);
			progressBar.Size = new System.Drawing.Size(384, 23);
			this.ClientSize = new System.Drawing.Size(400, 39);
			this.ControlBox = false;
			this.Controls.Add(progressBar);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Loading rules";
		}
	}
}
