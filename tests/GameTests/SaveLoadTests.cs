/*
 * Saves and loads game slots through the title and station menus, using GameDriver's key steps.
 * Save data lives in the temp folder, so Start builds a new Main while the files written by
 * earlier steps stay in place. Menu rows are picked by counting Down presses from the top: Open(8)
 * is Data Save, and three Downs reach slot 3. Other tests break the storage on purpose: a ship
 * missing from Data/, a half-written file, directories placed where files must go, or a file where
 * the storage folder should be. Each checks that the menus fall back instead of going on. Trial
 * mode is a static flag, so it is reset in a finally block.
 */
using System;
using System.IO;
using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using SpaceAdventure;
using Xunit;

/// <summary>
/// The GameDriver constructor wipes the temp save folder and starts a new game before every test.
/// </summary>
public class SaveLoadTests : GameDriver
{
    [Fact]
    public void SlotSavedAtTheStationLoadsFromTheTitleAfterARestartWithTheSameState()
    {
        DockAtSolStation();
        // Every field gets a value a fresh game would not have, so the reloaded game can be
        // checked field by field.
        game.system.credits = 4321;
        game.ships.Add(new Ship("Vanguard V-200"));
        game.ships[1].level = 3;
        game.storeShips[1].level = 3;
        game.system.selectedShip = "Vanguard V-200";
        game.mails[0].isRead = true;
        game.abilities[2].isBought = true;
        game.abilities[2].isEquipped = true;
        game.missions[game.GetMission("Sol Defence")].isActive = true;
        game.player.xp = 100;
        game.galaxy.warpDistance = 3;
        game.galaxy.hasExplored[5, 6] = true;
        game.menu.menuColor = new Color(10, 20, 30);
        Main.currentDifficulty = Main.CurrentDifficulty.Lancer;
        Main.difficulty = 1.5f;
        Vector3 docked = game.playerShip.pos;

        Open(8);
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Enter);
        Look();
        // The play time stored in the slot is recorded to compare with the loaded clock later.
        int playTime = game.system.saveFiles[3].hours_played;
        Assert.Equal(4321, game.system.saveFiles[3].credits);

        // currentDifficulty is static and survives the restart. Setting it to Rookie first shows
        // that the load itself restores Lancer.
        Main.currentDifficulty = Main.CurrentDifficulty.Rookie;
        Start();
        // Space leaves the start screen, and Down and Enter choose Load on the title.
        Press(Keys.Space, Keys.Down, Keys.Enter);
        Look();
        Assert.Equal(Title.CurrentState.Loading, game.title.currentState);
        // Slot 2 was never written, so its game time reads 0.
        Assert.Equal(0, game.system.saveFiles[2].gametime);
        Assert.Equal(4321, game.system.saveFiles[3].credits);
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Enter);

        Assert.Equal(Main.CurrentState.Menu, Main.currentState);
        Assert.Equal(playTime + 400, game.clock.hours);
        Assert.Equal(4321, game.system.credits);
        Assert.Equal(new[] { "Archon F-100", "Vanguard V-200" }, game.ships.ConvertAll(s => s.name));
        Assert.Equal(3, game.ships[1].level);
        Assert.Equal(3, game.storeShips[1].level);
        Assert.Equal("Vanguard V-200", game.playerShip.name);
        Assert.True(game.mails[0].isRead);
        Assert.True(game.abilities[2].isBought && game.abilities[2].isEquipped);
        Assert.False(game.abilities[0].isBought);
        // The Secret Mission was won before docking, so its VR flag has to come back from the
        // file.
        Assert.True(game.missions[game.GetMission("Secret Mission")].isVr);
        Assert.True(game.missions[game.GetMission("Sol Defence")].isActive);
        // 100 XP loads back as pilot level 5 with 2 action points.
        Assert.Equal(5, game.player.level);
        Assert.Equal(2, game.player.maxAp);
        Assert.Equal(1, game.player.sectorRanks[0]);
        // The save keeps the sector that the Secret Mission's ending moved the pilot to.
        Assert.Equal(new Point(18, 2), game.galaxy.pos);
        Assert.Equal(3, game.galaxy.warpDistance);
        Assert.True(game.galaxy.hasExplored[5, 6]);
        Assert.Equal(docked, game.playerShip.pos);
        Assert.Equal(new Color(10, 20, 30), game.menu.menuColor);
        Assert.Equal(Main.CurrentDifficulty.Lancer, Main.currentDifficulty);
        Assert.Equal("StationMenu", game.menu.texMainPath);
        Look();
    }

    [Fact]
    public void EmptySlotDoesNotLoadAndAFailedLoadFallsBackToTheTitle()
    {
        // A save whose ship is no longer in Data/: the launch after loading it fails.
        game.system.Save(1, ref game.container, null, game.menu, game.missions, game.ships, game.mails, game.storeShips, game.abilities,
            game.player, game.galaxy, game.playerShip, game.clock, new SpaceStation("Sol Station"));
        // With XDG_DATA_HOME pointing at the temp folder, LocalApplicationData resolves there on
        // Linux.
        string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "SavedGames", Main.storagePath, Main.storagePath, "SavedGames", "system_1.tea");
        string[] lines = File.ReadAllLines(file);
        // The eighth line of the save holds the ship's name.
        lines[7] = "Ghost Ship";
        File.WriteAllLines(file, lines);

        // Enter on the empty first slot leaves the title on its Loading screen.
        Press(Keys.Space, Keys.Down, Keys.Enter, Keys.Enter);
        Assert.Equal(Title.CurrentState.Loading, game.title.currentState);
        Assert.Equal(Main.CurrentState.Title, Main.currentState);

        // Slot 1 holds the ghost ship. Its launch fails, the title returns with its cursor at the
        // top, and the default ship is back.
        Press(Keys.Down, Keys.Enter);
        Look();
        Assert.Equal(Main.CurrentState.Title, Main.currentState);
        Assert.Equal(0, game.title.pos.Y);
        Assert.Equal("Archon F-100", game.ships[0].name);
        Look();

        // A partly written save: its reading stops halfway.
        lines[7] = "Archon F-100";
        // Only the first half of the lines remains, so reading stops partway through the save.
        File.WriteAllLines(file, lines[..(lines.Length / 2)]);
        Press(Keys.Down, Keys.Enter);
        Assert.Equal(Main.CurrentState.Title, Main.currentState);
    }

    [Fact]
    public void AFailedSaveSendsTheCursorBackToTheFirstSlot()
    {
        // Storage that can't write a medal's file, then one that can't write the slot's file.
        string medal = Path.Combine(Play.Saves, Main.storagePath, "Data/SavedGames/Achievements/Merchant.tea");
        Directory.CreateDirectory(medal);
        DockAtSolStation();
        Open(8);
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Enter);
        Assert.Equal(0, game.menu.pos[0].Y);

        Directory.Delete(medal);
        string slot = Path.Combine(Play.Saves, Main.storagePath, "SavedGames/system_3.tea");
        File.Delete(slot);
        // The slot file is replaced by a directory, so this time the slot write itself fails.
        Directory.CreateDirectory(slot);
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Enter);
        Assert.Equal(0, game.menu.pos[0].Y);
    }

    [Fact]
    public void LoadStaysOnTheTitleWhenTheStorageCannotBeRead()
    {
        // A file where the storage folder should be: no container opens.
        Directory.CreateDirectory(Path.GetDirectoryName(Play.Saves));
        // A plain file in place of the storage folder stops the container from opening.
        File.WriteAllText(Play.Saves, "");
        Press(Keys.Space, Keys.Down, Keys.Enter);
        Look();
        // The file is deleted before the assert, so a failure here still leaves the folder path
        // free.
        File.Delete(Play.Saves);
        Assert.Equal(Title.CurrentState.Hub, game.title.currentState);
    }

    [Fact]
    public void NewGamePlusIsUnlockedByTheStorysEndCreditsAndAcceptStartsWith250000Credits()
    {
        // Sol Defence, won and its ending Sol_2_ED read, rolls the end credits; after them the
        // station menu shows, New Game Plus unlocked, and Data Save stores the medal.
        DockAtSolStation();
        Open(1);
        // Six Downs reach Sol Defence on the last row. Enter briefs it, Enter activates it, and
        // Escape returns to the hub.
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Enter, Keys.Enter, Keys.Escape);
        // Row 3 launches the ship, and the steps that follow get past the camera's zoom-in.
        Open(3);
        for (int i = 0; i < 110; i++)
            Step(16);
        WinTheMission();
        Assert.Equal(Main.CurrentState.Credits, Main.currentState);
        // The win raises the warp distance to 8.
        Assert.Equal(8, game.galaxy.warpDistance);
        // Two 500 ms steps let the end credits run before Space closes them.
        Step(500);
        Step(500);
        Press(Keys.Space);
        Look();
        Assert.Equal(Main.CurrentState.Menu, Main.currentState);
        Assert.Equal(Menu.CurrentState.Hub, game.menu.currentState);
        Assert.True(game.achievementHandler.GetAchievement("New Game Plus", game.achievements).isUnlocked);
        Assert.True(game.achievementHandler.GetAchievement("For Freedom!", game.achievements).isUnlocked);
        Open(8);
        // Enter on the first slot saves, and with it the New Game Plus medal is written to disk.
        Press(Keys.Enter);

        Start();
        // After the restart, the medal on disk makes the title's first row open New Game Plus.
        Press(Keys.Space, Keys.Enter);
        Look();
        Assert.Equal(Title.CurrentState.NewGamePlus, game.title.currentState);
        Press(Keys.Enter, Keys.Enter, Keys.Enter);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        Assert.Equal(250000, game.system.credits);
    }

    [Fact]
    public void TrialModeKeepsTheLoadSlotsShut()
    {
        Press(Keys.Space, Keys.Down);
        // Enter is held through Keep, and the title's Update is called directly with 400 ms
        // elapsed, so that one update runs with trial mode switched on.
        Keep(Keys.Enter);
        Main.trialMode = true;
        try
        {
            game.title.Update(new GameTime(TimeSpan.Zero, TimeSpan.FromMilliseconds(400)), PlayerIndex.One, game.system, ref game.container,
                null, game.sound, game.achievementHandler, game.achievements);
        }
        finally
        {
            // The static flag is cleared even if Update throws, so later tests are not left in
            // trial mode.
            Main.trialMode = false;
        }
        Assert.Equal(Title.CurrentState.Hub, game.title.currentState);
    }
}
