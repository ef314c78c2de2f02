/*
 * Holds the save slot summaries, menu textures, the sky model and a few game-wide values. It also
 * reads and writes save slots as line-based text files named system_<slot>.tea in a storage
 * container. Save writes one value per line and joins each list with '#'. Load reads the same
 * lines in the same order, so the two methods must change together. LoadSaveFiles reads only the
 * first four lines of each of 8 slots to build summaries. Each method opens storage through the
 * device selector and disposes the container on both success and failure.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using System.IO;
using System.Globalization;

namespace SpaceAdventure
{
    public class System
    {
        public int credits;

        public List<SaveFile> saveFiles;
        public Texture2D titleTex;
        public Texture2D tutorialTex;
        public Texture2D windowTex;
        public Texture2D cursorTex;
        public Texture2D barTex;
        public Texture2D borderTex;
        public string selectedShip;

        public Texture2D skyTex;
        public Model skyModel;
        public Vector3 startPos;
        public string menuTex;
        public int sector;

        public Dictionary<string, Texture2D> buttons;

        public System()
        {
            saveFiles = new List<SaveFile>();
            selectedShip = "Archon F-100";
        }

        public void DrawCursor(SpriteBatch batch, Rectangle size)
        {
            batch.Draw(cursorTex, size, new Color(255, 255, 255, 150));
        }

        public void Save(int pos, ref StorageContainer container, StarCross.StorageDeviceManager deviceManager, Menu menu, List<GartaTix.Mission> missions,
            List<GartaTix.Ship> ships, List<Mail> mails, List<GartaTix.Ship> storeShips, List<GartaTix.SupportAbility> abilities, GartaTix.Player player,
            GartaTix.Galaxy galaxy, GartaTix.Ship playerShip, GartaTix.Clock clock, GartaTix.SpaceStation station
        )
        {
            try
            {

            // Shows the storage device selector and blocks in EndShowSelector. It then opens the
            // container under the shared storage path and waits for it.
            IAsyncResult result = StorageDevice.BeginShowSelector(PlayerIndex.One, null, null);
            StorageDevice device = StorageDevice.EndShowSelector(result);

            result = device.BeginOpenContainer(GartaTix.Main.storagePath, null, null);

            result.AsyncWaitHandle.WaitOne();

            container = device.EndOpenContainer(result);

            // Close the wait handle.

            result.AsyncWaitHandle.Close();
            // Create a new directory

            string folder = Path.Combine(container.DisplayName, "SavedGames/");


            container.CreateDirectory(folder);
            // The slot number forms the file name, so slot 2 becomes SavedGames/system_2.tea.
            Stream stream = container.OpenFile(folder + "system_" + pos+".tea", FileMode.OpenOrCreate);
            StreamWriter sw = new StreamWriter(stream);
            // The first ten lines are clock seconds, minutes and hours, then credits, the menu
            // color's R, G and B, the selected ship, the station menu path and the sector. Load
            // reads them back into clock, credits, menuColor, selectedShip, menuTex and sector.
            sw.WriteLine(clock.seconds);
            sw.WriteLine(clock.minutes);
            sw.WriteLine(clock.hours);
            sw.WriteLine(credits);
            sw.WriteLine(menu.menuColor.R);
            sw.WriteLine(menu.menuColor.G);
            sw.WriteLine(menu.menuColor.B);
            sw.WriteLine(selectedShip);
            sw.WriteLine(station.menuPath);
            sw.WriteLine(station.sector);

            sw.WriteLine(player.name);
            sw.WriteLine(player.xp);
            // Ranks are joined with '#', so {3,1,0} becomes "3#1#0" once the trailing '#' is
            // removed. Each list written this way must be non-empty, because Remove at index -1
            // throws.
            string line = "";
            foreach (int r in player.sectorRanks)
            {
                line += r + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);


            line = "";
            // Writes mission names. Load reads this line and discards it, then applies the flags
            // by index to the missions list it already holds.
            foreach (GartaTix.Mission m in missions)
            {
                line += m.name + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);
            line = "";
            // Booleans are written as "True" or "False", which bool.Parse reads back.
            foreach (GartaTix.Mission m in missions)
            {
                line += m.isVr + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);


            line = "";
            // Abilities are written as three parallel lines: names, then equipped flags, then
            // bought flags, all matched by index.
            foreach (GartaTix.SupportAbility m in abilities)
            {
                line += m.name + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);
            line = "";
            foreach (GartaTix.SupportAbility m in abilities)
            {
                line += m.isEquipped + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);
            line = "";
            foreach (GartaTix.SupportAbility m in abilities)
            {
                line += m.isBought + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);


            line = "";
            string level = "";
            // Ships are written as a line of names followed by a line of levels. Store ships come
            // first and owned ships second, the same order Load uses.
            foreach (GartaTix.Ship m in storeShips)
            {
                line += m.name + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);
            foreach (GartaTix.Ship m in storeShips)
            {
                level += m.level + "#";
            }
            level = level.Remove(level.Length - 1, 1);
            sw.WriteLine(level);

            line = "";
            level = "";
            foreach (GartaTix.Ship m in ships)
            {
                line += m.name + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);
            foreach (GartaTix.Ship m in ships)
            {
                level += m.level + "#";
            }
            level = level.Remove(level.Length - 1, 1);
            sw.WriteLine(level);

            line = "";
            foreach (Mail m in mails)
            {
                line += m.name + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);
            line = "";
            foreach (Mail m in mails)
            {
                line += m.isRead + "#";
            }
            line = line.Remove(line.Length - 1, 1);
            sw.WriteLine(line);

            // The difficulty enum is written by name. Load recognises "Rookie", "Pilot" and
            // "Lancer".
            sw.WriteLine(GartaTix.Main.currentDifficulty);
            sw.WriteLine(GartaTix.Main.difficulty);

            sw.WriteLine(GartaTix.Main.screenSize.X);
            sw.WriteLine(GartaTix.Main.screenSize.Y);
            sw.WriteLine(GartaTix.Main.screenSize.Width);
            sw.WriteLine(GartaTix.Main.screenSize.Height);


            sw.WriteLine(galaxy.warpDistance);

            sw.WriteLine(galaxy.pos.X);
            sw.WriteLine(galaxy.pos.Y);

            // Only X and Z are stored, and Load restores Y as 0.
            sw.WriteLine(player.pos.X);
            sw.WriteLine(player.pos.Z);

            // Stores the index of the last active mission, or -1 when none is active.
            int act = -1;
            for (int i = 0; i < missions.Count; i++)
            {
                if (missions[i].isActive)
                {
                    act = i;
                }
            }
            sw.WriteLine("" + act);

            // The explored grid is written x-major, one bool per line, galaxy.size squared lines
            // in all. Load uses the same loop, so galaxy.size must match when reading.
            for (int x = 0; x < galaxy.size; x++)
            {
                for (int y = 0; y < galaxy.size; y++)
                {
                        sw.WriteLine(galaxy.hasExplored[x, y]);
                }
            }
            sw.Close();
            container.Dispose();
            }
            catch
            {
                // Disposes the container and rethrows, so the caller still sees the failure.
                container.Dispose();
                throw;
            }
        }

        public void Load(int pos, ref StorageContainer container, StarCross.StorageDeviceManager deviceManager, ref List<GartaTix.Mission> missions,ref Menu menu,
            ref List<GartaTix.Ship> storeShips, ref List<Mail> mails, ref List<GartaTix.Ship> ships, ref List<GartaTix.SupportAbility> abilities, ref GartaTix.Player player,
            ref GartaTix.Galaxy galaxy, ref GartaTix.Ship playerShip, GartaTix.Clock clock
        )
        {
            try
            {

            IAsyncResult result = StorageDevice.BeginShowSelector(PlayerIndex.One, null, null);
            StorageDevice device = StorageDevice.EndShowSelector(result);

            result = device.BeginOpenContainer(GartaTix.Main.storagePath, null, null);


            result.AsyncWaitHandle.WaitOne();

            container = device.EndOpenContainer(result);

            // Close the wait handle.
            result.AsyncWaitHandle.Close();

            string folder = Path.Combine(container.DisplayName, "SavedGames/");

            container.CreateDirectory(folder);
            Stream stream = container.OpenFile(folder + "system_" + pos + ".tea", FileMode.OpenOrCreate);
            StreamReader sr = new StreamReader(stream);
            clock.seconds = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            clock.minutes = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            clock.hours = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            credits = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            // C# evaluates arguments left to right, so R, G and B are read in file order.
            menu.menuColor = new Color(byte.Parse(sr.ReadLine()), byte.Parse(sr.ReadLine()), byte.Parse(sr.ReadLine()));
            selectedShip = sr.ReadLine();
            menuTex = sr.ReadLine();
            sector = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            // Replaces the caller's player through ref. LevelUp is called only after xp is set.
            player = new GartaTix.Player();
            player.name = sr.ReadLine();
            player.xp = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            player.LevelUp();
            string[] fields = sr.ReadLine().Split('#');
            player.sectorRanks = new int[fields.Length];
            for (int i = 0; i < fields.Length; i++)
            {
                player.sectorRanks[i] = int.Parse(fields[i], CultureInfo.InvariantCulture);
            }

            // Discards the mission names line. The next line's flags go into the existing missions
            // by index, so that list needs at least as many entries.
            fields = sr.ReadLine().Split('#');

            fields = sr.ReadLine().Split('#');
            for (int i = 0; i < fields.Length; i++)
            {
                missions[i].isVr = bool.Parse(fields[i]);
            }
            // Rebuilds abilities from their names, then applies the equipped and bought flags by
            // index.
            abilities = new List<GartaTix.SupportAbility>();
            fields = sr.ReadLine().Split('#');
            foreach (string s in fields)
            {
                abilities.Add(new GartaTix.SupportAbility(s));
            }
            fields = sr.ReadLine().Split('#');
            for (int i = 0; i < fields.Length; i++)
            {
                abilities[i].isEquipped = bool.Parse(fields[i]);
            }
            fields = sr.ReadLine().Split('#');
            for (int i = 0; i < fields.Length; i++)
            {
                abilities[i].isBought = bool.Parse(fields[i]);
            }



            // Store ships and owned ships are rebuilt from their names, then given their levels by
            // index.
            storeShips = new List<GartaTix.Ship>();
            fields = sr.ReadLine().Split('#');
            foreach (string s in fields)
            {
                storeShips.Add(new GartaTix.Ship(s));
            }
            fields = sr.ReadLine().Split('#');
            for (int i = 0; i < fields.Length; i++)
            {
                storeShips[i].level = int.Parse(fields[i]);
            }
            ships = new List<GartaTix.Ship>();
            fields = sr.ReadLine().Split('#');
            foreach (string s in fields)
            {
                ships.Add(new GartaTix.Ship(s));
            }
            fields = sr.ReadLine().Split('#');
            for (int i = 0; i < fields.Length; i++)
            {
                ships[i].level = int.Parse(fields[i]);
            }
            // Each Mail is rebuilt from its name, which reads that mail's text file again.
            mails = new List<Mail>();
            fields = sr.ReadLine().Split('#');
            foreach (string s in fields)
            {
                mails.Add(new Mail(s));
            }
            fields = sr.ReadLine().Split('#');
            // Loops over mails.Count, so the flags line needs at least that many fields.
            for (int i = 0; i < mails.Count; i++)
            {
                mails[i].isRead = bool.Parse(fields[i]);
            }
            // A name that matches none of the three leaves the current difficulty unchanged.
            string difficulty = sr.ReadLine();
            if (difficulty == "Rookie")
            {
                GartaTix.Main.currentDifficulty = GartaTix.Main.CurrentDifficulty.Rookie;
            }
            if (difficulty == "Pilot")
            {
                GartaTix.Main.currentDifficulty = GartaTix.Main.CurrentDifficulty.Pilot;
            }
            if (difficulty == "Lancer")
            {
                GartaTix.Main.currentDifficulty = GartaTix.Main.CurrentDifficulty.Lancer;
            }
            GartaTix.Main.difficulty = float.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);

            GartaTix.Main.screenSize.X = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            GartaTix.Main.screenSize.Y = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            GartaTix.Main.screenSize.Width = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            GartaTix.Main.screenSize.Height = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);

            galaxy.warpDistance = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
            galaxy.pos = new Point(int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture), int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture));
            // The map view starts at the saved galaxy position.
            galaxy.mapPos = galaxy.pos;

            player.pos = new Vector3(float.Parse(sr.ReadLine(), CultureInfo.InvariantCulture), 0, float.Parse(sr.ReadLine(), CultureInfo.InvariantCulture));


            // Only the saved index is marked active. Other missions keep whatever isActive value
            // they already have.
            int act = int.Parse(sr.ReadLine());
            if (act >= 0)
            {
                missions[act].isActive = true;
            }

            for (int x = 0; x < galaxy.size; x++)
            {
                for (int y = 0; y < galaxy.size; y++)
                {
                        galaxy.hasExplored[x, y] = bool.Parse(sr.ReadLine());
                    
                }
            }
            sr.Close();
            container.Dispose();
            }
            catch
            {
                container.Dispose();
                throw;
            }
        }

        public void LoadSaveFiles(ref StorageContainer container, StarCross.StorageDeviceManager deviceManager)
        {
            int i = 0;
            saveFiles = new List<SaveFile>();

            // Builds summaries for 8 slots. A blank SaveFile is added first so the catch block can
            // always index saveFiles[i].
            for (i = 0; i < 8; i++)
            {
                try
                {
                    saveFiles.Add(new SaveFile());

                // The selector and container are opened again for every slot.
                IAsyncResult result = StorageDevice.BeginShowSelector(PlayerIndex.One, null, null);
                StorageDevice device = StorageDevice.EndShowSelector(result);

                result = device.BeginOpenContainer(GartaTix.Main.storagePath, null, null);


                result.AsyncWaitHandle.WaitOne();

                container = device.EndOpenContainer(result);

                // Close the wait handle.
                result.AsyncWaitHandle.Close();

                string folder = Path.Combine(container.DisplayName, "SavedGames/");

                container.CreateDirectory(folder);

                // OpenOrCreate creates an empty file for an unused slot. Its first ReadLine then
                // returns null, int.Parse throws, and the catch block records the slot as zeros.
                Stream stream = container.OpenFile(folder + "system_" + i + ".tea", FileMode.OpenOrCreate);
                StreamReader sr = new StreamReader(stream);
                    saveFiles[i].seconds_played = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
                    saveFiles[i].minutes_played = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
                    saveFiles[i].hours_played = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);
                    // gametime holds whole hours only.
                    saveFiles[i].gametime = saveFiles[i].hours_played;
                    saveFiles[i].credits = int.Parse(sr.ReadLine(), CultureInfo.InvariantCulture);


                    sr.Close();
                    container.Dispose();
                }
                catch
                {
                    // Any failure shows the slot with 0 time and 0 credits.
                    saveFiles[i].gametime = 0;
                    saveFiles[i].credits = 0;
                    container.Dispose();
                }
            }
        }

        public void DrawSky(Matrix view, Matrix proj)
        {
            // Each mesh effect is cast to BasicEffect and given the sky texture, view and
            // projection before the mesh is drawn.
            foreach (ModelMesh mesh in skyModel.Meshes)
            {
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    effect.View = view;
                    effect.Projection = proj;
                    effect.Texture = skyTex;
                }
                mesh.Draw();
            }
        }
    }
}
