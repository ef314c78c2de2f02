using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using SpaceAdventure;
using Xunit;

/// <summary>
/// Drives the game's own Main on the shipped Data/ in a window: keys go into MonoGame's keyboard
/// state and Main.Update runs in steps of game time, a key held for 16 ms and let go for 400 ms,
/// which gets past the menus' click delays; Look draws one frame of the screen on show. Saves go
/// to a folder in the temp directory ($XDG_DATA_HOME), never to the user's own.
/// </summary>
public abstract class GameDriver
{
    static readonly MethodInfo SetKeys = typeof(Keyboard).GetMethod("SetKeys", BindingFlags.NonPublic | BindingFlags.Static);
    static readonly MethodInfo UpdateGame = typeof(Main).GetMethod("Update", BindingFlags.NonPublic | BindingFlags.Instance);
    // Every game started in the tests stays referenced until the process ends: MonoGame deletes
    // the GL objects of a collected game in the context of the game that runs then, so its own
    // textures go and it crashes.
    internal static readonly List<Game> Started = new List<Game>();
    protected Main game;
    TimeSpan total;

    protected GameDriver()
    {
        UseShippedData();
        Start();
    }

    /// <summary>Works in the game's folder, on its Data/, with saves in a fresh temp folder.</summary>
    internal static void UseShippedData()
    {
        string dir = AppContext.BaseDirectory;
        while (!Directory.Exists(Path.Combine(dir, "src/GartaTix/Data")))
            dir = Path.GetDirectoryName(dir);
        Directory.SetCurrentDirectory(Path.Combine(dir, "src/GartaTix"));
        string saves = Path.Combine(Path.GetTempPath(), "GameTests");
        if (Directory.Exists(saves))
            Directory.Delete(saves, true);
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", saves);
    }

    /// <summary>Starts the game as its player does; what was saved before stays on disk.</summary>
    protected void Start()
    {
        // Not disposed after the test: disposing a game shuts MonoGame's audio for the process.
        game = new Main();
        Started.Add(game);
        Look();
    }

    internal static void Keep(params Keys[] keys)
    {
        SetKeys.Invoke(null, new object[] { new List<Keys>(keys) });
    }

    protected void Step(int milliseconds, params Keys[] keys)
    {
        Keep(keys);
        total += TimeSpan.FromMilliseconds(milliseconds);
        Update(game, total, milliseconds);
    }

    /// <summary>Runs the game's own Update for a step of the given length ending at total.</summary>
    internal static void Update(Game game, TimeSpan total, int milliseconds)
    {
        UpdateGame.Invoke(game, new object[] { new GameTime(total, TimeSpan.FromMilliseconds(milliseconds)) });
    }

    /// <summary>Presses and lets go of each key in turn.</summary>
    protected void Press(params Keys[] keys)
    {
        foreach (Keys key in keys)
        {
            Step(16, key);
            Step(400);
        }
    }

    protected void Hold(Keys key, int steps)
    {
        for (int i = 0; i < steps; i++)
            Step(16, key);
        Step(400);
    }

    protected void Look()
    {
        Keep();
        game.RunOneFrame();
    }

    /// <summary>
    /// A new game on Rookie; the Secret Mission is won with Right Ctrl, which relaunches the ship
    /// on Sol after its ending scenes; put beside Sol Station, inside its dock sphere, the ship docks on A.
    /// </summary>
    protected void DockAtSolStation()
    {
        Press(Keys.Space, Keys.Enter, Keys.Enter, Keys.Enter);
        for (int i = 0; i < 110; i++)
            Step(16);
        for (int i = 0; i < 10 && game.scene.handle != null; i++)
            Press(Keys.Space);
        WinTheMission();
        game.playerShip.pos = game.map.spaceStation.pos + new Vector3(0, 0, 90);
        Step(16);
        Press(Keys.A);
        Assert.Equal(Main.CurrentState.Menu, Main.currentState);
        Assert.Equal("Sol Station", game.map.spaceStation.name);
    }

    /// <summary>Wins the active mission with Right Ctrl and reads its ending scenes with Space.</summary>
    protected void WinTheMission()
    {
        Step(16, Keys.RightControl);
        for (int i = 0; i < 30 && game.scene.handle != null; i++)
        {
            for (int j = 0; j < 10; j++)
                Step(16);
            Press(Keys.Space);
        }
    }

    /// <summary>Moves the hub cursor down to a row and opens it.</summary>
    protected void Open(int hubRow)
    {
        for (int i = 0; i < hubRow; i++)
            Press(Keys.Down);
        Press(Keys.Enter);
        Look();
    }
}

public class StationMenuTests : GameDriver
{
    Mission MissionNamed(string name) { return game.missions[game.GetMission(name)]; }

    [Fact]
    public void MailOpensWithItsVoiceScrollsAndStaysRead()
    {
        DockAtSolStation();
        Open(0);
        Assert.Equal(Menu.CurrentState.Mail, game.menu.currentState);

        Press(Keys.Enter);
        Look();
        Assert.Equal(1, game.menu.layer);
        Assert.Equal("Initiation", game.sound.briefing.Name);
        Assert.True(game.mails[0].isRead);
        Hold(Keys.Down, 20);
        Assert.Equal(50, game.mails[0].pos);

        Press(Keys.Escape);
        Assert.Equal(0, game.menu.layer);
        Assert.Null(game.sound.briefing);
        Press(Keys.Escape);
        Assert.Equal(Menu.CurrentState.Hub, game.menu.currentState);
        Assert.True(game.mails[0].isRead);
    }

    [Fact]
    public void MissionOfTheStationsSectorAndRankIsBriefedActivatedAndLaunched()
    {
        DockAtSolStation();
        foreach (Mission mission in game.missions)
            mission.seconds = 5000;
        Open(1);

        // Sector 0 at rank 1: Secret Mission, the four sorties and Sol Defence, the last row;
        // Outpost Patrol is in sector 1.
        Press(Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Down);
        Assert.Equal(5, game.menu.pos[0].Y);
        Press(Keys.Enter);
        Look();
        Assert.Equal("Sol Defence", game.menu.missionChoice);
        Assert.Equal("Defence Briefing", game.sound.briefing.Name);

        Press(Keys.Enter);
        Assert.True(MissionNamed("Sol Defence").isActive);
        Assert.False(MissionNamed("Secret Mission").isActive);
        Assert.Equal(0, MissionNamed("Sol Defence").seconds);
        Assert.Equal(5000, MissionNamed("Outpost Patrol").seconds);

        Press(Keys.Escape);
        Open(3);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        Assert.True(game.IsMissionMap(game.map.name));
        Assert.True(game.map.ships.FindAll(s => s.name == "Raider").Count >= 4);
    }

    [Fact]
    public void AStationSectorWithoutMissionsListsNoneAndEnterDoesNothing()
    {
        // As at a station of sector 2, where no mission is offered.
        DockAtSolStation();
        game.menu.sector = 2;
        Open(1);
        Press(Keys.Down, Keys.Enter);
        Look();
        Assert.Equal(0, game.menu.pos[0].Y);
        Assert.Equal(0, game.menu.layer);
        Assert.Null(game.menu.missionChoice);
    }

    [Fact]
    public void HangarShowsAShipAndEquipsItForTheNextLaunch()
    {
        DockAtSolStation();
        game.ships.Add(new Ship("Vanguard V-200"));
        game.LoadShips();
        Open(2);

        Press(Keys.Down, Keys.Enter);
        Look();
        Assert.Equal(1, game.menu.layer);
        Press(Keys.Enter, Keys.Enter);
        Assert.Equal("Vanguard V-200", game.system.selectedShip);

        Press(Keys.Escape);
        Open(3);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        Assert.Equal("Vanguard V-200", game.playerShip.name);
        Assert.Equal(game.map.spaceStation.pos + new Vector3(0, 0, 90), game.playerShip.pos);
    }

    [Fact]
    public void ShopSellsAShipForItsPriceAndUpgradesAnOwnedOneWithinThePilotsLevel()
    {
        DockAtSolStation();
        Open(4);

        // Vanguard V-200 costs 1200.
        game.system.credits = 1000;
        Press(Keys.Down, Keys.Enter, Keys.Enter);
        Look();
        Press(Keys.Enter);
        Assert.Single(game.ships);
        game.system.credits = 1300;
        Press(Keys.Enter);
        Assert.Equal(100, game.system.credits);
        Assert.Equal("Vanguard V-200", game.ships[1].name);

        // The Archon upgrade costs 1000 / 2 * 1.5 and needs a ship level under half the pilot's.
        game.system.credits = 5000;
        Press(Keys.Up, Keys.Enter, Keys.Enter);
        Look();
        Press(Keys.Enter);
        Assert.Equal(1, game.ships[0].level);
        game.player.level = 4;
        Press(Keys.Enter);
        Assert.Equal(2, game.storeShips[0].level);
        Assert.Equal(2, game.ships[0].level);
        Assert.Equal(4250, game.system.credits);
    }

    [Fact]
    public void TalentsAreBoughtForCreditsAndEquippedWithinActionPoints()
    {
        DockAtSolStation();
        Assert.Equal(1, game.player.maxAp);
        Open(5);

        Press(Keys.Enter);
        Look();
        Assert.Equal(1, game.menu.layer);
        Press(Keys.Enter);
        Assert.True(game.abilities[0].isBought);
        Assert.Equal(300, game.system.credits);

        game.abilities[1].isBought = true;
        Press(Keys.Enter, Keys.Down, Keys.Enter);
        Assert.True(game.abilities[0].isEquipped);
        Assert.False(game.abilities[1].isEquipped);
        Press(Keys.Up, Keys.Enter, Keys.Down, Keys.Enter);
        Assert.False(game.abilities[0].isEquipped);
        Assert.True(game.abilities[1].isEquipped);
        Assert.Equal(0, game.player.ap);
    }

    [Fact]
    public void MedalsListEveryAchievement()
    {
        DockAtSolStation();
        Open(6);
        Assert.Equal(Menu.CurrentState.Achievement, game.menu.currentState);
        Hold(Keys.Down, 300);
        Look();
        Assert.Equal(game.achievements.Count - 1, game.menu.pos[0].Y);
        Assert.True(game.achievementHandler.GetAchievement("Frayed Wires", game.achievements).isUnlocked);
        Press(Keys.Escape);
        Assert.Equal(Menu.CurrentState.Hub, game.menu.currentState);
    }

    [Fact]
    public void ConfigShowsTheControlsAndSetsDifficultyAndMenuColour()
    {
        DockAtSolStation();
        Open(7);

        Press(Keys.Down, Keys.Down, Keys.Enter);
        Look();
        Assert.Equal(0, game.menu.layer);

        Press(Keys.Down, Keys.Enter, Keys.Right);
        Assert.Equal(Main.CurrentDifficulty.Pilot, Main.currentDifficulty);
        Assert.Equal(1f, Main.difficulty);
        Press(Keys.Left, Keys.Left);
        Assert.Equal(Main.CurrentDifficulty.Lancer, Main.currentDifficulty);

        Press(Keys.Escape, Keys.Down, Keys.Enter, Keys.Right, Keys.Down, Keys.Right);
        Look();
        Assert.Equal(new Color(240, 5, 255), game.menu.menuColor);
    }

    [Fact]
    public void ScreenPositionKeysLeaveTheColourEditorOnItsRows()
    {
        DockAtSolStation();
        Open(7);
        Press(Keys.Enter);
        for (int i = 0; i < 12; i++)
            Press(Keys.Down);
        Press(Keys.Escape, Keys.Down, Keys.Down, Keys.Down, Keys.Down, Keys.Enter, Keys.Left);
        Look();
        Assert.Equal(new Color(230, 0, 255), game.menu.menuColor);
    }

    [Fact]
    public void ToTitleAndShutdownGoOnlyOnceConfirmed()
    {
        DockAtSolStation();
        Open(9);
        Assert.Equal(Menu.CurrentState.Exit, game.menu.currentState);
        Press(Keys.Escape);
        Assert.Equal(Menu.CurrentState.Hub, game.menu.currentState);
        Open(9);
        Press(Keys.Enter);
        Assert.Equal(Main.CurrentState.Title, Main.currentState);
        Look();

        DockAtSolStation();
        Open(10);
        Press(Keys.Enter);
        Assert.True((bool)typeof(Game).GetField("_shouldExit", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(game));
    }
}
