#region Using Statements
using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
#endregion

namespace SpaceAdventure
{
    /// <summary>
    /// Holds the game's sprite fonts in four sizes plus a default text colour.
    /// </summary>
    public class Font
    {
        #region Fields

        public SpriteFont small;
        public SpriteFont medium;
        public SpriteFont large;
        public SpriteFont xLarge;
        public Color color;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Default constructor for Font class.
        /// </summary>
        public Font()
        {

        }

        /// <summary>
        /// Sets a given color.
        /// </summary>
        /// <param name="newColor">the desired color to set the font to.</param>
        public Font(Color newColor)
        {
            color = newColor;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Draws the given sprite font at the desired location with shadow using the font's color.
        /// </summary>
        /// <param name="batch">the SpriteBatch in which to draw.</param>
        /// <param name="font">the desired SpriteFont.</param>
        /// <param name="input">the desred text to display.</param>
        /// <param name="pos">the position to draw it in.</param>
        public void Draw(SpriteBatch batch, SpriteFont font, String input, Vector2 pos)
        {
            // A semi-transparent black copy two pixels down and right is drawn first so it sits
            // behind the text as a drop shadow.
            batch.DrawString(font, input, pos + new Vector2(2, 2), new Color(0, 0, 0, 150));
            batch.DrawString(font, input, pos, color);
        }

        /// <summary>
        /// Draws the given sprite font at the desired location with shadow and a given color.
        /// </summary>
        /// <param name="batch">the SpriteBatch in which to draw.</param>
        /// <param name="font">the desired SpriteFont.</param>
        /// <param name="input">the desred text to display.</param>
        /// <param name="pos">the position to draw it in.</param>
        /// <param name="newColor">the desired Color.</param>
        public void Draw(SpriteBatch batch, SpriteFont font, String input, Vector2 pos, Color newColor)
        {
            // Same shadow as the other overload; only the text colour comes from the caller
            // instead of the font's own colour.
            batch.DrawString(font, input, pos + new Vector2(2, 2), new Color(0, 0, 0, 150));
            batch.DrawString(font, input, pos, newColor);
        }
        #endregion Methods
    }
}
