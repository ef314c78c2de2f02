/*
 * A readable message loaded from a text file. Its first line names a voice and the remaining lines
 * form the body. Update scrolls the body from the keyboard or the left thumbstick, and Draw
 * renders the lines offset by the scroll amount held in pos.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;

namespace SpaceAdventure
{
    public class Mail
    {

        public string name;

        public bool isRead;

        public List<string> lines;
        public string voice;

        public float pos;

        public Mail()
        {
        }

        /// <summary>
        /// Reads Data/Mail/&lt;filename&gt;.txt. If the file is empty, voice is null and lines
        /// stays empty.
        /// </summary>
        public Mail(string filename)
        {
            isRead = false;
            lines = new List<string>();
            name = filename;
            StreamReader sr = new StreamReader("Data/Mail/" + filename + ".txt");
            voice = sr.ReadLine();
            while (!sr.EndOfStream)
            {
                lines.Add(sr.ReadLine());
            }
            sr.Close();
        }

        public void Update(GameTime gametime, PlayerIndex pIndex, TEA.Sound sound)
        {
            KeyboardState newState = Keyboard.GetState();
            GamePadState gpState = GamePad.GetState(pIndex);

            // Scrolls up 2.5 px per update while held, and stops at 0.
            if (newState.IsKeyDown(Keys.Up) || gpState.ThumbSticks.Left.Y > 0.5f)
            {
                pos -= 2.5f;
                if (pos <= 0)
                {
                    pos = 0;
                }
            }
            if (newState.IsKeyDown(Keys.Down) || gpState.ThumbSticks.Left.Y < -0.5f)
            {
                // Scrolling down is capped at the full content height of 32 px per line. A step is
                // undone when less than 500 px of content would remain below pos. For example,
                // with 20 lines (640 px), pos stops near 140. With under 500 px of content, each
                // step is undone at once.
                pos += 2.5f;
                if (pos > 32 * lines.Count)
                {
                    pos = 32 * lines.Count;
                }
                if (((32 * lines.Count) - pos) < 500)
                {
                    pos -= 2.5f;
                }

            }
        }

        public void Draw(SpriteBatch batch, Font font)
        {
            int p = 0;
            foreach (string l in lines)
            {
                // Lines are 32 px apart starting at (64, 64), and all of them shift up by pos.
                font.Draw(batch, font.medium, l, new Vector2(64, 64 + (32 * p) - pos));
                p++;
            }
        }
    }
}
