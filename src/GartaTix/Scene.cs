/*
 * Plays a dialogue scene from a text file as a series of pages, each with a portrait key, a voice
 * entry and lines of text. The constructor reads the pages into parallel lists indexed by page.
 * Update reveals the current page about one character every 50 ms with a click, and moves to the
 * next page on Space or the A button once a 300 ms delay has passed. After the last page it sets
 * end instead. Draw shows the portrait, a panel and the revealed part of each line.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;
using Microsoft.Xna.Framework.Storage;
using System.IO;
using TEA;

namespace GartaTix
{
    public class Scene
    {
        public String handle;
        public List<String> headers;
        public List<String> voices;
        public List<String[]> messages;
        /// <summary>
        /// Per page, how many characters of each line are shown so far; each array has one slot per
        /// line and starts at zero.
        /// </summary>
        public List<int[]> messagePlaces;

        public bool end;
        /// <summary>
        /// Index of the current page, shared by all four lists.
        /// </summary>
        public int phase;

        /// <summary>
        /// Milliseconds left before input may advance the page.
        /// </summary>
        public int timer;
        public int clickTimer;

        public bool firstPhaseDone;


        /// <summary>
        /// Leaves every list null, so only end is usable; Update and Draw need a loaded scene.
        /// </summary>
        public Scene()
        {
            end = true;
        }

        public Scene(String filename)
        {
            if (filename != null)
            {
                handle = filename;
                headers = new List<String>();
                voices = new List<String>();
                messages = new List<String[]>();
                messagePlaces = new List<int[]>();

                if (File.Exists("Data/Scenes/" + filename + ".txt"))
                {
                    StreamReader file = File.OpenText("Data/Scenes/" + filename + ".txt");

                    // Each page takes three lines: the portrait key, the voice entry, then the
                    // text with '#' between its lines. A final group with fewer than three lines,
                    // such as a trailing blank line, is no page.
                    while(!file.EndOfStream)
                    {
                        string header = file.ReadLine(), voice = file.ReadLine(), text = file.ReadLine();
                        if (text == null)
                            break;
                        headers.Add(header);
                        voices.Add(voice);
                        messages.Add(text.Split('#'));
                        messagePlaces.Add(new int[messages[messages.Count - 1].Length]);
                    }

                    timer = 300;
                    end = false;

                    file.Close();
                }
                else
                {
                    // The lists stay empty here, so Update and Draw would index page 0 of nothing;
                    // end has to be checked before calling them.
                    end = true;
                    timer = 300;
                }
            }
        }

        public void Update(GameTime gametime, PlayerIndex pIndex, Sound sound)
        {
            timer -= gametime.ElapsedGameTime.Milliseconds;

            if (timer < 0)
            {
                timer = 0;
            }

            clickTimer -= gametime.ElapsedGameTime.Milliseconds;

            if (clickTimer <= 0)
            {
                clickTimer = 0;
            }

            KeyboardState kb = Keyboard.GetState();
            GamePadState gp = GamePad.GetState(pIndex);

            if (!firstPhaseDone)
            {
                firstPhaseDone = true;
            }

            if (clickTimer == 0)
            {
                //Determine message place
                int index = 0;
                // Finds the first line not yet fully shown, stopping at the last line: with lines
                // of 3 and 5 characters and places {3,2}, index becomes 1.
                while(messagePlaces[phase][index] >= messages[phase][index].Length && index < messages[phase].Length - 1)
                {
                    index++;
                }

                if (index >= messages[phase].Length)
                {
                    index = messages[phase].Length;
                }

                if (messagePlaces[phase][index] < messages[phase][index].Length)
                {
                    messagePlaces[phase][index]++;
                }

                // The click is skipped for the final character of the last line and after it, so
                // the sound stops once the page is complete.
                if (index != messages[phase].Length - 1 ||
                    messagePlaces[phase][index] < messages[phase][index].Length)
                {
                    sound.PlaySfx("click");
                }

                // The next character appears 50 ms after this one.
                clickTimer = 50;
            }

            // Advancing does not wait for the text to finish, and holding the key moves on once
            // every 300 ms.
            if (timer == 0 && kb.IsKeyDown(Keys.Space) || timer == 0 && gp.Buttons.A == ButtonState.Pressed)
            {
                if (phase < headers.Count - 1)
                {
                    phase++;
                    timer = 300;
                }
                else
                {
                    end = true;
                }
            }
        }

        public void Draw(SpriteBatch batch, SpaceAdventure.Font font, Window window)
        {
            // The portrait comes from the window's faces table, keyed by this page's header line.
            batch.Draw(window.faces[headers[phase]], new Vector2(336, 172), Color.White);
            batch.Draw(window.wide_tex, new Rectangle(96, 300, 608, 204), Color.White);

            int i = 0;
            foreach (String str in messages[phase])
            {
                // Each line sits 32 pixels below the one before; the third line is drawn at y =
                // 332 + 64 = 396.
                font.Draw(batch, font.large, str.Substring(0, messagePlaces[phase][i]), new Vector2(128, 332 + 32 * i));
                i++;
            }
        }
    }
}
