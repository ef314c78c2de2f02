/*
 * Builds the view matrix that the draw code reads from camera.viewMatrix. It has three per-frame
 * modes: a chase view held at a fixed offset above and behind the player, a mission-start view
 * whose offset grows from zero on each call, and a fixed menu view turned by the rotation
 * quaternion. Whichever mode runs last before drawing sets the view. Two static helpers build a
 * yaw-pitch-roll rotation and a view matrix from it.
 */
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;

namespace GartaTix
{
    public class Camera
    {
        public Vector3 pos;
        public Vector3 staticPos;
        public Vector3 zoomPos;
        public Quaternion orientation;
        public Quaternion rotation;
        public Vector3 up;
        public Vector3 staticUp;
        public Matrix viewMatrix;
        public Vector3 ahead;

        public Camera()
        {
            staticPos = new Vector3(0, 350, 180);
            zoomPos = new Vector3(0, 0, 0);
            staticUp = Vector3.Up;
            rotation = Quaternion.Identity;
        }

        public void Update(Ship player)
        {
            KeyboardState keys = Keyboard.GetState();
            // staticPos is reset here because UpdateForMenu changes it to (0, 500, 200); without
            // this the chase offset would keep the menu value.
            staticPos = new Vector3(0, 350, 180);
            pos = staticPos + player.pos;
            up = staticUp;
            viewMatrix = Matrix.CreateLookAt(pos, player.pos, up);
        }

        public void UpdateBeginMission(Ship player)
        {
            up = staticUp;
            // Each call adds 1% of staticPos, so from zero the offset reaches (0, 350, 180) after
            // 100 calls and keeps growing if called again.
            zoomPos = zoomPos + (staticPos * 0.01f);
            pos = zoomPos + player.pos;
            viewMatrix = Matrix.CreateLookAt(pos, player.pos, up);
        }


        public void UpdateForMenu()
        {
            staticPos = new Vector3(0, 500, 200);
            pos = staticPos;
            up = Vector3.Transform(staticUp, Matrix.CreateFromQuaternion(rotation));
            // The look-at point is the position moved 10 units along -Z and then rotated, while
            // pos itself is not rotated; with an identity rotation the camera looks level toward
            // (0, 500, 190).
            ahead = Vector3.Transform((staticPos + new Vector3(0, 0, -10)), Matrix.CreateFromQuaternion(rotation));
            viewMatrix = Matrix.CreateLookAt(pos, ahead, up);
        }

        public static Quaternion CreateFromYawPitchRoll(Vector3 up, float yaw,
    Vector3 right, float pitch,
    Vector3 forward, float roll)
        {
            Quaternion qYawRight = Quaternion.CreateFromAxisAngle(up, yaw);
            qYawRight.Normalize();

            Quaternion qPitchForward = Quaternion.CreateFromAxisAngle(right, pitch);
            qPitchForward.Normalize();

            Quaternion qRollUp = Quaternion.CreateFromAxisAngle(forward, roll);
            qRollUp.Normalize();

            // Quaternion products do not commute, so swapping these factors gives a different
            // orientation.
            Quaternion q = (qYawRight * qPitchForward) * qRollUp;
            q.Normalize();

            return q;
        }

        public static Matrix GetViewMatrix(ref Vector3 position, ref Vector3 target,
    ref Vector3 up, float yaw, float pitch, float roll)
        {
            Vector3 forward = target - position;
            Vector3 right = Vector3.Cross(forward, up);

            Quaternion q = CreateFromYawPitchRoll(up, yaw, right, pitch,
                forward, roll);

            // target and up are ref parameters, so the caller's values are overwritten; forward
            // keeps its length, so target stays the same distance from position.
            target = position + Vector3.Transform(forward, q);
            up = Vector3.Transform(up, q);

            return Matrix.CreateLookAt(position, target, up);
        }
    }
    
}
