/*
 * Serializable record of one unit animation: UnitAnimation.Save copies its state here for
 * BinaryFormatter, and Load copies it back once UnitAnimationBinder has limited the types.
 */
using System;
using System.Drawing;

namespace BELLERO.Units
{
    [Serializable]
    public class UnitAnimationInfo
    {
        //options
        public bool Rotation;
        //Color
        public Color UnitColor;
        //0:none,1:fog fixed color,2:color from faction
        public Int32 FactionColored;
        //Frame-base
        public Point[,] FrameTopLeft;
        /// <summary>
        /// Indexed [orientation, frame]; Load stores this array as is, replacing the one the
        /// NumberOfFrames setter allocates.
        /// </summary>
        public Bitmap[,] FrameBitmap;
        //effects
        public Point Center;
        public Point TopLeft;
        public Size InitialFrameSize;
        public Size FrameSize;
        //anim
        public UInt16 NumberOfFrames;
        public UInt16 FPS;
        public UInt16 ZoomFactor;
        //Library
        public string Name;
        public string Version;
        public string Author;
        public string Description;
        public string Credits;
    }
}
