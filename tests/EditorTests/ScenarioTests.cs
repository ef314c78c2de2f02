/*
 * Saves a painted 32x20 map with MainWindow.SaveScenario, then changes the shared rules and opens
 * another map. OpenScenario then reads the file back. The test checks that the road levels and
 * CIsoLibrary.MapSize are restored, and that each square's ground, rivers, roads and visibility
 * match.
 */
using System;
using System.IO;
using System.Drawing;
using BELLERO;
using BELLERO.Constants;
using BELLERO.Map;
using Xunit;

namespace EditorTests
{
    // File > Save scenario and File > Open scenario in the main window call these two methods.
    public class ScenarioTests
    {
        [Fact]
        public void SavedScenarioReadsBackItsMapAndRules()
        {
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            Rules.Load("<Built in rules>");
            CWorldMap map = new CWorldMap();
            // The size differs from NewMapSize, so the map-size check can pass only if opening the
            // scenario sets it.
            map.MapSize = new Size(32, 20);
            map.SetBackground(1, new Point(10, 10), CSquare.eBackground.Tundra);
            map.SetRiver(new Point(10, 10), CSquare.eBorderPosition.SouthEast, CSquare.eRiver.MajorRiver, true);
            map.SetRoad(new Point(10, 10), new Point(10, 11), 3);
            map.SetVisibility(0, new Point(3, 3), CSquare.eVisibility.Unseen);
            string file = Path.Combine(Path.GetTempPath(), "EditorTests" + CConstant_String.FileExt_Scenario);
            MainWindow.SaveScenario(file, map);

            // Meanwhile another map is open and the rules have lost a road level.
            int roadLevels = RoadRules.RoadLevelArray.Count;
            RoadRules.RoadLevelArray.RemoveAt(0);
            // A new map of NewMapSize stands between save and open, so the size read back must
            // come from the file.
            new CWorldMap().MapSize = MainWindow.NewMapSize;
            CWorldMap read = MainWindow.OpenScenario(file);
            File.Delete(file);

            // The road level removed above is back, so opening the scenario restores the rules
            // saved with it.
            Assert.Equal(roadLevels, RoadRules.RoadLevelArray.Count);
            Assert.Equal(map.MapSize, CIsoLibrary.MapSize);
            for (int line = 0; line < 20; line++)
                for (int column = 0; column < 32; column++)
                {
                    CSquare saved = map.SquareArray[line, column], square = read.SquareArray[line, column];
                    Assert.Equal(saved.background, square.background);
                    Assert.Equal(saved.river, square.river);
                    Assert.Equal(saved.roads, square.roads);
                    Assert.Equal(saved.visibility, square.visibility);
                }
        }
    }
}
