/*
 * Builds an "hh:mm:ss" string of total game time. Each UpdateTimer call adds the frame's
 * milliseconds to three separate millisecond counters. The seconds counter wraps every minute and
 * the minutes counter wraps every hour. The hours counter never wraps, and each counter is divided
 * down to give its field.
 */
#region Using Statements
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;
#endregion

namespace GartaTix
{
    public class Clock
    {
        /// <summary>
        /// Each of these three holds milliseconds, not the unit its name says.
        /// </summary>
        public int seconds;
        public int minutes;
        public int hours;
        public Clock()
        {
        }
        public string UpdateTimer(GameTime gametime)
        {
            
            string timeString="";
            // TotalMilliseconds is truncated to int, so each call can drop up to just under one
            // millisecond.
            seconds += (int)gametime.ElapsedGameTime.TotalMilliseconds;
            if (seconds >= 60000)
            {
                // Only one minute is subtracted per call, which is enough while frames are shorter
                // than a minute.
                seconds -= 60000;
            }
            minutes += (int)gametime.ElapsedGameTime.TotalMilliseconds;
            if (minutes >= 3600000)
            {
                minutes -= 3600000;
            }
            hours += (int)gametime.ElapsedGameTime.TotalMilliseconds;
            // Worked example: after 3,725,000 ms, hours gives 1, the wrapped minutes counter
            // 125,000 gives 2, and seconds 5,000 gives 5, for "01:02:05".
            if (hours / 3600000 < 10)
            {
                // Adds a leading zero so each field has at least two digits; hours past 99 show
                // three.
                timeString += "0" + (hours / 3600000);
            }
            else
            {
                timeString += "" + (hours / 3600000);
            }
            timeString += ":";
            if (minutes / 60000 < 10)
            {
                timeString += "0" + (minutes / 60000);
            }
            else
            {
                timeString += "" + (minutes / 60000);
            }
            timeString += ":";
            if (seconds / 1000 < 10)
            {
                timeString += "0" + (seconds / 1000);
            }
            else
            {
                timeString += "" + (seconds / 1000);
            }
            return timeString;
        }
        
    }
}
