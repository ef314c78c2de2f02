using System;
using System.IO;
using GartaTix;
using Microsoft.Xna.Framework.Input;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// Runs the game itself, frame by frame, in a real window (under Xvfb in CI) on the shipped Data/,
/// with keys put into MonoGame's keyboard state the way its SDL platform does.
/// </summary>
public class StartPathTests : GameDriver
{
    public StartPathTests()
    {
        Frames(3);
    }

    void Frames(int count, params Keys[] keys)
    {
        Keep(keys);
        for (int i = 0; i < count; i++)
            game.RunOneFrame();
    }

    /// <summary>Presses a key on the title once its click delay has run out.</summary>
    void Choose(Keys key)
    {
        Frames(25);
        Frames(1, key);
    }

    [Fact]
    public void NewGameStartsTheSecretMissionAndTheShipTurnsThrustsAndFires()
    {
        Assert.Equal(Main.CurrentState.Start, Main.currentState);
        Frames(1, Keys.Space);
        Assert.Equal(Main.CurrentState.Title, Main.currentState);

        Choose(Keys.Enter);
        Assert.Equal(SpaceAdventure.Title.CurrentState.SelectDifficulty, game.title.currentState);
        Choose(Keys.Enter);
        Assert.Equal(SpaceAdventure.Title.CurrentState.Tutorial, game.title.currentState);
        Assert.Equal(Main.CurrentDifficulty.Rookie, Main.currentDifficulty);
        Choose(Keys.Enter);

        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        Assert.True(game.missions[game.GetMission("Secret Mission")].isActive);
        Assert.Equal("Start", game.scene.handle);
        Assert.Equal(3, game.map.ships.Count);
        Assert.Equal("Archon F-100", game.playerShip.name);

        // The camera zooms in, then Space turns the scene's pages until it ends.
        Frames(110);
        for (int i = 0; i < 10 && game.scene.handle != null; i++)
            Frames(20, Keys.Space);
        Assert.Null(game.scene.handle);

        var rotation = game.playerShip.rotation;
        Frames(10, Keys.Left);
        Assert.NotEqual(rotation, game.playerShip.rotation);

        var pos = game.playerShip.pos;
        Frames(10, Keys.Up);
        Assert.True(game.playerShip.speed.Length() > 0);
        Assert.NotEqual(pos, game.playerShip.pos);

        Frames(30);
        int ammo = game.playerShip.weapons[0].ammo;
        Frames(1, Keys.Space);
        Assert.True(game.playerShip.weapons[0].ammo < ammo);
        Assert.NotEmpty(game.playerShip.weapons[0].bullets);
    }

    [Fact]
    public void CreditsScrollTheEndCreditsAndReturnToTheTitle()
    {
        Frames(1, Keys.Space);
        for (int i = 0; i < 3; i++)
            Choose(Keys.Down);
        Choose(Keys.Enter);

        Assert.Equal(Main.CurrentState.Credits, Main.currentState);
        Assert.Equal(File.ReadAllLines("Data/Credits/EndCredits.txt"), game.credits.lines);
        Frames(10);
        Assert.True(game.credits.pos < 0);

        Frames(60);
        Frames(1, Keys.Space);
        Assert.Equal(Main.CurrentState.Title, Main.currentState);
    }
}
