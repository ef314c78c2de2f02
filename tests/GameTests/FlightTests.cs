/*
 * Drives flight and combat through the shared game held by Play. Each test either resets the game
 * data and launches with Play.Start, or calls Play.Game so that data is loaded, and then builds
 * ships on their own. The tests step frames with keys held and check weapon cycling, the order in
 * which damage lands, the kill payout, targeting, what a mission spawns, shield regrowth, debris
 * splitting and the full-screen toggle. Every test shares one Main, so a test that places its own
 * target clears the map's ships and debris first. PaidOnce holds the payout checks that two tests
 * share.
 */
using System.Collections.Generic;
using System.Linq;
using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

public class FlightTests
{
    [Fact]
    public void AltKeysCycleTheWeaponsUpToThePilotsTier()
    {
        Main game = Play.Start();
        // From weapon 0, one press of Right Alt selects weapon 1.
        Play.Frames(1, Keys.RightAlt);
        Assert.Equal(1, game.playerShip.selectedWeapon);
        // The idle frames keep the presses apart. The second Right Alt wraps back to 0, so at the
        // starting pilot level only weapons 0 and 1 are open.
        Play.Frames(20);
        Play.Frames(1, Keys.RightAlt);
        Assert.Equal(0, game.playerShip.selectedWeapon);

        // Pilot level 60 opens tier 5: the Archon carries a weapon for each tier.
        game.player.xp = 100000;
        Play.Frames(20);
        // Left Alt from weapon 0 goes backwards and wraps to the highest open weapon.
        Play.Frames(1, Keys.LeftAlt);
        Assert.Equal(5, game.playerShip.selectedWeapon);
        Play.Frames(20);
        Play.Frames(1, Keys.Space);
        Assert.NotEmpty(game.playerShip.weapons[5].bullets);
    }

    [Fact]
    public void ShotsTakeShieldsFirstThenArmorAndAKillPays()
    {
        Main game = Play.Start();
        // With only the raider on the map and no debris, every hit and every payout comes from it.
        // Zero accel keeps it 100 units ahead.
        game.map.ships.Clear();
        EnemyShip raider = new EnemyShip("Raider");
        raider.pos = game.playerShip.pos + new Vector3(0, 0, 100);
        raider.accel = 0;
        game.map.ships.Add(raider);
        game.map.debris.Clear();
        int credits = game.system.credits;

        // The loop stops at the first frame that lowers the shields, with a cap of 40 frames, so
        // the next assert sees armor still untouched after the first hit.
        for (int i = 0; i < 40 && raider.shields == raider.maxShields; i++)
            Play.Frames(1, Keys.Space);
        Assert.True(raider.shields < raider.maxShields);
        Assert.Equal(raider.maxArmor, raider.armor);

        // Firing goes on until the armor first drops. By then the shields must already be down.
        for (int i = 0; i < 400 && raider.armor == raider.maxArmor; i++)
            Play.Frames(1, Keys.Space);
        Assert.True(raider.shields <= 0);
        for (int i = 0; i < 400 && game.map.ships.Contains(raider); i++)
            Play.Frames(1, Keys.Space);
        // Credits are compared against the snapshot taken before any shot was fired.
        PaidOnce(game, raider, credits);
    }

    [Fact]
    public void AVolleyThatDestroysAShipPaysItsKillOnce()
    {
        Main game = Play.Start();
        game.map.ships.Clear();
        game.map.debris.Clear();
        EnemyShip raider = new EnemyShip("Raider");
        raider.pos = game.playerShip.pos + new Vector3(0, 0, 103);
        raider.accel = 0;
        // With no shields and 1 armor, either laser shot kills on its own. Both land in one frame,
        // so the kill must still be paid only once.
        raider.shields = 0;
        raider.armor = 1;
        game.map.ships.Add(raider);
        int credits = game.system.credits;

        // The Twin Laser's two shots hit side by side in the same frame.
        game.playerShip.selectedWeapon = 2;
        for (int i = 0; i < 40 && game.map.ships.Contains(raider); i++)
            Play.Frames(1, Keys.Space);
        PaidOnce(game, raider, credits);
    }

    /// <summary>The raider is gone and its kill was paid once: credits, XP and the kill count.</summary>
    static void PaidOnce(Main game, EnemyShip raider, int credits)
    {
        Assert.DoesNotContain(raider, game.map.ships);
        Assert.Equal(credits + raider.reward, game.system.credits);
        // An exact match means the pilot's XP comes from this kill alone, starting from zero after
        // Play.Start.
        Assert.Equal(raider.xp, game.player.xp);
        // The Rookie Pilot counter serves as the kill count, and it must read 1 rather than 2.
        Assert.Equal(1, game.achievementHandler.GetAchievement("Rookie Pilot", game.achievements).variable);
    }

    [Fact]
    public void NearestTargetingTakesTheNearestShipOnEitherSide()
    {
        // This makes sure the window and the shipped data exist without launching or resetting
        // anything.
        _ = Play.Game;
        FriendlyShip wingman = new FriendlyShip("Archon F-100");
        EnemyShip near = new EnemyShip("Raider"), far = new EnemyShip("Raider");
        near.pos = new Vector3(100, 0, 0);
        far.pos = new Vector3(-500, 0, 0);
        // The ship at 500 units lies on the other side but farther than the one at 100, so
        // distance alone decides the target.
        wingman.ChooseTarget(new List<EnemyShip> { near, far });
        Assert.Same(near, wingman.currentTarget);

        Ship player = new Ship("Archon F-100");
        player.pos = new Vector3(400, 0, 0);
        wingman.pos = new Vector3(-800, 0, 0);
        // The player is 300 units from the raider and the wingman 900, so the player is taken.
        near.ChooseTarget(player, new List<FriendlyShip> { wingman });
        Assert.Same(player, near.currentTarget);
    }

    [Fact]
    public void AMissionBringsEnemiesWingmenAndABossOfDoubleStrength()
    {
        Main game = Play.Start("Chief Hunt");
        // Single throws unless exactly one boss spawned.
        EnemyShip boss = game.map.ships.Single(e => e.isBoss);
        Assert.Equal(2, game.map.ships.Count(e => !e.isBoss));
        Assert.Equal(2, game.map.allyShips.Count);
        EnemyShip chief = new EnemyShip("Raider Chief");
        // The expected armor is a Raider Chief's base armor scaled by 1 + percentChange × the
        // boss's level, truncated to int, and then doubled.
        Assert.Equal(2 * (int)(chief.maxArmor * (1 + chief.percentChange * boss.level)), boss.maxArmor);
        Assert.Equal(24, boss.collision.Radius);
        // The caps match the spawn: two enemies plus the boss, and two allies.
        Assert.Equal(3, game.map.maxEnemies);
        Assert.Equal(2, game.map.maxAllies);
    }

    [Fact]
    public void DownedShieldsRegrowOnlyAfterTheRegenDelay()
    {
        _ = Play.Game;
        Ship ship = new Ship("Archon F-100");
        // Negative shields stand for shields that have been knocked down.
        ship.shields = -5;
        GameTime tenth = new GameTime(default, System.TimeSpan.FromMilliseconds(100));
        // 29 steps of 100 ms, which is 2.9 s, leave the shields at 0 and no higher.
        for (int i = 0; i < 29; i++)
            ship.UpdateHealth(tenth);
        Assert.Equal(0, ship.shields);
        ship.UpdateHealth(tenth);
        ship.UpdateHealth(tenth);
        // Two more steps give two regrowth increments, for a total of 2 × maxShields / 25.
        Assert.Equal(2 * ship.maxShields / 25, ship.shields);
    }

    [Fact]
    public void ShotDebrisBreaksIntoTwoHalves()
    {
        Main game = Play.Start();
        game.map.ships.Clear();
        // The launched map's first rock is kept as the only debris, and then a single hit with 1
        // armor breaks it.
        Debris rock = game.map.debris[0];
        game.map.debris.Clear();
        game.map.debris.Add(rock);
        rock.pos = game.playerShip.pos + new Vector3(0, 0, 100);
        rock.armor = 1;

        for (int i = 0; i < 40 && game.map.debris.Contains(rock); i++)
            Play.Frames(1, Keys.Space);
        Assert.DoesNotContain(rock, game.map.debris);
        Assert.Equal(2, game.map.debris.Count);
        Assert.All(game.map.debris, d => Assert.Equal(rock.scale / 2, d.scale));
    }

    [Fact]
    public void F1TogglesFullScreen()
    {
        Main game = Play.Start();
        // The GraphicsDeviceManager sits in a private field of Main, so it is read by reflection.
        GraphicsDeviceManager graphics = (GraphicsDeviceManager)typeof(Main).GetField("graphics", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(game);
        Play.Frames(1, Keys.F1);
        Assert.True(graphics.IsFullScreen);
        // Holding F1 for five more frames must not toggle again. Only a fresh press after the 30
        // idle frames switches back.
        Play.Frames(5, Keys.F1);
        Assert.True(graphics.IsFullScreen);
        Play.Frames(30);
        Play.Frames(1, Keys.F1);
        Assert.False(graphics.IsFullScreen);
    }
}
