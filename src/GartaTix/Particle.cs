/*
 * Models a short-lived moving object whose lifetime is elapsed milliseconds divided by
 * currentSpeed. One Update simply drifts by speed. The other thrusts along the particle's local +Z
 * axis, caps its speed and re-aims at a given position each frame, so the particle homes in. Draw
 * renders a caller-supplied model and texture at the particle's position and rotation, and the
 * static PointToTarget builds the aiming quaternion.
 */
using System;
using System.Linq;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;

namespace GartaTix
{
    public class Particle
    {
        public Vector3 pos;
        public Vector3 oldPos;
        public float topSpeed;
        public Vector3 rot;
        public float rotSpeed;
        public Vector3 speed;
        public BoundingSphere collision;
        public float aspectRatio;
        public int maxLife;
        public int currentLife;
        public bool isDone;
        /// <summary>
        /// Serves both as the lifetime divisor and, in the homing update, as the speed cap in units
        /// per frame; it must not be 0.
        /// </summary>
        public int currentSpeed;
        public float tracking;
        public Quaternion rotation;


        public Particle()
        {
            aspectRatio = Main.aspectRatio;
            currentLife = 0;
            maxLife = 1000;
            rotSpeed = 0;
            currentSpeed = 1;
        }

        public Particle(int range, int cSpeed, float track, Quaternion rot)
        {
            aspectRatio = Main.aspectRatio;
            maxLife = range;
            currentLife = 0;
            rotSpeed = 0;
            currentSpeed = cSpeed;
            tracking = track;
            rotation = rot;


        }

        public void Update (GameTime gametime)
        {
            currentLife += gametime.ElapsedGameTime.Milliseconds;
            // This is integer division: with maxLife 200 and currentSpeed 2, the particle is done
            // once currentLife reaches 402 ms.
            if (currentLife / currentSpeed > maxLife)
            {
                isDone = true;
            }
            pos += speed;

        }

        public void Update(GameTime gametime, Vector3 position)
        {
            currentLife += gametime.ElapsedGameTime.Milliseconds;
            if (currentLife / currentSpeed > maxLife)
            {
                isDone = true;
            }
            oldPos = pos;
            // Adds thrust of tracking * 0.05 along the local +Z axis; with tracking 0, speed
            // changes only through the damping below.
            speed += Vector3.Transform(new Vector3(0, 0, 1) * (tracking * 0.05f), Matrix.CreateFromQuaternion(rotation));
            pos += speed;
            topSpeed = Vector3.Distance(pos, oldPos);
            // If the particle moved more than currentSpeed units this frame, speed is cut by 15%,
            // so it settles near that cap rather than exactly at it.
            if (topSpeed > currentSpeed)
            {
                speed *= 0.85f;
            }
            
            // Re-aiming after the move points local +Z toward position, so the next frame's thrust
            // pushes toward it.
            rotation = PointToTarget(pos, position, Vector3.Backward);


        }

        public void Draw(Camera camera, Model model, Texture2D tex)
        {
            Matrix[] transforms = new Matrix[model.Bones.Count];
            model.CopyAbsoluteBoneTransformsTo(transforms);

            foreach (ModelMesh mesh in model.Meshes)
            {
                foreach (BasicEffect effect in mesh.Effects)
                {
                    effect.TextureEnabled = true;
                    effect.World = transforms[mesh.ParentBone.Index] * Matrix.CreateFromQuaternion(rotation) * Matrix.CreateTranslation(pos);
                    effect.View = camera.viewMatrix;
                    effect.Projection =
                    Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45.0f),
                    aspectRatio, 1.0f, 2000.0f);
                    effect.Texture = tex;
                }
                mesh.Draw();
            }
        }

        /// <summary>
        /// Returns the rotation that turns direction onto the line toward TargetPosition, taking
        /// the angle from the dot product and the axis from the cross product. For example,
        /// direction (0, 0, 1) with a target along +X gives angle π/2 about axis (0, 1, 0), which
        /// turns +Z onto +X. direction must be unit length for acos to give the true angle.
        /// </summary>
        public static Quaternion PointToTarget(Vector3 ArrowPosition, Vector3 TargetPosition, Vector3 direction)
        {


            // Vector that points to the target from the arrow:
            Vector3 Directionto = TargetPosition - ArrowPosition;
            // The default direction of the model:
            Vector3 ArrowModelsDirection = direction;

            // Normalize the direction to the target
            Directionto.Normalize();


            //find angle
            float angle = (float)Math.Acos(Vector3.Dot(Directionto, ArrowModelsDirection));

            //find axis
            Vector3 axis = Vector3.Cross(ArrowModelsDirection, Directionto);

            // normalize axis
            axis.Normalize();
            //Create quaternion
            Quaternion direction_quat = Quaternion.CreateFromAxisAngle(axis, angle);

            Matrix o = Matrix.CreateFromQuaternion(direction_quat) * Matrix.CreateTranslation(ArrowPosition);

            return direction_quat;
        }


    }
}
