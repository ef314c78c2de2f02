/*
 * Loads a pilot's name, face texture path and voice-line lists from a tab-separated table, and
 * Talk sometimes plays a random line from one list.
 */
using System;
using System.IO;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using TEA;

namespace GartaTix
{
    public class Pilot
    {
        public string name;
        public Texture2D faceTex;
        public string faceTexPath;

        public string[] lockOnSounds;
        public string[] killShotSounds;
        public string[] takingDamageSounds;
        public string[] ejectSounds;

        /// <summary>
        /// Skips the header row and scans to the row whose first column equals filename; voice-line
        /// columns hold '#'-separated sound names.
        /// </summary>
        public Pilot(string filename)
        {
            StreamReader read = new StreamReader("Data/Database/Pilots.txt");
            read.ReadLine();
            string[] line = read.ReadLine().Split('\t');
            while (line[0] != filename)
                line = read.ReadLine().Split('\t');

            name = line[0];
            faceTexPath = line[1];
            lockOnSounds = line[2].Split('#');
            killShotSounds = line[3].Split('#');
            ejectSounds = line[4].Split('#');


            read.Close();
        }

        public Pilot()
        {
        }

        public void Talk(string[] options, Random rand, Sound sound)
        {
            // Speaks on one call in three, since Next(3) returns 0, 1 or 2. An empty column splits
            // into a single empty string, which the check below turns into silence.
            int play = rand.Next(3);
            if (play == 0)
            {
                int line = rand.Next(options.Length);
                if(options[line] != "")
                    sound.PlayVoice(options[line]);
            }
        }


    }
}
