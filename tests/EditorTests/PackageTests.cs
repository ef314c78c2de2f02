/*
 * Drives the CreatePackage form as a user would. Create ticks a kind's radio button, queues a
 * file-dialog answer and an OK, then clicks the select-file button, which writes a package beside
 * the sheet with that kind's extension. The tests read the package back through a canvas, check
 * that a wrongly sized sheet writes nothing, or count the entries of the zip.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using BELLERO;
using BELLERO.Forms;
using BELLERO.Tile;
using ICSharpCode.SharpZipLib.Zip;
using Xunit;

namespace EditorTests
{
    public class PackageTests
    {
        [Fact]
        public void AHillPackageWrittenFromASheetIsReadByItsCanvas()
        {
            // 4x4 hills of 128x72, each of the palette entry 4 * column + row + 1.
            string sheet = Path.Combine(User.Folder(), "hills.gif");
            // Each 128x72 cell gets its own palette index, so a tile's centre shows which cell it
            // came from. For example, column 1, row 2 gives 4 * 1 + 2 + 1 = 7.
            User.Indexed(512, 288, (x, y) => 4 * (x / 128) + y / 72 + 1).Save(sheet, ImageFormat.Gif);
            Create("radioButtonHills", sheet);

            new ProgressWindow();
            CReliefCanvas canvas = new CReliefCanvas();
            canvas.SetPictureFile(Path.ChangeExtension(sheet, ".Gfx_Hill"));
            for (int column = 0; column < 4; column++)
                for (int row = 0; row < 4; row++)
                {
                    Assert.Equal(new Size(128, 72), canvas.TilesArray[row, column].Size);
                    // TilesArray is indexed [row, column], the opposite of the sheet's x, y order.
                    Assert.Equal(User.Entry(4 * column + row + 1).ToArgb(), canvas.TilesArray[row, column].GetPixel(64, 36).ToArgb());
                }
        }

        [Fact]
        public void ASheetOfAnotherKindsSizeWritesNoTile()
        {
            string sheet = Path.Combine(User.Folder(), "roads.gif");
            // This 512x288 sheet suits hills, so it does not fit the road kind.
            User.Indexed(512, 288, (x, y) => 1).Save(sheet, ImageFormat.Gif);
            Create("radioButtonRoads", sheet);

            // The size is checked before the package is made.
            Assert.False(File.Exists(Path.ChangeExtension(sheet, ".Gfx_Road")));
        }

        [Fact]
        public void TheSecondFortificationItemWritesAFortificationPackage()
        {
            // Its label, like the first one's: 2x4 tiles of 128x82.
            string sheet = Path.Combine(User.Folder(), "walls.gif");
            User.Indexed(256, 328, (x, y) => 1).Save(sheet, ImageFormat.Gif);
            Create("radioButton1", sheet);

            // The package is a zip whose entry count matches the tiles cut from the sheet.
            using (ZipFile package = new ZipFile(Path.ChangeExtension(sheet, ".Gfx_Fortification")))
                Assert.Equal(8, package.Count);
        }

        /// <summary>The kind is picked, then the sheet, and the message that follows is closed.</summary>
        static void Create(string kind, string sheet)
        {
            CreatePackage tool = new CreatePackage();
            tool.Show();
            User.Find<RadioButton>(tool, kind).Checked = true;
            // Both answers are queued before the click, because the dialog and the message it
            // opens run modally inside PerformClick.
            User.Expect(User.File(sheet), User.Ok);
            User.Find<Button>(tool, "buttonSelectFile").PerformClick();
            tool.Close();
        }
    }
}
