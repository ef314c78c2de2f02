/*
 * Represents a drifting, tumbling piece of debris built on Ship. Each constructor sets model and
 * texture paths, random pitch and roll rates, a scale, armor and a collision sphere, either from a
 * row of a tab-separated debris table or from arguments. Update spins the object by those rates,
 * moves it by a decaying velocity and rebuilds the sphere at the new position. Draw renders the
 * model with the same rotation, scale and position.
 */
using System;
using System.IO;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using TEA;

namespace GartaTix
{
    public class Debris : Ship
    {
        public float scale;
        public float pitchSpeed;
        public float rollSpeed;
        public Vector3 speed;

        public Debris()
        {
        }

        /// <summary>
        /// Skips the header row, then reads rows until column 0 equals filename; if none matches,
        /// ReadLine returns null at the end and Split throws. Column 1 is the model path, 2 the
        /// texture path, 3 base armor and 4 collision size.
        /// </summary>
        public Debris(string filename, Random rand, Vector3 position)
        {
            aspectRatio = Main.aspectRatio;
            pos = position;
            using StreamReader read = new StreamReader("Data/Database/Debris.txt");
            read.ReadLine();
            string[] line = read.ReadLine().Split('\t');
            while (line[0] != filename)
                line = read.ReadLine().Split('\t');

            hullModelPath = line[1];
            hullTexPath = line[2];
            // NextDouble is in [0,1), so dividing by 20 and subtracting .025 gives a spin rate in
            // [-0.025, 0.025) radians per update, in either direction.
            pitchSpeed = (float)rand.NextDouble() / 20 - .025f;
            rollSpeed = (float)rand.NextDouble() / 20 - .025f;
            // Scale falls in [1,3), and armor and collision radius both grow with it; base armor
            // 100 at scale 1.5 gives maxArmor 150.
            scale = (float)rand.NextDouble() * 2 + 1;
            maxArmor = (int)(int.Parse(line[3]) * scale);
            armor = maxArmor;
            collisionSize = int.Parse(line[4]);
            collision = new BoundingSphere(pos, collisionSize * scale);
            rotation = Quaternion.Identity;
            read.Close();
            speed = Vector3.Zero;
        }

        public Debris(int hp, string model, string tex, Vector3 position, Random rand, int size)
        {
            aspectRatio = Main.aspectRatio;
            pos = position;
            hullModelPath = model;
            hullTexPath = tex;
            pitchSpeed = (float)rand.NextDouble() / 20 - .025f;
            rollSpeed = (float)rand.NextDouble() / 20 - .025f;
            scale = (float)rand.NextDouble() * 2 + 1;
            maxArmor = (int)(hp * scale);
            armor = maxArmor;
            collisionSize = size;
            collision = new BoundingSphere(pos, collisionSize * scale);
            rotation = Quaternion.Identity;
            speed = Vector3.Zero;
        }

        /// <summary>
        /// Here the caller fixes the scale and hp is used unscaled, though the collision radius is
        /// still size times scale.
        /// </summary>
        public Debris(int hp, string model, string tex, Vector3 position, Random rand, int size, float newScale)
        {
            aspectRatio = Main.aspectRatio;
            pos = position;
            hullModelPath = model;
            hullTexPath = tex;
            pitchSpeed = (float)rand.NextDouble() / 20 - .025f;
            rollSpeed = (float)rand.NextDouble() / 20 - .025f;
            scale = newScale;
            maxArmor = hp;
            armor = maxArmor;
            collisionSize = size;
            collision = new BoundingSphere(pos, collisionSize * scale);
            rotation = Quaternion.Identity;
            speed = Vector3.Zero;
        }

        public void Update()
        {
            roll = rollSpeed;
            pitch = pitchSpeed;
            Quaternion quat = Quaternion.CreateFromAxisAngle(new Vector3(0, 0, -1), roll) * Quaternion.CreateFromAxisAngle(new Vector3(1, 0, 0), pitch);
            rotation *= quat;
            // Velocity loses 1% per update, and any component within 0.1 of zero snaps to 0, so a
            // push of 0.2 along X decays for about 69 updates and then stops outright.
            speed *= new Vector3(.99f, .99f, .99f);
            if (speed.X <= .1f && speed.X >= -.1f)
                speed.X = 0;
            if (speed.Y <= .1f && speed.Y >= -.1f)
                speed.Y = 0;
            if (speed.Z <= .1f && speed.Z >= -.1f)
                speed.Z = 0;

            oldPos = pos;
            pos += speed;
            currentSpeed = Vector3.Distance(oldPos, pos);
            // BoundingSphere is a struct, so it is rebuilt here to follow pos.
            collision = new BoundingSphere(pos, collisionSize * scale);
        }

        public void Draw(Camera camera, Ship player)
        {
            // The constructors only store model and texture paths, so hullModel and hullTex must
            // be loaded before the first Draw.
            Matrix[] transforms = new Matrix[hullModel.Bones.Count];
            hullModel.CopyAbsoluteBoneTransformsTo(transforms);

            foreach (ModelMesh mesh in hullModel.Meshes)
            {
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    // The scale sits between rotation and translation, so the mesh is scaled about
                    // its own origin before being placed at pos.
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateScale(scale) * Matrix.CreateTranslation(pos);
                    effect.View = camera.viewMatrix;
                    effect.Projection = Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f), aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = hullTex;
                    effect.Alpha = 1.0f;
                }
                mesh.Draw();
            }
        }
    }
}
