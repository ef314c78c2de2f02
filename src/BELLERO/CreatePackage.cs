/*
 * Splits a 256-colour GIF into a grid of equal tiles and stores each tile as a GIF entry in a zip
 * package. Each radio button handler records the grid size, tile size and package extension for
 * one kind of map graphic, then enables the file button, so a type is chosen before a file can be
 * picked. The click handler checks the picture's pixel format and dimensions against those fields
 * and crops every tile. It writes each tile to a temporary file, reads it back into the zip with
 * its own CRC, and deletes the temporary file.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.Checksum;
using BELLERO.Constants;

namespace BELLERO
{
	/// <summary>
	/// Description résumée de CreatePackage.
	/// </summary>
	public class CreatePackage : System.Windows.Forms.Form
	{
		private System.Windows.Forms.RadioButton radioButtonBackground;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.RadioButton radioButtonMountains;
		private System.Windows.Forms.RadioButton radioButtonVegetation;
		private System.Windows.Forms.RadioButton radioButtonHills;
		private System.Windows.Forms.Button buttonSelectFile;
		private System.Windows.Forms.RadioButton radioButtonRivers;
		private System.Windows.Forms.RadioButton radioButtonFarming;
		private System.Windows.Forms.RadioButton radioButtonRoads;
		private System.Windows.Forms.RadioButton radioButtonFortification;
		private System.Windows.Forms.RadioButton radioButton1;
		/// <summary>
		/// Variable nécessaire au concepteur.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Grid and tile sizes stay zero until a type button is checked; buttonSelectFile starts
		/// disabled and only those handlers enable it, so the click handler never sees these zeros.
		/// </summary>
		private ushort iLine = 0;
		private ushort iColumn = 0;
		private ushort iTileWidth = 0;
		private ushort iTileHeight = 0;
		/// <summary>
		/// Replaces the .gif extension of the chosen picture to name the package, so map.gif with
		/// the hills type becomes map.Gfx_Hill in the same folder.
		/// </summary>
		private string FileExtension = "";

		public CreatePackage()
		{
			//
			// Requis pour la prise en charge du Concepteur Windows Forms
			//
			InitializeComponent();
		}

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
		#region Code généré par le Concepteur Windows Form
		/// <summary>
		/// Méthode requise pour la prise en charge du concepteur - ne modifiez pas
		/// le contenu de cette méthode avec l'éditeur de code.
		/// </summary>
		private void InitializeComponent()
		{
			this.radioButtonBackground = new System.Windows.Forms.RadioButton();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.radioButtonFortification = new System.Windows.Forms.RadioButton();
			this.radioButtonRoads = new System.Windows.Forms.RadioButton();
			this.radioButtonFarming = new System.Windows.Forms.RadioButton();
			this.radioButtonRivers = new System.Windows.Forms.RadioButton();
			this.radioButtonHills = new System.Windows.Forms.RadioButton();
			this.radioButtonVegetation = new System.Windows.Forms.RadioButton();
			this.radioButtonMountains = new System.Windows.Forms.RadioButton();
			this.label2 = new System.Windows.Forms.Label();
			this.buttonSelectFile = new System.Windows.Forms.Button();
			this.radioButton1 = new System.Windows.Forms.RadioButton();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// radioButtonBackground
			// 
			this.radioButtonBackground.Location = new System.Drawing.Point(16, 16);
			this.radioButtonBackground.Name = "radioButtonBackground";
			this.radioButtonBackground.Size = new System.Drawing.Size(376, 24);
			this.radioButtonBackground.TabIndex = 0;
			this.radioButtonBackground.Text = "Terrain background : 9x9 tiles of 128x64 pixels, total 1152x576 pixels";
			this.radioButtonBackground.CheckedChanged += new System.EventHandler(this.radioButtonBackground_CheckedChanged);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.radioButton1,
																					this.radioButtonFortification,
																					this.radioButtonRoads,
																					this.radioButtonFarming,
																					this.radioButtonRivers,
																					this.radioButtonHills,
																					this.radioButtonVegetation,
																					this.radioButtonMountains,
																					this.radioButtonBackground});
			this.groupBox2.Location = new System.Drawing.Point(16, 72);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(408, 312);
			this.groupBox2.TabIndex = 2;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "File type";
			// 
			// radioButtonFortification
			// 
			this.radioButtonFortification.Location = new System.Drawing.Point(16, 200);
			this.radioButtonFortification.Name = "radioButtonFortification";
			this.radioButtonFortification.Size = new System.Drawing.Size(360, 24);
			this.radioButtonFortification.TabIndex = 7;
			this.radioButtonFortification.Text = "Fortification : 2x4 tiles of 128x82 pixels, total 256x326 pixels";
			this.radioButtonFortification.CheckedChanged += new System.EventHandler(this.radioButtonFortification_CheckedChanged);
			// 
			// radioButtonRoads
			// 
			this.radioButtonRoads.Location = new System.Drawing.Point(16, 176);
			this.radioButtonRoads.Name = "radioButtonRoads";
			this.radioButtonRoads.Size = new System.Drawing.Size(360, 24);
			this.radioButtonRoads.TabIndex = 6;
			this.radioButtonRoads.Text = "Roads : 16x16 tiles of 128x64 pixels, total 2048x1024 pixels";
			this.radioButtonRoads.CheckedChanged += new System.EventHandler(this.radioButtonRoads_CheckedChanged);
			// 
			// radioButtonFarming
			// 
			this.radioButtonFarming.Location = new System.Drawing.Point(16, 152);
			this.radioButtonFarming.Name = "radioButtonFarming";
			this.radioButtonFarming.Size = new System.Drawing.Size(360, 24);
			this.radioButtonFarming.TabIndex = 5;
			this.radioButtonFarming.Text = "Farming : 4x4 tiles of 128x64 pixels, total 512x256 pixels";
			this.radioButtonFarming.CheckedChanged += new System.EventHandler(this.radioButtonFarming_CheckedChanged);
			// 
			// radioButtonRivers
			// 
			this.radioButtonRivers.Location = new System.Drawing.Point(16, 112);
			this.radioButtonRivers.Name = "radioButtonRivers";
			this.radioButtonRivers.Size = new System.Drawing.Size(360, 24);
			this.radioButtonRivers.TabIndex = 4;
			this.radioButtonRivers.Text = "Rivers : 4x4 tiles of 128x64 pixels, total 512x256 pixels";
			this.radioButtonRivers.CheckedChanged += new System.EventHandler(this.radioButtonRivers_CheckedChanged);
			// 
			// radioButtonHills
			// 
			this.radioButtonHills.Location = new System.Drawing.Point(16, 88);
			this.radioButtonHills.Name = "radioButtonHills";
			this.radioButtonHills.Size = new System.Drawing.Size(360, 24);
			this.radioButtonHills.TabIndex = 3;
			this.radioButtonHills.Text = "Hills : 4x4 tiles of 128x72 pixels, total 512x288 pixels";
			this.radioButtonHills.CheckedChanged += new System.EventHandler(this.radioButtonHills_CheckedChanged);
			// 
			// radioButtonVegetation
			// 
			this.radioButtonVegetation.Location = new System.Drawing.Point(16, 64);
			this.radioButtonVegetation.Name = "radioButtonVegetation";
			this.radioButtonVegetation.Size = new System.Drawing.Size(360, 24);
			this.radioButtonVegetation.TabIndex = 2;
			this.radioButtonVegetation.Text = "Vegetation : 4x4 tiles of 128x88 pixels, total 512x352 pixels";
			this.radioButtonVegetation.CheckedChanged += new System.EventHandler(this.radioButtonVegetation_CheckedChanged);
			// 
			// radioButtonMountains
			// 
			this.radioButtonMountains.Location = new System.Drawing.Point(16, 40);
			this.radioButtonMountains.Name = "radioButtonMountains";
			this.radioButtonMountains.Size = new System.Drawing.Size(360, 24);
			this.radioButtonMountains.TabIndex = 1;
			this.radioButtonMountains.Text = "Mountains : 4x4 tiles of 128x88 pixels, total 512x352 pixels";
			this.radioButtonMountains.CheckedChanged += new System.EventHandler(this.radioButtonMountains_CheckedChanged);
			// 
			// label2
			// 
			this.label2.BackColor = System.Drawing.SystemColors.Info;
			this.label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.label2.Location = new System.Drawing.Point(32, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(368, 56);
			this.label2.TabIndex = 3;
			this.label2.Text = "This tool convert 256 colors gif into a graphical package usable by BELLERO. Warni" +
				"ng : only the format and size are checked, not the content.";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// buttonSelectFile
			// 
			this.buttonSelectFile.Enabled = false;
			this.buttonSelectFile.Location = new System.Drawing.Point(176, 408);
			this.buttonSelectFile.Name = "buttonSelectFile";
			this.buttonSelectFile.TabIndex = 4;
			this.buttonSelectFile.Text = "Select File...";
			this.buttonSelectFile.Click += new System.EventHandler(this.buttonSelectFile_Click);
			// 
			// radioButton1
			// 
			this.radioButton1.Location = new System.Drawing.Point(8, 240);
			this.radioButton1.Name = "radioButton1";
			this.radioButton1.Size = new System.Drawing.Size(360, 24);
			this.radioButton1.TabIndex = 8;
			this.radioButton1.Text = "Fortification : 2x4 tiles of 128x82 pixels, total 256x326 pixels";
			this.radioButton1.CheckedChanged += new System.EventHandler(this.radioButton1_CheckedChanged);
			// 
			// CreatePackage
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(440, 452);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.buttonSelectFile,
																		  this.label2,
																		  this.groupBox2});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CreatePackage";
			this.Text = "Create Map Graphics Package";
			this.groupBox2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void radioButtonBackground_CheckedChanged(object sender, System.EventArgs e)
		{
			// Background is the only 9-by-9 grid: the picture must be 9 tiles of the standard
			// width across and 9 of the standard height down.
			iLine = 9;
			iColumn = 9;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = CConstant_Value.TileHeight;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Terrain";

		}

		private void radioButtonMountains_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 4;
			iColumn = 4;
			iTileWidth = CConstant_Value.TileWidth;
			// Mountain and vegetation tiles are taller than the standard height, so both use 88
			// rows; a 4-by-4 grid therefore needs a picture 352 pixels high.
			iTileHeight = 88;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Mountain";
		}

		private void radioButtonVegetation_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 4;
			iColumn = 4;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = 88;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Vegetation";
		}

		private void radioButtonHills_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 4;
			iColumn = 4;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = 72;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Hill";
		}

		private void radioButtonRivers_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 4;
			iColumn = 4;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = CConstant_Value.TileHeight;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_River";
		}

		private void radioButtonFarming_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 4;
			iColumn = 4;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = CConstant_Value.TileHeight;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Farming";
		}

		private void radioButtonRoads_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 16;
			iColumn = 16;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = CConstant_Value.TileHeight;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Road";
		}

		private void radioButtonFortification_CheckedChanged(object sender, System.EventArgs e)
		{
			iLine = 4;
			iColumn = 2;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = 82;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Fortification";
		}

		/// <summary>
		/// Reads the picture and rejects it before any output file exists if it is not indexed
		/// 8-bit or not exactly the grid size, then builds the package.
		/// </summary>
		private void buttonSelectFile_Click(object sender, System.EventArgs e)
		{

			OpenFileDialog openB = new OpenFileDialog();
			openB.Filter = "Graphic file+(*.gif) | *.gif";
			openB.FilterIndex = 1;
			openB.RestoreDirectory = false;
			// Opens in the GFX\Terrain folder under the current working directory whatever type is
			// chosen.
			openB.InitialDirectory = Directory.GetCurrentDirectory() + @"\GFX\Terrain\";

			if(openB.ShowDialog()== DialogResult.OK)
			{
				//create CRC
				Crc32 crc = new Crc32();

				string sourceFile = openB.FileName;

				Bitmap imageT = new Bitmap(sourceFile);

				if(imageT.PixelFormat != System.Drawing.Imaging.PixelFormat.Format8bppIndexed)
				{
					MessageBox.Show(this,"The file must be 8 bytes per pixel indexed (i.e. 256 colors)","Error");
					imageT.Dispose();
					return;
				}

				// The ushort products are computed as int, so they cannot overflow. Example:
				// fortification gives 2 columns by 4 lines of 82 rows, so the picture must be 2
				// tile widths wide and 328 pixels high.
				if((imageT.Width != (iColumn*iTileWidth))||(imageT.Height != (iLine*iTileHeight)))
				{
					MessageBox.Show(this,"The size of the file doesn't match the selected type", "Error");
					imageT.Dispose();
					return;
				}

				//create package, once the picture is known to fit it
				ZipOutputStream package = new  ZipOutputStream(File.Create(Path.ChangeExtension(sourceFile,FileExtension)));
				package.SetLevel(6);

				// The outer loop walks columns and the inner one lines, so entries are added
				// column by column.
				for(ushort i=0;i<iColumn;i++)
				{
					for(ushort j=0;j<iLine;j++)
					{
						// Tile (i, j) starts at column i times the tile width and line j times the
						// tile height; for fortification, tile 1_3 starts 246 pixels down.
						Rectangle CropRect = new Rectangle(i*iTileWidth,j*iTileHeight,iTileWidth,iTileHeight);
						Bitmap CroppedImage = imageT.Clone(CropRect,imageT.PixelFormat);

						string name;
						// The temporary tile file sits next to the source and is named after it,
						// e.g. map_1_3.gif, so the picture's folder must be writable.
						name =System.IO.Directory.GetParent(sourceFile).FullName+Path.DirectorySeparatorChar;
						name+=Path.GetFileNameWithoutExtension(sourceFile)+"_"+i+"_"+j+".gif";

						CroppedImage.Save(name,imageT.RawFormat);
						CroppedImage.Dispose();

						// The tile is read back from disk so the entry holds the encoded GIF
						// bytes, whose length and CRC are set on the entry before it is written.
						FileStream fs = File.OpenRead(name);
						byte[] ffile = new byte[fs.Length];
						fs.Read(ffile, 0, ffile.Length);

						ZipEntry entry = new ZipEntry(i+"_"+j+".gif");
						entry.DateTime = System.DateTime.Now;
						entry.Size = fs.Length;
						fs.Close();
					
						// Reset clears the previous tile's checksum; without it each CRC would
						// also cover every earlier tile.
						crc.Reset();
						crc.Update(ffile);
						entry.Crc  = crc.Value;

						package.PutNextEntry(entry);
						package.Write(ffile, 0, ffile.Length);

						// Deleting the file once its bytes are in the zip leaves only the package
						// behind.
						System.IO.File.Delete(name);

					}
				}

				package.Finish();
				package.Close();
				// The source bitmap stays open through the loop because every tile is cloned from
				// it.
				imageT.Dispose();

				MessageBox.Show("Package created","Succes");

			}
		}

		/// <summary>
		/// This second fortification item makes the package that its label names.
		/// </summary>
		private void radioButton1_CheckedChanged(object sender, System.EventArgs e)
		{
			// Sets exactly the values of radioButtonFortification_CheckedChanged, so either button
			// yields the same package type.
			iLine = 4;
			iColumn = 2;
			iTileWidth = CConstant_Value.TileWidth;
			iTileHeight = 82;
			this.buttonSelectFile.Enabled = true;
			FileExtension = ".Gfx_Fortification";
		}
	}
}
