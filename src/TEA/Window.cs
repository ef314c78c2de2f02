/*
 * Holds one wide texture and a table of face textures looked up by name.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace TEA
{
    public class Window
    {
        public Texture2D wide_tex;
        public Dictionary<String, Texture2D> faces = new Dictionary<string, Texture2D>();
    }
}
