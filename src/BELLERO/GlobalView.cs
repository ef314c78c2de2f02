/*
 * Draws a scaled copy of a map bitmap and outlines in red the region that the owner window is
 * viewing. It lets a left click move that region. Setting Picture redraws at once, and a timer
 * redraws again on every tick, but only while the form is visible. The horizontal coordinate is
 * doubled when drawn and halved when clicked. A region that runs past the right edge is drawn as
 * two rectangles, the second starting at the left edge. A context menu chooses one of three
 * interpolation modes; their handlers keep exactly one checked.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace BELLERO
{
	public class GlobalView : System.Windows.Forms.Form
	{
		private System.Windows.Forms.PictureBox pictureBoxMapView;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItemClose;
		protected System.Drawing.Point viewPoint;
		protected System.Drawing.Size viewSize;
		private System.Windows.Forms.ContextMenu contextMenu1;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuItemNone;
		private System.Windows.Forms.MenuItem menuItemLow;
		private System.Windows.Forms.MenuItem menuItemHigh;
		private System.Windows.Forms.Timer timer1;

		/// <summary>
		/// In drawing, X is multiplied by 2 before scaling, so it is taken as half a bitmap pixel
		/// column.
		/// </summary>
		public Point ViewPoint 
		{
			set{ viewPoint = value; }
			get{ return viewPoint; }
		}

		/// <summary>
		/// Measured in bitmap pixels; it is divided by the same scale factors as ViewPoint when
		/// drawn.
		/// </summary>
		public Size ViewSize
		{
			set{ viewSize = value; }
			get{ return viewSize; }
		}

		private Bitmap picture;
		public Bitmap Picture 
		{ 
			set
			{
				picture = value;
				RefreshView();
			}
		}

		public GlobalView()
		{
			InitializeComponent();
			// No Interval is set, so the timer keeps the WinForms default.
			timer1.Start();
			// Starts in Low mode, so RefreshView has a checked item to match from the first draw.
			menuItemLow.Checked = true;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
			this.components = new System.ComponentModel.Container();
			this.pictureBoxMapView = new System.Windows.Forms.PictureBox();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItemClose = new System.Windows.Forms.MenuItem();
			this.contextMenu1 = new System.Windows.Forms.ContextMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItemNone = new System.Windows.Forms.MenuItem();
			this.menuItemLow = new System.Windows.Forms.MenuItem();
			this.menuItemHigh = new System.Windows.Forms.MenuItem();
			this.timer1 = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// pictureBoxMapView
			// 
			this.pictureBoxMapView.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.pictureBoxMapView.Name = "pictureBoxMapView";
			this.pictureBoxMapView.Size = new System.Drawing.Size(304, 272);
			this.pictureBoxMapView.TabIndex = 0;
			this.pictureBoxMapView.TabStop = false;
			this.pictureBoxMapView.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBoxMapView_MouseDown);
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItemClose});
			// 
			// menuItemClose
			// 
			this.menuItemClose.Index = 0;
			this.menuItemClose.Shortcut = System.Windows.Forms.Shortcut.CtrlW;
			this.menuItemClose.Text = "Close";
			this.menuItemClose.Visible = false;
			this.menuItemClose.Click += new System.EventHandler(this.menuItemClose_Click);
			// 
			// contextMenu1
			// 
			this.contextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItem1});
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 0;
			this.menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItemNone,
																					  this.menuItemLow,
																					  this.menuItemHigh});
			this.menuItem1.Text = "Interpolation";
			// 
			// menuItemNone
			// 
			this.menuItemNone.Index = 0;
			this.menuItemNone.Text = "None";
			this.menuItemNone.Click += new System.EventHandler(this.menuItemNone_Click);
			// 
			// menuItemLow
			// 
			this.menuItemLow.Index = 1;
			this.menuItemLow.Text = "Low";
			this.menuItemLow.Click += new System.EventHandler(this.menuItemLow_Click);
			// 
			// menuItemHigh
			// 
			this.menuItemHigh.Index = 2;
			this.menuItemHigh.Text = "High";
			this.menuItemHigh.Click += new System.EventHandler(this.menuItemHigh_Click);
			// 
			// timer1
			// 
			this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
			// 
			// GlobalView
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.ControlBox = false;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.pictureBoxMapView});
			this.Cursor = System.Windows.Forms.Cursors.Cross;
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.Menu = this.mainMenu1;
			this.Name = "GlobalView";
			this.ShowInTaskbar = false;
			this.Text = "Global view";
			this.ResumeLayout(false);

		}

		public void RefreshView()
		{
			// Drawing through CreateGraphics is not kept across repaints, so the timer keeps
			// redrawing while the form is shown.
			if(!Visible)
				return;

			Graphics g = pictureBoxMapView.CreateGraphics();
			Rectangle rect = new Rectangle(0,0,pictureBoxMapView.Size.Width,pictureBoxMapView.Size.Height);
			if(menuItemNone.Checked)
				g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor;
			else if(menuItemLow.Checked)
				g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
			else if(menuItemHigh.Checked)
				g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
			g.DrawImage(picture,rect);

			Pen red = new Pen(Color.Red);
			// Bitmap pixels per box pixel; for a 600-wide bitmap in a 300-wide box, factorX is 2.
			float factorX = (float)picture.Width/(float)pictureBoxMapView.Size.Width;
			float factorY = (float)picture.Height/(float)pictureBoxMapView.Size.Height;
			// Amount by which the rectangle's right edge passes the box's right edge. With factorX
			// 2, box width 300 and ViewSize.Width 100: ViewPoint.X 140 gives 140+50-300 = -110, so
			// one rectangle is drawn. ViewPoint.X 280 gives 280+50-300 = 30, so a 20-wide part is
			// drawn at 280 and a 30-wide part at -1.
			int dif = (int)(ViewPoint.X/factorX*2 + ViewSize.Width/factorX - pictureBoxMapView.Size.Width);

			if( dif < 0 )
			{
				g.DrawRectangle(red,ViewPoint.X/factorX*2,ViewPoint.Y/factorY,ViewSize.Width/factorX,ViewSize.Height/factorY);
			}
			else
			{
				g.DrawRectangle(red,ViewPoint.X/factorX*2,ViewPoint.Y/factorY,ViewSize.Width/factorX-dif,ViewSize.Height/factorY);
				g.DrawRectangle(red,-1,ViewPoint.Y/factorY,dif,ViewSize.Height/factorY);
			}
			red.Dispose();
			g.Dispose();
		}

		private void menuItemClose_Click(object sender, System.EventArgs e)
		{
			Hide();
		}

		private void menuItemNone_Click(object sender, System.EventArgs e)
		{
			// The handlers only change the check marks; the new mode takes effect at the next
			// redraw.
			menuItemHigh.Checked = false;
			menuItemLow.Checked = false;
			menuItemNone.Checked = true;
		}

		private void menuItemLow_Click(object sender, System.EventArgs e)
		{
			menuItemHigh.Checked = false;
			menuItemLow.Checked = true;
			menuItemNone.Checked = false;
		}

		private void menuItemHigh_Click(object sender, System.EventArgs e)
		{
			menuItemHigh.Checked = true;
			menuItemLow.Checked = false;
			menuItemNone.Checked = false;
		}

		private void pictureBoxMapView_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if( e.Button == MouseButtons.Left )
			{
				// The Owner must be a MainWindow, or this cast throws.
				MainWindow mw = (MainWindow)(this.Owner);
				float factorX = (float)picture.Width/(float)pictureBoxMapView.Size.Width;
				float factorY = (float)picture.Height/(float)pictureBoxMapView.Size.Height;
				// Reverses the mapping in RefreshView: box x times factorX, halved; box y times
				// factorY.
				mw.SetView(new Point((int)(e.X*factorX/2),(int)(e.Y*factorY)));
			}
			else if( e.Button == MouseButtons.Right)
			{
				contextMenu1.Show(pictureBoxMapView,new Point(e.X,e.Y));
			}
		}

		private void timer1_Tick(object sender, System.EventArgs e)
		{
			RefreshView();
		}
	}
}
