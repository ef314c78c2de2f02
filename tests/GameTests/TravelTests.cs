/*
 * Tests drive the game through the Play helper: Play.Start begins a game from a named mission or
 * from galaxy coordinates, Play.Frames runs a count of frames with an optional key, and the
 * assertions read the static Main.currentState along with the game's map and ship. They cover
 * opening the galaxy at a map edge, the galaxy cursor's warp range, how close the ship must be to
 * dock, ship stats after leaving a station, and repeated launches with equipped talents.
 */
using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

public class TravelTests
{
    [Fact]
    public void AAtAnEdgeOpensTheGalaxyAndEnterJumpsToTheChosenMap()
    {
        Main game = Play.Start("Secret Mission");
        game.playerShip.pos = new Vector3(10, 0, 1000);
        Play.Frames(1, Keys.A);
        // Started as "Secret Mission", A at this edge stays in Explore, while the start at (18, 2)
        // below opens the galaxy from the same position.
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);

        game = Play.Start(null, 18, 2);
        game.playerShip.pos = new Vector3(10, 0, 1000);
        Play.Frames(1, Keys.A);
        Assert.Equal(Main.CurrentState.Galaxy, Main.currentState);
        // Idle frames separate the key presses, and one Left before Enter is enough to reach
        // "Relay".
        Play.Frames(40);
        Play.Frames(1, Keys.Left);
        Play.Frames(20);
        Play.Frames(1, Keys.Enter);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        Assert.Equal("Relay", game.map.name);
        Assert.Equal(new Vector3(1000, 0, 1000), game.playerShip.pos);
    }

    [Fact]
    public void TheGalaxyCursorKeepsToTheWarpRangeAndJumpsOnlyToAMap()
    {
        _ = Play.Game;
        Galaxy galaxy = new Galaxy();
        galaxy.pos = new Point(18, 2);
        galaxy.Reset();
        // Each Update is given a 600 ms frame. From (18, 2), Left, Left, Down ends at (17, 3), so
        // only one of the two Lefts takes effect, and Enter there does not finish.
        GameTime frame = new GameTime(default, System.TimeSpan.FromMilliseconds(600));
        foreach (Keys key in new[] { Keys.Left, Keys.Left, Keys.Down, Keys.Enter })
        {
            Play.Hold(key);
            galaxy.Update(frame, PlayerIndex.One);
        }
        Assert.Equal(new Point(17, 3), galaxy.mapPos);
        Assert.False(galaxy.isDone);

        // With a warp distance of 2, Left, Up, Right traces (16, 3), (16, 2), (17, 2). Enter on
        // (17, 2) finishes, moves pos there and marks that sector explored.
        galaxy.warpDistance = 2;
        foreach (Keys key in new[] { Keys.Left, Keys.Up, Keys.Right, Keys.Enter })
        {
            Play.Hold(key);
            galaxy.Update(frame, PlayerIndex.One);
        }
        Play.Hold();
        Assert.True(galaxy.isDone);
        Assert.Equal(new Point(17, 2), galaxy.pos);
        Assert.True(galaxy.hasExplored[17, 2]);
    }

    [Fact]
    public void AInsideTheDockSphereOpensTheStationMenu()
    {
        Main game = Play.Start(null, 18, 2);
        SpaceStation station = game.map.spaceStation;
        // At 120 units A stays in Explore and at 90 it opens the menu, so the docking radius lies
        // between the two.
        game.playerShip.pos = station.pos - new Vector3(120, 0, 0);
        Play.Frames(1, Keys.A);
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);

        game.playerShip.pos = station.pos - new Vector3(90, 0, 0);
        Play.Frames(1, Keys.A);
        Assert.Equal(Main.CurrentState.Menu, Main.currentState);
        Assert.Equal(station.sector, game.menu.sector);
        Assert.Equal(station.menuPath, game.menu.texMainPath);
        Play.Frames(5);
        Assert.Equal(Main.CurrentState.Menu, Main.currentState);
    }

    [Fact]
    public void LeavingTheStationKeepsTheSectorsShipsAsTheyWere()
    {
        Main game = Play.Start(null, 18, 2);
        EnemyShip raider = new EnemyShip("Raider");
        raider.pos = new Vector3(100, 0, 100);
        raider.level = 2;
        game.map.ships.Add(raider);
        // The raider's stats are recorded before docking so they can be compared after leaving the
        // station.
        int armor = raider.maxArmor, attack = raider.weapons[0].armorAttack, reward = raider.reward;

        game.playerShip.pos = game.map.spaceStation.pos - new Vector3(90, 0, 0);
        Play.Frames(1, Keys.A);
        foreach (Keys key in new[] { Keys.Down, Keys.Down, Keys.Down, Keys.Enter })
        {
            Play.Frames(30);
            Play.Frames(1, key);
        }
        Assert.Equal(Main.CurrentState.Explore, Main.currentState);
        Assert.Contains(raider, game.map.ships);
        Assert.Equal(armor, raider.maxArmor);
        Assert.Equal(attack, raider.weapons[0].armorAttack);
        Assert.Equal(reward, raider.reward);
    }

    [Fact]
    public void EachLaunchAppliesTheEquippedTalentsOnce()
    {
        Main game = Play.Start(null, 18, 2);
        // No shipped talent raises reload or range: this one is given both.
        SupportAbility talent = game.abilities[0];
        talent.isEquipped = true;
        talent.reloadUp = talent.rangeUp = 0.5f;
        game.Launch(Vector3.Zero, 0);
        Weapon laser = game.playerShip.weapons[0];
        // The first launch sets the baseline. A second launch must leave reload and range
        // unchanged, so the 0.5 bonus does not stack.
        int reload = laser.reloadRate, range = laser.range;

        game.Launch(Vector3.Zero, 0);
        Assert.Equal(reload, laser.reloadRate);
        Assert.Equal(range, laser.range);
    }
}
