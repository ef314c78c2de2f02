/*
 * A PictureBox that draws an eight-point compass and lets the user pick a direction by clicking
 * it. Paint builds the image in an off-screen bitmap, then highlights the entry matching
 * CurrentOrientation in red with its spoke drawn to the centre. MouseDown turns the click position
 * into an angle around the centre pixel (49, 49), sets CurrentOrientation, and invalidates the
 * control so Paint redraws the new selection.
 */
namespace BELLERO.Components
{
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;

	/// <summary>
	/// Summary description for Orientation.
	/// </summary>
	public class Orientation : PictureBox
	{
		/// <summary>
		/// Shared state: Paint reads it to choose which direction to highlight, and a click
		/// overwrites it; callers can also set it directly.
		/// </summary>
		public Units.UnitAnimation.Orientation CurrentOrientation;
    private System.ComponentModel.Container components = null;

		/// <summary>
		/// Registering with the container ties the control's lifetime to the container's owner.
		/// </summary>
		public Orientation(IContainer container)
		{
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			container.Add(this);
			InitializeComponent();
		}


    public Orientation()
    {
      InitializeComponent();
    }

    private void InitializeComponent()
		{
      this.Paint += new System.Windows.Forms.PaintEventHandler(this.Orientation_Paint);
      this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Orientation_MouseDown);
    }

    public void Render()
    {
    }

    private void Orientation_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
    {
      // This 4-pixel pen draws only the outer circle; it is disposed and replaced by a thinner
      // spoke pen at the start of the first pass.
      Pen pen = new Pen(Color.Black, 4);
      Bitmap image = new Bitmap(this.Width, this.Height);
      Graphics g = Graphics.FromImage(image);
      g.Clear(Color.LightGray);

      // The bounding box 18..78 gives a circle of radius 30 centred at (48, 48), the same radius
      // the spokes start from.
      g.DrawEllipse(pen, 18, 18, 60, 60);

      double innerCircleRadious = 30;
      double outerCircleRadious = 20;
      double textPositionRadious = 40;
      int directionCounter = 0;

      // Eight passes of 45° each. Screen Y grows downward, so a positive angle points below the
      // centre, which is why counter 2 (90°) is "S" and counter 6 (270°) is "N".
      for (double angle = 0; angle < 2 * System.Math.PI; angle += System.Math.PI / 4)
      {
        string value = "";
        bool selected = false;
        switch (directionCounter)
        {
          case 0:
            value = "E";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.E;
            break;
          case 1:
            value = "SE";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.SE;
            break;
          case 2:
            value = "S";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.S;
            break;
          case 3:
            value = "SW";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.SW;
            break;
          case 4:
            value = "W";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.W;
            break;
          case 5:
            value = "NW";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.NW;
            break;
          case 6:
            value = "N";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.N;
            break;
          case 7:
            value = "NE";
            selected = CurrentOrientation == Units.UnitAnimation.Orientation.NE;
            break;
        }
        // Each pass replaces the pen, so the previous one is disposed here; the last replacement
        // is disposed after the loop.
        pen.Dispose();
        if (!selected)
        {
          pen = new Pen(Color.Black, 2);
        }
        else {
          pen = new Pen(Color.Red, 2);
        }
        // Polar to screen coordinates around (49, 49), truncating to int. For 45° (SE), cos and
        // sin are about 0.7071, so the inner point is (70, 70), the outer (63, 63) and the label
        // (77, 77).
        Point innerCirclePoint = new Point((int)(innerCircleRadious * System.Math.Cos(angle)) + 49, (int)(innerCircleRadious * System.Math.Sin(angle)) + 49);
        Point outerCirclePoint = new Point((int)(outerCircleRadious * System.Math.Cos(angle)) + 49, (int)(outerCircleRadious * System.Math.Sin(angle)) + 49);
        if (selected)
        {
          // The selected direction's spoke runs all the way to the centre instead of stopping at
          // radius 20.
          outerCirclePoint = new Point(49, 49);
        }
        Point textPoint = new Point((int)(textPositionRadious * System.Math.Cos(angle)) + 49, (int)(textPositionRadious * System.Math.Sin(angle)) + 49);
        g.DrawLine(pen, innerCirclePoint, outerCirclePoint);
        Font drawFont = new Font("Arial", 7);
        SolidBrush drawBrush = new SolidBrush(Color.Blue);
        if (selected)
        {
          drawBrush.Dispose();
          drawBrush = new SolidBrush(Color.Red);
        }
        // Centre-aligned in a 40-pixel-wide box, so the label is horizontally centred on textPoint
        // and starts 7 pixels above it.
        RectangleF textRectangle = new RectangleF(textPoint.X - 20, textPoint.Y - 7, 40, 30);
        StringFormat drawFormat = new StringFormat();
        drawFormat.Alignment = StringAlignment.Center;
        g.DrawString(value, drawFont, drawBrush, textRectangle, drawFormat);
        drawFormat.Dispose();
        drawBrush.Dispose();
        drawFont.Dispose();

        e.Graphics.DrawImage(image, 0, 0);

        directionCounter++;
      }
      pen.Dispose();
      g.Dispose();
      image.Dispose();
    }

    private void Orientation_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
    {
      const int radious = 49;

      // Y is negated so that "up" gives a positive angle, as in ordinary maths coordinates.
      int UnitX = e.X - radious;
      int UnitY = -(e.Y - radious);
      // Atan2 gives −180..180 degrees, which is shifted into 0..360 below.
      double Angle = 180 * System.Math.Atan2(UnitY, UnitX) / System.Math.PI;
      if (Angle < 0)
      {
        Angle += 360;
      }
      // Each direction owns a 45° sector centred on it. A click at (59, 39) gives UnitX 10 and
      // UnitY 10, so 45°, which is NE. Exactly 0° (including a click on the centre, where Atan2(0,
      // 0) is 0) and anything above 337.5° fall through to E.
      if (Angle > 0 && Angle <= 22.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.E;
      }
      else if (Angle > 22.5 && Angle <= 67.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.NE;
      }
      else if (Angle > 67.5 && Angle <= 112.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.N;
      }
      else if (Angle > 112.5 && Angle <= 157.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.NW;
      }
      else if (Angle > 157.5 && Angle <= 202.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.W;
      }
      else if (Angle > 202.5 && Angle <= 247.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.SW;
      }
      else if (Angle > 247.5 && Angle <= 292.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.S;
      }
      else if (Angle > 292.5 && Angle <= 337.5)
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.SE;
      }
      else
      {
        this.CurrentOrientation = Units.UnitAnimation.Orientation.E;
      }

      // Forces Paint to run so the new selection is shown.
      this.Invalidate();
    }
  }
}
