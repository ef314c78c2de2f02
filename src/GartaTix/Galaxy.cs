/*
 * Loads a square grid of numbered sectors from a text file and runs a sector-select screen over
 * it. Update moves a cursor, mapPos, around the grid but keeps it within warpDistance of the
 * current sector, pos. On confirm it moves pos there, marks that sector explored and sets isDone.
 * Draw paints the grid as coloured blips, using the same range rule plus the active mission's map.
 * A caller is expected to watch isDone and call Reset before showing the screen again, which puts
 * the cursor back on pos and delays input.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Graphics;
using SpaceAdventure;

namespace GartaTix
{
    public class Galaxy
    {
        /// <summary>
        /// Sector values read from the file, indexed [x, y]. A 0 marks an empty cell that is
        /// neither drawn nor selectable, and Draw uses nonzero values as indexes into mapHandles.
        /// </summary>
        public int[,] sectors;
        public int size;
        /// <summary>
        /// The lines after the grid in the file, one per sector value; Draw compares them with a
        /// mission's levelMap.
        /// </summary>
        public List<String> mapHandles;
        /// <summary>
        /// pos is the sector the player is in. mapPos is the cursor, and it only becomes pos when a
        /// warp is confirmed.
        /// </summary>
        public Point pos;
        public Point mapPos;
        /// <summary>
        /// Set for the starting sector and for each sector warped to; Draw shows these in white
        /// when they are out of range.
        /// </summary>
        public bool[,] hasExplored;

        /// <summary>
        /// The constructor does not load textures; it only sets texPath and blipTexPath, so tex and
        /// blipTex must be assigned before Draw.
        /// </summary>
        public Texture2D tex;
        public String texPath;
        public Texture2D blipTex;
        public String blipTexPath;

        /// <summary>
        /// A confirmed warp sets isDone, and only Reset clears it. timer counts down in
        /// milliseconds and blocks all input until it reaches 0.
        /// </summary>
        public bool isDone;
        public int timer;

        /// <summary>
        /// The largest allowed distance on each axis between pos and a target, so a value of 1
        /// allows the eight neighbours.
        /// </summary>
        public int warpDistance;

        public Galaxy()
        {
            using System.IO.StreamReader sr = new System.IO.StreamReader("Data/Galaxy.txt");

            // File layout: the grid size on the first line, then size lines of comma-separated
            // integers with one line per row y, then the map handles until end of file.
            size = Int32.Parse(sr.ReadLine());

            sectors = new int[size, size];
            hasExplored = new bool[size, size];

            for (int y = 0; y < size; y++)
            {
                String[] tokens = sr.ReadLine().Split(',');

                for (int x = 0; x < size; x++)
                {
                    // Parsed with the invariant culture. A row with fewer than size tokens throws
                    // here on the tokens index.
                    sectors[x, y] = Int32.Parse(tokens[x], System.Globalization.CultureInfo.InvariantCulture);
                }
            }

            mapHandles = new List<String>();

            while(!sr.EndOfStream)
            {
                mapHandles.Add(sr.ReadLine());
            }

            // The player starts at x 0, y 1 with the cursor on the same sector, and that sector
            // counts as explored.
            pos = new Point(0, 1);
            mapPos = pos;
            hasExplored[pos.X, pos.Y] = true;

            texPath = "Galaxy";
            blipTexPath = "Blip";

            warpDistance = 1;
        }

        public void Update(GameTime gametime, PlayerIndex pIndex)
        {
            KeyboardState keyState = Keyboard.GetState();
            GamePadState padState = GamePad.GetState(pIndex);

            // Counts down by frame time and clamps at 0, so input is read only after the delay set
            // by the previous action has run out.
            timer -= gametime.ElapsedGameTime.Milliseconds;

            if (timer <= 0)
            {
                timer = 0;
            }

            if (timer == 0)
            {
                // Each direction is checked on its own, so a vertical and a horizontal move can
                // both act in one frame. Each step first clamps to the grid, then undoes itself if
                // it leaves warp range.
                if (keyState.IsKeyDown(Keys.Up) || padState.ThumbSticks.Left.Y > 0.5f)
                {
                    if (mapPos.Y > 0)
                    {
                        mapPos.Y--;
                    }

                    if (Math.Abs(mapPos.Y - pos.Y) > warpDistance)
                    {
                        mapPos.Y++;
                    }

                    // Any move, even one that was undone, blocks input for 250 ms, which sets the
                    // repeat rate while a key or stick is held.
                    timer = 250;
                }

                if (keyState.IsKeyDown(Keys.Down) || padState.ThumbSticks.Left.Y < -0.5f)
                {
                    if (mapPos.Y < size - 1)
                    {
                        mapPos.Y++;
                    }

                    if (Math.Abs(mapPos.Y - pos.Y) > warpDistance)
                    {
                        mapPos.Y--;
                    }

                    timer = 250;
                }

                if (keyState.IsKeyDown(Keys.Left) || padState.ThumbSticks.Left.X < -0.5f)
                {
                    if (mapPos.X > 0)
                    {
                        mapPos.X--;
                    }

                    if (Math.Abs(mapPos.X - pos.X) > warpDistance)
                    {
                        mapPos.X++;
                    }

                    timer = 250;
                }

                if (keyState.IsKeyDown(Keys.Right) || padState.ThumbSticks.Left.X > 0.5f)
                {
                    if (mapPos.X < size - 1)
                    {
                        mapPos.X++; 
                    }

                    // With pos at x 0, warpDistance 1 and the cursor at x 1, a right press moves
                    // the cursor to 2, finds |2 - 0| = 2 > 1 and moves it back to 1.
                    if (Math.Abs(mapPos.X - pos.X) > warpDistance)
                    {
                        mapPos.X--;
                    }

                    timer = 250;
                }

                if (keyState.IsKeyDown(Keys.Enter) || padState.IsButtonDown(Buttons.A))
                {
                    // A warp happens only to a nonzero sector within range. Enter then blocks
                    // input for 350 ms whether or not the warp happened.
                    if (sectors[mapPos.X, mapPos.Y] != 0)
                    {
                        if (Math.Abs(mapPos.X - pos.X) <= warpDistance && Math.Abs(mapPos.Y - pos.Y) <= warpDistance)
                        {
                            pos = mapPos;

                            hasExplored[pos.X, pos.Y] = true;

                            isDone = true;
                        }
                    }

                    timer = 350;
                }
            }
        }

        public void Draw(SpriteBatch batch, SpaceAdventure.Font font, List<Mission> missions)
        {
            batch.Draw(tex, Vector2.Zero, Color.White);

            for (int x = 0; x < size; x++)
            {
                for (int y = 0; y < size; y++)
                {
                    if (sectors[x, y] != 0)
                    {
                        // missionIndex ends as the last active mission in the list, or -1 when
                        // none is active. It is found again for each nonempty sector.
                        int missionIndex = -1;

                        for(int i = 0; i < missions.Count; i++)
                        {
                            if(missions[i].isActive)
                            {
                                missionIndex = i;
                            }
                        }

                        if (missionIndex != -1)
                        {
                            // With an active mission, sectors whose value is not a valid
                            // mapHandles index are not drawn at all. The colour priority is orange
                            // for the mission's map, then green-yellow for sectors in warp range,
                            // then white for explored ones; other sectors are not drawn.
                            if (sectors[x, y] < mapHandles.Count)
                            {
                                if (mapHandles[sectors[x, y]] == missions[missionIndex].levelMap)
                                {
                                    // Blips are spaced by integer division of a 672 by 472 area
                                    // that starts at (64, 64). With size 8 the step is 84 by 59,
                                    // so sector (2, 3) is drawn at (232, 241).
                                    batch.Draw(blipTex, new Vector2(64 + (672 / size) * x, 64 + (472 / size) * y), Color.Orange);
                                }
                                else if (Math.Abs(x - pos.X) <= warpDistance && Math.Abs(y - pos.Y) <= warpDistance)
                                {
                                    batch.Draw(blipTex, new Vector2(64 + (672 / size) * x, 64 + (472 / size) * y), Color.GreenYellow);
                                }
                                else if (hasExplored[x, y])
                                {
                                    batch.Draw(blipTex, new Vector2(64 + (672 / size) * x, 64 + (472 / size) * y), Color.White);
                                }
                            }
                        }
                        else
                        {
                            // With no active mission, only the range and explored colours apply,
                            // and the mapHandles bound is not checked.
                            if (Math.Abs(x - pos.X) <= warpDistance && Math.Abs(y - pos.Y) <= warpDistance)
                            {
                                batch.Draw(blipTex, new Vector2(64 + (672 / size) * x, 64 + (472 / size) * y), Color.GreenYellow);
                            }
                            else if (hasExplored[x, y])
                            {
                                batch.Draw(blipTex, new Vector2(64 + (672 / size) * x, 64 + (472 / size) * y), Color.White);
                            }
                        }
                    }
                }
            }

            // The cursor is drawn last, in yellow, so it sits over whatever blip its sector has.
            batch.Draw(blipTex, new Vector2(64 + (672 / size) * mapPos.X, 64 + (472 / size) * mapPos.Y), Color.Yellow);
        }

        public void Reset()
        {
            // Blocks input for 500 ms after the screen is shown again, so a key still held from
            // before is not read at once.
            timer = 500;
            mapPos = pos;
            isDone = false;
        }
    }
}
