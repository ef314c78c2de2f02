/*
 * Holds save data: credits, a Ship, a gametime value and three play-time counters that SetTime
 * advances.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using GartaTix;
using TEA;

namespace SpaceAdventure
{
    public class SaveFile
    {
        public int gametime;
        public int credits;
        public Ship ship;
        public int hours_played;
        public int minutes_played;
        public int seconds_played;

        public SaveFile()
        {
        }

        /// <summary>
        /// Each counter adds gametime; seconds_played returns to 0 once above 60000 and
        /// minutes_played once above 3600000, while hours_played is not reset here.
        /// </summary>
        public void SetTime()
        {
            seconds_played += gametime;
            if(seconds_played > 60000)
                seconds_played = 0;
            minutes_played += gametime;
            if (minutes_played > 3600000)
                minutes_played = 0;
            hours_played += gametime;
        }
    }
}
