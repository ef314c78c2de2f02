/*
 * Plays a sequence of still panels, each with up to three caption lines revealed one character at
 * a time. The constructor reads panel texture paths and captions from a file but leaves textures
 * empty, so it must be filled before Draw, one texture per path in the same order. Update advances
 * the reveal on a 50 ms beat with a click sound. On Space or pad A it either completes the current
 * captions or moves to the next panel, and it sets isDone after the last one. Draw shows the
 * current panel and the revealed part of each caption.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Graphics;
using SpaceAdventure;

namespace Intelligence
{
    public class StoryBoard
    {
        /// <summary>
        /// The five lists are parallel: index phase selects a panel's texture and its three
        /// captions.
        /// </summary>
        public List<Texture2D> textures;
        public List<String> texturePaths;
        public List<String> text_1;
        public List<String> text_2;
        public List<String> text_3;

        /// <summary>
        /// The number of characters of each caption currently shown for the current panel.
        /// </summary>
        public int progress_1;
        public int progress_2;
        public int progress_3;

        public String oldMusic;

        public int phase;
        /// <summary>
        /// timer gates the advance input in milliseconds, while displayTimer paces the character
        /// reveal.
        /// </summary>
        public int timer;
        public int displayTimer;
        public bool isDone;

        public StoryBoard()
        {

        }

        public StoryBoard(String filename)
        {
            textures = new List<Texture2D>();
            texturePaths = new List<String>();
            text_1 = new List<String>();
            text_2 = new List<String>();
            text_3 = new List<String>();

            // The file is read in groups of four lines: texture path, then three caption lines. A
            // short last group gets empty captions.
            System.IO.StreamReader sr = new System.IO.StreamReader("Data/StoryBoards/" + filename + ".txt");

            while(!sr.EndOfStream)
            {
                texturePaths.Add(sr.ReadLine());
                // A line missing at end of file reads as null and is stored as an empty caption,
                // so Update and Draw can always take the Length of each caption.
                text_1.Add(sr.ReadLine() ?? "");
                text_2.Add(sr.ReadLine() ?? "");
                text_3.Add(sr.ReadLine());
                if (text_3[text_3.Count - 1] == null)
                {
                    text_3[text_3.Count - 1] = "";
                }
            }

            sr.Close();

            // Input is ignored for the first 700 ms.
            timer = 700;
        }

        public void Update(GameTime gametime, PlayerIndex pIndex,  TEA.Sound sound)
        {
            timer -= gametime.ElapsedGameTime.Milliseconds;
            if (timer < 0)
            {
                timer = 0;
            }

            displayTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (displayTimer < 0)
            {
                displayTimer = 0;
            }

            KeyboardState keyState = Keyboard.GetState();
            GamePadState padState = GamePad.GetState(pIndex);

            if (!isDone)
            {
                if (displayTimer == 0)
                {
                    // Only one character of one caption is revealed per 50 ms: the first caption
                    // fully, then the second, then the third.
                    if (progress_1 < text_1[phase].Length)
                    {
                        progress_1++;
                        sound.PlaySfx("click");
                    }
                    else if (progress_2 < text_2[phase].Length)
                    {
                        progress_2++;
                        sound.PlaySfx("click");
                    }
                    else if (progress_3 < text_3[phase].Length)
                    {
                        progress_3++;
                        sound.PlaySfx("click");
                    }
                    displayTimer = 50;
                }

                if ((timer == 0 && keyState.IsKeyDown(Keys.Space)) || (timer == 0 && padState.Buttons.A == ButtonState.Pressed))
                {
                    if (timer == 0)
                    {
                        // The panel counts as finished once each caption is shown up to its last
                        // character or one short of it; for a caption of length 5, progress 4 is
                        // enough.
                        if (progress_1 >= text_1[phase].Length - 1 && progress_2 >= text_2[phase].Length - 1 && progress_3 >= text_3[phase].Length - 1)
                        {
                            phase++;

                            progress_1 = 0;
                            progress_2 = 0;
                            progress_3 = 0;

                            timer = 300;

                            // After the last panel, phase equals the panel count, so isDone is
                            // what stops Update and Draw from indexing the lists with it.
                            if (phase >= texturePaths.Count)
                            {
                                isDone = true;
                                progress_1 = 0;
                                progress_2 = 0;
                                progress_3 = 0;
                            }
                        }
                        else
                        {
                            timer = 300;
                            // Skipping shows each caption except its last character, which the
                            // reveal step adds on a later tick. An empty caption is set to -1 here
                            // and goes back to 0 on the next reveal tick. A second press after the
                            // 300 ms delay then advances the panel.
                            progress_1 = text_1[phase].Length - 1;
                            progress_2 = text_2[phase].Length - 1;
                            progress_3 = text_3[phase].Length - 1;
                        }
                    }
                }
            }
        }

        public void Draw(SpriteBatch batch, SpaceAdventure.Font font)
        {
            if (!isDone)
            {
                // The panel is drawn twice: darkened across the full 800 by 600 screen as a
                // backdrop, then at full colour in a 544 by 280 frame.
                batch.Draw(textures[phase], new Rectangle(0, 0, 800, 600), new Color(40, 40, 40));
                batch.Draw(textures[phase], new Rectangle(128, 160, 544, 280), Color.White);

                // Captions sit at y 440, 472 and 504, and empty ones are skipped.
                if (text_1[phase].Length > 0)
                {
                    font.Draw(batch, font.large, "" + text_1[phase].Substring(0, progress_1), new Vector2(128, 440));
                }

                if (text_2[phase].Length > 0)
                {
                    font.Draw(batch, font.large, "" + text_2[phase].Substring(0, progress_2), new Vector2(128, 472));
                }

                if (text_3[phase].Length > 0)
                {
                    font.Draw(batch, font.large, "" + text_3[phase].Substring(0, progress_3), new Vector2(128, 504));
                }
            }
        }
    }
}
