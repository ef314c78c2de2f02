/*
 * Plays a game started through Play until the Merchant achievement unlocks, and checks the pop-up
 * text. It then saves every achievement into files under Play.Saves and loads them back. The
 * second test deletes one achievement's file before loading and checks that another still loads
 * unlocked.
 */
using System.IO;
using System.Reflection;
using GartaTix;
using Microsoft.Xna.Framework.Storage;
using StarCrossII;
using Xunit;

public class AchievementTests
{
    [Fact]
    public void ProgressUnlocksWithAPopUpAndTheSavedFilesBringItBack()
    {
        Main game = Play.Start("Secret Mission");
        Achievement merchant = game.achievementHandler.GetAchievement("Merchant", game.achievements);
        // Left 1000 short of the goal. One frame leaves it locked, and only after every ship's
        // armor is set to 0 do two more frames unlock it.
        merchant.variable = merchant.variableGoal - 1000;
        Play.Frames(1);
        Assert.False(merchant.isUnlocked);
        game.map.ships.ForEach(e => e.armor = 0);
        Play.Frames(2);
        Assert.True(merchant.isUnlocked);
        // The pop-up is the handler's private counter field, read by reflection.
        object popUp = typeof(AchievementHandler).GetField("counter", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(game.achievementHandler);
        Assert.Equal("Merchant Unlocked!", ((AdventureRpg.Counter)popUp).value);

        StorageContainer container = null;
        game.achievementHandler.Save(game.deviceManager, ref container, game.achievements);
        // Each achievement's file holds two lines: the unlocked flag, then a count.
        Assert.Equal(new[] { "True", "10000" }, File.ReadAllLines(Path.Combine(Play.Saves, "SentientStarSaga/Data/SavedGames/Achievements/Merchant.tea")));
        // LoadAchievements is called before Load, so the unlocked states checked next come from
        // the saved files.
        game.LoadAchievements();
        game.achievementHandler.Load(game.deviceManager, ref container, game.achievements);
        Assert.True(game.achievementHandler.GetAchievement("Merchant", game.achievements).isUnlocked);
        Assert.False(game.achievementHandler.GetAchievement("Loan Shark", game.achievements).isUnlocked);
    }

    [Fact]
    public void AnAchievementWithoutASavedFileLeavesTheOthersToLoad()
    {
        Main game = Play.Game;
        game.achievementHandler.GetAchievement("Merchant", game.achievements).isUnlocked = true;
        StorageContainer container = null;
        game.achievementHandler.Save(game.deviceManager, ref container, game.achievements);
        // One achievement's file is removed so that Load meets a missing file among the others.
        File.Delete(Path.Combine(Play.Saves, "SentientStarSaga/Data/SavedGames/Achievements/Frayed Wires.tea"));
        game.LoadAchievements();
        game.achievementHandler.Load(game.deviceManager, ref container, game.achievements);
        Assert.True(game.achievementHandler.GetAchievement("Merchant", game.achievements).isUnlocked);
    }
}
