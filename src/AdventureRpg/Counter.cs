/*
 * A floating text label, optionally with a 64x64 icon, that drifts by a fixed step on every update
 * and fades out near the end of its life. The constructors place it 32 pixels above the given
 * point and choose a lifetime. Update moves a 2D screen position and a 3D world position together
 * and lowers alpha over the last 255 milliseconds. DrawLarge and DrawXLarge draw at the 2D
 * position, while DrawIn3D projects the 3D position to the screen through the camera.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.GamerServices;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Media;


namespace AdventureRpg
{
    public class Counter
    {
        


        
        public string value;
        public Color valColor;
        public Vector2 pos;
        public Vector3 sourcePos;
        public int timer;
        public int lifetime;
        public int maxLifeTime;
        public Texture2D tex;
        public Vector2 speed;

        /// <summary>
        /// A numeric label lives 1000 ms, and the string overloads give 2500 ms.
        /// </summary>
        public Counter(int val, Vector2 position, Color color)
        {
            valColor = color;
            lifetime = 0;
            value = "" + val;
            // The label starts 32 pixels above the given point.
            pos = position + new Vector2(0, -32);
            maxLifeTime = 1000;
            speed = new Vector2(0, -1);
            sourcePos = Vector3.Zero;
        }

        public Counter(string val, Vector2 position, Color color)
        {
            valColor = color;
            lifetime = 0;
            value = val ?? "";
            pos = position + new Vector2(0, -32);
            maxLifeTime = 2500;
            speed = new Vector2(0, -1);
            sourcePos = Vector3.Zero;

        }

        /// <summary>
        /// spd is added once per Update call, so it is pixels per update, not per second.
        /// </summary>
        public Counter(string val, Vector2 position, Color color, Vector2 spd)
        {
            valColor = color;
            lifetime = 0;
            value = val ?? "";
            pos = position + new Vector2(0, -32);
            maxLifeTime = 2500;
            speed = spd;
            sourcePos = Vector3.Zero;
        }

        /// <summary>
        /// source is the world position that DrawIn3D projects. It moves along with the screen
        /// position.
        /// </summary>
        public Counter(string val, Vector2 position, Color color, Vector2 spd, Vector3 source)
        {
            valColor = color;
            lifetime = 0;
            value = val ?? "";
            pos = position + new Vector2(0, -32);
            maxLifeTime = 2500;
            speed = spd;
            sourcePos = source;
        }

        public void Update(GameTime gametime)
        {
            // timer adds up elapsed milliseconds and lifetime mirrors it. Fading and expiry are
            // judged from lifetime.
            timer += gametime.ElapsedGameTime.Milliseconds;
            lifetime = timer;
            pos += speed;
            // Screen X maps to world X and screen Y maps to world Z. For example, speed (0,-1)
            // lowers sourcePos.Z by 1 on each update.
            sourcePos += new Vector3(speed.X, 0, speed.Y);
            // Once 255 ms or less remain, alpha equals the milliseconds left. For example, with
            // maxLifeTime 2500 and lifetime 2400, A becomes 100.
            if (maxLifeTime - lifetime <= 255)
            {
                valColor.A = (byte)(maxLifeTime - lifetime);
            }
        }

        public void DrawLarge(SpriteBatch batch, SpaceAdventure.Font font)
        {
            if (tex != null)
            {
                // The icon is tinted white with the label's alpha so it fades with the text. Its
                // right edge sits 16 px left of the text (pos.X - 80 + 64), and it sits 16 px
                // higher.
                batch.Draw(tex, new Rectangle((int)pos.X - 64 - 16, (int)pos.Y - 16, 64, 64), new Color(255, 255, 255, (int)valColor.A));
            }
            font.Draw(batch, font.large, value, new Vector2((int)pos.X, (int)pos.Y), new Color((int)valColor.R,(int)valColor.G,(int)valColor.B,(int)valColor.A));
        }

        public void DrawXLarge(SpriteBatch batch, SpaceAdventure.Font font)
        {
            if (tex != null)
            {
                batch.Draw(tex, new Rectangle((int)pos.X - 64 - 16, (int)pos.Y - 16, 64, 64), new Color(255, 255, 255, (int)valColor.A));
            }
            font.Draw(batch, font.xLarge, value, new Vector2((int)pos.X, (int)pos.Y), new Color((int)valColor.R, (int)valColor.G, (int)valColor.B, (int)valColor.A));
        }

        public void DrawIn3D(SpriteBatch batch, SpaceAdventure.Font font, GartaTix.Camera camera, GraphicsDevice device)
        {
            // Builds a 45-degree perspective with near plane 1 and far plane 2000, using the
            // shared aspect ratio and the camera view. An identity world matrix keeps sourcePos in
            // world space.
            Vector3 projected = device.Viewport.Project(sourcePos,
            Matrix.CreatePerspectiveFieldOfView(MathHelper.ToRadians(45f),
            GartaTix.Main.aspectRatio, 1f, 2000f), camera.viewMatrix, Matrix.Identity);

            // This local pos shadows the field, so drawing in 3D leaves the stored 2D position
            // unchanged.
            Vector2 pos;
            pos.X = projected.X;
            pos.Y = projected.Y;

            if (tex != null)
            {
                batch.Draw(tex, new Rectangle((int)pos.X - 64 - 16, (int)pos.Y - 16, 64, 64), new Color(255, 255, 255, (int)valColor.A));
            }
            font.Draw(batch, font.large, value, new Vector2((int)pos.X, (int)pos.Y), new Color((int)valColor.R, (int)valColor.G, (int)valColor.B, (int)valColor.A));
        }

    }
}
