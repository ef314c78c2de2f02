using System;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace BloomPostprocess
{
    /// <summary>
    /// Bloom post-process. BeginDraw sends the frame into a render target of its own (with a depth
    /// buffer, for the 3D models); Draw then takes the parts brighter than BloomThreshold, blurs
    /// them by BlurAmount and mixes them with the frame by the intensity and saturation settings.
    /// No custom shader can be built here, so blurring and mixing are SpriteBatch passes with
    /// blend states; threshold and saturation, which need a pixel's grey and so more than a blend
    /// state gives, are worked out on the half-size copy that the blur starts from.
    /// </summary>
    public class BloomComponent : DrawableGameComponent
    {
        SpriteBatch spriteBatch;
        RenderTarget2D sceneRenderTarget;
        RenderTarget2D renderTarget1;
        RenderTarget2D renderTarget2;
        Texture2D bloomTexture;
        Texture2D greyTexture;
        Color[] pixels;
        Color[] bloomPixels;
        Color[] greyPixels;
        bool drawing;

        readonly BlendState Add = new BlendState
        {
            ColorSourceBlend = Blend.One,
            ColorDestinationBlend = Blend.One,
        };

        readonly BlendState Subtract = new BlendState
        {
            ColorBlendFunction = BlendFunction.ReverseSubtract,
            ColorSourceBlend = Blend.One,
            ColorDestinationBlend = Blend.One,
        };

        public BloomSettings Settings { get; set; }

        public BloomComponent(Game game)
            : base(game)
        {
            Settings = BloomSettings.PresetSettings[0];
        }

        protected override void LoadContent()
        {
            spriteBatch = new SpriteBatch(GraphicsDevice);
            PresentationParameters pp = GraphicsDevice.PresentationParameters;
            sceneRenderTarget = new RenderTarget2D(GraphicsDevice, pp.BackBufferWidth, pp.BackBufferHeight, false, pp.BackBufferFormat, DepthFormat.Depth24Stencil8);
            int width = pp.BackBufferWidth / 2;
            int height = pp.BackBufferHeight / 2;
            renderTarget1 = new RenderTarget2D(GraphicsDevice, width, height);
            renderTarget2 = new RenderTarget2D(GraphicsDevice, width, height);
            bloomTexture = new Texture2D(GraphicsDevice, width, height);
            greyTexture = new Texture2D(GraphicsDevice, width, height);
            pixels = new Color[width * height];
            bloomPixels = new Color[width * height];
            greyPixels = new Color[width * height];
        }

        /// <summary>
        /// Redirects the drawing that follows into the scene render target.
        /// </summary>
        public void BeginDraw()
        {
            if (Visible)
            {
                GraphicsDevice.SetRenderTarget(sceneRenderTarget);
                drawing = true;
            }
        }

        /// <summary>
        /// Applies the bloom to the scene drawn since BeginDraw and puts the result on the back
        /// buffer. A second call in the same frame finds nothing begun and leaves the screen.
        /// </summary>
        public override void Draw(GameTime gameTime)
        {
            if (!drawing)
                return;
            drawing = false;
            BloomSettings settings = Settings;

            // Half-size copy of the scene; from it the bright parts and each pixel's grey.
            GraphicsDevice.SetRenderTarget(renderTarget1);
            Draw(sceneRenderTarget, BlendState.Opaque, 1, Vector2.Zero);
            renderTarget1.GetData(pixels);
            float threshold = settings.BloomThreshold;
            for (int i = 0; i < pixels.Length; i++)
            {
                Vector3 c = pixels[i].ToVector3();
                float grey = Vector3.Dot(c, new Vector3(0.3f, 0.59f, 0.11f));
                greyPixels[i] = new Color(grey, grey, grey);
                Vector3 bright = Vector3.Clamp((c - new Vector3(threshold)) / (1 - threshold), Vector3.Zero, Vector3.One);
                float brightGrey = Vector3.Dot(bright, new Vector3(0.3f, 0.59f, 0.11f));
                bloomPixels[i] = new Color(Vector3.Lerp(new Vector3(brightGrey), bright, settings.BloomSaturation));
            }
            bloomTexture.SetData(bloomPixels);
            greyTexture.SetData(greyPixels);

            // Gaussian blur, horizontal then vertical, one weighted additive pass per tap.
            Blur(renderTarget2, bloomTexture, settings.BlurAmount, Vector2.UnitX);
            Blur(renderTarget1, renderTarget2, settings.BlurAmount, Vector2.UnitY);

            // Mix: the scene at BaseSaturation times BaseIntensity, plus the bloom times
            // BloomIntensity. Saturation s is s * colour + (1 - s) * grey.
            float baseShare = settings.BaseSaturation * settings.BaseIntensity;
            float greyShare = (1 - settings.BaseSaturation) * settings.BaseIntensity;
            GraphicsDevice.SetRenderTarget(null);
            GraphicsDevice.Clear(Color.Black);
            Draw(sceneRenderTarget, Add, Math.Min(baseShare, 1), Vector2.Zero);
            Draw(greyTexture, greyShare < 0 ? Subtract : Add, Math.Abs(greyShare), Vector2.Zero);
            Draw(sceneRenderTarget, Add, baseShare - 1, Vector2.Zero);
            Draw(renderTarget1, Add, settings.BloomIntensity, Vector2.Zero);
        }

        void Blur(RenderTarget2D target, Texture2D source, float amount, Vector2 direction)
        {
            int taps = (int)Math.Ceiling(amount * 2);
            float total = 0;
            for (int i = -taps; i <= taps; i++)
                total += Gaussian(i, amount);
            GraphicsDevice.SetRenderTarget(target);
            GraphicsDevice.Clear(Color.Black);
            for (int i = -taps; i <= taps; i++)
                Draw(source, Add, Gaussian(i, amount) / total, direction * i);
        }

        static float Gaussian(int offset, float amount)
        {
            return amount <= 0 ? 1 : (float)Math.Exp(-(offset * offset) / (2 * amount * amount));
        }

        /// <summary>
        /// Draws a texture over the whole current target, tinted by share (repeated while share
        /// is above 1, as a tint can't pass 1) and moved by offset pixels.
        /// </summary>
        void Draw(Texture2D source, BlendState blend, float share, Vector2 offset)
        {
            Viewport view = GraphicsDevice.Viewport;
            spriteBatch.Begin(SpriteSortMode.Immediate, blend, SamplerState.LinearClamp, DepthStencilState.None, RasterizerState.CullNone);
            for (; share > 0; share -= 1)
                spriteBatch.Draw(source, new Rectangle((int)offset.X, (int)offset.Y, view.Width, view.Height), new Color(Vector3.One * Math.Min(share, 1)));
            spriteBatch.End();
        }
    }
}
