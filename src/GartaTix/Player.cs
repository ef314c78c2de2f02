#region using statement
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using AdventureRpg;
using GartaTix;
#endregion

namespace GartaTix
{
    /// <summary>
    /// Pilot progression: experience, level, action points and the weapon tier unlocked by level.
    /// </summary>
    public class Player
    {
        #region Fields

        public string name;
        public int credits;
        public int xp;
        public int neededXp;
        //the amount needed to reach level 2 (default level)
        public int baseXp;
        public int level;
        public int[] sectorRanks;
        public int lastNeeded;
        public float percentChange;
        public int maxAp;
        public int ap;
        public Vector3 pos;
        public int weaponTier;
        #endregion Fields

        #region Constructors
        public Player()
        {
            name = "Vance";
            baseXp = 15;
            neededXp = baseXp;
            level = 1;
            sectorRanks = new int[5];
            percentChange = 0.025f;
        }
        #endregion Constructors

        #region Methods
        /// <summary>
        /// Updates the Player class.
        /// </summary>
        /// <param name="counters">A list of Counter objects</param>
        /// <param name="ship">the players ship</param>
        public void Update(List<Counter> counters, Ship ship)
        {
            LevelUp(counters, ship);
            // One action point per two levels, refilled every update.
            maxAp = level / 2;
            ap = maxAp;
            pos = ship.pos;
            //updates the tier of weapon that the player will receive at level up
            weaponTier = level / 7 + 1;
            if (weaponTier > 5)
                weaponTier = 5;
        }
        /// <summary>
        /// Levels up the player (if they have eough xp).
        /// </summary>
        /// <param name="counters">A list of Counter objects</param>
        /// <param name="ship">The players ship</param>
        public void LevelUp(List<Counter> counters, Ship ship)
        {
            // Loops so one big gain can raise several levels at once; xp must exceed neededXp, not
            // just equal it, and level stops at 60.
            while (xp > neededXp && level < 60)
            {
                level++;
                lastNeeded = neededXp;
                // neededXp is cumulative; from level 1 with baseXp 15 the next target is 15 +
                // (int)(15 * 1.5) = 37.
                neededXp += (int)(baseXp * (1 + (0.25f) * level));
                // Shows a floating yellow message at the ship for every level gained.
                counters.Add(new Counter("Pilot Level " + level + "!", Vector2.Zero, Color.Yellow, new Vector2(0, -1), ship.pos));
            }
        }
        /// <summary>
        /// Levels up the player (if they have enough xp).
        /// </summary>
        public void LevelUp()
        {
            while (xp > neededXp && level < 60)
            {
                level++;
                lastNeeded = neededXp;
                neededXp += (int)(baseXp * (1 + (0.25f) * level));
            }
        }
        #endregion Methods
    }
}
