#region Using
using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Storage;
using SpaceAdventure;
using TEA;
using System.IO;
using AdventureRpg;
using GartaTix;
using StarCross;
#endregion

namespace StarCrossII
{
    /// <summary>
    /// Saves, loads and unlocks achievements and shows one popup at a time for the most recent
    /// unlock.
    /// </summary>
    public class AchievementHandler
    {
        private AdventureRpg.Counter counter;

        /// <summary>
        /// The default constructor for the AchievementHandler class.
        /// </summary>
        public AchievementHandler()
        { 

        }
        /// <summary>
        /// Saves the achievements for the user
        /// </summary>
        /// <param name="deviceManager"></param>
        /// <param name="container"></param>
        public void Save(StorageDeviceManager deviceManager, ref StorageContainer container, List<Achievement> achievements)
        {
            try
            {
                // The device selector is awaited on the calling thread, so this blocks until the
                // player picks a device.
                IAsyncResult result = StorageDevice.BeginShowSelector(PlayerIndex.One, null, null);
                StorageDevice storage = StorageDevice.EndShowSelector(result);

                //Opens a storage container
                IAsyncResult strResult = storage.BeginOpenContainer(GartaTix.Main.storagePath, null, null);

                //Wait for the WaitHandle to become signaled.
                strResult.AsyncWaitHandle.WaitOne();

                container = storage.EndOpenContainer(strResult);

                //Close the wait handle.
                strResult.AsyncWaitHandle.Close();

                //Create the directory
                string Dirname = Path.Combine(container.DisplayName, "Data/SavedGames/Achievements/");
                // All achievements share one folder, one file per handle.
                container.CreateDirectory(Dirname);

                Stream file;
                StreamWriter writer;
                foreach (Achievement achieve in achievements)
                {
                    // OpenOrCreate doesn't truncate, so a shorter new value can leave old
                    // characters at the end of the file.
                    file = container.OpenFile(Dirname + achieve.handle + ".tea", FileMode.OpenOrCreate);
                    writer = new StreamWriter(file);
                    // Two lines per achievement: the unlocked flag, then the progress count; Load
                    // reads them in this order.
                    writer.WriteLine(achieve.isUnlocked);
                    writer.WriteLine(achieve.variable);
                    writer.Close();
                }
                container.Dispose();
            }
            catch
            {
                if (container != null)
                {
                    container.Dispose();
                }
                throw;
            }
        }
        /// <summary>
        /// Loads the achievements for the user.
        /// </summary>
        /// <param name="deviceManager"></param>
        /// <param name="container"></param>
        /// <param name="achievements"></param>
        /// <returns></returns>
        public List<Achievement> Load(StorageDeviceManager deviceManager, ref StorageContainer container, List<Achievement> achievements)
        {
            try
            {
                IAsyncResult result = StorageDevice.BeginShowSelector(PlayerIndex.One, null, null);
                StorageDevice storage = StorageDevice.EndShowSelector(result);

                //Opens a storage container
                IAsyncResult strResult = storage.BeginOpenContainer(GartaTix.Main.storagePath, null, null);

                //Wait for the WaitHandle to become signaled.
                strResult.AsyncWaitHandle.WaitOne();

                container = storage.EndOpenContainer(strResult);

                //Close the wait handle.
                strResult.AsyncWaitHandle.Close();

                //Create the directory
                string Dirname = Path.Combine(container.DisplayName, "Data/SavedGames/Achievements/");
                container.CreateDirectory(Dirname);

                Stream file;
                StreamReader reader;
                foreach (Achievement achieve in achievements)
                {
                    // A file that doesn't exist yet is created empty; its achievement keeps its
                    // starting values and the rest still load.
                    file = container.OpenFile(Dirname + achieve.handle + ".tea", FileMode.OpenOrCreate);
                    reader = new StreamReader(file);
                    if (file.Length > 0)
                    {
                        achieve.isUnlocked = bool.Parse(reader.ReadLine());
                        achieve.variable = int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture);
                    }
                    reader.Close();
                }
                container.Dispose();
            }
            catch
            {
                if (container != null)
                {
                    container.Dispose();
                }
            }
            // The same list is returned, updated in place up to the first failure.
            return achievements;
        }

        /// <summary>
        /// Unlocks the given achievement.
        /// </summary>
        /// <param name="achievement"></param>
        public void Unlock(Achievement achievement)
        {
            achievement.isUnlocked = true;
        }

        /// <summary>
        /// Attempts to find the Achievement with the given name.
        /// </summary>
        /// <param name="name">the name to search for.</param>
        /// <returns>the desired achievement if it exists.  Null otherwise.</returns>
        public Achievement GetAchievement(string name, List<Achievement> achievements)
        {
            Achievement ach = null;
            // No early exit, so with duplicate handles the last match wins.
            foreach (Achievement achieve in achievements)
            {
                if (achieve.handle == name)
                {
                    ach = achieve;
                }
            }
            return ach;
        }
        /// <summary>
        /// Updates the Achievement Counter (if it exists.
        /// </summary>
        /// <param name="gametime"></param>
        public void Update(GameTime gametime, List<Achievement> achievements, TEA.Sound sound)
        {
            foreach (Achievement achieve in achievements)
            {
                // Unlocking happens once, when progress reaches its goal; a sound plays and a
                // popup is made.
                if (achieve.variable >= achieve.variableGoal && !achieve.isUnlocked)
                {
                    sound.PlaySfx("powerup");
                    achieve.isUnlocked = true;
                    // Several unlocks in one frame replace each other, so only the last one's
                    // popup shows.
                    counter = new AdventureRpg.Counter(achieve.handle + " Unlocked!", new Vector2(320, 416), Color.White);
                    counter.tex = achieve.tex;
                }
            }
            if (counter != null)
            {
                counter.Update(gametime);
                if (counter.lifetime > counter.maxLifeTime)
                {
                    counter = null;
                }
            }
        }

        /// <summary>
        /// Draws the achievements counter
        /// </summary>
        /// <param name="batch"></param>
        /// <param name="font"></param>
        public void Draw(SpriteBatch batch, SpaceAdventure.Font font)
        {
            if (counter != null)
            {
                counter.DrawLarge(batch, font);
            }
        }
    }
}
