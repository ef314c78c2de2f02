/*
 * Runs the game's main loop. One static state value picks which block of Update runs and which
 * branch of Draw renders: start screen, title, station menu, exploration, pause, galaxy map, story
 * board, credits or game over. LoadContent builds a whole session from scratch, and Update calls
 * it again to reset one. Launch empties the mission content manager and rebuilds the map and ships
 * each time the player enters space, scaling new ships by their level and the global difficulty.
 * Missions, ships, mails, abilities and achievements are shared lists handed to the menu, save
 * system and HUD every frame. Update checks the state blocks in a fixed order, so a block lower
 * down picks up, in the same frame, a state change made by a block above it.
 */
#region Using Statements
using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;
using Microsoft.Xna.Framework.Storage;
using System.IO;
using StarCross;
using SpaceAdventure;
using StarCrossII;
using BloomPostprocess;

	
#endregion

namespace GartaTix
{
    /// <summary>
    /// This is the main type for your game
    /// </summary>
    public class Main : Microsoft.Xna.Framework.Game
    {
        /// <summary>
        /// Holds the back buffer settings. Initialize and the F1 toggle in Update change them, and
        /// each change needs ApplyChanges to take effect.
        /// </summary>
        GraphicsDeviceManager graphics;
        /// <summary>
        /// Every branch of Draw shares this one sprite batch. Each branch pairs its own Begin and
        /// End, so a branch must close the batch before the next branch opens it again.
        /// </summary>
        SpriteBatch batch;

        //create objects/variables
        public Camera camera = new Camera();
        /// <summary>
        /// The ship flown while exploring. Update reads its armor every frame to decide game over.
        /// Launch builds a new one only when it is null or its name differs from
        /// system.selectedShip.
        /// </summary>
        public Ship playerShip;
        public Player player;
        /// <summary>
        /// Launch replaces the map on every launch type except 3, which reuses it. Explore, Pause
        /// and Draw read map, and so does the menu block through map.spaceStation, so a map must
        /// exist before any of those states is entered.
        /// </summary>
        public Map map;
        public SpaceAdventure.Font font;
        public Galaxy galaxy;
        public SpaceAdventure.Menu menu = new SpaceAdventure.Menu();
        public Intelligence.StoryBoard storyBoard;
        public SpaceAdventure.Title title = new SpaceAdventure.Title();
        public AdventureRpg.Credits credits = new AdventureRpg.Credits();
        public TEA.Window window;
        public TEA.Sound sound = new TEA.Sound();
        public SpaceAdventure.System system = new SpaceAdventure.System();
        public Scene scene = new Scene();
        /// <summary>
        /// LoadMissions fills this from the mission database. A menu choice clears every isActive
        /// flag before it sets one. Loops that need the current mission take the last active index,
        /// while IsMissionMap accepts any active mission.
        /// </summary>
        public List<Mission> missions;
        public List<Mission> localMissions;
        public List<Ship> ships;
        /// <summary>
        /// Ships offered for sale. LoadShips resets, scales and loads previews for these as well as
        /// for the owned ships in ships.
        /// </summary>
        public List<Ship> storeShips;
        public List<Mail> mails;
        public List<Achievement> achievements;
        public static string storagePath;
        public StorageDeviceManager deviceManager;
        public static bool trialMode = false;
        public StorageContainer container;
        /// <summary>
        /// The top-level mode. Update runs the blocks in the order Start, Title, Explore, Pause,
        /// Menu, Galaxy, StoryBoard, GameOver, Credits. A new game chosen on the title launches
        /// into Explore and runs the Explore block in that same frame. A finished galaxy jump sets
        /// Explore below that block, so exploring starts on the next frame.
        /// </summary>
        public enum CurrentState 
        { 
            Start,
            Title, 
            Menu, 
            Explore, 
            Pause, 
            Credits, 
            GameOver, 
            Galaxy, 
            StoryBoard 
        };
        public static CurrentState currentState = CurrentState.Start;
        /// <summary>
        /// difficulty multiplies enemy levels and divides ally levels in Launch. Initialize sets it
        /// to 2, alongside Pilot. With it, a mission difficulty of 5 gives enemies level 10 and
        /// allies level 2, since 2.5 is truncated.
        /// </summary>
        public enum CurrentDifficulty { Rookie, Pilot, Lancer };
        public static CurrentDifficulty currentDifficulty = CurrentDifficulty.Pilot;
        public PlayerIndex pIndex;
        public static float difficulty = 2f;
        public AchievementHandler achievementHandler = new AchievementHandler();
        public List<SupportAbility> abilities = new List<SupportAbility>();
        public ContentManager missionContent;
        public ContentManager tutContent;
        public ContentManager storeContent;
        /// <summary>
        /// The bloom post-process registered in the constructor. Draw opens it first each frame and
        /// sets its preset, and bloom.Visible is switched on in LoadContent.
        /// </summary>
        BloomComponent bloom;
        int bloomSettingsIndex = 0;
        /// <summary>
        /// Set in Initialize to the same 800 by 600 size as the back buffer. It is static, so other
        /// classes can read it without a reference to the game.
        /// </summary>
        public static Rectangle screenSize;
        RenderTarget2D target;
        public static float aspectRatio;
        /// <summary>
        /// Milliseconds left before Escape or Start may toggle pause again. Pausing and resuming
        /// both set 500, and Update counts it down to 0, so one held press does not pause and
        /// resume on alternating frames.
        /// </summary>
        public int pauseTimer = 0;
        /// <summary>
        /// Works like pauseTimer but for F1. Each fullscreen switch locks further switches for 300
        /// ms.
        /// </summary>
        public int fullscreenTimer = 0;
        /// <summary>
        /// Launch stores here the map track that was playing when a mission map launched. Update
        /// plays it again when that mission is won.
        /// </summary>
        public string oldMusic;
        public Texture2D gameoverScreen;

        /// <summary>
        /// The three extra content managers share the main root folder and services but keep their
        /// own caches. Launch can therefore unload and replace missionContent without freeing
        /// assets held by Content or storeContent.
        /// </summary>
        public Main()
        {
            graphics = new GraphicsDeviceManager(this);
            Content.RootDirectory = "Content";

            missionContent = new ContentManager(Content.ServiceProvider, Content.RootDirectory);
            tutContent = new ContentManager(Content.ServiceProvider, Content.RootDirectory);
            storeContent = new ContentManager(Content.ServiceProvider, Content.RootDirectory);

            // Static folder name for save storage, set once at construction so it is available
            // before any content loads.
            storagePath = "SentientStarSaga";

            // Adding bloom to Components lets the framework update and draw it along with the
            // game. Draw also drives it directly through BeginDraw.
            bloom = new BloomComponent(this);
            Components.Add(bloom);
        }

        void DeviceDisconnected(object sender, StorageDeviceEventArgs e)
        {
            // Force makes the device selector prompt again rather than go on without storage. A
            // player on the system menu or the title load screen is sent back to that screen's
            // hub. No other state changes.
            e.EventResponse = StorageDeviceSelectorEventResponse.Force;

            // If the device selector was forced, we'll push the player back out of STARCROSS
            if (currentState != CurrentState.Start) 
            { 
                if (currentState == CurrentState.Menu && menu.currentState == Menu.CurrentState.System) 
                { 
                    menu.currentState = Menu.CurrentState.Hub; 
                }
                if (currentState == CurrentState.Title && title.currentState == Title.CurrentState.Loading) 
                { 
                    title.currentState = Title.CurrentState.Hub; 
                }
            }
        }

        // When the user cancels a device, make sure we do stuff
        void DeviceSelectorCanceled(object sender, StorageDeviceEventArgs e)
        {
            // Handled the same way as a lost device: the selector is forced to prompt again, and
            // the system menu or title load screen falls back to its hub.
            e.EventResponse = StorageDeviceSelectorEventResponse.Force;

            // If the device selector was forced, we'll push the player back out of STARCROSS
            if (currentState != CurrentState.Start) 
            { 
                if (currentState == CurrentState.Menu && menu.currentState == Menu.CurrentState.System) 
                { 
                    menu.currentState = Menu.CurrentState.Hub; 
                }
                if (currentState == CurrentState.Title && title.currentState == Title.CurrentState.Loading) 
                { 
                    title.currentState = Title.CurrentState.Hub; 
                }
            }
        }

        /// <summary>
        /// Allows the game to perform any initialization it needs to before starting to run.
        /// This is where it can query for any required services and load any non-graphic
        /// related content.  Calling base.Initialize will enumerate through any components
        /// and initialize them as well.
        /// </summary>
        protected override void Initialize()
        {
            //set window settings
            graphics.IsFullScreen = false;
            // The window is fixed at 800 by 600. The same size is repeated in screenSize and in
            // the render target below, so a new resolution has to be set in all three places.
            Window.Title = "Sentient Star Saga";
            graphics.PreferredBackBufferHeight = 600;
            graphics.PreferredBackBufferWidth = 800;
            graphics.ApplyChanges();

            // Initialize also resets the static state and difficulty, since static fields keep
            // their values for the life of the process.
            currentState = CurrentState.Start;
            screenSize = new Rectangle(0, 0, 800, 600);
            target = new RenderTarget2D(graphics.GraphicsDevice, 800, 600);
            currentDifficulty = CurrentDifficulty.Pilot;
            difficulty = 2f;

            Viewport port = graphics.GraphicsDevice.Viewport;
            // Width over height of the viewport after ApplyChanges. For 800 by 600 this is 1.333.
            aspectRatio = (float)port.Width/graphics.GraphicsDevice.Viewport.Height;

            //call base initializer
            base.Initialize();
        }

        /// <summary>
        /// LoadContent will be called once per game and is the place to load
        /// all of your content.
        /// </summary>
        protected override void LoadContent()
        {
            //create lists
            ships = new List<Ship>();
            // Update also calls LoadContent to reset a session: when leaving through the menu's
            // credits entry, after a failed load, and on leaving game over. Every list and object
            // built here replaces the one before it. The system, menu, sound and achievement
            // handler objects are not rebuilt, so system.credits and the menu keep their values
            // until their callers reset them.
            storeShips = new List<Ship>();
            mails = new List<Mail>();

            //this is called only when they create a new game or load the game or show the load screen again;
            clock = new Clock();
            // The sprite batch is rebuilt on every reset along with the rest of the session.
            batch = new SpriteBatch(GraphicsDevice);
            player = new Player();
            galaxy = new Galaxy();
            // A fresh Galaxy names its own texture files. Both are loaded through Content, which
            // caches them, so a reset gets the same loaded textures back.
            galaxy.tex = Content.Load<Texture2D>(@"System/Textures/" + galaxy.texPath);
            galaxy.blipTex = Content.Load<Texture2D>(@"System/Textures/" + galaxy.blipTexPath);

            //call mission loader once
            LoadMissions();

            //give player some mails
            mails.Add(new Mail("Initiation"));

            //give player a ship
            ships.Add(new Ship("Archon F-100"));
            storeShips.Add(new Ship("Archon F-100"));
            storeShips.Add(new Ship("Vanguard V-200"));

            //load a temp ship
            playerShip = new Ship("Archon F-100");
            // A new session owns exactly one ship, added just above. Its name becomes the
            // selection that Launch uses to build playerShip.
            system.selectedShip = ships[0].name;

            //call achievement loader
            LoadAchievements();

            //load supports
            abilities = new List<SupportAbility>();
            // Three support abilities are given at the start. Launch passes this list to
            // UpdateSupports after the level scaling, so the supports apply on top of the scaled
            // maxima.
            abilities.Add(new SupportAbility("Thrust-Up 10%"));
            abilities.Add(new SupportAbility("Atk-Up 10%"));
            abilities.Add(new SupportAbility("Def-Up 10%"));

            //build class instances
            font = new Font(new Color(255, 200, 255));
            // Four sizes of sprite font, shared by every screen through the font object.
            font.small = Content.Load<SpriteFont>(@"Fonts/small");
            font.medium = Content.Load<SpriteFont>(@"Fonts/medium");
            font.large = Content.Load<SpriteFont>(@"Fonts/large");
            font.xLarge = Content.Load<SpriteFont>(@"Fonts/xLarge");
            // The window is rebuilt before LoadFaces runs, so the faces keyed by speaker name go
            // into the new window. Repeated resets therefore never add the same key twice to one
            // dictionary.
            window = new TEA.Window();
            window.wide_tex = Content.Load<Texture2D>(@"System/Textures/MessageWindow");
            LoadFaces();
            // Shared system textures. The game over screen, the mission HUD bar and the menu all
            // read them from system.
            system.windowTex = Content.Load<Texture2D>(@"System/Textures/MenuScreen");
            system.cursorTex = Content.Load<Texture2D>(@"System/Textures/Pane");
            system.titleTex = Content.Load<Texture2D>(@"System/Textures/Title");
            system.tutorialTex = Content.Load<Texture2D>(@"System/Textures/Tutorial");
            system.barTex = Content.Load<Texture2D>(@"System/Textures/bar");
            system.borderTex = Content.Load<Texture2D>(@"System/Textures/Holder");
            system.skyTex = Content.Load<Texture2D>(@"Particles/Textures/Pixel");
            system.skyModel = Content.Load<Model>(@"Particles/Models/Square");

            //load button sprites
            system.buttons = new Dictionary<string, Texture2D>();
            // Button icons keyed by button name in a fresh dictionary on every reset. The game
            // over branch of Draw looks up Back here.
            system.buttons.Add("A", Content.Load<Texture2D>(@"System/Buttons/A"));
            system.buttons.Add("B", Content.Load<Texture2D>(@"System/Buttons/B"));
            system.buttons.Add("X", Content.Load<Texture2D>(@"System/Buttons/X"));
            system.buttons.Add("Y", Content.Load<Texture2D>(@"System/Buttons/Y"));
            system.buttons.Add("Start", Content.Load<Texture2D>(@"System/Buttons/Start"));
            system.buttons.Add("Back", Content.Load<Texture2D>(@"System/Buttons/Back"));
            system.buttons.Add("LeftShoulder", Content.Load<Texture2D>(@"System/Buttons/LeftShoulder"));
            system.buttons.Add("RightShoulder", Content.Load<Texture2D>(@"System/Buttons/RightShoulder"));
            system.buttons.Add("LeftTrigger", Content.Load<Texture2D>(@"System/Buttons/LeftTrigger"));
            system.buttons.Add("RightTrigger", Content.Load<Texture2D>(@"System/Buttons/RightTrigger"));
            system.buttons.Add("LeftThumbstick", Content.Load<Texture2D>(@"System/Buttons/LeftThumbstick"));
            system.buttons.Add("RightThumbstick", Content.Load<Texture2D>(@"System/Buttons/RightThumbstick"));
            system.buttons.Add("DPad", Content.Load<Texture2D>(@"System/Buttons/DPad"));

            // Turning bloom visible lets the framework draw the component each frame once the
            // session is loaded.
            bloom.Visible = true;

            // Has to follow the filling of ships and storeShips above: it resets and scales both
            // lists and loads their preview models.
            LoadShips();

            //reset title pos
            title.pos = Vector2.Zero;

            // Full-screen image drawn at the origin in the GameOver branch of Draw.
            gameoverScreen = Content.Load<Texture2D>(@"System/Textures/GameOver");
        }

        /// <summary>
        /// Created in LoadContent and passed to the save system. Update reads its timer string on
        /// the first line of every frame, so Update depends on LoadContent having run.
        /// </summary>
        public Clock clock;

        /// <summary>
        /// UnloadContent will be called once per game and is the place to unload
        /// all content.
        /// </summary>
        protected override void UnloadContent()
        {
        }

        /// <summary>
        /// Allows the game to run logic such as updating the world,
        /// checking for collisions, gathering input, and playing audio.
        /// </summary>
        /// <param name="gameTime">Provides a snapshot of timing values.</param>
        protected override void Update(GameTime gametime)
        {
            //update timer string
            menu.timerString = clock.UpdateTimer(gametime);

            //call audio engine update
            sound.audio_engine.Update();

            //update sound
            sound.Update(gametime);

            //check for game over
            if (playerShip.armor <= 0)
            {
                // Armor at or below zero forces GameOver before any state block runs, whatever the
                // current state. The check reads whichever ship playerShip holds at that moment,
                // including the one a reset builds.
                currentState = CurrentState.GameOver;
            }

            //update achievements
            achievementHandler.Update(gametime, achievements, sound);

            //update pause timer
            pauseTimer -= gametime.ElapsedGameTime.Milliseconds;
            // ElapsedGameTime.Milliseconds is the millisecond part of the frame time. At 60 frames
            // per second about 16 is taken off each frame, so a 500 ms lock lasts about 31 frames.
            // The clamp keeps the timer from going negative, so the checks against 0 still hold.
            if (pauseTimer <= 0) { pauseTimer = 0; }

            //set trial mode to false
            trialMode = false;

            //keyboard and gamepad input
            KeyboardState keyState = Keyboard.GetState();
            // Pad one is read first so the start screen has a state to test. Once past the start
            // screen, the pad chosen there replaces it.
            GamePadState padState = GamePad.GetState(PlayerIndex.One);

            //check for hotkeys
            if (keyState.IsKeyDown(Keys.RightControl) && currentState == CurrentState.Explore) //win mission
            {
                // While exploring, holding Right Ctrl marks each active mission won. It pays out
                // the xp and reward of every ship on the map, sets their armor to 0 and empties
                // the map's ship list. The mission loop further down this same frame then handles
                // the win. With two active missions, the second finds the list already empty.
                foreach (Mission mission in missions)
                {
                    if (mission.isActive)
                    {
                        mission.won = true;
                        foreach (Ship ship in map.ships)
                        {
                            player.xp += ship.xp;
                            system.credits += ship.reward;
                            ship.armor = 0;
                        }
                        map.ships.Clear();
                    }
                }
            }

            //update fullscreen timer
            if (fullscreenTimer > 0) { fullscreenTimer -= gametime.ElapsedGameTime.Milliseconds;
                // Counts down only while a lock is running and stops at 0, the value the F1 checks
                // wait for.
                if (fullscreenTimer <= 0) { fullscreenTimer = 0; }
            }

            

            //resize game screen if fullscreen key down and timer is zero
            if (keyState.IsKeyDown(Keys.F1)) //fullscreen
            {
                // The two checks run one after the other. Switching on sets the 300 ms lock, so
                // the second check sees a nonzero timer and does not switch straight back.
                // ApplyChanges runs on every frame F1 is down, but the mode changes only when the
                // lock has run out.
                if (!graphics.IsFullScreen)
                {
                    if (fullscreenTimer == 0)
                    {
                        graphics.IsFullScreen = true;
                        fullscreenTimer = 300;
                    }
                }
                if (graphics.IsFullScreen)
                {
                    if (fullscreenTimer == 0)
                    {
                        graphics.IsFullScreen = false;
                        fullscreenTimer = 300;
                    }
                }
                graphics.ApplyChanges();
            }

            //get player index pad state
            if (currentState != CurrentState.Start)
            {
                // After the start screen, all pad input comes from the controller that pressed
                // Start there.
                padState = GamePad.GetState(pIndex);
            }

            //check for exit in main menu
            if (currentState == CurrentState.Menu &&
                menu.currentState == Menu.CurrentState.Exit)
            {
                if (keyState.IsKeyDown(Keys.Enter) ||
                    padState.IsButtonDown(Buttons.A))
                {
                    if (menu.timer == 0)
                    {
                        // Menu row 9 resets the session through LoadContent, builds a new Title
                        // and returns to it with the title music. Row 10 quits the game. The
                        // menu's own click timer has to be 0 so a press carried over from the last
                        // action is ignored.
                        if (menu.pos[0].Y == 9) { LoadContent(); currentState = CurrentState.Title; title = new Title(); sound.PlayMusic("Wonderland"); } //credits; go to title screen
                        if (menu.pos[0].Y == 10) { Exit(); } //exit
                    }
                }
            }

            //if at start screen, check for gamepad plugged in; else, check for keyboard plugged in
            if (currentState == CurrentState.Start)
            {
                // Space or Start on any of the four pads leaves the start screen. The four checks
                // below run in order, so when several pads press Start together, the highest
                // numbered one becomes pIndex. With Space alone, pIndex keeps its previous value,
                // which is PlayerIndex.One on the first run.
                if (Keyboard.GetState().IsKeyDown(Keys.Space) ||
                    GamePad.GetState(PlayerIndex.One).Buttons.Start == ButtonState.Pressed ||
                    GamePad.GetState(PlayerIndex.Two).Buttons.Start == ButtonState.Pressed ||
                    GamePad.GetState(PlayerIndex.Three).Buttons.Start == ButtonState.Pressed ||
                    GamePad.GetState(PlayerIndex.Four).Buttons.Start == ButtonState.Pressed) 
                {
                    if (GamePad.GetState(PlayerIndex.One).Buttons.Start == ButtonState.Pressed) { pIndex = PlayerIndex.One; }
                    if (GamePad.GetState(PlayerIndex.Two).Buttons.Start == ButtonState.Pressed) { pIndex = PlayerIndex.Two; }
                    if (GamePad.GetState(PlayerIndex.Three).Buttons.Start == ButtonState.Pressed) { pIndex = PlayerIndex.Three; }
                    if (GamePad.GetState(PlayerIndex.Four).Buttons.Start == ButtonState.Pressed) { pIndex = PlayerIndex.Four; }
                    sound.PlayMusic("Wonderland"); currentState = CurrentState.Title;
                }
            }

            //update title screen
            if (currentState == CurrentState.Title)
            {
                //update title
                title.Update(gametime, pIndex, system, ref container, deviceManager, sound, achievementHandler, achievements);

                // title.timer is the title's click delay. Presses count only once it reaches 0,
                // and each handled press sets it back to clickDelay.
                if (title.timer == 0)
                {
                    //check for marketplace
                    if (padState.IsButtonDown(Buttons.Back) && trialMode == true)
                    {
                        try
                        {
                            Guide.ShowMarketplace(pIndex);
                        }
                        catch
                        {
                            Guide.ShowSignIn(1, false);
                        }
                    }

                    //check for selection
                    if (keyState.IsKeyDown(Keys.Enter) ||
                        padState.IsButtonDown(Buttons.A))
                    {
                        // A new game zeroes credits, or starts with 250000 for New Game Plus, and
                        // activates the mission named Secret Mission. It then launches with type 2
                        // at the map's start position. Launch switches to Explore and may set an
                        // opening scene, which the Start scene created afterwards replaces.
                        if (title.currentState == Title.CurrentState.Tutorial) //new game
                        {
                            sound.PlayMusic("Rising Sun");
                            menu = new Menu();
                            system.credits = 0;
                            if (title.newGamePlus == true) { system.credits = 250000; }
                            missions[GetMission("Secret Mission")].isActive = true;
                            Launch(Vector3.Zero, 2);
                            scene = new Scene("Start");
                        }

                        if (title.currentState == Title.CurrentState.Hub) //exit or credits
                        {
                            // On the title hub, row 2 quits and row 3 starts the credits with
                            // lastMenu 0, so they return to the title when done.
                            if (title.pos.Y == 2) {Exit(); }
                            if (title.pos.Y == 3) { LoadCredits(0); }
                        }

                        if (title.currentState == Title.CurrentState.Loading) //load game
                        {
                            //if there is data for this slot, load it
                            if (system.saveFiles[(int)title.pos.Y].hours_played != 0)
                            {
                                // A nonzero hours_played marks an occupied slot. Loading runs
                                // inside one try: achievements first, then the slot data into the
                                // shared lists by ref, then Launch type 1 at the saved player
                                // position, then the menu. Any exception anywhere in it resets the
                                // session through LoadContent and sends the cursor back to the
                                // first title row.
                                try
                                {
                                    //create new menu
                                    menu = new Menu();

                                    //load achievements
                                    achievementHandler.Load(deviceManager, ref container, achievements);

                                    //call sys load
                                    system.Load((int)title.pos.Y, ref container, deviceManager, ref missions, ref menu, ref storeShips, ref mails, ref ships, ref abilities, ref player, ref galaxy, ref playerShip, clock);

                                    //load next map
                                    Launch(player.pos, 1);
                                    // Depends on the map that Launch has just built, so it must
                                    // come after Launch.
                                    player.Update(map.counters, playerShip);

                                    //set menu state
                                    currentState = CurrentState.Menu;
                                    // The save supplies the menu background and sector. LoadShips
                                    // then rescales the owned ships at the levels the save
                                    // restored.
                                    menu.texMainPath = system.menuTex; menu.sector = system.sector;
                                    LoadShips();

                                    //play bgm
                                    sound.PlayMusic("Rising Sun");
                                }
                                catch
                                {
                                    LoadContent();
                                    currentState = CurrentState.Title;
                                    title.timer = title.clickDelay;
                                    title.pos.Y = 0; //Title screen with sanity issues...
                                }
                            }
                            // Set whether or not the slot held data, so the same press is not
                            // handled again on the next frame.
                            title.timer = title.clickDelay;
                        }
                    }
                }
            }

            //update explore
            if (currentState == CurrentState.Explore)
            {
                //update player
                player.Update(map.counters, playerShip);

                //check for missions near end
                bool hasWonMission = false;
                // A won mission that has not been processed yet stops the world updates below. The
                // mission loop at the end of this block clears won, and updates resume on the next
                // frame.
                for (int m = 0; m < missions.Count; m++)
                {
                    if (missions[m].isActive && missions[m].won) { hasWonMission = true; }
                }

                //ignore additional updates if mission has been won
                if (!hasWonMission)
                {
                    //only update items if beginning is past
                    if (camera.staticPos.Y - camera.zoomPos.Y <= 10)
                    {
                        //get active mission
                        int curMissionSlot = 0;
                        // The intro zoom counts as finished once staticPos.Y is within 10 of
                        // zoomPos.Y; until then only the camera moves. The current mission is the
                        // last active one. With none active, slot 0 is used, and its currentPoints
                        // still goes to the ship by ref.
                        for (int m = 0; m < missions.Count; m++)
                        {
                            if (missions[m].isActive) { curMissionSlot = m; }
                        }

                        //update map counters
                        map.UpdateCounters(gametime);

                        //update scene
                        if (!scene.end)
                        {
                            // While a scene plays, the ship, camera and map stay frozen. They
                            // update only once the scene reports end.
                            scene.Update(gametime, pIndex, sound);
                        }
                        if (scene.end)
                        {
                            //update ship
                            playerShip.Update(gametime, pIndex, camera, map.friction, GraphicsDevice, map, sound, ref missions[curMissionSlot].currentPoints, achievementHandler, achievements, ref player, system, map.spaceStation);

                            //update camera, game world
                            camera.Update(playerShip);
                            map.Update(gametime, camera, playerShip, GraphicsDevice, sound);

                            //check for exit space level
                            if (!IsMissionMap(map.name))
                            {
                                // Only free-roam maps allow leaving. Pressing A within 32 units of
                                // any map edge opens the galaxy view: on a map 1000 wide, that
                                // means X below 32 or above 968. The station check below runs on
                                // the same press, so if both hold, the station menu wins.
                                if (keyState.IsKeyDown(Keys.A) || padState.IsButtonDown(Buttons.A))
                                {
                                    if (playerShip.pos.X < 32 || playerShip.pos.X > map.size.X - 32 ||
                                        playerShip.pos.Z < 32 || playerShip.pos.Z > map.size.Z - 32)
                                    {
                                        currentState = CurrentState.Galaxy;
                                        galaxy.Reset();
                                    }

                                    //check for entering space station menu
                                    if (map.spaceStation != null)
                                    {
                                        // Touching the station's event box while pressing A opens
                                        // a new menu built from the station's own menu path and
                                        // sector.
                                        if (playerShip.collision.Intersects(map.spaceStation.eventCollision))
                                        {
                                            currentState = CurrentState.Menu;
                                            menu = new Menu(map.spaceStation.menuPath, map.spaceStation.sector);
                                        }
                                    }
                                }
                            }

                            // Each ending-scene handle, once its scene has finished, unlocks its
                            // story effect. Sol_0_ED moves the player to sector 18,2 and
                            // relaunches. The other chapters raise the warp distance one step at a
                            // time from 2 to 8 and mark their achievement. Sol_2_ED ends the story:
                            // the end credits roll, then the station menu, with New Game Plus.
                            if (scene.handle == "Sol_0_ED" && scene.end) { galaxy.pos = new Point(18, 2); galaxy.hasExplored[18, 2] = true; scene = new Scene("Stranded"); Launch(Vector3.Zero, 0); achievementHandler.GetAchievement("Frayed Wires", achievements).variable = 1; } //init sol force id
                            if (scene.handle == "Nova_9_ED" && scene.end) { galaxy.warpDistance = 2; achievementHandler.GetAchievement("Neutral Space", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Boran_9_ED" && scene.end) { galaxy.warpDistance = 3; achievementHandler.GetAchievement("Annoying Thorn", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Krinoc_9_ED" && scene.end) { galaxy.warpDistance = 4; achievementHandler.GetAchievement("Now Hunted", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Lithos_9_ED" && scene.end) { galaxy.warpDistance = 5; achievementHandler.GetAchievement("Benefactors", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Althud_9_ED" && scene.end) { galaxy.warpDistance = 6; achievementHandler.GetAchievement("Giving In", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Tekka_9_ED" && scene.end) { galaxy.warpDistance = 7; achievementHandler.GetAchievement("Thanotos", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Trixan_9_ED" && scene.end) { galaxy.warpDistance = 8; achievementHandler.GetAchievement("Last Stand", achievements).variable = 1; } //heal galaxy warp range
                            if (scene.handle == "Sol_2_ED" && scene.end) { galaxy.warpDistance = 8; achievementHandler.GetAchievement("For Freedom!", achievements).variable = 1; LoadCredits(1); } //end

                            //kill scene
                            if (scene.end)
                            {
                                // A finished scene is swapped for a new Scene only after the
                                // handle checks above, so those checks still see the ended scene's
                                // handle.
                                scene = new Scene();
                            }
                        }
                    }
                    else //update only camera and player getting into position
                    {
                        //update camera
                        camera.UpdateBeginMission(playerShip);
                    }

                    // Pause is checked only when no mission has just been won. pauseTimer must be
                    // 0, and pausing sets it to 500 so the Pause block ignores the same press.
                    if (pauseTimer == 0)
                    {
                        //check for pause
                        if (keyState.IsKeyDown(Keys.Escape) || padState.IsButtonDown(Buttons.Start))
                        {
                            currentState = CurrentState.Pause;
                            pauseTimer = 500;
                        }
                    }
                }
                //update missions
                for (int m = 0; m < missions.Count; m++)
                {
                    // Missions update only while they are active and the loaded map is their level
                    // map. A mission that is active elsewhere does nothing here.
                    if (missions[m].isActive && map.name == missions[m].levelMap)
                    {
                        missions[m].Update(gametime, pIndex, playerShip, map);
                        
                        //check for failure
                        if(missions[m].failed)
                        {
                            // A failed mission goes straight to GameOver. The flag is cleared so
                            // it does not fire again after a reset.
                            currentState = CurrentState.GameOver;
                            missions[m].failed = false;
                        }

                        //check for win
                        if (missions[m].won)
                        {
                            // Clearing isActive and won here ends the hasWonMission skip from the
                            // next frame on. The music saved by Launch then starts again.
                            missions[m].isActive = false;
                            missions[m].won = false;
                            sound.PlayMusic(oldMusic);
                            
                            //add ending scene to current
                            if (!missions[m].isVr)
                            {
                                // A first clear queues the ending scene and pays the full reward
                                // into credits and the three credit-earning achievement counters.
                                // Two floating counters show the amount and a completion note at
                                // different vertical offsets.
                                scene = new Scene(missions[m].endingScene);
                                system.credits += missions[m].rewardCredits;
                                achievementHandler.GetAchievement("Merchant", achievements).variable += missions[m].rewardCredits;
                                achievementHandler.GetAchievement("Big Dealer", achievements).variable += missions[m].rewardCredits;
                                achievementHandler.GetAchievement("Loan Shark", achievements).variable += missions[m].rewardCredits;
                                map.counters.Add(new AdventureRpg.Counter("Credits +" + missions[m].rewardCredits, Vector2.Zero, Color.Yellow, new Vector2(0, -2), playerShip.pos));
                                map.counters.Add(new AdventureRpg.Counter("Mission Complete!", Vector2.Zero, Color.Yellow, new Vector2(0, -1), playerShip.pos));
                            }
                            else
                            {
                                // A replay pays half with integer division, so a reward of 1001
                                // pays 500, and no ending scene is queued.
                                system.credits += missions[m].rewardCredits / 2;
                                achievementHandler.GetAchievement("Merchant", achievements).variable += missions[m].rewardCredits / 2;
                                achievementHandler.GetAchievement("Big Dealer", achievements).variable += missions[m].rewardCredits / 2;
                                achievementHandler.GetAchievement("Loan Shark", achievements).variable += missions[m].rewardCredits / 2;
                                map.counters.Add(new AdventureRpg.Counter("Credits +" + missions[m].rewardCredits / 2, Vector2.Zero, Color.Yellow, new Vector2(0, -2), playerShip.pos));
                                map.counters.Add(new AdventureRpg.Counter("Mission Complete!", Vector2.Zero, Color.Yellow, new Vector2(0, -1), playerShip.pos));
                            }

                            //update menu
                            menu.currentState = Menu.CurrentState.Hub;
                            // The menu goes back to the first entry of the hub page, with its
                            // click delay armed so the next press is not taken at once.
                            menu.layer = 0;
                            menu.pos[menu.layer].Y = 0;
                            menu.timer = menu.clickDelay;

                            //increase current sector rank
                            player.sectorRanks[missions[m].sector]++;

                            // From now on this mission counts as a replay: Launch skips its
                            // opening scene and a win pays half.
                            missions[m].isVr = true;
                            
                            //if we're not in trial mode, update first save file
                            if (trialMode == false)
                            {
                                // After a win outside trial mode the game autosaves to slot 0. Any
                                // exception from saving is swallowed, so play goes on unsaved.
                                try
                                {
                                    system.Save(0, ref container, deviceManager, menu, missions, ships, mails, storeShips, abilities, player, galaxy, playerShip, clock, map.spaceStation);
                                }
                                catch { }
                            }
                        }
                    }
                }
            }

            //update pause
            if (currentState == CurrentState.Pause && pauseTimer == 0)
            {
                // Start or Escape resumes play once the 500 ms lock has run out, and sets the lock
                // again.
                if (keyState.IsKeyDown(Keys.Escape) || padState.IsButtonDown(Buttons.Start))
                {
                    currentState = CurrentState.Explore;
                    pauseTimer = 500;
                }
                // Delete, or both sticks pressed at once, abandons the run into GameOver with an
                // explosion sound.
                if (keyState.IsKeyDown(Keys.Delete) || (padState.IsButtonDown(Buttons.RightStick) && padState.IsButtonDown(Buttons.LeftStick)))
                {
                    currentState = CurrentState.GameOver;
                    sound.PlaySfx("Explosion");
                }
            }

            //update menu
            if (currentState == CurrentState.Menu)
            {
                //update player's ship camera
                camera.UpdateForMenu();

                //load main menu texture
                if (menu.texMain == null) { menu.texMain = Content.Load<Texture2D>(@"System/Textures/" + menu.texMainPath); }

                //update menu
                menu.Update(gametime, pIndex, missions, missions, menu, ref container, deviceManager, system, ships, mails, storeShips, sound, GraphicsDevice, camera, achievementHandler, achievements, font, abilities, player, galaxy, playerShip, map.spaceStation, clock);

                //load ships if necessary
                if (menu.levelChanged == true) { LoadShips(); }
                // levelChanged and mailSlot are reset on every frame after menu.Update, so both
                // act as signals that last one frame.
                menu.levelChanged = false;
                menu.mailSlot = -1;

                //check for mission selection
                if (menu.timer == 0)
                {
                    if (keyState.IsKeyDown(Keys.Enter) || padState.IsButtonDown(Buttons.A))
                    {
                        // The chosen mission has its timer and points reset, and then
                        // exactly one mission is activated by matching the menu's chosen name. An
                        // empty or unmatched choice leaves none active.
                        if (menu.currentState == Menu.CurrentState.MissionSelect && menu.layer == 1)
                        {
                            missions[GetMission(menu.missionChoice)].hours = 0;
                            missions[GetMission(menu.missionChoice)].minutes = 0;
                            missions[GetMission(menu.missionChoice)].seconds = 0;
                            missions[GetMission(menu.missionChoice)].currentPoints = 0;
                            sound.StopBriefing();
                            sound.UnSoftenMusic();
                            //set active mission
                            foreach (Mission mission in missions)
                            {
                                mission.isActive = false;
                                if (mission.name == menu.missionChoice) { mission.isActive = true; }
                            }
                            // Back on layer 0 with the delay armed, the same press cannot confirm
                            // the choice a second time.
                            menu.layer = 0;
                            menu.timer = menu.clickDelay;
                        }
                    }
                }

                //check for mail to read
                if (menu.currentState == Menu.CurrentState.Mail)
                {
                    // The mail shown is the one at the menu row, so the row index must stay within
                    // the mails list.
                    mails[(int)menu.pos[0].Y].Update(gametime, pIndex, sound);
                }

                //check for initialize launch
                if (menu.currentState == Menu.CurrentState.Launching)
                {
                    // Launch type 3 keeps the current map and its ships, puts the player at the
                    // saved position and switches to Explore. The menu is parked on its hub for
                    // the next visit.
                    Launch(Vector3.Zero, 3);
                    menu.currentState = Menu.CurrentState.Hub;
                }
            }

            //update galaxy
            if (currentState == CurrentState.Galaxy)
            {
                // The Explore block sits above this one, so exploring starts on the next frame
                // after the jump.
                galaxy.Update(gametime, pIndex);
                if (galaxy.isDone)
                {
                    // Type 0 builds the map for the sector at galaxy.pos. The ship is then moved
                    // to the map centre, over the start position Launch set: a map 2000 by 2000
                    // puts it at (1000, 0, 1000).
                    Launch(Vector3.Zero, 0);
                    playerShip.pos = new Vector3(map.size.X / 2, 0, map.size.Z/2);
                    currentState = CurrentState.Explore;
                }
            }

            //update story board
            if (currentState == CurrentState.StoryBoard)
            {
                // When the board is done, the music it replaced plays again and play returns to
                // Explore.
                storyBoard.Update(gametime, pIndex, sound);
                if (storyBoard.isDone)
                {
                    sound.PlayMusic(storyBoard.oldMusic);
                    currentState = CurrentState.Explore;
                }
            }

            //update game over
            if (currentState == CurrentState.GameOver)
            {
                // Back or Escape resets the whole session through LoadContent and lands on the
                // title hub with the title music.
                if (keyState.IsKeyDown(Keys.Escape) || padState.IsButtonDown(Buttons.Back))
                {
                    LoadContent();
                    currentState = CurrentState.Title;
                    title.currentState = Title.CurrentState.Hub;
                    sound.PlayMusic("Wonderland");
                }
            }

            //update credits
            if (currentState == CurrentState.Credits)
            {
                // lastMenu decides where finished credits go. With 1, they go to the station menu
                // and unlock New Game Plus.
                credits.Update(gametime, pIndex);
                if (credits.isDone)
                {
                    if (credits.lastMenu == 0) { currentState = CurrentState.Title; }
                    if (credits.lastMenu == 1)
                    {
                        currentState = CurrentState.Menu;
                        menu.currentState = Menu.CurrentState.Hub;
                        menu.pos[0].Y = 0;
                        achievementHandler.GetAchievement("New Game Plus", achievements).variable = 1;
                    }
                }
            }
            
            base.Update(gametime);
        }

        /// <summary>
        /// This is called when the game should draw itself.
        /// </summary>
        /// <param name="gameTime">Provides a snapshot of timing values.</param>
        protected override void Draw(GameTime gametime)
        {
            // Drawing starts on bloom's target. The preset below is set again inside branches,
            // always to index 1.
            bloom.BeginDraw();
            bloom.Settings = BloomSettings.PresetSettings[1];
            GraphicsDevice.Clear(Color.Black);
            if (currentState == CurrentState.Start)
            {
                {
                    bloom.Settings = BloomSettings.PresetSettings[1];
                    GraphicsDevice.Clear(Color.Black);
                    // Start screen text at fixed positions for the 800 by 600 screen.
                    batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);

                    font.Draw(batch, font.xLarge, "Sentient Star Saga", new Vector2(192, 256));
                    font.Draw(batch, font.large, "Press Space", new Vector2(304, 320));
                    if (trialMode == true)
                    {
                        font.Draw(batch, font.small, "Trial: Load Game Disabled", new Vector2(384, 320));
                    }

                    batch.End();
                    // The start screen applies bloom itself right after its batch ends.
                    bloom.Draw(gametime);
                }
            }
            if (currentState == CurrentState.Title)
            {
                bloom.Settings = BloomSettings.PresetSettings[1];
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                title.Draw(batch, system, font);
                batch.End();
            }
            if (currentState == CurrentState.Explore || currentState == CurrentState.Pause)
            {
                //start sprite drawing
                bloom.Settings = BloomSettings.PresetSettings[1];
                // Exploration draws in passes. First the background and borders. Then the ship and
                // map models with depth testing and no culling. Then the HUD, overlays and any
                // playing scene. Last, the pause banner in a separate batch so it sits above the
                // HUD.
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);

                //draw explore settings
                map.DrawBkg(batch, playerShip);
                map.DrawBorders(batch, camera, GraphicsDevice, playerShip);
                batch.End();

                //start new sprite drawing
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend, SamplerState.LinearWrap, DepthStencilState.Default, RasterizerState.CullNone);
                //draw ship
                playerShip.Draw(camera, map, batch);

                //draw map
                map.Draw(camera, GraphicsDevice, playerShip);
                batch.End();

                //start new sprite drawing
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                //draw ship hud
                playerShip.DrawHud(camera, batch, font, map, map.spaceStation, player, system);
                // The grid is drawn at a fixed offset from the ship, so it moves along with it.
                playerShip.DrawGrid(camera, map, new Vector3(24, 0, -24), batch, map.spaceStation);
                map.DrawOverlay(batch, font, camera, GraphicsDevice);

                //draw scene
                if (!scene.end)
                {
                    scene.Draw(batch, font, window);
                }

                //end sprite drawing
                batch.End();

                //draw sprites that need no depth test
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);

                // Pause shares the exploration drawing, so the frozen world stays visible under
                // the banner.
                if (currentState == CurrentState.Pause)
                {
                    font.Draw(batch, font.xLarge, "--Game Paused--", new Vector2(224, 224));
                }

                batch.End();
            }
            if (currentState == CurrentState.Menu)
            {
                //start sprite drawing
                bloom.Settings = BloomSettings.PresetSettings[1];
                // The menu draws the star models first, then the 2D menu, then ship models on top:
                // store ships on the buy page, owned ships on the selection page.
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.NonPremultiplied, SamplerState.LinearWrap, DepthStencilState.Default, RasterizerState.CullCounterClockwise);

                //draw stars
                menu.DrawStars(camera, system.skyModel, system.skyTex);

                //end sprite drawing
                batch.End();

                //start sprite drawing
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                //draw menu
                menu.Draw(batch, system, font, missions, ships, mails, storeShips, achievements, abilities, player);
                //end sprite drawing
                batch.End();
                //start new sprite drawing
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.NonPremultiplied, SamplerState.LinearWrap, DepthStencilState.Default, RasterizerState.CullCounterClockwise);

                //draw ships for selection
                if (menu.currentState == Menu.CurrentState.BuyShip) //buyships
                {
                    menu.DrawShips(storeShips, camera);
                }
                else if (menu.currentState == Menu.CurrentState.ShipSelect) //playerships
                {
                    menu.DrawShips(ships, camera);
                }

                //end sprite drawing
                batch.End();
            }

            if (currentState == CurrentState.Galaxy)
            {
                // The galaxy map gets the mission list, so the galaxy can draw with missions in
                // view.
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                galaxy.Draw(batch, font, missions);
                batch.End();
            }

            if (currentState == CurrentState.StoryBoard)
            {
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                storyBoard.Draw(batch, font);
                batch.End();
            }

            if (currentState == CurrentState.GameOver)
            {
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                // The game over image fills the screen. The Back button icon is 64 pixels square
                // at (256, 384), with its label 80 pixels to the right.
                batch.Draw(gameoverScreen, new Vector2(0, 0), Color.White);
                batch.Draw(system.buttons["Back"], new Rectangle(0 + 256, 384, 64, 64), Color.White);
                font.Draw(batch, font.large, "To Title Screen", new Vector2(80 + 256, 384));
                batch.End();
            }

            if (currentState == CurrentState.Credits)
            {
                batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
                credits.Draw(batch, font);
                batch.End();
            }

            //start sprite drawing if in explore mode
            if (currentState == CurrentState.Explore)
            {
                //draw missions
                foreach (Mission mission in missions)
                {
                    // The mission HUD is drawn only while exploring, not paused, and only for
                    // active missions on this map. The bool tells it whether the intro zoom has
                    // finished.
                    if (mission.isActive && map.name == mission.levelMap)
                    {
                        //start sprite drawing
                        batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);

                        //draw mission
                        mission.Draw(batch, font, system, mission.currentPoints, system.barTex, camera.staticPos.Y - camera.zoomPos.Y <= 10, menu.menuColor, camera, GraphicsDevice, playerShip, map);

                        //end sprite drawing
                        batch.End();
                    }
                }
            }

            //draw achievements
            batch.Begin(SpriteSortMode.FrontToBack, BlendState.AlphaBlend);
            // Achievement pop-ups are drawn last in every state, so they sit above every screen.
            achievementHandler.Draw(batch, font);
            batch.End();
            // base.Draw draws the registered components, including bloom, after all the game's
            // batches have ended.
            base.Draw(gametime);
        }

        /// <summary>
        /// Load up the current mission. 
        /// </summary>
        /// <param name="shipPos">Position of player's ship.</param>
        /// <param name="launchType">0 is default to missions. 1 is load saved position. 
        /// 2 is fresh start, 3 is galaxy launch.</param>
        public void Launch(Vector3 shipPos, int launchType)
        {
            //create new camera
            camera = new Camera();

            // unload content in mission cm/hud
            missionContent.Unload();
            // The mission content manager is emptied, disposed and replaced on every launch,
            // freeing the previous launch's assets. That is why every ship below, kept ones
            // included, loads its textures and models again.
            missionContent.Dispose();
            missionContent = new ContentManager(Content.ServiceProvider, Content.RootDirectory);
            //switch to explore state
            currentState = CurrentState.Explore;
            
            //create new map
            if (launchType != 3) { map = new Map(galaxy.mapHandles[galaxy.sectors[galaxy.pos.X, galaxy.pos.Y]]); }
            // The ships of a kept map have been scaled to their level; only those added below are.
            int keptShips = launchType == 3 ? map.ships.Count : 0;
            int keptAllies = launchType == 3 ? map.allyShips.Count : 0;

            //create player ships
            if (playerShip == null || playerShip.name != system.selectedShip) { playerShip = new Ship(system.selectedShip); }

            //Boost player ship based on level
            foreach (Ship ship in ships) { if (playerShip.name == ship.name) { playerShip.level = ship.level; } }

            //set start pos
            if (launchType == 2 || launchType == 0) //get start pos in map
            {
                // Types 0 and 2 use the map's start position; types 1 and 3 use the position saved
                // on player.
                playerShip.pos = map.startPos;
            }
            else if (launchType == 1 || launchType == 3) //load saved pos
            {
                playerShip.pos = player.pos;
            }
            // Speed is zeroed so the ship does not carry momentum from before the launch.
            playerShip.speed = Vector3.Zero;

            //play music
            sound.PlayMusic(map.music);

            //create enemies
            if (!IsMissionMap(map.name))
            {
                //get number of enemies to create
                int spawnRoll = map.rand.Next(4);
                // Free-roam maps spawn enemies on one launch in four: Next(4) gives 0 to 3 and
                // only 0 spawns. Each holding ship type then adds Next(2)+1 ships, so one or two,
                // at random positions. Their level is the player's level times difficulty: level 3
                // at difficulty 2 gives 6.
                if (spawnRoll == 0)
                {
                    foreach (EnemyShip ship in map.holdingShips)
                    {
                        int numToCreate = map.rand.Next(2);
                        for (int j = 0; j <= numToCreate; j++)
                        {
                            //load up ships on map
                            map.ships.Add(new EnemyShip(ship.name));
                            map.ships[map.ships.Count - 1].pos = new Vector3(map.rand.Next((int)map.size.X), 0, map.rand.Next((int)map.size.Z));
                            map.ships[map.ships.Count - 1].level = (int)(playerShip.level * difficulty);
                        }
                    }
                }
            }
            else
            {
                //get active mission
                int curMissionSlot = 0;
                // The current mission is the last active one, as in Update. With none active, slot
                // 0 is used.
                for (int m = 0; m < missions.Count; m++)
                {
                    if (missions[m].isActive) { curMissionSlot = m; }
                }

                //set old music
                oldMusic = map.music;
                // The map track is saved before the mission track replaces it, so Update can
                // restore it when the mission is won.
                sound.PlayMusic(missions[curMissionSlot].music);

                //start intro scene if not vr
                if (!missions[curMissionSlot].isVr)
                {
                    // Only a first play shows the opening scene. A replay keeps whatever scene was
                    // already set.
                    scene = new Scene(missions[curMissionSlot].openingScene);
                }

                //load up enemies on map based on system number
                if (missions[curMissionSlot].enemies[0] != "")
                {
                    // Enemy names and counts are parallel arrays. Counts are parsed with the
                    // invariant culture, and an empty first name means the mission has none of
                    // this kind. Allies, bosses and ally bosses below use the same layout.
                    for (int e = 0; e < missions[curMissionSlot].enemies.Length; e++)
                    {
                        for (int j = 0; j < int.Parse(missions[curMissionSlot].numEnemies[e], CultureInfo.InvariantCulture); j++)
                        {
                            //load up ships on map
                            map.ships.Add(new EnemyShip(missions[curMissionSlot].enemies[e]));
                            map.ships[map.ships.Count - 1].pos = new Vector3(map.rand.Next((int)map.size.X), 0, map.rand.Next((int)map.size.Z));
                            map.ships[map.ships.Count - 1].level = (int)(missions[curMissionSlot].difficulty * difficulty);
                        }
                    }
                }

                //load up ally ships
                if (missions[curMissionSlot].allies[0] != "")
                {
                    for (int e = 0; e < missions[curMissionSlot].allies.Length; e++)
                    {
                        for (int j = 0; j < int.Parse(missions[curMissionSlot].numAllies[e], CultureInfo.InvariantCulture); j++)
                        {
                            //load up ships on map
                            map.allyShips.Add(new FriendlyShip(missions[curMissionSlot].allies[e]));
                            map.allyShips[map.allyShips.Count - 1].pos = new Vector3(map.rand.Next((int)map.size.X), 0, map.rand.Next((int)map.size.Z));
                            // Allies divide the mission difficulty by the global difficulty: 5
                            // over 2 is 2.5, truncated to level 2.
                            map.allyShips[map.allyShips.Count - 1].level = (int)(missions[curMissionSlot].difficulty / difficulty);
                        }
                    }
                }

                //load up bosses
                if (missions[curMissionSlot].bosses[0] != "")
                {
                    for (int e = 0; e < missions[curMissionSlot].bosses.Length; e++)
                    {
                        for (int j = 0; j < int.Parse(missions[curMissionSlot].numBosses[e], CultureInfo.InvariantCulture); j++)
                        {
                            //load up ships on map
                            map.ships.Add(new EnemyShip(missions[curMissionSlot].bosses[e]));
                            map.ships[map.ships.Count - 1].pos = new Vector3(map.rand.Next((int)map.size.X), 0, map.rand.Next((int)map.size.Z));
                            // Bosses are flagged here, and the scaling loop below doubles their
                            // armor and shields.
                            map.ships[map.ships.Count - 1].isBoss = true;
                            map.ships[map.ships.Count - 1].level = (int)(missions[curMissionSlot].difficulty * difficulty);
                        }
                    }
                }

                //load up ally bosses
                if (missions[curMissionSlot].allyBosses[0] != "")
                {
                    for (int e = 0; e < missions[curMissionSlot].allyBosses.Length; e++)
                    {
                        for (int j = 0; j < int.Parse(missions[curMissionSlot].numAllyBosses[e], CultureInfo.InvariantCulture); j++)
                        {
                            //load up ships on map
                            map.allyShips.Add(new FriendlyShip(missions[curMissionSlot].allyBosses[e]));
                            map.allyShips[map.allyShips.Count - 1].pos = new Vector3(map.rand.Next((int)map.size.X), 0, map.rand.Next((int)map.size.Z));
                            map.allyShips[map.allyShips.Count - 1].isBoss = true;
                            map.allyShips[map.allyShips.Count - 1].level = (int)(missions[curMissionSlot].difficulty / difficulty);
                        }
                    }
                }
            }
            // The counts are taken after all spawning, so they include kept ships and every ship
            // added in this launch.
            map.maxEnemies = map.ships.Count;
            map.maxAllies = map.allyShips.Count;

            //apply effects if starting in space level
            if (launchType == 0)
            {
                //restore player ship hp; upgrade status by %
                playerShip.RestoreStats(playerShip.name);
                // Launch type 0 restores base stats and then scales the maxima, but this branch
                // does not refill armor, shields or ammo the way the other launch types do.
                // RestoreStats runs first so the scaling starts again from base values and never
                // compounds across launches. Example: percentChange 0.1 at level 5 gives a factor
                // of 1.5, so maxArmor 200 becomes 300.
                playerShip.maxArmor = (int)(playerShip.maxArmor * (1 + (playerShip.percentChange * playerShip.level)));
                playerShip.maxShields = (int)(playerShip.maxShields * (1 + (playerShip.percentChange * playerShip.level)));
                playerShip.turnSpeed *= 1 + (playerShip.percentChange * playerShip.level);
                playerShip.accel *= 1 + (playerShip.percentChange * playerShip.level);
                playerShip.maxSpeed *= 1 + (playerShip.percentChange * playerShip.level);
                foreach (Weapon weapon in playerShip.weapons)
                {
                    weapon.maxAmmo = (int)(weapon.maxAmmo * (1 + (playerShip.percentChange * playerShip.level)));
                }
            }
            else
            {
                //restore player ship hp; upgrade status by %
                playerShip.RestoreStatsToFull(playerShip.name);
                playerShip.maxArmor = (int)(playerShip.maxArmor * (1 + (playerShip.percentChange * playerShip.level)));
                // Unlike type 0, these launch types refill armor and shields to the scaled maxima.
                playerShip.armor = playerShip.maxArmor;
                playerShip.maxShields = (int)(playerShip.maxShields * (1 + (playerShip.percentChange * playerShip.level)));
                playerShip.shields = playerShip.maxShields;
                playerShip.turnSpeed *= 1 + (playerShip.percentChange * playerShip.level);
                playerShip.accel *= 1 + (playerShip.percentChange * playerShip.level);
                playerShip.maxSpeed *= 1 + (playerShip.percentChange * playerShip.level);
                foreach (Weapon weapon in playerShip.weapons)
                {
                    weapon.maxAmmo = (int)(weapon.maxAmmo * (1 + (playerShip.percentChange * playerShip.level)));
                    weapon.ammo = weapon.maxAmmo;
                }
            }
            //call supports stat calc
            playerShip.UpdateSupports(abilities);
            // Launches that refill do so up to the maxima the supports raised.
            if (launchType != 0) { playerShip.armor = playerShip.maxArmor; playerShip.shields = playerShip.maxShields; }

            //load ship stuff
            playerShip.hullTex = missionContent.Load<Texture2D>(@"Ships/Textures/" + playerShip.hullTexPath);
            playerShip.hullModel = missionContent.Load<Model>(@"Ships/Models/" + playerShip.hullModelPath);
            playerShip.thrustTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + playerShip.thrustTexPath);
            playerShip.thrustModel = missionContent.Load<Model>(@"Particles/Models/" + playerShip.thrustModelPath);
            playerShip.shieldTex = missionContent.Load<Texture2D>(@"Shields/Textures/" + playerShip.shieldTexPath);
            playerShip.shieldModel = missionContent.Load<Model>(@"Shields/Models/" + playerShip.shieldModelPath);
            playerShip.gridModel = missionContent.Load<Model>(@"System/Models/" + playerShip.gridModelPath);
            playerShip.gridTex = missionContent.Load<Texture2D>(@"System/Textures/" + playerShip.gridTexPath);
            playerShip.barTex = missionContent.Load<Texture2D>(@"System/Textures/" + playerShip.barTexPath);

            //load weapon stuff
            foreach (Weapon weapon in playerShip.weapons)
            {
                // Player weapon assets come from missionContent. Their attack values are scaled by
                // the same level factor as the hull.
                weapon.bulletTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.bulletTexPath);
                weapon.bulletModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.bulletModelPath);
                weapon.explosionTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.explosionTexPath);
                weapon.explosionModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.explosionModelPath);
                weapon.targetTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.targetTexPath);
                //update attack power on ship level
                weapon.armorAttack = (int)(weapon.armorAttack * (1 + (playerShip.percentChange * playerShip.level)));
                weapon.shieldAttack = (int)(weapon.shieldAttack * (1 + (playerShip.percentChange * playerShip.level)));
            }

            //load map stuff
            map.bkg = missionContent.Load<Texture2D>(@"Backgrounds/" + map.bkgPath);
            // Map assets are loaded from the path names each map carries, all through the mission
            // content manager.
            map.particleTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.particleTexPath);
            map.particleModel = missionContent.Load<Model>(@"Particles/Models/" + map.particleModelPath);
            map.blipModel = missionContent.Load<Model>(@"Particles/Models/" + map.blipModelPath);
            map.blipEnemyTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.blipEnemyTexPath);
            map.blipFriendlyTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.blipFriendlyTexPath);
            map.blipBossTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.blipBossTexPath);
            map.blipProtectTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.blipProtectTexPath);
            map.blipTargetTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.blipTargetTexPath);
            map.borderModel = missionContent.Load<Model>(@"Particles/Models/Border");
            map.eventTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.eventTexPath);

            // load debris
            foreach (Debris debris in map.debris)
            {
                // Debris and waypoints only need their models and textures; no stats are scaled.
                debris.hullTex = missionContent.Load<Texture2D>(@"Debris/Textures/" + debris.hullTexPath);
                debris.hullModel = missionContent.Load<Model>(@"Debris/Models/" + debris.hullModelPath);
            }

            // load up waypoints
            foreach (Waypoint point in map.wayPoints)
            {
                point.hullTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + point.hullTexPath);
                point.hullModel = missionContent.Load<Model>(@"Particles/Models/" + point.hullModelPath);
            }

            //load enemy ship stuff
            foreach (EnemyShip enemy in map.ships)
            {
                // The kept count was taken before spawning. On a type 3 relaunch the existing
                // ships come first in the list, so they reload assets but skip all scaling, while
                // ships added in this launch are scaled once.
                bool kept = map.ships.IndexOf(enemy) < keptShips;
                enemy.hullTex = missionContent.Load<Texture2D>(@"Ships/Textures/" + enemy.hullTexPath);
                enemy.hullModel = missionContent.Load<Model>(@"Ships/Models/" + enemy.hullModelPath);
                enemy.shieldTex = missionContent.Load<Texture2D>(@"Shields/Textures/" + enemy.shieldTexPath);
                enemy.shieldModel = missionContent.Load<Model>(@"Shields/Models/" + enemy.shieldModelPath);
                enemy.thrustTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + enemy.thrustTexPath);
                enemy.thrustModel = missionContent.Load<Model>(@"Particles/Models/" + enemy.thrustModelPath);
                foreach (Weapon weapon in enemy.weapons)
                {
                    weapon.bulletTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.bulletTexPath);
                    weapon.bulletModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.bulletModelPath);
                    weapon.explosionTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.explosionTexPath);
                    weapon.explosionModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.explosionModelPath);
                    //update attack power on ship level
                    if (kept) continue;
                    weapon.armorAttack = (int)(weapon.armorAttack * (1 + (enemy.percentChange * enemy.level)));
                    weapon.shieldAttack = (int)(weapon.shieldAttack * (1 + (enemy.percentChange * enemy.level)));
                }
                if (kept) continue;
                //assign health and shields
                enemy.maxArmor = (int)(enemy.maxArmor * (1 + (enemy.percentChange * enemy.level)));
                // Boss doubling follows the level scaling. With maxArmor 100, percentChange 0.1
                // and level 6, the ship gets 160 and then 320 as a boss, and armor is filled to
                // that.
                if (enemy.isBoss == true) { enemy.maxArmor *= 2; }
                enemy.armor = enemy.maxArmor;
                enemy.maxShields = (int)(enemy.maxShields * (1 + (enemy.percentChange * enemy.level)));
                if (enemy.isBoss == true) { enemy.maxShields *= 2; }
                enemy.shields = enemy.maxShields;
                //assign reward boosts
                enemy.xp += (int)(enemy.xp * (.25f * enemy.level));
                enemy.reward += (int)(enemy.reward * (.25f * enemy.level));
                enemy.turnSpeed *= 1 + (enemy.percentChange * enemy.level);
                enemy.accel *= 1 + (enemy.percentChange * enemy.level);
                enemy.maxSpeed *= 1 + (enemy.percentChange * enemy.level);
            }

            //load friendly ship stuff
            foreach (FriendlyShip friendly in map.allyShips)
            {
                // Allies get the same kept check and scaling as enemies, but with no xp or reward
                // boost.
                bool kept = map.allyShips.IndexOf(friendly) < keptAllies;
                friendly.hullTex = missionContent.Load<Texture2D>(@"Ships/Textures/" + friendly.hullTexPath);
                friendly.hullModel = missionContent.Load<Model>(@"Ships/Models/" + friendly.hullModelPath);
                friendly.shieldTex = missionContent.Load<Texture2D>(@"Shields/Textures/" + friendly.shieldTexPath);
                friendly.shieldModel = missionContent.Load<Model>(@"Shields/Models/" + friendly.shieldModelPath);
                friendly.thrustTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + friendly.thrustTexPath);
                friendly.thrustModel = missionContent.Load<Model>(@"Particles/Models/" + friendly.thrustModelPath);
                foreach (Weapon weapon in friendly.weapons)
                {
                    weapon.bulletTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.bulletTexPath);
                    weapon.bulletModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.bulletModelPath);
                    weapon.explosionTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.explosionTexPath);
                    weapon.explosionModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.explosionModelPath);
                    //update attack power on ship level
                    if (kept) continue;
                    weapon.armorAttack = (int)(weapon.armorAttack * (1 + (friendly.percentChange * friendly.level)));
                    weapon.shieldAttack = (int)(weapon.shieldAttack * (1 + (friendly.percentChange * friendly.level)));
                }
                if (kept) continue;
                //assign health and shields
                friendly.maxArmor = (int)(friendly.maxArmor * (1 + (friendly.percentChange * friendly.level)));
                if (friendly.isBoss == true) { friendly.maxArmor *= 2; }
                friendly.armor = friendly.maxArmor;
                friendly.maxShields = (int)(friendly.maxShields * (1 + (friendly.percentChange * friendly.level)));
                if (friendly.isBoss == true) { friendly.maxShields *= 2; }
                friendly.shields = friendly.maxShields;
                friendly.turnSpeed *= 1 + (friendly.percentChange * friendly.level);
                friendly.accel *= 1 + (friendly.percentChange * friendly.level);
                friendly.maxSpeed *= 1 + (friendly.percentChange * friendly.level);
            }

            //load space station stuff
            if (map.spaceStation != null)
            {
                //load space station
                map.spaceStation.hullTex = missionContent.Load<Texture2D>(@"Ships/Textures/" + map.spaceStation.hullTexPath);
                // The station only needs assets loaded; its stats are never scaled here.
                map.spaceStation.hullModel = missionContent.Load<Model>(@"Ships/Models/" + map.spaceStation.hullModelPath);
                map.spaceStation.shieldTex = missionContent.Load<Texture2D>(@"Shields/Textures/" + map.spaceStation.shieldTexPath);
                map.spaceStation.shieldModel = missionContent.Load<Model>(@"Shields/Models/" + map.spaceStation.shieldModelPath);
                map.spaceStation.thrustTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + map.spaceStation.thrustTexPath);
                map.spaceStation.thrustModel = missionContent.Load<Model>(@"Particles/Models/" + map.spaceStation.thrustModelPath);
                foreach (Weapon weapon in map.spaceStation.weapons)
                {
                    weapon.bulletTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.bulletTexPath);
                    weapon.bulletModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.bulletModelPath);
                    weapon.explosionTex = missionContent.Load<Texture2D>(@"Particles/Textures/" + weapon.explosionTexPath);
                    weapon.explosionModel = missionContent.Load<Model>(@"Particles/Models/" + weapon.explosionModelPath);
                }
            }
        }

        public bool IsMissionMap(string name)
        {
            // True when any active mission has this map as its level map. With no active mission,
            // every map counts as free roam.
            bool isMissionMap = false;
            foreach (Mission mission in missions)
            {
                if (mission.isActive && mission.levelMap == name)
                {
                    isMissionMap = true;
                }
            }
            return isMissionMap;
        }

        public void LoadShips()
        {
            // Owned ships are all reset first, then scaled, and store ships go through the same
            // two passes. Assets load through storeContent only while hullTex is still null, so
            // ships already shown keep theirs. At level 2 with percentChange 0.1 the factor is
            // 1.2, so 50 max ammo becomes 60 and ammo is refilled to it.
            foreach (Ship ship in ships)
            {
                ship.RestoreStats(ship.name);
            }
            foreach (Ship ship in ships)
            {
                ship.maxArmor = (int)(ship.maxArmor * (1 + (ship.percentChange * ship.level)));
                ship.armor = ship.maxArmor;
                ship.maxShields = (int)(ship.maxShields * (1 + (ship.percentChange * ship.level)));
                ship.shields = ship.maxShields;
                ship.turnSpeed *= 1 + (ship.percentChange * ship.level);
                ship.accel *= 1 + (ship.percentChange * ship.level);
                ship.maxSpeed *= 1 + (ship.percentChange * ship.level);
                foreach (Weapon weapon in ship.weapons)
                {
                    weapon.maxAmmo = (int)(weapon.maxAmmo * (1 + (ship.percentChange * ship.level)));
                    weapon.ammo = weapon.maxAmmo;
                    weapon.armorAttack = (int)(weapon.armorAttack * (1 + (ship.percentChange * ship.level)));
                    weapon.shieldAttack = (int)(weapon.shieldAttack * (1 + (ship.percentChange * ship.level)));
                }

                if (ship.hullTex == null)
                {
                    ship.hullTex = storeContent.Load<Texture2D>(@"Ships/Textures/" + ship.hullTexPath);
                    ship.hullModel = storeContent.Load<Model>(@"Ships/Models/" + ship.hullModelPath);
                    ship.shieldTex = storeContent.Load<Texture2D>(@"Shields/Textures/" + ship.shieldTexPath);
                    ship.shieldModel = storeContent.Load<Model>(@"Shields/Models/" + ship.shieldModelPath);
                    ship.thrustTex = storeContent.Load<Texture2D>(@"Particles/Textures/" + ship.thrustTexPath);
                    ship.thrustModel = storeContent.Load<Model>(@"Particles/Models/" + ship.thrustModelPath);
                }
            }
            // Store ships follow the same rule as owned ships, so a ship on sale shows stats at
            // its own level.
            foreach (Ship ship in storeShips)
            {
                ship.RestoreStats(ship.name);
            }
            foreach (Ship ship in storeShips)
            {
                ship.maxArmor = (int)(ship.maxArmor * (1 + (ship.percentChange * ship.level)));
                ship.armor = ship.maxArmor;
                ship.maxShields = (int)(ship.maxShields * (1 + (ship.percentChange * ship.level)));
                ship.shields = ship.maxShields;
                ship.turnSpeed *= 1 + (ship.percentChange * ship.level);
                ship.accel *= 1 + (ship.percentChange * ship.level);
                ship.maxSpeed *= 1 + (ship.percentChange * ship.level);
                foreach (Weapon weapon in ship.weapons)
                {
                    weapon.maxAmmo = (int)(weapon.maxAmmo * (1 + (ship.percentChange * ship.level)));
                    weapon.ammo = weapon.maxAmmo;
                    weapon.armorAttack = (int)(weapon.armorAttack * (1 + (ship.percentChange * ship.level)));
                    weapon.shieldAttack = (int)(weapon.shieldAttack * (1 + (ship.percentChange * ship.level)));
                }

                if (ship.hullTex == null)
                {
                    ship.hullTex = storeContent.Load<Texture2D>(@"Ships/Textures/" + ship.hullTexPath);
                    ship.hullModel = storeContent.Load<Model>(@"Ships/Models/" + ship.hullModelPath);
                    ship.shieldTex = storeContent.Load<Texture2D>(@"Shields/Textures/" + ship.shieldTexPath);
                    ship.shieldModel = storeContent.Load<Model>(@"Shields/Models/" + ship.shieldModelPath);
                    ship.thrustTex = storeContent.Load<Texture2D>(@"Particles/Textures/" + ship.thrustTexPath);
                    ship.thrustModel = storeContent.Load<Model>(@"Particles/Models/" + ship.thrustModelPath);
                }
            }
        }

        public void LoadCredits(int oldMenu)
        {
            // lastMenu sets the exit used when the credits finish: 0 goes back to the title, 1
            // goes to the station menu.
            currentState = CurrentState.Credits;
            credits = new AdventureRpg.Credits("EndCredits");
            credits.lastMenu = oldMenu;
        }

        public void LoadAchievements()
        {
            //create temp achievement list
            achievements = new List<Achievement>();

            //create reader for achievements
            StreamReader reader = new StreamReader(@"Data/Database/Achievement.txt");
            // The first line is a header and is skipped. Every row after it is split on tabs, and
            // the first column names the achievement.
            reader.ReadLine();
            while (!reader.EndOfStream)
            {
                string[] temp = reader.ReadLine().Split('\t');
                achievements.Add(new Achievement(temp[0]));
            }
            //load achievements tex
            foreach (Achievement achievement in achievements)
            {
                // Each achievement loads two icons: its own, and the one shown before it is
                // earned.
                achievement.tex = Content.Load<Texture2D>(@"System/Icons/" + achievement.texPath);
                achievement.mysteryTex = Content.Load<Texture2D>(@"System/Icons/" + achievement.mysteryTexPath);
            }
            reader.Close();
        }

        /// <summary>
        /// Load all of the missions available in the Data/database/Missions.txt
        /// </summary>
        public void LoadMissions()
        {
            //create temp mission list
            missions = new List<Mission>();

            //create reader for database
            using StreamReader reader = new StreamReader(@"Data/Database/Missions.txt");
            // The header line is skipped. Rows whose first column is empty or starts with # are
            // ignored, and the first column of the rest names the mission.
            reader.ReadLine();
            while (!reader.EndOfStream)
            {
                string[] temp = reader.ReadLine().Split('\t');
                if (temp[0] != "" && temp[0].StartsWith("#") == false)
                {
                    missions.Add(new Mission(temp[0]));
                }
            }
        }

        /// <summary>
        /// Find the index number of a mission in the missions list by its handle
        /// </summary>
        public int GetMission(string handle)
        {
            //assign unique index id
            int thisId = -1;

            //loop through each slot and compare names
            for (int i = 0; i < missions.Count; i++)
            {
                // The scan does not stop at a match, so with duplicate names the last index wins.
                // It returns -1 when no name matches.
                if (missions[i].name == handle)
                {
                    thisId = i;
                }
            }

            //return index id
            return thisId;
        }

        /// <summary>
        /// Load up story board for a filepath, and set current state to story board
        /// </summary>
        public void LoadStoryBoard(string filename, string music)
        {
            //set current state
            currentState = CurrentState.StoryBoard;

            //create new story board based on input filename
            storyBoard = new Intelligence.StoryBoard(filename);

            //load all story board images
            foreach (string texturePath in storyBoard.texturePaths)
            {
                //add this texture to list
                storyBoard.textures.Add(Content.Load<Texture2D>(@"System/Screens/" + texturePath));
            }

            //set the current music
            storyBoard.oldMusic = sound.bgm.Name;

            //play new music
            sound.PlayMusic(music);
        }

        public void LoadFaces()
        {
            // Faces are keyed by speaker name, and several names share one asset. A content
            // manager caches by asset name, so those names get the same texture. A repeated key
            // would make Add throw, which is why this runs only on a newly built window.
            window.faces.Add("Vance", Content.Load<Texture2D>(@"System/Faces/Vance"));
            window.faces.Add("Captain Ralius", Content.Load<Texture2D>(@"System/Faces/Ralius"));
            window.faces.Add("Kayla", Content.Load<Texture2D>(@"System/Faces/Vance"));
            window.faces.Add("Shikra Manager", Content.Load<Texture2D>(@"System/Faces/Shikra"));
            window.faces.Add("General Kronus", Content.Load<Texture2D>(@"System/Faces/Shikra"));
            window.faces.Add("Ardoc", Content.Load<Texture2D>(@"System/Faces/Shikra"));
            window.faces.Add("Rasa Shiin", Content.Load<Texture2D>(@"System/Faces/Shikra"));
            window.faces.Add("Luto Balius", Content.Load<Texture2D>(@"System/Faces/Shikra"));
            window.faces.Add("???", Content.Load<Texture2D>(@"System/Faces/Thano"));
        }
    }
}
