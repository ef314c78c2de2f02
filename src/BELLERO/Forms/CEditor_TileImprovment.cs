/*
 * Edits the levels of ten tile improvement kinds: roads, fortification, farming, fortress,
 * outpost, airbase, harbour, mine, platform and colony. Each kind has its own tab, whose list box
 * holds the level objects straight from a static rules array. Selecting a level fills the name
 * box, the graphics path boxes and a preview image taken from the matching canvas array. Renaming,
 * picking a new graphics file, adding and deleting all change the rule objects directly. Reset
 * then rebuilds every list from the rules arrays, and the handler reselects its own level.
 * Deletions also record the 1-based deleted position in Rules, set Rules.ItemDeleted and call the
 * matching canvas array's SetRules.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using BELLERO.Tile;

namespace BELLERO.Forms
{
	/// <summary>
	/// Fixed-size dialog with no minimize or maximize box. Level lists stay empty until the Load
	/// event calls Reset.
	/// </summary>
	public class CEditor_TileImprovment : Form
	{
		/// <summary>
		/// Outer tab control holding the ten improvement pages, in the order Roads, Fortification,
		/// Farming, then the seven building kinds.
		/// </summary>
		private TabControl tabControlImprovment;
		private TabPage tabPageFarming;
		private GroupBox groupBoxList;
		private GroupBox groupBoxFarmingGraphics;
		private Label labelGrassland;
		/// <summary>
		/// Read-only path box. A double-click picks a new grassland file and a mouse-down shows the
		/// grassland preview; the plain and desert boxes below work the same way.
		/// </summary>
		private TextBox textBoxFarmlandGrasslandFile;
		private GroupBox groupBoxFilePath;
		private TextBox textBoxFarmlandPlainFile;
		private Label labelPlain;
		private TextBox textBoxFarmlandDesertFile;
		private Label labelDesert;
		private GroupBox groupBoxFarmingPreview;
		/// <summary>
		/// Farming preview is filled only on demand, because one level has three terrain images and
		/// only one fits here.
		/// </summary>
		private PictureBox pictureBoxFarmingPreview;
		private Button buttonNewFarmingLevel;
		private ListBox listBoxFarmingLevels;
		private Button buttonDeleteFarmingLevel;
		/// <summary>
		/// Each of tabControl1 to tabControl10 sits under a kind's graphics area and holds a Rules
		/// page with the name box and an empty Texts page.
		/// </summary>
		private TabControl tabControl1;
		private TabPage tabPageFarmRules;
		private TabPage tabPageFarmText;
		private Label labelFarmingLevelName;
		private TextBox textBoxFarmingLevelName;
		private TabPage tabPageRoads;
		private TabControl tabControl2;
		private TabPage tabPage1;
		private TextBox textBoxRoadLevelName;
		private Label label1;
		private TabPage tabPage2;
		private GroupBox groupBox1;
		private GroupBox groupBox2;
		private GroupBox groupBox3;
		private TextBox textBoxRoadFile;
		private Label label2;
		private GroupBox groupBox4;
		private Button buttonNewRoadLevel;
		private Button buttonDeleteRoadLevel;
		private PictureBox pictureBoxRoadPreview;
		private ListBox listBoxRoadLevels;
		private TabPage tabPageFortification;
		private TabPage tabPageFortress;
		private TabPage tabPageOutpost;
		private TabPage tabPageAirbase;
		private TabPage tabPageHarbour;
		private TabPage tabPageMine;
		private TabPage tabPagePlatform;
		private TabPage tabPageColony;
		private TabControl tabControl3;
		private TabPage tabPage3;
		private TextBox textBoxFortificationLevelName;
		private Label label3;
		private TabPage tabPage4;
		private GroupBox groupBox5;
		private GroupBox groupBox6;
		private GroupBox groupBox7;
		private TextBox textBoxFortificationFile;
		private Label label4;
		private GroupBox groupBox8;
		private Button buttonNewFortificationLevel;
		private ListBox listBoxFortificationLevels;
		private Button buttonDeleteFortificationLevel;
		private PictureBox pictureBoxFortificationPreview;
		private TabControl tabControl4;
		private TabPage tabPage5;
		private TextBox textBoxFortressLevelName;
		private Label label5;
		private TabPage tabPage6;
		private GroupBox groupBox9;
		private GroupBox groupBox10;
		private PictureBox pictureBoxFortressPreview;
		private GroupBox groupBox11;
		private TextBox textBoxFortressLevelFile;
		private Label label6;
		private GroupBox groupBox12;
		private Button buttonNewFortressLevel;
		private Button buttonDeleteFortressLevel;
		private ListBox listBoxFortressLevels;
		private TabControl tabControl5;
		private TabPage tabPage7;
		private TextBox textBoxOutpostLevelName;
		private Label label7;
		private TabPage tabPage8;
		private GroupBox groupBox13;
		private GroupBox groupBox14;
		private PictureBox pictureBoxOutpostPreview;
		private GroupBox groupBox15;
		private TextBox textBoxOutpostLevelFile;
		private Label label8;
		private GroupBox groupBox16;
		private Button buttonNewOutpostLevel;
		private ListBox listBoxOutpostLevels;
		private Button buttonDeleteOutpostLevel;
		private TabControl tabControl6;
		private TabPage tabPage9;
		private TextBox textBoxAirbaseLevelName;
		private Label label9;
		private TabPage tabPage10;
		private GroupBox groupBox17;
		private GroupBox groupBox18;
		private PictureBox pictureBoxAirbasePreview;
		private GroupBox groupBox19;
		private TextBox textBoxAirbaseLevelFile;
		private Label label10;
		private GroupBox groupBox20;
		private Button buttonNewAirbaseLevel;
		private ListBox listBoxAirbaseLevels;
		private Button buttonDeleteAirbaseLevel;
		private TabControl tabControl7;
		private TabPage tabPage11;
		private TextBox textBoxHarbourLevelName;
		private Label label11;
		private TabPage tabPage12;
		private GroupBox groupBox21;
		private GroupBox groupBox22;
		private PictureBox pictureBoxHarbourPreview;
		private GroupBox groupBox23;
		private TextBox textBoxHarbourLevelFile;
		private Label label12;
		private GroupBox groupBox24;
		private Button buttonNewHarbourLevel;
		private Button buttonDeleteHarbourLevel;
		private ListBox listBoxHarbourLevels;
		private TabControl tabControl8;
		private TabPage tabPage13;
		private TextBox textBoxMineLevelName;
		private Label label13;
		private TabPage tabPage14;
		private GroupBox groupBox25;
		private GroupBox groupBox26;
		private PictureBox pictureBoxMinePreview;
		private GroupBox groupBox27;
		private TextBox textBoxMineLevelFile;
		private Label label14;
		private GroupBox groupBox28;
		private Button buttonNewMineLevel;
		private ListBox listBoxMineLevels;
		private Button buttonDeleteMineLevel;
		private TabControl tabControl9;
		private TabPage tabPage15;
		private TextBox textBoxPlateformLevelName;
		private Label label15;
		private TabPage tabPage16;
		private GroupBox groupBox29;
		private GroupBox groupBox30;
		private PictureBox pictureBoxPlateformPreview;
		private GroupBox groupBox31;
		private TextBox textBoxPlateformLevelFile;
		private Label label16;
		private GroupBox groupBox32;
		private Button buttonNewPlateformLevel;
		private ListBox listBoxPlateformLevels;
		private Button buttonDeletePlateformLevel;
		private TabControl tabControl10;
		private TabPage tabPage17;
		private TextBox textBoxColonyLevelName;
		private Label label17;
		private TabPage tabPage18;
		private GroupBox groupBox33;
		private GroupBox groupBox34;
		private PictureBox pictureBoxColonyPreview;
		private GroupBox groupBox35;
		private TextBox textBoxColonyLevelFile;
		private Label label18;
		private GroupBox groupBox36;
		private Button buttonNewColonyLevel;
		private ListBox listBoxColonyLevels;
		private Button buttonDeleteColonyLevel;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// InitializeComponent builds the controls and attaches every handler below; the lists are
		/// filled later by the Load handler.
		/// </summary>
		public CEditor_TileImprovment()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only when called from Dispose(), not from the
			// finalizer.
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
		/// Designer layout: every tab repeats the same blocks, a levels list with New and Delete
		/// buttons at the left, a Graphics box with path fields and a 128x64 preview at the right,
		/// and a Rules/Texts tab control below. Each Texts page except farming's starts hidden.
		/// </summary>
		private void InitializeComponent()
		{
			this.tabControlImprovment = new System.Windows.Forms.TabControl();
			this.tabPageRoads = new System.Windows.Forms.TabPage();
			this.tabControl2 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.textBoxRoadLevelName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.pictureBoxRoadPreview = new System.Windows.Forms.PictureBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.textBoxRoadFile = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.groupBox4 = new System.Windows.Forms.GroupBox();
			this.buttonNewRoadLevel = new System.Windows.Forms.Button();
			this.listBoxRoadLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteRoadLevel = new System.Windows.Forms.Button();
			this.tabPageFortification = new System.Windows.Forms.TabPage();
			this.tabControl3 = new System.Windows.Forms.TabControl();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.textBoxFortificationLevelName = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.tabPage4 = new System.Windows.Forms.TabPage();
			this.groupBox5 = new System.Windows.Forms.GroupBox();
			this.groupBox6 = new System.Windows.Forms.GroupBox();
			this.pictureBoxFortificationPreview = new System.Windows.Forms.PictureBox();
			this.groupBox7 = new System.Windows.Forms.GroupBox();
			this.textBoxFortificationFile = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.groupBox8 = new System.Windows.Forms.GroupBox();
			this.buttonNewFortificationLevel = new System.Windows.Forms.Button();
			this.listBoxFortificationLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteFortificationLevel = new System.Windows.Forms.Button();
			this.tabPageFarming = new System.Windows.Forms.TabPage();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPageFarmRules = new System.Windows.Forms.TabPage();
			this.textBoxFarmingLevelName = new System.Windows.Forms.TextBox();
			this.labelFarmingLevelName = new System.Windows.Forms.Label();
			this.tabPageFarmText = new System.Windows.Forms.TabPage();
			this.groupBoxFarmingGraphics = new System.Windows.Forms.GroupBox();
			this.groupBoxFarmingPreview = new System.Windows.Forms.GroupBox();
			this.pictureBoxFarmingPreview = new System.Windows.Forms.PictureBox();
			this.groupBoxFilePath = new System.Windows.Forms.GroupBox();
			this.textBoxFarmlandGrasslandFile = new System.Windows.Forms.TextBox();
			this.labelGrassland = new System.Windows.Forms.Label();
			this.labelPlain = new System.Windows.Forms.Label();
			this.textBoxFarmlandPlainFile = new System.Windows.Forms.TextBox();
			this.textBoxFarmlandDesertFile = new System.Windows.Forms.TextBox();
			this.labelDesert = new System.Windows.Forms.Label();
			this.groupBoxList = new System.Windows.Forms.GroupBox();
			this.buttonNewFarmingLevel = new System.Windows.Forms.Button();
			this.listBoxFarmingLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteFarmingLevel = new System.Windows.Forms.Button();
			this.tabPageFortress = new System.Windows.Forms.TabPage();
			this.tabControl4 = new System.Windows.Forms.TabControl();
			this.tabPage5 = new System.Windows.Forms.TabPage();
			this.textBoxFortressLevelName = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.tabPage6 = new System.Windows.Forms.TabPage();
			this.groupBox9 = new System.Windows.Forms.GroupBox();
			this.groupBox10 = new System.Windows.Forms.GroupBox();
			this.pictureBoxFortressPreview = new System.Windows.Forms.PictureBox();
			this.groupBox11 = new System.Windows.Forms.GroupBox();
			this.textBoxFortressLevelFile = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.groupBox12 = new System.Windows.Forms.GroupBox();
			this.buttonNewFortressLevel = new System.Windows.Forms.Button();
			this.listBoxFortressLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteFortressLevel = new System.Windows.Forms.Button();
			this.tabPageOutpost = new System.Windows.Forms.TabPage();
			this.tabControl5 = new System.Windows.Forms.TabControl();
			this.tabPage7 = new System.Windows.Forms.TabPage();
			this.textBoxOutpostLevelName = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.tabPage8 = new System.Windows.Forms.TabPage();
			this.groupBox13 = new System.Windows.Forms.GroupBox();
			this.groupBox14 = new System.Windows.Forms.GroupBox();
			this.pictureBoxOutpostPreview = new System.Windows.Forms.PictureBox();
			this.groupBox15 = new System.Windows.Forms.GroupBox();
			this.textBoxOutpostLevelFile = new System.Windows.Forms.TextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.groupBox16 = new System.Windows.Forms.GroupBox();
			this.buttonNewOutpostLevel = new System.Windows.Forms.Button();
			this.listBoxOutpostLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteOutpostLevel = new System.Windows.Forms.Button();
			this.tabPageAirbase = new System.Windows.Forms.TabPage();
			this.tabControl6 = new System.Windows.Forms.TabControl();
			this.tabPage9 = new System.Windows.Forms.TabPage();
			this.textBoxAirbaseLevelName = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.tabPage10 = new System.Windows.Forms.TabPage();
			this.groupBox17 = new System.Windows.Forms.GroupBox();
			this.groupBox18 = new System.Windows.Forms.GroupBox();
			this.pictureBoxAirbasePreview = new System.Windows.Forms.PictureBox();
			this.groupBox19 = new System.Windows.Forms.GroupBox();
			this.textBoxAirbaseLevelFile = new System.Windows.Forms.TextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.groupBox20 = new System.Windows.Forms.GroupBox();
			this.buttonNewAirbaseLevel = new System.Windows.Forms.Button();
			this.listBoxAirbaseLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteAirbaseLevel = new System.Windows.Forms.Button();
			this.tabPageHarbour = new System.Windows.Forms.TabPage();
			this.tabControl7 = new System.Windows.Forms.TabControl();
			this.tabPage11 = new System.Windows.Forms.TabPage();
			this.textBoxHarbourLevelName = new System.Windows.Forms.TextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.tabPage12 = new System.Windows.Forms.TabPage();
			this.groupBox21 = new System.Windows.Forms.GroupBox();
			this.groupBox22 = new System.Windows.Forms.GroupBox();
			this.pictureBoxHarbourPreview = new System.Windows.Forms.PictureBox();
			this.groupBox23 = new System.Windows.Forms.GroupBox();
			this.textBoxHarbourLevelFile = new System.Windows.Forms.TextBox();
			this.label12 = new System.Windows.Forms.Label();
			this.groupBox24 = new System.Windows.Forms.GroupBox();
			this.buttonNewHarbourLevel = new System.Windows.Forms.Button();
			this.listBoxHarbourLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteHarbourLevel = new System.Windows.Forms.Button();
			this.tabPageMine = new System.Windows.Forms.TabPage();
			this.tabPagePlatform = new System.Windows.Forms.TabPage();
			this.tabPageColony = new System.Windows.Forms.TabPage();
			this.tabControl8 = new System.Windows.Forms.TabControl();
			this.tabPage13 = new System.Windows.Forms.TabPage();
			this.textBoxMineLevelName = new System.Windows.Forms.TextBox();
			this.label13 = new System.Windows.Forms.Label();
			this.tabPage14 = new System.Windows.Forms.TabPage();
			this.groupBox25 = new System.Windows.Forms.GroupBox();
			this.groupBox26 = new System.Windows.Forms.GroupBox();
			this.pictureBoxMinePreview = new System.Windows.Forms.PictureBox();
			this.groupBox27 = new System.Windows.Forms.GroupBox();
			this.textBoxMineLevelFile = new System.Windows.Forms.TextBox();
			this.label14 = new System.Windows.Forms.Label();
			this.groupBox28 = new System.Windows.Forms.GroupBox();
			this.buttonNewMineLevel = new System.Windows.Forms.Button();
			this.listBoxMineLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteMineLevel = new System.Windows.Forms.Button();
			this.tabControl9 = new System.Windows.Forms.TabControl();
			this.tabPage15 = new System.Windows.Forms.TabPage();
			this.textBoxPlateformLevelName = new System.Windows.Forms.TextBox();
			this.label15 = new System.Windows.Forms.Label();
			this.tabPage16 = new System.Windows.Forms.TabPage();
			this.groupBox29 = new System.Windows.Forms.GroupBox();
			this.groupBox30 = new System.Windows.Forms.GroupBox();
			this.pictureBoxPlateformPreview = new System.Windows.Forms.PictureBox();
			this.groupBox31 = new System.Windows.Forms.GroupBox();
			this.textBoxPlateformLevelFile = new System.Windows.Forms.TextBox();
			this.label16 = new System.Windows.Forms.Label();
			this.groupBox32 = new System.Windows.Forms.GroupBox();
			this.buttonNewPlateformLevel = new System.Windows.Forms.Button();
			this.listBoxPlateformLevels = new System.Windows.Forms.ListBox();
			this.buttonDeletePlateformLevel = new System.Windows.Forms.Button();
			this.tabControl10 = new System.Windows.Forms.TabControl();
			this.tabPage17 = new System.Windows.Forms.TabPage();
			this.textBoxColonyLevelName = new System.Windows.Forms.TextBox();
			this.label17 = new System.Windows.Forms.Label();
			this.tabPage18 = new System.Windows.Forms.TabPage();
			this.groupBox33 = new System.Windows.Forms.GroupBox();
			this.groupBox34 = new System.Windows.Forms.GroupBox();
			this.pictureBoxColonyPreview = new System.Windows.Forms.PictureBox();
			this.groupBox35 = new System.Windows.Forms.GroupBox();
			this.textBoxColonyLevelFile = new System.Windows.Forms.TextBox();
			this.label18 = new System.Windows.Forms.Label();
			this.groupBox36 = new System.Windows.Forms.GroupBox();
			this.buttonNewColonyLevel = new System.Windows.Forms.Button();
			this.listBoxColonyLevels = new System.Windows.Forms.ListBox();
			this.buttonDeleteColonyLevel = new System.Windows.Forms.Button();
			this.tabControlImprovment.SuspendLayout();
			this.tabPageRoads.SuspendLayout();
			this.tabControl2.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.groupBox4.SuspendLayout();
			this.tabPageFortification.SuspendLayout();
			this.tabControl3.SuspendLayout();
			this.tabPage3.SuspendLayout();
			this.groupBox5.SuspendLayout();
			this.groupBox6.SuspendLayout();
			this.groupBox7.SuspendLayout();
			this.groupBox8.SuspendLayout();
			this.tabPageFarming.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPageFarmRules.SuspendLayout();
			this.groupBoxFarmingGraphics.SuspendLayout();
			this.groupBoxFarmingPreview.SuspendLayout();
			this.groupBoxFilePath.SuspendLayout();
			this.groupBoxList.SuspendLayout();
			this.tabPageFortress.SuspendLayout();
			this.tabControl4.SuspendLayout();
			this.tabPage5.SuspendLayout();
			this.groupBox9.SuspendLayout();
			this.groupBox10.SuspendLayout();
			this.groupBox11.SuspendLayout();
			this.groupBox12.SuspendLayout();
			this.tabPageOutpost.SuspendLayout();
			this.tabControl5.SuspendLayout();
			this.tabPage7.SuspendLayout();
			this.groupBox13.SuspendLayout();
			this.groupBox14.SuspendLayout();
			this.groupBox15.SuspendLayout();
			this.groupBox16.SuspendLayout();
			this.tabPageAirbase.SuspendLayout();
			this.tabControl6.SuspendLayout();
			this.tabPage9.SuspendLayout();
			this.groupBox17.SuspendLayout();
			this.groupBox18.SuspendLayout();
			this.groupBox19.SuspendLayout();
			this.groupBox20.SuspendLayout();
			this.tabPageHarbour.SuspendLayout();
			this.tabControl7.SuspendLayout();
			this.tabPage11.SuspendLayout();
			this.groupBox21.SuspendLayout();
			this.groupBox22.SuspendLayout();
			this.groupBox23.SuspendLayout();
			this.groupBox24.SuspendLayout();
			this.tabPageMine.SuspendLayout();
			this.tabPagePlatform.SuspendLayout();
			this.tabPageColony.SuspendLayout();
			this.tabControl8.SuspendLayout();
			this.tabPage13.SuspendLayout();
			this.groupBox25.SuspendLayout();
			this.groupBox26.SuspendLayout();
			this.groupBox27.SuspendLayout();
			this.groupBox28.SuspendLayout();
			this.tabControl9.SuspendLayout();
			this.tabPage15.SuspendLayout();
			this.groupBox29.SuspendLayout();
			this.groupBox30.SuspendLayout();
			this.groupBox31.SuspendLayout();
			this.groupBox32.SuspendLayout();
			this.tabControl10.SuspendLayout();
			this.tabPage17.SuspendLayout();
			this.groupBox33.SuspendLayout();
			this.groupBox34.SuspendLayout();
			this.groupBox35.SuspendLayout();
			this.groupBox36.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControlImprovment
			// 
			this.tabControlImprovment.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                               this.tabPageRoads,
                                                                                               this.tabPageFortification,
                                                                                               this.tabPageFarming,
                                                                                               this.tabPageFortress,
                                                                                               this.tabPageOutpost,
                                                                                               this.tabPageAirbase,
                                                                                               this.tabPageHarbour,
                                                                                               this.tabPageMine,
                                                                                               this.tabPagePlatform,
                                                                                               this.tabPageColony});
			this.tabControlImprovment.Location = new System.Drawing.Point(8, 8);
			this.tabControlImprovment.Name = "tabControlImprovment";
			this.tabControlImprovment.SelectedIndex = 0;
			this.tabControlImprovment.Size = new System.Drawing.Size(832, 536);
			this.tabControlImprovment.TabIndex = 0;
			// 
			// tabPageRoads
			// 
			this.tabPageRoads.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                       this.tabControl2,
                                                                                       this.groupBox1,
                                                                                       this.groupBox4});
			this.tabPageRoads.Location = new System.Drawing.Point(4, 22);
			this.tabPageRoads.Name = "tabPageRoads";
			this.tabPageRoads.Size = new System.Drawing.Size(824, 510);
			this.tabPageRoads.TabIndex = 1;
			this.tabPageRoads.Text = "Roads";
			// 
			// tabControl2
			// 
			this.tabControl2.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage1,
                                                                                      this.tabPage2});
			this.tabControl2.Location = new System.Drawing.Point(8, 184);
			this.tabControl2.Name = "tabControl2";
			this.tabControl2.SelectedIndex = 0;
			this.tabControl2.Size = new System.Drawing.Size(808, 312);
			this.tabControl2.TabIndex = 9;
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                   this.textBoxRoadLevelName,
                                                                                   this.label1});
			this.tabPage1.Location = new System.Drawing.Point(4, 22);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(800, 286);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Rules";
			// 
			// textBoxRoadLevelName
			// 
			this.textBoxRoadLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxRoadLevelName.Name = "textBoxRoadLevelName";
			this.textBoxRoadLevelName.TabIndex = 7;
			this.textBoxRoadLevelName.Text = "";
			this.textBoxRoadLevelName.TextChanged += new System.EventHandler(this.textBoxRoadLevelName_TextChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 15);
			this.label1.Name = "label1";
			this.label1.TabIndex = 6;
			this.label1.Text = "Name";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage2
			// 
			this.tabPage2.Location = new System.Drawing.Point(4, 22);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(800, 286);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = "Texts";
			this.tabPage2.Visible = false;
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.groupBox2,
                                                                                    this.groupBox3});
			this.groupBox1.Location = new System.Drawing.Point(176, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(640, 168);
			this.groupBox1.TabIndex = 8;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Graphics";
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.pictureBoxRoadPreview});
			this.groupBox2.Location = new System.Drawing.Point(464, 24);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(168, 128);
			this.groupBox2.TabIndex = 3;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Preview";
			// 
			// pictureBoxRoadPreview
			// 
			this.pictureBoxRoadPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxRoadPreview.Name = "pictureBoxRoadPreview";
			this.pictureBoxRoadPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxRoadPreview.TabIndex = 0;
			this.pictureBoxRoadPreview.TabStop = false;
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.textBoxRoadFile,
                                                                                    this.label2});
			this.groupBox3.Location = new System.Drawing.Point(16, 24);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(440, 128);
			this.groupBox3.TabIndex = 2;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "File pathes (double-clic to change)";
			// 
			// textBoxRoadFile
			// 
			this.textBoxRoadFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxRoadFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxRoadFile.Name = "textBoxRoadFile";
			this.textBoxRoadFile.ReadOnly = true;
			this.textBoxRoadFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxRoadFile.TabIndex = 1;
			this.textBoxRoadFile.Text = "";
			this.textBoxRoadFile.DoubleClick += new System.EventHandler(this.textBoxRoadDoubleClick);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 56);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(72, 23);
			this.label2.TabIndex = 0;
			this.label2.Text = "Path";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox4
			// 
			this.groupBox4.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.buttonNewRoadLevel,
                                                                                    this.listBoxRoadLevels,
                                                                                    this.buttonDeleteRoadLevel});
			this.groupBox4.Location = new System.Drawing.Point(8, 8);
			this.groupBox4.Name = "groupBox4";
			this.groupBox4.Size = new System.Drawing.Size(152, 168);
			this.groupBox4.TabIndex = 7;
			this.groupBox4.TabStop = false;
			this.groupBox4.Text = "Road levels";
			// 
			// buttonNewRoadLevel
			// 
			this.buttonNewRoadLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewRoadLevel.Name = "buttonNewRoadLevel";
			this.buttonNewRoadLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewRoadLevel.TabIndex = 1;
			this.buttonNewRoadLevel.Text = "New";
			this.buttonNewRoadLevel.Click += new System.EventHandler(this.buttonNewRoadLevel_Click);
			// 
			// listBoxRoadLevels
			// 
			this.listBoxRoadLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxRoadLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxRoadLevels.Name = "listBoxRoadLevels";
			this.listBoxRoadLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxRoadLevels.TabIndex = 0;
			this.listBoxRoadLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxRoadLevels_SelectedIndexChanged);
			// 
			// buttonDeleteRoadLevel
			// 
			this.buttonDeleteRoadLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteRoadLevel.Name = "buttonDeleteRoadLevel";
			this.buttonDeleteRoadLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteRoadLevel.TabIndex = 2;
			this.buttonDeleteRoadLevel.Text = "Delete";
			this.buttonDeleteRoadLevel.Click += new System.EventHandler(this.buttonDeleteRoadLevel_Click);
			// 
			// tabPageFortification
			// 
			this.tabPageFortification.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                               this.tabControl3,
                                                                                               this.groupBox5,
                                                                                               this.groupBox8});
			this.tabPageFortification.Location = new System.Drawing.Point(4, 22);
			this.tabPageFortification.Name = "tabPageFortification";
			this.tabPageFortification.Size = new System.Drawing.Size(824, 510);
			this.tabPageFortification.TabIndex = 2;
			this.tabPageFortification.Text = "Fortification";
			// 
			// tabControl3
			// 
			this.tabControl3.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage3,
                                                                                      this.tabPage4});
			this.tabControl3.Location = new System.Drawing.Point(8, 184);
			this.tabControl3.Name = "tabControl3";
			this.tabControl3.SelectedIndex = 0;
			this.tabControl3.Size = new System.Drawing.Size(808, 312);
			this.tabControl3.TabIndex = 12;
			// 
			// tabPage3
			// 
			this.tabPage3.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                   this.textBoxFortificationLevelName,
                                                                                   this.label3});
			this.tabPage3.Location = new System.Drawing.Point(4, 22);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Size = new System.Drawing.Size(800, 286);
			this.tabPage3.TabIndex = 0;
			this.tabPage3.Text = "Rules";
			// 
			// textBoxFortificationLevelName
			// 
			this.textBoxFortificationLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxFortificationLevelName.Name = "textBoxFortificationLevelName";
			this.textBoxFortificationLevelName.TabIndex = 7;
			this.textBoxFortificationLevelName.Text = "";
			this.textBoxFortificationLevelName.TextChanged += new System.EventHandler(this.textBoxFortificationLevelName_TextChanged);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 15);
			this.label3.Name = "label3";
			this.label3.TabIndex = 6;
			this.label3.Text = "Name";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage4
			// 
			this.tabPage4.Location = new System.Drawing.Point(4, 22);
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.Size = new System.Drawing.Size(800, 286);
			this.tabPage4.TabIndex = 1;
			this.tabPage4.Text = "Texts";
			this.tabPage4.Visible = false;
			// 
			// groupBox5
			// 
			this.groupBox5.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.groupBox6,
                                                                                    this.groupBox7});
			this.groupBox5.Location = new System.Drawing.Point(176, 8);
			this.groupBox5.Name = "groupBox5";
			this.groupBox5.Size = new System.Drawing.Size(640, 168);
			this.groupBox5.TabIndex = 11;
			this.groupBox5.TabStop = false;
			this.groupBox5.Text = "Graphics";
			// 
			// groupBox6
			// 
			this.groupBox6.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.pictureBoxFortificationPreview});
			this.groupBox6.Location = new System.Drawing.Point(464, 24);
			this.groupBox6.Name = "groupBox6";
			this.groupBox6.Size = new System.Drawing.Size(168, 128);
			this.groupBox6.TabIndex = 3;
			this.groupBox6.TabStop = false;
			this.groupBox6.Text = "Preview";
			// 
			// pictureBoxFortificationPreview
			// 
			this.pictureBoxFortificationPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxFortificationPreview.Name = "pictureBoxFortificationPreview";
			this.pictureBoxFortificationPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxFortificationPreview.TabIndex = 0;
			this.pictureBoxFortificationPreview.TabStop = false;
			// 
			// groupBox7
			// 
			this.groupBox7.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.textBoxFortificationFile,
                                                                                    this.label4});
			this.groupBox7.Location = new System.Drawing.Point(16, 24);
			this.groupBox7.Name = "groupBox7";
			this.groupBox7.Size = new System.Drawing.Size(440, 128);
			this.groupBox7.TabIndex = 2;
			this.groupBox7.TabStop = false;
			this.groupBox7.Text = "File pathes (double-clic to change)";
			// 
			// textBoxFortificationFile
			// 
			this.textBoxFortificationFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxFortificationFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxFortificationFile.Name = "textBoxFortificationFile";
			this.textBoxFortificationFile.ReadOnly = true;
			this.textBoxFortificationFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxFortificationFile.TabIndex = 1;
			this.textBoxFortificationFile.Text = "";
			this.textBoxFortificationFile.DoubleClick += new System.EventHandler(this.textBoxFortificationDoubleClick);
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 56);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(72, 23);
			this.label4.TabIndex = 0;
			this.label4.Text = "Path";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox8
			// 
			this.groupBox8.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.buttonNewFortificationLevel,
                                                                                    this.listBoxFortificationLevels,
                                                                                    this.buttonDeleteFortificationLevel});
			this.groupBox8.Location = new System.Drawing.Point(8, 8);
			this.groupBox8.Name = "groupBox8";
			this.groupBox8.Size = new System.Drawing.Size(152, 168);
			this.groupBox8.TabIndex = 10;
			this.groupBox8.TabStop = false;
			this.groupBox8.Text = "Fortification levels";
			// 
			// buttonNewFortificationLevel
			// 
			this.buttonNewFortificationLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewFortificationLevel.Name = "buttonNewFortificationLevel";
			this.buttonNewFortificationLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewFortificationLevel.TabIndex = 1;
			this.buttonNewFortificationLevel.Text = "New";
			this.buttonNewFortificationLevel.Click += new System.EventHandler(this.buttonNewFortificationLevel_Click);
			// 
			// listBoxFortificationLevels
			// 
			this.listBoxFortificationLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxFortificationLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxFortificationLevels.Name = "listBoxFortificationLevels";
			this.listBoxFortificationLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxFortificationLevels.TabIndex = 0;
			this.listBoxFortificationLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxFortificationLevels_SelectedIndexChanged);
			// 
			// buttonDeleteFortificationLevel
			// 
			this.buttonDeleteFortificationLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteFortificationLevel.Name = "buttonDeleteFortificationLevel";
			this.buttonDeleteFortificationLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteFortificationLevel.TabIndex = 2;
			this.buttonDeleteFortificationLevel.Text = "Delete";
			this.buttonDeleteFortificationLevel.Click += new System.EventHandler(this.buttonDeleteFortificationLevel_Click);
			// 
			// tabPageFarming
			// 
			this.tabPageFarming.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                         this.tabControl1,
                                                                                         this.groupBoxFarmingGraphics,
                                                                                         this.groupBoxList});
			this.tabPageFarming.Location = new System.Drawing.Point(4, 22);
			this.tabPageFarming.Name = "tabPageFarming";
			this.tabPageFarming.Size = new System.Drawing.Size(824, 510);
			this.tabPageFarming.TabIndex = 0;
			this.tabPageFarming.Text = "Farming";
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPageFarmRules,
                                                                                      this.tabPageFarmText});
			this.tabControl1.Location = new System.Drawing.Point(8, 184);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(808, 312);
			this.tabControl1.TabIndex = 6;
			// 
			// tabPageFarmRules
			// 
			this.tabPageFarmRules.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                           this.textBoxFarmingLevelName,
                                                                                           this.labelFarmingLevelName});
			this.tabPageFarmRules.Location = new System.Drawing.Point(4, 22);
			this.tabPageFarmRules.Name = "tabPageFarmRules";
			this.tabPageFarmRules.Size = new System.Drawing.Size(800, 286);
			this.tabPageFarmRules.TabIndex = 0;
			this.tabPageFarmRules.Text = "Rules";
			// 
			// textBoxFarmingLevelName
			// 
			this.textBoxFarmingLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxFarmingLevelName.Name = "textBoxFarmingLevelName";
			this.textBoxFarmingLevelName.TabIndex = 7;
			this.textBoxFarmingLevelName.Text = "";
			this.textBoxFarmingLevelName.TextChanged += new System.EventHandler(this.textBoxFarmingLevelName_TextChanged);
			// 
			// labelFarmingLevelName
			// 
			this.labelFarmingLevelName.Location = new System.Drawing.Point(8, 15);
			this.labelFarmingLevelName.Name = "labelFarmingLevelName";
			this.labelFarmingLevelName.TabIndex = 6;
			this.labelFarmingLevelName.Text = "Name";
			this.labelFarmingLevelName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPageFarmText
			// 
			this.tabPageFarmText.Location = new System.Drawing.Point(4, 22);
			this.tabPageFarmText.Name = "tabPageFarmText";
			this.tabPageFarmText.Size = new System.Drawing.Size(800, 286);
			this.tabPageFarmText.TabIndex = 1;
			this.tabPageFarmText.Text = "Texts";
			// 
			// groupBoxFarmingGraphics
			// 
			this.groupBoxFarmingGraphics.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                                  this.groupBoxFarmingPreview,
                                                                                                  this.groupBoxFilePath});
			this.groupBoxFarmingGraphics.Location = new System.Drawing.Point(176, 8);
			this.groupBoxFarmingGraphics.Name = "groupBoxFarmingGraphics";
			this.groupBoxFarmingGraphics.Size = new System.Drawing.Size(640, 168);
			this.groupBoxFarmingGraphics.TabIndex = 2;
			this.groupBoxFarmingGraphics.TabStop = false;
			this.groupBoxFarmingGraphics.Text = "Graphics";
			// 
			// groupBoxFarmingPreview
			// 
			this.groupBoxFarmingPreview.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                                 this.pictureBoxFarmingPreview});
			this.groupBoxFarmingPreview.Location = new System.Drawing.Point(464, 24);
			this.groupBoxFarmingPreview.Name = "groupBoxFarmingPreview";
			this.groupBoxFarmingPreview.Size = new System.Drawing.Size(168, 128);
			this.groupBoxFarmingPreview.TabIndex = 3;
			this.groupBoxFarmingPreview.TabStop = false;
			this.groupBoxFarmingPreview.Text = "Preview";
			// 
			// pictureBoxFarmingPreview
			// 
			this.pictureBoxFarmingPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxFarmingPreview.Name = "pictureBoxFarmingPreview";
			this.pictureBoxFarmingPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxFarmingPreview.TabIndex = 0;
			this.pictureBoxFarmingPreview.TabStop = false;
			// 
			// groupBoxFilePath
			// 
			this.groupBoxFilePath.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                           this.textBoxFarmlandGrasslandFile,
                                                                                           this.labelGrassland,
                                                                                           this.labelPlain,
                                                                                           this.textBoxFarmlandPlainFile,
                                                                                           this.textBoxFarmlandDesertFile,
                                                                                           this.labelDesert});
			this.groupBoxFilePath.Location = new System.Drawing.Point(16, 24);
			this.groupBoxFilePath.Name = "groupBoxFilePath";
			this.groupBoxFilePath.Size = new System.Drawing.Size(440, 128);
			this.groupBoxFilePath.TabIndex = 2;
			this.groupBoxFilePath.TabStop = false;
			this.groupBoxFilePath.Text = "File pathes (double-clic to change)";
			// 
			// textBoxFarmlandGrasslandFile
			// 
			this.textBoxFarmlandGrasslandFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxFarmlandGrasslandFile.Location = new System.Drawing.Point(88, 24);
			this.textBoxFarmlandGrasslandFile.Name = "textBoxFarmlandGrasslandFile";
			this.textBoxFarmlandGrasslandFile.ReadOnly = true;
			this.textBoxFarmlandGrasslandFile.Size = new System.Drawing.Size(336, 20);
			this.textBoxFarmlandGrasslandFile.TabIndex = 1;
			this.textBoxFarmlandGrasslandFile.Text = "";
			this.textBoxFarmlandGrasslandFile.MouseDown += new System.Windows.Forms.MouseEventHandler(this.textBoxFarmlandGrasslandFile_MouseDown);
			this.textBoxFarmlandGrasslandFile.DoubleClick += new System.EventHandler(this.textBoxFarmingGrasslandDoubleClick);
			// 
			// labelGrassland
			// 
			this.labelGrassland.Location = new System.Drawing.Point(16, 24);
			this.labelGrassland.Name = "labelGrassland";
			this.labelGrassland.Size = new System.Drawing.Size(72, 23);
			this.labelGrassland.TabIndex = 0;
			this.labelGrassland.Text = "Grassland";
			this.labelGrassland.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// labelPlain
			// 
			this.labelPlain.Location = new System.Drawing.Point(16, 56);
			this.labelPlain.Name = "labelPlain";
			this.labelPlain.Size = new System.Drawing.Size(72, 23);
			this.labelPlain.TabIndex = 3;
			this.labelPlain.Text = "Plains";
			this.labelPlain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxFarmlandPlainFile
			// 
			this.textBoxFarmlandPlainFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxFarmlandPlainFile.Location = new System.Drawing.Point(88, 56);
			this.textBoxFarmlandPlainFile.Name = "textBoxFarmlandPlainFile";
			this.textBoxFarmlandPlainFile.ReadOnly = true;
			this.textBoxFarmlandPlainFile.Size = new System.Drawing.Size(336, 20);
			this.textBoxFarmlandPlainFile.TabIndex = 4;
			this.textBoxFarmlandPlainFile.Text = "";
			this.textBoxFarmlandPlainFile.MouseDown += new System.Windows.Forms.MouseEventHandler(this.textBoxFarmlandPlainFile_MouseDown);
			this.textBoxFarmlandPlainFile.DoubleClick += new System.EventHandler(this.textBoxFarmingPlainsDoubleClick);
			// 
			// textBoxFarmlandDesertFile
			// 
			this.textBoxFarmlandDesertFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxFarmlandDesertFile.Location = new System.Drawing.Point(88, 88);
			this.textBoxFarmlandDesertFile.Name = "textBoxFarmlandDesertFile";
			this.textBoxFarmlandDesertFile.ReadOnly = true;
			this.textBoxFarmlandDesertFile.Size = new System.Drawing.Size(336, 20);
			this.textBoxFarmlandDesertFile.TabIndex = 4;
			this.textBoxFarmlandDesertFile.Text = "";
			this.textBoxFarmlandDesertFile.MouseDown += new System.Windows.Forms.MouseEventHandler(this.textBoxFarmlandDesertFile_MouseDown);
			this.textBoxFarmlandDesertFile.DoubleClick += new System.EventHandler(this.textBoxFarmingDesertDoubleClick);
			// 
			// labelDesert
			// 
			this.labelDesert.Location = new System.Drawing.Point(16, 88);
			this.labelDesert.Name = "labelDesert";
			this.labelDesert.Size = new System.Drawing.Size(72, 23);
			this.labelDesert.TabIndex = 3;
			this.labelDesert.Text = "Desert";
			this.labelDesert.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBoxList
			// 
			this.groupBoxList.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                       this.buttonNewFarmingLevel,
                                                                                       this.listBoxFarmingLevels,
                                                                                       this.buttonDeleteFarmingLevel});
			this.groupBoxList.Location = new System.Drawing.Point(8, 8);
			this.groupBoxList.Name = "groupBoxList";
			this.groupBoxList.Size = new System.Drawing.Size(152, 168);
			this.groupBoxList.TabIndex = 1;
			this.groupBoxList.TabStop = false;
			this.groupBoxList.Text = "Farming levels";
			// 
			// buttonNewFarmingLevel
			// 
			this.buttonNewFarmingLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewFarmingLevel.Name = "buttonNewFarmingLevel";
			this.buttonNewFarmingLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewFarmingLevel.TabIndex = 1;
			this.buttonNewFarmingLevel.Text = "New";
			this.buttonNewFarmingLevel.Click += new System.EventHandler(this.buttonNewFarmingLevel_Click);
			// 
			// listBoxFarmingLevels
			// 
			this.listBoxFarmingLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxFarmingLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxFarmingLevels.Name = "listBoxFarmingLevels";
			this.listBoxFarmingLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxFarmingLevels.TabIndex = 0;
			this.listBoxFarmingLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxFarmingLevels_SelectedIndexChanged);
			// 
			// buttonDeleteFarmingLevel
			// 
			this.buttonDeleteFarmingLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteFarmingLevel.Name = "buttonDeleteFarmingLevel";
			this.buttonDeleteFarmingLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteFarmingLevel.TabIndex = 2;
			this.buttonDeleteFarmingLevel.Text = "Delete";
			this.buttonDeleteFarmingLevel.Click += new System.EventHandler(this.buttonDeleteFarmingLevel_Click);
			// 
			// tabPageFortress
			// 
			this.tabPageFortress.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                          this.tabControl4,
                                                                                          this.groupBox9,
                                                                                          this.groupBox12});
			this.tabPageFortress.Location = new System.Drawing.Point(4, 22);
			this.tabPageFortress.Name = "tabPageFortress";
			this.tabPageFortress.Size = new System.Drawing.Size(824, 510);
			this.tabPageFortress.TabIndex = 3;
			this.tabPageFortress.Text = "Fortress";
			// 
			// tabControl4
			// 
			this.tabControl4.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage5,
                                                                                      this.tabPage6});
			this.tabControl4.Location = new System.Drawing.Point(8, 184);
			this.tabControl4.Name = "tabControl4";
			this.tabControl4.SelectedIndex = 0;
			this.tabControl4.Size = new System.Drawing.Size(808, 312);
			this.tabControl4.TabIndex = 15;
			// 
			// tabPage5
			// 
			this.tabPage5.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                   this.textBoxFortressLevelName,
                                                                                   this.label5});
			this.tabPage5.Location = new System.Drawing.Point(4, 22);
			this.tabPage5.Name = "tabPage5";
			this.tabPage5.Size = new System.Drawing.Size(800, 286);
			this.tabPage5.TabIndex = 0;
			this.tabPage5.Text = "Rules";
			// 
			// textBoxFortressLevelName
			// 
			this.textBoxFortressLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxFortressLevelName.Name = "textBoxFortressLevelName";
			this.textBoxFortressLevelName.TabIndex = 7;
			this.textBoxFortressLevelName.Text = "";
			this.textBoxFortressLevelName.TextChanged += new System.EventHandler(this.textBoxFortressLevelName_TextChanged);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 15);
			this.label5.Name = "label5";
			this.label5.TabIndex = 6;
			this.label5.Text = "Name";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage6
			// 
			this.tabPage6.Location = new System.Drawing.Point(4, 22);
			this.tabPage6.Name = "tabPage6";
			this.tabPage6.Size = new System.Drawing.Size(800, 286);
			this.tabPage6.TabIndex = 1;
			this.tabPage6.Text = "Texts";
			this.tabPage6.Visible = false;
			// 
			// groupBox9
			// 
			this.groupBox9.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.groupBox10,
                                                                                    this.groupBox11});
			this.groupBox9.Location = new System.Drawing.Point(176, 8);
			this.groupBox9.Name = "groupBox9";
			this.groupBox9.Size = new System.Drawing.Size(640, 168);
			this.groupBox9.TabIndex = 14;
			this.groupBox9.TabStop = false;
			this.groupBox9.Text = "Graphics";
			// 
			// groupBox10
			// 
			this.groupBox10.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxFortressPreview});
			this.groupBox10.Location = new System.Drawing.Point(464, 24);
			this.groupBox10.Name = "groupBox10";
			this.groupBox10.Size = new System.Drawing.Size(168, 128);
			this.groupBox10.TabIndex = 3;
			this.groupBox10.TabStop = false;
			this.groupBox10.Text = "Preview";
			// 
			// pictureBoxFortressPreview
			// 
			this.pictureBoxFortressPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxFortressPreview.Name = "pictureBoxFortressPreview";
			this.pictureBoxFortressPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxFortressPreview.TabIndex = 0;
			this.pictureBoxFortressPreview.TabStop = false;
			// 
			// groupBox11
			// 
			this.groupBox11.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxFortressLevelFile,
                                                                                     this.label6});
			this.groupBox11.Location = new System.Drawing.Point(16, 24);
			this.groupBox11.Name = "groupBox11";
			this.groupBox11.Size = new System.Drawing.Size(440, 128);
			this.groupBox11.TabIndex = 2;
			this.groupBox11.TabStop = false;
			this.groupBox11.Text = "File pathes (double-clic to change)";
			// 
			// textBoxFortressLevelFile
			// 
			this.textBoxFortressLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxFortressLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxFortressLevelFile.Name = "textBoxFortressLevelFile";
			this.textBoxFortressLevelFile.ReadOnly = true;
			this.textBoxFortressLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxFortressLevelFile.TabIndex = 1;
			this.textBoxFortressLevelFile.Text = "";
			this.textBoxFortressLevelFile.DoubleClick += new System.EventHandler(this.textBoxFortressDoubleClick);
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 56);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(72, 23);
			this.label6.TabIndex = 0;
			this.label6.Text = "Path";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox12
			// 
			this.groupBox12.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewFortressLevel,
                                                                                     this.listBoxFortressLevels,
                                                                                     this.buttonDeleteFortressLevel});
			this.groupBox12.Location = new System.Drawing.Point(8, 8);
			this.groupBox12.Name = "groupBox12";
			this.groupBox12.Size = new System.Drawing.Size(152, 168);
			this.groupBox12.TabIndex = 13;
			this.groupBox12.TabStop = false;
			this.groupBox12.Text = "Fortress levels";
			// 
			// buttonNewFortressLevel
			// 
			this.buttonNewFortressLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewFortressLevel.Name = "buttonNewFortressLevel";
			this.buttonNewFortressLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewFortressLevel.TabIndex = 1;
			this.buttonNewFortressLevel.Text = "New";
			this.buttonNewFortressLevel.Click += new System.EventHandler(this.buttonNewFortressLevel_Click);
			// 
			// listBoxFortressLevels
			// 
			this.listBoxFortressLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxFortressLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxFortressLevels.Name = "listBoxFortressLevels";
			this.listBoxFortressLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxFortressLevels.TabIndex = 0;
			this.listBoxFortressLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxFortressLevels_SelectedIndexChanged);
			// 
			// buttonDeleteFortressLevel
			// 
			this.buttonDeleteFortressLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteFortressLevel.Name = "buttonDeleteFortressLevel";
			this.buttonDeleteFortressLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteFortressLevel.TabIndex = 2;
			this.buttonDeleteFortressLevel.Text = "Delete";
			this.buttonDeleteFortressLevel.Click += new System.EventHandler(this.buttonDeleteFortressLevel_Click);
			// 
			// tabPageOutpost
			// 
			this.tabPageOutpost.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                         this.tabControl5,
                                                                                         this.groupBox13,
                                                                                         this.groupBox16});
			this.tabPageOutpost.Location = new System.Drawing.Point(4, 22);
			this.tabPageOutpost.Name = "tabPageOutpost";
			this.tabPageOutpost.Size = new System.Drawing.Size(824, 510);
			this.tabPageOutpost.TabIndex = 4;
			this.tabPageOutpost.Text = "Outpost";
			// 
			// tabControl5
			// 
			this.tabControl5.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage7,
                                                                                      this.tabPage8});
			this.tabControl5.Location = new System.Drawing.Point(8, 184);
			this.tabControl5.Name = "tabControl5";
			this.tabControl5.SelectedIndex = 0;
			this.tabControl5.Size = new System.Drawing.Size(808, 312);
			this.tabControl5.TabIndex = 18;
			// 
			// tabPage7
			// 
			this.tabPage7.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                   this.textBoxOutpostLevelName,
                                                                                   this.label7});
			this.tabPage7.Location = new System.Drawing.Point(4, 22);
			this.tabPage7.Name = "tabPage7";
			this.tabPage7.Size = new System.Drawing.Size(800, 286);
			this.tabPage7.TabIndex = 0;
			this.tabPage7.Text = "Rules";
			// 
			// textBoxOutpostLevelName
			// 
			this.textBoxOutpostLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxOutpostLevelName.Name = "textBoxOutpostLevelName";
			this.textBoxOutpostLevelName.TabIndex = 7;
			this.textBoxOutpostLevelName.Text = "";
			this.textBoxOutpostLevelName.TextChanged += new System.EventHandler(this.textBoxOutpostLevelName_TextChanged);
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(8, 15);
			this.label7.Name = "label7";
			this.label7.TabIndex = 6;
			this.label7.Text = "Name";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage8
			// 
			this.tabPage8.Location = new System.Drawing.Point(4, 22);
			this.tabPage8.Name = "tabPage8";
			this.tabPage8.Size = new System.Drawing.Size(800, 286);
			this.tabPage8.TabIndex = 1;
			this.tabPage8.Text = "Texts";
			this.tabPage8.Visible = false;
			// 
			// groupBox13
			// 
			this.groupBox13.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.groupBox14,
                                                                                     this.groupBox15});
			this.groupBox13.Location = new System.Drawing.Point(176, 8);
			this.groupBox13.Name = "groupBox13";
			this.groupBox13.Size = new System.Drawing.Size(640, 168);
			this.groupBox13.TabIndex = 17;
			this.groupBox13.TabStop = false;
			this.groupBox13.Text = "Graphics";
			// 
			// groupBox14
			// 
			this.groupBox14.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxOutpostPreview});
			this.groupBox14.Location = new System.Drawing.Point(464, 24);
			this.groupBox14.Name = "groupBox14";
			this.groupBox14.Size = new System.Drawing.Size(168, 128);
			this.groupBox14.TabIndex = 3;
			this.groupBox14.TabStop = false;
			this.groupBox14.Text = "Preview";
			// 
			// pictureBoxOutpostPreview
			// 
			this.pictureBoxOutpostPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxOutpostPreview.Name = "pictureBoxOutpostPreview";
			this.pictureBoxOutpostPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxOutpostPreview.TabIndex = 0;
			this.pictureBoxOutpostPreview.TabStop = false;
			// 
			// groupBox15
			// 
			this.groupBox15.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxOutpostLevelFile,
                                                                                     this.label8});
			this.groupBox15.Location = new System.Drawing.Point(16, 24);
			this.groupBox15.Name = "groupBox15";
			this.groupBox15.Size = new System.Drawing.Size(440, 128);
			this.groupBox15.TabIndex = 2;
			this.groupBox15.TabStop = false;
			this.groupBox15.Text = "File pathes (double-clic to change)";
			// 
			// textBoxOutpostLevelFile
			// 
			this.textBoxOutpostLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxOutpostLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxOutpostLevelFile.Name = "textBoxOutpostLevelFile";
			this.textBoxOutpostLevelFile.ReadOnly = true;
			this.textBoxOutpostLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxOutpostLevelFile.TabIndex = 1;
			this.textBoxOutpostLevelFile.Text = "";
			this.textBoxOutpostLevelFile.DoubleClick += new System.EventHandler(this.textBoxOutpostDoubleClick);
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(16, 56);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(72, 23);
			this.label8.TabIndex = 0;
			this.label8.Text = "Path";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox16
			// 
			this.groupBox16.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewOutpostLevel,
                                                                                     this.listBoxOutpostLevels,
                                                                                     this.buttonDeleteOutpostLevel});
			this.groupBox16.Location = new System.Drawing.Point(8, 8);
			this.groupBox16.Name = "groupBox16";
			this.groupBox16.Size = new System.Drawing.Size(152, 168);
			this.groupBox16.TabIndex = 16;
			this.groupBox16.TabStop = false;
			this.groupBox16.Text = "Outpost levels";
			// 
			// buttonNewOutpostLevel
			// 
			this.buttonNewOutpostLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewOutpostLevel.Name = "buttonNewOutpostLevel";
			this.buttonNewOutpostLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewOutpostLevel.TabIndex = 1;
			this.buttonNewOutpostLevel.Text = "New";
			this.buttonNewOutpostLevel.Click += new System.EventHandler(this.buttonNewOutpostLevel_Click);
			// 
			// listBoxOutpostLevels
			// 
			this.listBoxOutpostLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxOutpostLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxOutpostLevels.Name = "listBoxOutpostLevels";
			this.listBoxOutpostLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxOutpostLevels.TabIndex = 0;
			this.listBoxOutpostLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxOutpostLevels_SelectedIndexChanged);
			// 
			// buttonDeleteOutpostLevel
			// 
			this.buttonDeleteOutpostLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteOutpostLevel.Name = "buttonDeleteOutpostLevel";
			this.buttonDeleteOutpostLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteOutpostLevel.TabIndex = 2;
			this.buttonDeleteOutpostLevel.Text = "Delete";
			this.buttonDeleteOutpostLevel.Click += new System.EventHandler(this.buttonDeleteOutpostLevel_Click);
			// 
			// tabPageAirbase
			// 
			this.tabPageAirbase.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                         this.tabControl6,
                                                                                         this.groupBox17,
                                                                                         this.groupBox20});
			this.tabPageAirbase.Location = new System.Drawing.Point(4, 22);
			this.tabPageAirbase.Name = "tabPageAirbase";
			this.tabPageAirbase.Size = new System.Drawing.Size(824, 510);
			this.tabPageAirbase.TabIndex = 5;
			this.tabPageAirbase.Text = "Airbase";
			// 
			// tabControl6
			// 
			this.tabControl6.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage9,
                                                                                      this.tabPage10});
			this.tabControl6.Location = new System.Drawing.Point(8, 184);
			this.tabControl6.Name = "tabControl6";
			this.tabControl6.SelectedIndex = 0;
			this.tabControl6.Size = new System.Drawing.Size(808, 312);
			this.tabControl6.TabIndex = 21;
			// 
			// tabPage9
			// 
			this.tabPage9.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                   this.textBoxAirbaseLevelName,
                                                                                   this.label9});
			this.tabPage9.Location = new System.Drawing.Point(4, 22);
			this.tabPage9.Name = "tabPage9";
			this.tabPage9.Size = new System.Drawing.Size(800, 286);
			this.tabPage9.TabIndex = 0;
			this.tabPage9.Text = "Rules";
			// 
			// textBoxAirbaseLevelName
			// 
			this.textBoxAirbaseLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxAirbaseLevelName.Name = "textBoxAirbaseLevelName";
			this.textBoxAirbaseLevelName.TabIndex = 7;
			this.textBoxAirbaseLevelName.Text = "";
			this.textBoxAirbaseLevelName.TextChanged += new System.EventHandler(this.textBoxAirbaseLevelName_TextChanged);
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(8, 15);
			this.label9.Name = "label9";
			this.label9.TabIndex = 6;
			this.label9.Text = "Name";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage10
			// 
			this.tabPage10.Location = new System.Drawing.Point(4, 22);
			this.tabPage10.Name = "tabPage10";
			this.tabPage10.Size = new System.Drawing.Size(800, 286);
			this.tabPage10.TabIndex = 1;
			this.tabPage10.Text = "Texts";
			this.tabPage10.Visible = false;
			// 
			// groupBox17
			// 
			this.groupBox17.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.groupBox18,
                                                                                     this.groupBox19});
			this.groupBox17.Location = new System.Drawing.Point(176, 8);
			this.groupBox17.Name = "groupBox17";
			this.groupBox17.Size = new System.Drawing.Size(640, 168);
			this.groupBox17.TabIndex = 20;
			this.groupBox17.TabStop = false;
			this.groupBox17.Text = "Graphics";
			// 
			// groupBox18
			// 
			this.groupBox18.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxAirbasePreview});
			this.groupBox18.Location = new System.Drawing.Point(464, 24);
			this.groupBox18.Name = "groupBox18";
			this.groupBox18.Size = new System.Drawing.Size(168, 128);
			this.groupBox18.TabIndex = 3;
			this.groupBox18.TabStop = false;
			this.groupBox18.Text = "Preview";
			// 
			// pictureBoxAirbasePreview
			// 
			this.pictureBoxAirbasePreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxAirbasePreview.Name = "pictureBoxAirbasePreview";
			this.pictureBoxAirbasePreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxAirbasePreview.TabIndex = 0;
			this.pictureBoxAirbasePreview.TabStop = false;
			// 
			// groupBox19
			// 
			this.groupBox19.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxAirbaseLevelFile,
                                                                                     this.label10});
			this.groupBox19.Location = new System.Drawing.Point(16, 24);
			this.groupBox19.Name = "groupBox19";
			this.groupBox19.Size = new System.Drawing.Size(440, 128);
			this.groupBox19.TabIndex = 2;
			this.groupBox19.TabStop = false;
			this.groupBox19.Text = "File pathes (double-clic to change)";
			// 
			// textBoxAirbaseLevelFile
			// 
			this.textBoxAirbaseLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxAirbaseLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxAirbaseLevelFile.Name = "textBoxAirbaseLevelFile";
			this.textBoxAirbaseLevelFile.ReadOnly = true;
			this.textBoxAirbaseLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxAirbaseLevelFile.TabIndex = 1;
			this.textBoxAirbaseLevelFile.Text = "";
			this.textBoxAirbaseLevelFile.DoubleClick += new System.EventHandler(this.textBoxAirbaseDoubleClick);
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(16, 56);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(72, 23);
			this.label10.TabIndex = 0;
			this.label10.Text = "Path";
			this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox20
			// 
			this.groupBox20.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewAirbaseLevel,
                                                                                     this.listBoxAirbaseLevels,
                                                                                     this.buttonDeleteAirbaseLevel});
			this.groupBox20.Location = new System.Drawing.Point(8, 8);
			this.groupBox20.Name = "groupBox20";
			this.groupBox20.Size = new System.Drawing.Size(152, 168);
			this.groupBox20.TabIndex = 19;
			this.groupBox20.TabStop = false;
			this.groupBox20.Text = "Airbase levels";
			// 
			// buttonNewAirbaseLevel
			// 
			this.buttonNewAirbaseLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewAirbaseLevel.Name = "buttonNewAirbaseLevel";
			this.buttonNewAirbaseLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewAirbaseLevel.TabIndex = 1;
			this.buttonNewAirbaseLevel.Text = "New";
			this.buttonNewAirbaseLevel.Click += new System.EventHandler(this.buttonNewAirbaseLevel_Click);
			// 
			// listBoxAirbaseLevels
			// 
			this.listBoxAirbaseLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxAirbaseLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxAirbaseLevels.Name = "listBoxAirbaseLevels";
			this.listBoxAirbaseLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxAirbaseLevels.TabIndex = 0;
			this.listBoxAirbaseLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxAirbaseLevels_SelectedIndexChanged);
			// 
			// buttonDeleteAirbaseLevel
			// 
			this.buttonDeleteAirbaseLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteAirbaseLevel.Name = "buttonDeleteAirbaseLevel";
			this.buttonDeleteAirbaseLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteAirbaseLevel.TabIndex = 2;
			this.buttonDeleteAirbaseLevel.Text = "Delete";
			this.buttonDeleteAirbaseLevel.Click += new System.EventHandler(this.buttonDeleteAirbaseLevel_Click);
			// 
			// tabPageHarbour
			// 
			this.tabPageHarbour.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                         this.tabControl7,
                                                                                         this.groupBox21,
                                                                                         this.groupBox24});
			this.tabPageHarbour.Location = new System.Drawing.Point(4, 22);
			this.tabPageHarbour.Name = "tabPageHarbour";
			this.tabPageHarbour.Size = new System.Drawing.Size(824, 510);
			this.tabPageHarbour.TabIndex = 6;
			this.tabPageHarbour.Text = "Harbour";
			// 
			// tabControl7
			// 
			this.tabControl7.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage11,
                                                                                      this.tabPage12});
			this.tabControl7.Location = new System.Drawing.Point(8, 184);
			this.tabControl7.Name = "tabControl7";
			this.tabControl7.SelectedIndex = 0;
			this.tabControl7.Size = new System.Drawing.Size(808, 312);
			this.tabControl7.TabIndex = 24;
			// 
			// tabPage11
			// 
			this.tabPage11.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.textBoxHarbourLevelName,
                                                                                    this.label11});
			this.tabPage11.Location = new System.Drawing.Point(4, 22);
			this.tabPage11.Name = "tabPage11";
			this.tabPage11.Size = new System.Drawing.Size(800, 286);
			this.tabPage11.TabIndex = 0;
			this.tabPage11.Text = "Rules";
			// 
			// textBoxHarbourLevelName
			// 
			this.textBoxHarbourLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxHarbourLevelName.Name = "textBoxHarbourLevelName";
			this.textBoxHarbourLevelName.TabIndex = 7;
			this.textBoxHarbourLevelName.Text = "";
			this.textBoxHarbourLevelName.TextChanged += new System.EventHandler(this.textBoxHarbourLevelName_TextChanged);
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(8, 15);
			this.label11.Name = "label11";
			this.label11.TabIndex = 6;
			this.label11.Text = "Name";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage12
			// 
			this.tabPage12.Location = new System.Drawing.Point(4, 22);
			this.tabPage12.Name = "tabPage12";
			this.tabPage12.Size = new System.Drawing.Size(800, 286);
			this.tabPage12.TabIndex = 1;
			this.tabPage12.Text = "Texts";
			this.tabPage12.Visible = false;
			// 
			// groupBox21
			// 
			this.groupBox21.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.groupBox22,
                                                                                     this.groupBox23});
			this.groupBox21.Location = new System.Drawing.Point(176, 8);
			this.groupBox21.Name = "groupBox21";
			this.groupBox21.Size = new System.Drawing.Size(640, 168);
			this.groupBox21.TabIndex = 23;
			this.groupBox21.TabStop = false;
			this.groupBox21.Text = "Graphics";
			// 
			// groupBox22
			// 
			this.groupBox22.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxHarbourPreview});
			this.groupBox22.Location = new System.Drawing.Point(464, 24);
			this.groupBox22.Name = "groupBox22";
			this.groupBox22.Size = new System.Drawing.Size(168, 128);
			this.groupBox22.TabIndex = 3;
			this.groupBox22.TabStop = false;
			this.groupBox22.Text = "Preview";
			// 
			// pictureBoxHarbourPreview
			// 
			this.pictureBoxHarbourPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxHarbourPreview.Name = "pictureBoxHarbourPreview";
			this.pictureBoxHarbourPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxHarbourPreview.TabIndex = 0;
			this.pictureBoxHarbourPreview.TabStop = false;
			// 
			// groupBox23
			// 
			this.groupBox23.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxHarbourLevelFile,
                                                                                     this.label12});
			this.groupBox23.Location = new System.Drawing.Point(16, 24);
			this.groupBox23.Name = "groupBox23";
			this.groupBox23.Size = new System.Drawing.Size(440, 128);
			this.groupBox23.TabIndex = 2;
			this.groupBox23.TabStop = false;
			this.groupBox23.Text = "File pathes (double-clic to change)";
			// 
			// textBoxHarbourLevelFile
			// 
			this.textBoxHarbourLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxHarbourLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxHarbourLevelFile.Name = "textBoxHarbourLevelFile";
			this.textBoxHarbourLevelFile.ReadOnly = true;
			this.textBoxHarbourLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxHarbourLevelFile.TabIndex = 1;
			this.textBoxHarbourLevelFile.Text = "";
			this.textBoxHarbourLevelFile.DoubleClick += new System.EventHandler(this.textBoxHarbourDoubleClick);
			// 
			// label12
			// 
			this.label12.Location = new System.Drawing.Point(16, 56);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(72, 23);
			this.label12.TabIndex = 0;
			this.label12.Text = "Path";
			this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox24
			// 
			this.groupBox24.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewHarbourLevel,
                                                                                     this.listBoxHarbourLevels,
                                                                                     this.buttonDeleteHarbourLevel});
			this.groupBox24.Location = new System.Drawing.Point(8, 8);
			this.groupBox24.Name = "groupBox24";
			this.groupBox24.Size = new System.Drawing.Size(152, 168);
			this.groupBox24.TabIndex = 22;
			this.groupBox24.TabStop = false;
			this.groupBox24.Text = "Harbour levels";
			// 
			// buttonNewHarbourLevel
			// 
			this.buttonNewHarbourLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewHarbourLevel.Name = "buttonNewHarbourLevel";
			this.buttonNewHarbourLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewHarbourLevel.TabIndex = 1;
			this.buttonNewHarbourLevel.Text = "New";
			this.buttonNewHarbourLevel.Click += new System.EventHandler(this.buttonNewHarbourLevel_Click);
			// 
			// listBoxHarbourLevels
			// 
			this.listBoxHarbourLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxHarbourLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxHarbourLevels.Name = "listBoxHarbourLevels";
			this.listBoxHarbourLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxHarbourLevels.TabIndex = 0;
			this.listBoxHarbourLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxHarbourLevels_SelectedIndexChanged);
			// 
			// buttonDeleteHarbourLevel
			// 
			this.buttonDeleteHarbourLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteHarbourLevel.Name = "buttonDeleteHarbourLevel";
			this.buttonDeleteHarbourLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteHarbourLevel.TabIndex = 2;
			this.buttonDeleteHarbourLevel.Text = "Delete";
			this.buttonDeleteHarbourLevel.Click += new System.EventHandler(this.buttonDeleteHarbourLevel_Click);
			// 
			// tabPageMine
			// 
			this.tabPageMine.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabControl8,
                                                                                      this.groupBox25,
                                                                                      this.groupBox28});
			this.tabPageMine.Location = new System.Drawing.Point(4, 22);
			this.tabPageMine.Name = "tabPageMine";
			this.tabPageMine.Size = new System.Drawing.Size(824, 510);
			this.tabPageMine.TabIndex = 7;
			this.tabPageMine.Text = "Mine";
			// 
			// tabPagePlatform
			// 
			this.tabPagePlatform.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                          this.tabControl9,
                                                                                          this.groupBox29,
                                                                                          this.groupBox32});
			this.tabPagePlatform.Location = new System.Drawing.Point(4, 22);
			this.tabPagePlatform.Name = "tabPagePlatform";
			this.tabPagePlatform.Size = new System.Drawing.Size(824, 510);
			this.tabPagePlatform.TabIndex = 8;
			this.tabPagePlatform.Text = "Platform";
			// 
			// tabPageColony
			// 
			this.tabPageColony.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                        this.tabControl10,
                                                                                        this.groupBox33,
                                                                                        this.groupBox36});
			this.tabPageColony.Location = new System.Drawing.Point(4, 22);
			this.tabPageColony.Name = "tabPageColony";
			this.tabPageColony.Size = new System.Drawing.Size(824, 510);
			this.tabPageColony.TabIndex = 9;
			this.tabPageColony.Text = "Colony";
			// 
			// tabControl8
			// 
			this.tabControl8.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage13,
                                                                                      this.tabPage14});
			this.tabControl8.Location = new System.Drawing.Point(8, 184);
			this.tabControl8.Name = "tabControl8";
			this.tabControl8.SelectedIndex = 0;
			this.tabControl8.Size = new System.Drawing.Size(808, 312);
			this.tabControl8.TabIndex = 27;
			// 
			// tabPage13
			// 
			this.tabPage13.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.textBoxMineLevelName,
                                                                                    this.label13});
			this.tabPage13.Location = new System.Drawing.Point(4, 22);
			this.tabPage13.Name = "tabPage13";
			this.tabPage13.Size = new System.Drawing.Size(800, 286);
			this.tabPage13.TabIndex = 0;
			this.tabPage13.Text = "Rules";
			// 
			// textBoxMineLevelName
			// 
			this.textBoxMineLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxMineLevelName.Name = "textBoxMineLevelName";
			this.textBoxMineLevelName.TabIndex = 7;
			this.textBoxMineLevelName.Text = "";
			this.textBoxMineLevelName.TextChanged += new System.EventHandler(this.textBoxMineLevelName_TextChanged);
			// 
			// label13
			// 
			this.label13.Location = new System.Drawing.Point(8, 15);
			this.label13.Name = "label13";
			this.label13.TabIndex = 6;
			this.label13.Text = "Name";
			this.label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage14
			// 
			this.tabPage14.Location = new System.Drawing.Point(4, 22);
			this.tabPage14.Name = "tabPage14";
			this.tabPage14.Size = new System.Drawing.Size(800, 286);
			this.tabPage14.TabIndex = 1;
			this.tabPage14.Text = "Texts";
			this.tabPage14.Visible = false;
			// 
			// groupBox25
			// 
			this.groupBox25.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.groupBox26,
                                                                                     this.groupBox27});
			this.groupBox25.Location = new System.Drawing.Point(176, 8);
			this.groupBox25.Name = "groupBox25";
			this.groupBox25.Size = new System.Drawing.Size(640, 168);
			this.groupBox25.TabIndex = 26;
			this.groupBox25.TabStop = false;
			this.groupBox25.Text = "Graphics";
			// 
			// groupBox26
			// 
			this.groupBox26.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxMinePreview});
			this.groupBox26.Location = new System.Drawing.Point(464, 24);
			this.groupBox26.Name = "groupBox26";
			this.groupBox26.Size = new System.Drawing.Size(168, 128);
			this.groupBox26.TabIndex = 3;
			this.groupBox26.TabStop = false;
			this.groupBox26.Text = "Preview";
			// 
			// pictureBoxMinePreview
			// 
			this.pictureBoxMinePreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxMinePreview.Name = "pictureBoxMinePreview";
			this.pictureBoxMinePreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxMinePreview.TabIndex = 0;
			this.pictureBoxMinePreview.TabStop = false;
			// 
			// groupBox27
			// 
			this.groupBox27.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxMineLevelFile,
                                                                                     this.label14});
			this.groupBox27.Location = new System.Drawing.Point(16, 24);
			this.groupBox27.Name = "groupBox27";
			this.groupBox27.Size = new System.Drawing.Size(440, 128);
			this.groupBox27.TabIndex = 2;
			this.groupBox27.TabStop = false;
			this.groupBox27.Text = "File pathes (double-clic to change)";
			// 
			// textBoxMineLevelFile
			// 
			this.textBoxMineLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxMineLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxMineLevelFile.Name = "textBoxMineLevelFile";
			this.textBoxMineLevelFile.ReadOnly = true;
			this.textBoxMineLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxMineLevelFile.TabIndex = 1;
			this.textBoxMineLevelFile.Text = "";
			this.textBoxMineLevelFile.DoubleClick += new System.EventHandler(this.textBoxMineDoubleClick);
			// 
			// label14
			// 
			this.label14.Location = new System.Drawing.Point(16, 56);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(72, 23);
			this.label14.TabIndex = 0;
			this.label14.Text = "Path";
			this.label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox28
			// 
			this.groupBox28.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewMineLevel,
                                                                                     this.listBoxMineLevels,
                                                                                     this.buttonDeleteMineLevel});
			this.groupBox28.Location = new System.Drawing.Point(8, 8);
			this.groupBox28.Name = "groupBox28";
			this.groupBox28.Size = new System.Drawing.Size(152, 168);
			this.groupBox28.TabIndex = 25;
			this.groupBox28.TabStop = false;
			this.groupBox28.Text = "Mine levels";
			// 
			// buttonNewMineLevel
			// 
			this.buttonNewMineLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewMineLevel.Name = "buttonNewMineLevel";
			this.buttonNewMineLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewMineLevel.TabIndex = 1;
			this.buttonNewMineLevel.Text = "New";
			this.buttonNewMineLevel.Click += new System.EventHandler(this.buttonNewMineLevel_Click);
			// 
			// listBoxMineLevels
			// 
			this.listBoxMineLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxMineLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxMineLevels.Name = "listBoxMineLevels";
			this.listBoxMineLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxMineLevels.TabIndex = 0;
			this.listBoxMineLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxMineLevels_SelectedIndexChanged);
			// 
			// buttonDeleteMineLevel
			// 
			this.buttonDeleteMineLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteMineLevel.Name = "buttonDeleteMineLevel";
			this.buttonDeleteMineLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteMineLevel.TabIndex = 2;
			this.buttonDeleteMineLevel.Text = "Delete";
			this.buttonDeleteMineLevel.Click += new System.EventHandler(this.buttonDeleteMineLevel_Click);
			// 
			// tabControl9
			// 
			this.tabControl9.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                      this.tabPage15,
                                                                                      this.tabPage16});
			this.tabControl9.Location = new System.Drawing.Point(8, 184);
			this.tabControl9.Name = "tabControl9";
			this.tabControl9.SelectedIndex = 0;
			this.tabControl9.Size = new System.Drawing.Size(808, 312);
			this.tabControl9.TabIndex = 30;
			// 
			// tabPage15
			// 
			this.tabPage15.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.textBoxPlateformLevelName,
                                                                                    this.label15});
			this.tabPage15.Location = new System.Drawing.Point(4, 22);
			this.tabPage15.Name = "tabPage15";
			this.tabPage15.Size = new System.Drawing.Size(800, 286);
			this.tabPage15.TabIndex = 0;
			this.tabPage15.Text = "Rules";
			// 
			// textBoxPlateformLevelName
			// 
			this.textBoxPlateformLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxPlateformLevelName.Name = "textBoxPlateformLevelName";
			this.textBoxPlateformLevelName.TabIndex = 7;
			this.textBoxPlateformLevelName.Text = "";
			this.textBoxPlateformLevelName.TextChanged += new System.EventHandler(this.textBoxPlateformLevelName_TextChanged);
			// 
			// label15
			// 
			this.label15.Location = new System.Drawing.Point(8, 15);
			this.label15.Name = "label15";
			this.label15.TabIndex = 6;
			this.label15.Text = "Name";
			this.label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage16
			// 
			this.tabPage16.Location = new System.Drawing.Point(4, 22);
			this.tabPage16.Name = "tabPage16";
			this.tabPage16.Size = new System.Drawing.Size(800, 286);
			this.tabPage16.TabIndex = 1;
			this.tabPage16.Text = "Texts";
			this.tabPage16.Visible = false;
			// 
			// groupBox29
			// 
			this.groupBox29.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.groupBox30,
                                                                                     this.groupBox31});
			this.groupBox29.Location = new System.Drawing.Point(176, 8);
			this.groupBox29.Name = "groupBox29";
			this.groupBox29.Size = new System.Drawing.Size(640, 168);
			this.groupBox29.TabIndex = 29;
			this.groupBox29.TabStop = false;
			this.groupBox29.Text = "Graphics";
			// 
			// groupBox30
			// 
			this.groupBox30.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxPlateformPreview});
			this.groupBox30.Location = new System.Drawing.Point(464, 24);
			this.groupBox30.Name = "groupBox30";
			this.groupBox30.Size = new System.Drawing.Size(168, 128);
			this.groupBox30.TabIndex = 3;
			this.groupBox30.TabStop = false;
			this.groupBox30.Text = "Preview";
			// 
			// pictureBoxPlateformPreview
			// 
			this.pictureBoxPlateformPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxPlateformPreview.Name = "pictureBoxPlateformPreview";
			this.pictureBoxPlateformPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxPlateformPreview.TabIndex = 0;
			this.pictureBoxPlateformPreview.TabStop = false;
			// 
			// groupBox31
			// 
			this.groupBox31.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxPlateformLevelFile,
                                                                                     this.label16});
			this.groupBox31.Location = new System.Drawing.Point(16, 24);
			this.groupBox31.Name = "groupBox31";
			this.groupBox31.Size = new System.Drawing.Size(440, 128);
			this.groupBox31.TabIndex = 2;
			this.groupBox31.TabStop = false;
			this.groupBox31.Text = "File pathes (double-clic to change)";
			// 
			// textBoxPlateformLevelFile
			// 
			this.textBoxPlateformLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxPlateformLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxPlateformLevelFile.Name = "textBoxPlateformLevelFile";
			this.textBoxPlateformLevelFile.ReadOnly = true;
			this.textBoxPlateformLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxPlateformLevelFile.TabIndex = 1;
			this.textBoxPlateformLevelFile.Text = "";
			this.textBoxPlateformLevelFile.DoubleClick += new System.EventHandler(this.textBoxPlateformDoubleClick);
			// 
			// label16
			// 
			this.label16.Location = new System.Drawing.Point(16, 56);
			this.label16.Name = "label16";
			this.label16.Size = new System.Drawing.Size(72, 23);
			this.label16.TabIndex = 0;
			this.label16.Text = "Path";
			this.label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox32
			// 
			this.groupBox32.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewPlateformLevel,
                                                                                     this.listBoxPlateformLevels,
                                                                                     this.buttonDeletePlateformLevel});
			this.groupBox32.Location = new System.Drawing.Point(8, 8);
			this.groupBox32.Name = "groupBox32";
			this.groupBox32.Size = new System.Drawing.Size(152, 168);
			this.groupBox32.TabIndex = 28;
			this.groupBox32.TabStop = false;
			this.groupBox32.Text = "Platform levels";
			// 
			// buttonNewPlateformLevel
			// 
			this.buttonNewPlateformLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewPlateformLevel.Name = "buttonNewPlateformLevel";
			this.buttonNewPlateformLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewPlateformLevel.TabIndex = 1;
			this.buttonNewPlateformLevel.Text = "New";
			this.buttonNewPlateformLevel.Click += new System.EventHandler(this.buttonNewPlateformLevel_Click);
			// 
			// listBoxPlateformLevels
			// 
			this.listBoxPlateformLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxPlateformLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxPlateformLevels.Name = "listBoxPlateformLevels";
			this.listBoxPlateformLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxPlateformLevels.TabIndex = 0;
			this.listBoxPlateformLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxPlateformLevels_SelectedIndexChanged);
			// 
			// buttonDeletePlateformLevel
			// 
			this.buttonDeletePlateformLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeletePlateformLevel.Name = "buttonDeletePlateformLevel";
			this.buttonDeletePlateformLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeletePlateformLevel.TabIndex = 2;
			this.buttonDeletePlateformLevel.Text = "Delete";
			this.buttonDeletePlateformLevel.Click += new System.EventHandler(this.buttonDeletePlateformLevel_Click);
			// 
			// tabControl10
			// 
			this.tabControl10.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                       this.tabPage17,
                                                                                       this.tabPage18});
			this.tabControl10.Location = new System.Drawing.Point(8, 184);
			this.tabControl10.Name = "tabControl10";
			this.tabControl10.SelectedIndex = 0;
			this.tabControl10.Size = new System.Drawing.Size(808, 312);
			this.tabControl10.TabIndex = 33;
			// 
			// tabPage17
			// 
			this.tabPage17.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.textBoxColonyLevelName,
                                                                                    this.label17});
			this.tabPage17.Location = new System.Drawing.Point(4, 22);
			this.tabPage17.Name = "tabPage17";
			this.tabPage17.Size = new System.Drawing.Size(800, 286);
			this.tabPage17.TabIndex = 0;
			this.tabPage17.Text = "Rules";
			// 
			// textBoxColonyLevelName
			// 
			this.textBoxColonyLevelName.Location = new System.Drawing.Point(48, 16);
			this.textBoxColonyLevelName.Name = "textBoxColonyLevelName";
			this.textBoxColonyLevelName.TabIndex = 7;
			this.textBoxColonyLevelName.Text = "";
			this.textBoxColonyLevelName.TextChanged += new System.EventHandler(this.textBoxColonyLevelName_TextChanged);
			// 
			// label17
			// 
			this.label17.Location = new System.Drawing.Point(8, 15);
			this.label17.Name = "label17";
			this.label17.TabIndex = 6;
			this.label17.Text = "Name";
			this.label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tabPage18
			// 
			this.tabPage18.Location = new System.Drawing.Point(4, 22);
			this.tabPage18.Name = "tabPage18";
			this.tabPage18.Size = new System.Drawing.Size(800, 286);
			this.tabPage18.TabIndex = 1;
			this.tabPage18.Text = "Texts";
			this.tabPage18.Visible = false;
			// 
			// groupBox33
			// 
			this.groupBox33.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.groupBox34,
                                                                                     this.groupBox35});
			this.groupBox33.Location = new System.Drawing.Point(176, 8);
			this.groupBox33.Name = "groupBox33";
			this.groupBox33.Size = new System.Drawing.Size(640, 168);
			this.groupBox33.TabIndex = 32;
			this.groupBox33.TabStop = false;
			this.groupBox33.Text = "Graphics";
			// 
			// groupBox34
			// 
			this.groupBox34.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.pictureBoxColonyPreview});
			this.groupBox34.Location = new System.Drawing.Point(464, 24);
			this.groupBox34.Name = "groupBox34";
			this.groupBox34.Size = new System.Drawing.Size(168, 128);
			this.groupBox34.TabIndex = 3;
			this.groupBox34.TabStop = false;
			this.groupBox34.Text = "Preview";
			// 
			// pictureBoxColonyPreview
			// 
			this.pictureBoxColonyPreview.Location = new System.Drawing.Point(24, 40);
			this.pictureBoxColonyPreview.Name = "pictureBoxColonyPreview";
			this.pictureBoxColonyPreview.Size = new System.Drawing.Size(128, 64);
			this.pictureBoxColonyPreview.TabIndex = 0;
			this.pictureBoxColonyPreview.TabStop = false;
			// 
			// groupBox35
			// 
			this.groupBox35.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.textBoxColonyLevelFile,
                                                                                     this.label18});
			this.groupBox35.Location = new System.Drawing.Point(16, 24);
			this.groupBox35.Name = "groupBox35";
			this.groupBox35.Size = new System.Drawing.Size(440, 128);
			this.groupBox35.TabIndex = 2;
			this.groupBox35.TabStop = false;
			this.groupBox35.Text = "File pathes (double-clic to change)";
			// 
			// textBoxColonyLevelFile
			// 
			this.textBoxColonyLevelFile.BackColor = System.Drawing.Color.Ivory;
			this.textBoxColonyLevelFile.Location = new System.Drawing.Point(56, 56);
			this.textBoxColonyLevelFile.Name = "textBoxColonyLevelFile";
			this.textBoxColonyLevelFile.ReadOnly = true;
			this.textBoxColonyLevelFile.Size = new System.Drawing.Size(368, 20);
			this.textBoxColonyLevelFile.TabIndex = 1;
			this.textBoxColonyLevelFile.Text = "";
			this.textBoxColonyLevelFile.DoubleClick += new System.EventHandler(this.textBoxColonyDoubleClick);
			// 
			// label18
			// 
			this.label18.Location = new System.Drawing.Point(16, 56);
			this.label18.Name = "label18";
			this.label18.Size = new System.Drawing.Size(72, 23);
			this.label18.TabIndex = 0;
			this.label18.Text = "Path";
			this.label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox36
			// 
			this.groupBox36.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                     this.buttonNewColonyLevel,
                                                                                     this.listBoxColonyLevels,
                                                                                     this.buttonDeleteColonyLevel});
			this.groupBox36.Location = new System.Drawing.Point(8, 8);
			this.groupBox36.Name = "groupBox36";
			this.groupBox36.Size = new System.Drawing.Size(152, 168);
			this.groupBox36.TabIndex = 31;
			this.groupBox36.TabStop = false;
			this.groupBox36.Text = "Colony levels";
			// 
			// buttonNewColonyLevel
			// 
			this.buttonNewColonyLevel.Location = new System.Drawing.Point(16, 128);
			this.buttonNewColonyLevel.Name = "buttonNewColonyLevel";
			this.buttonNewColonyLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonNewColonyLevel.TabIndex = 1;
			this.buttonNewColonyLevel.Text = "New";
			this.buttonNewColonyLevel.Click += new System.EventHandler(this.buttonNewColonyLevel_Click);
			// 
			// listBoxColonyLevels
			// 
			this.listBoxColonyLevels.BackColor = System.Drawing.Color.Ivory;
			this.listBoxColonyLevels.Location = new System.Drawing.Point(16, 24);
			this.listBoxColonyLevels.Name = "listBoxColonyLevels";
			this.listBoxColonyLevels.Size = new System.Drawing.Size(120, 95);
			this.listBoxColonyLevels.TabIndex = 0;
			this.listBoxColonyLevels.SelectedIndexChanged += new System.EventHandler(this.listBoxColonyLevels_SelectedIndexChanged);
			// 
			// buttonDeleteColonyLevel
			// 
			this.buttonDeleteColonyLevel.Location = new System.Drawing.Point(80, 128);
			this.buttonDeleteColonyLevel.Name = "buttonDeleteColonyLevel";
			this.buttonDeleteColonyLevel.Size = new System.Drawing.Size(56, 23);
			this.buttonDeleteColonyLevel.TabIndex = 2;
			this.buttonDeleteColonyLevel.Text = "Delete";
			this.buttonDeleteColonyLevel.Click += new System.EventHandler(this.buttonDeleteColonyLevel_Click);
			// 
			// CEditor_TileImprovment
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(848, 550);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.tabControlImprovment});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CEditor_TileImprovment";
			this.Text = "Tile improvment editor";
			this.Load += new System.EventHandler(this.CEditor_TileImprovment_Load);
			this.tabControlImprovment.ResumeLayout(false);
			this.tabPageRoads.ResumeLayout(false);
			this.tabControl2.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			this.groupBox4.ResumeLayout(false);
			this.tabPageFortification.ResumeLayout(false);
			this.tabControl3.ResumeLayout(false);
			this.tabPage3.ResumeLayout(false);
			this.groupBox5.ResumeLayout(false);
			this.groupBox6.ResumeLayout(false);
			this.groupBox7.ResumeLayout(false);
			this.groupBox8.ResumeLayout(false);
			this.tabPageFarming.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPageFarmRules.ResumeLayout(false);
			this.groupBoxFarmingGraphics.ResumeLayout(false);
			this.groupBoxFarmingPreview.ResumeLayout(false);
			this.groupBoxFilePath.ResumeLayout(false);
			this.groupBoxList.ResumeLayout(false);
			this.tabPageFortress.ResumeLayout(false);
			this.tabControl4.ResumeLayout(false);
			this.tabPage5.ResumeLayout(false);
			this.groupBox9.ResumeLayout(false);
			this.groupBox10.ResumeLayout(false);
			this.groupBox11.ResumeLayout(false);
			this.groupBox12.ResumeLayout(false);
			this.tabPageOutpost.ResumeLayout(false);
			this.tabControl5.ResumeLayout(false);
			this.tabPage7.ResumeLayout(false);
			this.groupBox13.ResumeLayout(false);
			this.groupBox14.ResumeLayout(false);
			this.groupBox15.ResumeLayout(false);
			this.groupBox16.ResumeLayout(false);
			this.tabPageAirbase.ResumeLayout(false);
			this.tabControl6.ResumeLayout(false);
			this.tabPage9.ResumeLayout(false);
			this.groupBox17.ResumeLayout(false);
			this.groupBox18.ResumeLayout(false);
			this.groupBox19.ResumeLayout(false);
			this.groupBox20.ResumeLayout(false);
			this.tabPageHarbour.ResumeLayout(false);
			this.tabControl7.ResumeLayout(false);
			this.tabPage11.ResumeLayout(false);
			this.groupBox21.ResumeLayout(false);
			this.groupBox22.ResumeLayout(false);
			this.groupBox23.ResumeLayout(false);
			this.groupBox24.ResumeLayout(false);
			this.tabPageMine.ResumeLayout(false);
			this.tabPagePlatform.ResumeLayout(false);
			this.tabPageColony.ResumeLayout(false);
			this.tabControl8.ResumeLayout(false);
			this.tabPage13.ResumeLayout(false);
			this.groupBox25.ResumeLayout(false);
			this.groupBox26.ResumeLayout(false);
			this.groupBox27.ResumeLayout(false);
			this.groupBox28.ResumeLayout(false);
			this.tabControl9.ResumeLayout(false);
			this.tabPage15.ResumeLayout(false);
			this.groupBox29.ResumeLayout(false);
			this.groupBox30.ResumeLayout(false);
			this.groupBox31.ResumeLayout(false);
			this.groupBox32.ResumeLayout(false);
			this.tabControl10.ResumeLayout(false);
			this.tabPage17.ResumeLayout(false);
			this.groupBox33.ResumeLayout(false);
			this.groupBox34.ResumeLayout(false);
			this.groupBox35.ResumeLayout(false);
			this.groupBox36.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#region Farming

		/// <summary>
		/// Farming counterpart of DisplayInfo, needed because a farming level has three graphics
		/// paths (desert, plains, grassland) instead of one.
		/// </summary>
		private void DisplayFarmingInfo()
		{
			// A SelectedIndex of -1 means nothing is selected; this happens after Reset, after a
			// deletion and at load.
			if(listBoxFarmingLevels.SelectedIndex != -1)
			{
				buttonDeleteFarmingLevel.Enabled = true;
				textBoxFarmingLevelName.Enabled = true;

				// SelectedItem is the rule object itself, because Reset adds the FarmingLevel
				// instances as list items.
				FarmingLevel level = (FarmingLevel)listBoxFarmingLevels.SelectedItem;
			
				// SetPath turns a box's text red when its file is missing, so broken paths show
				// without opening anything.
				SetPath(ref textBoxFarmlandDesertFile, level.GraphicsPathDesert);
				SetPath(ref textBoxFarmlandPlainFile, level.GraphicsPathPlains);
				SetPath(ref textBoxFarmlandGrasslandFile, level.GraphicsPathGrassland);

				textBoxFarmingLevelName.Text = level.Name;
			}
			else
			{
				buttonDeleteFarmingLevel.Enabled = false;
				textBoxFarmingLevelName.Enabled = false;

				textBoxFarmlandDesertFile.Text = "";
				textBoxFarmlandPlainFile.Text = "";
				textBoxFarmlandGrasslandFile.Text = "";

				textBoxFarmingLevelName.Text = "";
			}

			// The preview is always cleared here; it is filled again only when a path box is
			// clicked or a file is changed.
			pictureBoxFarmingPreview.Image = null;
		}

		/// <summary>
		/// Shows tile [0,0] of the grassland canvas for the selected level. This relies on list
		/// position i matching canvas row i, which holds only while Reset and
		/// CFarmingCanvasArray.SetRules follow the same rules array order.
		/// </summary>
		private void PreviewFarmingGrassland()
		{
			if (listBoxFarmingLevels.SelectedIndex != -1)
			{
				Bitmap image = CFarmingCanvasArray.farmingCanvasArray[listBoxFarmingLevels.SelectedIndex, (int)CFarmingCanvasArray.eIndex.Grassland].TilesArray[0,0];
				pictureBoxFarmingPreview.Image = image;
			}
			else
				pictureBoxFarmingPreview.Image = null;
		}

		/// <summary>
		/// Same as the grassland preview, but with the desert column of the canvas array.
		/// </summary>
		private void PreviewFarmingDesert()
		{
			if (listBoxFarmingLevels.SelectedIndex != -1)
			{
				Bitmap image = CFarmingCanvasArray.farmingCanvasArray[listBoxFarmingLevels.SelectedIndex, (int)CFarmingCanvasArray.eIndex.Desert].TilesArray[0,0];
				pictureBoxFarmingPreview.Image = image;
			}
			else
				pictureBoxFarmingPreview.Image = null;
		}

		/// <summary>
		/// Same as the grassland preview, but with the plains column of the canvas array.
		/// </summary>
		private void PreviewFarmingPlain()
		{
			if (listBoxFarmingLevels.SelectedIndex != -1)
			{
				Bitmap image = CFarmingCanvasArray.farmingCanvasArray[listBoxFarmingLevels.SelectedIndex, (int)CFarmingCanvasArray.eIndex.Plains].TilesArray[0,0];
				pictureBoxFarmingPreview.Image = image;
			}
			else
				pictureBoxFarmingPreview.Image = null;
		}


		/// <summary>
		/// The index codes are 0 grassland, 1 desert and 2 plains; they must match the branches in
		/// ChangeFarmingFile.
		/// </summary>
		private void textBoxFarmingGrasslandDoubleClick(object sender, System.EventArgs e)
		{
			ChangeFarmingFile(0);
		}

		private void textBoxFarmingDesertDoubleClick(object sender, System.EventArgs e)
		{
			ChangeFarmingFile(1);
		}

		private void textBoxFarmingPlainsDoubleClick(object sender, System.EventArgs e)
		{
			ChangeFarmingFile(2);
		}

		/// <summary>
		/// Index chooses which terrain file is replaced, 0 grassland, 1 desert or 2 plains; any
		/// other value opens the dialog but changes nothing.
		/// </summary>
		private void ChangeFarmingFile(int Index)
		{
			// The index is saved first because Reset clears the list and drops the selection.
			int CurrentIndex = listBoxFarmingLevels.SelectedIndex;

			// Without a selected level there is nothing to assign the file to, so no dialog opens.
			if (CurrentIndex == -1)
				return;

			OpenFileDialog openFileDialog = new OpenFileDialog();
      
			// Only files with the .Gfx_Farming extension are offered.
			openFileDialog.Filter = "Farming graphics(*.Gfx_Farming) | *.Gfx_Farming";
			openFileDialog.FilterIndex = 1 ;
			openFileDialog.RestoreDirectory = true ;
			// The dialog starts in Gfx\Terrain under the process's current directory, not under
			// the executable's folder.
			string dir = Directory.GetCurrentDirectory()+"\\Gfx\\Terrain";
			openFileDialog.InitialDirectory = dir;

			if(openFileDialog.ShowDialog() == DialogResult.OK)
			{
				// The path is stored relative to the current directory, so SetPath's File.Exists
				// check works only while that directory stays the same.
				string FilePath = CPathLibary.GetRelativePath(openFileDialog.FileName,Directory.GetCurrentDirectory());

				FarmingLevel farmingLevel = (FarmingLevel)listBoxFarmingLevels.SelectedItem;

				if (Index == 0)
					farmingLevel.SetGrasslandGfxFile(FilePath);
				else if (Index == 1)
					farmingLevel.SetDesertGfxFile(FilePath);
				else if (Index == 2)
					farmingLevel.SetPlainsGfxFile(FilePath);

				// Rebuilds every list. Restoring the saved index moves the selection from -1 back
				// to the level, which raises SelectedIndexChanged.
				Reset();
				listBoxFarmingLevels.SelectedIndex = CurrentIndex;

				// Refreshes the fields, and so clears the preview, before the chosen terrain's
				// preview is drawn.
				DisplayFarmingInfo();

				if (Index == 0)
					PreviewFarmingGrassland();
				else if (Index == 1)
					PreviewFarmingDesert();
				else if (Index == 2)
					PreviewFarmingPlain();
			}
		}

		/// <summary>
		/// DeleteLevel removes the level and leaves nothing selected. SetRules is then called so
		/// the canvas rows line up with the shorter array before any preview indexes them, and the
		/// display falls back to its empty, disabled state.
		/// </summary>
		private void buttonDeleteFarmingLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref FarmingRules.FarmingLevelArray, ref Rules.DeletedFarmLevel, ref listBoxFarmingLevels);
			CFarmingCanvasArray.SetRules();
			DisplayFarmingInfo();
		}

		/// <summary>
		/// Every selection change, including one set from code after Reset, redraws the fields.
		/// </summary>
		private void listBoxFarmingLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayFarmingInfo();
		}

		/// <summary>
		/// Runs on every keystroke: each character renames the level, marks the rules as changed
		/// and rebuilds all lists.
		/// </summary>
		private void textBoxFarmingLevelName_TextChanged(object sender, System.EventArgs e)
		{
			int CurrentIndex = listBoxFarmingLevels.SelectedIndex;

			if (CurrentIndex != -1)
			{
				// The name is written to the shared rule object, so it takes effect at once with
				// no separate save step here.
				FarmingLevel level = (FarmingLevel)listBoxFarmingLevels.SelectedItem;

				level.Name = textBoxFarmingLevelName.Text;
				Rules.Changed = true;

				// Rebuilding re-adds the same objects so the list redraws the renamed entry; the
				// selection is then restored so editing can go on.
				Reset();
				listBoxFarmingLevels.SelectedIndex = CurrentIndex;
			}
		}

		/// <summary>
		/// A mouse-down, not a click, switches the shared preview to the terrain whose box was
		/// pressed.
		/// </summary>
		private void textBoxFarmlandGrasslandFile_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			PreviewFarmingGrassland();
		}

		private void textBoxFarmlandPlainFile_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			PreviewFarmingPlain();
		}

		private void textBoxFarmlandDesertFile_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			PreviewFarmingDesert();
		}

		/// <summary>
		/// AddLevel is taken to append, so selecting the last item after Reset selects the new
		/// level. For example, with three levels the new one is at index 3.
		/// </summary>
		private void buttonNewFarmingLevel_Click(object sender, System.EventArgs e)
		{
			FarmingRules.AddLevel();
			Reset();
			listBoxFarmingLevels.SelectedIndex = listBoxFarmingLevels.Items.Count-1;
		}
		#endregion

		/// <summary>
		/// Puts one tab in its "no selection" state. The Delete button and name box stay disabled
		/// until a level is chosen.
		/// </summary>
		private void InitTab(ref Button button, ref TextBox textBox, ref ListBox listBox)
		{
			button.Enabled			= false;
			textBox.Enabled			= false;
			listBox.SelectedIndex	= -1;
		}

		/// <summary>
		/// Shared delete for all ten tabs. The level is removed from the rules array by object
		/// identity, and the list still shows the old items, so SelectedIndex is still valid.
		/// Deleting the third entry (index 2) stores 3 as the 1-based deleted level. Delete buttons
		/// are enabled only with a selection, so the index is normally 0 or more.
		/// </summary>
		private void DeleteLevel(ref ArrayList arrayList, ref int DeletedLevel, ref ListBox listBox)
		{
			arrayList.Remove(listBox.SelectedItem);
			DeletedLevel = listBox.SelectedIndex+1;
			// Raises the global flag alongside the per-kind index, so other code can see that a
			// deletion happened.
			Rules.ItemDeleted = true;

			// Reset must run after the index is read, since clearing the list drops the selection;
			// afterwards nothing is selected.
			Reset();
			listBox.SelectedIndex = -1;
		}

		/// <summary>
		/// A relative path is checked against the current directory. A null, empty or missing path
		/// fails File.Exists and shows in red, but its text is still displayed.
		/// </summary>
		private void SetPath(ref TextBox textBox, string Path)
		{
			if (File.Exists(Path))
				textBox.ForeColor = Color.Black;
			else
				textBox.ForeColor = Color.Red;

			textBox.Text = Path;
		}

		/// <summary>
		/// Shared display for the nine single-file tabs. The caller passes in the preview image, or
		/// null when nothing is selected, since each kind reads it from a different canvas array.
		/// </summary>
		private void DisplayInfo(	ref ListBox listBox, 
									ref Button button, 
									ref TextBox textBoxName, 
									ref TextBox textBoxFile, 
									ref PictureBox pictureBox, 
									Bitmap image)
		{
			if(listBox.SelectedIndex != -1)
			{
				button.Enabled		= true;
				textBoxName.Enabled = true;

				// Tile levels and CBuilding items alike are cast to ImprovmentLevel here, so every
				// list item must support that cast.
				ImprovmentLevel level = (ImprovmentLevel)listBox.SelectedItem;

				SetPath(ref textBoxFile, level.GraphicsPath);

				textBoxName.Text = level.Name;
			}
			else
			{
				button.Enabled		= false;
				textBoxName.Enabled = false;

				textBoxName.Text = "";
				textBoxFile.Text = "";
			}

			// Unlike the farming display, the preview is set on every call, so it follows the
			// selection.
			pictureBox.Image = image;
		}

		/// <summary>
		/// Shared graphics picker. It returns true only when a file was chosen and stored, so
		/// callers redraw only then. With FilterName "Gif picture" and FilterExtension ".gif" the
		/// filter becomes "Gif picture(*.gif) | *.gif".
		/// </summary>
		private bool ChangePath(ref ListBox listBox, string FilterName, string FilterExtension)
		{
			// Saved before Reset clears the lists, so the same level can be reselected afterwards.
			int CurrentIndex = listBox.SelectedIndex;

			if (CurrentIndex == -1)
				return false;

			OpenFileDialog openFileDialog = new OpenFileDialog();
      
			openFileDialog.Filter = FilterName + "(*" + FilterExtension + ") | *"+ FilterExtension;
			openFileDialog.FilterIndex = 1 ;
			openFileDialog.RestoreDirectory = true ;
			// Every kind starts browsing in Gfx\Terrain under the current directory, including the
			// building gif files.
			string dir = Directory.GetCurrentDirectory()+"\\Gfx\\Terrain";
			openFileDialog.InitialDirectory = dir;

			if(openFileDialog.ShowDialog() == DialogResult.OK)
			{
				// Stored relative to the current directory, as in the farming picker.
				string FilePath = CPathLibary.GetRelativePath(openFileDialog.FileName,Directory.GetCurrentDirectory());

				ImprovmentLevel level = (ImprovmentLevel)listBox.SelectedItem;

				level.SetGfxFile(FilePath);

				// Rebuild, then reselect; the reselection raises SelectedIndexChanged for this
				// tab.
				Reset();
				listBox.SelectedIndex = CurrentIndex;
				return true;
			}

			return false;
		}

		/// <summary>
		/// Shared rename handler, with the same per-keystroke rebuild as the farming rename.
		/// </summary>
		private void NameChanged(ref ListBox listBox, ref TextBox textBox)
		{
			int CurrentIndex = listBox.SelectedIndex;

			if (CurrentIndex != -1)
			{
				ImprovmentLevel level = (ImprovmentLevel)listBox.SelectedItem;

				level.Name = textBox.Text;
				Rules.Changed = true;

				Reset();
				listBox.SelectedIndex = CurrentIndex;
			}
		}

		/// <summary>
		/// Fills all lists first, then puts every tab in its no-selection state so no delete or
		/// rename can act on nothing.
		/// </summary>
		private void CEditor_TileImprovment_Load(object sender, System.EventArgs e)
		{
			Reset();

			InitTab(ref buttonDeleteFarmingLevel, ref textBoxFarmingLevelName, ref listBoxFarmingLevels);
			InitTab(ref buttonDeleteRoadLevel, ref textBoxRoadLevelName, ref listBoxRoadLevels);
			InitTab(ref buttonDeleteFortificationLevel, ref textBoxFortificationLevelName, ref listBoxFortificationLevels);
			InitTab(ref buttonDeleteFortressLevel, ref textBoxFortressLevelName, ref listBoxFortressLevels);
			InitTab(ref buttonDeleteOutpostLevel, ref textBoxOutpostLevelName, ref listBoxOutpostLevels);
			InitTab(ref buttonDeleteAirbaseLevel, ref textBoxAirbaseLevelName, ref listBoxAirbaseLevels);
			InitTab(ref buttonDeleteHarbourLevel, ref textBoxHarbourLevelName, ref listBoxHarbourLevels);
			InitTab(ref buttonDeleteMineLevel, ref textBoxMineLevelName, ref listBoxMineLevels);
			InitTab(ref buttonDeletePlateformLevel, ref textBoxPlateformLevelName, ref listBoxPlateformLevels);
			InitTab(ref buttonDeleteColonyLevel, ref textBoxColonyLevelName, ref listBoxColonyLevels);
		}

		/// <summary>
		/// Rebuilds all ten lists, not just the one that changed, so a change on one tab also
		/// clears the selections on the others. Items are added in rules array order, so list index
		/// i is array index i, which the preview lookups depend on.
		/// </summary>
		private void Reset()
		{
			listBoxRoadLevels.Items.Clear();

			foreach(RoadLevel level in RoadRules.RoadLevelArray)	
				listBoxRoadLevels.Items.Add(level);

			listBoxFarmingLevels.Items.Clear();

			foreach(FarmingLevel level in FarmingRules.FarmingLevelArray)	
				listBoxFarmingLevels.Items.Add(level);

			listBoxFortificationLevels.Items.Clear();

			foreach(FortificationLevel level in FortificationRules.FortificationLevelArray)	
				listBoxFortificationLevels.Items.Add(level);

			listBoxFortressLevels.Items.Clear();

			// The seven building kinds share BuildingRules and CBuildingCanvasArray, one array per
			// kind.
			foreach(CBuilding level in BuildingRules.FortressArray)	
				listBoxFortressLevels.Items.Add(level);

			listBoxOutpostLevels.Items.Clear();

			foreach(CBuilding level in BuildingRules.OutpostArray)	
				listBoxOutpostLevels.Items.Add(level);

			listBoxAirbaseLevels.Items.Clear();

			foreach(CBuilding level in BuildingRules.AirbaseArray)	
				listBoxAirbaseLevels.Items.Add(level);

			listBoxHarbourLevels.Items.Clear();

			foreach(CBuilding level in BuildingRules.HarbourArray)	
				listBoxHarbourLevels.Items.Add(level);

			listBoxMineLevels.Items.Clear();

			foreach(CBuilding level in BuildingRules.MineArray)	
				listBoxMineLevels.Items.Add(level);


			listBoxPlateformLevels.Items.Clear();

			foreach(CBuilding level in BuildingRules.PlateformArray)	
				listBoxPlateformLevels.Items.Add(level);


			listBoxColonyLevels.Items.Clear();
			foreach(CBuilding level in BuildingRules.ColonyArray)	
				listBoxColonyLevels.Items.Add(level);
		}

		#region Roads

		/// <summary>
		/// Records the deletion in Rules.DeletedRoadLevel and rebuilds the road canvases so their
		/// indices match the list again.
		/// </summary>
		private void buttonDeleteRoadLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref RoadRules.RoadLevelArray, ref Rules.DeletedRoadLevel, ref listBoxRoadLevels);

			CRoadCanvasArray.SetRules();
			DisplayRoadInfo();
		}

		private void listBoxRoadLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayRoadInfo();
		}

		/// <summary>
		/// Road previews use tile [1,1], while fortification and farming use [0,0]. The lookup runs
		/// only when a level is selected, so index -1 never reaches the array.
		/// </summary>
		private void DisplayRoadInfo()
		{
			DisplayInfo(ref listBoxRoadLevels,
						ref buttonDeleteRoadLevel, 
						ref textBoxRoadLevelName, 
						ref textBoxRoadFile, 
						ref pictureBoxRoadPreview, 
						listBoxRoadLevels.SelectedIndex != -1 ? CRoadCanvasArray.roadCanvasArray[listBoxRoadLevels.SelectedIndex].TilesArray[1, 1] : null);
		}

		/// <summary>
		/// Redraws the fields and preview only when ChangePath stored a new file; cancelling leaves
		/// everything as it was.
		/// </summary>
		private void textBoxRoadDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxRoadLevels, "Road graphics", ".Gfx_Road"))
				DisplayRoadInfo();
		}

		private void textBoxRoadLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxRoadLevels, ref textBoxRoadLevelName);
		}

		/// <summary>
		/// Appends a road level and selects it, which raises SelectedIndexChanged and shows its
		/// empty fields.
		/// </summary>
		private void buttonNewRoadLevel_Click(object sender, System.EventArgs e)
		{
			RoadRules.AddLevel();
			Reset();
			listBoxRoadLevels.SelectedIndex = listBoxRoadLevels.Items.Count-1;
		}

		#endregion

		#region Fortification

		/// <summary>
		/// Same delete flow as roads, with the fortification rules, deleted index and canvas array.
		/// </summary>
		private void buttonDeleteFortificationLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref FortificationRules.FortificationLevelArray, ref Rules.DeletedFortificationLevel, ref listBoxFortificationLevels);

			CFortificationCanvasArray.SetRules();
			DisplayFortificationInfo();
		}

		private void listBoxFortificationLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayFortificationInfo();
		}

		/// <summary>
		/// The preview is tile [0,0] of the selected fortification canvas, or null with no
		/// selection.
		/// </summary>
		private void DisplayFortificationInfo()
		{
			DisplayInfo(ref listBoxFortificationLevels,
				ref buttonDeleteFortificationLevel, 
				ref textBoxFortificationLevelName, 
				ref textBoxFortificationFile, 
				ref pictureBoxFortificationPreview, 
				listBoxFortificationLevels.SelectedIndex != -1 ? CFortificationCanvasArray.fortificationCanvasArray[listBoxFortificationLevels.SelectedIndex].TilesArray[0,0] : null);
		}

		/// <summary>
		/// Fortification files use the .Gfx_Fortification extension.
		/// </summary>
		private void textBoxFortificationDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxFortificationLevels, "Fortification graphics", ".Gfx_Fortification"))
				DisplayFortificationInfo();
		}

		private void textBoxFortificationLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxFortificationLevels, ref textBoxFortificationLevelName);
		}

		/// <summary>
		/// The new level is taken to be appended, so the last list item is selected.
		/// </summary>
		private void buttonNewFortificationLevel_Click(object sender, System.EventArgs e)
		{
			FortificationRules.AddLevel();
			Reset();
			listBoxFortificationLevels.SelectedIndex = listBoxFortificationLevels.Items.Count-1;
		}

		#endregion

		#region Fortress

		/// <summary>
		/// SetRules on CBuildingCanvasArray rebuilds the canvases for every building kind, not only
		/// fortresses.
		/// </summary>
		private void buttonDeleteFortressLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.FortressArray, ref Rules.DeletedFortressLevel, ref listBoxFortressLevels);

			CBuildingCanvasArray.SetRules();
			DisplayFortressInfo();
		}

		private void listBoxFortressLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayFortressInfo();
		}

		/// <summary>
		/// Building canvases expose a single Tile rather than a tiles array.
		/// </summary>
		private void DisplayFortressInfo()
		{
			DisplayInfo(ref listBoxFortressLevels,
				ref buttonDeleteFortressLevel, 
				ref textBoxFortressLevelName, 
				ref textBoxFortressLevelFile, 
				ref pictureBoxFortressPreview, 
				listBoxFortressLevels.SelectedIndex != -1 ? CBuildingCanvasArray.FortressCanvasArray[listBoxFortressLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// The building kinds pick plain .gif images instead of a custom graphics format.
		/// </summary>
		private void textBoxFortressDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxFortressLevels, "Gif picture", ".gif"))
				DisplayFortressInfo();
		}

		private void textBoxFortressLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxFortressLevels, ref textBoxFortressLevelName);
		}

		private void buttonNewFortressLevel_Click(object sender, System.EventArgs e)
		{
			// Each building kind has its own Add method on BuildingRules; the new level appears
			// last after Reset.
			BuildingRules.AddFortressLevel();
			Reset();
			listBoxFortressLevels.SelectedIndex = listBoxFortressLevels.Items.Count-1;
		}

		#endregion

		#region Outpost

		/// <summary>
		/// Same delete flow as fortress, recording the outpost index in Rules.DeletedOutpostLevel.
		/// </summary>
		private void buttonDeleteOutpostLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.OutpostArray, ref Rules.DeletedOutpostLevel, ref listBoxOutpostLevels);

			CBuildingCanvasArray.SetRules();
			DisplayOutpostInfo();
		}

		private void listBoxOutpostLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayOutpostInfo();
		}

		/// <summary>
		/// Preview from OutpostCanvasArray, indexed by list position.
		/// </summary>
		private void DisplayOutpostInfo()
		{
			DisplayInfo(ref listBoxOutpostLevels,
				ref buttonDeleteOutpostLevel, 
				ref textBoxOutpostLevelName, 
				ref textBoxOutpostLevelFile, 
				ref pictureBoxOutpostPreview, 
				listBoxOutpostLevels.SelectedIndex != -1 ? CBuildingCanvasArray.OutpostCanvasArray[listBoxOutpostLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// Redraws only when a new gif was stored.
		/// </summary>
		private void textBoxOutpostDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxOutpostLevels, "Gif picture", ".gif"))
				DisplayOutpostInfo();
		}

		private void textBoxOutpostLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxOutpostLevels, ref textBoxOutpostLevelName);
		}

		private void buttonNewOutpostLevel_Click(object sender, System.EventArgs e)
		{
			// Appends an outpost level and selects it.
			BuildingRules.AddOutpostLevel();
			Reset();
			listBoxOutpostLevels.SelectedIndex = listBoxOutpostLevels.Items.Count-1;
		}

		#endregion

		#region Airbase

		/// <summary>
		/// Same delete flow as fortress, recording the airbase index in Rules.DeletedAirbaseLevel.
		/// </summary>
		private void buttonDeleteAirbaseLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.AirbaseArray, ref Rules.DeletedAirbaseLevel, ref listBoxAirbaseLevels);

			CBuildingCanvasArray.SetRules();
			DisplayAirbaseInfo();
		}

		private void listBoxAirbaseLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayAirbaseInfo();
		}

		/// <summary>
		/// Preview from AirbaseCanvasArray, indexed by list position.
		/// </summary>
		private void DisplayAirbaseInfo()
		{
			DisplayInfo(ref listBoxAirbaseLevels,
				ref buttonDeleteAirbaseLevel, 
				ref textBoxAirbaseLevelName, 
				ref textBoxAirbaseLevelFile, 
				ref pictureBoxAirbasePreview, 
				listBoxAirbaseLevels.SelectedIndex != -1 ? CBuildingCanvasArray.AirbaseCanvasArray[listBoxAirbaseLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// Redraws only when a new gif was stored.
		/// </summary>
		private void textBoxAirbaseDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxAirbaseLevels, "Gif picture", ".gif"))
				DisplayAirbaseInfo();
		}

		private void textBoxAirbaseLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxAirbaseLevels, ref textBoxAirbaseLevelName);
		}

		private void buttonNewAirbaseLevel_Click(object sender, System.EventArgs e)
		{
			// Appends an airbase level and selects it.
			BuildingRules.AddAirbaseLevel();
			Reset();
			listBoxAirbaseLevels.SelectedIndex = listBoxAirbaseLevels.Items.Count-1;
		}

		#endregion

		#region Harbour

		/// <summary>
		/// Same delete flow as fortress, recording the harbour index in Rules.DeletedHarbourLevel.
		/// </summary>
		private void buttonDeleteHarbourLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.HarbourArray, ref Rules.DeletedHarbourLevel, ref listBoxHarbourLevels);

			CBuildingCanvasArray.SetRules();
			DisplayHarbourInfo();
		}

		private void listBoxHarbourLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayHarbourInfo();
		}

		/// <summary>
		/// Preview from HarbourCanvasArray, indexed by list position.
		/// </summary>
		private void DisplayHarbourInfo()
		{
			DisplayInfo(ref listBoxHarbourLevels,
				ref buttonDeleteHarbourLevel, 
				ref textBoxHarbourLevelName, 
				ref textBoxHarbourLevelFile, 
				ref pictureBoxHarbourPreview, 
				listBoxHarbourLevels.SelectedIndex != -1 ? CBuildingCanvasArray.HarbourCanvasArray[listBoxHarbourLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// Redraws only when a new gif was stored.
		/// </summary>
		private void textBoxHarbourDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxHarbourLevels, "Gif picture", ".gif"))
				DisplayHarbourInfo();
		}

		private void textBoxHarbourLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxHarbourLevels, ref textBoxHarbourLevelName);
		}

		private void buttonNewHarbourLevel_Click(object sender, System.EventArgs e)
		{
			// Appends a harbour level and selects it.
			BuildingRules.AddHarbourLevel();
			Reset();
			listBoxHarbourLevels.SelectedIndex = listBoxHarbourLevels.Items.Count-1;
		}

		#endregion

		#region Mine

		/// <summary>
		/// Same delete flow as fortress, recording the mine index in Rules.DeletedMineLevel.
		/// </summary>
		private void buttonDeleteMineLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.MineArray, ref Rules.DeletedMineLevel, ref listBoxMineLevels);

			CBuildingCanvasArray.SetRules();
			DisplayMineInfo();
		}

		private void listBoxMineLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayMineInfo();
		}

		/// <summary>
		/// Preview from MineCanvasArray, indexed by list position.
		/// </summary>
		private void DisplayMineInfo()
		{
			DisplayInfo(ref listBoxMineLevels,
				ref buttonDeleteMineLevel, 
				ref textBoxMineLevelName, 
				ref textBoxMineLevelFile, 
				ref pictureBoxMinePreview, 
				listBoxMineLevels.SelectedIndex != -1 ? CBuildingCanvasArray.MineCanvasArray[listBoxMineLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// Redraws only when a new gif was stored.
		/// </summary>
		private void textBoxMineDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxMineLevels, "Gif picture", ".gif"))
				DisplayMineInfo();
		}

		private void textBoxMineLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxMineLevels, ref textBoxMineLevelName);
		}

		private void buttonNewMineLevel_Click(object sender, System.EventArgs e)
		{
			// Appends a mine level and selects it.
			BuildingRules.AddMineLevel();
			Reset();
			listBoxMineLevels.SelectedIndex = listBoxMineLevels.Items.Count-1;
		}

		#endregion

		#region Plateform

		/// <summary>
		/// Platform tab: uses the Plateform-named rule array, canvas array and deleted-level field.
		/// </summary>
		private void buttonDeletePlateformLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.PlateformArray, ref Rules.DeletedPlateformLevel, ref listBoxPlateformLevels);

			CBuildingCanvasArray.SetRules();
			DisplayPlateformInfo();
		}

		private void listBoxPlateformLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayPlateformInfo();
		}

		/// <summary>
		/// Preview from PlateformCanvasArray, indexed by list position.
		/// </summary>
		private void DisplayPlateformInfo()
		{
			DisplayInfo(ref listBoxPlateformLevels,
				ref buttonDeletePlateformLevel, 
				ref textBoxPlateformLevelName, 
				ref textBoxPlateformLevelFile, 
				ref pictureBoxPlateformPreview, 
				listBoxPlateformLevels.SelectedIndex != -1 ? CBuildingCanvasArray.PlateformCanvasArray[listBoxPlateformLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// Redraws only when a new gif was stored.
		/// </summary>
		private void textBoxPlateformDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxPlateformLevels, "Gif picture", ".gif"))
				DisplayPlateformInfo();
		}

		private void textBoxPlateformLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxPlateformLevels, ref textBoxPlateformLevelName);
		}

		private void buttonNewPlateformLevel_Click(object sender, System.EventArgs e)
		{
			// Appends a platform level and selects it.
			BuildingRules.AddPlateformLevel();
			Reset();
			listBoxPlateformLevels.SelectedIndex = listBoxPlateformLevels.Items.Count-1;
		}

		#endregion

		#region Colony

		/// <summary>
		/// Same delete flow as fortress, recording the colony index in Rules.DeletedColonyLevel.
		/// </summary>
		private void buttonDeleteColonyLevel_Click(object sender, System.EventArgs e)
		{
			DeleteLevel(ref BuildingRules.ColonyArray, ref Rules.DeletedColonyLevel, ref listBoxColonyLevels);

			CBuildingCanvasArray.SetRules();
			DisplayColonyInfo();
		}

		private void listBoxColonyLevels_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			DisplayColonyInfo();
		}

		/// <summary>
		/// Preview from ColonyCanvasArray, indexed by list position.
		/// </summary>
		private void DisplayColonyInfo()
		{
			DisplayInfo(ref listBoxColonyLevels,
				ref buttonDeleteColonyLevel, 
				ref textBoxColonyLevelName, 
				ref textBoxColonyLevelFile, 
				ref pictureBoxColonyPreview, 
				listBoxColonyLevels.SelectedIndex != -1 ? CBuildingCanvasArray.ColonyCanvasArray[listBoxColonyLevels.SelectedIndex].Tile : null);
		}

		/// <summary>
		/// Redraws only when a new gif was stored.
		/// </summary>
		private void textBoxColonyDoubleClick(object sender, System.EventArgs e)
		{
			if (ChangePath(ref listBoxColonyLevels, "Gif picture", ".gif"))
				DisplayColonyInfo();
		}

		private void textBoxColonyLevelName_TextChanged(object sender, System.EventArgs e)
		{
			NameChanged(ref listBoxColonyLevels, ref textBoxColonyLevelName);
		}

		private void buttonNewColonyLevel_Click(object sender, System.EventArgs e)
		{
			// Appends a colony level and selects it.
			BuildingRules.AddColonyLevel();
			Reset();
			listBoxColonyLevels.SelectedIndex = listBoxColonyLevels.Items.Count-1;
		}

		#endregion
	}
}
