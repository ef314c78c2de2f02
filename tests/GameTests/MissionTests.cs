/*
 * Checks how missions are won and lost, what a win pays and saves, scene pages and the mission
 * clock, all through Play. Each test activates a mission by name and launches. It then forces the
 * outcome by zeroing armor, moving the ship onto waypoints or setting the clock field, and steps
 * frames so the game can react. Active returns the single active mission and throws if there is
 * none or more than one. Play.Start resets the data each time, so several scenarios can run one
 * after another in a single test.
 */
using System.IO;
using System.Linq;
using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

public class MissionTests
{
    static Mission Active(Main game) => game.missions.Single(m => m.isActive);

    [Fact]
    public void AWinPaysRaisesTheRankPlaysTheEndingAndAutosavesAndAReplayPaysHalf()
    {
        Main game = Play.Start("Secret Mission");
        Mission mission = Active(game);
        // The slot 0 file is deleted first, so the file read below can only come from this win's
        // autosave.
        string save = Path.Combine(Play.Saves, "SentientStarSaga/SavedGames/system_0.tea");
        if (File.Exists(save))
            File.Delete(save);
        int credits = game.system.credits;

        // Zeroed armor on every enemy wins the mission within one frame.
        game.map.ships.ForEach(e => e.armor = 0);
        Play.Frames(1);
        Assert.False(mission.isActive);
        Assert.True(mission.isVr);
        Assert.Equal(credits + 1000, game.system.credits);
        Assert.Equal(1, game.player.sectorRanks[0]);
        Assert.Equal("Sol_0_ED", game.scene.handle);
        // The fourth line of the save holds the credits.
        Assert.Equal((credits + 1000).ToString(), File.ReadAllLines(save)[3]);

        // The ending's last page moves the pilot to sector 18,2 and unlocks Frayed Wires.
        Play.Frames(20, Keys.Space);
        Play.Frames(1);
        Assert.Equal(new Point(18, 2), game.galaxy.pos);
        Assert.Equal("Stranded", game.scene.handle);
        Assert.True(game.achievementHandler.GetAchievement("Frayed Wires", game.achievements).isUnlocked);

        Play.Frames(100);
        Play.Frames(20, Keys.Space);
        Assert.True(game.scene.end);
        // Re-arming the mission and launching again replays it. This time it pays 500, half of the
        // first 1000, and raises the sector rank to 2.
        mission.isActive = true;
        game.Launch(Vector3.Zero, 0);
        Play.Frames(100);
        game.map.ships.ForEach(e => e.armor = 0);
        Play.Frames(1);
        Assert.Equal(credits + 1500, game.system.credits);
        Assert.Equal(2, game.player.sectorRanks[0]);
    }

    [Fact]
    public void EachMissionTypeIsWonByItsGoalAlone()
    {
        Main game = Play.Start("Relay Run", 17, 2);
        Assert.Equal(3, game.map.wayPoints.Count);
        // The loop runs over a copy, since the game may change the waypoint list while points are
        // reached.
        foreach (Waypoint point in game.map.wayPoints.ToList())
        {
            // The mission stays active before each point, so only the last point wins it.
            Assert.True(Active(game).isActive);
            game.playerShip.pos = point.pos + new Vector3(40, 0, -40);
            Play.Frames(2);
        }
        Assert.DoesNotContain(game.missions, m => m.isActive);

        game = Play.Start("Depot Strike", 18, 3);
        Assert.Equal(3, game.map.wayPoints.Count);
        // Destroying two of the three depots leaves the mission running with one waypoint left.
        game.map.wayPoints.Take(2).ToList().ForEach(w => w.target.armor = 0);
        Play.Frames(2);
        Assert.True(Active(game).isActive);
        Assert.Single(game.map.wayPoints);
        game.map.wayPoints[0].target.armor = 0;
        Play.Frames(2);
        Assert.DoesNotContain(game.missions, m => m.isActive);

        game = Play.Start("Chief Hunt");
        // Killing every escort while the boss lives is not enough to win.
        game.map.ships.Where(e => !e.isBoss).ToList().ForEach(e => e.armor = 0);
        Play.Frames(2);
        Assert.True(Active(game).isActive);
        game.map.ships.ForEach(e => e.armor = 0);
        Play.Frames(2);
        Assert.DoesNotContain(game.missions, m => m.isActive);

        game = Play.Start("Hold the Line");
        Mission hold = Active(game);
        // The field counts milliseconds, as the clock test shows. 59000 does not finish Hold the
        // Line, 61000 does, so its goal lies between them.
        hold.minutes = 59000;
        Play.Frames(2);
        Assert.True(hold.isActive);
        hold.minutes = 61000;
        Play.Frames(1);
        Assert.False(hold.isActive);
        // Surviving ends in Explore, not in a game over.
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
    }

    [Fact]
    public void EachFailureRuleEndsInGameOverAndEscapeGoesToTheTitle()
    {
        Main game = Play.Start("Relay Run", 17, 2);
        // 121000 ms is past Relay Run's limit, and passing it is a failure.
        Active(game).minutes = 121000;
        Play.Frames(1);
        Assert.Equal(Main.CurrentState.GameOver, Main.currentState);

        game = Play.Start("Chief Hunt");
        // Losing one of the two wingmen is survivable. Losing all of them is a game over.
        game.map.allyShips[0].armor = 0;
        Play.Frames(2);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        game.map.allyShips.ForEach(f => f.armor = 0);
        Play.Frames(2);
        Assert.Equal(Main.CurrentState.GameOver, Main.currentState);

        game = Play.Start("Hold the Line");
        // Hold the Line's boss ally is the one that must survive. Its loss alone ends the game.
        game.map.allyShips.Single(f => f.isBoss).armor = 0;
        Play.Frames(2);
        Assert.Equal(Main.CurrentState.GameOver, Main.currentState);

        Play.Frames(1, Keys.Escape);
        Assert.Equal(Main.CurrentState.Title, Main.currentState);
        Assert.DoesNotContain(game.missions, m => m.isActive);
    }

    [Fact]
    public void ASceneFileEndingInABlankLineShowsItsWholePages()
    {
        Main game = Play.Start();
        // The copy of Start gets an extra trailing newline. It is written where the Scene
        // constructor finds scenes by name, and deleted right after loading whether or not loading
        // throws.
        File.WriteAllText("Data/Scenes/Blank_Test.txt", File.ReadAllText("Data/Scenes/Start.txt") + "\n");
        try
        {
            game.scene = new Scene("Blank_Test");
        }
        finally
        {
            File.Delete("Data/Scenes/Blank_Test.txt");
        }
        Assert.Equal(new[] { "Captain Ralius", "Vance" }, game.scene.headers);
        // The scene must still run out within ten page turns, so the trailing blank line must not
        // leave a page that never ends.
        for (int i = 0; i < 10 && game.scene.handle != null; i++)
            Play.Frames(20, Keys.Space);
        Assert.Null(game.scene.handle);
    }

    [Fact]
    public void TheMissionClockCountsMillisecondsAndShowsMinutesAndSeconds()
    {
        _ = Play.Game;
        Mission mission = new Mission("Relay Run");
        GameTime half = new GameTime(default, System.TimeSpan.FromMilliseconds(500));
        // 130 steps of 500 ms make 65000 ms. A GameTime with no elapsed time only reads the clock:
        // "01:05", or 65 seconds.
        for (int i = 0; i < 130; i++)
            mission.UpdateTimer(half);
        Assert.Equal("01:05", mission.UpdateTimer(new GameTime()));
        Assert.Equal(65, mission.minutes / 1000);
    }

    [Fact]
    public void PauseResumesDeleteAbandonsAndArmorAtZeroIsGameOver()
    {
        Main game = Play.Start("Secret Mission");
        Play.Frames(1, Keys.Escape);
        Assert.Equal(Main.CurrentState.Pause, Main.currentState);
        Vector3 pos = game.map.ships[0].pos;
        Play.Frames(40);
        // Forty paused frames leave the enemy where it was, which proves the world is frozen.
        Assert.Equal(pos, game.map.ships[0].pos);
        Play.Frames(1, Keys.Escape);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);

        Play.Frames(40);
        Play.Frames(1, Keys.Escape);
        Play.Frames(40);
        // Pause followed by Delete abandons the mission as a game over.
        Play.Frames(1, Keys.Delete);
        Assert.Equal(Main.CurrentState.GameOver, Main.currentState);

        game = Play.Start();
        // Outside any mission, the player's armor reaching zero is also a game over.
        game.playerShip.armor = 0;
        Play.Frames(1);
        Assert.Equal(Main.CurrentState.GameOver, Main.currentState);
    }
}
