#region Using Statement
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using SpaceAdventure;
using TEA;
using System.IO;
#endregion

namespace AdventureRpg
{
    public class Credits
    {
        #region Fields
        public List<string> lines;
        public float pos;
        public bool isDone;
        public int timer;
        public int lastMenu;
        #endregion Fields

        #region Constructors
        public Credits()
        {
            lines = new List<string>();
        }
        public Credits(String filename)
        {
            // Lockout in milliseconds before a skip press is accepted.
            timer = 1000;
            lines = new List<string>();
            StreamReader reader = new StreamReader("Data/Credits/"+filename+".txt");
            while (!reader.EndOfStream)
            {
                lines.Add(reader.ReadLine());
            }
            reader.Close();
        }
        #endregion Constructors

        #region Methods
        public void Update(GameTime gametime, PlayerIndex pIndex)
        {
            KeyboardState keypad = Keyboard.GetState();
            GamePadState joypad = GamePad.GetState(pIndex);
            timer -= gametime.ElapsedGameTime.Milliseconds;
            if (timer <= 0)
            {
                // Clamping to exactly zero lets the equality test below pass once time has run
                // out, for example after 1000 ms at about 16 ms per frame.
                timer = 0;
            }
            if(timer == 0)
            if (keypad.IsKeyDown(Keys.Space) || joypad.IsButtonDown(Buttons.Start))
            {
                isDone = true;
            }
            // Fixed step per call, not scaled by elapsed time, so scroll speed follows the frame
            // rate.
            pos -= 0.5f;
            // Ends when line i at y = 600 + 32i + pos is above the screen for every line; with 10
            // lines the limit is -920, which puts the last line at 600 + 288 - 920 = -32.
            if(pos < -1*(32*lines.Count+600))
            {
                isDone = true;
            }
        }


        public void Draw(SpriteBatch batch, SpaceAdventure.Font font)
        {
            for (int i = 0; i < lines.Count; i++)
            {
                // Lines start at y = 600, below the visible area, and rise as pos grows more
                // negative.
                font.Draw(batch, font.large, "" + lines[i], new Vector2(64, 600+(32 * i) + pos));
            }
        }
        #endregion Methods
    }
}
