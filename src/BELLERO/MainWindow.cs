using System;
using System.Drawing;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using BELLERO.Constants;
using BELLERO.Map;
using BELLERO.WorldView;

namespace BELLERO
{
	/// <summary>
	/// Main window of the map editor: loads the built-in rules, holds the map, draws it through
	/// CWorldView and owns the tool box and the global view.
	/// </summary>
	public class MainWindow : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItemFile;
		private System.Windows.Forms.MenuItem menuItemNewMap;
		private System.Windows.Forms.MenuItem menuItemOpenScenario;
		private System.Windows.Forms.MenuItem menuItemSaveScenario;
		private System.Windows.Forms.MenuItem menuItemSeparator1;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.MenuItem menuItemView;
		private System.Windows.Forms.MenuItem menuItemToolBox;
		private System.Windows.Forms.MenuItem menuItemGlobalView;
		private System.Windows.Forms.MenuItem menuItemSeparator2;
		private System.Windows.Forms.MenuItem menuItemGrid;
		private System.Windows.Forms.MenuItem menuItemVisibility;
		private System.Windows.Forms.MenuItem menuItemTools;
		private System.Windows.Forms.MenuItem menuItemTileImprovment;
		private System.Windows.Forms.MenuItem menuItemAnimationEditor;
		private System.Windows.Forms.MenuItem menuItemCreatePackage;
		private System.Windows.Forms.Panel panelMap;

		private CWorldMap worldMap;
		private CWorldView worldView;
		private MapEditorToolBox toolBox;
		private GlobalView globalView;

		/// <summary>
		/// Size of a new map in squares: columns (even, the map wraps east to west) by lines.
		/// </summary>
		public static readonly Size NewMapSize = new Size(64, 48);

		public MainWindow()
		{
			InitializeComponent();
			// The rules come first: the tool box reads them when it loads and the grids size their
			// road tiles from them.
			Rules.Load("<Built in rules>");
			toolBox = new MapEditorToolBox();
			globalView = new GlobalView();
		}

		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItemFile = new System.Windows.Forms.MenuItem();
			this.menuItemNewMap = new System.Windows.Forms.MenuItem();
			this.menuItemOpenScenario = new System.Windows.Forms.MenuItem();
			this.menuItemSaveScenario = new System.Windows.Forms.MenuItem();
			this.menuItemSeparator1 = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.menuItemView = new System.Windows.Forms.MenuItem();
			this.menuItemToolBox = new System.Windows.Forms.MenuItem();
			this.menuItemGlobalView = new System.Windows.Forms.MenuItem();
			this.menuItemSeparator2 = new System.Windows.Forms.MenuItem();
			this.menuItemGrid = new System.Windows.Forms.MenuItem();
			this.menuItemVisibility = new System.Windows.Forms.MenuItem();
			this.menuItemTools = new System.Windows.Forms.MenuItem();
			this.menuItemTileImprovment = new System.Windows.Forms.MenuItem();
			this.menuItemAnimationEditor = new System.Windows.Forms.MenuItem();
			this.menuItemCreatePackage = new System.Windows.Forms.MenuItem();
			this.panelMap = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItemFile,
																					  this.menuItemView,
																					  this.menuItemTools});
			// 
			// menuItemFile
			// 
			this.menuItemFile.Index = 0;
			this.menuItemFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItemNewMap,
																						 this.menuItemOpenScenario,
																						 this.menuItemSaveScenario,
																						 this.menuItemSeparator1,
																						 this.menuItemExit});
			this.menuItemFile.Text = "File";
			this.menuItemNewMap.Index = 0;
			this.menuItemNewMap.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.menuItemNewMap.Text = "New map";
			this.menuItemNewMap.Click += new System.EventHandler(this.menuItemNewMap_Click);
			this.menuItemOpenScenario.Index = 1;
			this.menuItemOpenScenario.Text = "Open scenario...";
			this.menuItemOpenScenario.Click += new System.EventHandler(this.menuItemOpenScenario_Click);
			this.menuItemSaveScenario.Index = 2;
			this.menuItemSaveScenario.Text = "Save scenario...";
			this.menuItemSaveScenario.Click += new System.EventHandler(this.menuItemSaveScenario_Click);
			this.menuItemSeparator1.Index = 3;
			this.menuItemSeparator1.Text = "-";
			this.menuItemExit.Index = 4;
			this.menuItemExit.Text = "Exit";
			this.menuItemExit.Click += new System.EventHandler(this.menuItemExit_Click);
			// 
			// menuItemView
			// 
			this.menuItemView.Index = 1;
			this.menuItemView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItemToolBox,
																						 this.menuItemGlobalView,
																						 this.menuItemSeparator2,
																						 this.menuItemGrid,
																						 this.menuItemVisibility});
			this.menuItemView.Text = "View";
			this.menuItemToolBox.Index = 0;
			this.menuItemToolBox.Text = "Tool box";
			this.menuItemToolBox.Click += new System.EventHandler(this.menuItemToolBox_Click);
			this.menuItemGlobalView.Index = 1;
			this.menuItemGlobalView.Text = "Global view";
			this.menuItemGlobalView.Click += new System.EventHandler(this.menuItemGlobalView_Click);
			this.menuItemSeparator2.Index = 2;
			this.menuItemSeparator2.Text = "-";
			this.menuItemGrid.Index = 3;
			this.menuItemGrid.Text = "Grid";
			this.menuItemGrid.Click += new System.EventHandler(this.menuItemGrid_Click);
			this.menuItemVisibility.Checked = true;
			this.menuItemVisibility.Index = 4;
			this.menuItemVisibility.Text = "Visibility";
			this.menuItemVisibility.Click += new System.EventHandler(this.menuItemVisibility_Click);
			// 
			// menuItemTools
			// 
			this.menuItemTools.Index = 2;
			this.menuItemTools.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						  this.menuItemTileImprovment,
																						  this.menuItemAnimationEditor,
																						  this.menuItemCreatePackage});
			this.menuItemTools.Text = "Tools";
			this.menuItemTileImprovment.Index = 0;
			this.menuItemTileImprovment.Text = "Tile improvements...";
			this.menuItemTileImprovment.Click += new System.EventHandler(this.menuItemTileImprovment_Click);
			this.menuItemAnimationEditor.Index = 1;
			this.menuItemAnimationEditor.Text = "Animation editor...";
			this.menuItemAnimationEditor.Click += new System.EventHandler(this.menuItemAnimationEditor_Click);
			this.menuItemCreatePackage.Index = 2;
			this.menuItemCreatePackage.Text = "Create package...";
			this.menuItemCreatePackage.Click += new System.EventHandler(this.menuItemCreatePackage_Click);
			// 
			// panelMap
			// 
			this.panelMap.BackColor = System.Drawing.Color.Black;
			this.panelMap.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMap.Name = "panelMap";
			this.panelMap.Paint += new System.Windows.Forms.PaintEventHandler(this.panelMap_Paint);
			this.panelMap.SizeChanged += new System.EventHandler(this.panelMap_SizeChanged);
			this.panelMap.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panelMap_MouseDown);
			this.panelMap.MouseMove += new System.Windows.Forms.MouseEventHandler(this.panelMap_MouseMove);
			// 
			// MainWindow
			// 
			this.ClientSize = new System.Drawing.Size(800, 700);
			this.Controls.Add(this.panelMap);
			this.Location = new System.Drawing.Point(0, 0);
			this.Menu = this.mainMenu1;
			this.Name = "MainWindow";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "BELLERO map editor";
			this.Load += new System.EventHandler(this.MainWindow_Load);
			this.ResumeLayout(false);
		}

		private void MainWindow_Load(object sender, System.EventArgs e)
		{
			NewMap();
			// The two tool windows stand at the right of the screen, above the map if it is small.
			Rectangle screen = Screen.GetWorkingArea(this);
			toolBox.Owner = this;
			toolBox.StartPosition = FormStartPosition.Manual;
			toolBox.Show();
			toolBox.Location = new Point(screen.Right - toolBox.Width, screen.Top);
			globalView.Owner = this;
			globalView.StartPosition = FormStartPosition.Manual;
			globalView.Show();
			globalView.Location = new Point(screen.Right - globalView.Width, toolBox.Bottom);
		}

		/// <summary>
		/// Moves the view to a point of the map, in CWorldView.ViewPoint units (column pairs, lines).
		/// Lines do not wrap, so the view stays above the bottom of the map.
		/// </summary>
		public void SetView(Point point)
		{
			point.Y = Math.Min(point.Y, worldMap.MapSize.Height - worldView.background.ViewSize.Height);
			worldView.ViewPoint = point;
			DrawMap();
		}

		private void NewMap()
		{
			worldMap = new CWorldMap();
			worldMap.MapSize = NewMapSize;
			CreateView(new Point(0, 0));
		}

		/// <summary>
		/// A view covers the panel as it is now, so it is made again when the panel is resized.
		/// </summary>
		private void CreateView(Point viewPoint)
		{
			worldView = new CWorldView(panelMap.CreateGraphics(), panelMap.ClientRectangle);
			worldView.ShowGrid = menuItemGrid.Checked;
			worldView.ShowVisibility = menuItemVisibility.Checked;
			worldView.ViewPoint = viewPoint;
			DrawMap();
		}

		private void DrawMap()
		{
			worldView.SetMap(ref worldMap);
			worldView.Render();
			globalView.ViewPoint = worldView.ViewPoint;
			globalView.ViewSize = worldView.background.ViewSize;
			globalView.Picture = worldView.GlobalView;
		}

		private void panelMap_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			if (worldView != null)
				worldView.Render();
		}

		private void panelMap_SizeChanged(object sender, System.EventArgs e)
		{
			if (worldView != null && panelMap.Width > 0 && panelMap.Height > 0)
				CreateView(worldView.ViewPoint);
		}

		/// <summary>
		/// A left click paints the square under the mouse with the tool chosen in the tool box; a
		/// drag paints each square it enters, and a road joins each square to the one before.
		/// </summary>
		private void panelMap_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button != MouseButtons.Left)
				return;
			worldMap.currentPoint = new Point(-1, -1);
			PaintSquare(e.X, e.Y);
		}

		private void panelMap_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
				PaintSquare(e.X, e.Y);
		}

		/// <summary>
		/// Paints the square under a point of the view through the map's Set method of the chosen
		/// tool; the brush tools take the brush size, rivers and walls the border under the mouse.
		/// </summary>
		private void PaintSquare(int x, int y)
		{
			int line, column, localX, localY;
			if (!worldView.FindMapTile(x, y, out line, out column, out localX, out localY))
				return;
			Point point = new Point(column, line);
			if (point == worldMap.currentPoint)
				return;
			int brush = toolBox.GetBrushRange();
			CSquare.eBorderPosition border = worldMap.GetSquare(point).GetMousePosition(localX, localY);
			if (toolBox.IsBackground())
				worldMap.SetBackground(brush, point, toolBox.GetBackground());
			else if (toolBox.IsRelief())
				worldMap.SetRelief(brush, point, toolBox.GetRelief());
			else if (toolBox.IsVegetation())
				worldMap.SetVegetation(brush, point, toolBox.GetVegetation());
			else if (toolBox.IsRiver())
				worldMap.SetRiver(point, border, toolBox.GetRiver(), true);
			else if (toolBox.IsFortification())
				worldMap.SetFortification(point, border, toolBox.GetFortification());
			else if (toolBox.IsFarming())
				worldMap.SetFarming(brush, point, toolBox.GetFarming());
			else if (toolBox.IsRoad())
				worldMap.SetRoad(worldMap.currentPoint, point, toolBox.GetRoad());
			else if (toolBox.IsAirbase())
				worldMap.SetAirbase(point, toolBox.GetAirbase());
			else if (toolBox.IsHarbour())
				worldMap.SetHarbour(point, toolBox.GetHarbour());
			else if (toolBox.IsOutpost())
				worldMap.SetOutpost(point, toolBox.GetOutpost());
			else if (toolBox.IsFortress())
				worldMap.SetFortress(point, toolBox.GetFortress());
			else if (toolBox.IsColony())
				worldMap.SetColony(point, toolBox.GetColony());
			else if (toolBox.IsMine())
				worldMap.SetMine(point, toolBox.GetMine());
			else if (toolBox.IsPlateform())
				worldMap.SetPlateform(point, toolBox.GetPlateform());
			else if (toolBox.IsVisibility())
				worldMap.SetVisibility(brush, point, toolBox.GetVisibility());
			worldMap.currentPoint = point;
			DrawMap();
		}

		private void menuItemOpenScenario_Click(object sender, System.EventArgs e)
		{
			OpenFileDialog dialog = new OpenFileDialog();
			dialog.Filter = ScenarioFilter;
			if (dialog.ShowDialog(this) != DialogResult.OK)
				return;
			worldMap = OpenScenario(dialog.FileName);
			// The scenario's rules may hold other levels than the tool box shows.
			toolBox.SetRules();
			CreateView(new Point(0, 0));
		}

		private void menuItemSaveScenario_Click(object sender, System.EventArgs e)
		{
			SaveFileDialog dialog = new SaveFileDialog();
			dialog.Filter = ScenarioFilter;
			dialog.DefaultExt = CConstant_String.FileExt_Scenario;
			if (dialog.ShowDialog(this) == DialogResult.OK)
				SaveScenario(dialog.FileName, worldMap);
		}

		private const string ScenarioFilter = "Scenario (*" + CConstant_String.FileExt_Scenario + ")|*" + CConstant_String.FileExt_Scenario;

		/// <summary>
		/// Writes the map and a snapshot of the rules it is drawn with to a scenario file.
		/// </summary>
		public static void SaveScenario(string fileName, CWorldMap map)
		{
			Scenario scenario = new Scenario();
			scenario.rules = new SerializableRules();
			scenario.rules.Save();
			scenario.map = map;
			using (FileStream stream = File.Create(fileName))
				new BinaryFormatter().Serialize(stream, scenario);
		}

		/// <summary>
		/// Reads a scenario file: its rules replace the loaded ones, graphics included, and its map
		/// is returned with its size made the one CIsoLibrary works on.
		/// </summary>
		public static CWorldMap OpenScenario(string fileName)
		{
			Scenario scenario;
			using (FileStream stream = File.OpenRead(fileName))
				scenario = (Scenario)new BinaryFormatter().Deserialize(stream);
			scenario.rules.Load();
			CIsoLibrary.MapSize = scenario.map.MapSize;
			return scenario.map;
		}

		private void menuItemNewMap_Click(object sender, System.EventArgs e)
		{
			NewMap();
		}

		private void menuItemExit_Click(object sender, System.EventArgs e)
		{
			Close();
		}

		private void menuItemToolBox_Click(object sender, System.EventArgs e)
		{
			toolBox.Show();
		}

		private void menuItemGlobalView_Click(object sender, System.EventArgs e)
		{
			globalView.Show();
		}

		private void menuItemGrid_Click(object sender, System.EventArgs e)
		{
			menuItemGrid.Checked = worldView.ShowGrid = !menuItemGrid.Checked;
			worldView.Render();
		}

		private void menuItemVisibility_Click(object sender, System.EventArgs e)
		{
			// The fog is drawn into the map picture, so the picture is made again.
			menuItemVisibility.Checked = worldView.ShowVisibility = !menuItemVisibility.Checked;
			worldView.CreateMap();
			worldView.Render();
		}

		private void menuItemTileImprovment_Click(object sender, System.EventArgs e)
		{
			new Forms.CEditor_TileImprovment().ShowDialog(this);
			// A deleted level leaves squares pointing at it or past it: they are renumbered, then
			// the tool box offers the new levels and the map is drawn with them.
			worldMap.CleanDeleted();
			Rules.ResetDeleted();
			toolBox.SetRules();
			DrawMap();
		}

		private void menuItemAnimationEditor_Click(object sender, System.EventArgs e)
		{
			new Forms.CAnimationEditor().Show();
		}

		private void menuItemCreatePackage_Click(object sender, System.EventArgs e)
		{
			new CreatePackage().ShowDialog(this);
		}
	}
}
