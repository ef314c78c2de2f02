using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using BELLERO.Forms;
using BELLERO.Units;
using Xunit;

namespace EditorTests
{
    public class AnimationTests
    {
        /// <summary>
        /// A sheet of 3 frames by 8 orientations in cells of 20x30, 1-pixel separators between:
        /// in the cell of orientation o and frame f, a box of 5 x (6 + o) at (2 + f, 3 + o) of the
        /// palette entry inside(o, f, x, y) at x, y in the box, the rest of the cell transparent (255).
        /// </summary>
        static Bitmap Sheet(Func<int, int, int, int, int> inside)
        {
            return User.Indexed(3 * 21 + 1, 8 * 31 + 1, (x, y) =>
            {
                int f = (x - 1) / 21, o = (y - 1) / 31, cellX = (x - 1) % 21, cellY = (y - 1) % 31;
                if (x == 0 || y == 0 || cellX == 20 || cellY == 30)
                    return 0;
                bool box = cellX >= 2 + f && cellX < 7 + f && cellY >= 3 + o && cellY < 9 + 2 * o;
                return box ? inside(o, f, cellX - 2 - f, cellY - 3 - o) : 255;
            });
        }

        [Fact]
        public void ASheetCutIntoFramesIsSavedAndLoadedBackEqual()
        {
            string folder = User.Folder(), sheet = Path.Combine(folder, "tank.bmp"), saved = Path.Combine(folder, "tank.Gfx_Unit");
            Sheet((o, f, x, y) => 10 * o + f + 1).Save(sheet, ImageFormat.Bmp);
            CAnimationEditor editor = new CAnimationEditor();
            editor.Show();
            User.Expect(User.File(sheet));
            typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(User.Find<TextBox>(editor, "textBoxDefaultFilepath"), new object[] { EventArgs.Empty });
            User.Find<ComboBox>(editor, "comboBoxNbFrames").SelectedItem = 3;
            User.Find<TextBox>(editor, "textBoxName").Text = "Tank";
            User.Expect(User.File(saved), User.Ok);
            User.Find<Button>(editor, "buttonSavePackage").PerformClick();
            editor.Close();

            UnitAnimation tank = new UnitAnimation();
            Assert.True(tank.Load(saved));
            Assert.Equal("Tank", tank.Name);
            // The colour mode and scale that the form showed.
            Assert.Equal(UnitAnimation.ColorMode.FactionColor, tank.FactionColored);
            Assert.Equal(100, tank.ZoomFactor);
            Assert.Equal(3, tank.NumberOfFrames);
            Assert.Equal(new Size(20, 30), tank.InitialFrameSize);
            Assert.Equal(new Rectangle(2, 3, 7, 20), new Rectangle(tank.TopLeft, tank.FrameSize));
            for (int o = 0; o < 8; o++)
                for (ushort f = 0; f < 3; f++)
                {
                    Point center;
                    Bitmap frame = tank.GetFrame((UnitAnimation.Orientation)o, f, Color.Blue, out center);
                    Assert.Equal(new Size(5, 6 + o), frame.Size);
                    Assert.Equal(new Point(tank.Center.X - 2 - f, tank.Center.Y - 3 - o), center);
                    Assert.Equal(User.Entry(10 * o + f + 1).ToArgb(), frame.GetPixel(4, 5).ToArgb());
                }
        }

        [Fact]
        public void AStoryboardPutsEachFrameInItsCell()
        {
            // Saved from the sheet's folder into one whose name begins with that folder's name.
            string folder = User.Folder(), sheet = Path.Combine(folder, "tank.bmp"), storyboard = Path.Combine(folder + "-boards", "storyboard.bmp");
            Sheet((o, f, x, y) => 10 * o + f + 1).Save(sheet, ImageFormat.Bmp);
            Directory.CreateDirectory(folder + "-boards");
            Directory.SetCurrentDirectory(folder);
            UnitAnimationBuilder tank = new UnitAnimationBuilder();
            tank.SetPictureFile(sheet);
            tank.NumberOfFrames = 3;
            tank.ZoomFactor = 100;
            User.Expect(User.File(storyboard), User.Ok);
            tank.SaveStoryboard(0, 2, 1);

            // Cells of the smallest total frame (7x20) and 4 by 2 pixels more, 1-pixel lines between;
            // the last frame lies 2 right and 7 down in it, on the colour of entry 255.
            Bitmap picture = new Bitmap(storyboard);
            Assert.Equal(new Size(3 * 12 + 1, 8 * 23 + 1), picture.Size);
            Assert.Equal(User.Entry(255).ToArgb(), picture.GetPixel(2 * 12 + 2, 7 * 23 + 6).ToArgb());
            Assert.Equal(User.Entry(73).ToArgb(), picture.GetPixel(2 * 12 + 2, 7 * 23 + 7).ToArgb());
        }

        [Fact]
        public void FramesAreColouredByTheColourMode()
        {
            string sheet = Path.Combine(User.Folder(), "unit.bmp");
            // Frame 0 of the faction colour's brightest entry with a transparent hole at (1, 0),
            // frame 1 of its darkest, frame 2 of smoke.
            Sheet((o, f, x, y) => x == 1 && y == 0 ? 255 : new[] { 223, 208, 224 }[f]).Save(sheet, ImageFormat.Bmp);
            UnitAnimationBuilder unit = new UnitAnimationBuilder();
            unit.SetPictureFile(sheet);
            unit.NumberOfFrames = 3;
            unit.UnitColor = Color.Red;
            Point center;
            Func<ushort, Color> pixel = frame => unit.GetFrame(UnitAnimation.Orientation.N, frame, Color.FromArgb(0, 160, 0), out center).GetPixel(0, 1);

            unit.FactionColored = UnitAnimation.ColorMode.NoFactionColor;
            Assert.Equal(User.Entry(223).ToArgb(), pixel(0).ToArgb());
            unit.FactionColored = UnitAnimation.ColorMode.FixedColor;
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), pixel(0).ToArgb());
            Assert.Equal(Color.FromArgb(15, 0, 0).ToArgb(), pixel(1).ToArgb());
            unit.FactionColored = UnitAnimation.ColorMode.FactionColor;
            Assert.Equal(Color.FromArgb(0, 160, 0).ToArgb(), pixel(0).ToArgb());
            Assert.Equal(200, pixel(2).A);
            Assert.Equal(0, unit.GetFrame(UnitAnimation.Orientation.N, 0, Color.Blue, out center).GetPixel(1, 0).A);
            Assert.Null(unit.GetFrame(UnitAnimation.Orientation.N, 3, Color.Blue, out center));
        }
    }
}
