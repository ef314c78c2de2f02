namespace BloomPostprocess
{
    /// <summary>
    /// Class holds all the settings relating to the bloom
    /// postprocessing effect, including blur amount, bloom
    /// threshold, scene intensity, etc. It also holds a
    /// static array of built-in presets, so you can easily
    /// switch between different bloom looks.
    /// </summary>
    public class BloomSettings
    {
        #region Fields

        // Name is a friendly description, used for UI or diagnostics.
        public readonly string Name;

        // Controls how bright a pixel needs to be before it will bloom.
        // Zero makes everything bloom equally, while higher values select
        // only brighter colors. Somewhere between 0.25 and 0.5 is good.
        public readonly float BloomThreshold;

        // Controls how much blurring is applied to the bloom image.
        // The typical range is from 1 up to 10 or so.
        public readonly float BlurAmount;

        // Controls the amount of the bloom and base images that
        // will be mixed into the final scene. Range 0 to 1.
        public readonly float BloomIntensity;
        /// <summary>
        /// BaseIntensity is the base image's share of that mix.
        /// </summary>
        public readonly float BaseIntensity;

        // Independently control the color saturation of the bloom and
        // base images. Zero is totally desaturated, 1.0 leaves saturation
        // unchanged, while higher values increase the saturation level.
        public readonly float BloomSaturation;
        public readonly float BaseSaturation;

        #endregion


        /// <summary>
        /// Constructs a new bloom settings descriptor.
        /// </summary>
        public BloomSettings(string name, float bloomThreshold, float blurAmount,
                             float bloomIntensity, float baseIntensity,
                             float bloomSaturation, float baseSaturation)
        {
            Name = name;
            BloomThreshold = bloomThreshold;
            BlurAmount = blurAmount;
            BloomIntensity = bloomIntensity;
            BaseIntensity = baseIntensity;
            BloomSaturation = bloomSaturation;
            BaseSaturation = baseSaturation;
        }

        /// <summary>
        /// Presets are picked by index; "None" keeps the base image at full strength with no bloom
        /// at all.
        /// </summary>
        public static BloomSettings[] PresetSettings =
        {
            // Name         Thresh  Blur Bloom  Base  BloomSat BaseSat
            new BloomSettings("None",        0,      0,   0,    1,    0,      1   ),
            new BloomSettings("Soften",      0.15f,    3,   1f, 1.2f, 1.2f,1.2f )

        };
    }
}
