using System;
using System.IO;
using System.Reflection;
using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;

/// <summary>
/// One game window shared by the flight, mission, travel and achievement tests. Each test starts
/// from fresh game data, the way the game rebuilds it on its way back to the title, and steps the
/// game's own Update 16 ms at a time with keys put into MonoGame's keyboard state.
/// </summary>
static class Play
{
    static readonly MethodInfo LoadContent = typeof(Main).GetMethod("LoadContent", BindingFlags.NonPublic | BindingFlags.Instance);
    static Main game;
    static TimeSpan total;

    /// <summary>The storage stand-in's folder for the game's container.</summary>
    public static readonly string Saves = Path.Combine(Path.GetTempPath(), "GameTests", "SavedGames", "SentientStarSaga");

    public static Main Game
    {
        get
        {
            if (game == null)
            {
                GameDriver.UseShippedData();
                game = new Main();
                game.RunOneFrame();
            }
            return game;
        }
    }

    /// <summary>
    /// Fresh game data, then a launch into the given sector (the start sector by default) with the
    /// named mission active, past the camera's zoom-in and with no scene showing.
    /// </summary>
    public static Main Start(string mission = null, int x = 0, int y = 1)
    {
        LoadContent.Invoke(Game, null);
        Main.difficulty = 1f;
        if (mission != null)
            game.missions[game.GetMission(mission)].isActive = true;
        game.galaxy.pos = new Point(x, y);
        game.Launch(Vector3.Zero, 2);
        game.scene = new Scene();
        Frames(100);
        return game;
    }

    /// <summary>Holds the given keys down, and no others.</summary>
    public static void Hold(params Keys[] keys)
    {
        GameDriver.Keep(keys);
    }

    public static void Frames(int count, params Keys[] keys)
    {
        Hold(keys);
        for (int i = 0; i < count; i++)
        {
            total += TimeSpan.FromMilliseconds(16);
            GameDriver.Update(game, total, 16);
        }
        Hold();
    }
}
