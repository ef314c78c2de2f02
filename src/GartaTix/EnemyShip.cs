/*
 * Loads one enemy ship's stats from a tab-separated ship table and then runs its per-frame
 * behaviour. A timer-driven choice between waiting, attacking, evading and fleeing sets a rotation
 * to turn toward. The ship thrusts along its local +Z axis, fires its selected weapon and trails
 * thrust particles. Update advances timers, state, motion, the collision sphere, weapons and
 * particles in that order. Draw then renders the hull, each thrust particle, the shield bubble
 * after a hit and the weapons from that state. Position, speed, rotation, weapons and the stat
 * fields are inherited from Ship.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;
using System.IO;
using TEA;

namespace GartaTix
{
    public class EnemyShip : Ship
    {
        public EnemyShip()
        {

        }

        /// <summary>
        /// Scans Ships.txt for the row whose first column equals filename; that row needs at least
        /// 23 tab-separated columns in the order read below.
        /// </summary>
        public EnemyShip(string filename)
        {

            aspectRatio = Main.aspectRatio;

            using StreamReader shipDataFile = new StreamReader(@"Data/Database/Ships.txt");
            // The first line is a header and is skipped before matching begins.
            shipDataFile.ReadLine();
            string[] shipData = shipDataFile.ReadLine().Split('\t');
            while (shipData[0] != filename)
            {
                 shipData = shipDataFile.ReadLine().Split('\t');
            }
            name = shipData[0];
            hullTexPath = shipData[1];
            hullModelPath = shipData[2];
            shieldTexPath = shipData[3];
            shieldModelPath = shipData[4];
            thrustTexPath = shipData[5];
            thrustModelPath = shipData[6];
            gridModelPath = shipData[7];
            gridTexPath = shipData[8];
            barTexPath = shipData[9];
            // Column 10 holds weapon names joined by '#', so a value like A#B adds two Weapon
            // objects in that order.
            string[] ws = shipData[10].Split('#');
            foreach (string wType in ws)
            {
                weapons.Add(new Weapon(wType));
            }
            // Floats use the invariant culture, so a '.' decimal point parses the same on every
            // locale; the int columns use the current culture.
            turnSpeed = float.Parse(shipData[11], System.Globalization.CultureInfo.InvariantCulture);
            maxSpeed = float.Parse(shipData[12], System.Globalization.CultureInfo.InvariantCulture);
            accel = float.Parse(shipData[13], System.Globalization.CultureInfo.InvariantCulture);
            radarRange = int.Parse(shipData[14]);
            maxArmor = int.Parse(shipData[15]);
            // Armor and shields start at their maximums.
            armor = maxArmor;
            maxShields = int.Parse(shipData[16]);
            shields = maxShields;
            shieldRegenRate = int.Parse(shipData[17]);
            shieldRegenDownTime = int.Parse(shipData[18]);
            price = int.Parse(shipData[19]);
            reward = int.Parse(shipData[20]);
            xp = int.Parse(shipData[21]);
            descriptions = shipData[22].Split('#');
            
            
            shipDataFile.Close();
            rotation = Quaternion.Identity;
            thrusts = new List<Particle>();
            percentChange = 0.1f;

        }

        /// <summary>
        /// Waiting slows the ship until the player is in radar range; Attacking aims and fires;
        /// Evading steers with a sideways base axis; Fleeing steers with the axis opposite to
        /// Attacking.
        /// </summary>
        public enum CurrentState { Waiting, Attacking, Evading, Fleeing };
        public CurrentState currentState;
        /// <summary>
        /// Milliseconds until the next random tactic choice; it counts down in Update and is
        /// refilled to 2000.
        /// </summary>
        public int tacticTimer;
        public bool isBoss;
        public float scale = 1;
        /// <summary>
        /// Picks the side used while evading: 0 and 3 steer with Vector3.Right, and 1 and 2 steer
        /// with Vector3.Left.
        /// </summary>
        public int evadeType;
        public Matrix world;
        public Quaternion targetRotation;

        public void Update(GameTime gametime, Camera camera, Ship player, List<FriendlyShip> otherShips, Random rand, Vector3 size, GraphicsDevice device, Sound sound)
        {
            // Each timer drops by the frame's elapsed milliseconds and is clamped at 0. A timer at
            // 10 after a 16 ms frame reads 0 rather than -6, so the == 0 checks below still fire.
            tacticTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (tacticTimer <= 0)
            {
                tacticTimer = 0;
            }
            shieldTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (shieldTimer <= 0)
            {
                shieldTimer = 0;
            }
            thrustTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (thrustTimer <= 0)
            {
                thrustTimer = 0;
            }

            // The offset from the player feeds only the radar-box tests; the steering below uses
            // currentTarget instead.
            Vector3 diff = pos - player.pos;

            // Every 2000 ms, rand.Next(4) picks 0 to 3. A 0 starts attacking, a 1 starts evading
            // on a random side, and a 2 or 3 keeps the current state, so half the rolls change
            // only the selected weapon.
            if (tacticTimer == 0)
            {
                tacticTimer = 2000;
                int choose = rand.Next(4);
                if (choose == 0)
                {
                    currentState = CurrentState.Attacking;
                    ChooseTarget(player, otherShips);
                    if (pilot != null)
                    {
                        pilot.Talk(pilot.lockOnSounds, rand, sound);
                    }
                }
                if (choose == 1)
                {
                    currentState = CurrentState.Evading;
                    evadeType = rand.Next(4);
                    ChooseTarget(player, otherShips);
                }
                

                // A new weapon index is drawn on every roll, whatever state results.
                selectedWeapon = rand.Next(weapons.Count);
            }
            // Bosses skip these checks, so these lines never switch them to Fleeing or Waiting.
            if (currentState != CurrentState.Waiting && !isBoss)
            {
                // maxArmor / 4 is integer division: with maxArmor 100 the ship flees once armor
                // falls to 24 or below.
                if (armor < maxArmor / 4)
                {
                    currentState = CurrentState.Fleeing;
                }
                // The radar test is a box, not a sphere: leaving the range on any single axis
                // sends the ship back to Waiting. This check runs after the armor check, so it
                // overrides Fleeing.
                if (Math.Abs(diff.X) > radarRange || Math.Abs(diff.Y) > radarRange || Math.Abs(diff.Z) > radarRange)
                {
                    currentState = CurrentState.Waiting;
                }
            }

            if (currentState == CurrentState.Waiting)
            {
                // An axis offset exactly equal to radarRange neither wakes a waiting ship here nor
                // sends an active one to Waiting above.
                if (Math.Abs(diff.X) < radarRange && Math.Abs(diff.Y) < radarRange && Math.Abs(diff.Z) < radarRange)
                {
                    int choose = rand.Next(2);
                    if (choose == 0)
                    {
                        currentState = CurrentState.Attacking;
                        ChooseTarget(player, otherShips);
                        if (pilot != null)
                        {
                            pilot.Talk(pilot.lockOnSounds, rand, sound);
                        }
                    }
                    if (choose == 1)
                    {
                        currentState = CurrentState.Evading;
                        evadeType = rand.Next(4);
                        ChooseTarget(player, otherShips);
                    }

                    
                }
                // Speed halves on every waiting frame, including the frame that wakes it, so (4,
                // 0, 0) becomes (2, 0, 0).
                speed *= new Vector3(0.5f);
            }
            if (currentState == CurrentState.Attacking)
            {
                // Vector3.Backward is (0, 0, 1), the local axis that the thrust below pushes
                // along.
                targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Backward);
                // The shot and its sound happen only when the selected weapon's reloadTimer is
                // exactly 0.
                if (weapons[selectedWeapon].reloadTimer == 0)
                {
                    weapons[selectedWeapon].Fire(camera, device, this);
                    sound.PlaySfx(weapons[selectedWeapon].fireSound);
                }

                
            }
            if (currentState == CurrentState.Evading)
            {
                if (evadeType == 0)
                {
                    targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Right);
                }
                if (evadeType == 1)
                {
                    targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Left);
                }
                if (evadeType == 2)
                {
                    targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Left);
                }
                if (evadeType == 3)
                {
                    targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Right);
                }
            }
            if (currentState == CurrentState.Fleeing)
            {
                // Fleeing uses Vector3.Forward, (0, 0, -1), the base axis opposite to attacking.
                targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Forward);
            }

            if (currentState != CurrentState.Waiting)
            {
                // Each frame moves turnSpeed of the way from the current rotation toward
                // targetRotation, so the turn is gradual rather than instant.
                rotation = Quaternion.Lerp(rotation, targetRotation, turnSpeed);
                if (currentState == CurrentState.Attacking)
                {
                    // Within 120 units of its target an attacker brakes instead of thrusting,
                    // easing speed toward zero by the accel fraction each frame.
                    if (Vector3.Distance(pos, currentTarget.pos) < 120)
                    {
                        speed = Vector3.Lerp(speed, Vector3.Zero, accel);
                    }
                    else
                    {
                        speed += Vector3.Transform(new Vector3(0, 0, 1) * accel, Matrix.CreateFromQuaternion(rotation));
                        if (thrustTimer == 0)
                        {

                            // A Particle(200, 2, ...) ends once currentLife / 2 exceeds 200, which
                            // is at 402 ms; thrustTimer = 30 limits spawning to one particle per
                            // 30 ms.
                            thrusts.Add(new Particle(200, 2, 0, rotation));
                            thrusts[thrusts.Count - 1].pos = pos;
                            thrusts[thrusts.Count - 1].pos.Y += (float)rand.NextDouble();
                            // The velocity is local (-1 to 1, 0, -2) rotated into world space, so
                            // the particle drifts out the back with sideways spread; the
                            // non-attacking branch halves that spread to -0.5 to 0.5.
                            thrusts[thrusts.Count - 1].speed = Vector3.Transform(new Vector3(((float)rand.NextDouble() * 2) - 1, 0, -2), Matrix.CreateFromQuaternion(rotation));
                            thrustTimer = 30;
                        }
                    }
                }
                else
                {
                    speed += Vector3.Transform(new Vector3(0, 0, 1) * accel, Matrix.CreateFromQuaternion(rotation));
                    if (thrustTimer == 0)
                    {

                        thrusts.Add(new Particle(200, 2, 0, rotation));
                        thrusts[thrusts.Count - 1].pos = pos;
                        thrusts[thrusts.Count - 1].pos.Y += (float)rand.NextDouble();
                        thrusts[thrusts.Count - 1].speed = Vector3.Transform(new Vector3(((float)rand.NextDouble() * 1) - .5f, 0, -2), Matrix.CreateFromQuaternion(rotation));
                        thrustTimer = 30;
                    }
                }
                AdjustSpeed(1);
            }
            
            
            // CapPos is applied to the position before this frame's move; currentSpeed then
            // records the distance actually travelled.
            CapPos(size);
            oldPos = pos;
            pos += speed;
            currentSpeed = Vector3.Distance(oldPos, pos);

            if (isBoss)
            {
                // Bosses use scale 1.5, which gives a collision radius of 24 instead of 16 and a
                // larger drawn hull and shield.
                scale = 1.5f;
            }
            collision = new BoundingSphere(pos, 16f * scale);

            foreach (Weapon weapon in weapons)
            {
                weapon.Update(gametime);
                // Each weapon is given this ship's current target every frame.
                weapon.target = currentTarget;
            }
                
            
            foreach (Particle thrust in thrusts)
            {
                thrust.Update(gametime);
            }
            // Removal walks backwards so that deleting an entry does not shift the entries still
            // to be checked.
            for (int i = thrusts.Count - 1; i >= 0; i--)
            {
                if (thrusts[i].isDone)
                {
                    thrusts.Remove(thrusts[i]);
                }
            }

            // isCollided gates the shield draw in Draw, so the bubble shows until shieldTimer has
            // counted down to 0.
            if (shieldTimer == 0)
            {
                isCollided = false;
            }
        }

        public void Draw(Camera camera, Ship player)
        {
            Matrix[] transforms = new Matrix[hullModel.Bones.Count];
            hullModel.CopyAbsoluteBoneTransformsTo(transforms);


            foreach (ModelMesh mesh in hullModel.Meshes)
            {
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    // The order is bone transform, rotation, scale, then translation: the model is
                    // turned and sized about its own origin before being placed at pos.
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateScale(scale) * Matrix.CreateTranslation(pos);
                    effect.View = camera.viewMatrix;
                    // A 45-degree field of view with near plane 1 and far plane 2000 clips
                    // anything farther than 2000 units from the camera.
                    effect.Projection =
                    Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f),
                    aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = hullTex;
                }
                mesh.Draw();
            }

            foreach (Particle thrust in thrusts)
            {
                transforms = new Matrix[thrustModel.Bones.Count];
                thrustModel.CopyAbsoluteBoneTransformsTo(transforms);

                foreach (ModelMesh mesh in thrustModel.Meshes)
                {
                    foreach (BasicEffect effect in mesh.Effects)
                    {
                        effect.TextureEnabled = true;
                        // Thrust particles are drawn unrotated and placed only at each particle's
                        // position.
                        effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateTranslation(thrust.pos);
                        effect.View = camera.viewMatrix;
                        effect.Projection =
                        Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f),
                        aspectRatio, 1.0f, 2000.0f);
                        effect.Texture = thrustTex;
                    }
                    mesh.Draw();
                }
            }
            // The shield bubble appears only after a hit and while shields remain.
            if (isCollided && shields > 0)
            {
                transforms = new Matrix[shieldModel.Bones.Count];
                shieldModel.CopyAbsoluteBoneTransformsTo(transforms);

                foreach (ModelMesh mesh in shieldModel.Meshes)
                {
                    foreach (BasicEffect effect in mesh.Effects)
                    {
                        effect.TextureEnabled = true;
                        // The shield is turned only by rot.Y about the vertical axis, not by the
                        // ship's quaternion rotation.
                        effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateRotationY(rot.Y) * Matrix.CreateScale(scale) * Matrix.CreateTranslation(pos);
                        effect.View = camera.viewMatrix;
                        effect.Projection =
                        Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f),
                        aspectRatio, 1.0f, 2000.0f);
                        effect.Texture = shieldTex;
                    }
                    mesh.Draw();
                }
            }

            foreach (Weapon weapon in weapons)
            {
                weapon.Draw(camera, player);
            }
        }

        
    }
}
