/*
 * Builds a rotating space station from one row of a tab-separated stations table, reusing Ship's
 * fields for models, textures, weapons, speed, armor and shields and adding a menu path, a sector
 * number and a second, larger sphere. Update spins the station about the vertical axis and
 * rebuilds both spheres at its position. Draw renders the hull with that rotation at its position,
 * without scaling.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using TEA;
using StarCross;

namespace GartaTix
{
    public class SpaceStation : Ship
    {
        public BoundingSphere eventCollision;
        public string menuPath;
        public int sector;

        public SpaceStation()
        {
        }

        /// <summary>
        /// Skips the header row, then reads until column 0 equals filename; a missing name makes
        /// ReadLine return null and Split throw. Columns 0 to 24 are all read, so a shorter row
        /// throws IndexOutOfRangeException.
        /// </summary>
        public SpaceStation(string filename)
        {
            aspectRatio = Main.aspectRatio;
            StreamReader read = new StreamReader("Data/Database/Stations.txt");
            read.ReadLine();
            string[] line = read.ReadLine().Split('\t');
            while(line[0] != filename)
                line = read.ReadLine().Split('\t');
            name = line[0];
            hullTexPath = line[1];
            hullModelPath = line[2];
            shieldTexPath = line[3];
            shieldModelPath = line[4];
            thrustTexPath = line[5];
            thrustModelPath = line[6];
            gridModelPath = line[7];
            gridTexPath = line[8];
            barTexPath = line[9];
            // Column 10 lists weapon names separated by '#', each becoming a Weapon.
            string[] weapons_temp = line[10].Split('#');
            foreach (string wep in weapons_temp)
                weapons.Add(new Weapon(wep));
            // Invariant culture keeps '.' as the decimal separator whatever the machine's locale.
            turnSpeed = float.Parse(line[11], System.Globalization.CultureInfo.InvariantCulture);
            maxSpeed = float.Parse(line[12], System.Globalization.CultureInfo.InvariantCulture);
            accel = float.Parse(line[13], System.Globalization.CultureInfo.InvariantCulture);
            radarRange = Int32.Parse(line[14], System.Globalization.CultureInfo.InvariantCulture);
            maxArmor = Int32.Parse(line[15], System.Globalization.CultureInfo.InvariantCulture);
            armor = maxArmor;
            maxShields = Int32.Parse(line[16], System.Globalization.CultureInfo.InvariantCulture);
            shields = maxShields;
            shieldRegenRate = int.Parse(line[17], System.Globalization.CultureInfo.InvariantCulture);
            shieldRegenDownTime = int.Parse(line[18], System.Globalization.CultureInfo.InvariantCulture);
            price = int.Parse(line[19]);
            pointValue = int.Parse(line[20], System.Globalization.CultureInfo.InvariantCulture);
            collisionSize = int.Parse(line[21], System.Globalization.CultureInfo.InvariantCulture);
            menuPath = line[22];
            sector = int.Parse(line[23], System.Globalization.CultureInfo.InvariantCulture);
            descriptions = line[24].Split('#');
            read.Close();
            rotation = Quaternion.Identity;
            thrusts = new List<Particle>();
            percentChange = .06f;
            level = 1;
        }

        public void Update(GameTime gametime)
        {
            // turnSpeed from the table is applied here as a constant spin, in radians per update,
            // about the -Y axis.
            Quaternion rot = Quaternion.CreateFromAxisAngle(new Vector3(0, -1, 0), turnSpeed);
            rotation *= rot;
            collision = new BoundingSphere(pos, collisionSize);
            // The event sphere is 1.4 times the collision radius, so a size of 100 gives 140 and
            // something can enter it before touching the hull.
            eventCollision = new BoundingSphere(pos, collisionSize * 1.4f);
        }

        public void Draw(Camera camera)
        {
            // The constructor only records model and texture paths, so hullModel and hullTex must
            // be loaded before this runs.
            Matrix[] transforms = new Matrix[hullModel.Bones.Count];
            hullModel.CopyAbsoluteBoneTransformsTo(transforms);

            foreach (ModelMesh mesh in hullModel.Meshes)
            {
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    // No scale matrix is applied, which matches the unscaled collision spheres.
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateTranslation(pos);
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
