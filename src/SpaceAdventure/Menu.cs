/*
 * Runs the menu shown between missions. Update reads keyboard and gamepad input once per frame and
 * steps a small state machine made of currentState, layer and the per-layer cursor array pos. Draw
 * renders whichever screen that trio selects. Both methods narrow the passed mission list to the
 * current sector and the player's rank, so a row index means the same mission in each. Input is
 * gated by timer, a millisecond countdown that each accepted press reloads, and per-branch checks
 * of timer == 0 keep one press from firing several steps. Purchases, equipment, saves and settings
 * are written straight into the passed lists, system, player and Main's static fields, while
 * DrawStars and DrawShips render the star field and the selected ship model.
 */
using System;
using System.Collections.Generic;

using GartaTix;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using StarCross;
using StarCrossII;
using TEA;

namespace SpaceAdventure
{
    /// <summary>
    /// All fields are public and persist across frames. Update is the only method here that changes
    /// Menu's own fields; Draw only reads them, and DrawShips changes the ship objects it is given.
    /// </summary>
    public class Menu
    {
        /// <summary>
        /// In Update's hub confirm handler, hub row n maps to a value: 0 Mail, 1 MissionSelect, 2
        /// ShipSelect, 3 Launching, 4 BuyShip, 5 Support, 6 Achievement, 7 Config, 8 System, and 9
        /// and 10 both Exit. Draw has no block for Launching, so only the background shows in that
        /// state. Exit is drawn as an overlay on top of the hub.
        /// </summary>
        public enum CurrentState //What is displayed
        {
            Hub,
            Mail,
            MissionSelect,
            ShipSelect,
            BuyShip,
            Support,
            System,
            Config,
            Achievement,
            Launching,
            Exit
        }

        // Animation Timer to simulate time passing on main screen
        public int timer;
        /// <summary>
        /// Milliseconds of input lockout after a confirm, a back press or a screen change. It is
        /// twice moveDelay, so entering a screen cannot also trigger that screen's own confirm
        /// branch on the same held key.
        /// </summary>
        public int clickDelay;
        /// <summary>
        /// Lockout after Up, Down, Left or Right. At 150 ms, a held key steps the cursor or a
        /// setting about six to seven times a second (1000 / 150).
        /// </summary>
        public int moveDelay;
        public int gameTimer;
        public int hours, minutes, seconds;

        /// <summary>
        /// Drawn after "Time: " on the hub screen; Menu's own methods only read it.
        /// </summary>
        public string timerString;

        // Set the state of the menu
        public CurrentState currentState = CurrentState.Hub;

        /// <summary>
        /// Source of the random start positions that Update gives each new star.
        /// </summary>
        public Random rand = new Random();
        /// <summary>
        /// Cost of the next level for the shop ship at pos[0]. Update computes it when the purchase
        /// prompt opens and again after each upgrade, and Draw shows it in the upgrade prompt, so
        /// the two always show and charge the same figure.
        /// </summary>
        public int priceUpgrade;

        /// <summary>
        /// Update sets this to true when an unread mail is opened, a ship is bought or a ship is
        /// upgraded, and never clears it.
        /// </summary>
        public bool levelChanged;


        // holds which mail to mark as read
        public int mailSlot = -1;

        #region Stars
        /// <summary>
        /// Live background particles. Update adds and removes them, and DrawStars renders them.
        /// </summary>
        public List<Particle> stars = new List<Particle>();
        #endregion

        

        #region include Config
        /// <summary>
        /// Tint chosen on the Config colour screen, one channel at a time in steps of 5. Every
        /// Update copies it into font.color with 200 added to each channel; XNA's integer Color
        /// constructor clamps at 255, so the default 235, 0, 255 gives text of 255, 200, 255.
        /// </summary>
        public Color menuColor = new Color(235,0,255);
        #endregion

        #region Selection
        // This variable "saves" place in the menu
        // It lets the player return to the correct place before entering the submenu
        // Layer = 0, 1, 2
        // The layer 0 is the main menu
        // Following layers follow someone checking the submenu or checking a state from the main menu
        public int layer;
        /// <summary>
        /// One cursor per layer. Only Y is used, as a row index. The hub and the first layer of
        /// every submenu share pos[0], which is why entering or leaving a submenu resets it.
        /// ShipSelect and BuyShip keep using pos[0] in their deeper layers so the detail view stays
        /// on the chosen row.
        /// </summary>
        public Vector2[] pos = new Vector2[4];

        #region Monogame-Fucker
        /// <summary>
        /// Background texture that Draw stretches to 800 by 600 every frame. It is never assigned
        /// here, so it must be set before the first Draw.
        /// </summary>
        public Texture2D texMain;
        #endregion
        /// <summary>
        /// Name of the background asset; the parameterless constructor sets it to "MenuScreen".
        /// </summary>
        public string texMainPath;
        /// <summary>
        /// Index of the space sector whose missions are listed. It is also the index into
        /// player.sectorRanks that sets which mission ranks are unlocked.
        /// </summary>
        public int sector;
        /// <summary>
        /// Name of the mission whose briefing was opened most recently from the mission list.
        /// </summary>
        public string missionChoice;
        #endregion

        /// <summary>
        /// Default menu for sector 0. The timer starts at 300, equal to clickDelay, so any key
        /// still held when the menu appears is ignored for its first 300 ms.
        /// </summary>
        public Menu()
        {
            timer = 300;
            clickDelay = 300;
            moveDelay = 150;
            texMainPath = "MenuScreen";
            sector = 0;
        }

        /// <summary>
        /// Same start-up lockout as the default constructor, but with a chosen background asset and
        /// sector.
        /// </summary>
        public Menu(string filename, int spaceSector)
        {
            timer = 300;
            clickDelay = 300;
            moveDelay = 150;
            texMainPath = filename;
            sector = spaceSector;
        }

        /// <summary>
        /// Advances the menu by one frame. The order is: count timer down, filter the missions,
        /// recompute free AP, handle input only when timer has reached 0, then update the star
        /// field and set the font colour. container is passed by ref and is handed on by ref to the
        /// save-list load and save calls. menu is forwarded only to system.Save.
        /// </summary>
        public void Update(GameTime gametime, PlayerIndex pIndex, List<Mission> missions, List<Mission> fullMissions, Menu menu, ref StorageContainer container, StorageDeviceManager deviceManager, 
            System system, List<Ship> ships, List<Mail> mails, List<Ship> storeShips, TEA.Sound sound, GraphicsDevice device, Camera camera, AchievementHandler achievementHandler, 
            List<Achievement> achievements, Font font, List<SupportAbility> abilities, Player player, Galaxy galaxy, Ship playerShip, SpaceStation station, Clock clock)
        {
            // Both devices are sampled once here, so every handler below sees the same snapshot
            // for this frame.
            KeyboardState keyState = Keyboard.GetState();
            GamePadState gamePadState = GamePad.GetState(pIndex);

            // ElapsedGameTime.Milliseconds is the millisecond part of the frame time. Input is
            // read only once the sum of frame times has used up the last lockout. Flooring the
            // timer at 0 lets the timer == 0 tests below work as the "ready" signal.
            timer -= gametime.ElapsedGameTime.Milliseconds;
            if (timer <= 0)
                timer = 0;

            // Removes mission when not in the correct sector
            missions = missions.FindAll(delegate(Mission e) { return e.sector == sector && e.rank <= player.sectorRanks[sector]; });

            // Available AP in Menu
            player.ap = player.maxAp;
            // Free AP is rebuilt from scratch every frame as maxAp minus the cost of each equipped
            // ability. The Support screen can therefore equip or unequip freely, and the next
            // frame always shows the correct balance. Example: maxAp 10 with equipped costs 3 and
            // 4 gives ap 3.
            foreach (SupportAbility i in abilities)
                if (i.isEquipped)
                    player.ap -= i.apCost;

            #region Input
            // Everything inside runs only on a frame where the lockout has expired. Each handler
            // then reloads timer, so holding a key repeats at moveDelay or clickDelay intervals
            // rather than every frame.
            if (timer == 0)
            {
                #region scroll up
                // Thumbstick Y above 0.5 counts as Up, so a light tilt near the centre does not
                // move the cursor.
                if (keyState.IsKeyDown(Keys.Up) || gamePadState.ThumbSticks.Left.Y > 0.5)
                {
                    // Decrease the selection variable
                    if (currentState != CurrentState.Exit)
                    {
                        // In ShipSelect and BuyShip the detail layers show the ship at pos[0]. Up
                        // therefore always moves pos[0]: at layer 1 it changes which ship is
                        // shown, and at layer 2, the confirm prompt, it is frozen so the confirmed
                        // ship cannot change under the prompt.
                        if (currentState != CurrentState.BuyShip && currentState != CurrentState.ShipSelect)
                        {
                            // Floored at row 0 rather than wrapping to the bottom.
                            pos[layer].Y--;
                            if (pos[layer].Y <= 0)
                                pos[layer].Y = 0;
                        }
                        else
                        {
                            if (layer != 2)
                                pos[0].Y--;
                            if (pos[0].Y <= 0)
                                pos[0].Y = 0;
                        }
                    }

                    // Screen Reducer
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 0 && Main.screenSize.Y >= 0)
                        Main.screenSize.Y--;
                    // On the Config screen-size option, Up shrinks the height and Down grows it;
                    // on the screen-position option, Up and Down move the top edge. Each step is
                    // taken only while the value passes the bound checked just before it.
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 1 && Main.screenSize.Height >= 300)
                        Main.screenSize.Height--;

                    // A cursor step uses the short lockout, even when the row did not change
                    // because it was already at the top.
                    timer = moveDelay;
                    // No cursor sound on the Mail screen, where a briefing voice may be playing.
                    if (currentState != CurrentState.Mail)
                        sound.PlaySfx("Cursor");
                }
                #endregion

                #region Scroll down
                // Rows grow here first and are then clamped per screen by the checks below, so the
                // last row of each list acts as a floor. For example, Down on a four-item Support
                // list at row 3 gives 4, which is clamped back to 3.
                if (keyState.IsKeyDown(Keys.Down) || gamePadState.ThumbSticks.Left.Y < -0.5)
                {
                    // Increase the selection variable
                    if (currentState != CurrentState.Exit)
                    {
                        // The same pos[0] rule as for Up in ShipSelect and BuyShip: Down moves the
                        // shown ship at layer 1 and does nothing at layer 2.
                        if (currentState != CurrentState.BuyShip && currentState != CurrentState.ShipSelect)
                            pos[layer].Y++;
                        else if(layer != 2)
                            pos[0].Y++;
                    }
                    // Stays on option 10
                    if (currentState == CurrentState.Hub && pos[layer].Y >= 10)
                        pos[layer].Y = 10;
                    // prevents exit of index
                    if (currentState == CurrentState.Mail && pos[layer].Y > mails.Count - 1)
                        pos[layer].Y = mails.Count - 1;
                    // Math.Max keeps the cursor at 0 when no mission in this sector is unlocked.
                    // Example: an empty list gives Max(-1, 0) = 0, and the confirm branch below
                    // then refuses to open a briefing because missions.Count is 0.
                    if (currentState == CurrentState.MissionSelect && pos[layer].Y > missions.Count - 1)
                        pos[layer].Y = Math.Max(missions.Count - 1, 0);
                    // The clamp uses pos[0] because ShipSelect and BuyShip never move pos[1] or
                    // pos[2].
                    if (currentState == CurrentState.ShipSelect && pos[0].Y > ships.Count - 1)
                        pos[0].Y = ships.Count - 1;
                    if (currentState == CurrentState.BuyShip && pos[0].Y > storeShips.Count - 1)
                        pos[0].Y = storeShips.Count - 1;
                    if (currentState == CurrentState.Support && pos[layer].Y > abilities.Count - 1)
                        pos[layer].Y = abilities.Count - 1;
                    if (currentState == CurrentState.Achievement && pos[layer].Y > achievements.Count - 1)
                        pos[layer].Y = achievements.Count - 1;
                    // The Config screen has five options, 0 to 4: position, size, controls,
                    // difficulty and colour.
                    if (currentState == CurrentState.Config && layer == 0 && pos[layer].Y > 4)
                        pos[layer].Y = 4;

                    // Screen Enlarger
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 0 && Main.screenSize.Y <= 300)
                        Main.screenSize.Y++;
                    // Width and height have separate ranges: the height stays between 300 and 600,
                    // and the width between 400 and 800.
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 1 && Main.screenSize.Height <= 600)
                        Main.screenSize.Height++;
                    // Caps the save-slot cursor at the last slot that LoadSaveFiles reported.
                    if (currentState == CurrentState.System && pos[layer].Y > system.saveFiles.Count - 1)
                        pos[layer].Y = system.saveFiles.Count - 1;
                    // The RGB sub-rows (option 4) only have rows 0–2. The other options have no
                    // rows, so Down keeps pos[1] at 0 there.
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y < 4)
                        pos[layer].Y = 0;
                    // Rows 0, 1 and 2 of the colour option are the R, G and B channels.
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 4 && pos[layer].Y > 2)
                        pos[layer].Y = 2;

                    timer = moveDelay;
                    if (currentState != CurrentState.Mail)
                        sound.PlaySfx("Cursor");
                }
                #endregion

                #region Config (Menu)
                // Left and Right have no list to move through. They only step values on the Config
                // screen's second layer, but they still play the cursor sound and reload the
                // lockout on every screen.
                if (keyState.IsKeyDown(Keys.Left) || gamePadState.ThumbSticks.Left.X < -0.5)
                {
                    // Screen Reducer
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 0 && Main.screenSize.X >= 0)
                        Main.screenSize.X--;
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 1 && Main.screenSize.Width >= 400)
                        Main.screenSize.Width--;

                    // Difficulty Reducer
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 3)
                    {
                        // The timer == 0 test in each of the three branches stops one press from
                        // changing the difficulty twice. Example: on Rookie, the first branch
                        // switches to Lancer and sets timer to 150, so the Lancer branch below
                        // sees 150 and does not go on to Pilot. Left cycles Rookie to Lancer,
                        // Pilot to Rookie and Lancer to Pilot, each paired with its multiplier of
                        // 0.8, 1 or 1.5.
                        if (Main.currentDifficulty == Main.CurrentDifficulty.Rookie && timer == 0)
                        {
                            Main.currentDifficulty = Main.CurrentDifficulty.Lancer;
                            Main.difficulty = 1.5f;
                            timer = moveDelay;
                        }
                        if (Main.currentDifficulty == Main.CurrentDifficulty.Pilot && timer == 0)
                        {
                            Main.currentDifficulty = Main.CurrentDifficulty.Rookie;
                            Main.difficulty = 0.8f;
                            timer = moveDelay;
                        }
                        if (Main.currentDifficulty == Main.CurrentDifficulty.Lancer && timer == 0)
                        {
                            Main.currentDifficulty = Main.CurrentDifficulty.Pilot;
                            Main.difficulty = 1f;
                            timer = moveDelay;
                        }
                    }
                    // On the colour option, pos[1] picks the channel and Left lowers it by 5.
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 4)
                    {
                        if (pos[layer].Y == 0)
                        {
                            // Channels are bytes, so anything under 5 is set straight to 0 instead
                            // of being lowered by 5. Example: R at 3 becomes 0.
                            if (menuColor.R < 5)
                                menuColor.R = 0;
                            else
                                menuColor.R -= 5;
                        }
                        if (pos[layer].Y == 1)
                        {
                            if (menuColor.G < 5)
                                menuColor.G = 0;
                            else
                                menuColor.G -= 5;
                        }
                        if (pos[layer].Y == 2)
                        {
                            if (menuColor.B < 5)
                                menuColor.B = 0;
                            else
                                menuColor.B -= 5;
                        }
                    }
                    // This reload also follows the difficulty branches, so the lockout is
                    // moveDelay whichever branch ran.
                    timer = moveDelay;
                    sound.PlaySfx("Cursor");
                }

                // The mirror image of Left: it moves the screen right and widens it, and raises
                // the selected colour channel.
                if (keyState.IsKeyDown(Keys.Right) || gamePadState.ThumbSticks.Left.X > 0.5)
                {
                    // Screen Enlarger
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 0 && Main.screenSize.X <= 400)
                        Main.screenSize.X++;
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 1 && Main.screenSize.Width <= 800)
                        Main.screenSize.Width++;

                    // Difficulty Increaser
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 3)
                    {
                        // Right cycles the other way, Rookie to Pilot to Lancer and back to
                        // Rookie. As on Left, setting timer inside each branch stops the later
                        // branches in the same press.
                        if (Main.currentDifficulty == Main.CurrentDifficulty.Rookie && timer == 0)
                        {
                            Main.currentDifficulty = Main.CurrentDifficulty.Pilot;
                            Main.difficulty = 1f;
                            timer = moveDelay;
                        }
                        if (Main.currentDifficulty == Main.CurrentDifficulty.Pilot && timer == 0)
                        {
                            Main.currentDifficulty = Main.CurrentDifficulty.Lancer;
                            Main.difficulty = 1.5f;
                            timer = moveDelay;
                        }
                        if (Main.currentDifficulty == Main.CurrentDifficulty.Lancer && timer == 0)
                        {
                            Main.currentDifficulty = Main.CurrentDifficulty.Rookie;
                            Main.difficulty = 0.8f;
                            timer = moveDelay;
                        }
                    }
                    if (currentState == CurrentState.Config && layer == 1 && pos[0].Y == 4)
                    {
                        if (pos[layer].Y == 0)
                        {
                            // Above 250 the channel is set straight to 255 instead of being raised
                            // by 5. Example: G at 252 becomes 255.
                            if (menuColor.R > 250)
                                menuColor.R = 255;
                            else
                                menuColor.R += 5;
                        }
                        if (pos[layer].Y == 1)
                        {
                            if (menuColor.G > 250)
                                menuColor.G = 255;
                            else
                                menuColor.G += 5;
                        }
                        if (pos[layer].Y == 2)
                        {
                            if (menuColor.B > 250)
                                menuColor.B = 255;
                            else
                                menuColor.B += 5;
                        }
                    }

                    timer = moveDelay;
                    sound.PlaySfx("Cursor");
                }
                #endregion

                #region back key
                // Each screen steps back exactly one level. The checks run in sequence, so a check
                // for a shallower layer comes before the deeper one that lands on it; otherwise
                // one press would fall through two levels.
                if (keyState.IsKeyDown(Keys.Escape) || gamePadState.IsButtonDown(Buttons.B))
                {
                    // Time Spare
                    if (currentState == CurrentState.Mail && layer == 0)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }
                    // Back to the first (of the second) menu
                    if (currentState == CurrentState.Mail && layer == 1)
                    {
                        layer = 0;
                        timer = clickDelay;
                        // Closing an open mail ends its voice briefing and brings the music volume
                        // back, matching the SoftenMusic and PlayBriefing calls made when it
                        // opened.
                        sound.StopBriefing();
                        sound.UnSoftenMusic();
                    }
                    // Time Spare
                    if (currentState == CurrentState.MissionSelect && layer == 0)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }
                    // Back to the first (of the second) menu
                    if (currentState == CurrentState.MissionSelect && layer == 1)
                    {
                        layer = 0;
                        timer = clickDelay;
                        sound.StopBriefing();
                        sound.UnSoftenMusic();
                    }
                    // Time Spare
                    if (currentState == CurrentState.ShipSelect && layer == 0)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }
                    // Back to the first (of the second) menu
                    if (currentState == CurrentState.ShipSelect && layer == 1)
                    {
                        // Both ship screens go from the detail view back to the list, with pos[0]
                        // still on the same ship.
                        layer = 0;
                        timer = clickDelay;
                    }
                    // Back to the second (of the third) menu
                    if (currentState == CurrentState.ShipSelect && layer == 2)
                    {
                        // From the confirm prompt the press returns to the detail view, not to the
                        // list.
                        layer = 1;
                        timer = clickDelay;
                    }
                    // Same For Buying
                    // Time Spare
                    if (currentState == CurrentState.BuyShip && layer == 0)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }
                    // Back to the first (of the second) menu
                    if (currentState == CurrentState.BuyShip && layer == 1)
                    {
                        layer = 0;
                        timer = clickDelay;
                    }
                    // Back to the second (of the third) menu
                    if (currentState == CurrentState.BuyShip && layer == 2)
                    {
                        layer = 1;
                        timer = clickDelay;
                    }
                    // Time Spare
                    if (currentState == CurrentState.Support && layer == 0)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }
                    // Back to the first (of the second) menu
                    if (currentState == CurrentState.Support && layer == 1)
                    {
                        layer = 0;
                        timer = clickDelay;
                    }

                    // Time Spare
                    if (currentState == CurrentState.Achievement)
                    {
                        // Achievement and System have one layer, so Back always returns to the hub
                        // from them.
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }

                    // Time Spare
                    if (currentState == CurrentState.System)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }

                    // Back to the first (of the second) menu
                    if (currentState == CurrentState.Config && layer == 1)
                    {
                        // Config checks layer 1 before layer 0, the opposite order to the other
                        // screens. The layer 0 check below therefore also requires timer == 0,
                        // which this branch has just made false, so one press does not leave
                        // Config entirely.
                        layer = 0;
                        timer = clickDelay;
                    }

                    // Time Spare
                    if (currentState == CurrentState.Config && layer == 0 && timer == 0)
                    {
                        currentState = CurrentState.Hub;
                        timer = clickDelay;
                    }

                    // Time Spare
                    if (currentState == CurrentState.Hub)
                        timer = clickDelay;

                    // Time Spare
                    if (currentState == CurrentState.Exit)
                    {
                        // Exit is entered only from hub rows 9 or 10, so Back cancels the prompt
                        // and returns to the hub.
                        if (pos[layer].Y == 9 || pos[layer].Y == 10)
                            currentState = CurrentState.Hub;
                    }

                    // Time Spare
                    timer = clickDelay;
                    // After a layer change, this zeroes the cursor of the layer now showing,
                    // unless it is a submenu's first layer, so a list keeps its place when a
                    // detail view or prompt closes. Any return to the hub zeroes pos[0], so the
                    // hub cursor comes back to MAIL, and Back on the hub itself does the same.
                    if(layer !=0 || currentState == CurrentState.Hub)
                        pos[layer] = Vector2.Zero;
                    sound.PlaySfx("Cursor");
                }
                #endregion
                #region enter key
                // The hub branch comes first and sets timer to clickDelay. Each submenu branch
                // after it requires timer == 0, so the press that opens a screen is not also read
                // as a confirm inside that screen.
                if (keyState.IsKeyDown(Keys.Enter) || gamePadState.IsButtonDown(Buttons.A))
                {
                    // Main Menu
                    if (currentState == CurrentState.Hub)
                    {
                        // Confirm on the hub only chooses the next state. Each screen's own work
                        // starts on a later press.
                        if (pos[layer].Y == 0)
                            currentState = CurrentState.Mail;
                        if (pos[layer].Y == 1)
                            currentState = CurrentState.MissionSelect;
                        if (pos[layer].Y == 2)
                            currentState = CurrentState.ShipSelect;
                        // Update has no confirm or back handling for Launching.
                        if (pos[layer].Y == 3)
                            currentState = CurrentState.Launching;
                        if (pos[layer].Y == 4)
                            currentState = CurrentState.BuyShip;
                        if (pos[layer].Y == 5)
                            currentState = CurrentState.Support;
                        if (pos[layer].Y == 6)
                            currentState = CurrentState.Achievement;
                        if (pos[layer].Y == 7)
                            currentState = CurrentState.Config;
                        // The state is set before the save list loads, so the System screen opens
                        // even if LoadSaveFiles throws. The exception is caught and dropped, and
                        // the list keeps whatever it held before.
                        if (pos[layer].Y == 8)
                            try
                            {
                                currentState = CurrentState.System;
                                system.LoadSaveFiles(ref container, deviceManager);
                            }
                            catch { }
                        // Rows 9 and 10 both open the same "Are you Sure?" prompt.
                        if (pos[layer].Y == 9 || pos[layer].Y == 10)
                        {
                            currentState = CurrentState.Exit;
                        }
                        // Time Spare
                        timer = clickDelay;
                        // The cursor is kept on rows 9 and 10 because the Exit prompt's Back
                        // handler checks it. Any other row is zeroed so the submenu that opens
                        // starts at its top row.
                        if(pos[layer].Y != 9 && pos[layer].Y != 10)
                            pos[layer] = Vector2.Zero;
                    }
                    #region Mail
                    if (currentState == CurrentState.Mail)
                    {
                        if (layer == 0 && timer == 0)
                        {
                            // Only the first opening of a mail records mailSlot and raises
                            // levelChanged. Reopening a read mail skips this.
                            if (!mails[(int)pos[0].Y].isRead)
                            {
                                levelChanged = true;
                                mailSlot = (int)pos[0].Y;
                            }

                            // plays briefing audio
                            sound.SoftenMusic();
                            // The music is lowered before the mail's voice plays; the Back handler
                            // and the second confirm below undo both steps.
                            sound.PlayBriefing(mails[(int)pos[0].Y].voice);

                            mails[(int)pos[0].Y].isRead = true;
                            // Resets the mail's pos field to 0 each time the mail is opened.
                            mails[(int)pos[0].Y].pos = 0;
                            // Setting timer right after layer++ stops the layer 1 branch below
                            // from closing the mail in the same press.
                            layer++;
                            timer = clickDelay;
                        }
                        if (layer == 1 && timer == 0)
                        {
                            layer = 0;
                            timer = clickDelay;
                            sound.StopBriefing();
                            sound.UnSoftenMusic();
                        }
                    }
                    #endregion
                    #region Mission Launchpad
                    if (currentState == CurrentState.MissionSelect)
                    {
                        // An empty mission list never opens a briefing, so the briefing screen in
                        // Draw never indexes an empty list from here.
                        if (layer == 0 && timer == 0 && missions.Count > 0)
                        {
                            sound.SoftenMusic();
                            sound.PlayBriefing(missions[(int)pos[0].Y].briefingAudio);

                            // Records the chosen mission's name while the briefing is open. This
                            // branch does nothing more at layer 1.
                            missionChoice = missions[(int)pos[0].Y].name;

                            layer++;
                            timer = clickDelay;
                        }
                    }
                    #endregion
                    #region ShipSelect
                    if (currentState == CurrentState.ShipSelect)
                    {
                        #region select
                        // Ship selection takes three presses: open the detail view, open the
                        // "Equip Ship?" prompt, then confirm. The timer set in each step keeps the
                        // next step from running in the same press.
                        if (layer == 0 && timer == 0)
                        {
                            layer++;
                            timer = clickDelay;
                        }
                        #endregion
                        #region confirm
                        if (layer == 1 && timer == 0)
                        {
                            layer++;
                            timer = clickDelay;
                        }
                        if (layer == 2 && timer == 0)
                        {
                            // Equipping stores only the ship's name; Draw compares names to mark
                            // the equipped ship.
                            system.selectedShip = ships[(int)pos[0].Y].name;
                            layer = 0;
                            timer = clickDelay;
                        }
                        #endregion

                    }
                    #endregion
                    #region BuyShip
                    if (currentState == CurrentState.BuyShip)
                    {
                        #region select
                        // The shop follows the same three-press flow as ShipSelect, but the third
                        // press buys or upgrades.
                        if (layer == 0 && timer == 0)
                        {
                            layer++;
                            timer = clickDelay;
                        }
                        #endregion
                        #region confirm
                        // Moving to the prompt fixes the upgrade price for the shown ship so Draw
                        // can display it. Example: price 1000 at level 2 gives 1000 / 2 * (1 + 1)
                        // = 1000, and at level 3 it gives 500 * 2.5 = 1250.
                        if (layer == 1 && timer == 0)
                        {
                            // upgraded price 175 #X
                            priceUpgrade = (int)(storeShips[(int)pos[0].Y].price / 2 * (1 + (0.5f * storeShips[(int)pos[0].Y].level)));
                            layer++;
                            timer = clickDelay;
                        }
                        if (layer == 2 && timer == 0)
                        {
                            // Ownership is matched by name. It is worked out before either branch
                            // runs, so a purchase in this press leaves isInList false and cannot
                            // also trigger the upgrade branch.
                            bool isInList = false;
                            foreach (Ship i in ships)
                                if (i.name == storeShips[(int)pos[0].Y].name)
                                    isInList = true;
                            // Buying adds a fresh Ship built from the name, not the shop entry
                            // itself, then returns to the list. A refused buy leaves the prompt
                            // open.
                            if (!isInList && system.credits >= storeShips[(int)pos[0].Y].price)
                            {
                                system.credits -= storeShips[(int)pos[0].Y].price;
                                ships.Add(new Ship(storeShips[(int)pos[0].Y].name));
                                layer = 0;
                                timer = clickDelay;

                                // Achievement Management
                                // do not need a check, since if it is new, then it is beating it
                                achievementHandler.GetAchievement("Collector", achievements).variable = ships.Count;
                                levelChanged = true;
                            }
                            // An upgrade needs an owned ship below level 30, below half the
                            // player's level, and enough credits. Example: at player level 10, a
                            // ship can be raised while its level is under 5. The prompt stays open
                            // after an upgrade, so repeated presses keep upgrading while the rules
                            // allow.
                            if (isInList && storeShips[(int)pos[0].Y].level < 30 && storeShips[(int)pos[0].Y].level < player.level /2 && system.credits >= priceUpgrade)
                            {
                                system.credits -= priceUpgrade;
                                // The level is raised on the shop entry and then copied by name to
                                // the owned ship, so both lists agree.
                                storeShips[(int)pos[0].Y].level++;
                                // Update both Lists, the equipped one deals damage
                                foreach (Ship i in ships)
                                    if (i.name == storeShips[(int)pos[0].Y].name)
                                        i.level = storeShips[(int)pos[0].Y].level;
                                // then update the new price
                                priceUpgrade = (int)(storeShips[(int)pos[0].Y].price / 2 * (1 + (0.5f * storeShips[(int)pos[0].Y].level)));

                                // Achievement Management
                                if (achievementHandler.GetAchievement("Light Class", achievements).variable < storeShips[(int)pos[0].Y].level)
                                    achievementHandler.GetAchievement("Light Class", achievements).variable = storeShips[(int)pos[0].Y].level;
                                // All three class achievements are raised to the new level
                                // whenever they are below it; each keeps the highest level
                                // reached.
                                if (achievementHandler.GetAchievement("Mid Class", achievements).variable < storeShips[(int)pos[0].Y].level)
                                    achievementHandler.GetAchievement("Mid Class", achievements).variable = storeShips[(int)pos[0].Y].level;
                                if (achievementHandler.GetAchievement("Heavy Class", achievements).variable < storeShips[(int)pos[0].Y].level)
                                    achievementHandler.GetAchievement("Heavy Class", achievements).variable = storeShips[(int)pos[0].Y].level;
                                levelChanged = true;
                            }
                        }
                        #endregion

                    }
                    #endregion
                    #region Support (Menu)
                    if (currentState == CurrentState.Support)
                    {
                        #region select
                        if (layer == 0 && timer == 0)
                        {
                            // A bought ability toggles between equipped and unequipped. Equipping
                            // needs enough free AP, which Update rebuilt at the top of this frame.
                            // An ability not yet bought opens the buy prompt instead.
                            if (abilities[(int)pos[layer].Y].isBought)
                            {
                                if (!abilities[(int)pos[layer].Y].isEquipped)
                                {
                                    if (player.ap >= abilities[(int)pos[layer].Y].apCost)
                                        abilities[(int)pos[layer].Y].isEquipped = true;
                                }
                                else
                                    abilities[(int)pos[layer].Y].isEquipped = false;
                            }
                            else
                                layer++;
                            // This reload also covers the step to layer 1, which keeps the confirm
                            // branch below from buying on the same press.
                            timer = clickDelay;
                        }
                        #endregion
                        #region confirm
                        // The purchase needs enough credits. It sets no timer of its own and
                        // relies on the general reload at the end of the confirm handler. A
                        // refused buy keeps the prompt open.
                        if (layer == 1 && timer == 0 && system.credits >= abilities[(int)pos[0].Y].cost)
                        {
                            abilities[(int)pos[0].Y].isBought = true;
                            system.credits -= abilities[(int)pos[0].Y].cost;
                            layer = 0;
                        }
                        #endregion
                    }
                    #endregion
                    #region system
                    // The slot saved is the highlighted row. Achievements are written first, then
                    // the game, then the slot list is reloaded so the new entry shows. Any failure
                    // moves the cursor back to slot 0.
                    if (currentState == CurrentState.System && timer == 0)
                    {
                        try
                        {
                            achievementHandler.Save(deviceManager, ref container, achievements);
                            system.Save((int)pos[layer].Y, ref container, deviceManager, menu, fullMissions, ships, mails, storeShips, abilities, player, galaxy, playerShip, clock, station);
                            system.LoadSaveFiles(ref container, deviceManager);
                            timer = clickDelay;
                        }
                        catch
                        {
                            pos[layer].Y = 0;
                            timer = clickDelay;
                        }
                    }
                    #endregion

                    #region Config (Menu)
                    // As with Back, layer 1 is checked before layer 0. Setting timer here stops
                    // the layer 0 branch from reopening the option in the same press.
                    if (currentState == CurrentState.Config && layer == 1 && timer == 0)
                    {
                        layer = 0;
                        timer = clickDelay;
                    }
                    // Every option except row 2, the fixed controls list, opens a second layer
                    // where Left and Right edit a value.
                    if (currentState == CurrentState.Config && layer == 0 && timer == 0)
                    {
                        // Explicit coder for keys Menu selection
                        if (pos[0].Y != 2)
                            layer = 1;
                        timer = clickDelay;
                    }
                    #endregion
                    // This makes sure every confirm press in a submenu reloads timer, even when no
                    // branch above acted, for example a purchase refused for lack of credits. Hub
                    // and the mission briefing are left out: Main confirms the briefing on this
                    // press and reloads timer itself.
                    if (currentState != CurrentState.Hub && (currentState != CurrentState.MissionSelect || layer == 0) && timer == 0)
                        timer = clickDelay;
                    // The confirm sound plays on every accepted press, including a purchase
                    // refused for lack of credits.
                    sound.PlaySfx("Decision");
                }
                #endregion
            }
            #endregion

            #region Stars
            // Star generation
            if (stars.Count <= 500)
            {
                // While 500 or fewer stars exist, five more are added each frame, so the count
                // settles at up to 505. Each star starts at a random offset from the camera: x
                // from -500 to 499, y from -400 to 399 and z from -1200 to -901.
                for (int i = 0; i < 5; i++)
                {
                    stars.Add(new Particle());
                    // Star Equip
                    stars[stars.Count - 1].pos = new Vector3(rand.Next(1000)-500, rand.Next(800)-400, rand.Next(300) - 1200) + camera.pos;
                    // Every star moves along negative X.
                    stars[stars.Count - 1].speed = new Vector3(-4, 0, 0);
                    // A pitch of 1.57 rad is close to a quarter turn.
                    stars[stars.Count - 1].rotation = Quaternion.CreateFromYawPitchRoll(0, 1.57f, 0);
                }
            }

            // Star Cycling
            foreach (Particle i in stars)
                i.Update(gametime);
            // Removing from the back means a RemoveAt does not shift the stars that are still to
            // be checked.
            for (int i = stars.Count - 1; i >= 0; i--)
                if(stars[i].isDone)
                    stars.RemoveAt(i);

            #endregion

            // Font Setting
            font.color = new Color(menuColor.R + 200, menuColor.G + 200, menuColor.B + 200);
        }

        /// <summary>
        /// Renders the current screen. It must see the same missions, ships and cursor state as the
        /// last Update, because it indexes the lists with pos[0] without its own range checks.
        /// </summary>
        public void Draw(SpriteBatch batch, System system, Font font, List<Mission> missions, List<Ship> ships, List<Mail> mails, List<Ship> storeShips, List<Achievement> achievements, 
            List<SupportAbility> abilities, Player player)
        {
            // The background is drawn first so everything after it sits on top.
            batch.Draw(texMain, new Rectangle(0, 0, 800, 600), Color.White);

            // Removes mission when not in the correct sector
            missions = missions.FindAll(delegate(Mission e) { return e.sector == sector && e.rank <= player.sectorRanks[sector]; });

            #region Main Hub
            // Exit reuses the hub screen and adds its prompt box at the end of this block.
            if (currentState == CurrentState.Hub || currentState == CurrentState.Exit)
            {
                // Marks entries that hold something new
                bool isNew = false;
                // "-New-" is added to MAIL when any mail is unread.
                foreach (Mail i in mails)
                    if (!i.isRead)
                        isNew = true;
                if (!isNew)
                    font.Draw(batch, font.large, "MAIL", new Vector2(96, 64));
                if (isNew)
                    font.Draw(batch, font.large, "MAIL -New-", new Vector2(96, 64));

                isNew = false;
                // A mission counts as new when isVr is false. The mission list labels those
                // "Incomplete" and the isVr ones "Complete".
                foreach (Mission i in missions)
                    if (!i.isVr)
                        isNew = true;
                if (!isNew)
                    font.Draw(batch, font.large, "MISSIONS", new Vector2(96, 96));
                else
                    font.Draw(batch, font.large, "MISSIONS -New-", new Vector2(96, 96));
                font.Draw(batch, font.large, "HANGAR", new Vector2(96, 128));
                font.Draw(batch, font.large, "LAUNCH", new Vector2(96, 160));
                // The shop is marked new while it offers more ships than the player owns.
                if (storeShips.Count <= ships.Count)
                    font.Draw(batch, font.large, "R'n'D SHOP", new Vector2(96, 192));
                else
                    font.Draw(batch, font.large, "R'n'D SHOP -New-", new Vector2(96, 192));

                isNew = false;
                // TALENTS is marked new while any ability is not yet bought.
                foreach (SupportAbility i in abilities)
                    if (!i.isBought)
                        isNew = true;
                if (!isNew)
                    font.Draw(batch, font.large, "TALENTS", new Vector2(96, 224));
                else
                    font.Draw(batch, font.large, "TALENTS -New-", new Vector2(96, 224));
                font.Draw(batch, font.large, "MEDALS", new Vector2(96, 256));
                font.Draw(batch, font.large, "CONFIG", new Vector2(96, 288));

                font.Draw(batch, font.large, "DATA SAVE", new Vector2(96, 320));
                font.Draw(batch, font.large, "TO TITLE", new Vector2(96, 352));
                font.Draw(batch, font.large, "SHUTDOWN", new Vector2(96, 384));
                
                // Hub rows sit 32 px apart from y 64, and the cursor sits 4 px lower. Example: row
                // 3, LAUNCH at y 160, puts the cursor at 164.
                system.DrawCursor(batch, new Rectangle(96, (64 + (32 * (int)pos[layer].Y)) + 4, 320, 32));

                // Draw the A button next to the suggestion

                batch.Draw(system.buttons["A"], new Rectangle(64, 64 + (32 * (int)pos[layer].Y), 32, 32), Color.White);

                // Game Timer
                font.Draw(batch, font.large, "Time: " + timerString, new Vector2(480, 64));

                //credits
                font.Draw(batch, font.large, "Credits: " + system.credits, new Vector2(64, 512));

                // Drawn after the hub rows so it covers TO TITLE and SHUTDOWN.
                if (currentState == CurrentState.Exit)
                {
                    // Decision for exit
                    batch.Draw(system.cursorTex, new Rectangle(32, 336, 736, 128), new Color(200, 200, 255, 75));
                    font.Draw(batch, font.xLarge, "Are you Sure?", new Vector2(96, 352));

                    batch.Draw(system.buttons["A"], new Rectangle(128, 448, 32, 32), Color.White);
                    font.Draw(batch, font.small, "Confirm", new Vector2(176, 448), Color.White);

                    batch.Draw(system.buttons["B"], new Rectangle(576, 448, 32, 32), Color.White);
                    font.Draw(batch, font.small, "Cancel", new Vector2(624, 448), Color.White);

                }
            }
            #endregion


            #region Mail Display
            if (currentState == CurrentState.Mail)
            {
                // The list view. Layer 1 shows the open mail instead.
                if (layer == 0)
                {
                    Color missionColor = new Color(100, 100, 100);

                    // pages constants for displaying mails
                    int firstmail = 0;
                    // The page holds 11 rows: rows 0–10 are page 0, 11–21 page 1, 22–32 page 2,
                    // and 33 onward page 3. The page number stops at 3.
                    int page = 0;
                    if (pos[0].Y > 10)
                        page = 1;
                    if (pos[0].Y > 21)
                        page = 2;
                    if (pos[0].Y > 32)
                        page = 3;
                    // The first index on the page; each row is drawn at 96 + 32 × (index −
                    // slotmail). Example: cursor at 15 gives page 1 starting at mail 11, with the
                    // cursor on screen row 4 at y 224.
                    int slotmail = 11 * page;

                    // delivering each page
                    for (firstmail = slotmail; firstmail <= slotmail + 10; firstmail++)
                    {
                        if (missions != null && firstmail < mails.Count)
                        {
                            // Mark the unread mails
                            if (!mails[firstmail].isRead)
                                font.Draw(batch, font.medium, mails[firstmail].name + "  --New--", new Vector2(96, 96 + (32 * (firstmail - (11 * page)))));
                            if (mails[firstmail].isRead)
                                font.Draw(batch, font.medium, mails[firstmail].name + "", new Vector2(96, 96 + (32 * (firstmail - (11 * page)))));
                        }
                    }
                    // (count − 1) / 11 + 1 rounds up to whole pages. Example: 12 mails give 2
                    // pages. With no mail, C# truncation turns −1 / 11 into 0, so it shows "1 of
                    // 1".
                    font.Draw(batch, font.medium, "Page: " + (page + 1) + " of " + ((mails.Count - 1) / 11 + 1), new Vector2(96, 480));

                    system.DrawCursor(batch, new Rectangle(96, (96 + 32 * ((int)pos[layer].Y - (11 * page))), 544, 32));

                    // Draw the A button next to the suggestion
                    batch.Draw(system.buttons["A"], new Rectangle(64, 96 + (32 * ((int)pos[layer].Y - (11 * page))), 32, 32), Color.White);

                    // Draw the B Button

                    batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);
                }
                if (layer == 1)
                {
                    // The open mail draws its own content. The thumbstick icon shows next to it.
                    mails[(int)pos[0].Y].Draw(batch, font);

                    // Draw the thumbstick button
                    batch.Draw(system.buttons["LeftThumbstick"], new Rectangle(672, 480, 32, 32), Color.White);
                }
            }
            #endregion
            #region Mission List
            if (currentState == CurrentState.MissionSelect)
            {
                if (layer == 0)
                {
                    Color missionColor = new Color(100, 100, 100);

                    // pages constants for displaying missions
                    int firstmission = 0;
                    int page = 0;
                    // The same 11-row paging as the mail list, applied to the filtered missions.
                    if (pos[0].Y > 10)
                        page = 1;
                    if (pos[0].Y > 21)
                        page = 2;
                    if (pos[0].Y > 32)
                        page = 3;
                    int slotmission = 11 * page;

                    // delivering each page
                    for (firstmission = slotmission; firstmission <= slotmission + 10; firstmission++)
                    {
                        if (missions != null && firstmission < missions.Count)
                        {
                            // Draw the A button next to the suggestion
                            batch.Draw(system.buttons["A"], new Rectangle(64, 96 + (32 * ((int)pos[layer].Y - (11 * page))), 32, 32), Color.White);

                            // display etc
                            font.Draw(batch, font.medium, missions[firstmission].name + "", new Vector2(96, 96 + (32 * (firstmission - (11 * page)))));

                            // Does not loop on VR
                            if (!missions[firstmission].isVr)
                            {
                                // Missions not flagged isVr show their full reward and read
                                // "Incomplete" until active.
                                font.Draw(batch, font.medium, "Reward: " + missions[firstmission].rewardCredits, new Vector2(352, 96 + (32 * (firstmission - (11 * page)))));

                                if (!missions[firstmission].isActive)
                                    font.Draw(batch, font.medium, "Incomplete", new Vector2(512, 96 + (32 * (firstmission - (11 * page)))));
                                else
                                    font.Draw(batch, font.medium, "Active!", new Vector2(512, 96 + (32 * (firstmission - (11 * page)))));
                            }
                            else
                            {
                                // Missions flagged isVr show half the reward, e.g. 1000 shows as
                                // 500, and read "Complete" unless active.
                                font.Draw(batch, font.medium, "Reward: " + missions[firstmission].rewardCredits / 2, new Vector2(352, 96 + (32 * (firstmission - (11 * page)))));

                                if (!missions[firstmission].isActive)
                                    font.Draw(batch, font.medium, "Complete", new Vector2(512, 96 + (32 * (firstmission - (11 * page)))));
                                else
                                    font.Draw(batch, font.medium, "Active!", new Vector2(512, 96 + (32 * (firstmission - (11 * page)))));
                            }
                        }
                    }
                    // The same round-up page count as the mail list.
                    font.Draw(batch, font.medium, "Page: " + (page + 1) + " of " + ((missions.Count - 1) / 11 + 1), new Vector2(96, 480));
                    
                    // Draw the B Button
                    batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);

                    // Draw the cursor of the select
                    system.DrawCursor(batch, new Rectangle(96, 96 + 32 * ((int)pos[layer].Y - (11 * page)), 576, 32));
                }
                if (layer == 1)
                {
                    // Opened only when the filtered list is not empty. The mission is taken from
                    // pos[0], which the list layer left on the chosen row.
                    font.Draw(batch, font.large, "Mission Briefing: " + missions[(int)pos[0].Y].name, new Vector2(64, 64));

                    font.Draw(batch, font.medium, "Objective: " + missions[(int)pos[0].Y].success, new Vector2(96, 128));

                    font.Draw(batch, font.medium, "Difficulty: " + missions[(int)pos[0].Y].difficulty, new Vector2(96, 160));

                    font.Draw(batch, font.medium, "Current Ship: " + system.selectedShip, new Vector2(96, 224));

                    font.Draw(batch, font.large, "Briefing...", new Vector2(64, 288));

                    // Briefing lines run down from y 320 in 32 px steps, one line per string.
                    int i = 0;
                    foreach (string j in missions[(int)pos[0].Y].briefing)
                    {
                        font.Draw(batch, font.medium, j + "", new Vector2(96, 320 + 32 * i));
                        i++;
                    }
                    // Draw the B Button
                    batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);

                }
            }
            #endregion
            #region ShipSelect
            if (currentState == CurrentState.ShipSelect)
            {
                font.Draw(batch, font.large, "Ship Yard", new Vector2(32, 32));
                if (layer == 0)
                {
                    // The equipped ship's name is shown next to the title. The list also marks the
                    // matching row with "-EQUIP-".
                    font.Draw(batch, font.large, "EQUIP: " + system.selectedShip, new Vector2(288, 32));

                    Color missionColor = new Color(100, 100, 100);

                    // pages constants for displaying missions
                    int firstShip = 0;
                    int page = 0;
                    if (pos[0].Y > 10)
                        page = 1;
                    if (pos[0].Y > 21)
                        page = 2;
                    if (pos[0].Y > 32)
                        page = 3;
                    int slotShip = 11 * page;

                    // delivering each page
                    for (firstShip = slotShip; firstShip <= slotShip + 10; firstShip++)
                    {
                        if (missions != null && firstShip < ships.Count)
                        {
                            // Draw the A button next to the suggestion
                            batch.Draw(system.buttons["A"], new Rectangle(64, 96 + (32 * ((int)pos[layer].Y - (11 * page))), 32, 32), Color.White);

                            // variable for display
                            string s = ships[firstShip].name + ", LV: " + ships[firstShip].level;

                            // Matching is by name, the same key the equip confirm stores in
                            // system.selectedShip.
                            if (ships[firstShip].name == system.selectedShip)
                                s = ships[firstShip].name + ", LV: " + ships[firstShip].level + " -EQUIP-";

                            font.Draw(batch, font.medium, s, new Vector2(96, 96 + (32 * (firstShip - (11 * page)))));
                        }
                    }
                    font.Draw(batch, font.medium, "Page: " + (page + 1) + " of " + ((ships.Count - 1) / 11 + 1), new Vector2(96, 480));

                    system.DrawCursor(batch, new Rectangle(96, 96 + 32 * ((int)pos[layer].Y - (11 * page)), 544, 32));

                }
                if (layer == 1 || layer == 2)
                {
                    font.Draw(batch, font.large, ships[(int)pos[0].Y].name + ", LV: " + ships[(int)pos[0].Y].level, new Vector2(64, 96));

                    font.Draw(batch, font.medium, "Armor: " + ships[(int)pos[0].Y].maxArmor, new Vector2(96, 144));
                    font.Draw(batch, font.medium, "Shields: " + ships[(int)pos[0].Y].maxShields, new Vector2(96, 176));
                    // Regen is shown as maxShields × shieldRegenRate / 1000. Example: 200 shields
                    // at rate 50 shows 10.
                    font.Draw(batch, font.medium, "Shield-Regen: " + ships[(int)pos[0].Y].maxShields * ships[(int)pos[0].Y].shieldRegenRate / 1000, new Vector2(96, 208));
                    // The cast applies to maxSpeed before the multiply, so 2.7 shows as 200.
                    font.Draw(batch, font.medium, "Thrust: " + ((int)ships[(int)pos[0].Y].maxSpeed * 100), new Vector2(96, 240));
                    // Here the cast wraps the product, so accel 0.0025 shows as 7 (7.5 truncated).
                    font.Draw(batch, font.medium, "Accel: " + (int)(ships[(int)pos[0].Y].accel * 3000), new Vector2(96, 272));
                    // Shows weapons 0 up to player.weaponTier inclusive, 64 px apart, so the ship
                    // needs at least weaponTier + 1 weapons. Example: tier 1 lists two.
                    for (int i = 0; i <= player.weaponTier; i++)
                    {
                        font.Draw(batch, font.medium, ships[(int)pos[0].Y].weapons[i].name + ", Ar/Sh: " + ships[(int)pos[0].Y].weapons[i].armorAttack + "/" + ships[(int)pos[0].Y].weapons[i].shieldAttack, new Vector2(384, 96 + 64 * i));
                        font.Draw(batch, font.medium, "Ammo-Re: " + ships[(int)pos[0].Y].weapons[i].maxAmmo + "-" + ships[(int)pos[0].Y].weapons[i].reloadRate, new Vector2(416, 128 + 64 * i));
                    }

                    font.Draw(batch, font.large, "Notes...", new Vector2(96, 320));
                    int j = 0;
                    // Note lines run down from y 384 in 32 px steps.
                    foreach (string i in ships[(int)pos[0].Y].descriptions)
                    {
                        font.Draw(batch, font.medium, ships[(int)pos[0].Y].descriptions[j] + "", new Vector2(96, 384 + 32 * j));
                        j++;
                    }
                    // The prompt box is drawn over the notes while the confirm press is pending.
                    if (layer == 2)
                    {
                        batch.Draw(system.cursorTex, new Rectangle(32, 336, 736, 128), new Color(200, 200, 255, 75));
                        font.Draw(batch, font.xLarge, "Equip Ship?", new Vector2(96, 352));

                        batch.Draw(system.buttons["A"], new Rectangle(128, 448, 32, 32), Color.White);
                        font.Draw(batch, font.small, "Confirm", new Vector2(176, 448), Color.White);

                        batch.Draw(system.buttons["B"], new Rectangle(576, 448, 32, 32), Color.White);
                        font.Draw(batch, font.small, "Cancel", new Vector2(624, 448), Color.White);

                    }

                }
            }

            if (currentState == CurrentState.BuyShip)
            {
                font.Draw(batch, font.large, "Lancer Shop", new Vector2(32, 32));
                if (layer == 0)
                {
                    font.Draw(batch, font.large, "Credits: " + system.credits, new Vector2(288, 32));


                    Color missionColor = new Color(100, 100, 100);

                    // pages constants for displaying missions
                    int firstShip = 0;
                    int page = 0;
                    if (pos[0].Y > 10)
                        page = 1;
                    if (pos[0].Y > 21)
                        page = 2;
                    if (pos[0].Y > 32)
                        page = 3;
                    int slotShip = 11 * page;

                    // delivering each page
                    for (firstShip = slotShip; firstShip <= slotShip + 10; firstShip++)
                    {
                        if (missions != null && firstShip < storeShips.Count)
                        {

                            // Ownership is worked out per row by name, the same rule the purchase
                            // handler uses.
                            bool isInList = false;
                            foreach (Ship i in ships)
                                if (i.name == storeShips[firstShip].name)
                                    isInList = true;
                            // Draw the A button next to the suggestion
                            batch.Draw(system.buttons["A"], new Rectangle(64, 96 + (32 * ((int)pos[layer].Y - (11 * page))), 32, 32), Color.White);
                            // Ships not yet owned show their price; owned ones show their level.
                            if (!isInList)
                                font.Draw(batch, font.medium, storeShips[firstShip].name + "  Price: " + storeShips[firstShip].price, new Vector2(96, 96 + (32 * (firstShip - (11 * page)))));

                            if (isInList)
                                font.Draw(batch, font.medium, storeShips[firstShip].name + ", LV: " + storeShips[firstShip].level, new Vector2(96, 96 + (32 * (firstShip - (11 * page)))));
                        }
                    }
                    font.Draw(batch, font.medium, "Page: " + (page + 1) + " of " + ((storeShips.Count - 1) / 11 + 1), new Vector2(96, 480));

                    system.DrawCursor(batch, new Rectangle(96, 96 + 32 * ((int)pos[layer].Y - (11 * page)), 544, 32));
                }
                if (layer == 1 || layer == 2)
                {
                    // The same stat rules as the ship yard view, read from the shop entry, whose
                    // level the upgrade handler keeps in step with the owned copy.
                    font.Draw(batch, font.large, storeShips[(int)pos[0].Y].name + ", LV: " + storeShips[(int)pos[0].Y].level, new Vector2(64, 96));

                    font.Draw(batch, font.medium, "Armor: " + storeShips[(int)pos[0].Y].maxArmor, new Vector2(96, 144));
                    font.Draw(batch, font.medium, "Shields: " + storeShips[(int)pos[0].Y].maxShields, new Vector2(96, 176));
                    font.Draw(batch, font.medium, "Shield-Regen: " + storeShips[(int)pos[0].Y].maxShields * storeShips[(int)pos[0].Y].shieldRegenRate / 1000, new Vector2(96, 208));
                    font.Draw(batch, font.medium, "Thrust: " + ((int)storeShips[(int)pos[0].Y].maxSpeed * 100), new Vector2(96, 240));
                    font.Draw(batch, font.medium, "Accel: " + (int)(storeShips[(int)pos[0].Y].accel * 3000), new Vector2(96, 272));
                    for (int i = 0; i <= player.weaponTier; i++)
                    {
                        font.Draw(batch, font.medium, "Weapon: " + storeShips[(int)pos[0].Y].weapons[i].name, new Vector2(352, 128 + 128 * i));
                        font.Draw(batch, font.medium, "Dmg-Arm, Dmg-Shld): " + storeShips[(int)pos[0].Y].weapons[i].armorAttack + ", " + storeShips[(int)pos[0].Y].weapons[i].shieldAttack, new Vector2(352, 160 + 128 * i));
                        font.Draw(batch, font.medium, "Ammo, Reload: " + storeShips[(int)pos[0].Y].weapons[i].maxAmmo + ", " + storeShips[(int)pos[0].Y].weapons[i].reloadRate, new Vector2(352, 192 + 128 * i));
                    }

                    font.Draw(batch, font.large, "Notes...", new Vector2(96, 320));
                    int j = 0;
                    foreach (string i in storeShips[(int)pos[0].Y].descriptions)
                    {
                        font.Draw(batch, font.medium, storeShips[(int)pos[0].Y].descriptions[j] + "", new Vector2(96, 384 + 32 * j));
                        j++;
                    }

                    if (layer == 2)
                    {
                        batch.Draw(system.cursorTex, new Rectangle(32, 336, 736, 128), new Color(200, 200, 255, 75));

                        // The prompt mirrors the third-press branches in Update, so the player
                        // sees which one a confirm will run.
                        bool isInList = false;
                        foreach (Ship i in ships)
                            if (i.name == storeShips[(int)pos[0].Y].name)
                                isInList = true;
                        if (!isInList)
                        {

                            // The A button appears only when the purchase would pass the credit
                            // check.
                            if (system.credits >= storeShips[(int)pos[0].Y].price)
                            {
                                font.Draw(batch, font.xLarge, "Are you Sure?", new Vector2(96, 352));

                                batch.Draw(system.buttons["A"], new Rectangle(128, 448, 32, 32), Color.White);
                                font.Draw(batch, font.small, "Confirm", new Vector2(176, 448), Color.White);

                                batch.Draw(system.buttons["B"], new Rectangle(576, 448, 32, 32), Color.White);
                                font.Draw(batch, font.small, "Cancel", new Vector2(624, 448), Color.White);

                            }
                            else
                            {
                                font.Draw(batch, font.xLarge, "Not Enough Credits", new Vector2(96, 352));
                            }
                        }
                        else
                        {
                            // The same level limits as the upgrade handler. priceUpgrade was set
                            // when this prompt opened, and again after each upgrade.
                            if (storeShips[(int)pos[0].Y].level < 30 && storeShips[(int)pos[0].Y].level < player.level / 2)
                            {
                                font.Draw(batch, font.xLarge, "Upgrade for " + priceUpgrade + " Credits?", new Vector2(96, 352));
                                // Confirm is shown only when the upgrade is affordable; Cancel is
                                // always shown.
                                if (system.credits >= priceUpgrade)
                                {
                                    batch.Draw(system.buttons["A"], new Rectangle(128, 448, 32, 32), Color.White);
                                    font.Draw(batch, font.small, "Confirm", new Vector2(176, 448), Color.White);
                                }

                                batch.Draw(system.buttons["B"], new Rectangle(576, 448, 32, 32), Color.White);
                                font.Draw(batch, font.small, "Cancel", new Vector2(624, 448), Color.White);
                            }
                            else
                            {
                                // A ship at level 30 is at the cap; any other refusal here comes
                                // from the half-player-level rule.
                                if (storeShips[(int)pos[0].Y].level == 30)
                                {
                                    font.Draw(batch, font.xLarge, "Cannot Upgrade Further!", new Vector2(96, 352));
                                }
                                else
                                {
                                    font.Draw(batch, font.xLarge, "Pilot Skill Needed!", new Vector2(96, 352));
                                }
                                batch.Draw(system.buttons["B"], new Rectangle(576, 448, 32, 32), Color.White);
                                font.Draw(batch, font.small, "Cancel", new Vector2(624, 448), Color.White);
                            }
                        }
                    }
                }
            }
            #endregion
            #region Support
            if (currentState == CurrentState.Support)
            {
                // Free AP is the value Update rebuilt this frame from the equipped abilities.
                font.Draw(batch, font.medium, "Ap, " + player.ap + " / " + player.maxAp, new Vector2(128, 64));
                Color missionColor = new Color(100, 100, 100);

                // pages constants for displaying missions
                int firstAbility = 0;
                int page = 0;
                if (pos[0].Y > 10)
                    page = 1;
                if (pos[0].Y > 21)
                    page = 2;
                if (pos[0].Y > 32)
                    page = 3;
                int slotAbility = 11 * page;

                // delivering each page
                for (firstAbility = slotAbility; firstAbility <= slotAbility + 10; firstAbility++)
                {
                    if (firstAbility < abilities.Count)
                    {
                        font.Draw(batch, font.medium, abilities[firstAbility].name + "", new Vector2(96, 96 + (32 * (firstAbility - (11 * page)))));
                        // Not-yet-bought abilities show their price. Equipped ones show " -Equip-"
                        // in the same column.
                        if (!abilities[firstAbility].isBought)
                            font.Draw(batch, font.medium, "Price: " + abilities[firstAbility].cost, new Vector2(320, 96 + (32 * (firstAbility - (11 * page)))));
                        if (abilities[firstAbility].isEquipped)
                            font.Draw(batch, font.medium, " -Equip-", new Vector2(320, 96 + (32 * (firstAbility - (11 * page)))));
                        batch.Draw(system.buttons["A"], new Rectangle(64, 96 + (32 * ((int)pos[0].Y - (11 * page))), 32, 32), Color.White);
                    }
                }
                // The description of the highlighted ability is drawn at the top of the screen.
                font.Draw(batch, font.medium, abilities[(int)pos[0].Y].description + "", new Vector2(96, 32), font.color);
                font.Draw(batch, font.medium, "Page: " + (page + 1) + " of " + ((abilities.Count - 1) / 11 + 1), new Vector2(96, 480));

                // Draw the B Button
                batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);

                // Draw the cursor of the select
                system.DrawCursor(batch, new Rectangle(96, 96 + 32 * ((int)pos[0].Y - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11), 480, 32));

                if (layer == 1)
                {
                    batch.Draw(system.cursorTex, new Rectangle(32, 336, 736, 128), new Color(200, 200, 255, 75));

                    // The buy prompt opens when a not-yet-bought ability is confirmed; Confirm is
                    // shown only if the player can afford it.
                    font.Draw(batch, font.xLarge, "Buy for " + abilities[(int)pos[0].Y].cost + " Credits?", new Vector2(96, 352));
                    if (system.credits >= abilities[(int)pos[0].Y].cost)
                    {
                        batch.Draw(system.buttons["A"], new Rectangle(128, 448, 32, 32), Color.White);
                        font.Draw(batch, font.small, "Confirm", new Vector2(176, 448), Color.White);
                    }
                    batch.Draw(system.buttons["B"], new Rectangle(576, 448, 32, 32), Color.White);
                    font.Draw(batch, font.small, "Cancel", new Vector2(624, 448), Color.White);
                }

            }
            #endregion
            #region Achievements
            if (currentState == CurrentState.Achievement)
            {
                // Achievement rows are 36 px apart from y 160, the same 11-row paging as the other
                // lists.
                font.Draw(batch, font.medium, "ID", new Vector2(128, 128), font.color);
                font.Draw(batch, font.medium, "Status", new Vector2(416, 128), font.color);
                Color unlockedColor = new Color(100, 100, 100);

                // pages constants for displaying missions
                int firstAchievement = 0;
                int page = 0;
                if (pos[0].Y > 10)
                    page = 1;
                if (pos[0].Y > 21)
                    page = 2;
                if (pos[0].Y > 32)
                    page = 3;
                int slotAchievement = 11 * page;

                // delivering each page
                for (firstAchievement = slotAchievement; firstAchievement <= slotAchievement + 10; firstAchievement++)
                {
                    if (firstAchievement < achievements.Count)
                    {
                        // Placeholder obligation colors
                        unlockedColor = font.color;

                        // display and color
                        font.Draw(batch, font.medium, achievements[firstAchievement].handle + "", new Vector2(160, 160 + 36 * (firstAchievement - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)));
                        // The A button follows pos[layer]. Achievement has only layer 0, so this
                        // is the list cursor.
                        batch.Draw(system.buttons["A"], new Rectangle(64, 160 + (36 * ((int)pos[layer].Y - (11 * page))), 32, 32), Color.White);

                        // Unlocked entries show their texture and "Unlocked!". Locked entries show
                        // mysteryTex and either their progress or "--Locked--". Progress is 100 /
                        // variableGoal × variable, truncated: a goal of 20 with variable 5 shows
                        // 25 Percent. Any variable of 0 or less shows "--Locked--".
                        if (achievements[firstAchievement].isUnlocked)
                        {
                            // The last term subtracts 384 px for each full 11 steps of pos[1].Y;
                            // while pos[1].Y is under 11 it adds nothing.
                            batch.Draw(achievements[firstAchievement].tex, new Vector2(96, 160 + 36 * (firstAchievement - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)), Color.White);
                            font.Draw(batch, font.medium, "Unlocked!", new Vector2(448, 160 + 36 * (firstAchievement - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)), unlockedColor);
                        }
                        else
                        {
                            // Display the changing ID picture

                            batch.Draw(achievements[firstAchievement].mysteryTex, new Vector2(96, 160 + 36 * (firstAchievement - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)), Color.White);

                            // Display the Percentage
                            if (achievements[firstAchievement].variable > 0)
                                font.Draw(batch, font.medium, (int)(100f / achievements[firstAchievement].variableGoal * achievements[firstAchievement].variable) + " Percent", new Vector2(448, 160 + 36 * (firstAchievement - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)));
                            else
                                font.Draw(batch, font.medium, "--Locked--", new Vector2(448, 160 + 36 * (firstAchievement - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)));

                        }
                    }
                }
                // The highlighted achievement's description sits above the list.
                font.Draw(batch, font.medium, achievements[(int)pos[0].Y].description + "", new Vector2(96, 64), font.color);
                // Draw the B Button
                batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);

                // Draw the cursor of the select
                system.DrawCursor(batch, new Rectangle(96, 160 + (36 * ((int)pos[0].Y - (11 * page)) - 32 * 12 * (int)(pos[1].Y / 11)), 32, 32));
            }
            #endregion
            #region Menu Config
            if (currentState == CurrentState.Config)
            {
                // back to main
                // Draw the B Button
                batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);

                #region Monogame-Fucker call for screen size
                // Rows 0, 1 and 3 ask for Enter at layer 0 and for the direction keys at layer 1,
                // matching the Config branches in Update.
                if (pos[0].Y == 0)
                {
                    font.Draw(batch, font.xLarge, "Screen Pos", new Vector2(64, 64));
                    if (layer == 0)
                        font.Draw(batch, font.medium, "Press Enter", new Vector2(128, 288));
                    if (layer == 1)
                        font.Draw(batch, font.medium, "Use Directional Keys", new Vector2(128, 288));
                }
                #endregion
                #region Monogame-Fucker call for screen size
                if (pos[0].Y == 1)
                {
                    font.Draw(batch, font.xLarge, "Screen Size", new Vector2(64, 64));
                    if (layer == 0)
                        font.Draw(batch, font.medium, "Press Enter", new Vector2(128, 288));
                    if (layer == 1)
                        font.Draw(batch, font.medium, "Use Directional Keys", new Vector2(128, 288));
                }
                #endregion
                #region Controls
                // Controls has no second layer, because the Config confirm handler skips row 2.
                if (pos[0].Y == 2)
                {
                    font.Draw(batch, font.xLarge, "Controls", new Vector2(64, 64));
                    font.Draw(batch, font.medium, "Thrust: UpArrow", new Vector2(96, 128));
                    font.Draw(batch, font.medium, "Turn Ship: LeftArrow, RightArrow", new Vector2(96, 160));
                    font.Draw(batch, font.medium, "Fire Weapon: Space", new Vector2(96, 192));
                    font.Draw(batch, font.medium, "Pause Mission: Escape", new Vector2(96, 224));
                    font.Draw(batch, font.medium, "General OK: Enter", new Vector2(96, 256));
                    font.Draw(batch, font.medium, "General Continue: Enter", new Vector2(96, 288));
                    font.Draw(batch, font.medium, "General Cancel: BackSpace", new Vector2(96, 320));
                }
                #endregion
                #region difficulty setting (contained)
                // Shows the difficulty that Left and Right set at layer 1.
                if (pos[0].Y == 3)
                {
                    font.Draw(batch, font.xLarge, "Difficulty: " + Main.currentDifficulty, new Vector2(64, 64));
                    if (layer == 0)
                        font.Draw(batch, font.medium, "Press Enter", new Vector2(128, 288));
                    if (layer == 1)
                        font.Draw(batch, font.medium, "Use Directional Keys", new Vector2(128, 288));
                }
                #endregion
                #region Color table
                if (pos[0].Y == 4)
                {
                    if (layer == 0)
                    {
                        font.Draw(batch, font.xLarge, "Color", new Vector2(64, 64));
                        font.Draw(batch, font.large, "Press Enter to Activate", new Vector2(192, 256));
                    }
                    if (layer == 1)
                    {
                        font.Draw(batch, font.xLarge, "Color", new Vector2(64, 64));

                        // The swatch shows the current tint. Each bar below it is as wide in
                        // pixels as its channel value, from 0 to 255.
                        batch.Draw(system.windowTex, new Rectangle(544, 256, 64, 96), menuColor);

                        font.Draw(batch, font.large, ":R:", new Vector2(192, 256));
                        batch.Draw(system.windowTex, new Rectangle(256, 256, menuColor.R, 28), Color.Red);

                        font.Draw(batch, font.large, ":G:", new Vector2(192, 288));
                        batch.Draw(system.windowTex, new Rectangle(256, 288, menuColor.G, 28), Color.Green);

                        font.Draw(batch, font.large, ":B:", new Vector2(192, 320));
                        batch.Draw(system.windowTex, new Rectangle(256, 320, menuColor.B, 28), Color.Blue);

                        // The channel cursor steps 32 px per row of pos[1], from R at y 256 to B
                        // at y 320.
                        system.DrawCursor(batch, new Rectangle(184, 256 + 32 * (int)pos[1].Y, 64, 40));
                    }
                }
                #endregion

                #region Options Counter
                // Options are shown counted from 1, so row 4 reads "Option 5 of 5".
                font.Draw(batch, font.medium, "Option " + (pos[0].Y + 1) + " of 5", new Vector2(96, 480));
                #endregion
            }
            #endregion

            #region System (SAVE) Drawing
            // Save slots are drawn eight to a page with 64 px rows, using pos[layer], which is
            // pos[0] since System never leaves layer 0.
            if (currentState == CurrentState.System)
            {
                // Pages variables
                Color missionColor = new Color(100, 100, 100);
                int firstSave = 0;
                int page = 0;
                // Rows 0–7 are page 0, 8–15 page 1, 16–23 page 2 and 24 onward page 3. Example:
                // slot 10 is on page 1, row 2, y 192.
                if (pos[layer].Y > 7)
                    page = 1;
                if (pos[layer].Y > 15)
                    page = 2;
                if (pos[layer].Y > 23)
                    page = 3;
                int slotSave = 8 * page;

                // Writing of the files
                for (firstSave = slotSave; firstSave <= slotSave + 7; firstSave++)
                {
                    if (firstSave < system.saveFiles.Count)
                    {
                        // A slot with gametime 0 is drawn as "--EMPTY--"; any other shows its time
                        // and credits.
                        if (system.saveFiles[firstSave].gametime != 0)
                        {
                            // Each field is divided by the milliseconds in an hour, minute and
                            // second. Example: hours_played 7,200,000 shows as 2.
                            font.Draw(batch, font.medium, "Time: " + (system.saveFiles[firstSave].hours_played / 3600000) + ":" + (system.saveFiles[firstSave].minutes_played / 60000) + ":" + (system.saveFiles[firstSave].seconds_played / 1000),
                                new Vector2(64, 64 + (64 * (firstSave - (8 * page)))));
                            font.Draw(batch, font.medium, "Credits: " + system.saveFiles[firstSave].credits, new Vector2(64, 96 + (64 * (firstSave - (8 * page)))));
                        }
                        if (system.saveFiles[firstSave].gametime == 0)
                        {
                            font.Draw(batch, font.large, "--EMPTY--", new Vector2(64, 64 + (64 * (firstSave - (8 * page)))));
                        }
                    }
                }
                // Draw the cursor of the select
                system.DrawCursor(batch, new Rectangle(64, 64 + 64 * ((int)pos[layer].Y - (8 * page)), 224, 64));

                // Draw the B Button
                batch.Draw(system.buttons["B"], new Rectangle(672, 480, 32, 32), Color.White);
            }
            #endregion
        }

        /// <summary>
        /// Each particle draws itself with the shared sky model and texture, so this is called
        /// after Update has pruned finished stars.
        /// </summary>
        public void DrawStars(Camera camera, Model skyModel, Texture2D skyTex)
        {
            foreach (Particle i in stars)
                i.Draw(camera, skyModel, skyTex);
        }

        /// <summary>
        /// Spins the ship at pos[0] in place for the ship screens. It overwrites that ship's pos
        /// and keeps turning its stored rotation, so each call advances the spin by 0.02 rad.
        /// </summary>
        public void DrawShips(List<Ship> ships, Camera camera)
        {
            // Angles and positions
            ships[(int)pos[0].Y].pos = new Vector3(40, 450, 30);
            // A small turn about negative Y that is multiplied into the stored rotation on every
            // call.
            Quaternion dRotation = Quaternion.CreateFromAxisAngle(new Vector3(0, -1, 0), 0.02f);    //drift quaternion
            ships[(int)pos[0].Y].rotation *= dRotation;
            // Transformations (scaling was completed inside the code)
            Matrix[] transforms = new Matrix[ships[(int)pos[0].Y].hullModel.Bones.Count];
            // Bone transforms are copied once per call so each mesh is placed by its parent bone.
            ships[(int)pos[0].Y].hullModel.CopyAbsoluteBoneTransformsTo(transforms);
            foreach (ModelMesh i in ships[(int)pos[0].Y].hullModel.Meshes)
            {
                foreach (Effect effect in i.Effects)
                {
                    // Every effect on the hull model must be a BasicEffect, or this cast throws.
                    BasicEffect e = (BasicEffect)effect;
                    e.TextureEnabled = true;
                    // In XNA's row-vector order, this applies the bone transform first, then the
                    // ship's rotation, then the move to its position, so the model turns about its
                    // own origin.
                    e.World = transforms[i.ParentBone.Index] * Matrix.CreateFromQuaternion(ships[(int)pos[0].Y].rotation) * Matrix.CreateTranslation(ships[(int)pos[0].Y].pos);
                    e.View = camera.viewMatrix;
                    // A 45° field of view using the ship's aspect ratio, drawing depths from 1 to
                    // 2000.
                    e.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), ships[(int)pos[0].Y].aspectRatio, 1.0f, 2000.0f);
                    e.Texture = ships[(int)pos[0].Y].hullTex;
                }
                i.Draw();
            }
        }
    }
}
