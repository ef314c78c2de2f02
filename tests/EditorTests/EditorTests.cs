using System;
using System.IO;
using System.Drawing;
using BELLERO;
using BELLERO.Forms;
using BELLERO.Map;
using BELLERO.Tile;
using BELLERO.WorldView;
using Xunit;

namespace EditorTests
{
    // The editor's forms need a display, and its backslash paths MONO_IOMAP=all: build.sh runs the
    // tests under Xvfb with it.
    public class EditorTests
    {
        public EditorTests()
        {
            // The graphics are copied beside the editor, which reads them from the working directory.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
        }

        [Fact]
        public void BuiltInRulesLoadAndANewMapIsDrawn()
        {
            Rules.Load("<Built in rules>");
            Assert.Empty(Log.listBoxError.Items);

            CWorldMap map = new CWorldMap();
            map.MapSize = MainWindow.NewMapSize;
            Bitmap screen = new Bitmap(640, 480);
            CWorldView view = new CWorldView(Graphics.FromImage(screen), new Rectangle(0, 0, 640, 480));
            view.SetMap(ref map);
            view.Render();

            // A new map is all sea; (256, 192) is the middle of the ground tile at view line 3,
            // column 4, drawn from the sea canvas.
            Bitmap sea = CBackgroundCanvasArray.backgroundCanvasArray[(int)CBackgroundCanvasArray.eIndex.SeaSeaSea].TilesArray[0, 0];
            Assert.Equal(sea.GetPixel(64, 32).ToArgb(), screen.GetPixel(256, 192).ToArgb());
        }
    }
}
