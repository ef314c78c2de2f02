/*
 * Loads the built-in rules from an empty folder and checks that the visible log window names a
 * graphics file that could not be opened.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BELLERO;
using BELLERO.Forms;
using Xunit;

namespace EditorTests
{
    public class LogTests
    {
        [Fact]
        public void TheLogListsTheFilesThatTheRulesCannotLoad()
        {
            // Started from a folder without the graphics: a message box, then the log.
            Directory.SetCurrentDirectory(User.Folder());
            // Queued before the load, so the message box that the load opens is answered with OK
            // from the idle loop.
            User.Expect(User.Ok);
            Rules.Load("<Built in rules>");

            Log log = Application.OpenForms.OfType<Log>().Single(form => form.Visible);
            Assert.Contains(@"Cannot open file.\GFX\Terrain\_DefaultSet\Roads\roads_minor.Gfx_Road", Log.listBoxError.Items.Cast<string>());
            log.Close();
        }
    }
}
