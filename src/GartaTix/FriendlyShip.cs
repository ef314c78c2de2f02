/*
 * Defines an allied computer-controlled ship. Its stats and asset paths come from a tab-separated
 * ship table, and each frame it picks a behaviour state, steers, thrusts and fires, then draws
 * itself. The constructor finds the row whose first column matches the given name and copies the
 * columns into inherited fields. Update counts down three millisecond timers. Every 2000 ms it may
 * roll a new state; it also forces fleeing or following depending on damage and nearby enemies. It
 * then turns toward currentTarget, moves, and emits thrust particles. Draw renders the hull, the
 * particles, the shield when hit, and the weapons.
 */
using System;
using System.Collections.Generic;
using System.Linq;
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
    public class FriendlyShip : Ship
    {
        /// <summary>
        /// Defaults to Waiting, the first enum value, until Update picks another state.
        /// </summary>
        public CurrentState currentState;
        /// <summary>
        /// Milliseconds until the next random state roll, clamped at 0.
        /// </summary>
        public int tacticTimer;
        /// <summary>
        /// Multiplies the draw scale and collision radius; Update sets it to 2 for bosses.
        /// </summary>
        public float scale = 1;

        public bool isBoss;
        /// <summary>
        /// Rolled 0–3 when evading; 0 and 3 pass Vector3.Right to PointToTarget, 1 and 2 pass
        /// Vector3.Left.
        /// </summary>
        public int evadeType;
        public Matrix world;
        public Quaternion targetRotation;

        public enum CurrentState { Waiting, Attacking, Evading, Fleeing, Following };

        public FriendlyShip()
        {
        }

        public FriendlyShip(string filename)
        {
            aspectRatio = Main.aspectRatio;
            using StreamReader input = new StreamReader("Data/Database/Ships.txt");

            // Skips the header row.
            input.ReadLine();
            string[] values = input.ReadLine().Split('\t');
            // Scans rows until column 0 equals filename. With no match, ReadLine returns null at
            // end of file and Split throws NullReferenceException.
            while (values[0] != filename)
            {
                values = input.ReadLine().Split('\t');
            }

            name = values[0];
            hullTexPath = values[1];
            hullModelPath = values[2];
            shieldTexPath = values[3];
            shieldModelPath = values[4];
            thrustTexPath = values[5];
            thrustModelPath = values[6];
            gridModelPath = values[7];
            gridTexPath = values[8];
            barTexPath = values[9];

            // Weapon names are '#'-separated in column 10, and each one builds its own Weapon.
            string[] weps = values[10].Split('#');
            foreach (string wep in weps)
            {
                weapons.Add(new Weapon(wep));
            }

            // InvariantCulture makes '.' the decimal separator whatever the machine locale is.
            turnSpeed = float.Parse(values[11], System.Globalization.CultureInfo.InvariantCulture);
            maxSpeed = float.Parse(values[12], System.Globalization.CultureInfo.InvariantCulture);
            accel = float.Parse(values[13], System.Globalization.CultureInfo.InvariantCulture);
            radarRange = Int32.Parse(values[14]);

            maxArmor = Int32.Parse(values[15]);
            armor = maxArmor;
            maxShields = Int32.Parse(values[16]);
            shields = maxShields;

            shieldRegenRate = Int32.Parse(values[17]);
            shieldRegenDownTime = Int32.Parse(values[18]);
            price = Int32.Parse(values[19]);
            reward = Int32.Parse(values[20]);
            xp = Int32.Parse(values[21]);
            descriptions = values[22].Split('#');

            input.Close();
            rotation = Quaternion.Identity;

            thrusts = new List<Particle>();
            percentChange = 0.1f;
        }

        public void Update(GameTime gametime, Camera camera, Ship player, List<EnemyShip> otherShips, Random rand, Vector3 size, GraphicsDevice device, TEA.Sound sound)
        {
            // All three timers count down by the frame's elapsed milliseconds and clamp at 0, so
            // the equality checks below fire reliably.
            tacticTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (tacticTimer <= 0)
            {
                tacticTimer = 0;
            }

            shieldTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (shieldTimer <= 0) { shieldTimer = 0; }

            thrustTimer -= gametime.ElapsedGameTime.Milliseconds;
            if (thrustTimer <= 0) { thrustTimer = 0; }

            // The nearby test is a per-axis box, not a sphere. With radarRange 100, an enemy
            // offset (90,90,90) counts as nearby even though its straight-line distance is about
            // 156.
            bool isEnemyNearby = false;
            foreach (EnemyShip ship in otherShips)
            {
                Vector3 offset = this.pos - ship.pos;
                if (Math.Abs(offset.X) < radarRange && Math.Abs(offset.Y) < radarRange && Math.Abs(offset.Z) < radarRange)
                {
                    isEnemyNearby = true;
                }
            }

            if (tacticTimer == 0)
            {
                tacticTimer = 2000;
                // rand.Next(4) yields 0–3 and only 0 and 1 have cases. Half the time the state
                // therefore stays as it is for another 2000 ms, though selectedWeapon is still
                // re-rolled.
                switch (rand.Next(4))
                {
                    case 0:
                        currentState = CurrentState.Attacking;
                        if (pilot != null)
                        {
                            pilot.Talk(pilot.lockOnSounds, rand, sound);
                        }
                        currentTarget = null;
                        // currentTarget is cleared first so a null after ChooseTarget means no
                        // target was found; the ship then falls back to following the player.
                        ChooseTarget(otherShips);
                        if (currentTarget == null)
                        {
                            currentTarget = player;
                            currentState = CurrentState.Following;
                        }
                        break;
                    case 1:
                        currentState = CurrentState.Evading;
                        evadeType = rand.Next(4);
                        currentTarget = null;
                        ChooseTarget(otherShips);
                        if (currentTarget == null)
                        {
                            currentTarget = player;
                            currentState = CurrentState.Following;
                        }
                        break;
                }
                selectedWeapon = rand.Next(weapons.Count);
            }

            // Integer division: with maxArmor 10 the flee threshold is armor below 2. A missing
            // nearby enemy overrides fleeing, and the net result is Following with the player as
            // target. Bosses skip both rules.
            if (currentState != CurrentState.Waiting && !isBoss)
            {
                if (armor < maxArmor / 4)
                {
                  currentState = CurrentState.Fleeing;
                }
                if (!isEnemyNearby)
                {
                    currentState = CurrentState.Waiting;
                    currentTarget = player;
                    currentState = CurrentState.Following;
                }
            }

            // Waiting is reached only before any roll has left it. Waiting ships halve their speed
            // every frame and switch to attacking or evading once an enemy is nearby.
            if (currentState == CurrentState.Waiting)
            {
                if (isEnemyNearby)
                {
                    switch (rand.Next(2))
                    {
                        case 0:
                            currentState = CurrentState.Attacking;
                            currentTarget = null;
                            ChooseTarget(otherShips);
                            if (currentTarget == null)
                            {
                                currentTarget = player;
                                currentState = CurrentState.Following;
                            }
                            break;
                        case 1:
                            currentState = CurrentState.Evading;
                            evadeType = rand.Next(4);
                            currentTarget = null;
                            ChooseTarget(otherShips);
                            if (currentTarget == null)
                            {
                                currentTarget = player;
                                currentState = CurrentState.Following;
                            }
                            break;
                    }

                }
                speed *= new Vector3(0.5f, 0.5f, 0.5f);
            }

            switch (currentState)
            {
                case CurrentState.Attacking:
                case CurrentState.Following:
                    // Vector3.Backward is (0,0,1), the same local +Z axis the thrust below pushes
                    // along. Fleeing passes Forward (0,0,-1) instead.
                    targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Backward);
                    if (currentState == CurrentState.Attacking)
                    {
                        // Fires only when the reload timer is exactly 0.
                        if (weapons[selectedWeapon].reloadTimer == 0)
                        {
                            weapons[selectedWeapon].Fire(camera, device, this);
                            sound.PlaySfx(weapons[selectedWeapon].fireSound);
                        }
                    }
                    break;
                case CurrentState.Evading:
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
                    break;
                case CurrentState.Fleeing:
                    targetRotation = PointToTarget(pos, currentTarget.pos, Vector3.Forward);
                    break;
            }
            // Every non-Waiting state reads currentTarget.pos here, so each path into these states
            // sets currentTarget first.
            if (currentState == CurrentState.Attacking || currentState == CurrentState.Evading || currentState == CurrentState.Fleeing || currentState == CurrentState.Following)
            {
                // turnSpeed is the blend fraction per frame; at 0.1 the rotation closes a tenth of
                // the remaining gap each update.
                rotation = Quaternion.Lerp(rotation, targetRotation, turnSpeed);

                // This check uses Euclidean distance, unlike the box test above. A target beyond
                // radarRange makes the ship brake instead of chase.
                if (Vector3.Distance(pos, currentTarget.pos) <= radarRange)
                {
                    if (currentState == CurrentState.Attacking || currentState == CurrentState.Following)
                    {
                        // Attackers and followers stop accelerating within 120 units and halve
                        // their speed each frame, so a speed of 8 drops to 4, then 2.
                        if (Vector3.Distance(pos, currentTarget.pos) >= 120)
                        {
                            speed += Vector3.Transform(new Vector3(0, 0, 1) * accel, Matrix.CreateFromQuaternion(rotation));
                        }
                        else
                        {
                            speed *= new Vector3(0.5f, 0.5f, 0.5f);
                        }
                    }
                    else
                    {
                        speed += Vector3.Transform(new Vector3(0, 0, 1) * accel, Matrix.CreateFromQuaternion(rotation));
                    }
                }
                else
                {
                    speed *= new Vector3(0.5f, 0.5f, 0.5f);
                }

                // At most one particle per 30 ms; at about 16 ms per frame that is roughly every
                // second frame.
                if (thrustTimer == 0)
                {
                    thrusts.Add(new Particle(200, 2, 0, rotation));
                    thrusts[thrusts.Count - 1].pos = pos;
                    // Adds a random vertical jitter of 0–1.
                    thrusts[thrusts.Count - 1].pos.Y += (float)rand.NextDouble();
                    // A lateral velocity of −0.5 to 0.5 and −2 on local Z is rotated into world
                    // space, so particles trail opposite the +Z thrust direction.
                    thrusts[thrusts.Count - 1].speed = Vector3.Transform(new Vector3((float)rand.NextDouble() * 1 - 0.5f, 0, -2), Matrix.CreateFromQuaternion(rotation));
                    thrustTimer = 30;
                }
                AdjustSpeed(1);
            }
            CapPos(size);
            
            // currentSpeed is the length of this frame's move, which equals speed's length.
            oldPos = pos;
            pos += speed;
            currentSpeed = Vector3.Distance(oldPos, pos);

            if (isBoss)
            {
                scale = 2;
            }
            // The radius is 16 units, or 32 for a boss.
            collision = new BoundingSphere(pos, 16 * scale);

            foreach (Weapon wep in weapons)
            {
                wep.Update(gametime);
            }

            foreach (Particle thrust in thrusts)
            {
                thrust.Update(gametime);
            }

            // Iterates backwards so removing an element does not skip the next one.
            for (int i = thrusts.Count - 1; i >= 0; i--)
            {
                if (thrusts[i].isDone)
                {
                    thrusts.Remove(thrusts[i]);
                }
            }
            // The shield stays flagged as hit until shieldTimer runs out; Draw uses this flag to
            // show the shield model.
            if (shieldTimer == 0) { isCollided = false; }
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
                    // Order is bone, then rotation, then uniform scale, then translation, so the
                    // model rotates and scales about its own origin before being placed at pos.
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateScale(scale) * Matrix.CreateTranslation(pos);
                    effect.View = camera.viewMatrix;
                    // A 45° field of view with near plane 1 and far plane 2000, so anything
                    // farther than 2000 units is clipped.
                    effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45), aspectRatio, 1, 2000);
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
                        // Particles are only translated, without the ship's rotation or scale.
                        effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateTranslation(thrust.pos);
                        effect.View = camera.viewMatrix;
                        effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45), aspectRatio, 1, 2000);
                        effect.Texture = thrustTex;
                    }
                    mesh.Draw();
                }
            }
            // Drawn only while the hit flag is set and shields remain, using the same world
            // transform as the hull.
            if (isCollided && shields > 0)
            {
                transforms = new Matrix[shieldModel.Bones.Count];
                shieldModel.CopyAbsoluteBoneTransformsTo(transforms);
                foreach (ModelMesh mesh in shieldModel.Meshes)
                {
                    foreach (BasicEffect effect in mesh.Effects)
                    {
                        effect.TextureEnabled = true;
                        effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateScale(scale) * Matrix.CreateTranslation(pos);
                        effect.View = camera.viewMatrix;
                        effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45), aspectRatio, 1, 2000);
                        effect.Texture = shieldTex;
                    }
                    mesh.Draw();
                }
            }

            // Weapons draw after the ship, each given the camera and the player.
            foreach (Weapon wep in weapons)
            {
                wep.Draw(camera, player);
            }
        }
    }
}
