/*
 * Describes one achievement with a description, textures for its revealed and hidden states, a
 * score, and a counter named variable with its goal, loaded from a tab-separated table.
 */
using System;
using System.IO;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace StarCrossII
{
    public class Achievement
    {
        public string handle;
        public string description;
        public Texture2D tex;
        public string texPath;
        public Texture2D mysteryTex;
        public string mysteryTexPath;
        public int variable;
        public int variableGoal;
        public bool isUnlocked;
        public int score;

        public Achievement()
        {

        }

        public Achievement(string filename)
        {
            // No header row is skipped, so the first line is matched against filename too;
            // scanning past the last row makes ReadLine return null and Split throw.
            StreamReader read = new StreamReader("Data/Database/Achievement.txt");
            string[] line = read.ReadLine().Split('\t');
            while (line[0] != filename)
                line = read.ReadLine().Split('\t');
            handle = line[0];
            description = line[1];
            variableGoal = int.Parse(line[2]);
            score = int.Parse(line[3]);
            texPath = line[4];
            mysteryTexPath = line[5];
            // Every loaded achievement starts locked with variable at 0.
            isUnlocked = false;
            variable = 0;
            read.Close();
        }
    }

}
