/*
 * Lets the user load either a bitmap of unit frames or a saved unit animation, preview it in a
 * 300×300 box, adjust its centre, scale, colour mode, speed and frame range, and save it.
 * Double-clicking the file path box builds the `animation` object and then resets control ranges
 * through UpdateNbOfFrames and UpdateFrames. Almost every control handler writes its value into
 * `animation` (or `animationReference`) and invalidates the preview. The Paint handler reads them
 * all back, draws tile, reference and current frame, and copies the centre back into the numeric
 * boxes. A 20 ms timer advances the frame track bar to animate the preview.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using BELLERO.Units;

namespace BELLERO.Forms
{
	/// <summary>
	/// Graphical tool to create and setup unit animations.
	/// </summary>
	public class CAnimationEditor : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.TextBox textBoxDefaultFilepath;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.PictureBox pictureBoxAnimationPreview;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox comboBoxNbFrames;
		private System.Windows.Forms.Label labelFrameNb;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox comboBoxBackground;
		private System.Windows.Forms.TrackBar trackBarFrames;
		private System.Windows.Forms.Timer timerAnimation;
		private System.Windows.Forms.CheckBox checkBoxAnimate;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.TextBox textBoxHeight;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.TextBox textBoxWidth;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.NumericUpDown numericUpDownCenterX;
		private System.Windows.Forms.NumericUpDown numericUpDownCenterY;
		/// <summary>
		/// Its CurrentOrientation picks which direction of frames the Paint handler asks both
		/// animations for.
		/// </summary>
		private BELLERO.Components.Orientation pictureBoxOrientation;
		private System.Windows.Forms.TrackBar trackBarSpeed;
		private System.Windows.Forms.Label labelSpeed;
		private System.Windows.Forms.TabPage tabPageAnimation;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.RadioButton radioButtonFactionColor;
		private System.Windows.Forms.RadioButton radioButtonFixedColor;
		private System.Windows.Forms.Button buttonColor;
		private System.Windows.Forms.RadioButton radioButtonNoFactionColor;
		private System.Windows.Forms.GroupBox groupBox4;
		private System.Windows.Forms.GroupBox groupBox5;
		private System.Windows.Forms.TabPage tabPageConversion;
		private System.Windows.Forms.TabPage tabPageMunit;
		private System.Windows.Forms.GroupBox groupBox6;
		private System.Windows.Forms.NumericUpDown numericUpDownScale;
		private System.Windows.Forms.CheckBox checkBoxFrame;
		private System.Windows.Forms.CheckBox checkBoxTile;
		private System.Windows.Forms.ComboBox comboBoxFrameFilter;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.NumericUpDown numericUpDownFrom;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.NumericUpDown numericUpDownTo;
		private System.Windows.Forms.Button buttonSavePackage;
		private System.Windows.Forms.GroupBox groupBox7;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.TextBox textBoxDescription;
		private System.Windows.Forms.TextBox textBoxAuthor;
		private System.Windows.Forms.TextBox textBoxCredits;
		private System.Windows.Forms.TextBox textBoxName;
		private System.Windows.Forms.TextBox textBoxVersion;
		private System.Windows.Forms.GroupBox groupBox8;
		private System.Windows.Forms.CheckBox checkBoxRotation;
		private System.Windows.Forms.Button buttonStoryboard;
		private System.Windows.Forms.GroupBox groupBox9;
		private System.Windows.Forms.TextBox textBoxReferenceAnimation;
		private System.Windows.Forms.Label label14;
		private System.Windows.Forms.NumericUpDown numericUpDownRefX;
		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.NumericUpDown numericUpDownRefY;
		private System.Windows.Forms.CheckBox checkBoxReference;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Unit animation being loaded or edited.
		/// </summary>
		protected UnitAnimation animation;
		/// <summary>
		/// Unit animation to use as reference.
		/// </summary>
		protected UnitAnimation animationReference;
		/// <summary>
		/// Bitmap background used for preview.
		/// </summary>
		private Bitmap background = null;
		/// <summary>
		/// Counter used to animate preivew.
		/// </summary>
		protected int TickCounter = 0;

		/// <summary>
		/// Constructs a new Unit Animation Editor.
		/// </summary>
		public CAnimationEditor()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Both objects exist before any file is chosen, because handlers such as the centre,
			// speed and scale ones use them without a null check.
			animation = new UnitAnimationBuilder();
			animationReference = new UnitAnimation();
			pictureBoxOrientation.CurrentOrientation = UnitAnimation.Orientation.SW;

			// The frame count and filter combos stay disabled until
			// textBoxDefaultFilepath_DoubleClick loads a file.
			this.comboBoxNbFrames.Enabled = false;
			this.comboBoxFrameFilter.Enabled = false;
			this.comboBoxBackground.SelectedIndex = 0;
			this.labelSpeed.Text = this.trackBarSpeed.Value.ToString()+" FPS";

			this.buttonColor.BackColor = Color.Blue;
			// The button text uses the inverse of its back colour so the caption stays readable on
			// any chosen colour.
			this.buttonColor.ForeColor = Drawing.ColorLibrary.Invert(buttonColor.BackColor);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only a disposing call releases `components`, which holds the animation timer created
			// with it.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPageAnimation = new System.Windows.Forms.TabPage();
			this.groupBox9 = new System.Windows.Forms.GroupBox();
			this.label15 = new System.Windows.Forms.Label();
			this.numericUpDownRefY = new System.Windows.Forms.NumericUpDown();
			this.label14 = new System.Windows.Forms.Label();
			this.numericUpDownRefX = new System.Windows.Forms.NumericUpDown();
			this.textBoxReferenceAnimation = new System.Windows.Forms.TextBox();
			this.buttonStoryboard = new System.Windows.Forms.Button();
			this.groupBox7 = new System.Windows.Forms.GroupBox();
			this.textBoxVersion = new System.Windows.Forms.TextBox();
			this.label13 = new System.Windows.Forms.Label();
			this.textBoxName = new System.Windows.Forms.TextBox();
			this.label12 = new System.Windows.Forms.Label();
			this.textBoxCredits = new System.Windows.Forms.TextBox();
			this.label11 = new System.Windows.Forms.Label();
			this.textBoxAuthor = new System.Windows.Forms.TextBox();
			this.label10 = new System.Windows.Forms.Label();
			this.textBoxDescription = new System.Windows.Forms.TextBox();
			this.label9 = new System.Windows.Forms.Label();
			this.groupBox6 = new System.Windows.Forms.GroupBox();
			this.numericUpDownScale = new System.Windows.Forms.NumericUpDown();
			this.buttonSavePackage = new System.Windows.Forms.Button();
			this.groupBox5 = new System.Windows.Forms.GroupBox();
			this.labelSpeed = new System.Windows.Forms.Label();
			this.trackBarSpeed = new System.Windows.Forms.TrackBar();
			this.groupBox4 = new System.Windows.Forms.GroupBox();
			this.radioButtonNoFactionColor = new System.Windows.Forms.RadioButton();
			this.radioButtonFixedColor = new System.Windows.Forms.RadioButton();
			this.radioButtonFactionColor = new System.Windows.Forms.RadioButton();
			this.buttonColor = new System.Windows.Forms.Button();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.checkBoxReference = new System.Windows.Forms.CheckBox();
			this.checkBoxTile = new System.Windows.Forms.CheckBox();
			this.checkBoxFrame = new System.Windows.Forms.CheckBox();
			this.pictureBoxAnimationPreview = new System.Windows.Forms.PictureBox();
			this.label2 = new System.Windows.Forms.Label();
			this.pictureBoxOrientation = new BELLERO.Components.Orientation(this.components);
			this.labelFrameNb = new System.Windows.Forms.Label();
			this.trackBarFrames = new System.Windows.Forms.TrackBar();
			this.comboBoxBackground = new System.Windows.Forms.ComboBox();
			this.checkBoxAnimate = new System.Windows.Forms.CheckBox();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.textBoxDefaultFilepath = new System.Windows.Forms.TextBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.label4 = new System.Windows.Forms.Label();
			this.numericUpDownTo = new System.Windows.Forms.NumericUpDown();
			this.label3 = new System.Windows.Forms.Label();
			this.numericUpDownFrom = new System.Windows.Forms.NumericUpDown();
			this.comboBoxFrameFilter = new System.Windows.Forms.ComboBox();
			this.numericUpDownCenterY = new System.Windows.Forms.NumericUpDown();
			this.textBoxHeight = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.textBoxWidth = new System.Windows.Forms.TextBox();
			this.label8 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.comboBoxNbFrames = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.numericUpDownCenterX = new System.Windows.Forms.NumericUpDown();
			this.groupBox8 = new System.Windows.Forms.GroupBox();
			this.checkBoxRotation = new System.Windows.Forms.CheckBox();
			this.tabPageConversion = new System.Windows.Forms.TabPage();
			this.tabPageMunit = new System.Windows.Forms.TabPage();
			this.timerAnimation = new System.Windows.Forms.Timer(this.components);
			this.tabControl1.SuspendLayout();
			this.tabPageAnimation.SuspendLayout();
			this.groupBox9.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRefY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRefX)).BeginInit();
			this.groupBox7.SuspendLayout();
			this.groupBox6.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownScale)).BeginInit();
			this.groupBox5.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.trackBarSpeed)).BeginInit();
			this.groupBox4.SuspendLayout();
			this.groupBox3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.trackBarFrames)).BeginInit();
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownTo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownFrom)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownCenterY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownCenterX)).BeginInit();
			this.groupBox8.SuspendLayout();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.tabPageAnimation,
																					  this.tabPageConversion,
																					  this.tabPageMunit});
			this.tabControl1.Location = new System.Drawing.Point(8, 8);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(480, 800);
			this.tabControl1.TabIndex = 5;
			// 
			// tabPageAnimation
			// 
			this.tabPageAnimation.Controls.AddRange(new System.Windows.Forms.Control[] {
																							this.groupBox9,
																							this.buttonStoryboard,
																							this.groupBox7,
																							this.groupBox6,
																							this.buttonSavePackage,
																							this.groupBox5,
																							this.groupBox4,
																							this.groupBox3,
																							this.groupBox1,
																							this.groupBox2,
																							this.groupBox8});
			this.tabPageAnimation.Location = new System.Drawing.Point(4, 22);
			this.tabPageAnimation.Name = "tabPageAnimation";
			this.tabPageAnimation.Size = new System.Drawing.Size(472, 774);
			this.tabPageAnimation.TabIndex = 1;
			this.tabPageAnimation.Text = "Animation";
			// 
			// groupBox9
			// 
			this.groupBox9.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.label15,
																					this.numericUpDownRefY,
																					this.label14,
																					this.numericUpDownRefX,
																					this.textBoxReferenceAnimation});
			this.groupBox9.Location = new System.Drawing.Point(8, 64);
			this.groupBox9.Name = "groupBox9";
			this.groupBox9.Size = new System.Drawing.Size(456, 48);
			this.groupBox9.TabIndex = 41;
			this.groupBox9.TabStop = false;
			this.groupBox9.Text = "Reference animation";
			// 
			// label15
			// 
			this.label15.Location = new System.Drawing.Point(392, 16);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(16, 23);
			this.label15.TabIndex = 30;
			this.label15.Text = "Y";
			this.label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// numericUpDownRefY
			// 
			this.numericUpDownRefY.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownRefY.Location = new System.Drawing.Point(408, 16);
			this.numericUpDownRefY.Name = "numericUpDownRefY";
			this.numericUpDownRefY.Size = new System.Drawing.Size(40, 20);
			this.numericUpDownRefY.TabIndex = 31;
			this.numericUpDownRefY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownRefY.ValueChanged += new System.EventHandler(this.numericUpDownRefY_ValueChanged);
			// 
			// label14
			// 
			this.label14.Location = new System.Drawing.Point(336, 16);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(16, 23);
			this.label14.TabIndex = 28;
			this.label14.Text = "X";
			this.label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// numericUpDownRefX
			// 
			this.numericUpDownRefX.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownRefX.Location = new System.Drawing.Point(352, 16);
			this.numericUpDownRefX.Name = "numericUpDownRefX";
			this.numericUpDownRefX.Size = new System.Drawing.Size(40, 20);
			this.numericUpDownRefX.TabIndex = 29;
			this.numericUpDownRefX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownRefX.ValueChanged += new System.EventHandler(this.numericUpDownRefX_ValueChanged);
			// 
			// textBoxReferenceAnimation
			// 
			this.textBoxReferenceAnimation.BackColor = System.Drawing.Color.Ivory;
			this.textBoxReferenceAnimation.Location = new System.Drawing.Point(8, 16);
			this.textBoxReferenceAnimation.Name = "textBoxReferenceAnimation";
			this.textBoxReferenceAnimation.ReadOnly = true;
			this.textBoxReferenceAnimation.Size = new System.Drawing.Size(320, 20);
			this.textBoxReferenceAnimation.TabIndex = 8;
			this.textBoxReferenceAnimation.Text = "";
			this.textBoxReferenceAnimation.DoubleClick += new System.EventHandler(this.textBoxReferenceAnimation_DoubleClick);
			// 
			// buttonStoryboard
			// 
			this.buttonStoryboard.Location = new System.Drawing.Point(248, 744);
			this.buttonStoryboard.Name = "buttonStoryboard";
			this.buttonStoryboard.Size = new System.Drawing.Size(104, 23);
			this.buttonStoryboard.TabIndex = 40;
			this.buttonStoryboard.Text = "Create storyboard";
			this.buttonStoryboard.Click += new System.EventHandler(this.buttonStoryboard_Click);
			// 
			// groupBox7
			// 
			this.groupBox7.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.textBoxVersion,
																					this.label13,
																					this.textBoxName,
																					this.label12,
																					this.textBoxCredits,
																					this.label11,
																					this.textBoxAuthor,
																					this.label10,
																					this.textBoxDescription,
																					this.label9});
			this.groupBox7.Location = new System.Drawing.Point(8, 120);
			this.groupBox7.Name = "groupBox7";
			this.groupBox7.Size = new System.Drawing.Size(456, 120);
			this.groupBox7.TabIndex = 38;
			this.groupBox7.TabStop = false;
			this.groupBox7.Text = "Animation information";
			// 
			// textBoxVersion
			// 
			this.textBoxVersion.Location = new System.Drawing.Point(392, 16);
			this.textBoxVersion.Name = "textBoxVersion";
			this.textBoxVersion.Size = new System.Drawing.Size(56, 20);
			this.textBoxVersion.TabIndex = 9;
			this.textBoxVersion.Text = "";
			// 
			// label13
			// 
			this.label13.Location = new System.Drawing.Point(336, 16);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(48, 23);
			this.label13.TabIndex = 8;
			this.label13.Text = "Version";
			this.label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxName
			// 
			this.textBoxName.Location = new System.Drawing.Point(72, 16);
			this.textBoxName.Name = "textBoxName";
			this.textBoxName.Size = new System.Drawing.Size(256, 20);
			this.textBoxName.TabIndex = 7;
			this.textBoxName.Text = "";
			// 
			// label12
			// 
			this.label12.Location = new System.Drawing.Point(8, 16);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(72, 23);
			this.label12.TabIndex = 6;
			this.label12.Text = "Name";
			this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxCredits
			// 
			this.textBoxCredits.Location = new System.Drawing.Point(72, 88);
			this.textBoxCredits.Name = "textBoxCredits";
			this.textBoxCredits.Size = new System.Drawing.Size(376, 20);
			this.textBoxCredits.TabIndex = 5;
			this.textBoxCredits.Text = "";
			// 
			// label11
			// 
			this.label11.Location = new System.Drawing.Point(8, 88);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(72, 23);
			this.label11.TabIndex = 4;
			this.label11.Text = "Credits";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxAuthor
			// 
			this.textBoxAuthor.Location = new System.Drawing.Point(72, 64);
			this.textBoxAuthor.Name = "textBoxAuthor";
			this.textBoxAuthor.Size = new System.Drawing.Size(376, 20);
			this.textBoxAuthor.TabIndex = 3;
			this.textBoxAuthor.Text = "";
			// 
			// label10
			// 
			this.label10.Location = new System.Drawing.Point(8, 64);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(72, 23);
			this.label10.TabIndex = 2;
			this.label10.Text = "Author";
			this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxDescription
			// 
			this.textBoxDescription.Location = new System.Drawing.Point(72, 40);
			this.textBoxDescription.Name = "textBoxDescription";
			this.textBoxDescription.Size = new System.Drawing.Size(376, 20);
			this.textBoxDescription.TabIndex = 1;
			this.textBoxDescription.Text = "";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(8, 40);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(72, 23);
			this.label9.TabIndex = 0;
			this.label9.Text = "Description";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox6
			// 
			this.groupBox6.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.numericUpDownScale});
			this.groupBox6.Location = new System.Drawing.Point(280, 344);
			this.groupBox6.Name = "groupBox6";
			this.groupBox6.Size = new System.Drawing.Size(72, 64);
			this.groupBox6.TabIndex = 37;
			this.groupBox6.TabStop = false;
			this.groupBox6.Text = "Scale (%)";
			// 
			// numericUpDownScale
			// 
			this.numericUpDownScale.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownScale.Location = new System.Drawing.Point(8, 24);
			this.numericUpDownScale.Maximum = new System.Decimal(new int[] {
																			   400,
																			   0,
																			   0,
																			   0});
			this.numericUpDownScale.Name = "numericUpDownScale";
			this.numericUpDownScale.Size = new System.Drawing.Size(56, 20);
			this.numericUpDownScale.TabIndex = 38;
			this.numericUpDownScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownScale.Value = new System.Decimal(new int[] {
																			 100,
																			 0,
																			 0,
																			 0});
			this.numericUpDownScale.TextChanged += new System.EventHandler(this.numericUpDownScale_TextChanged);
			this.numericUpDownScale.ValueChanged += new System.EventHandler(this.numericUpDownScale_ValueChanged);
			this.numericUpDownScale.MouseDown += new System.Windows.Forms.MouseEventHandler(this.numericUpDownScale_MouseDown);
			// 
			// buttonSavePackage
			// 
			this.buttonSavePackage.Location = new System.Drawing.Point(88, 744);
			this.buttonSavePackage.Name = "buttonSavePackage";
			this.buttonSavePackage.Size = new System.Drawing.Size(112, 23);
			this.buttonSavePackage.TabIndex = 36;
			this.buttonSavePackage.Text = "Save Package";
			this.buttonSavePackage.Click += new System.EventHandler(this.buttonCreatePackage_Click);
			// 
			// groupBox5
			// 
			this.groupBox5.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.labelSpeed,
																					this.trackBarSpeed});
			this.groupBox5.Location = new System.Drawing.Point(8, 344);
			this.groupBox5.Name = "groupBox5";
			this.groupBox5.Size = new System.Drawing.Size(264, 64);
			this.groupBox5.TabIndex = 35;
			this.groupBox5.TabStop = false;
			this.groupBox5.Text = "Speed";
			// 
			// labelSpeed
			// 
			this.labelSpeed.BackColor = System.Drawing.Color.White;
			this.labelSpeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.labelSpeed.Location = new System.Drawing.Point(192, 24);
			this.labelSpeed.Name = "labelSpeed";
			this.labelSpeed.Size = new System.Drawing.Size(56, 23);
			this.labelSpeed.TabIndex = 31;
			this.labelSpeed.Text = "25  FPS";
			this.labelSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// trackBarSpeed
			// 
			this.trackBarSpeed.Location = new System.Drawing.Point(8, 16);
			this.trackBarSpeed.Maximum = 50;
			this.trackBarSpeed.Minimum = 1;
			this.trackBarSpeed.Name = "trackBarSpeed";
			this.trackBarSpeed.Size = new System.Drawing.Size(184, 45);
			this.trackBarSpeed.TabIndex = 30;
			this.trackBarSpeed.TickFrequency = 5;
			this.trackBarSpeed.Value = 25;
			this.trackBarSpeed.Scroll += new System.EventHandler(this.trackBarSpeed_Scroll);
			// 
			// groupBox4
			// 
			this.groupBox4.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.radioButtonNoFactionColor,
																					this.radioButtonFixedColor,
																					this.radioButtonFactionColor,
																					this.buttonColor});
			this.groupBox4.Location = new System.Drawing.Point(280, 248);
			this.groupBox4.Name = "groupBox4";
			this.groupBox4.Size = new System.Drawing.Size(184, 96);
			this.groupBox4.TabIndex = 34;
			this.groupBox4.TabStop = false;
			this.groupBox4.Text = "Colors";
			// 
			// radioButtonNoFactionColor
			// 
			this.radioButtonNoFactionColor.Location = new System.Drawing.Point(16, 16);
			this.radioButtonNoFactionColor.Name = "radioButtonNoFactionColor";
			this.radioButtonNoFactionColor.TabIndex = 33;
			this.radioButtonNoFactionColor.Text = "No faction color";
			this.radioButtonNoFactionColor.CheckedChanged += new System.EventHandler(this.radioButtonNoFactionColor_CheckedChanged);
			// 
			// radioButtonFixedColor
			// 
			this.radioButtonFixedColor.Location = new System.Drawing.Point(16, 40);
			this.radioButtonFixedColor.Name = "radioButtonFixedColor";
			this.radioButtonFixedColor.TabIndex = 35;
			this.radioButtonFixedColor.Text = "Fixed color";
			this.radioButtonFixedColor.CheckedChanged += new System.EventHandler(this.radioButtonFixedColor_CheckedChanged);
			// 
			// radioButtonFactionColor
			// 
			this.radioButtonFactionColor.Checked = true;
			this.radioButtonFactionColor.Location = new System.Drawing.Point(16, 64);
			this.radioButtonFactionColor.Name = "radioButtonFactionColor";
			this.radioButtonFactionColor.TabIndex = 34;
			this.radioButtonFactionColor.TabStop = true;
			this.radioButtonFactionColor.Text = "Faction color";
			this.radioButtonFactionColor.CheckedChanged += new System.EventHandler(this.radioButtonFactionColor_CheckedChanged);
			// 
			// buttonColor
			// 
			this.buttonColor.Location = new System.Drawing.Point(120, 48);
			this.buttonColor.Name = "buttonColor";
			this.buttonColor.Size = new System.Drawing.Size(56, 23);
			this.buttonColor.TabIndex = 32;
			this.buttonColor.Text = "Color...";
			this.buttonColor.Click += new System.EventHandler(this.buttonColor_Click);
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.checkBoxReference,
																					this.checkBoxTile,
																					this.checkBoxFrame,
																					this.pictureBoxAnimationPreview,
																					this.label2,
																					this.pictureBoxOrientation,
																					this.labelFrameNb,
																					this.trackBarFrames,
																					this.comboBoxBackground,
																					this.checkBoxAnimate});
			this.groupBox3.Location = new System.Drawing.Point(8, 408);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(456, 328);
			this.groupBox3.TabIndex = 33;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "Preview";
			// 
			// checkBoxReference
			// 
			this.checkBoxReference.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.checkBoxReference.Checked = true;
			this.checkBoxReference.CheckState = System.Windows.Forms.CheckState.Checked;
			this.checkBoxReference.Location = new System.Drawing.Point(320, 192);
			this.checkBoxReference.Name = "checkBoxReference";
			this.checkBoxReference.Size = new System.Drawing.Size(112, 24);
			this.checkBoxReference.TabIndex = 32;
			this.checkBoxReference.Text = "Show refernece";
			this.checkBoxReference.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.checkBoxReference.CheckedChanged += new System.EventHandler(this.checkBoxReference_CheckedChanged);
			// 
			// checkBoxTile
			// 
			this.checkBoxTile.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.checkBoxTile.Checked = true;
			this.checkBoxTile.CheckState = System.Windows.Forms.CheckState.Checked;
			this.checkBoxTile.Location = new System.Drawing.Point(320, 168);
			this.checkBoxTile.Name = "checkBoxTile";
			this.checkBoxTile.Size = new System.Drawing.Size(112, 24);
			this.checkBoxTile.TabIndex = 31;
			this.checkBoxTile.Text = "Show tile";
			this.checkBoxTile.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.checkBoxTile.CheckedChanged += new System.EventHandler(this.checkBoxTile_CheckedChanged);
			// 
			// checkBoxFrame
			// 
			this.checkBoxFrame.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.checkBoxFrame.Checked = true;
			this.checkBoxFrame.CheckState = System.Windows.Forms.CheckState.Checked;
			this.checkBoxFrame.Location = new System.Drawing.Point(320, 144);
			this.checkBoxFrame.Name = "checkBoxFrame";
			this.checkBoxFrame.Size = new System.Drawing.Size(112, 24);
			this.checkBoxFrame.TabIndex = 30;
			this.checkBoxFrame.Text = "Show frame";
			this.checkBoxFrame.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.checkBoxFrame.CheckedChanged += new System.EventHandler(this.checkBoxFrame_CheckedChanged);
			// 
			// pictureBoxAnimationPreview
			// 
			this.pictureBoxAnimationPreview.BackColor = System.Drawing.Color.LightGray;
			this.pictureBoxAnimationPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pictureBoxAnimationPreview.Cursor = System.Windows.Forms.Cursors.Cross;
			this.pictureBoxAnimationPreview.Location = new System.Drawing.Point(8, 16);
			this.pictureBoxAnimationPreview.Name = "pictureBoxAnimationPreview";
			this.pictureBoxAnimationPreview.Size = new System.Drawing.Size(300, 300);
			this.pictureBoxAnimationPreview.TabIndex = 0;
			this.pictureBoxAnimationPreview.TabStop = false;
			this.pictureBoxAnimationPreview.Paint += new System.Windows.Forms.PaintEventHandler(this.pictureBoxAnimationPreview_Paint);
			this.pictureBoxAnimationPreview.MouseMove += new System.Windows.Forms.MouseEventHandler(this.pictureBoxAnimationPreview_MouseMove);
			this.pictureBoxAnimationPreview.MouseDown += new System.Windows.Forms.MouseEventHandler(this.pictureBoxAnimationPreview_MouseDown);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(312, 120);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(72, 23);
			this.label2.TabIndex = 12;
			this.label2.Text = "Background";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pictureBoxOrientation
			// 
			this.pictureBoxOrientation.BackColor = System.Drawing.Color.LightGray;
			this.pictureBoxOrientation.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.pictureBoxOrientation.Cursor = System.Windows.Forms.Cursors.Hand;
			this.pictureBoxOrientation.Location = new System.Drawing.Point(328, 16);
			this.pictureBoxOrientation.Name = "pictureBoxOrientation";
			this.pictureBoxOrientation.Size = new System.Drawing.Size(100, 100);
			this.pictureBoxOrientation.TabIndex = 29;
			this.pictureBoxOrientation.TabStop = false;
			this.pictureBoxOrientation.Click += new System.EventHandler(this.pictureBoxOrientation_Click);
			// 
			// labelFrameNb
			// 
			this.labelFrameNb.BackColor = System.Drawing.Color.White;
			this.labelFrameNb.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.labelFrameNb.Location = new System.Drawing.Point(336, 224);
			this.labelFrameNb.Name = "labelFrameNb";
			this.labelFrameNb.Size = new System.Drawing.Size(96, 23);
			this.labelFrameNb.TabIndex = 11;
			this.labelFrameNb.Text = "Frame 0/0";
			this.labelFrameNb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// trackBarFrames
			// 
			this.trackBarFrames.Location = new System.Drawing.Point(304, 256);
			this.trackBarFrames.Name = "trackBarFrames";
			this.trackBarFrames.Size = new System.Drawing.Size(144, 45);
			this.trackBarFrames.TabIndex = 14;
			this.trackBarFrames.Scroll += new System.EventHandler(this.trackBarFrames_Scroll);
			// 
			// comboBoxBackground
			// 
			this.comboBoxBackground.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxBackground.Items.AddRange(new object[] {
																	"<none>",
																	"grass",
																	"desert",
																	"plain",
																	"tundra",
																	"ocean",
																	"shallow"});
			this.comboBoxBackground.Location = new System.Drawing.Point(384, 120);
			this.comboBoxBackground.Name = "comboBoxBackground";
			this.comboBoxBackground.Size = new System.Drawing.Size(64, 21);
			this.comboBoxBackground.TabIndex = 13;
			this.comboBoxBackground.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
			// 
			// checkBoxAnimate
			// 
			this.checkBoxAnimate.Location = new System.Drawing.Point(312, 296);
			this.checkBoxAnimate.Name = "checkBoxAnimate";
			this.checkBoxAnimate.Size = new System.Drawing.Size(72, 24);
			this.checkBoxAnimate.TabIndex = 18;
			this.checkBoxAnimate.Text = "Animate";
			this.checkBoxAnimate.CheckedChanged += new System.EventHandler(this.checkBoxAnimate_CheckedChanged);
			// 
			// groupBox1
			// 
			this.groupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.textBoxDefaultFilepath});
			this.groupBox1.Location = new System.Drawing.Point(8, 8);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(456, 48);
			this.groupBox1.TabIndex = 8;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Animation file path";
			// 
			// textBoxDefaultFilepath
			// 
			this.textBoxDefaultFilepath.BackColor = System.Drawing.Color.Ivory;
			this.textBoxDefaultFilepath.Location = new System.Drawing.Point(8, 16);
			this.textBoxDefaultFilepath.Name = "textBoxDefaultFilepath";
			this.textBoxDefaultFilepath.ReadOnly = true;
			this.textBoxDefaultFilepath.Size = new System.Drawing.Size(440, 20);
			this.textBoxDefaultFilepath.TabIndex = 8;
			this.textBoxDefaultFilepath.Text = "";
			this.textBoxDefaultFilepath.DoubleClick += new System.EventHandler(this.textBoxDefaultFilepath_DoubleClick);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.label4,
																					this.numericUpDownTo,
																					this.label3,
																					this.numericUpDownFrom,
																					this.comboBoxFrameFilter,
																					this.numericUpDownCenterY,
																					this.textBoxHeight,
																					this.label7,
																					this.textBoxWidth,
																					this.label8,
																					this.label6,
																					this.label5,
																					this.comboBoxNbFrames,
																					this.label1,
																					this.numericUpDownCenterX});
			this.groupBox2.Location = new System.Drawing.Point(8, 248);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(264, 96);
			this.groupBox2.TabIndex = 7;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Size and centering";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(200, 64);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(16, 23);
			this.label4.TabIndex = 32;
			this.label4.Text = "to";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// numericUpDownTo
			// 
			this.numericUpDownTo.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownTo.Location = new System.Drawing.Point(216, 64);
			this.numericUpDownTo.Name = "numericUpDownTo";
			this.numericUpDownTo.Size = new System.Drawing.Size(40, 20);
			this.numericUpDownTo.TabIndex = 33;
			this.numericUpDownTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownTo.ValueChanged += new System.EventHandler(this.numericUpDownTo_ValueChanged);
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(120, 64);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(32, 23);
			this.label3.TabIndex = 30;
			this.label3.Text = "From";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// numericUpDownFrom
			// 
			this.numericUpDownFrom.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownFrom.Location = new System.Drawing.Point(152, 64);
			this.numericUpDownFrom.Name = "numericUpDownFrom";
			this.numericUpDownFrom.Size = new System.Drawing.Size(40, 20);
			this.numericUpDownFrom.TabIndex = 31;
			this.numericUpDownFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownFrom.ValueChanged += new System.EventHandler(this.numericUpDownFrom_ValueChanged);
			// 
			// comboBoxFrameFilter
			// 
			this.comboBoxFrameFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxFrameFilter.Items.AddRange(new object[] {
																	 "All frames",
																	 "1 / 2 frames",
																	 "1 / 3 frames"});
			this.comboBoxFrameFilter.Location = new System.Drawing.Point(8, 64);
			this.comboBoxFrameFilter.Name = "comboBoxFrameFilter";
			this.comboBoxFrameFilter.Size = new System.Drawing.Size(96, 21);
			this.comboBoxFrameFilter.TabIndex = 29;
			this.comboBoxFrameFilter.SelectedIndexChanged += new System.EventHandler(this.comboBoxFrameFilter_SelectedIndexChanged);
			// 
			// numericUpDownCenterY
			// 
			this.numericUpDownCenterY.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownCenterY.Location = new System.Drawing.Point(216, 40);
			this.numericUpDownCenterY.Name = "numericUpDownCenterY";
			this.numericUpDownCenterY.Size = new System.Drawing.Size(40, 20);
			this.numericUpDownCenterY.TabIndex = 28;
			this.numericUpDownCenterY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownCenterY.ValueChanged += new System.EventHandler(this.numericUpDownCenterY_ValueChanged);
			// 
			// textBoxHeight
			// 
			this.textBoxHeight.BackColor = System.Drawing.SystemColors.Info;
			this.textBoxHeight.Location = new System.Drawing.Point(112, 40);
			this.textBoxHeight.Name = "textBoxHeight";
			this.textBoxHeight.ReadOnly = true;
			this.textBoxHeight.Size = new System.Drawing.Size(40, 20);
			this.textBoxHeight.TabIndex = 26;
			this.textBoxHeight.Text = "";
			this.textBoxHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(72, 40);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(40, 23);
			this.label7.TabIndex = 25;
			this.label7.Text = "Height";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// textBoxWidth
			// 
			this.textBoxWidth.BackColor = System.Drawing.SystemColors.Info;
			this.textBoxWidth.Location = new System.Drawing.Point(112, 16);
			this.textBoxWidth.Name = "textBoxWidth";
			this.textBoxWidth.ReadOnly = true;
			this.textBoxWidth.Size = new System.Drawing.Size(40, 20);
			this.textBoxWidth.TabIndex = 24;
			this.textBoxWidth.Text = "";
			this.textBoxWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// label8
			// 
			this.label8.Location = new System.Drawing.Point(72, 16);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(40, 23);
			this.label8.TabIndex = 23;
			this.label8.Text = "Width";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(160, 40);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(56, 23);
			this.label6.TabIndex = 21;
			this.label6.Text = "Center Y";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(160, 16);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(56, 23);
			this.label5.TabIndex = 19;
			this.label5.Text = "Center X";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// comboBoxNbFrames
			// 
			this.comboBoxNbFrames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxNbFrames.Location = new System.Drawing.Point(8, 40);
			this.comboBoxNbFrames.Name = "comboBoxNbFrames";
			this.comboBoxNbFrames.Size = new System.Drawing.Size(56, 21);
			this.comboBoxNbFrames.TabIndex = 10;
			this.comboBoxNbFrames.SelectedIndexChanged += new System.EventHandler(this.comboBoxNbFrames_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(48, 23);
			this.label1.TabIndex = 9;
			this.label1.Text = "Frames";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// numericUpDownCenterX
			// 
			this.numericUpDownCenterX.BackColor = System.Drawing.SystemColors.Info;
			this.numericUpDownCenterX.Location = new System.Drawing.Point(216, 16);
			this.numericUpDownCenterX.Name = "numericUpDownCenterX";
			this.numericUpDownCenterX.Size = new System.Drawing.Size(40, 20);
			this.numericUpDownCenterX.TabIndex = 27;
			this.numericUpDownCenterX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.numericUpDownCenterX.ValueChanged += new System.EventHandler(this.numericUpDownCenterX_ValueChanged);
			// 
			// groupBox8
			// 
			this.groupBox8.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.checkBoxRotation});
			this.groupBox8.Location = new System.Drawing.Point(360, 344);
			this.groupBox8.Name = "groupBox8";
			this.groupBox8.Size = new System.Drawing.Size(104, 64);
			this.groupBox8.TabIndex = 39;
			this.groupBox8.TabStop = false;
			this.groupBox8.Text = "90° rotation";
			// 
			// checkBoxRotation
			// 
			this.checkBoxRotation.Location = new System.Drawing.Point(8, 24);
			this.checkBoxRotation.Name = "checkBoxRotation";
			this.checkBoxRotation.Size = new System.Drawing.Size(72, 24);
			this.checkBoxRotation.TabIndex = 0;
			this.checkBoxRotation.Text = "activate";
			this.checkBoxRotation.CheckedChanged += new System.EventHandler(this.checkBoxRotation_CheckedChanged);
			// 
			// tabPageConversion
			// 
			this.tabPageConversion.Location = new System.Drawing.Point(4, 22);
			this.tabPageConversion.Name = "tabPageConversion";
			this.tabPageConversion.Size = new System.Drawing.Size(472, 774);
			this.tabPageConversion.TabIndex = 2;
			this.tabPageConversion.Text = "Conversion";
			// 
			// tabPageMunit
			// 
			this.tabPageMunit.Location = new System.Drawing.Point(4, 22);
			this.tabPageMunit.Name = "tabPageMunit";
			this.tabPageMunit.Size = new System.Drawing.Size(472, 774);
			this.tabPageMunit.TabIndex = 3;
			this.tabPageMunit.Text = "Munit";
			// 
			// timerAnimation
			// 
			this.timerAnimation.Interval = 20;
			this.timerAnimation.Tick += new System.EventHandler(this.timerAnimation_Tick);
			// 
			// CAnimationEditor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(496, 814);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.tabControl1});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CAnimationEditor";
			this.Text = "Animation Editor";
			this.tabControl1.ResumeLayout(false);
			this.tabPageAnimation.ResumeLayout(false);
			this.groupBox9.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRefY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownRefX)).EndInit();
			this.groupBox7.ResumeLayout(false);
			this.groupBox6.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownScale)).EndInit();
			this.groupBox5.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.trackBarSpeed)).EndInit();
			this.groupBox4.ResumeLayout(false);
			this.groupBox3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.trackBarFrames)).EndInit();
			this.groupBox1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownTo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownFrom)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownCenterY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericUpDownCenterX)).EndInit();
			this.groupBox8.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Loads a second animation that is drawn, at frame 0, under the edited one as a size and
		/// position guide.
		/// </summary>
		private void textBoxReferenceAnimation_DoubleClick(object sender, System.EventArgs e)
		{
			OpenFileDialog openFileDialog1 = new OpenFileDialog();
			openFileDialog1.Filter = "Units animation(*.gfx_unit)| *.Gfx_Unit";
			openFileDialog1.FilterIndex = 1 ;
			openFileDialog1.RestoreDirectory = false ;
			openFileDialog1.InitialDirectory = Directory.GetCurrentDirectory()+"\\Gfx\\Units";
			if (openFileDialog1.ShowDialog() == DialogResult.OK)
			{
				// With RestoreDirectory false the dialog may leave the current directory changed,
				// so it is reset before relative paths are built or background bitmaps are opened.
				Directory.SetCurrentDirectory(Application.StartupPath);
				String filename = CPathLibary.GetRelativePath(openFileDialog1.FileName, Application.StartupPath);

				this.textBoxReferenceAnimation.Text = filename;
				this.animationReference.Load(filename);
				// The maxima are set before the values, because a NumericUpDown throws when Value
				// is set above its current Maximum; each Value change raises the RefX/RefY
				// handlers, which write the same centre back.
				this.numericUpDownRefX.Maximum = this.animationReference.InitialFrameSize.Width;
				this.numericUpDownRefY.Maximum = this.animationReference.InitialFrameSize.Height;
				this.numericUpDownRefX.Value = this.animationReference.Center.X;
				this.numericUpDownRefY.Value = this.animationReference.Center.Y;
			}
		}

		/// <summary>
		/// Main loader: a bitmap starts a new builder with the form's current settings, while a
		/// saved animation pushes its own settings into the controls. Cancelling the dialog
		/// disables the frame combos even if a file was loaded before.
		/// </summary>
		private void textBoxDefaultFilepath_DoubleClick(object sender, System.EventArgs e)
		{
			OpenFileDialog openFileDialog1 = new OpenFileDialog();
			openFileDialog1.Filter = "Units graphics(*.bmp)|*.bmp|Units animation(*.gfx_unit)| *.Gfx_Unit";
			openFileDialog1.FilterIndex = 1 ;
			openFileDialog1.RestoreDirectory = false ;
			openFileDialog1.InitialDirectory = Directory.GetCurrentDirectory()+"\\Gfx\\Units";
			if (openFileDialog1.ShowDialog() == DialogResult.OK)
			{
				this.comboBoxNbFrames.Enabled = true;
				Directory.SetCurrentDirectory(Application.StartupPath);
				String filename = CPathLibary.GetRelativePath(openFileDialog1.FileName, Application.StartupPath);

				this.textBoxDefaultFilepath.Text = filename;
				String ext = System.IO.Path.GetExtension(filename);

				// The comparison ignores case, like the dialog's filter. Any other extension is
				// treated as a picture file.
				if (!String.Equals(ext, ".Gfx_Unit", StringComparison.OrdinalIgnoreCase)) { // Graphics file
					// The range boxes and the save button are enabled here; UpdateNbOfFrames later
					// copies the save button's state onto the others.
					this.comboBoxFrameFilter.Enabled = this.numericUpDownFrom.Enabled = this.numericUpDownTo.Enabled =  this.buttonSavePackage.Enabled = true;
					this.animation = new UnitAnimationBuilder();
					((UnitAnimationBuilder)this.animation).SetPictureFile(filename);
					// The new animation takes the colour, colour mode and scale that the form shows.
					animation.UnitColor = buttonColor.BackColor;
					// Maps the checked radio button to a colour mode, falling through to
					// NoFactionColor when neither of the first two is checked.
					animation.FactionColored = radioButtonFixedColor.Checked ? UnitAnimation.ColorMode.FixedColor : radioButtonFactionColor.Checked ? UnitAnimation.ColorMode.FactionColor : UnitAnimation.ColorMode.NoFactionColor;
					animation.ZoomFactor = (UInt16)numericUpDownScale.Value;
					// The animation branch switches this combo to Simple and clears it, so a
					// picture file restores the pick-list style before it is refilled.
					this.comboBoxNbFrames.DropDownStyle = ComboBoxStyle.DropDownList;
					this.comboBoxNbFrames.BackColor	  = SystemColors.Window;
					((UnitAnimationBuilder)animation).PossibleNfOfFrames(ref comboBoxNbFrames);
					// The assignment's value (25) feeds both the track bar and the animation, so
					// the two start in agreement.
					animation.FPS =(ushort)(this.trackBarSpeed.Value = 25);
					this.labelSpeed.Text = this.trackBarSpeed.Value.ToString()+" FPS";

					// If the box was checked, clearing it raises checkBoxRotation_CheckedChanged,
					// which writes false into the new animation.
					this.checkBoxRotation.Checked = false;

					this.textBoxName.Text = "";
					this.textBoxVersion.Text = "";
					this.textBoxAuthor.Text = "";
					this.textBoxDescription.Text = "";
					this.textBoxCredits.Text = "";
				}
				else { // Animation file
					this.comboBoxFrameFilter.Enabled = this.numericUpDownFrom.Enabled = this.numericUpDownTo.Enabled =  this.buttonSavePackage.Enabled = true;
					this.animation = new UnitAnimation();
					this.animation.Load(filename);

					// Centre and zoom are copied first because the control updates below raise
					// handlers that write back into `animation`; for example, a lower scale
					// Maximum in UpdateNbOfFrames clamps the scale value and overwrites
					// ZoomFactor.
					Point center;
					UInt16 zoom;
					center = animation.Center;
					zoom = animation.ZoomFactor;

					// A loaded animation has a fixed frame count, so the combo only displays it as
					// text and offers no items to pick.
					this.comboBoxNbFrames.DropDownStyle = ComboBoxStyle.Simple;
					this.comboBoxNbFrames.Items.Clear();
					this.comboBoxNbFrames.BackColor	  = SystemColors.Info;
					this.comboBoxNbFrames.Text = animation.NumberOfFrames.ToString();
					// Called directly because filling the text raises no SelectedIndexChanged.
					UpdateNbOfFrames();

					// TrackBar throws unless the stored FPS lies within its 1–50 range.
					this.trackBarSpeed.Value = animation.FPS;
					this.labelSpeed.Text = this.trackBarSpeed.Value.ToString()+" FPS";

					buttonColor.BackColor = animation.UnitColor;
					buttonColor.ForeColor = Drawing.ColorLibrary.Invert(buttonColor.BackColor);
					if (animation.FactionColored == UnitAnimation.ColorMode.FactionColor) {
						this.radioButtonFactionColor.Checked = true;
					}
					else if (animation.FactionColored == UnitAnimation.ColorMode.FixedColor ) {
						this.radioButtonFixedColor.Checked = true;
					}
					else if (animation.FactionColored == UnitAnimation.ColorMode.NoFactionColor ) {
						this.radioButtonNoFactionColor.Checked = true;
					}

					// Restores the values saved before the control updates; setting them raises
					// the centre and scale handlers, which write them into the animation again.
					numericUpDownCenterX.Value = center.X;
					numericUpDownCenterY.Value = center.Y;
					numericUpDownScale.Value = zoom;

					this.checkBoxRotation.Checked = animation.Rotation;

					this.textBoxName.Text = animation.Name;
					this.textBoxVersion.Text = animation.Version;
					this.textBoxAuthor.Text = animation.Author;
					this.textBoxDescription.Text = animation.Description;
					this.textBoxCredits.Text = animation.Credits;		
				}

				// If the index actually changes, this raises
				// comboBoxFrameFilter_SelectedIndexChanged; the explicit UpdateFrames call still
				// resets the ranges when it was already 0.
				this.comboBoxFrameFilter.SelectedIndex = 0;
				UpdateFrames();
			}
			else {
				this.comboBoxNbFrames.Enabled = false;
				this.comboBoxFrameFilter.Enabled = false;
			}
		}

		private void comboBoxNbFrames_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The combo's items must be boxed int values, since this unboxing cast accepts nothing
			// else.
			this.animation.NumberOfFrames = (UInt16)(int)comboBoxNbFrames.SelectedItem; 
			this.UpdateNbOfFrames();
		}

		/// <summary>
		/// Refreshes size fields and range limits after the frame count changes; nothing happens
		/// while the count is 0.
		/// </summary>
		private void UpdateNbOfFrames() {
			if (this.animation.NumberOfFrames == 0) 
				return;

			this.comboBoxFrameFilter.SelectedIndex = 0;
			// The range controls follow the save button's enabled state.
			this.comboBoxFrameFilter.Enabled = this.numericUpDownFrom.Enabled = this.numericUpDownTo.Enabled = this.buttonSavePackage.Enabled;
			this.UpdateFrames();

			this.textBoxHeight.Text = animation.FrameSize.Height.ToString();
			this.textBoxWidth.Text = animation.FrameSize.Width.ToString();
			// The largest scale that keeps the frame inside the 300-pixel preview: a 120×80 frame
			// gives 250 and 375, so the maximum becomes 250 %.
			int zoomWidth = (int)((double)300 / animation.FrameSize.Width * 100);
			int zoomHeight = (int)((double)300 / animation.FrameSize.Height * 100);
			this.numericUpDownScale.Maximum = zoomWidth > zoomHeight ? zoomHeight : zoomWidth;
			// Centre limits come from InitialFrameSize, not FrameSize.
			this.numericUpDownCenterX.Maximum = animation.InitialFrameSize.Width;
			this.numericUpDownCenterY.Maximum = animation.InitialFrameSize.Height;

			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void comboBox1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The previous bitmap is disposed before a new one replaces it.
			if (background != null) {
				this.background.Dispose();
				this.background = null;
			}

			// The item text builds the file name, e.g. "grass" opens ./gfx/icones/bg_grass.bmp
			// relative to the current directory; the Bitmap constructor throws if it is missing.
			if (this.comboBoxBackground.SelectedIndex > 0)
				this.background = new Bitmap("./gfx/icones/bg_"+this.comboBoxBackground.Text+".bmp");

			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void trackBarFrames_Scroll(object sender, System.EventArgs e)
		{
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void trackBar1_Scroll(object sender, System.EventArgs e)
		{
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void checkBoxAnimate_CheckedChanged(object sender, System.EventArgs e)
		{
			// The timer runs only while the box is checked; each tick may advance the frame.
			if (checkBoxAnimate.Checked)
				this.timerAnimation.Start();
			else
				this.timerAnimation.Stop();
		}

		private void timerAnimation_Tick(object sender, System.EventArgs e)
		{
			if (trackBarSpeed.Value == 0)
				return;

			// With the 20 ms interval there are 50 ticks per second. At 25 FPS a frame advances
			// every 2 ticks, and at 7 FPS every 7 ticks. Any speed above 25 divides down to 1
			// tick, so the preview never exceeds 50 frames per second.
			int TickPerSecond = 1000/timerAnimation.Interval;
			int RefreshTime = TickPerSecond/trackBarSpeed.Value;
			TickCounter++;
			if (TickCounter < RefreshTime)
				return;
			TickCounter = 0;

			// Reaching the end of the range wraps back to its start.
			if (trackBarFrames.Value == trackBarFrames.Maximum) {
				trackBarFrames.Value = trackBarFrames.Minimum;
			}
			else {
				int val = trackBarFrames.Value + 1;
				// The offset counts from the From value, so the skipping pattern is aligned to the
				// range start, not to frame 0.
				int offset = (int)(val - numericUpDownFrom.Value);

				// filter
				if (this.comboBoxFrameFilter.SelectedIndex + 1 == 2) {
					// Every second frame: from an even offset, the step lands on an odd one and
					// skips once more; with From 0 and the bar at 2, val 3 has offset 3, so val
					// becomes 4.
					if (offset % (this.comboBoxFrameFilter.SelectedIndex+1) == 1)
						val = trackBarFrames.Value + 2;
				}
				else if (this.comboBoxFrameFilter.SelectedIndex + 1 == 3) {
					// Every third frame: offset remainder 1 jumps 3 and remainder 2 jumps 2; with
					// From 0 and the bar at 3, val 4 gives remainder 1, so val becomes 6.
					if (offset % (this.comboBoxFrameFilter.SelectedIndex+1) == 1)
						val = trackBarFrames.Value + 3;
					if (offset % (this.comboBoxFrameFilter.SelectedIndex+1) == 2)
						val = trackBarFrames.Value + 2;
				}
				
				// Clamping lands the last step on Maximum, so the next tick wraps instead of the
				// track bar throwing on an out-of-range value.
				if (val > trackBarFrames.Maximum)
					val = trackBarFrames.Maximum;

				trackBarFrames.Value = val;
			}

			this.pictureBoxAnimationPreview.Invalidate();		
		}

		private void pictureBoxAnimationPreview_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Clicking moves the centre only at 100 % scale, which is also when Paint enables the
			// centre boxes.
			if (this.numericUpDownScale.Value != 100) {
				return;
			}

			// The click's offset from the box centre (150,150) moves the unit's centre; a click at
			// (160,140) adds 10 to X and subtracts 10 from Y.
			int offsetX = e.X - pictureBoxAnimationPreview.Width/2;
			int offsetY = e.Y - pictureBoxAnimationPreview.Height/2;
			// Moves that would leave the centre boxes' ranges are ignored rather than clamped.
			if (animation.Center.X + offsetX > numericUpDownCenterX.Maximum || animation.Center.X + offsetX < numericUpDownCenterX.Minimum) 
				return;
			if (animation.Center.Y + offsetY > numericUpDownCenterY.Maximum || animation.Center.Y + offsetY < numericUpDownCenterY.Minimum) 
				return;

			// Only the animation changes here; the next Paint copies the new centre into the
			// numeric boxes.
			animation.Center = new Point(animation.Center.X + offsetX, animation.Center.Y + offsetY);
			pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownRefX_ValueChanged(object sender, System.EventArgs e)
		{
			// Only X changes; Y is kept from the current reference centre.
			this.animationReference.Center = new Point((int)this.numericUpDownRefX.Value, this.animationReference.Center.Y);
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownRefY_ValueChanged(object sender, System.EventArgs e)
		{
			this.animationReference.Center = new Point(this.animationReference.Center.X, (int)this.numericUpDownRefY.Value);
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownCenterX_ValueChanged(object sender, System.EventArgs e)
		{
			// Only X changes; Y is kept from the current animation centre.
			this.animation.Center = new Point((int)numericUpDownCenterX.Value, this.animation.Center.Y);
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownCenterY_ValueChanged(object sender, System.EventArgs e)
		{
			this.animation.Center = new Point(this.animation.Center.X, (int)numericUpDownCenterY.Value);
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void pictureBoxAnimationPreview_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Shows a forbidden cursor unless a click here would pass MouseDown's checks.
			this.pictureBoxAnimationPreview.Cursor = Cursors.No; 

			if (this.numericUpDownScale.Value != 100) {
				return;
			}

			// Same offset and range checks as in pictureBoxAnimationPreview_MouseDown, so the
			// cursor matches whether a click would be accepted.
			int offsetX = e.X - pictureBoxAnimationPreview.Width/2;
			int offsetY = e.Y - pictureBoxAnimationPreview.Height/2;
			if (animation.Center.X + offsetX > numericUpDownCenterX.Maximum || animation.Center.X + offsetX < numericUpDownCenterX.Minimum) 
				return;
			if (animation.Center.Y + offsetY > numericUpDownCenterY.Maximum || animation.Center.Y + offsetY < numericUpDownCenterY.Minimum) 
				return;

			this.pictureBoxAnimationPreview.Cursor = Cursors.Cross; 
		}

		private void trackBarSpeed_Scroll(object sender, System.EventArgs e)
		{
			this.labelSpeed.Text = this.trackBarSpeed.Value.ToString()+" FPS";
			// Only the stored FPS changes; the timer reads the track bar directly on each tick.
			this.animation.FPS = (UInt16)this.trackBarSpeed.Value;
		}

		private void buttonColor_Click(object sender, System.EventArgs e)
		{
			ColorDialog dlg = new ColorDialog();

			dlg.AllowFullOpen = true;
			dlg.ShowHelp = true;
			dlg.Color = buttonColor.BackColor;
			// The dialog result is ignored; on cancel dlg.Color still holds the colour it was
			// given, so the colour stays the same.
			dlg.ShowDialog();

			this.buttonColor.BackColor = dlg.Color;
			this.buttonColor.ForeColor = Drawing.ColorLibrary.Invert(buttonColor.BackColor);

			animation.UnitColor = this.buttonColor.BackColor;
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void radioButtonNoFactionColor_CheckedChanged(object sender, System.EventArgs e)
		{
			if (this.animation != null) {
				animation.FactionColored = UnitAnimation.ColorMode.NoFactionColor;
				this.pictureBoxAnimationPreview.Invalidate();		
			}

			// This mode uses no chosen colour, so the colour button is disabled; the other two
			// modes enable it again.
			this.buttonColor.Enabled = false;
		}

		private void radioButtonFixedColor_CheckedChanged(object sender, System.EventArgs e)
		{
			// The null check guards each mode handler; during InitializeComponent the designer may
			// check a radio button before the constructor creates `animation`.
			if (this.animation != null) {
				animation.FactionColored = UnitAnimation.ColorMode.FixedColor;
			}

			this.buttonColor.Enabled = true;
			this.pictureBoxAnimationPreview.Invalidate();		
		}

		private void radioButtonFactionColor_CheckedChanged(object sender, System.EventArgs e)
		{
			if (this.animation != null) {
				animation.FactionColored = UnitAnimation.ColorMode.FactionColor;
			}

			this.buttonColor.Enabled = true;
			this.pictureBoxAnimationPreview.Invalidate();		
		}

		private void numericUpDownScale_ValueChanged(object sender, System.EventArgs e)
		{
			// The decimal value is truncated to a whole percentage.
			this.animation.ZoomFactor = (UInt16)this.numericUpDownScale.Value;
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownScale_TextChanged(object sender, System.EventArgs e)
		{
			// Repaints while the user is typing, before the typed value is committed to Value.
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownScale_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Right-clicking resets the scale to 100 %, which raises
			// numericUpDownScale_ValueChanged.
			if (e.Button == MouseButtons.Right)
				this.numericUpDownScale.Value = 100;
		}

		private void pictureBoxOrientation_Click(object sender, System.EventArgs e)
		{
			// Paint reads CurrentOrientation on every repaint, so a repaint is enough to show the
			// chosen direction.
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void checkBoxFrame_CheckedChanged(object sender, System.EventArgs e)
		{
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void checkBoxTile_CheckedChanged(object sender, System.EventArgs e)
		{
			this.pictureBoxAnimationPreview.Invalidate();		
		}

		// Paint animation steps
		private void pictureBoxAnimationPreview_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Manually create drawing surface
			Bitmap buffer = new Bitmap(pictureBoxAnimationPreview.Width, pictureBoxAnimationPreview.Height);
			// Everything is drawn into an off-screen bitmap and copied to the screen once at the
			// end.
			Graphics drawSurface = Graphics.FromImage(buffer);

			// Clear/Fill drawing surface with background bitmap or plain color
			if (this.background != null)
				drawSurface.DrawImageUnscaled(this.background, 0, 0);
			else
				drawSurface.Clear(Color.LightGray);

			Pen pen = new Pen(Color.Red);
			// Draw tile
			if (checkBoxTile.Checked) {
				// Diamond 128 wide and 64 high with both diagonals, centred on (150,150), the
				// middle of the 300×300 box.
				Point left		= new Point(150-64,150);
				Point top		= new Point(150,150-32);
				Point right		= new Point(150+64,150);
				Point bottom	= new Point(150,150+32);
				drawSurface.DrawLine(pen, left, top);
				drawSurface.DrawLine(pen, top, right);
				drawSurface.DrawLine(pen, right, bottom);
				drawSurface.DrawLine(pen, bottom, left);
				drawSurface.DrawLine(pen, left, right);
				drawSurface.DrawLine(pen, top, bottom);
			}

			// draw unit reference
			if (animationReference != null && checkBoxReference.Checked) {
				Point center;
				// The reference always shows frame 0, drawn so that its centre falls on the box
				// centre.
				Bitmap frame = this.animationReference.GetFrame(this.pictureBoxOrientation.CurrentOrientation, 0, buttonColor.BackColor, out center);
				int x = 150 - center.X;
				int y = 150 - center.Y;

				if (frame != null) {
					drawSurface.DrawImage(frame, x,y, frame.Width, frame.Height);
					frame.Dispose();
				}
			}

			// Draw unit animation
			if (animation != null) {
				Point center;

				// Copying the centre back keeps the boxes in step after mouse clicks; if the value
				// differs, the centre handlers fire and trigger one more repaint.
				this.numericUpDownCenterX.Value = animation.Center.X;
				this.numericUpDownCenterY.Value = animation.Center.Y;

				ushort index = (ushort)this.trackBarFrames.Value;
				Bitmap frame = animation.GetFrame(this.pictureBoxOrientation.CurrentOrientation, index, buttonColor.BackColor, out center);
				// Shows the current index over the last index, e.g. "Frame 3 / 9" for ten frames.
				this.labelFrameNb.Text = "Frame "+index+" / "+(animation.NumberOfFrames-1);

				if (frame != null) {
					// Displayed size is the frame size times the scale percentage; a 64-pixel
					// width at 150 % shows 96.
					this.textBoxWidth.Text = ((int)((decimal) frame.Width * this.numericUpDownScale.Value /100)).ToString();
					this.textBoxHeight.Text = ((int)((decimal) frame.Height * this.numericUpDownScale.Value /100)).ToString();
					// The frame's centre point is placed on the box centre.
					int x = 150 - center.X;
					int y = 150 - center.Y;
					// Centre editing is allowed only at 100 %, matching the mouse handlers.
					if (this.numericUpDownScale.Value == 100) {
						this.numericUpDownCenterX.Enabled = this.numericUpDownCenterY.Enabled = true;
					}
					else {
						this.numericUpDownCenterX.Enabled = this.numericUpDownCenterY.Enabled = false;
					}

					// Draw frame
					drawSurface.DrawImage(frame, x,y,(int)((decimal) frame.Width * this.numericUpDownScale.Value /100),(int)((decimal) frame.Height * this.numericUpDownScale.Value /100) );
					if (this.checkBoxFrame.Checked) {
						// The pen is swapped for each colour, and each replaced pen is disposed;
						// the last one is released after drawing.
						pen.Dispose();
						pen = new Pen(Color.LightGreen);
						drawSurface.DrawRectangle(pen, x,y,(int)((decimal) frame.Width * this.numericUpDownScale.Value /100),(int)((decimal) frame.Height * this.numericUpDownScale.Value /100));
						pen.Dispose();
						pen = new Pen(Color.Green);
						// The green box outlines FrameSize placed at TopLeft relative to the
						// centre; with Center (40,50), TopLeft (10,20) and 100 % scale, it starts
						// at (120,120).
						x = 150 - (int)((decimal) (animation.Center.X - animation.TopLeft.X) * this.numericUpDownScale.Value /100);
						y = 150 - (int)((decimal) (animation.Center.Y - animation.TopLeft.Y) *this.numericUpDownScale.Value /100);
						drawSurface.DrawRectangle(pen, x,y,(int)((decimal) this.animation.FrameSize.Width * this.numericUpDownScale.Value /100),(int)((decimal) this.animation.FrameSize.Height *this.numericUpDownScale.Value /100));
					}
					frame.Dispose();
				} 
			}

			// Draw the plane
			e.Graphics.DrawImageUnscaled(buffer, 0, 0);
			pen.Dispose();
			drawSurface.Dispose();
			buffer.Dispose();
		}

		private void buttonCreatePackage_Click(object sender, System.EventArgs e)
		{
			// The metadata text boxes are copied in only at save time; typing in them changes
			// nothing before that.
			this.animation.Name = this.textBoxName.Text;
			this.animation.Version = this.textBoxVersion.Text;
			this.animation.Author = this.textBoxAuthor.Text;
			this.animation.Description = this.textBoxDescription.Text;
			this.animation.Credits = this.textBoxCredits.Text;

			// Saves the From–To range with a step of 1, 2 or 3, taken from the filter combo.
			this.animation.Save((UInt16)numericUpDownFrom.Value, (UInt16)numericUpDownTo.Value, (UInt16)(this.comboBoxFrameFilter.SelectedIndex+1));
		}

		private void comboBoxFrameFilter_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			this.UpdateFrames();
		}

		/// <summary>
		/// Resets the frame range to the whole animation and puts the track bar at its start;
		/// nothing happens while the count is 0.
		/// </summary>
		private void UpdateFrames() {
			if (animation.NumberOfFrames == 0)
				return;

			// Track bar ticks follow the filter step, one mark per frame shown.
			trackBarFrames.TickFrequency = this.comboBoxFrameFilter.SelectedIndex+1;
			if (trackBarFrames.Maximum < 0)
				trackBarFrames.Maximum = 0;

			// For ten frames this gives From 0–9 at 0 and To 0–9 at 9; setting these values raises
			// the From/To handlers, which also move the track bar limits.
			this.numericUpDownFrom.Maximum = animation.NumberOfFrames-1;
			this.numericUpDownFrom.Minimum = 0;
			this.numericUpDownFrom.Value = 0;

			this.numericUpDownTo.Maximum = animation.NumberOfFrames-1;
			this.numericUpDownTo.Minimum = 0;
			this.numericUpDownTo.Value = this.numericUpDownTo.Maximum;

			// The value is set to the old Minimum before Minimum is reset to From, which is 0
			// here.
			this.trackBarFrames.Maximum = (int)this.numericUpDownTo.Value;
			this.trackBarFrames.Value = trackBarFrames.Minimum;
			this.trackBarFrames.Minimum = (int)this.numericUpDownFrom.Value;
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownFrom_ValueChanged(object sender, System.EventArgs e)
		{
			this.trackBarFrames.Minimum = (int)this.numericUpDownFrom.Value;
			// To is raised before its Minimum, so To never drops below From.
			if (this.numericUpDownTo.Value < this.numericUpDownFrom.Value)
				this.numericUpDownTo.Value = this.numericUpDownFrom.Value;
			this.numericUpDownTo.Minimum = this.numericUpDownFrom.Value;
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void numericUpDownTo_ValueChanged(object sender, System.EventArgs e)
		{
			// The track bar stops at the new end of the range.
			this.trackBarFrames.Maximum = (int)this.numericUpDownTo.Value;
			this.pictureBoxAnimationPreview.Invalidate();
		}

		private void checkBoxRotation_CheckedChanged(object sender, System.EventArgs e)
		{
			// The checkbox state is stored in the animation and the preview is repainted.
			this.animation.Rotation = this.checkBoxRotation.Checked;
			this.pictureBoxAnimationPreview.Invalidate();
		}

		// Exports a storyboard of the animation
		private void buttonStoryboard_Click(object sender, System.EventArgs e)
		{
			// Uses the same range and step as the package save.
			this.animation.SaveStoryboard((UInt16)numericUpDownFrom.Value, (UInt16)numericUpDownTo.Value, (UInt16)(this.comboBoxFrameFilter.SelectedIndex+1));
		}

		// Exports a preview of the animation
		private void buttonPreview_Click(object sender, System.EventArgs e)
		{
			// Uses the same range and step as the package save.
			this.animation.SavePreview((UInt16)numericUpDownFrom.Value, (UInt16)numericUpDownTo.Value, (UInt16)(this.comboBoxFrameFilter.SelectedIndex+1));
		}

		private void checkBoxReference_CheckedChanged(object sender, System.EventArgs e)
		{
			// Paint checks this box before drawing the reference, so a repaint is enough.
			this.pictureBoxAnimationPreview.Invalidate();
		}
	}
}
