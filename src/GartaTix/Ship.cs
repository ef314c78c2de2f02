/*
 * Defines a ship whose stats come from one tab-separated row of Data/Database/Ships.txt, and runs
 * that ship as the player's craft each frame. The constructor builds fresh weapons from the row.
 * RestoreStats and RestoreStatsToFull re-read the row onto the existing weapons, and
 * UpdateSupports then layers equipped ability bonuses on top. Update reads keyboard and gamepad
 * input to turn, thrust, fire and switch weapons, then moves the ship. It also settles bullet hits
 * and bumps between the player, the map's enemies, allies, debris and space station, and pays
 * credits, xp, points and achievement progress for the player's kills. Draw, DrawGrid and DrawHud
 * render the hull, exhaust, shield flash, radar and status bars from the state Update leaves.
 * Update changes the shared Map lists (it adds debris), the Player and the System credits in
 * place.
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
using System.IO;

namespace GartaTix
{
    public class Ship
    {
        /// <summary>
        /// Key of the database row; the loaders compare it, case-sensitively, with the first
        /// column.
        /// </summary>
        public string name;
        /// <summary>
        /// Filled in column order from the row's '#'-separated weapon list. RestoreStats and
        /// UpdateSupports address weapons by position, so that order must stay stable.
        /// </summary>
        public List<Weapon> weapons = new List<Weapon>();
        /// <summary>
        /// May be null. Update checks other ships' pilots for null before having them talk.
        /// </summary>
        public Pilot pilot;
        /// <summary>
        /// World position. CapPos keeps X and Z inside the map size and sets Y to 0.
        /// </summary>
        public Vector3 pos;
        /// <summary>
        /// Position before the latest move. AdjustSpeed compares the two positions to measure the
        /// last frame's travel.
        /// </summary>
        public Vector3 oldPos;
        /// <summary>
        /// Distance covered in the last Update, which equals the length of speed. The bounce code
        /// starts from it.
        /// </summary>
        public float currentSpeed;
        /// <summary>
        /// GetRadarX and GetRadarY use only its Y component, as an angle about the Y axis.
        /// </summary>
        public Vector3 rot;
        /// <summary>
        /// Accumulated heading. Each frame's yaw is multiplied in, and it orients the hull, the
        /// shield and the thrust direction.
        /// </summary>
        public Quaternion rotation;
        public float pitch;
        public float roll;
        /// <summary>
        /// Per-frame turn step in radians. Update sets it back to 0 each frame, so the ship turns
        /// only while a turn input is held.
        /// </summary>
        public float yaw;
        /// <summary>
        /// Rebuilt by Update each frame as a sphere of radius 16 around pos; all hit and bump tests
        /// use it.
        /// </summary>
        public BoundingSphere collision;
        public int collisionSize;
        /// <summary>
        /// Copied from Main when the constructor runs. The projection matrices in Draw use it.
        /// </summary>
        public float aspectRatio;
        public Vector3 forward;
        /// <summary>
        /// Price, reward and xp come from columns 19 to 21. When this ship is an enemy, Update pays
        /// its reward and xp, scaled by the player's bonuses, on the player's kill.
        /// </summary>
        public int price;
        /// <summary>
        /// Added to the caller's points total when the player destroys this ship. The constructor
        /// does not set it.
        /// </summary>
        public int pointValue;
        public int reward;
        public int xp;
        /// <summary>
        /// Column 22 split on '#'.
        /// </summary>
        public string[] descriptions;
        public int level;
        public float percentChange;
        /// <summary>
        /// Added to speed along the ship's facing on each frame that thrust is held.
        /// </summary>
        public float accel;
        /// <summary>
        /// Radians of yaw per frame while a turn input is held, so the turn rate depends on the
        /// frame rate.
        /// </summary>
        public float turnSpeed;
        /// <summary>
        /// Velocity in world units per frame, added straight to pos in Update. Only AdjustSpeed
        /// damps it, and bumps and map edges replace or reverse it.
        /// </summary>
        public Vector3 speed;
        /// <summary>
        /// Snapshot of speed taken at the very start of Update, before input or bumps change it.
        /// </summary>
        public Vector3 oldSpeed;
        /// <summary>
        /// Limit checked by AdjustSpeed against the distance of the last move, not against the
        /// length of speed.
        /// </summary>
        public float maxSpeed;
        /// <summary>
        /// Hits take shields first and reach armor only once shields are at or below 0. At armor 0
        /// or less the ship counts as destroyed for payouts and explosions.
        /// </summary>
        public int armor;
        public int maxArmor;
        /// <summary>
        /// Can go negative from a hit; UpdateHealth raises it back to 0 on its next call.
        /// </summary>
        public int shields;
        public int maxShields;
        /// <summary>
        /// Milliseconds between regeneration ticks while shields are above 0.
        /// </summary>
        public int shieldRegenRate;
        /// <summary>
        /// Milliseconds gathered since the last regeneration tick. UpdateHealth treats exactly 0 as
        /// the moment to regenerate.
        /// </summary>
        public int shieldRegenTimer;
        /// <summary>
        /// Milliseconds to wait once shields are at 0 before regeneration starts again.
        /// </summary>
        public int shieldRegenDownTime;
        /// <summary>
        /// In world units. It sets the auto-target cut-off in Update, the radar scale in DrawGrid
        /// and the cull distance in ChooseTarget.
        /// </summary>
        public int radarRange;
        public bool isThrusting;
        /// <summary>
        /// Milliseconds until the next exhaust particle may spawn. Set to 30 after a spawn and
        /// counted down in Update.
        /// </summary>
        public int thrustTimer;
        /// <summary>
        /// Set when a bullet hits the ship. Draw shows the shield model while it is set and shields
        /// are above 0, and Update clears it once shieldTimer reaches 0.
        /// </summary>
        public bool isCollided;
        public bool shieldColllided;
        /// <summary>
        /// Milliseconds the shield flash lasts after a hit. Each hit sets it back to 300.
        /// </summary>
        public int shieldTimer;
        /// <summary>
        /// The path strings come from columns 1 to 9. The Texture2D and Model objects are not
        /// loaded by this class, yet Draw, DrawGrid and DrawHud dereference them, so they must be
        /// assigned before those calls.
        /// </summary>
        public Texture2D hudTex;
        public string hudTexPath;
        public Texture2D hullTex;
        public string hullTexPath;
        public Model hullModel;
        public string hullModelPath;
        public Texture2D shieldTex;
        public string shieldTexPath;
        public Model shieldModel;
        public string shieldModelPath;
        public Texture2D thrustTex;
        public string thrustTexPath;
        public Model thrustModel;
        public string thrustModelPath;
        public Model gridModel;
        public string gridModelPath;
        public Texture2D gridTex;
        public string gridTexPath;
        public Texture2D barTex;
        public string barTexPath;
        /// <summary>
        /// Index into weapons. Weapon switching in Update wraps it within 0 to player.weaponTier.
        /// </summary>
        public int selectedWeapon;
        /// <summary>
        /// Exhaust particles spawned while thrusting and dropped once they report isDone. The
        /// parameterless constructor leaves this list null.
        /// </summary>
        public List<Particle> thrusts;
        /// <summary>
        /// Starts as ThirdPerson; viewChangeTimer counts down in milliseconds and stops at 0.
        /// </summary>
        public View view = View.ThirdPerson;
        public int viewChangeTimer;
        /// <summary>
        /// Selects the rule ChooseTarget applies. An unset field holds the enum's first member,
        /// Nearest.
        /// </summary>
        public TargetingBehavior targetBehavior;
        /// <summary>
        /// Set by ChooseTarget and left unchanged when no candidate qualifies, so it can keep
        /// pointing at an older ship.
        /// </summary>
        public Ship currentTarget;
        /// <summary>
        /// Fractional bonuses summed by UpdateSupports. A kill pays e.xp + (int)(e.xp * xpUp); for
        /// example, xp 40 with xpUp 0.25 pays 40 + 10 = 50.
        /// </summary>
        public float xpUp;
        public float cpUp;

        /// <summary>
        /// Leaves every field at its default: weapons is empty, thrusts is null and rotation is the
        /// all-zero quaternion rather than Identity. Callers that use this constructor must fill
        /// those in before Update or Draw.
        /// </summary>
        public Ship()
        {

        }

        /// <summary>
        /// Loads the row whose first column equals filename. Columns 1 to 9 hold asset paths, 10
        /// the weapon list, 11 to 13 turn, speed and acceleration, 14 to 18 radar, armor, shields
        /// and regeneration, 19 to 21 price, reward and xp, and 22 the descriptions.
        /// </summary>
        public Ship(string filename)
        {
            // Kept per ship so Draw builds its projection without reaching back into Main.
            aspectRatio = Main.aspectRatio;

            using StreamReader sr = new StreamReader("Data/Database/Ships.txt");
            // The first line of the file is a header and is discarded.
            sr.ReadLine();
            // Scans forward for an exact name match. If no row matches, ReadLine returns null at
            // the end of the file and the Split call throws.
            string[] temp = sr.ReadLine().Split('\t');
            while(temp[0] != filename)
            {
                temp = sr.ReadLine().Split('\t');
            }

            name = temp[0];
            hullTexPath = temp[1];
            hullModelPath = temp[2];
            shieldTexPath = temp[3];
            shieldModelPath = temp[4];
            thrustTexPath = temp[5];
            thrustModelPath = temp[6];
            gridModelPath = temp[7];
            gridTexPath = temp[8];
            barTexPath = temp[9];

            // Each name creates a new Weapon in list order; that order becomes the index
            // RestoreStats relies on.
            string[] tempWeps = temp[10].Split('#');
            foreach (string s in tempWeps)
            {
                weapons.Add(new Weapon(s));
            }

            // Invariant culture makes '.' the decimal separator whatever the machine's locale. The
            // int fields below are parsed with the current culture.
            turnSpeed = float.Parse(temp[11], System.Globalization.CultureInfo.InvariantCulture);
            maxSpeed = float.Parse(temp[12], System.Globalization.CultureInfo.InvariantCulture);
            accel = float.Parse(temp[13], System.Globalization.CultureInfo.InvariantCulture);

            // Armor and shields start full, at the values just read for their maxima.
            radarRange = int.Parse(temp[14]);
            maxArmor = int.Parse(temp[15]);
            armor = maxArmor;
            maxShields = int.Parse(temp[16]);
            shields = maxShields;
            shieldRegenRate = int.Parse(temp[17]);
            shieldRegenDownTime = int.Parse(temp[18]);

            price = int.Parse(temp[19]);
            reward = int.Parse(temp[20]);
            xp = int.Parse(temp[21]);

            // Descriptions are '#'-separated within the single column 22.
            descriptions = temp[22].Split('#');
            sr.Close();

            // Identity is needed before the first Update, because yaw is multiplied into this
            // value rather than assigned.
            rotation = Quaternion.Identity;
            thrusts = new List<Particle>();

            // Set here only; nothing in this class reads level or percentChange.
            percentChange = 0.075f;
            level = 1;
        }

        /// <summary>
        /// Resets the base stats from the database row without refilling armor, shields or ammo.
        /// The existing weapons are updated in place, so their ammo, timers and bullets carry over.
        /// Use it before UpdateSupports so bonuses apply to fresh base values, not to values
        /// already boosted.
        /// </summary>
        public void RestoreStats(string filename)
        {
            using StreamReader sr = new StreamReader("Data/Database/Ships.txt");
            sr.ReadLine();
            string[] temp = sr.ReadLine().Split('\t');
            while (temp[0] != filename)
            {
                temp = sr.ReadLine().Split('\t');
            }

            // Looks up the same way as the constructor and throws the same way when the name is
            // absent.
            name = temp[0];

            // Copies only the five base weapon stats onto the weapon at the same index. If the row
            // lists more weapons than the ship holds, weapons[i] throws.
            string[] tempWeps = temp[10].Split('#');
            int i = 0;
            Weapon wep;
            foreach (string s in tempWeps)
            {
                wep = new Weapon(s);
                weapons[i].maxAmmo = wep.maxAmmo;
                weapons[i].armorAttack = wep.armorAttack;
                weapons[i].shieldAttack = wep.shieldAttack;
                weapons[i].reloadRate = wep.reloadRate;
                weapons[i].range = wep.range;

                i++;
            }

            turnSpeed = float.Parse(temp[11], System.Globalization.CultureInfo.InvariantCulture);
            maxSpeed = float.Parse(temp[12], System.Globalization.CultureInfo.InvariantCulture);
            accel = float.Parse(temp[13], System.Globalization.CultureInfo.InvariantCulture);

            radarRange = int.Parse(temp[14]);
            maxArmor = int.Parse(temp[15]);
            maxShields = int.Parse(temp[16]);
            shieldRegenRate = int.Parse(temp[17]);
            shieldRegenDownTime = int.Parse(temp[18]);

            sr.Close();

            // Resetting rotation turns the ship back to its starting heading, and replacing
            // thrusts discards any exhaust in flight.
            rotation = Quaternion.Identity;
            thrusts = new List<Particle>();
        }

        /// <summary>
        /// Same as RestoreStats, but also refills armor, shields and each weapon's ammo to the
        /// database maxima.
        /// </summary>
        public void RestoreStatsToFull(string filename)
        {
            using StreamReader sr = new StreamReader("Data/Database/Ships.txt");
            sr.ReadLine();
            string[] temp = sr.ReadLine().Split('\t');
            while (temp[0] != filename)
            {
                temp = sr.ReadLine().Split('\t');
            }

            name = temp[0];

            string[] tempWeps = temp[10].Split('#');
            int i = 0;
            Weapon wep;
            foreach (string s in tempWeps)
            {
                wep = new Weapon(s);
                weapons[i].maxAmmo = wep.maxAmmo;
                // Ammo is filled after maxAmmo is overwritten, so it matches the database maximum.
                // A later UpdateSupports raises maxAmmo but not ammo.
                weapons[i].ammo = weapons[i].maxAmmo;
                weapons[i].armorAttack = wep.armorAttack;
                weapons[i].shieldAttack = wep.shieldAttack;
                weapons[i].reloadRate = wep.reloadRate;
                weapons[i].range = wep.range;

                i++;
            }

            turnSpeed = float.Parse(temp[11], System.Globalization.CultureInfo.InvariantCulture);
            maxSpeed = float.Parse(temp[12], System.Globalization.CultureInfo.InvariantCulture);
            accel = float.Parse(temp[13], System.Globalization.CultureInfo.InvariantCulture);

            radarRange = int.Parse(temp[14]);
            maxArmor = int.Parse(temp[15]);
            armor = maxArmor;
            maxShields = int.Parse(temp[16]);
            shields = maxShields;
            shieldRegenRate = int.Parse(temp[17]);
            shieldRegenDownTime = int.Parse(temp[18]);

            sr.Close();

            rotation = Quaternion.Identity;
            thrusts = new List<Particle>();
        }
        #region Update/Draw

        /// <summary>
        /// One frame for the player's ship, in this order: timers and shield regeneration, then
        /// turning and thrust, then firing and weapon switching. Next come edge handling, the move,
        /// and weapon and particle updates. Then bullet hits and bumps are settled for enemies,
        /// allies and debris, debris splitting runs, and the space station is handled last. points
        /// and player are written through ref, and credits go into system.credits.
        /// </summary>
        public void Update(GameTime gametime, PlayerIndex pIndex, Camera camera, float friction,
            GraphicsDevice device, Map map, TEA.Sound sound, ref int points, StarCrossII.AchievementHandler achievementHandler, List<StarCrossII.Achievement> achievements, ref Player player, SpaceAdventure.System system, SpaceStation spaceStation)
        {
            // Input is polled fresh each frame with no edge detection. A held key acts on every
            // frame, so weapon switching relies on reloadTimer to keep from cycling every frame.
            KeyboardState ks = Keyboard.GetState();
            GamePadState gs = GamePad.GetState(pIndex);

            #region Timers
            // oldSpeed is captured before anything in this frame changes speed.
            oldSpeed = speed;
            // Each timer counts down by the frame's milliseconds and stops at 0, which means
            // ready. For example, with 16 ms frames the 30 ms thrust timer goes 30, 14, 0, so an
            // exhaust particle appears every second frame of thrust.
            viewChangeTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (viewChangeTimer <= 0)
                viewChangeTimer = 0;
            shieldTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (shieldTimer <= 0)
                shieldTimer = 0;
            thrustTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (thrustTimer <= 0)
                thrustTimer = 0;
            #endregion
            #region Stat Management

            // Regeneration runs before this frame's hits, so damage taken below shows on the HUD
            // this frame and is first handled by UpdateHealth next frame.
            UpdateHealth(gametime);

            #endregion
            #region Ship Orientation

            // Keyboard and stick both feed the same step. Holding Right and Left together cancels
            // out, and Right on both devices still adds turnSpeed only once.
            yaw = 0;

            if (ks.IsKeyDown(Keys.Right) || gs.ThumbSticks.Left.X > 0.5f) yaw += turnSpeed;
            if (ks.IsKeyDown(Keys.Left) || gs.ThumbSticks.Left.X < -0.5f) yaw -= turnSpeed;

            // The axis is negative Y, so a positive yaw from the Right input turns the opposite
            // way to a positive rotation about +Y.
            Quaternion rotate = Quaternion.CreateFromAxisAngle(new Vector3(0, -1, 0), yaw);
            // The heading accumulates by multiplication each frame and is never renormalized here.
            rotation *= rotate;

            // Thrust comes from the Up key or the gamepad's left trigger.
            if (ks.IsKeyDown(Keys.Up) || gs.IsButtonDown(Buttons.LeftTrigger))
            {
                // Vector (0,0,1) times accel, rotated by the heading, is added to the velocity.
                // Velocity keeps building while held and is only trimmed by AdjustSpeed.
                speed = speed + Vector3.Transform(new Vector3(0,0,1) * accel, Matrix.CreateFromQuaternion(rotation));
                // At this point pos has not moved yet, so AdjustSpeed judges the previous frame's
                // travel.
                AdjustSpeed(1);

                if (thrustTimer == 0)
                {
                    // The new particle is the last element of the list, which is why the next
                    // lines index thrusts.Count - 1.
                    thrusts.Add(new Particle(200, 2, 0.0f, rotation));
                    thrusts[thrusts.Count - 1].pos = pos;
                    // A random lift of 0 to 1 unit on Y scatters the exhaust vertically.
                    thrusts[thrusts.Count - 1].pos.Y += (float)map.rand.NextDouble();
                    // Exhaust moves 2 units per frame toward the ship's local -Z, with up to 0.5
                    // units of sideways jitter, all turned by the heading.
                    thrusts[thrusts.Count - 1].speed = Vector3.Transform(new Vector3((float)map.rand.NextDouble() - .5f, 0.0f,-2 ), Matrix.CreateFromQuaternion(rotation));

                    thrustTimer = 30;
                }
            }

            #endregion
            #region Ship Firing and Weapon Selection

            // Fire needs at least numShots rounds and a reload timer at 0. Ammo is taken only
            // after Fire and the sound have run.
            if (ks.IsKeyDown(Keys.Space) || gs.Buttons.Y == ButtonState.Pressed || gs.IsButtonDown(Buttons.RightTrigger))
            {
                if (weapons[selectedWeapon].ammo >= weapons[selectedWeapon].numShots && weapons[selectedWeapon].reloadTimer == 0)
                {
                    weapons[selectedWeapon].Fire(camera, device, this);
                    sound.PlaySfx(weapons[selectedWeapon].fireSound);
                    weapons[selectedWeapon].ammo -= weapons[selectedWeapon].numShots;
                }
            }

            // Switching is refused while the current weapon is reloading. The newly selected
            // weapon gets a 300 ms reloadTimer, which both delays its first shot and keeps a held
            // button from cycling every frame.
            if (ks.IsKeyDown(Keys.RightAlt) || gs.Buttons.RightShoulder == ButtonState.Pressed)
            {
                if (weapons[selectedWeapon].reloadTimer == 0)
                {
                    selectedWeapon++;
                    // Only indices 0 to player.weaponTier can be reached. For example, with
                    // weaponTier 1 the selection goes 0, 1, 0. weaponTier must therefore be below
                    // weapons.Count.
                    if (selectedWeapon > player.weaponTier)
                        selectedWeapon = 0;
                    weapons[selectedWeapon].reloadTimer = 300;
                    sound.PlaySfx("equip");
                }
            }

            if (ks.IsKeyDown(Keys.LeftAlt) || gs.Buttons.LeftShoulder == ButtonState.Pressed)
            {
                if (weapons[selectedWeapon].reloadTimer == 0)
                {
                    selectedWeapon--;
                    // Stepping back from 0 wraps to the highest unlocked slot, player.weaponTier.
                    if (selectedWeapon < 0)
                        selectedWeapon = player.weaponTier;
                    weapons[selectedWeapon].reloadTimer = 300;
                    sound.PlaySfx("equip");
                }
            }

            #endregion

            #region Ship Check Collisions and AI
            // The bounds are applied before this frame's move. The ship can end a frame up to one
            // speed step outside, and is pulled back next frame. For example, with size X 1000, X
            // 998 and speed X 5, X ends at 1003; next frame CapPos reverses speed and sets X to
            // 1000, and the move leaves it at 995.
            CapPos(map.size);

            oldPos = pos;
            pos += speed;

            // Measured after the move, so it equals the length of speed and feeds the bump speeds
            // below.
            currentSpeed = Vector3.Distance(oldPos, pos);

            // Weapons update even when not firing, so reload timers and bullets in flight keep
            // advancing.
            foreach (Weapon w in weapons)
                w.Update(gametime);

            foreach (Particle p in thrusts)
                p.Update(gametime);

            // Walking backwards lets removals happen without skipping the element that slides into
            // the freed index.
            for (int i = thrusts.Count - 1; i >= 0; i-- )
            {
                if (thrusts[i].isDone)
                    thrusts.Remove(thrusts[i]);
            }

            // The sphere is rebuilt after the move, so every test below uses this frame's
            // position.
            collision = new BoundingSphere(pos, 16);

            // The flash ends 300 ms after the latest hit, because each hit below resets
            // shieldTimer.
            if (shieldTimer == 0)
                isCollided = false;

            float closest = radarRange;

            foreach (EnemyShip e in map.ships)
            {
                Vector3 temp = pos - e.pos;
                float enemyDistance = Math.Abs(temp.X) + Math.Abs(temp.Y) + Math.Abs(temp.Z);

                if (enemyDistance < closest)
                {
                    closest = enemyDistance;
                    weapons[selectedWeapon].target = e;
                }

                //Enemies Hit Debris

                foreach (Weapon w in e.weapons)
                    foreach (Particle p in w.bullets)
                        foreach (Debris d in map.debris)
                        {
                            // Enemy bullets wear down debris. The player's ship is passed to
                            // Explode and FinalExplode here, as in the other hit blocks.
                            if (p.collision.Intersects(d.collision))
                            {
                                d.armor -= w.armorAttack;
                                sound.PlaySfx("ArmorHit");
                                d.isCollided = true;
                                d.shieldTimer = 300;
                                p.isDone = true;
                                w.Explode(camera, device, this, p);

                                if (d.armor <= 0)
                                {
                                    w.FinalExplode(camera, device, this, p, map.rand);
                                    sound.PlaySfx("Explosion");
                                    if (e.pilot != null) e.pilot.Talk(e.pilot.killShotSounds, map.rand, sound);
                                }
                            }

                            // Enemy and debris are sent apart at the enemy's currentSpeed. The
                            // rotation from PointToTarget turns Forward toward the other body, so
                            // Backward under it points away from that body.
                            if (e.collision.Intersects(d.collision))
                            {
                                d.speed = Vector3.Transform(Vector3.Backward * e.currentSpeed, Matrix.CreateFromQuaternion(PointToTarget(d.pos, e.pos, Vector3.Forward)));
                                e.speed = Vector3.Transform(Vector3.Backward * e.currentSpeed, Matrix.CreateFromQuaternion(PointToTarget(e.pos, d.pos, Vector3.Forward)));
                            }
                        }

                //Players Hit Enemies

                foreach (Weapon w in weapons)
                    foreach (Particle p in w.bullets)
                    {
                        // An enemy already destroyed this frame takes no more hits, so its kill
                        // is paid once.
                        if (p.collision.Intersects(e.collision) && e.armor > 0)
                        {
                            // Both checks can run on the same hit. For example, with shields 5 and
                            // a shieldAttack of 8, shields drop to -3 and the same hit then also
                            // takes armorAttack from armor.
                            if (e.shields > 0)
                            {
                                e.shields -= w.shieldAttack;
                                sound.PlaySfx("ShieldHit");
                            }
                            if (e.shields <= 0)
                            {
                                e.armor -= w.armorAttack;
                                sound.PlaySfx("ArmorHit");
                            }

                            // Marks the enemy for its own shield flash for 300 ms.
                            e.isCollided = true;
                            e.shieldTimer = 300;

                            p.isDone = true;
                            w.Explode(camera, device, this, p);
                            // Payout for a player kill. The credit bonus is truncated to an int;
                            // for example, reward 100 with cpUp 0.15 shows and adds 100 + 15 = 115
                            // credits. The guard on e.armor above keeps this block from running
                            // twice for one enemy.
                            if (e.armor <= 0)
                            {
                                // The floating Credits and Xp labels start at the destroyed
                                // enemy's position and drift upward at different rates.
                                map.counters.Add(new AdventureRpg.Counter("Credits +" + (e.reward + (int)(e.reward * cpUp)), Vector2.Zero, Color.Yellow, new Vector2(0, -2), e.pos));
                                map.counters.Add(new AdventureRpg.Counter("Xp +" + (e.xp + (int)(e.xp * xpUp)), Vector2.Zero, Color.YellowGreen, new Vector2(0, -3), e.pos));
                                system.credits += e.reward + (int)(e.reward * cpUp);
                                // Achievement progress adds the base reward, without the cpUp
                                // bonus.
                                achievementHandler.GetAchievement("Merchant", achievements).variable += e.reward;
                                achievementHandler.GetAchievement("Big Dealer", achievements).variable += e.reward;
                                achievementHandler.GetAchievement("Loan Shark", achievements).variable += e.reward;
                                // The grinder achievements record the highest player.level seen so
                                // far, and never lower it.
                                player.xp += e.xp + (int)(e.xp * xpUp);
                                if (achievementHandler.GetAchievement("Low Grinder", achievements).variable < player.level)
                                    achievementHandler.GetAchievement("Low Grinder", achievements).variable = player.level;
                                if (achievementHandler.GetAchievement("High Grinder", achievements).variable < player.level)
                                    achievementHandler.GetAchievement("High Grinder", achievements).variable = player.level;
                                if (achievementHandler.GetAchievement("Epic Grinder", achievements).variable < player.level)
                                    achievementHandler.GetAchievement("Epic Grinder", achievements).variable = player.level;
                                if (achievementHandler.GetAchievement("Has No Life", achievements).variable < player.level)
                                    achievementHandler.GetAchievement("Has No Life", achievements).variable = player.level;
                                // Score uses the enemy's pointValue, unaffected by any ability
                                // bonus.
                                points += e.pointValue;
                                w.FinalExplode(camera, device, this, p, map.rand);
                                sound.PlaySfx("Explosion");
                                if (e.pilot != null) e.pilot.Talk(e.pilot.ejectSounds, map.rand, sound);
                                // Each kill adds one to all four pilot-kill counters.
                                achievementHandler.GetAchievement("Rookie Pilot", achievements).variable++;
                                achievementHandler.GetAchievement("Adept Pilot", achievements).variable++;
                                achievementHandler.GetAchievement("Veteran Pilot", achievements).variable++;
                                achievementHandler.GetAchievement("Ace Pilot", achievements).variable++;
                            }
                        }
                    }

                //Enemies Hit Players

                foreach (Weapon w in e.weapons)
                    foreach(Particle p in w.bullets)
                    {
                        // Enemy bullets are tested against each ally first, then against the
                        // player, using the same shields-before-armor rule.
                        foreach (FriendlyShip f in map.allyShips)
                        {
                            // No payout happens here, and the ally is not removed by this code
                            // when its armor runs out.
                            if (p.collision.Intersects(f.collision))
                            {
                                if (f.shields > 0)
                                {
                                    f.shields -= w.shieldAttack;
                                    sound.PlaySfx("ShieldHit");
                                }
                                if (f.shields <= 0)
                                {
                                    f.armor -= w.armorAttack;
                                    sound.PlaySfx("ArmorHit");
                                }

                                if (f.armor <= 0 && e.pilot != null) e.pilot.Talk(e.pilot.killShotSounds, map.rand, sound);

                                f.isCollided = true;
                                f.shieldTimer = 300;

                                p.isDone = true;
                                w.Explode(camera, device, this, p);
                                if (f.armor <= 0)
                                {
                                    w.FinalExplode(camera, device, this, p, map.rand);
                                    sound.PlaySfx("Explosion");
                                    if (f.pilot != null) f.pilot.Talk(f.pilot.ejectSounds, map.rand, sound);
                                    if (e.pilot != null) e.pilot.Talk(e.pilot.killShotSounds, map.rand, sound);
                                }
                            }
                        }

                        // A hit on the player ship. Update only plays effects and sounds when
                        // armor reaches 0; it does not end the game or remove the ship.
                        if (p.collision.Intersects(this.collision))
                        {
                            if (shields > 0)
                            {
                                shields -= w.shieldAttack;
                                sound.PlaySfx("ShieldHit");
                            }
                            if (shields <= 0)
                            {
                                armor -= w.armorAttack;
                                sound.PlaySfx("ArmorHit");
                            }

                            if (armor <= 0 && e.pilot != null) e.pilot.Talk(e.pilot.killShotSounds, map.rand, sound);

                            isCollided = true;
                            shieldTimer = 300;

                            p.isDone = true;
                            w.Explode(camera, device, this, p);
                            if (armor <= 0)
                            {
                                w.FinalExplode(camera, device, this, p, map.rand);
                                sound.PlaySfx("Explosion");
                                if (e.pilot != null) e.pilot.Talk(e.pilot.killShotSounds, map.rand, sound);
                            }
                        }
                    }


                //Physics

                if (this.collision.Intersects(e.collision))
                {
                    // The bump speed is the player's currentSpeed minus the other body's scale,
                    // with a floor of 0.25. For example, speed 3 against scale 1 gives 2, while
                    // speed 0.5 against scale 2 gives -1.5, raised to 0.25. Both velocities are
                    // replaced, so the push repeats each frame until the spheres separate.
                    float bounceSpeed = currentSpeed - e.scale;
                    if (bounceSpeed <= 0) bounceSpeed = .25f;
                    speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(pos, e.pos, Vector3.Forward)));
                    e.speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(e.pos, pos, Vector3.Forward)));
                }
            }

            //check other allies
            foreach (FriendlyShip f in map.allyShips)
            {
                //ally bullets hit enemies
                foreach (Weapon w in f.weapons)
                    foreach (Particle p in w.bullets)
                    {
                        // Ally bullets damage enemies and trigger the pilots' voice lines, but pay
                        // no credits, xp or points; only the player's bullets do.
                        foreach (EnemyShip e in map.ships)
                        {
                            if (p.collision.Intersects(e.collision))
                            {
                                if (e.shields > 0)
                                {
                                    e.shields -= w.shieldAttack;
                                    sound.PlaySfx("ShieldHit");
                                }
                                if (e.shields <= 0)
                                {
                                    e.armor -= w.armorAttack;
                                    sound.PlaySfx("ArmorHit");
                                }

                                if (e.armor <= 0 && e.pilot != null) e.pilot.Talk(e.pilot.killShotSounds, map.rand, sound);

                                e.isCollided = true;
                                e.shieldTimer = 300;

                                p.isDone = true;
                                w.Explode(camera, device, this, p);
                                if (e.armor <= 0)
                                {
                                    w.FinalExplode(camera, device, this, p, map.rand);
                                    sound.PlaySfx("Explosion");
                                    if (f.pilot != null) f.pilot.Talk(f.pilot.killShotSounds, map.rand, sound);
                                    if (e.pilot != null) e.pilot.Talk(e.pilot.ejectSounds, map.rand, sound);
                                }
                            }
                        }
                    }

                //physics
                if (this.collision.Intersects(f.collision))
                {
                    // Same bump rule as for enemies, using the ally's scale.
                    float bounceSpeed = currentSpeed - f.scale;
                    if (bounceSpeed <= 0) bounceSpeed = .25f;
                    speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(pos, f.pos, Vector3.Forward)));
                    f.speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(f.pos, pos, Vector3.Forward)));
                }
            }

            //check debris
            foreach (Debris d in map.debris)
            {
                // Player bullets wear down debris; the armor guard stops hits on debris that is
                // already destroyed.
                foreach (Weapon w in weapons)
                    foreach (Particle p in w.bullets)
                        if (p.collision.Intersects(d.collision) && d.armor > 0)
                        {
                            d.armor -= w.armorAttack;
                            sound.PlaySfx("ArmorHit");
                            d.isCollided = true;
                            d.shieldTimer = 300;

                            p.isDone = true;
                            w.Explode(camera, device, this, p);
                            if (d.armor <= 0)
                            {
                                // Destroyed debris scores 5 times its scale, truncated. For
                                // example, scale 2 gives 10 and scale 0.5 gives 2.
                                points += (int)(5 * d.scale);
                                w.FinalExplode(camera, device, this, p, map.rand);
                                sound.PlaySfx("Explosion");
                            }
                        }

                // Same bump rule, using the debris scale.
                if (this.collision.Intersects(d.collision))
                {
                    float bounceSpeed = currentSpeed - d.scale;
                    if (bounceSpeed <= 0) bounceSpeed = .25f;
                    speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(pos, d.pos, Vector3.Forward)));
                    d.speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(d.pos, pos, Vector3.Forward)));
                }

                // Debris whose centre leaves the map has its velocity reversed rather than its
                // position clamped, so it drifts back in.
                if (d.collision.Center.X <= 0 || d.collision.Center.X > map.size.X || d.collision.Center.Z <= 0 || d.collision.Center.Z > map.size.Z)
                    d.speed *= -1;
            }

            //make more debris
            for (int i = 0; i < map.debris.Count; i++)
            {
                // The loop re-reads map.debris.Count on every pass, so pieces added here are also
                // visited during the same pass. A destroyed piece of scale 1 or more yields two
                // pieces with half its maxArmor and half its scale. For example, scale 4 gives 2,
                // then 1, then 0.5, and 0.5 no longer splits.
                if (map.debris[i].armor <= 0 && map.debris[i].scale >= 1)
                {
                    // The two pieces start at the parent's position and move apart only through
                    // their random velocities.
                    for (int a = 0; a < 2; a++)
                    {
                        map.debris.Add(new Debris(map.debris[i].maxArmor / 2, map.debris[i].hullModelPath, map.debris[i].hullTexPath, map.debris[i].pos, map.rand, map.debris[i].collisionSize, map.debris[i].scale / 2));
                        // rand.Next(4) - 2 gives -2 to 1 on X and Z, so a new piece can start
                        // motionless.
                        map.debris[map.debris.Count - 1].speed = new Vector3(map.rand.Next(4) - 2, 0, map.rand.Next(4) - 2);
                        // The loaded model and texture are shared with the parent, so splitting
                        // loads no content.
                        map.debris[map.debris.Count - 1].hullModel = map.debris[i].hullModel;
                        map.debris[map.debris.Count - 1].hullTex = map.debris[i].hullTex;
                    }
                }
            }

            //check space station
            if (spaceStation != null)
            {
                // The station counts as a body of scale 5 for the bump speed. It is skipped
                // entirely when the map has none.
                if (this.collision.Intersects(spaceStation.collision))
                {
                    float bounceSpeed = currentSpeed - 5;
                    if (bounceSpeed <= 0) bounceSpeed = .25f;
                    speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(pos, spaceStation.pos, Vector3.Forward)));
                    spaceStation.speed = Vector3.Transform(Vector3.Backward * bounceSpeed, Matrix.CreateFromQuaternion(PointToTarget(spaceStation.pos, pos, Vector3.Forward)));
                }

                // Like debris, the station reverses course when its centre leaves the map.
                if (spaceStation.collision.Center.X <= 0 || spaceStation.collision.Center.X > map.size.X || spaceStation.collision.Center.Z <= 0 || spaceStation.collision.Center.Z > map.size.Z)
                    spaceStation.speed *= -1;
            }
            #endregion
        }

        /// <summary>
        /// Each mesh is drawn with world = bone transform × heading × translation. There is a 45°
        /// field of view with near 1 and far 2000, rebuilt on every call. Each effect is cast to
        /// BasicEffect, so a model with any other effect type throws here.
        /// </summary>
        public void Draw(Camera camera, Map map, SpriteBatch batch)
        {
            #region Ship Rendering
            // The absolute bone transforms place each mesh relative to the model root before the
            // ship transform is applied.
            Matrix[] transforms = new Matrix[hullModel.Bones.Count];
            hullModel.CopyAbsoluteBoneTransformsTo(transforms);

            foreach (ModelMesh mesh in hullModel.Meshes)
            {
                foreach (Effect currentEffect in mesh.Effects)
                {
                    // Effects on a loaded Model are shared between draws, so these settings must
                    // be rewritten before each mesh.Draw.
                    BasicEffect e = (BasicEffect)currentEffect;
                    e.TextureEnabled = true;
                    e.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateTranslation(pos);
                    e.View = camera.viewMatrix;
                    e.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                    e.Texture = hullTex;
                }
                mesh.Draw();
            }

            //draw thrusts
            foreach (Particle p in thrusts)
            {
                // Exhaust uses only a translation, so every particle is drawn unrotated at its own
                // position.
                transforms = new Matrix[thrustModel.Bones.Count];
                thrustModel.CopyAbsoluteBoneTransformsTo(transforms);

                foreach (ModelMesh mesh in thrustModel.Meshes)
                {
                    foreach (Effect currentEffect in mesh.Effects)
                    {
                        BasicEffect e = (BasicEffect)currentEffect;
                        e.TextureEnabled = true;
                        e.World = transforms[mesh.ParentBone.Index] * Matrix.CreateTranslation(p.pos);
                        e.View = camera.viewMatrix;
                        e.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                        e.Texture = thrustTex;
                    }
                    mesh.Draw();
                }
            }

            // The shield model appears only during the 300 ms after a hit and only while shields
            // remain above 0.
            if (isCollided && this.shields > 0)
            {
                transforms = new Matrix[shieldModel.Bones.Count];
                shieldModel.CopyAbsoluteBoneTransformsTo(transforms);

                foreach (ModelMesh mesh in shieldModel.Meshes)
                {
                    foreach (Effect currentEffect in mesh.Effects)
                    {
                        BasicEffect e = (BasicEffect)currentEffect;
                        e.TextureEnabled = true;
                        e.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateTranslation(pos);
                        e.View = camera.viewMatrix;
                        e.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                        e.Texture = shieldTex;
                    }
                    mesh.Draw();
                }
            }
            #endregion
        }

        /// <summary>
        /// Each weapon draws its own bullets and effects, given this ship.
        /// </summary>
        public void DrawWeapons(Camera camera)
        {
            foreach (Weapon w in weapons)
                w.Draw(camera, this);
        }

        /// <summary>
        /// Draws a north-up radar that does not turn with the heading. The grid sits with its
        /// top-left at (64, 504 - height), and each blip's top-left is placed at that corner plus
        /// (64, 64) plus its offset. The world X and Z offsets map to screen X and Y.
        /// </summary>
        public void DrawGrid(Camera camera, Map map, Vector3 offset, SpriteBatch batch, SpaceStation spaceStation)
        {
            #region Grid Rendering
            // The +64 offsets in the blip positions assume a radar 128 pixels across, so a blip at
            // 64 pixels from the centre lies on the rim.
            batch.Draw(gridTex, new Vector2(64, 504 - gridTex.Height), Color.White);
            foreach (EnemyShip e in map.ships)
            {
                if (!e.isBoss)
                {
                    if (Vector3.Distance(pos, e.pos) <= radarRange)
                    {
                        // Inside radarRange the scale is fixed: 64 pixels per radarRange units.
                        // For example, with radarRange 500 an offset of (300, 400) on X and Z
                        // lands at (38.4, 51.2) pixels from the centre.
                        float pixelsPerUnit = 64.0f / radarRange;
                        Vector2 blip = (new Vector2(e.pos.X, e.pos.Z) - new Vector2(pos.X, pos.Z))  * pixelsPerUnit;
                        // GetRadarDepth returns 1, so enemy blips draw at their natural size.
                        batch.Draw(map.blipEnemyTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, GetRadarDepth(e, camera), SpriteEffects.None, 0);
                    }
                    else
                    {
                        // Beyond range the scale is 64 over the 3D distance, which pins the blip
                        // toward the rim in the contact's direction. For example, a contact 1000
                        // units away along X lands at (64, 0).
                        float pixelsPerUnit = 64.0f / Vector3.Distance(pos, e.pos);
                        Vector2 blip = (new Vector2(e.pos.X, e.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        batch.Draw(map.blipEnemyTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, GetRadarDepth(e, camera), SpriteEffects.None, 0);
                    }
                }
                else
                {
                    if (Vector3.Distance(pos, e.pos) <= radarRange)
                    {
                        float pixelsPerUnit = 64.0f / radarRange;
                        Vector2 blip = (new Vector2(e.pos.X, e.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        // Bosses use the boss blip and otherwise follow the same placement.
                        batch.Draw(map.blipBossTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, GetRadarDepth(e, camera), SpriteEffects.None, 0);
                    }
                    else
                    {
                        float pixelsPerUnit = 64.0f / Vector3.Distance(pos, e.pos);
                        Vector2 blip = (new Vector2(e.pos.X, e.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        batch.Draw(map.blipBossTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, GetRadarDepth(e, camera), SpriteEffects.None, 0);
                    }
                }
            }
            // Waypoints use the target blip with the same in-range and rim placement.
            foreach (Waypoint w in map.wayPoints)
            {
                if (Vector3.Distance(pos, w.pos) <= radarRange)
                {
                    float pixelsPerUnit = 64.0f / radarRange;
                    Vector2 blip = (new Vector2(w.pos.X, w.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                    batch.Draw(map.blipTargetTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                }
                else
                {
                    float pixelsPerUnit = 64.0f / Vector3.Distance(pos, w.pos);
                    Vector2 blip = (new Vector2(w.pos.X, w.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                    batch.Draw(map.blipTargetTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipTargetTex.Width, map.blipTargetTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                }
            }
            foreach (FriendlyShip f in map.allyShips)
            {
                // Allies flagged isBoss are drawn with the protect blip, and other allies with the
                // friendly blip.
                if (!f.isBoss)
                {
                    if (Vector3.Distance(pos, f.pos) <= radarRange)
                    {
                        float pixelsPerUnit = 64.0f / radarRange;
                        Vector2 blip = (new Vector2(f.pos.X, f.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        batch.Draw(map.blipFriendlyTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                    }
                    else
                    {
                        float pixelsPerUnit = 64.0f / Vector3.Distance(pos, f.pos);
                        Vector2 blip = (new Vector2(f.pos.X, f.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        batch.Draw(map.blipFriendlyTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipFriendlyTex.Width, map.blipFriendlyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                    }
                }
                else
                {
                    if (Vector3.Distance(pos, f.pos) <= radarRange)
                    {
                        float pixelsPerUnit = 64.0f / radarRange;
                        Vector2 blip = (new Vector2(f.pos.X, f.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        batch.Draw(map.blipProtectTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                    }
                    else
                    {
                        float pixelsPerUnit = 64.0f / Vector3.Distance(pos, f.pos);
                        Vector2 blip = (new Vector2(f.pos.X, f.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                        batch.Draw(map.blipProtectTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipFriendlyTex.Width, map.blipFriendlyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                    }
                }
            }
            // The space station reuses the friendly blip.
            if (spaceStation != null)
            {
                if (Vector3.Distance(pos, spaceStation.pos) <= radarRange)
                {
                    float pixelsPerUnit = 64.0f / radarRange;
                    Vector2 blip = (new Vector2(spaceStation.pos.X, spaceStation.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                    batch.Draw(map.blipFriendlyTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipEnemyTex.Width, map.blipEnemyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                }
                else
                {
                    float pixelsPerUnit = 64.0f / Vector3.Distance(pos, spaceStation.pos);
                    Vector2 blip = (new Vector2(spaceStation.pos.X, spaceStation.pos.Z) - new Vector2(pos.X, pos.Z)) * pixelsPerUnit;
                    batch.Draw(map.blipFriendlyTex, new Vector2(64 + blip.X + 64, 504 - gridTex.Height + blip.Y + 64), new Rectangle(0, 0, map.blipFriendlyTex.Width, map.blipFriendlyTex.Height), Color.White, 0, Vector2.Zero, 1f, SpriteEffects.None, 0);
                }
            }
            #endregion
        }

        /// <summary>
        /// Shows the warp prompt near the map edge and the dock prompt inside the station's event
        /// zone, then four 128-pixel bars. Each bar is a dark full-width background, a lighter fill
        /// scaled to the value, and a text label.
        /// </summary>
        public void DrawHud(Camera camera, SpriteBatch batch, SpaceAdventure.Font font, Map map, SpaceStation station, Player player, SpaceAdventure.System system)
        {
            // The warp prompt appears within 32 units of any X or Z edge of the map.
            if (pos.X < 32 || pos.Z < 32 || pos.X > map.size.X - 32 || pos.Z > map.size.Z - 32)
            {
                batch.Draw(system.buttons["A"], new Rectangle(304, 204, 64, 64), Color.White);
                font.Draw(batch, font.large, "Warp!", new Vector2(368, 236), Color.White);
            }

            // The dock prompt tests the station parameter, while the null check is on
            // map.spaceStation.
            if (map.spaceStation != null && this.collision.Intersects(station.eventCollision))
            {
                batch.Draw(system.buttons["A"], new Rectangle(304, 204, 64, 64), Color.White);
                font.Draw(batch, font.large, "Dock!", new Vector2(368, 236), Color.White);
            }
            // The XP bar fills over the current level's span. For example, lastNeeded 100,
            // neededXp 200 and xp 150 give 64 pixels.
            int barSize = (int)((128f / (player.neededXp - player.lastNeeded)) * (player.xp - player.lastNeeded));
            batch.Draw(barTex, new Rectangle(512, 416, 128, 16), new Color(50, 100, 50));
            batch.Draw(barTex, new Rectangle(512, 416, barSize, 16), new Color(100, 200, 100));
            font.Draw(batch, font.small, "Pilot LV: " + player.level, new Vector2(512, 416), Color.White);
            // For example, armor 30 of maxArmor 120 draws 32 pixels and shows 25%. A maximum of 0
            // is divided as a float, giving no exception but a meaningless width.
            barSize = (int)((128f / maxArmor) * armor);
            batch.Draw(barTex, new Rectangle(512, 448, 128, 16), new Color(100, 50, 50));
            batch.Draw(barTex, new Rectangle(512, 448, barSize, 16), new Color(200, 100, 100));
            font.Draw(batch, font.small, "Armor: " + (int)((100f / maxArmor) * armor) + "%", new Vector2(512, 448), Color.White);
            barSize = (int)((128f / maxShields) * shields);
            batch.Draw(barTex, new Rectangle(512, 480, 128, 16), new Color(50, 50, 100));
            batch.Draw(barTex, new Rectangle(512, 480, barSize, 16), new Color(100, 100, 200));
            font.Draw(batch, font.small, "Shields: " + (int)((100f / maxShields) * shields) + "%", new Vector2(512, 480), Color.White);
            // The ammo bar and label follow the selected weapon.
            barSize = (int)((128f / weapons[selectedWeapon].maxAmmo) * weapons[selectedWeapon].ammo);
            batch.Draw(barTex, new Rectangle(512, 512, 128, 16), new Color(100, 100, 50));
            batch.Draw(barTex, new Rectangle(512, 512, barSize, 16), new Color(200, 200, 100));
            font.Draw(batch, font.small, weapons[selectedWeapon].name + ": " + weapons[selectedWeapon].ammo, new Vector2(512, 512), Color.White);
        }
        #endregion
        #region "Tools and Extras"
        /// <summary>
        /// The reverse argument is not read. If the last frame's move was longer than maxSpeed,
        /// velocity is cut by 10%, so excess speed fades over several frames rather than being
        /// clipped. For example, maxSpeed 5 and a move of 6 leave 5.4 units per frame when no
        /// thrust is added.
        /// </summary>
        public void AdjustSpeed(int reverse)
        {
            float distMoved = Vector3.Distance(pos, oldPos);
            if (distMoved > maxSpeed) speed *= .9f;
        }

        /// <summary>
        /// The velocity is reversed as a whole, on all three axes, when X or Z is outside the
        /// bounds. Then each axis is clamped.
        /// </summary>
        public void CapPos(Vector3 bounds)
        {
            // The test runs before clamping, so it sees the overshoot.
            if (pos.X < 0 || pos.Z < 0 || pos.Z > bounds.Z || pos.X > bounds.X)
                speed *= -1;

            if (pos.X > bounds.X)
                pos.X = bounds.X;
            // Both Y checks set Y to 0, which keeps the ship on the Y = 0 plane after each call.
            if (pos.Y > 0)
                pos.Y = 0;
            if (pos.Z > bounds.Z)
                pos.Z = bounds.Z;

            if (pos.X < 0)
                pos.X = 0;
            if (pos.Y < 0)
                pos.Y = 0;
            if (pos.Z < 0)
                pos.Z = 0;
        }

        /// <summary>
        /// Camera modes for this ship; viewChangeTimer counts down in Update.
        /// </summary>
        public enum View
        {
            Cockpit,
            ThirdPerson
        }

        /// <summary>
        /// Rules used by ChooseTarget.
        /// </summary>
        public enum TargetingBehavior
        {
            Nearest,
            Strongest,
            Weakest
        }

        /// <summary>
        /// Adds the frame's milliseconds to a timer and regenerates when the timer is reset to 0.
        /// It is reset after shieldRegenRate while shields are up, or after shieldRegenDownTime
        /// once shields are at 0. A frame with 0 elapsed milliseconds right after a reset also
        /// regenerates.
        /// </summary>
        public void UpdateHealth(GameTime gametime)
        {
            // For example, with a rate of 500 and 16 ms frames, a tick falls about every 32
            // frames.
            shieldRegenTimer += gametime.ElapsedGameTime.Milliseconds;
            // A rate of 0 resets the timer every frame, so shields then regenerate each frame.
            if (shields > 0 && shieldRegenTimer >= shieldRegenRate)
                shieldRegenTimer = 0;
            // Negative shields from overkill hits are raised to 0 here, so regeneration always
            // counts up from 0.
            if (shields <= 0)
            {
                shields = 0;
                if (shieldRegenTimer >= shieldRegenDownTime)
                    shieldRegenTimer = 0;
            }

            // The timer starts at 0, so regeneration also happens on the first call.
            if (shieldRegenTimer == 0)
            {
                // The tick is a 25th of maxShields, kept between 1 and 3. For example, 50 gives 2,
                // 200 gives 8 and is cut to 3, and 10 gives 0 and is raised to 1.
                int regenAmount = maxShields / 25;
                if (regenAmount <= 0)
                    regenAmount = 1;
                if (regenAmount > 3)
                    regenAmount = 3;
                shields += regenAmount;

                // Ticks still run at full shields, but they are capped at the maximum.
                if (shields > maxShields)
                    shields = maxShields;
            }
        }

        /// <summary>
        /// Removes from the caller's list the ships that are beyond radarRange on all three axes at
        /// once. The list passed in is changed, and a ship far on only some axes stays. For
        /// example, with radarRange 100 an offset of (150, 0, 150) is kept, because the Y gap is 0.
        /// </summary>
        public void ChooseTarget(List<EnemyShip> otherShips)
        {
            if (targetBehavior == TargetingBehavior.Nearest)
            {
                for (int i = otherShips.Count - 1; i >= 0; i--)
                {
                    // The same cull is repeated for each behaviour before it picks a target.
                    if (Math.Abs(otherShips[i].pos.X - pos.X) > radarRange && Math.Abs(otherShips[i].pos.Y - pos.Y) > radarRange && Math.Abs(otherShips[i].pos.Z - pos.Z) > radarRange)
                    {
                        otherShips.Remove(otherShips[i]);
                    }
                }

                // A ship qualifies only if its mean axis gap is below radarRange.
                float closest = radarRange;
                foreach (EnemyShip e in otherShips)
                {
                    Vector3 temp = e.pos - pos;
                    // Nearest uses the mean of the axis gaps, whichever side they lie on.
                    if ((Math.Abs(temp.X) + Math.Abs(temp.Y) + Math.Abs(temp.Z)) / 3 < closest)
                    {
                        closest = (Math.Abs(temp.X) + Math.Abs(temp.Y) + Math.Abs(temp.Z)) / 3;
                        currentTarget = e;
                    }
                }
            }
            else if (targetBehavior == TargetingBehavior.Strongest)
            {
                for (int i = otherShips.Count - 1; i >= 0; i--)
                {
                    if (Math.Abs(otherShips[i].pos.X - pos.X) > radarRange && Math.Abs(otherShips[i].pos.Y - pos.Y) > radarRange && Math.Abs(otherShips[i].pos.Z - pos.Z) > radarRange)
                    {
                        otherShips.Remove(otherShips[i]);
                    }
                }

                // The strength score (shields + armor) / 2 uses integer division. Ties keep the
                // earlier ship, and a score of 0 can never win.
                float strongest = 0;
                foreach (EnemyShip e in otherShips)
                {
                    if ((e.shields + e.armor) / 2 > strongest)
                    {
                        strongest = (e.shields + e.armor) / 2;
                        currentTarget = e;
                    }
                }
            }
            else if (targetBehavior == TargetingBehavior.Weakest)
            {
                for (int i = otherShips.Count - 1; i >= 0; i--)
                {
                    if (Math.Abs(otherShips[i].pos.X - pos.X) > radarRange && Math.Abs(otherShips[i].pos.Y - pos.Y) > radarRange && Math.Abs(otherShips[i].pos.Z - pos.Z) > radarRange)
                    {
                        otherShips.Remove(otherShips[i]);
                    }
                }

                // Ships scoring 10000 or more are never picked as weakest.
                float weakest = 10000;
                foreach (EnemyShip e in otherShips)
                {
                    if ((e.shields + e.armor) / 2 < weakest)
                    {
                        weakest = (e.shields + e.armor) / 2;
                        currentTarget = e;
                    }
                }
            }
        }

        /// <summary>
        /// Same rules for a hostile ship choosing among allies and the player. The player is
        /// compared last and wins only with a strictly better score. The radar cull is not applied
        /// to the player.
        /// </summary>
        public void ChooseTarget(Ship player, List<FriendlyShip> otherShips)
        {
            if (targetBehavior == TargetingBehavior.Nearest)
            {
                for (int i = otherShips.Count - 1; i >= 0; i--)
                {
                    if (Math.Abs(otherShips[i].pos.X - pos.X) > radarRange && Math.Abs(otherShips[i].pos.Y - pos.Y) > radarRange && Math.Abs(otherShips[i].pos.Z - pos.Z) > radarRange)
                    {
                        otherShips.Remove(otherShips[i]);
                    }
                }

                float closest = radarRange;
                foreach (FriendlyShip f in otherShips)
                {
                    Vector3 temp = f.pos - pos;
                    if ((Math.Abs(temp.X) + Math.Abs(temp.Y) + Math.Abs(temp.Z)) / 3 < closest)
                    {
                        closest = (Math.Abs(temp.X) + Math.Abs(temp.Y) + Math.Abs(temp.Z)) / 3;
                        currentTarget = f;
                    }
                }
                // The player must also beat the threshold that started at radarRange or any ally's
                // score, so a far-off player is not picked as nearest.
                Vector3 temp2 = player.pos - pos;
                if ((Math.Abs(temp2.X) + Math.Abs(temp2.Y) + Math.Abs(temp2.Z)) / 3 < closest)
                {
                    currentTarget = player;
                }
            }
            else if (targetBehavior == TargetingBehavior.Strongest)
            {
                for (int i = otherShips.Count - 1; i >= 0; i--)
                {
                    if (Math.Abs(otherShips[i].pos.X - pos.X) > radarRange && Math.Abs(otherShips[i].pos.Y - pos.Y) > radarRange && Math.Abs(otherShips[i].pos.Z - pos.Z) > radarRange)
                    {
                        otherShips.Remove(otherShips[i]);
                    }
                }

                float strongest = 0;
                foreach (FriendlyShip f in otherShips)
                {
                    if ((f.shields + f.armor) / 2 > strongest)
                    {
                        strongest = (f.shields + f.armor) / 2;
                        currentTarget = f;
                    }
                }

                // An ally with an equal score keeps the target over the player.
                if ((player.shields + player.armor) / 2 > strongest)
                {
                    currentTarget = player;
                }
            }
            else if (targetBehavior == TargetingBehavior.Weakest)
            {
                for (int i = otherShips.Count - 1; i >= 0; i--)
                {
                    if (Math.Abs(otherShips[i].pos.X - pos.X) > radarRange && Math.Abs(otherShips[i].pos.Y - pos.Y) > radarRange && Math.Abs(otherShips[i].pos.Z - pos.Z) > radarRange)
                    {
                        otherShips.Remove(otherShips[i]);
                    }
                }

                float weakest = 10000;
                foreach (FriendlyShip f in otherShips)
                {
                    if ((f.shields + f.armor) / 2 < weakest)
                    {
                        weakest = (f.shields + f.armor) / 2;
                        currentTarget = f;
                    }
                }

                // The player also has to score below 10000 to be chosen as weakest.
                if ((player.shields + player.armor) / 2 < weakest)
                {
                    currentTarget = player;
                }
            }
        }

        /// <summary>
        /// Returns the rotation that turns direction onto the unit vector from ArrowPosition to
        /// TargetPosition. Acos of the dot product gives the right angle only when direction has
        /// unit length, as Vector3.Forward does.
        /// </summary>
        public static Quaternion PointToTarget(Vector3 ArrowPosition, Vector3 TargetPosition, Vector3 direction)
        {
            Vector3 normal = TargetPosition - ArrowPosition;
            Vector3 forward = direction;
            normal.Normalize();
            // Acos of the dot product gives an angle between 0 and π.
            float angle = (float)Math.Acos(Vector3.Dot(normal, forward));
            // The rotation axis is perpendicular to both vectors. Matching positions, or a target
            // exactly along or against direction, leave the axis undefined, because the cross
            // product then has zero length.
            Vector3 cross = Vector3.Cross(forward, normal);
            cross.Normalize();
            return Quaternion.CreateFromAxisAngle(cross, angle);
        }

        /// <summary>
        /// Turns the offset to the target about Y by rot.Y and returns its negated X. The camera
        /// argument is not read.
        /// </summary>
        public float GetRadarX(Ship target, Camera camera)
        {
            Vector3 offset = target.pos - pos;
            // Only rot.Y matters here; the other rotation fields do not affect the radar offset.
            offset = Vector3.Transform(offset, Matrix.CreateRotationY(this.rot.Y));
            return -offset.X;
        }

        public float GetRadarY(Ship target, Camera camera)
        {
            Vector3 offset = target.pos - pos;
            offset = Vector3.Transform(offset, Matrix.CreateRotationY(this.rot.Y));
            return -offset.Z;
        }

        /// <summary>
        /// DrawGrid uses this as the sprite scale for enemy blips.
        /// </summary>
        public float GetRadarDepth(Ship target, Camera camera)
        {
            return 1f;
        }

        /// <summary>
        /// Adds each equipped ability's fractions onto the ship's stats, so running it twice
        /// compounds. Call RestoreStats first. Defence raises the maximum armor and shields. xpUp
        /// and cpUp are the sums of the equipped abilities' bonuses.
        /// </summary>
        public void UpdateSupports(List<SupportAbility> abilities)
        {
            // The totals restart at 0, so they reflect only the abilities equipped in this pass.
            xpUp = 0;
            cpUp = 0;
            foreach (SupportAbility s in abilities)
            {
                if (s.isEquipped)
                {
                    // Each equipped ability scales the value already raised by earlier ones in the
                    // same pass. For example, two abilities with thrustUp 0.1 take maxSpeed 100 to
                    // 110 and then 121.
                    maxSpeed += maxSpeed * s.thrustUp;
                    // Integer bonuses are truncated. For example, maxArmor 95 with defUp 0.1 gains
                    // 9 and becomes 104.
                    maxArmor += (int)(maxArmor * s.defUp);
                    maxShields += (int)(maxShields * s.defUp);
                    radarRange += (int)(radarRange * s.radarUp);
                    // Weapon bonuses raise maxAmmo but not ammo, so a weapon's extra capacity
                    // stays empty until something refills it.
                    foreach (Weapon w in weapons)
                    {
                        w.armorAttack += (int)(w.armorAttack * s.atkUp);
                        w.shieldAttack += (int)(w.shieldAttack * s.atkUp);
                        w.maxAmmo += (int)(w.maxAmmo * s.ammoUp);
                        // reloadUp scales reloadRate by the same rule as the other weapon stats.
                        w.reloadRate += (int)(w.reloadRate * s.reloadUp);
                        w.range += (int)(w.range * s.rangeUp);
                    }
                    // These sums feed the kill payouts in Update.
                    xpUp += s.xpUp;
                    cpUp += s.creditUp;
                }
            }
        }

        #endregion
    }
}
