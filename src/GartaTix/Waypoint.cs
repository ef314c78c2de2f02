/*
 * Tracks one navigation goal and draws its marker. A waypoint made from a position is reached when
 * the player comes within 64 units of it on every axis. One made from a ship follows that ship and
 * is reached when the ship's armor drops to 0 or below. Draw orients the marker with the player's
 * rotation and needs hullModel and hullTex already loaded, because the constructors set only their
 * path strings.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace GartaTix
{
    public class Waypoint
    {
        public Vector3 pos;
        /// <summary>
        /// Update only sets this to true, never back to false.
        /// </summary>
        public bool isReached;
        public Ship target;
        public Model hullModel;
        public string hullModelPath;
        public Texture2D hullTex;
        public string hullTexPath;
        public float aspectRatio;

        /// <summary>
        /// Sets no model paths or target, so pos starts at the zero vector and target is null.
        /// </summary>
        public Waypoint()
        {
            aspectRatio = Main.aspectRatio;
        }

        public Waypoint(Vector3 position)
        {
            hullModelPath = "BigBlip";
            hullTexPath = "BlueBlip";
            aspectRatio = Main.aspectRatio;
            pos = position;
            target = null;
        }

        public Waypoint(Ship anchor)
        {
            hullModelPath = "BigBlip";
            hullTexPath = "BlueBlip";
            aspectRatio = Main.aspectRatio;
            pos = anchor.pos;
            target = anchor;
        }

        public void Update(Ship player)
        {
            
                if (target == null)
                {
                    Vector3 offset = player.pos - pos;
                    // This is a box test, not a distance: an offset of (50, 10, -63) counts as
                    // reached, while (65, 0, 0) does not.
                    if (Math.Abs(offset.X) < 64 && Math.Abs(offset.Y) < 64 && Math.Abs(offset.Z) < 64)
                    {
                        isReached = true;
                    }
                }
                if (target != null)
                {
                    // The marker copies the target's position on every update, so it moves with
                    // the ship; Update must run before Draw for the marker to match the ship's
                    // current position.
                    pos = target.pos;
                    if (target.armor <= 0)
                    {
                        isReached = true;
                    }
                }
                
            
                
                

            
        }

        public void Draw(Camera camera, Ship player)
        {
            if (target == null)
            {
                Matrix[] transforms = new Matrix[hullModel.Bones.Count];
                hullModel.CopyAbsoluteBoneTransformsTo(transforms);


                foreach (ModelMesh mesh in hullModel.Meshes)
                {
                    foreach (BasicEffect effect in mesh.Effects)
                    {
                        effect.TextureEnabled = true;
                        // The player's rotation turns the marker the same way as the player's
                        // ship.
                        effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(player.rotation) * Matrix.CreateTranslation(pos);
                        effect.View = camera.viewMatrix;
                        effect.Projection =
                        Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f),
                        Main.aspectRatio, 1.0f, 2000.0f);
                        effect.Texture = hullTex;
                    }
                    mesh.Draw();
                }
            }
            if (target != null)
            {
                // Lifts the marker 32 units along the target's rotated up axis, so it sits above
                // the ship however the ship is turned.
                Vector3 point = Vector3.Transform(new Vector3(0, 32, 0), target.rotation);
                Matrix[] transforms = new Matrix[hullModel.Bones.Count];
                hullModel.CopyAbsoluteBoneTransformsTo(transforms);


                foreach (ModelMesh mesh in hullModel.Meshes)
                {
                    foreach (BasicEffect effect in mesh.Effects)
                    {
                        effect.TextureEnabled = true;
                        effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(player.rotation) * Matrix.CreateTranslation(pos + point);
                        effect.View = camera.viewMatrix;
                        effect.Projection =
                        Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f),
                        Main.aspectRatio, 1.0f, 2000.0f);
                        effect.Texture = hullTex;
                    }
                    mesh.Draw();
                }
            }
        }
    }
}
