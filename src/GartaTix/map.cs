/*
 * Holds one play area: asset paths, its size, and the lists of enemies, allies, debris, waypoints,
 * stars and floating counters. The string constructor reads a line-based map file, and the Ship
 * constructor builds a small field of four enemies around the player. Each frame, Update advances
 * every object and drops those that are finished, destroyed or reached, and UpdateCounters does
 * the same for counters. The Texture2D and Model fields are never assigned in this file, so they
 * must be filled from their path fields before any draw method runs.
 */
#region Using Statements
using System; 
using System.Collections.Generic; 
using System.Globalization;
using System.Linq; 
using Microsoft.Xna.Framework; 
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content; 
using Microsoft.Xna.Framework.GamerServices; 
using Microsoft.Xna.Framework.Graphics; 
using Microsoft.Xna.Framework.Input; 
using Microsoft.Xna.Framework.Storage; 
using System.IO; 
#endregion
 
namespace GartaTix
{
    /// <summary>
    /// a map that contains data for the map that the player is playing on.
    /// </summary>
	public class Map
	{ 
		#region Fields 
		public string name;
        public Boolean isLand;
        public TEA.Sky sky;
        public string skyPath;
		public Texture2D bkg; 
		public string bkgPath;
        public Texture2D bkgGlow;
		public Model land; 
		public string landPath; 
		public float aspectRatio;
        public float friction;
        public Vector3 startPos;
        /// <summary>
        /// Map extents; only X and Z are used for placement, the background and the borders.
        /// </summary>
        public Vector3 size;
        public String music;
        public Model particleModel;
        public string particleModelPath;
        public Texture2D particleTex;
        public string particleTexPath;
        public Model borderModel;
        public string borderModelPath;
        public Model blipModel;
        public string blipModelPath;
        public Texture2D blipFriendlyTex;
        public string blipFriendlyTexPath;
        public Texture2D blipProtectTex;
        public string blipProtectTexPath;
        public Texture2D blipEnemyTex;
        public string blipEnemyTexPath;
        public Texture2D blipBossTex;
        public string blipBossTexPath;
        public Texture2D blipTargetTex;
        public string blipTargetTexPath;
        public Texture2D eventTex;
        public string eventTexPath;
        public SpaceStation spaceStation;
        /// <summary>
        /// Pulsing brightness that falls to 0 and rises back to 255; glowDirection 1 means counting
        /// down.
        /// </summary>
        public byte glow = 255;
        public int glowDirection = 1;
        //the holding list of enemie ships
        public List<EnemyShip> holdingShips = new List<EnemyShip>();
        //list of all enemies currently present
        public List<EnemyShip> ships = new List<EnemyShip>();
        public List<Waypoint> wayPoints = new List<Waypoint>();
        public List<Particle> stars = new List<Particle>();
        public List<Debris> debris = new List<Debris>();
        public List<FriendlyShip> allyShips = new List<FriendlyShip>();
        /// <summary>
        /// A single generator shared by star, debris and ship placement and passed to ship updates.
        /// </summary>
        public Random rand = new Random();
        public List<AdventureRpg.Counter> counters = new List<AdventureRpg.Counter>();
        /// <summary>
        /// These three are counts taken when the file constructor finishes.
        /// </summary>
        public int maxAllies;
        public int maxEnemies;
        public int maxWayPoints;
		#endregion 
		 
		#region Constructors 
        /// <summary>
        /// default constructor for Map class.
        /// </summary>
        /// <param name="player">the player.</param>
        public Map(Ship player)
        { 
            aspectRatio = Main.aspectRatio;
            skyPath = "Space"; 
            particleModelPath = "Square";
            particleTexPath = "Pixel";
            blipModelPath = "Blip";
            blipFriendlyTexPath = "GreenBlip";
            blipEnemyTexPath = "RedBlip";
            blipBossTexPath = "YellowBlip";
            blipProtectTexPath = "WhiteBlip";
            friction = 0.001f;
            // Four enemies of one fixed type; no map file is read on this path.
            ships.Add(new EnemyShip("Beam S-1000"));
            ships.Add(new EnemyShip("Beam S-1000"));
            ships.Add(new EnemyShip("Beam S-1000"));
            ships.Add(new EnemyShip("Beam S-1000"));
            foreach (EnemyShip ship in ships)
            {
                // Each axis offset is rand.Next(500) - 250, so from -250 to 249 around the player.
                ship.pos = new Vector3(rand.Next(500) - 250, rand.Next(500) - 250, rand.Next(500) - 250) + player.pos;
            }
		}

        /// <summary>
        /// overload constructor for Map class.
        /// </summary>
        /// <param name="filename">the filename for the map.</param>
		public Map(string filename)
        { 
            aspectRatio = Main.aspectRatio;
            name = filename;
            // File layout: music name, size X, Y and Z on three lines, background path, particle
            // model path and particle texture path, then tagged sections to the end of the file.
            StreamReader reader = new StreamReader("Data/Maps/"+filename+".txt");
            music = reader.ReadLine();
            // float.Parse here uses the current culture, while the tagged sections below parse
            // with the invariant culture.
            size = new Vector3(float.Parse(reader.ReadLine()), float.Parse(reader.ReadLine()), float.Parse(reader.ReadLine()));
            // Draws and discards one value, which advances rand before debris placement uses it.
            rand.Next(9);
            // Starts at the centre of the floor; a 2000 by 1000 map gives (1000, 0, 500).
            startPos = new Vector3(size.X/2, 0, size.Z/2);
            bkgPath = reader.ReadLine();
            particleModelPath = reader.ReadLine();
            particleTexPath = reader.ReadLine();

			//holds the remaining data from the file
            while (!reader.EndOfStream)
            {
                string line = reader.ReadLine();
                // A line matching no tag is skipped, so text between sections is ignored.
                if (line == "#Enemy")
                {
					//Adds Enemy ships to the holding list.
                    holdingShips.Add(new EnemyShip(reader.ReadLine()));
                }
                if (line == "#Debris")
                {
                    // Each #Debris block is a type line followed by a count line.
                    string type = reader.ReadLine();
                    int count = int.Parse(reader.ReadLine());
                    // Each of the count pieces is scattered at random on the floor plane.
                    for (int i = 0; i < count; i++)
                    {
                        // rand.Next((int)size.X) gives 0 to X-1, so the debris lies inside the map
                        // on the Y = 0 plane.
                        debris.Add(new Debris(type, rand, new Vector3(rand.Next((int)size.X), 0, rand.Next((int)size.Z))));
                    }
                }
                if (line == "#SpaceStation")
                {
                    spaceStation = new SpaceStation(reader.ReadLine());
                    // The station is placed from the next two lines, read as X and then Z.
                    spaceStation.pos = new Vector3(int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture), 0, int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture));
                }
                // A point to reach (X, Z) or an enemy ship to destroy (name, X, Z), both mission goals.
                if (line == "#Waypoint")
                {
                    // A waypoint takes two lines, X then Z, and Y is always 0.
                    wayPoints.Add(new Waypoint(new Vector3(int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture), 0, int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture))));
                }
                if (line == "#Target")
                {
                    ships.Add(new EnemyShip(reader.ReadLine()));
                    ships[ships.Count - 1].pos = new Vector3(int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture), 0, int.Parse(reader.ReadLine(), CultureInfo.InvariantCulture));
                    // A target enters the active enemy list and also gets a waypoint built from
                    // that ship.
                    wayPoints.Add(new Waypoint(ships[ships.Count - 1]));
                }
            }
            reader.Close();
            // Mission ships are added by Main.Launch, which counts the ship lists again.
            maxAllies = allyShips.Count;
            // Counts only #Target ships; #Enemy entries go to holdingShips and are not included.
            maxEnemies = ships.Count;
            maxWayPoints = wayPoints.Count;
            blipModelPath = "Blip";
            blipFriendlyTexPath = "GreenBlip";
            blipEnemyTexPath = "RedBlip";
            // Only the file constructor sets the target-blip and event texture paths.
            blipTargetTexPath = "BlueBlip";
            blipBossTexPath = "YellowBlip";
            blipProtectTexPath = "WhiteBlip";
            eventTexPath = "Event";
		} 
		#endregion 
	
		#region Methods
        /// <summary>
        /// Updates the map.
        /// </summary>
        /// <param name="gametime"></param>
        /// <param name="camera"></param>
        /// <param name="player"></param>
        /// <param name="device"></param>
        /// <param name="sound"></param>
		public void Update(GameTime gametime, Camera camera, Ship player, GraphicsDevice device, TEA.Sound sound)
        {
            // Adds five stars whenever 150 or fewer remain, so the list never goes above 155.
            if (stars.Count <= 150)
            {
                for (int i = 0; i < 5; i++)
                {
                    stars.Add(new Particle());
                    // Spawns inside a 500-unit cube centred on the player.
                    stars[stars.Count - 1].pos = new Vector3(rand.Next(500) - 250, rand.Next(500) - 250, rand.Next(500) - 250) + player.pos;
                    // The negated player speed makes the stars stream past opposite to the
                    // player's motion.
                    stars[stars.Count - 1].speed = player.speed * new Vector3(-1, -1, -1);
                }
            }
            foreach (Particle star in stars)
            {
                star.Update(gametime);
            }
            // Finished stars are filtered out after the loop, because removing items inside the
            // foreach would throw.
            stars = stars.FindAll((Particle p1) => !p1.isDone);

            foreach (EnemyShip ship in ships)
            {
                // Enemies are given the ally list to act against, and allies below are given the
                // enemy list.
                ship.Update(gametime, camera, player, allyShips, rand, size, device, sound);
            }
            // Enemies are pruned before the allies update, so allies never see a destroyed enemy
            // from this frame.
            ships = ships.FindAll(e1 => e1.armor > 0);
            foreach (FriendlyShip ship in allyShips)
            {
                ship.Update(gametime, camera, player, ships, rand, size, device, sound);
            }
            allyShips = allyShips.FindAll(e1 => e1.armor > 0);
            foreach (Debris deb in debris)
            {
                deb.Update();
            }
            debris = debris.FindAll(e1 => e1.armor > 0);
            foreach (Waypoint point in wayPoints)
            {
                point.Update(player);
            }
            // Reached waypoints are removed, so the count remaining can be compared with
            // maxWayPoints.
            wayPoints = wayPoints.FindAll(e1 => !e1.isReached);
            if (spaceStation != null)
            {
                spaceStation.Update(gametime);
            }
            if (glowDirection == 1)
            {
                glow--;
            }
            if (glowDirection == -1)
            {
                glow++;
            }
            // Starting at 255 going down, glow reaches 0 after 255 calls and flips, then climbs
            // back; a full cycle is 510 calls, and the flip happens before the byte could wrap.
            if (glow >= 255 || glow <= 0)
            {
                glowDirection *= -1;
            }
        }

        /// <summary>
        /// Updates the counter objects in the map.
        /// </summary>
        /// <param name="gametime"></param>
        public void UpdateCounters(GameTime gametime)
        {
            foreach (AdventureRpg.Counter counter in counters)
            {
                counter.Update(gametime);
            }
            // A counter is kept until its lifetime passes maxLifeTime.
            counters = counters.FindAll((AdventureRpg.Counter e1) => e1.lifetime <= e1.maxLifeTime);
        }

        /// <summary>
        /// Draws the background of the game.
        /// </summary>
        /// <param name="batch">the SpriteBatch in which to draw.</param>
        /// <param name="player"></param>
        public void DrawBkg(SpriteBatch batch, Ship player)
        {
            // Scales the map's X and Z onto 480 by 360 pixels; with size.X 2000 and player X 1000,
            // the background shifts 240 pixels left.
            Vector2 factor = new Vector2(480 / size.X, 360 / size.Z);
            Vector2 temp = new Vector2(factor.X * player.pos.X, factor.Y * player.pos.Z);
            // Draws a 1280 by 960 region from the top-left of the background texture.
            batch.Draw(bkg, -temp, new Rectangle(0, 0, 1280, 960), Color.White); 
        }
        
        /// <summary>
        /// Draws the rest of the map.
        /// </summary>
        /// <param name="camera"></param>
        /// <param name="device"></param>
        /// <param name="player"></param>
        public void Draw(Camera camera, GraphicsDevice device, Ship player)
        {
            // Draw order is debris, station, enemies, allies, player weapons, waypoints, then
            // stars.
            foreach (Debris deb in debris)
            {
                //If the debris is near the player, draws the debris.
                if (IsOnScreen(player.pos, deb.pos))
                {
                    deb.Draw(camera, player);
                }
            }
            if (spaceStation != null)
            {
                // The station is drawn at any distance, unlike debris and ships.
                spaceStation.Draw(camera); 
            }
            foreach (EnemyShip ship in ships)
            {
                //draws an enemy ship if it's within range of the player
                if (IsOnScreen(player.pos, ship.pos))
                {
                    ship.Draw(camera, player);
                }
            }
            foreach (FriendlyShip ship in allyShips)
            {
                //draws a friendly ship if it's withing range of the player.
                if (IsOnScreen(player.pos, ship.pos))
                {
                    ship.Draw(camera, player);
                }
            }
            //draws the player's weapons
            player.DrawWeapons(camera);
            //draws any waypoints to the canvas
            foreach (Waypoint waypoint in wayPoints)
            {
                // Waypoints and stars are not range-checked.
                waypoint.Draw(camera, player);
            }
            //draws stars to the canvas
            foreach (Particle star in stars)
            {
                star.Draw(camera, particleModel, particleTex);
            }
        }

        /// <summary>
        /// Draws the overlay based on the counters.
        /// </summary>
        /// <param name="batch"></param>
        /// <param name="font"></param>
        /// <param name="camera"></param>
        /// <param name="device"></param>
        public void DrawOverlay(SpriteBatch batch, SpaceAdventure.Font font, Camera camera, GraphicsDevice device)
        {
            foreach (AdventureRpg.Counter counter in counters)
            {
                counter.DrawIn3D(batch, font, camera, device);
            }
        }
        /// <summary>
        /// Draws the borders for the map.
        /// </summary>
        /// <param name="batch"></param>
        /// <param name="camera"></param>
        /// <param name="device"></param>
        /// <param name="player"></param>
        public void DrawBorders(SpriteBatch batch, Camera camera, GraphicsDevice device, Ship player)
        {
            // One border mesh is drawn four times with different world matrices: strips 4 units
            // thick along the near X, near Z, far X (at size.X - 4) and far Z (at size.Z - 4)
            // edges.
            Matrix[] transforms = new Matrix[borderModel.Bones.Count];
            //gets the Absolute ModelBone transforms
            borderModel.CopyAbsoluteBoneTransformsTo(transforms);
            foreach (ModelMesh mesh in borderModel.Meshes)
            {
                // The effects are set again before each Draw, because the four passes share the
                // mesh's effects.
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateScale(new Vector3(4, 1, size.Z))
                                * Matrix.CreateTranslation(new Vector3(0, 0, 0));
                    effect.View = camera.viewMatrix;
                    // 45-degree field of view, with clipping from 1 to 2000 units.
                    effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = particleTex;
                }
                mesh.Draw();
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateScale(new Vector3(size.X, 1, 4))
                                * Matrix.CreateTranslation(new Vector3(0, 0, 0));
                    effect.View = camera.viewMatrix;
                    effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = particleTex;
                }
                mesh.Draw();
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateScale(new Vector3(4, 1, size.Z))
                                * Matrix.CreateTranslation(new Vector3(size.X - 4, 0, 0));
                    effect.View = camera.viewMatrix;
                    effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = particleTex;
                }
                mesh.Draw();
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateScale(new Vector3(size.X, 1, 4))
                                * Matrix.CreateTranslation(new Vector3(0, 0, (int)size.Z - 4));
                    effect.View = camera.viewMatrix;
                    effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = particleTex;
                }
                mesh.Draw();
            }
        }

        /// <summary>
        /// Checks to see if the given position is within range of the source.
        /// </summary>
        /// <param name="source">the source position.</param>
        /// <param name="position">a given position.</param>
        /// <returns>true if the position is within range.  False otherwise.</returns>
		public bool IsOnScreen(Vector3 source, Vector3 position)
		{
            bool isInRange = false;
            // Tests straight-line distance only, strictly under 700 units, with no check against
            // the camera view.
            if (Vector3.Distance(source, position) < 700)
			{
                isInRange = true;
			}
			return isInRange;
		}
		#endregion
    }
}
