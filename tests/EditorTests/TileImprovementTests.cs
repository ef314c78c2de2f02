/*
 * Deletes a farming level through the tile improvement editor, opened from the main window's menu,
 * and checks that the map is renumbered: the deleted level becomes 0 and higher levels drop by
 * one. A second test sets the Rules deletion fields by hand and calls CSquare.CleanDeleted. It
 * shows that each kind of improvement is renumbered only by its own deleted level.
 */
using System.Reflection;
using System.Windows.Forms;
using BELLERO;
using BELLERO.Map;
using Xunit;

namespace EditorTests
{
    public class TileImprovementTests
    {
        [Fact]
        public void ALevelDeletedInTheEditorIsCleanedFromTheMap()
        {
            User.Folder();
            MainWindow window = new MainWindow();
            window.Show();
            // The main window's map is a private field, read by reflection so the test holds the
            // same squares that the editor cleans.
            CWorldMap map = (CWorldMap)typeof(MainWindow).GetField("worldMap", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(window);
            map.SquareArray[0, 0].farmingLevel = 1;
            map.SquareArray[0, 1].farmingLevel = 2;
            map.SquareArray[0, 2].farmingLevel = 3;

            // On the farming tab, the second level is deleted, then the editor closed.
            User.Expect(editor =>
            {
                User.Find<TabControl>(editor, "tabControlImprovment").SelectedTab = User.Find<TabPage>(editor, "tabPageFarming");
                User.Find<ListBox>(editor, "listBoxFarmingLevels").SelectedIndex = 1;
                User.Find<Button>(editor, "buttonDeleteFarmingLevel").PerformClick();
                editor.Close();
            });
            ((MenuItem)typeof(MainWindow).GetField("menuItemTileImprovment", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(window)).PerformClick();
            window.Close();

            // Two levels remain after one was deleted, and ItemDeleted is false again once the
            // cleaning is done.
            Assert.Equal(2, FarmingRules.FarmingLevelArray.Count);
            Assert.Equal(new ushort[] { 1, 0, 2 }, new[] { map.SquareArray[0, 0].farmingLevel, map.SquareArray[0, 1].farmingLevel, map.SquareArray[0, 2].farmingLevel });
            Assert.False(Rules.ItemDeleted);
        }

        [Fact]
        public void CleaningRenumbersEachKindByItsOwnDeletedLevel()
        {
            CSquare square = new CSquare();
            square.roads = new ushort[] { 1, 2, 3, 0, 0, 0, 0, 0 };
            square.fortificationLevel = new ushort[] { 1, 2, 0, 0 };
            square.harbourLevel = 1;
            // The deletion marks are reset before and after, because the Rules fields are static
            // and shared with other tests.
            Rules.ResetDeleted();
            Rules.ItemDeleted = true;
            Rules.DeletedRoadLevel = 2;
            Rules.DeletedFortificationLevel = 1;

            square.CleanDeleted();
            Rules.ResetDeleted();

            // Road level 2 is removed, so 2 becomes 0 and 3 becomes 2. Fortification level 1 goes
            // to 0 and 2 goes to 1. The harbour level, with no deletion set, stays 1.
            Assert.Equal(new ushort[] { 1, 0, 2, 0, 0, 0, 0, 0 }, square.roads);
            Assert.Equal(new ushort[] { 0, 1, 0, 0 }, square.fortificationLevel);
            Assert.Equal(1, square.harbourLevel);
        }
    }
}
