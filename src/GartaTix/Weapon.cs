/*
 * Reads one weapon's stats from a tab-separated database row, spawns bullet particles when fired,
 * and moves, prunes and draws those bullets and any explosion particles. The constructor only
 * fills stats and asset paths; it loads no models or textures, so those fields must be set before
 * Draw or DrawTarget run. Each Fire overload adds bullets to the shared bullets list and resets
 * reloadTimer. Update then moves bullets each frame, homing on target while its armor is above
 * zero, and drops finished particles. Explode and FinalExplode add explosion particles at a
 * bullet's position, which Update and Draw then handle like the bullets.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using System.IO;

namespace GartaTix
{
    public class Weapon
    {
        /// <summary>
        /// Live projectiles from every Fire call; Update replaces this list with a filtered copy
        /// each frame, so don't hold a reference to it across frames.
        /// </summary>
        public List<Particle> bullets = new List<Particle>();
        /// <summary>
        /// Explosion particles added by Explode and FinalExplode, pruned by Update the same way as
        /// bullets.
        /// </summary>
        public List<Particle> explosions = new List<Particle>();

        public string name;

        public Model bulletModel;
        public string bulletModelPath;
        public Texture2D bulletTex;
        public string bulletTexPath;

        public Model explosionModel;
        public string explosionModelPath;
        public Texture2D explosionTex;
        public string explosionTexPath;
        
        public Texture2D targetTex;
        public string targetTexPath;

        /// <summary>
        /// Milliseconds that Fire copies into reloadTimer; Update counts reloadTimer down toward 0
        /// and clamps it there.
        /// </summary>
        public int reloadRate;
        public int reloadTimer;
        public int range;
        public int speed;
        public int armorAttack;
        public int shieldAttack;
        public float aspectRatio;
        /// <summary>
        /// Selects the Explode pattern: 0 spawns one particle, 1 spawns four, and any other value
        /// spawns none.
        /// </summary>
        public int explosionType;
        /// <summary>
        /// Fire handles only 1, 2 or 3; any other count adds no bullets but still resets
        /// reloadTimer.
        /// </summary>
        public int numShots;

        public int ammo;
        public int maxAmmo;

        /// <summary>
        /// tracking is passed to every new Particle, and Update steers a bullet toward target only
        /// when its tracking is positive; accuracy is the maximum sideways velocity added to each
        /// shot.
        /// </summary>
        public float tracking;
        public float accuracy;

        public string fireSound;

        /// <summary>
        /// Homing destination for tracking bullets; when null, or when its armor is zero or less,
        /// bullets fly straight.
        /// </summary>
        public Ship target;

        /// <summary>
        /// Rotation of the last shooter, copied at the end of every Fire call.
        /// </summary>
        public Quaternion rotation;

        /// <summary>
        /// Random source for spread and Explode jitter; FinalExplode uses the Random passed to it
        /// instead.
        /// </summary>
        public Random rand = new Random();

        public Weapon(string filename)
        {

            // Aspect ratio is copied once at construction, so later changes to Main.aspectRatio
            // are not seen here.
            aspectRatio = Main.aspectRatio;
            StreamReader sr = new StreamReader("Data/Database/Weapons.txt");
            // Skips the header row; the table must have one header line before the data.
            sr.ReadLine();
            string[] columns = sr.ReadLine().Split('\t');

            // Linear scan for the first row whose first column equals filename. If no row matches,
            // ReadLine returns null at end of file and the Split call throws, so the name must be
            // present.
            while (columns[0] != filename)
            {
                columns = sr.ReadLine().Split('\t');
            }

            name = columns[0];
            bulletModelPath = columns[1];
            bulletTexPath = columns[2];
            explosionModelPath = columns[3];
            explosionTexPath = columns[4];
            // Column order is fixed: paths in 1–4, then integer stats in 5–12, floats in 13–14,
            // target texture and sound in 15–16; each row needs at least 17 tab-separated fields.
            explosionType = int.Parse(columns[5]);
            reloadRate = int.Parse(columns[6]);
            range = int.Parse(columns[7]);
            speed = int.Parse(columns[8]);
            armorAttack = int.Parse(columns[9]);
            shieldAttack = int.Parse(columns[10]);
            numShots = int.Parse(columns[11]);
            maxAmmo = int.Parse(columns[12]);
            // A new weapon starts fully loaded.
            ammo = maxAmmo;
            // Floats use the invariant culture so "0.5" parses the same on any locale; the
            // int.Parse calls use the current culture.
            tracking = float.Parse(columns[13], System.Globalization.CultureInfo.InvariantCulture);
            accuracy = float.Parse(columns[14], System.Globalization.CultureInfo.InvariantCulture);
            targetTexPath = columns[15];
            fireSound = columns[16];
            sr.Close();
            target = null;

        }

        public void Update(GameTime gametime)
        {
            // Counts reload time down by the frame's elapsed milliseconds, stopping at 0. With
            // reloadRate 500 and 16 ms frames, the timer reaches 0 after 32 updates.
            reloadTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (reloadTimer <= 0)
                reloadTimer = 0;

            foreach (Particle bullet in this.bullets)
            {
                // Homing needs three things: a positive tracking value on the bullet, a target,
                // and target armor above 0. Without all three, the bullet takes the plain update.
                if (bullet.tracking > 0 && target != null)
                    if (target.armor > 0)
                        bullet.Update(gametime, target.pos);
                    else
                        bullet.Update(gametime);
                else
                    bullet.Update(gametime);
                // The 6-unit collision sphere is rebuilt after the move so hit tests use this
                // frame's position.
                bullet.collision = new BoundingSphere(bullet.pos, 6);
            }
            // Pruning happens after the loop because changing a List while foreach enumerates it
            // throws; FindAll returns a new list without finished particles.
            this.bullets = this.bullets.FindAll(delegate(Particle p1) { return !p1.isDone; });

            foreach (Particle explosion in this.explosions)
            {
                explosion.Update(gametime);
            }
            this.explosions = this.explosions.FindAll(delegate(Particle p1) { return !p1.isDone; });
        }

        /// <summary>
        /// Bullets are drawn before explosions, each group with its own model and texture.
        /// </summary>
        public void Draw(Camera camera, Ship player)
        {
            foreach (Particle bullet in this.bullets)
                bullet.Draw(camera, this.bulletModel, bulletTex);
            foreach (Particle explosion in this.explosions)
                explosion.Draw(camera, this.explosionModel, this.explosionTex);
        }

        public void DrawTarget(SpriteBatch batch)
        {
            // Centres the target texture on the point (400, 300). A 64×64 texture gets the
            // rectangle (368, 268, 64, 64).
            batch.Draw(this.targetTex, new Rectangle(400 - this.targetTex.Width / 2, 300 - this.targetTex.Height / 2, this.targetTex.Width, this.targetTex.Height), Color.White);
        }

        public void Fire(Camera camera, GraphicsDevice device, Ship player)
        {
            // Single shot from the shooter's own position.
            if (this.numShots == 1)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, player.rotation));
                this.bullets[this.bullets.Count - 1].pos = player.pos;

                // The local velocity has a random sideways x in [-accuracy, accuracy) and forward
                // z equal to speed. It is rotated by the shooter's rotation and then added to the
                // shooter's velocity. With accuracy 0.5 and NextDouble 0.75, x = (1.5 − 1) × 0.5 =
                // 0.25.
                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(player.rotation)) + player.speed;
            }
            else if (this.numShots == 2)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, player.rotation));
                // Twin shots start 16 units to either side along the shooter's rotated x axis, and
                // each gets its own random spread.
                this.bullets[this.bullets.Count - 1].pos = player.pos + Vector3.Transform(new Vector3(16, 0, 0), Matrix.CreateFromQuaternion(player.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(player.rotation)) + player.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, player.rotation));
                this.bullets[this.bullets.Count - 1].pos = player.pos + Vector3.Transform(new Vector3(-16, 0, 0), Matrix.CreateFromQuaternion(player.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(player.rotation)) + player.speed;
            }
            else if (this.numShots == 3)
            {
                // Triple shot combines the centre bullet with the two side bullets at ±16.
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, player.rotation));
                this.bullets[this.bullets.Count - 1].pos = player.pos;

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(player.rotation)) + player.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, player.rotation));
                this.bullets[this.bullets.Count - 1].pos = player.pos + Vector3.Transform(new Vector3(16, 0, 0), Matrix.CreateFromQuaternion(player.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(player.rotation)) + player.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, player.rotation));
                this.bullets[this.bullets.Count - 1].pos = player.pos + Vector3.Transform(new Vector3(-16, 0, 0), Matrix.CreateFromQuaternion(player.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(player.rotation)) + player.speed;
            }
            // Reload restarts after the switch, whichever branch ran.
            this.reloadTimer = this.reloadRate;
            this.rotation = player.rotation;
        }

        /// <summary>
        /// Same spawn pattern as the Ship overload, using the enemy's position, rotation and
        /// velocity.
        /// </summary>
        public void Fire(Camera camera, GraphicsDevice device, EnemyShip shooter)
        {
            if (this.numShots == 1)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos;

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;
            }
            else if (this.numShots == 2)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(-16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;
            }
            else if (this.numShots == 3)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos;

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(-16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;
            }
            this.reloadTimer = this.reloadRate;
            this.rotation = shooter.rotation;
        }

        /// <summary>
        /// Same spawn pattern again, for a FriendlyShip shooter.
        /// </summary>
        public void Fire(Camera camera, GraphicsDevice device, FriendlyShip shooter)
        {
            if (this.numShots == 1)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos;

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;
            }
            else if (this.numShots == 2)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(-16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;
            }
            else if (this.numShots == 3)
            {
                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos;

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;

                this.bullets.Add(new Particle(this.range, this.speed, this.tracking, shooter.rotation));
                this.bullets[this.bullets.Count - 1].pos = shooter.pos + Vector3.Transform(new Vector3(-16, 0, 0), Matrix.CreateFromQuaternion(shooter.rotation));

                this.bullets[this.bullets.Count - 1].speed = Vector3.Transform(new Vector3((float)(((rand.NextDouble() * 2) - 1) * this.accuracy), 0, speed), Matrix.CreateFromQuaternion(shooter.rotation)) + shooter.speed;
            }

            this.reloadTimer = this.reloadRate;
            this.rotation = shooter.rotation;
        }
        /// <summary>
        /// Explosion velocities are rotated by the player's rotation, not the bullet's, so the
        /// debris is oriented relative to the player.
        /// </summary>
        public void Explode(Camera camera, GraphicsDevice device, Ship player, Particle bullet)
        {
            // The cap is checked before adding. With 10 particles already present, a type-1 burst
            // still adds four, reaching 14; at 11 or more, nothing is added.
            if (this.explosions.Count <= 10)
            {
                if (this.explosionType == 0)
                {
                    // Jitter in x and y lies in [-1, 1) and is added to a base velocity of (0, 0,
                    // -2) before rotation. Each particle lives 500 ms.
                    Vector3 tempVec = new Vector3(((float)(this.rand.NextDouble() * 2) - 1f), ((float)(this.rand.NextDouble() * 2) - 1f), 0);
                    this.explosions.Add(new Particle());
                    this.explosions[this.explosions.Count - 1].pos = bullet.pos;
                    this.explosions[this.explosions.Count - 1].speed = Vector3.Transform(new Vector3(0, 0, -2) + tempVec, Matrix.CreateFromQuaternion(player.rotation));
                    this.explosions[this.explosions.Count - 1].maxLife = 500;
                }
                else if (this.explosionType == 1)
                {
                    // All four particles share one jitter in [-0.5, 0.5). Each adds ±1 in x or y
                    // to the base (0, 0, -2), forming a cross that drifts as a whole.
                    Vector3 tempVec = new Vector3(((float)this.rand.NextDouble() - 0.5f), ((float)this.rand.NextDouble() - 0.5f), 0);
                    this.explosions.Add(new Particle());
                    this.explosions[this.explosions.Count - 1].pos = bullet.pos;
                    this.explosions[this.explosions.Count - 1].speed = Vector3.Transform(new Vector3(0, 1, -2) + tempVec, Matrix.CreateFromQuaternion(player.rotation));
                    this.explosions[this.explosions.Count - 1].maxLife = 500;

                    this.explosions.Add(new Particle());
                    this.explosions[this.explosions.Count - 1].pos = bullet.pos;
                    this.explosions[this.explosions.Count - 1].speed = Vector3.Transform(new Vector3(0, -1, -2) + tempVec, Matrix.CreateFromQuaternion(player.rotation));
                    this.explosions[this.explosions.Count - 1].maxLife = 500;

                    this.explosions.Add(new Particle());
                    this.explosions[this.explosions.Count - 1].pos = bullet.pos;
                    this.explosions[this.explosions.Count - 1].speed = Vector3.Transform(new Vector3(1, 0, -2) + tempVec, Matrix.CreateFromQuaternion(player.rotation));
                    this.explosions[this.explosions.Count - 1].maxLife = 500;

                    this.explosions.Add(new Particle());
                    this.explosions[this.explosions.Count - 1].pos = bullet.pos;
                    this.explosions[this.explosions.Count - 1].speed = Vector3.Transform(new Vector3(-1, 0, -2) + tempVec, Matrix.CreateFromQuaternion(player.rotation));
                    this.explosions[this.explosions.Count - 1].maxLife = 500;
                }
            }
        }
        /// <summary>
        /// This burst has no count cap and ignores explosionType, so it always adds particles
        /// however many explosions already exist.
        /// </summary>
        public void FinalExplode(Camera camera, GraphicsDevice device, Ship player, Particle bullet, Random rand)
        {
            // Fifteen particles per call, all starting at the bullet's position.
            for (int i = 0; i < 15; i++)
            {
                this.explosions.Add(new Particle());
                this.explosions[this.explosions.Count - 1].pos = bullet.pos;
                // Velocities are in world space, not rotated: x and z lie in [-2, 2) and y in [0,
                // 1), so the debris spreads outward and never falls below its start height.
                this.explosions[this.explosions.Count - 1].speed = new Vector3((float)(rand.NextDouble() * 4) - 2, (float)(rand.NextDouble()), (float)(rand.NextDouble() * 4) - 2);
                // Next(500) returns 0–499, so each lifetime falls between 500 and 999.
                this.explosions[this.explosions.Count - 1].maxLife = 500 + rand.Next(500);
            }
        }
    }
}
