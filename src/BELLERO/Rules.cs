/*
 * Keeps static rules state shared by the whole program and loads rule sets. ItemDeleted and the
 * Deleted...Level fields record which 1-based level was removed for each improvement kind, with 0
 * meaning none; CSquare.CleanDeleted reads them to shift stored levels, and ResetDeleted clears
 * them. Load restores each rule table's defaults and then calls SetRules on each canvas array
 * while a progress window is shown.
 */
namespace BELLERO
{
    using BELLERO.Forms;
    using BELLERO.Tile;
    using System.Windows.Forms;

    public class Rules
    {
        /// <summary>
        /// Gate for CSquare.CleanDeleted; while false, the deleted levels are ignored.
        /// </summary>
        public static bool ItemDeleted;

        public static int DeletedFarmLevel;

        public static int DeletedRoadLevel;

        public static int DeletedFortificationLevel;

        public static int DeletedAirbaseLevel;

        public static int DeletedHarbourLevel;

        public static int DeletedColonyLevel;

        public static int DeletedFortressLevel;

        public static int DeletedMineLevel;

        public static int DeletedOutpostLevel;

        public static int DeletedPlateformLevel;

        public static bool Changed;
         
        /// <summary>
        /// Because the fields are static, constructing any instance clears the deletion state for
        /// all code.
        /// </summary>
        public Rules()
        {
            ResetDeleted();
        }

        public static void ResetDeleted()
        {
            ItemDeleted = false;
            DeletedFarmLevel = 0;
            DeletedRoadLevel = 0;
            DeletedFortificationLevel = 0;
            DeletedAirbaseLevel = 0;
            DeletedHarbourLevel = 0;
            DeletedColonyLevel = 0;
            DeletedFortressLevel = 0;
            DeletedMineLevel = 0;
            DeletedOutpostLevel = 0;
            DeletedPlateformLevel = 0;
        }

        public static void Load(string RulesName)
        {
            ProgressWindow window = new ProgressWindow();
            window.Show();
            Log log = new Log();
            // Only the exact name "<Built in rules>" loads anything; any other name shows the
            // window, reports the log and closes without changing the rules.
            if (RulesName == "<Built in rules>")
            {
                // Minimum and maximum of 0 give the shared progress bar an empty range for this
                // load.
                ProgressWindow.progressBar.Minimum = 0;
                ProgressWindow.progressBar.Maximum = 0;
                LandscapeGraphics.Default();
                FarmingRules.Default();
                RoadRules.Default();
                FortificationRules.Default();
                BuildingRules.Default();
                // All Default calls run first, so every SetRules call below runs once the rule
                // tables hold their defaults.
                CFarmingCanvasArray.SetRules();
                CFortificationCanvasArray.SetRules();
                CBuildingCanvasArray.SetRules();
                CRoadCanvasArray.SetRules();
                CBackgroundCanvasArray.SetRules();
                CReliefCanvasArray.SetRules();
                CRiverCanvasArray.SetRules();
                CVisibilityCanvasArray.SetRules();
            }
            // Runs for every rules name, after which the progress window is disposed.
            log.ShowError();
            window.Dispose();
        }
    }
}
