/*
 * Keeps a shared list of error entries in a fixed tool window and shows it only when there is
 * something to report. The list box is static, so other code can add entries without a reference
 * to the form. Each new Log creates a new list box in InitializeComponent and replaces the one
 * held before it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BELLERO.Forms
{
	public class Log : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button button1;
		/// <summary>
		/// Static, so it must be created by constructing a Log before anything adds items to it.
		/// </summary>
		public static System.Windows.Forms.ListBox listBoxError;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Log()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		public void ShowError()
		{
			// With an empty list nothing happens: there is no message box and the window stays
			// hidden.
			if( listBoxError.Items.Count > 0 )
			{
				MessageBox.Show("Erroneous files will not be displayed\nUse the editor to correct the errors","Error detected",MessageBoxButtons.OK,MessageBoxIcon.Error);
				Show();
			}
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			listBoxError = new System.Windows.Forms.ListBox();
			this.button1 = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// listBoxError
			// 
			listBoxError.Location = new System.Drawing.Point(8, 8);
			listBoxError.Name = "listBoxError";
			listBoxError.Size = new System.Drawing.Size(832, 368);
			listBoxError.TabIndex = 0;
			// 
			// button1
			// 
			this.button1.Location = new System.Drawing.Point(8, 384);
			this.button1.Name = "button1";
			this.button1.Size = new System.Drawing.Size(832, 23);
			this.button1.TabIndex = 1;
			this.button1.Text = "Close log";
			this.button1.Click += new System.EventHandler(this.button1_Click);
			// 
			// Log
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(848, 414);
			this.ControlBox = false;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.button1,
																		  listBoxError});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "Log";
			this.Text = "Error Log";
			this.TopMost = false;
			this.ResumeLayout(false);

		}

		/// <summary>
		/// ControlBox is false, so the title bar has no close box and this button closes the log.
		/// </summary>
		private void button1_Click(object sender, System.EventArgs e)
		{
			Close();
		}
	}
}
