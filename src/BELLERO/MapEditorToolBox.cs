/*
 * Implements a floating tool window for the map editor. Fifteen toggle buttons choose which map
 * layer or structure the brush paints, each button's right-click context menu chooses the variant
 * or level to paint, and a combo box sets the brush size. On Load, SetRules fills the level menus
 * from the rule arrays and the fixed menus from literal lists, then picks a default item and icon
 * for each. Every menu click goes through SelectMenuItem, which checks the item, makes its button
 * the active one through CheckButton and redraws the icon through SetImage. Callers use the Is*
 * methods to learn which button is active and the Get* methods to read the chosen variant, level
 * and brush range; closing only hides the window, so the same instance and its selections persist.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using BELLERO.Map;
using BELLERO.Tile;

namespace BELLERO
{
	/// <summary>
	/// -Tool box for map editor
	/// </summary>
	public class MapEditorToolBox : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItemClose;
		/// <summary>
		/// One context menu per button. The checked item in each menu is the selection reported by
		/// the matching Get method, and SetRules rebuilds the items every time it runs.
		/// </summary>
		private System.Windows.Forms.ContextMenu contextMenuFarming;
		private System.Windows.Forms.ContextMenu contextMenuRivers;
		private System.Windows.Forms.ContextMenu contextMenuVegetation;
		private System.Windows.Forms.ContextMenu contextMenuRelief;
		private System.Windows.Forms.ContextMenu contextMenuFortification;
		private System.Windows.Forms.ContextMenu contextMenuVillages;
		private System.Windows.Forms.ContextMenu contextMenuRoads;
		private System.Windows.Forms.ContextMenu contextMenuAirbase;
		private System.Windows.Forms.ContextMenu contextMenuHarbour;
		private System.Windows.Forms.ContextMenu contextMenuVisibility;
		private System.Windows.Forms.ContextMenu contextMenuOutpost;
		private System.Windows.Forms.ContextMenu contextMenuFortress;
		private System.Windows.Forms.ContextMenu contextMenuColony;
		private System.Windows.Forms.ContextMenu contextMenuMine;
		private System.Windows.Forms.ContextMenu contextMenuPlateform;
		private System.Windows.Forms.ContextMenu contextMenuTerrain;
		/// <summary>
		/// GetBrushRange returns its SelectedIndex directly as the brush range.
		/// </summary>
		private System.Windows.Forms.ComboBox comboBoxBrushSize;
		private System.Windows.Forms.Label labelBrushSize;
		private System.Windows.Forms.CheckBox checkBoxFarming;
		private System.Windows.Forms.CheckBox checkBoxFortification;
		private System.Windows.Forms.CheckBox checkBoxAirbase;
		private System.Windows.Forms.CheckBox checkBoxHarbour;
		private System.Windows.Forms.CheckBox checkBoxOutpost;
		private System.Windows.Forms.CheckBox checkBoxFortress;
		private System.Windows.Forms.CheckBox checkBoxColony;
		private System.Windows.Forms.CheckBox checkBoxMine;
		private System.Windows.Forms.CheckBox checkBoxPlateform;
		private System.Windows.Forms.CheckBox checkBoxRoad;
		private System.Windows.Forms.CheckBox checkBoxTerrain;
		private System.Windows.Forms.CheckBox checkBoxRelief;
		private System.Windows.Forms.CheckBox checkBoxVegetation;
		private System.Windows.Forms.CheckBox checkBoxRiver;
		private System.Windows.Forms.CheckBox checkBoxVisibility;
	    private System.ComponentModel.IContainer components = null ;

		/// <summary>
		/// Shared cross-out icon for disabled buttons and 'None' choices. Backslashes in the path
		/// are swapped for the platform separator, and the Bitmap constructor throws if the file
		/// cannot be loaded, so the form cannot be built without it. SetImage compares against this
		/// exact instance.
		/// </summary>
		private Bitmap	cancelBitmap = new Bitmap(@".\gfx\Icones\Cancel.gif".Replace('\\', System.IO.Path.DirectorySeparatorChar));

		#region Public
		/// <summary>
		/// Builds the controls only. Menu contents, icons and the default brush index are set later
		/// by the Load handler.
		/// </summary>
		public MapEditorToolBox()
		{
			InitializeComponent();
			comboBoxBrushSize.SelectedItem = 0 ;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
	    protected override void Dispose( bool disposing )
	    {
	      // Child components are released only on the explicit dispose path, not during
	      // finalization.
	      if( disposing )
	      {
	        if (components != null) 
	        {
	          components.Dispose();
	        }
	      }
	      base.Dispose( disposing );
	    }

		#region Designer generated code
	    /// <summary>
	    /// Required method for Designer support - do not modify
	    /// the contents of this method with the code editor.
	    /// </summary>
	    private void InitializeComponent()
	    {
			this.contextMenuTerrain = new System.Windows.Forms.ContextMenu();
			this.contextMenuRelief = new System.Windows.Forms.ContextMenu();
			this.contextMenuVegetation = new System.Windows.Forms.ContextMenu();
			this.contextMenuRivers = new System.Windows.Forms.ContextMenu();
			this.contextMenuFortification = new System.Windows.Forms.ContextMenu();
			this.contextMenuPlateform = new System.Windows.Forms.ContextMenu();
			this.contextMenuMine = new System.Windows.Forms.ContextMenu();
			this.contextMenuVillages = new System.Windows.Forms.ContextMenu();
			this.contextMenuRoads = new System.Windows.Forms.ContextMenu();
			this.contextMenuVisibility = new System.Windows.Forms.ContextMenu();
			this.contextMenuFarming = new System.Windows.Forms.ContextMenu();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItemClose = new System.Windows.Forms.MenuItem();
			this.comboBoxBrushSize = new System.Windows.Forms.ComboBox();
			this.labelBrushSize = new System.Windows.Forms.Label();
			this.checkBoxFarming = new System.Windows.Forms.CheckBox();
			this.checkBoxFortification = new System.Windows.Forms.CheckBox();
			this.checkBoxAirbase = new System.Windows.Forms.CheckBox();
			this.contextMenuAirbase = new System.Windows.Forms.ContextMenu();
			this.checkBoxHarbour = new System.Windows.Forms.CheckBox();
			this.contextMenuHarbour = new System.Windows.Forms.ContextMenu();
			this.checkBoxOutpost = new System.Windows.Forms.CheckBox();
			this.contextMenuOutpost = new System.Windows.Forms.ContextMenu();
			this.checkBoxFortress = new System.Windows.Forms.CheckBox();
			this.contextMenuFortress = new System.Windows.Forms.ContextMenu();
			this.checkBoxColony = new System.Windows.Forms.CheckBox();
			this.contextMenuColony = new System.Windows.Forms.ContextMenu();
			this.checkBoxMine = new System.Windows.Forms.CheckBox();
			this.checkBoxPlateform = new System.Windows.Forms.CheckBox();
			this.checkBoxRoad = new System.Windows.Forms.CheckBox();
			this.checkBoxTerrain = new System.Windows.Forms.CheckBox();
			this.checkBoxRelief = new System.Windows.Forms.CheckBox();
			this.checkBoxVegetation = new System.Windows.Forms.CheckBox();
			this.checkBoxRiver = new System.Windows.Forms.CheckBox();
			this.checkBoxVisibility = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItemClose});
			// 
			// menuItemClose
			// 
			this.menuItemClose.Index = 0;
			this.menuItemClose.Shortcut = System.Windows.Forms.Shortcut.CtrlE;
			this.menuItemClose.Text = "Close";
			this.menuItemClose.Visible = false;
			this.menuItemClose.Click += new System.EventHandler(this.menuItemClose_Click);
			// 
			// comboBoxBrushSize
			// 
			this.comboBoxBrushSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxBrushSize.Items.AddRange(new object[] {
            "1 x 1",
            "3 x 3",
            "5 x 5",
            "7 x 7"});
			this.comboBoxBrushSize.Location = new System.Drawing.Point(72, 168);
			this.comboBoxBrushSize.Name = "comboBoxBrushSize";
			this.comboBoxBrushSize.Size = new System.Drawing.Size(64, 21);
			this.comboBoxBrushSize.TabIndex = 30;
			// 
			// labelBrushSize
			// 
			this.labelBrushSize.Location = new System.Drawing.Point(8, 168);
			this.labelBrushSize.Name = "labelBrushSize";
			this.labelBrushSize.Size = new System.Drawing.Size(64, 23);
			this.labelBrushSize.TabIndex = 31;
			this.labelBrushSize.Text = "Brush size";
			// 
			// checkBoxFarming
			// 
			this.checkBoxFarming.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxFarming.ContextMenu = this.contextMenuFarming;
			this.checkBoxFarming.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxFarming.Location = new System.Drawing.Point(0, 56);
			this.checkBoxFarming.Name = "checkBoxFarming";
			this.checkBoxFarming.Size = new System.Drawing.Size(72, 50);
			this.checkBoxFarming.TabIndex = 32;
			this.checkBoxFarming.Text = "Farming";
			this.checkBoxFarming.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxFarming.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxFortification
			// 
			this.checkBoxFortification.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxFortification.ContextMenu = this.contextMenuFortification;
			this.checkBoxFortification.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxFortification.Location = new System.Drawing.Point(0, 112);
			this.checkBoxFortification.Name = "checkBoxFortification";
			this.checkBoxFortification.Size = new System.Drawing.Size(72, 50);
			this.checkBoxFortification.TabIndex = 33;
			this.checkBoxFortification.Text = "Fortification";
			this.checkBoxFortification.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxFortification.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxAirbase
			// 
			this.checkBoxAirbase.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxAirbase.ContextMenu = this.contextMenuAirbase;
			this.checkBoxAirbase.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxAirbase.Location = new System.Drawing.Point(216, 112);
			this.checkBoxAirbase.Name = "checkBoxAirbase";
			this.checkBoxAirbase.Size = new System.Drawing.Size(72, 50);
			this.checkBoxAirbase.TabIndex = 34;
			this.checkBoxAirbase.Text = "Airbase";
			this.checkBoxAirbase.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxAirbase.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxHarbour
			// 
			this.checkBoxHarbour.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxHarbour.ContextMenu = this.contextMenuHarbour;
			this.checkBoxHarbour.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxHarbour.Location = new System.Drawing.Point(288, 112);
			this.checkBoxHarbour.Name = "checkBoxHarbour";
			this.checkBoxHarbour.Size = new System.Drawing.Size(72, 50);
			this.checkBoxHarbour.TabIndex = 35;
			this.checkBoxHarbour.Text = "Harbour";
			this.checkBoxHarbour.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxHarbour.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxOutpost
			// 
			this.checkBoxOutpost.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxOutpost.ContextMenu = this.contextMenuOutpost;
			this.checkBoxOutpost.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxOutpost.Location = new System.Drawing.Point(144, 112);
			this.checkBoxOutpost.Name = "checkBoxOutpost";
			this.checkBoxOutpost.Size = new System.Drawing.Size(72, 50);
			this.checkBoxOutpost.TabIndex = 36;
			this.checkBoxOutpost.Text = "Outpost";
			this.checkBoxOutpost.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxOutpost.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxFortress
			// 
			this.checkBoxFortress.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxFortress.ContextMenu = this.contextMenuFortress;
			this.checkBoxFortress.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxFortress.Location = new System.Drawing.Point(72, 112);
			this.checkBoxFortress.Name = "checkBoxFortress";
			this.checkBoxFortress.Size = new System.Drawing.Size(72, 50);
			this.checkBoxFortress.TabIndex = 37;
			this.checkBoxFortress.Text = "Fortress";
			this.checkBoxFortress.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxFortress.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxColony
			// 
			this.checkBoxColony.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxColony.ContextMenu = this.contextMenuColony;
			this.checkBoxColony.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxColony.Location = new System.Drawing.Point(144, 56);
			this.checkBoxColony.Name = "checkBoxColony";
			this.checkBoxColony.Size = new System.Drawing.Size(72, 50);
			this.checkBoxColony.TabIndex = 38;
			this.checkBoxColony.Text = "Colony";
			this.checkBoxColony.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxColony.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxMine
			// 
			this.checkBoxMine.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxMine.ContextMenu = this.contextMenuMine;
			this.checkBoxMine.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxMine.Location = new System.Drawing.Point(72, 56);
			this.checkBoxMine.Name = "checkBoxMine";
			this.checkBoxMine.Size = new System.Drawing.Size(72, 50);
			this.checkBoxMine.TabIndex = 39;
			this.checkBoxMine.Text = "Mine";
			this.checkBoxMine.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxMine.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxPlateform
			// 
			this.checkBoxPlateform.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxPlateform.ContextMenu = this.contextMenuPlateform;
			this.checkBoxPlateform.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxPlateform.Location = new System.Drawing.Point(216, 56);
			this.checkBoxPlateform.Name = "checkBoxPlateform";
			this.checkBoxPlateform.Size = new System.Drawing.Size(72, 50);
			this.checkBoxPlateform.TabIndex = 40;
			this.checkBoxPlateform.Text = "Plateform";
			this.checkBoxPlateform.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxPlateform.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxRoad
			// 
			this.checkBoxRoad.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxRoad.ContextMenu = this.contextMenuRoads;
			this.checkBoxRoad.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxRoad.Location = new System.Drawing.Point(288, 56);
			this.checkBoxRoad.Name = "checkBoxRoad";
			this.checkBoxRoad.Size = new System.Drawing.Size(72, 50);
			this.checkBoxRoad.TabIndex = 41;
			this.checkBoxRoad.Text = "Road";
			this.checkBoxRoad.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxRoad.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxTerrain
			// 
			this.checkBoxTerrain.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxTerrain.ContextMenu = this.contextMenuTerrain;
			this.checkBoxTerrain.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxTerrain.Location = new System.Drawing.Point(0, 0);
			this.checkBoxTerrain.Name = "checkBoxTerrain";
			this.checkBoxTerrain.Size = new System.Drawing.Size(72, 50);
			this.checkBoxTerrain.TabIndex = 42;
			this.checkBoxTerrain.Text = "Terrain";
			this.checkBoxTerrain.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxTerrain.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxRelief
			// 
			this.checkBoxRelief.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxRelief.ContextMenu = this.contextMenuRelief;
			this.checkBoxRelief.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxRelief.Location = new System.Drawing.Point(72, 0);
			this.checkBoxRelief.Name = "checkBoxRelief";
			this.checkBoxRelief.Size = new System.Drawing.Size(72, 50);
			this.checkBoxRelief.TabIndex = 43;
			this.checkBoxRelief.Text = "Relief";
			this.checkBoxRelief.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxRelief.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxVegetation
			// 
			this.checkBoxVegetation.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxVegetation.ContextMenu = this.contextMenuVegetation;
			this.checkBoxVegetation.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxVegetation.Location = new System.Drawing.Point(144, 0);
			this.checkBoxVegetation.Name = "checkBoxVegetation";
			this.checkBoxVegetation.Size = new System.Drawing.Size(72, 50);
			this.checkBoxVegetation.TabIndex = 44;
			this.checkBoxVegetation.Text = "Vegetation";
			this.checkBoxVegetation.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxVegetation.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxRiver
			// 
			this.checkBoxRiver.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxRiver.ContextMenu = this.contextMenuRivers;
			this.checkBoxRiver.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxRiver.Location = new System.Drawing.Point(216, 0);
			this.checkBoxRiver.Name = "checkBoxRiver";
			this.checkBoxRiver.Size = new System.Drawing.Size(72, 50);
			this.checkBoxRiver.TabIndex = 45;
			this.checkBoxRiver.Text = "River";
			this.checkBoxRiver.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxRiver.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// checkBoxVisibility
			// 
			this.checkBoxVisibility.Appearance = System.Windows.Forms.Appearance.Button;
			this.checkBoxVisibility.ContextMenu = this.contextMenuVisibility;
			this.checkBoxVisibility.ImageAlign = System.Drawing.ContentAlignment.TopCenter;
			this.checkBoxVisibility.Location = new System.Drawing.Point(288, 0);
			this.checkBoxVisibility.Name = "checkBoxVisibility";
			this.checkBoxVisibility.Size = new System.Drawing.Size(72, 50);
			this.checkBoxVisibility.TabIndex = 46;
			this.checkBoxVisibility.Text = "Visibility";
			this.checkBoxVisibility.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			this.checkBoxVisibility.Click += new System.EventHandler(this.checkBox_Click);
			// 
			// MapEditorToolBox
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(362, 179);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.checkBoxVisibility,
            this.checkBoxRiver,
            this.checkBoxVegetation,
            this.checkBoxRelief,
            this.checkBoxTerrain,
            this.checkBoxRoad,
            this.checkBoxPlateform,
            this.checkBoxMine,
            this.checkBoxColony,
            this.checkBoxFortress,
            this.checkBoxOutpost,
            this.checkBoxHarbour,
            this.checkBoxAirbase,
            this.checkBoxFortification,
            this.checkBoxFarming,
            this.labelBrushSize,
            this.comboBoxBrushSize});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Menu = this.mainMenu1;
			this.Name = "MapEditorToolBox";
			this.ShowInTaskbar = false;
			this.Text = "Map Editor ToolBox";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.MapEditorToolBox_Closing);
			this.Load += new System.EventHandler(this.MapEditorToolBox_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Check if 'Terrain' checkbox is checked
		/// </summary>
		public bool IsBackground()
		{
			// Once CheckButton has run, at most one Is* method returns true, because CheckButton
			// clears every other button. This one reports the Terrain button; its variant is read
			// with GetBackground.
			return this.checkBoxTerrain.Checked;
		}

		/// <summary>
		/// Check if 'Relief' checkbox is checked
		/// </summary>
		public bool IsRelief()
		{
			return this.checkBoxRelief.Checked;
		}

		/// <summary>
		/// Check if 'Vegetation' checkbox is checked
		/// </summary>
		public bool IsVegetation()
		{
			return this.checkBoxVegetation.Checked;
		}

		/// <summary>
		/// Check if 'River' checkbox is checked
		/// </summary>
		public bool IsRiver()
		{
			return this.checkBoxRiver.Checked;
		}

		/// <summary>
		/// Check if 'Fortification' checkbox is checked
		/// </summary>
		public bool IsFortification()
		{
			return this.checkBoxFortification.Checked;
		}

		/// <summary>
		/// Check if 'Airbase' checkbox is checked
		/// </summary>
		public bool IsAirbase()
		{
			return this.checkBoxAirbase.Checked;
		}
		/// <summary>
		/// Check if 'Harbour' checkbox is checked
		/// </summary>
		public bool IsHarbour()
		{
			return this.checkBoxHarbour.Checked;
		}
		/// <summary>
		/// Check if 'Outpost' checkbox is checked
		/// </summary>
		public bool IsOutpost()
		{
			return this.checkBoxOutpost.Checked;
		}
		/// <summary>
		/// Check if 'Fortress' checkbox is checked
		/// </summary>
		public bool IsFortress()
		{
			return this.checkBoxFortress.Checked;
		}
		/// <summary>
		/// Check if 'Colony' checkbox is checked
		/// </summary>
		public bool IsColony()
		{
			return this.checkBoxColony.Checked;
		}
		/// <summary>
		/// Check if 'Mine' checkbox is checked
		/// </summary>
		public bool IsMine()
		{
			return this.checkBoxMine.Checked;
		}
		/// <summary>
		/// Check if 'Farming' checkbox is checked
		/// </summary>
		public bool IsFarming()
		{
			return this.checkBoxFarming.Checked;
		}
		/// <summary>
		/// Check if 'Plateform' checkbox is checked
		/// </summary>
		public bool IsPlateform()
		{
			return this.checkBoxPlateform.Checked;
		}

		/// <summary>
		/// Check if 'Road' checkbox is checked
		/// </summary>
		public bool IsRoad()
		{
			return this.checkBoxRoad.Checked;
		}
		/// <summary>
		/// Check if 'Visibility' checkbox is checked
		/// </summary>
		public bool IsVisibility()
		{
			return this.checkBoxVisibility.Checked;
		}

		/// <summary>
		/// Get Background Terrain Type (from 'Terrain' menu item)
		/// </summary>
		public CSquare.eBackground GetBackground()
		{
			// Items are tested in the order SetRules adds them, 0 Grassland through 6 Ocean.
			// Reordering those Add calls means reordering these tests too.
			if (this.contextMenuTerrain.MenuItems[0].Checked)	return CSquare.eBackground.Grassland;
			if (this.contextMenuTerrain.MenuItems[1].Checked)	return CSquare.eBackground.Plain;
			if (this.contextMenuTerrain.MenuItems[2].Checked)	return CSquare.eBackground.Desert;
			if (this.contextMenuTerrain.MenuItems[3].Checked)	return CSquare.eBackground.Tundra;
			if (this.contextMenuTerrain.MenuItems[4].Checked)	return CSquare.eBackground.Coast;
			if (this.contextMenuTerrain.MenuItems[5].Checked)	return CSquare.eBackground.Sea;
			if (this.contextMenuTerrain.MenuItems[6].Checked)	return CSquare.eBackground.Ocean;
			// Reached only when no terrain item is checked, for example before SetRules has filled
			// the menu. Sea is the fallback.
			return CSquare.eBackground.Sea ;
		}

		/// <summary>
		/// Get Relief Type (from 'Relief' menu item)
		/// </summary>
		public CSquare.eRelief GetRelief()
		{
			// Index 0, the 'None' item, is not tested, so it and an empty menu both fall through
			// to eRelief.None. Indices follow the Add order in SetRules: 1 Hills, 2 Mountains, 3
			// High Mountains, 4 Volcano.
			if (this.contextMenuRelief.MenuItems[1].Checked)	return CSquare.eRelief.Hill;
			if (this.contextMenuRelief.MenuItems[2].Checked)	return CSquare.eRelief.Mountain;
			if (this.contextMenuRelief.MenuItems[3].Checked)	return CSquare.eRelief.HighMountain;
			if (this.contextMenuRelief.MenuItems[4].Checked)	return CSquare.eRelief.Volcano;
			return CSquare.eRelief.None;
		}

		/// <summary>
		/// Get Vegetation Type (from 'Vegetation' menu item)
		/// </summary>
		public CSquare.eVegetation GetVegetation()
		{
			// Index 0 'None' falls through to eVegetation.None. Indices 1 to 5 follow the SetRules
			// order Forest, Pine forest, Jungle, Marsh, Swamp.
			if (this.contextMenuVegetation.MenuItems[1].Checked)	return CSquare.eVegetation.Forest;
			if (this.contextMenuVegetation.MenuItems[2].Checked)	return CSquare.eVegetation.PineForest;
			if (this.contextMenuVegetation.MenuItems[3].Checked)	return CSquare.eVegetation.Jungle;
			if (this.contextMenuVegetation.MenuItems[4].Checked)	return CSquare.eVegetation.Marsh;
			if (this.contextMenuVegetation.MenuItems[5].Checked)	return CSquare.eVegetation.Swamp;
			return CSquare.eVegetation.None;
		}

		/// <summary>
		/// Get River Type (from 'Rivers' menu item)
		/// </summary>
		public CSquare.eRiver GetRiver()
		{
			// Index 1 is the minor river and 2 the major one. Index 0 'None', or no checked item,
			// gives eRiver.None.
			if (this.contextMenuRivers.MenuItems[1].Checked)	return CSquare.eRiver.MinorRiver;
			if (this.contextMenuRivers.MenuItems[2].Checked)	return CSquare.eRiver.MajorRiver;
			return CSquare.eRiver.None;
		}

		/// <summary>
		/// Get Visibility Type (from 'Visibility' menu item)
		/// </summary>
		public CSquare.eVisibility GetVisibility()
		{
			// Index 0, 'Seen', is not tested, so both it and the case with nothing checked give
			// Seen. SetRules starts this menu on item 2, Unknown.
			if (this.contextMenuVisibility.MenuItems[1].Checked)	return CSquare.eVisibility.Unseen;
			if (this.contextMenuVisibility.MenuItems[2].Checked)	return CSquare.eVisibility.Unknown;
			return CSquare.eVisibility.Seen;
		}

		/// <summary>
		/// Helper function returning the checked item's Index (0 if none)
		/// </summary>
		private UInt16 GetLevel(ContextMenu contextMenu)
		{
			// Returns the position of the first checked item. SetRules puts 'None' at index 0 and
			// rule entry k at index k+1, so the result is 0 for None and otherwise one more than
			// the rule array index. For example, the third rule entry (k = 2) sits at index 3 and
			// returns level 3.
			foreach(MenuItem menuItem in contextMenu.MenuItems)
				if (menuItem.Checked)
					return (UInt16)menuItem.Index ;
			// Also 0 when nothing is checked, so 'None' cannot be told apart from an empty or
			// unset menu.
			return 0 ;
		}
		/// <summary>
		/// Get Fortification Level (from 'Fortification' menu item)
		/// </summary>
		public UInt16 GetFortification()
		{
			// Gives 0 for None and n for the nth Fortification rule entry, as traced in GetLevel.
			return GetLevel(this.contextMenuFortification) ;
		}
		/// <summary>
		/// Get Farming Level (from 'Farming' menu item)
		/// </summary>
		public UInt16 GetFarming()
		{
			return GetLevel(this.contextMenuFarming) ;
		}
		/// <summary>
		/// Get brush range (from 'Brush size' comboBox)
		/// </summary>
		public int GetBrushRange()
		{
			// A disabled combo box forces the smallest range.
			if (!this.comboBoxBrushSize.Enabled)
				return 0 ;
			// Indices 0 to 3 match the items '1 x 1' to '7 x 7', so range r covers a square 2r+1
			// tiles wide; for example, index 2 gives 5 x 5. With no selection SelectedIndex would
			// be -1, which the Load handler avoids by selecting index 0.
			return this.comboBoxBrushSize.SelectedIndex ;
		}
		/// <summary>
		/// Get 'Airbase' Level (from 'Airbase' menu item)
		/// </summary>
		public UInt16 GetAirbase()
		{
			// A level of 1 means the first entry of BuildingRules.AirbaseArray, whose icon is
			// AirbaseCanvasArray[0].
			return GetLevel(this.contextMenuAirbase) ;
		}
		/// <summary>
		/// Get 'Harbour' Level (from 'Harbour' menu item)
		/// </summary>
		public UInt16 GetHarbour()
		{
			return GetLevel(this.contextMenuHarbour) ;
		}
		/// <summary>
		/// Get 'Outpost' Level (from 'Outpost' menu item)
		/// </summary>
		public UInt16 GetOutpost()
		{
			return GetLevel(this.contextMenuOutpost) ;
		}
		/// <summary>
		/// Get 'Fortress' Level (from 'Fortress' menu item)
		/// </summary>
		public UInt16 GetFortress()
		{
			return GetLevel(this.contextMenuFortress) ;
		}
		/// <summary>
		/// Get 'Plateform' Level (from 'Plateform' menu item)
		/// </summary>
		public UInt16 GetPlateform()
		{
			return GetLevel(this.contextMenuPlateform) ;
		}
		/// <summary>
		/// Get 'Mine' Level (from 'Mine' menu item)
		/// </summary>
		public UInt16 GetMine()
		{
			return GetLevel(this.contextMenuMine) ;
		}
		/// <summary>
		/// Get 'Colony' Level (from 'Colony' menu item)
		/// </summary>
		public UInt16 GetColony()
		{
			return GetLevel(this.contextMenuColony) ;
		}

		/// <summary>
		/// Get 'Road' Level (from 'Road' menu item)
		/// </summary>
		public UInt16 GetRoad()
		{
			// Road levels use the same layout as the building menus: None first, then one item per
			// rule entry.
			return GetLevel(this.contextMenuRoads) ;
		}
		#endregion

		#region Private
		private void menuItemClose_Click(object sender, System.EventArgs e)
		{
			// Hides the window rather than closing it, so the tool box keeps its state and can be
			// shown again.
			this.Hide();
		}

		private void MapEditorToolBox_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Cancelling the close stops the form from being disposed. Later Show calls then reuse
			// this instance with its menus and selections intact.
			e.Cancel = true;
			this.Hide();
		}

		#region SetRules()
		private void MapEditorToolBox_Load(object sender, System.EventArgs e)
		{
			// Starts the brush at '1 x 1' before the menus are built.
			this.comboBoxBrushSize.SelectedIndex = 0 ;
			// Menus and icons are built here rather than in the constructor. The rule and canvas
			// arrays therefore only need to be ready when the form loads, and SetRules indexes
			// into them directly.
			SetRules();
		}

		/// <summary>
		///	Build context menu and set icon images
		/// </summary>
		public void SetRules()
		{
			Bitmap bitmap;
			int i;

			// Each rule-driven menu follows the same pattern. It is cleared so a repeat call does
			// not duplicate items, 'None' goes at index 0, then one item is added per rule entry
			// in array order, so menu index i maps to rule and canvas index i - 1.
			this.contextMenuFarming.MenuItems.Clear();
			this.contextMenuFarming.MenuItems.Add("None", new System.EventHandler(menuItemFarming_Click));
			for (i = 0; i < FarmingRules.FarmingLevelArray.Count; i++)
			{
				FarmingLevel farmingLevel = (FarmingLevel)FarmingRules.FarmingLevelArray[i];
				this.contextMenuFarming.MenuItems.Add(farmingLevel.Name, new System.EventHandler(menuItemFarming_Click));
			}
			// With no farming levels the button is disabled and shows only the cross-out icon, so
			// a click can never make it the active button.
			if (FarmingRules.FarmingLevelArray.Count == 0)
			{
				this.checkBoxFarming.Enabled = false;
				SetImage(this.checkBoxFarming, cancelBitmap);
			}
			else
			{
				// The default icon is the first level's Grassland tile. Farming canvases are
				// indexed first by level and then by terrain.
				bitmap = CFarmingCanvasArray.farmingCanvasArray[0,(int)CFarmingCanvasArray.eIndex.Grassland].TilesArray[0,0];
				// Item 1, the first real level, is the default. SelectMenuItem also makes this
				// button active for the moment, but each later section takes that over.
				SelectMenuItem(this.checkBoxFarming, this.contextMenuFarming, this.contextMenuFarming.MenuItems[1], bitmap);
				this.checkBoxFarming.Enabled = true;
			}

			this.contextMenuFortification.MenuItems.Clear();
			this.contextMenuFortification.MenuItems.Add("None", new System.EventHandler(menuItemFortification_Click));
			for (i = 0; i < FortificationRules.FortificationLevelArray.Count; i++)
			{
				FortificationLevel fortificationLevel = (FortificationLevel)FortificationRules.FortificationLevelArray[i];
				this.contextMenuFortification.MenuItems.Add(fortificationLevel.Name, new System.EventHandler(menuItemFortification_Click));
			}
			// Same empty-rules handling as Farming: the button is disabled and shows the cross-out
			// icon.
			if (FortificationRules.FortificationLevelArray.Count == 0)
			{
				this.checkBoxFortification.Enabled = false;
				SetImage(this.checkBoxFortification, cancelBitmap);
			}
			else
			{
				// Fortification canvases are indexed by level alone, and cell [0,0] of the first
				// one is the icon.
				bitmap = CFortificationCanvasArray.fortificationCanvasArray[0].TilesArray[0,0];
				SelectMenuItem(this.checkBoxFortification, this.contextMenuFortification, this.contextMenuFortification.MenuItems[1], bitmap);
				this.checkBoxFortification.Enabled = true;
			}

			this.contextMenuAirbase.MenuItems.Clear();
			this.contextMenuAirbase.MenuItems.Add("None", new System.EventHandler(menuItemAirbase_Click));
			for (i = 0; i < BuildingRules.AirbaseArray.Count; i++)
			{
				CBuilding airbaseLevel = (CBuilding)BuildingRules.AirbaseArray[i];
				this.contextMenuAirbase.MenuItems.Add(airbaseLevel.Name, new System.EventHandler(menuItemAirbase_Click));
			}
			if (BuildingRules.AirbaseArray.Count == 0)
			{
				this.checkBoxAirbase.Enabled = false;
				SetImage(this.checkBoxAirbase, cancelBitmap);
			}
			else
			{
				// Building canvases expose a single Tile per level, and canvas entry 0 pairs with
				// menu item 1.
				bitmap = CBuildingCanvasArray.AirbaseCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxAirbase, this.contextMenuAirbase, this.contextMenuAirbase.MenuItems[1], bitmap);
				this.checkBoxAirbase.Enabled = true;
			}

			this.contextMenuHarbour.MenuItems.Clear();
			this.contextMenuHarbour.MenuItems.Add("None", new System.EventHandler(menuItemHarbour_Click));
			for (i = 0; i < BuildingRules.HarbourArray.Count; i++)
			{
				CBuilding harbourLevel = (CBuilding)BuildingRules.HarbourArray[i];
				this.contextMenuHarbour.MenuItems.Add(harbourLevel.Name, new System.EventHandler(menuItemHarbour_Click));
			}
			if (BuildingRules.HarbourArray.Count == 0)
			{
				this.checkBoxHarbour.Enabled = false;
				SetImage(this.checkBoxHarbour, cancelBitmap);
			}
			else
			{
				bitmap = CBuildingCanvasArray.HarbourCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxHarbour, this.contextMenuHarbour, this.contextMenuHarbour.MenuItems[1], bitmap);
				this.checkBoxHarbour.Enabled = true;
			}

			this.contextMenuOutpost.MenuItems.Clear();
			this.contextMenuOutpost.MenuItems.Add("None", new System.EventHandler(menuItemOutpost_Click));
			for (i = 0; i < BuildingRules.OutpostArray.Count; i++)
			{
				CBuilding outpostLevel = (CBuilding)BuildingRules.OutpostArray[i];
				this.contextMenuOutpost.MenuItems.Add(outpostLevel.Name, new System.EventHandler(menuItemOutpost_Click));
			}
			if (BuildingRules.OutpostArray.Count == 0)
			{
				this.checkBoxOutpost.Enabled = false;
				SetImage(this.checkBoxOutpost, cancelBitmap);
			}
			else
			{
				bitmap = CBuildingCanvasArray.OutpostCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxOutpost, this.contextMenuOutpost, this.contextMenuOutpost.MenuItems[1], bitmap);
				this.checkBoxOutpost.Enabled = true;
			}

			this.contextMenuFortress.MenuItems.Clear();
			this.contextMenuFortress.MenuItems.Add("None", new System.EventHandler(menuItemFortress_Click));
			for (i = 0; i < BuildingRules.FortressArray.Count; i++)
			{
				CBuilding fortressLevel = (CBuilding)BuildingRules.FortressArray[i];
				this.contextMenuFortress.MenuItems.Add(fortressLevel.Name, new System.EventHandler(menuItemFortress_Click));
			}
			if (BuildingRules.FortressArray.Count == 0)
			{
				this.checkBoxFortress.Enabled = false;
				SetImage(this.checkBoxFortress, cancelBitmap);
			}
			else
			{
				bitmap = CBuildingCanvasArray.FortressCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxFortress, this.contextMenuFortress, this.contextMenuFortress.MenuItems[1], bitmap);
				this.checkBoxFortress.Enabled = true;
			}

			this.contextMenuColony.MenuItems.Clear();
			this.contextMenuColony.MenuItems.Add("None", new System.EventHandler(menuItemColony_Click));
			for (i = 0; i < BuildingRules.ColonyArray.Count; i++)
			{
				CBuilding colonyLevel = (CBuilding)BuildingRules.ColonyArray[i];
				this.contextMenuColony.MenuItems.Add(colonyLevel.Name, new System.EventHandler(menuItemColony_Click));
			}
			if (BuildingRules.ColonyArray.Count == 0)
			{
				this.checkBoxColony.Enabled = false;
				SetImage(this.checkBoxColony, cancelBitmap);
			}
			else
			{
				bitmap = CBuildingCanvasArray.ColonyCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxColony, this.contextMenuColony, this.contextMenuColony.MenuItems[1], bitmap);
				this.checkBoxColony.Enabled = true;
			}

			this.contextMenuMine.MenuItems.Clear();
			this.contextMenuMine.MenuItems.Add("None", new System.EventHandler(menuItemMine_Click));
			for (i = 0; i < BuildingRules.MineArray.Count; i++)
			{
				CBuilding mineLevel = (CBuilding)BuildingRules.MineArray[i];
				this.contextMenuMine.MenuItems.Add(mineLevel.Name, new System.EventHandler(menuItemMine_Click));
			}
			if (BuildingRules.MineArray.Count == 0)
			{
				this.checkBoxMine.Enabled = false;
				SetImage(this.checkBoxMine, cancelBitmap);
			}
			else
			{
				bitmap = CBuildingCanvasArray.MineCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxMine, this.contextMenuMine, this.contextMenuMine.MenuItems[1], bitmap);
				this.checkBoxMine.Enabled = true;
			}

			this.contextMenuPlateform.MenuItems.Clear();
			this.contextMenuPlateform.MenuItems.Add("None", new System.EventHandler(menuItemPlateform_Click));
			for (i = 0; i < BuildingRules.PlateformArray.Count; i++)
			{
				CBuilding plateformLevel = (CBuilding)BuildingRules.PlateformArray[i];
				this.contextMenuPlateform.MenuItems.Add(plateformLevel.Name, new System.EventHandler(menuItemPlateform_Click));
			}
			if (BuildingRules.PlateformArray.Count == 0)
			{
				this.checkBoxPlateform.Enabled = false;
				SetImage(this.checkBoxPlateform, cancelBitmap);
			}
			else
			{
				bitmap = CBuildingCanvasArray.PlateformCanvasArray[0].Tile;
				SelectMenuItem(this.checkBoxPlateform, this.contextMenuPlateform, this.contextMenuPlateform.MenuItems[1], bitmap);
				this.checkBoxPlateform.Enabled = true;
			}

			this.contextMenuRoads.MenuItems.Clear();
			this.contextMenuRoads.MenuItems.Add("None", new System.EventHandler(menuItemRoad_Click));
			for (i = 0; i < RoadRules.RoadLevelArray.Count; i++)
			{
				RoadLevel roadLevel = (RoadLevel)RoadRules.RoadLevelArray[i];
				this.contextMenuRoads.MenuItems.Add(roadLevel.Name, new System.EventHandler(menuItemRoad_Click));
			}
			if (RoadRules.RoadLevelArray.Count == 0)
			{
				this.checkBoxRoad.Enabled = false;
				SetImage(this.checkBoxRoad, cancelBitmap);
			}
			else
			{
				// The road icon is cell [1,1] of the first road canvas, the same cell
				// menuItemRoad_Click uses.
				bitmap = CRoadCanvasArray.roadCanvasArray[0].TilesArray[1,1];
				SelectMenuItem(this.checkBoxRoad, this.contextMenuRoads, this.contextMenuRoads.MenuItems[1], bitmap);
				this.checkBoxRoad.Enabled = true;
			}

			// Relief, Vegetation, River, Visibility and Terrain have fixed items whose Add order
			// is the index order tested by GetRelief, GetVegetation, GetRiver, GetVisibility and
			// GetBackground. These buttons are never disabled here, whatever rules are loaded.
			this.contextMenuRelief.MenuItems.Clear();
			this.contextMenuRelief.MenuItems.Add("None", new System.EventHandler(menuItemRelief_Click));
			this.contextMenuRelief.MenuItems.Add("Hills", new System.EventHandler(menuItemRelief_Click));
			this.contextMenuRelief.MenuItems.Add("Mountains", new System.EventHandler(menuItemRelief_Click));
			this.contextMenuRelief.MenuItems.Add("High Mountains", new System.EventHandler(menuItemRelief_Click));
			this.contextMenuRelief.MenuItems.Add("Volcano", new System.EventHandler(menuItemRelief_Click));
			bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Hills_Grassland].TilesArray[0,0];
			SelectMenuItem(this.checkBoxRelief, this.contextMenuRelief, this.contextMenuRelief.MenuItems[1], bitmap);

			this.contextMenuVegetation.MenuItems.Clear();
			this.contextMenuVegetation.MenuItems.Add("None", new System.EventHandler(menuItemVegetation_Click));
			this.contextMenuVegetation.MenuItems.Add("Forest", new System.EventHandler(menuItemVegetation_Click));
			this.contextMenuVegetation.MenuItems.Add("Pine forest", new System.EventHandler(menuItemVegetation_Click));
			this.contextMenuVegetation.MenuItems.Add("Jungle", new System.EventHandler(menuItemVegetation_Click));
			this.contextMenuVegetation.MenuItems.Add("Marsh", new System.EventHandler(menuItemVegetation_Click));
			this.contextMenuVegetation.MenuItems.Add("Swamp", new System.EventHandler(menuItemVegetation_Click));
			// The vegetation icon is taken from the relief canvas array, as
			// menuItemVegetation_Click also does.
			bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Plain_Forest].TilesArray[2,0];
			SelectMenuItem(this.checkBoxVegetation, this.contextMenuVegetation, this.contextMenuVegetation.MenuItems[1], bitmap);

			this.contextMenuRivers.MenuItems.Clear();
			this.contextMenuRivers.MenuItems.Add("None", new System.EventHandler(menuItemRiver_Click));
			this.contextMenuRivers.MenuItems.Add("Minor river", new System.EventHandler(menuItemRiver_Click));
			this.contextMenuRivers.MenuItems.Add("Major river", new System.EventHandler(menuItemRiver_Click));
			bitmap = CRiverCanvasArray.riverCanvasArray[(int)CRiverCanvasArray.eIndex.MinorRiver].TilesArray[1,2];
			SelectMenuItem(this.checkBoxRiver, this.contextMenuRivers, this.contextMenuRivers.MenuItems[1], bitmap);

			this.contextMenuVisibility.MenuItems.Clear();
			this.contextMenuVisibility.MenuItems.Add("Seen", new System.EventHandler(menuItemVisibility_Click));
			this.contextMenuVisibility.MenuItems.Add("Unseen", new System.EventHandler(menuItemVisibility_Click));
			this.contextMenuVisibility.MenuItems.Add("Unknown", new System.EventHandler(menuItemVisibility_Click));
			bitmap = CVisibilityCanvasArray.visibilityCanvasArray[(int)CVisibilityCanvasArray.eIndex.Total].TilesArray[0,0];
			// Visibility starts on item 2, 'Unknown'; every other menu starts on item 1, except
			// Terrain, which starts on item 0.
			SelectMenuItem(this.checkBoxVisibility, this.contextMenuVisibility, this.contextMenuVisibility.MenuItems[2], bitmap);

			this.contextMenuTerrain.MenuItems.Clear();
			this.contextMenuTerrain.MenuItems.Add("Grassland", new System.EventHandler(menuItemTerrain_Click));
			this.contextMenuTerrain.MenuItems.Add("Plains", new System.EventHandler(menuItemTerrain_Click));
			this.contextMenuTerrain.MenuItems.Add("Desert", new System.EventHandler(menuItemTerrain_Click));
			this.contextMenuTerrain.MenuItems.Add("Tundra", new System.EventHandler(menuItemTerrain_Click));
			this.contextMenuTerrain.MenuItems.Add("Coast", new System.EventHandler(menuItemTerrain_Click));
			this.contextMenuTerrain.MenuItems.Add("Sea", new System.EventHandler(menuItemTerrain_Click));
			this.contextMenuTerrain.MenuItems.Add("Ocean", new System.EventHandler(menuItemTerrain_Click));
			bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.GrasslandGrasslandCoast].TilesArray[4,4];
			// This call runs last. Since every SelectMenuItem activates its button, Terrain is the
			// active button when SetRules returns.
			SelectMenuItem(this.checkBoxTerrain, this.contextMenuTerrain, this.contextMenuTerrain.MenuItems[0], bitmap);
		}

		/// <summary>
		///	Set current context menu item
		/// </summary>
		private void SelectMenuItem(CheckBox checkBox, ContextMenu contextMenu, MenuItem menuItem, Bitmap bitmap)
		{
			// Unchecks every item first, so the menu ends with exactly one checked item. The Get
			// methods rely on this when they take the first checked one.
			foreach(MenuItem tmpMenuItem in contextMenu.MenuItems)
			{
				tmpMenuItem.Checked = false;
			}
			menuItem.Checked = true;
			// Picking a variant also makes its button the active tool, so a right-click choice
			// takes effect without a separate left click.
			CheckButton(checkBox);
			// A null bitmap here comes from a 'None' choice or an unmatched index, and it takes
			// the cross-out path in SetImage.
			SetImage(checkBox, bitmap);
		}

		/// <summary>
		///	Draw icon onto checkboxes (Tile type icons, airbase, harbour, ...)
		/// </summary>
		private void SetImage(CheckBox checkBox, Bitmap bitmap)
		{
			if (bitmap != null)
			{
				// Makes a resized 64 x 32 copy so the shared canvas tile stays unchanged. Resizing
				// or drawing on the tile itself would alter it everywhere it is used.
				checkBox.Image = new Bitmap(bitmap, 64, 32);	// DO NOT RESIZE DIRECTLY THE bitmap OBJECT
			}
			else
			{
				// If there is no image yet, or the button already shows the cross-out, the
				// cross-out becomes the whole image. Testing the exact instance keeps the else
				// branch from drawing the shared icon onto itself.
				if ((checkBox.Image == null) || (checkBox.Image == cancelBitmap))
				{
					checkBox.Image = cancelBitmap;
				}
				else
				{
					// Otherwise the cross-out is drawn over the current icon at x = 12, so 'None'
					// shows the last icon crossed out. Every other image this class assigns is a
					// new resized Bitmap, so only the button's own copy is changed.
					Graphics graphic = Graphics.FromImage(checkBox.Image);
					graphic.DrawImage(cancelBitmap, 12, 0);
					// Disposed straight away because a Graphics object holds a native drawing
					// handle.
					graphic.Dispose();
				}
			}
		}
		#endregion

		#region  Context menu item events
		private void menuItemFarming_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			// Index 0 is 'None' and leaves the bitmap null. Any other index n selects level n - 1;
			// for example, item 2 shows farmingCanvasArray[1, Grassland] at cell [0,0].
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CFarmingCanvasArray.farmingCanvasArray[tmpMenuItem.Index - 1,(int)CFarmingCanvasArray.eIndex.Grassland].TilesArray[0,0];
			}
			SelectMenuItem(this.checkBoxFarming, this.contextMenuFarming, tmpMenuItem, bitmap);
		}

		private void menuItemFortification_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CFortificationCanvasArray.fortificationCanvasArray[tmpMenuItem.Index - 1].TilesArray[0,0];
			}
			SelectMenuItem(this.checkBoxFortification, this.contextMenuFortification, tmpMenuItem, bitmap);
		}

		private void menuItemAirbase_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				// Same None-and-offset scheme as the farming handler; for example, item 3 shows
				// AirbaseCanvasArray[2].Tile.
				bitmap = CBuildingCanvasArray.AirbaseCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxAirbase, this.contextMenuAirbase, tmpMenuItem, bitmap);
		}
		private void menuItemHarbour_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CBuildingCanvasArray.HarbourCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxHarbour, this.contextMenuHarbour, tmpMenuItem, bitmap);
		}
		private void menuItemOutpost_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CBuildingCanvasArray.OutpostCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxOutpost, this.contextMenuOutpost, tmpMenuItem, bitmap);
		}
		private void menuItemFortress_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CBuildingCanvasArray.FortressCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxFortress, this.contextMenuFortress, tmpMenuItem, bitmap);
		}
		private void menuItemColony_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CBuildingCanvasArray.ColonyCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxColony, this.contextMenuColony, tmpMenuItem, bitmap);
		}
		private void menuItemMine_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CBuildingCanvasArray.MineCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxMine, this.contextMenuMine, tmpMenuItem, bitmap);
		}
		private void menuItemPlateform_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				bitmap = CBuildingCanvasArray.PlateformCanvasArray[tmpMenuItem.Index - 1].Tile;
			}
			SelectMenuItem(this.checkBoxPlateform, this.contextMenuPlateform, tmpMenuItem, bitmap);
		}

		private void menuItemRoad_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;
			if (tmpMenuItem.Index > 0)
			{
				// Uses cell [1,1] of the chosen level's canvas, matching the default set in
				// SetRules.
				bitmap = CRoadCanvasArray.roadCanvasArray[tmpMenuItem.Index - 1].TilesArray[1,1];
			}
			SelectMenuItem(this.checkBoxRoad, this.contextMenuRoads, tmpMenuItem, bitmap);
		}

		private void menuItemTerrain_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;

			// Each terrain item maps to a fixed cell in one of the combined background canvases.
			// Plains and Desert share one canvas at different cells, as do Coast, Sea and Ocean;
			// an index above 6 leaves the bitmap null and shows the cross-out.
			if (tmpMenuItem.Index == 0)			bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.GrasslandGrasslandCoast].TilesArray[4,4];
			else if (tmpMenuItem.Index == 1)	bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.DesertPlainCoast].TilesArray[4,4];
			else if (tmpMenuItem.Index == 2)	bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.DesertPlainCoast].TilesArray[0,0];
			else if (tmpMenuItem.Index == 3)	bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.TundraGrasslandCoast].TilesArray[0,0];
			else if (tmpMenuItem.Index == 4)	bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.CoastSeaOcean].TilesArray[0,0];
			else if (tmpMenuItem.Index == 5)	bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.CoastSeaOcean].TilesArray[4,4];
			else if (tmpMenuItem.Index == 6)	bitmap = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.CoastSeaOcean].TilesArray[8,8];

			SelectMenuItem(this.checkBoxTerrain, this.contextMenuTerrain, tmpMenuItem, bitmap);
		}

		private void menuItemRelief_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;

			// The explicit null for index 0 makes SetImage show the previous icon crossed out for
			// 'None'.
			if (tmpMenuItem.Index == 0)			bitmap = null;
			else if (tmpMenuItem.Index == 1)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Hills_Grassland].TilesArray[0,0] ;
			else if (tmpMenuItem.Index == 2)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Mountains_Grassland].TilesArray[0,0] ;
			else if (tmpMenuItem.Index == 3)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.HighMountains_Grassland].TilesArray[0,0] ;
			else if (tmpMenuItem.Index == 4)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Volcano_Grassland].TilesArray[0,0] ;

			SelectMenuItem(this.checkBoxRelief, this.contextMenuRelief, tmpMenuItem, bitmap);
		}

		private void menuItemVegetation_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;

			// Vegetation icons come from relief canvases at cell [2,0], matching the default in
			// SetRules.
			if (tmpMenuItem.Index == 0)			bitmap = null;
			else if (tmpMenuItem.Index == 1)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Plain_Forest].TilesArray[2,0];
			else if (tmpMenuItem.Index == 2)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Tundra_PineForest].TilesArray[2,0];
			else if (tmpMenuItem.Index == 3)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Grassland_Jungle].TilesArray[2,0];
			else if (tmpMenuItem.Index == 4)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Marsh].TilesArray[2,0];
			else if (tmpMenuItem.Index == 5)	bitmap = CReliefCanvasArray.reliefCanvasArray[(int)CReliefCanvasArray.eIndex.Swamp].TilesArray[2,0];

			SelectMenuItem(this.checkBoxVegetation, this.contextMenuVegetation, tmpMenuItem, bitmap);
		}

		private void menuItemRiver_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;

			// Both river kinds use cell [1,2] of their own canvas.
			if (tmpMenuItem.Index == 0)			bitmap = null;
			else if (tmpMenuItem.Index == 1)	bitmap = CRiverCanvasArray.riverCanvasArray[(int)CRiverCanvasArray.eIndex.MinorRiver].TilesArray[1,2];
			else if (tmpMenuItem.Index == 2)	bitmap = CRiverCanvasArray.riverCanvasArray[(int)CRiverCanvasArray.eIndex.MajorRiver].TilesArray[1,2];

			SelectMenuItem(this.checkBoxRiver, this.contextMenuRivers, tmpMenuItem, bitmap);
		}

		private void menuItemVisibility_Click(object sender, System.EventArgs e)
		{
			Bitmap bitmap = null;
			MenuItem tmpMenuItem = (MenuItem)sender;

			// SelectMenuItem runs with a null bitmap before the icon is chosen, so it checks the
			// item, activates the button and takes the null-bitmap image path. The assignments
			// below then replace that image.
			SelectMenuItem(this.checkBoxVisibility, this.contextMenuVisibility, tmpMenuItem, bitmap);
			// Here index 0, 'Seen', ends with no image at all instead of the cross-out the other
			// menus use.
			if (tmpMenuItem.Index == 0)			bitmap = null;
			else if (tmpMenuItem.Index == 1)	bitmap = CVisibilityCanvasArray.visibilityCanvasArray[(int)CVisibilityCanvasArray.eIndex.SeenUnseenUnknown].TilesArray[6,5];
			else if (tmpMenuItem.Index == 2)	bitmap = CVisibilityCanvasArray.visibilityCanvasArray[(int)CVisibilityCanvasArray.eIndex.Total].TilesArray[0,0];

			if (bitmap != null)
			{
				// Same 64 x 32 copy as in SetImage, so the shared visibility tile is not changed.
				this.checkBoxVisibility.Image = new Bitmap(bitmap, 64, 32);
			}
			else this.checkBoxVisibility.Image = null;
		}
		#endregion

		/// <summary>
		///	Toggle setting for between checkBoxes
		/// </summary>
		public void CheckButton(CheckBox Button)
		{
			// Resets each of the fifteen buttons to the idle colours and unchecks it, making the
			// set act as a radio group. A new button must be added to all three blocks, or it can
			// stay checked alongside another one.
			this.checkBoxAirbase.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxFortification.BackColor= System.Drawing.Color.Gainsboro;
			this.checkBoxFarming.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxHarbour.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxOutpost.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxFortress.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxColony.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxMine.BackColor			= System.Drawing.Color.Gainsboro;
			this.checkBoxPlateform.BackColor	= System.Drawing.Color.Gainsboro;
			this.checkBoxRoad.BackColor			= System.Drawing.Color.Gainsboro;
			this.checkBoxTerrain.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxRelief.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxVegetation.BackColor	= System.Drawing.Color.Gainsboro;
			this.checkBoxRiver.BackColor		= System.Drawing.Color.Gainsboro;
			this.checkBoxVisibility.BackColor	= System.Drawing.Color.Gainsboro;

			this.checkBoxAirbase.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxFortification.ForeColor= System.Drawing.Color.Black;
			this.checkBoxFarming.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxHarbour.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxOutpost.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxFortress.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxColony.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxMine.ForeColor			= System.Drawing.Color.Black;
			this.checkBoxPlateform.ForeColor	= System.Drawing.Color.Black;
			this.checkBoxRoad.ForeColor			= System.Drawing.Color.Black;
			this.checkBoxTerrain.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxRelief.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxVegetation.ForeColor	= System.Drawing.Color.Black;
			this.checkBoxRiver.ForeColor		= System.Drawing.Color.Black;
			this.checkBoxVisibility.ForeColor	= System.Drawing.Color.Black;

			this.checkBoxAirbase.Checked		= false;
			this.checkBoxFortification.Checked	= false;
			this.checkBoxFarming.Checked		= false;
			this.checkBoxHarbour.Checked		= false;
			this.checkBoxOutpost.Checked		= false;
			this.checkBoxFortress.Checked		= false;
			this.checkBoxColony.Checked			= false;
			this.checkBoxMine.Checked			= false;
			this.checkBoxPlateform.Checked		= false;
			this.checkBoxRoad.Checked			= false;
			this.checkBoxTerrain.Checked		= false;
			this.checkBoxRelief.Checked			= false;
			this.checkBoxVegetation.Checked		= false;
			this.checkBoxRiver.Checked			= false;
			this.checkBoxVisibility.Checked		= false;

			// The chosen button is checked last and highlighted with blue text on a light
			// background, so after this call exactly one button is checked.
			Button.Checked						= true;
			Button.ForeColor					= System.Drawing.Color.Blue;
			Button.BackColor					= System.Drawing.Color.WhiteSmoke;
		}

		private void checkBox_Click(object sender, System.EventArgs e)
		{
			// Every button's Click event is wired here. A CheckBox flips Checked before raising
			// Click, so clicking the active button would uncheck it; CheckButton checks it again
			// and clears the rest.
			CheckButton((CheckBox)sender);
		}
		#endregion
	}
}
