/*
 * Loads a sky model and texture through the content pipeline and draws the model with its own
 * effect.
 */
using Microsoft.Xna.Framework.Content;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework;

namespace TEA
{
    public class Sky
    {
        private Model skyModel;
        private Texture skyTexture;

        internal Sky(ContentReader input)
        {
            // The Model is read before the Texture, so the content must have been written in that
            // order.
            skyModel = input.ReadObject<Model>();
            skyTexture = input.ReadObject<Texture>();
        }
        public void Draw(Matrix view, Matrix projection)
        {
            foreach (ModelMesh mesh in skyModel.Meshes)
            {
                foreach (Effect effect in mesh.Effects)
                {
                    // No world matrix is used, so the model is drawn with view times projection
                    // only; each effect must define WorldViewProj and Texture parameters.
                    effect.Parameters["WorldViewProj"].SetValue(view * projection);
                    effect.Parameters["Texture"].SetValue(skyTexture);
                }
                mesh.Draw();
            }
        }
    }

    public class SkyReader : ContentTypeReader<Sky>
    {
        protected override Sky Read(ContentReader input, Sky existingInstance)
        {
            return new Sky(input);
        }
    }
}
