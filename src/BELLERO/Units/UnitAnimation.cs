using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;//ColorPalette
using System.Runtime.InteropServices;//Marshal
using System.Windows.Forms;
using System.Runtime.Serialization;//SerializationBinder
using System.Runtime.Serialization.Formatters.Binary;//BinaryFormatter

namespace BELLERO.Units
{
    /// <summary>
    /// Class that stores the information about a unit animation
    /// It also have functions to:
    /// - loag/save animations
    /// - convert the Bitmaps into a Animation Strip (storyboard,unreliable and slow)
    /// - convert the Bitmaps into a Animation Strip with only one frame (preview, link directly to CUnitGraphics)
    /// </summary>
    public class UnitAnimation
    {
        /// <summary>
        /// The name of the animation
        /// </summary>
        public string Name;
        /// <summary>
        /// The version of the graphics
        /// </summary>
        public string Version;
        /// <summary>
        /// The author of the graphics
        /// </summary>
        public string Author;
        /// <summary>
        /// Information about the graphics
        /// </summary>
        public string Description;
        /// <summary>
        /// Where those graphics come from and the version of them
        /// </summary>
        public string Credits;
        /// <summary>
        /// The main color of the unit
        /// </summary>
        public Color UnitColor
        {
            get { return unitColor; }
            set { unitColor = value; }
        }
        /// <summary>
        /// The main color of the unit
        /// </summary>
        private Color unitColor;

        /// <summary>
        /// How is the color of the unit determined ?
        /// </summary>
        public enum ColorMode
        {
            NoFactionColor=0,
            FixedColor=1,
            FactionColor=2
        }
        public ColorMode FactionColored
        {
            get { return factionColored; }
            set { factionColored = value; }
        }
        protected ColorMode factionColored;

        /// <summary>
        /// Is the orientation full, mirrored or none ?
        /// </summary>
        public bool Rotation
        {
            get { return rotation; }
            set { rotation = value; }
        }
        protected bool rotation;

        /// <summary>
        /// Is used to store all the pictures
        /// </summary>
        protected Bitmap[,] FrameArray;

        /// <summary>
        /// Store the TopLeft Corner of each picture of the animation
        /// </summary>
        protected Point[,] FrameTopLeft;

        /// <summary>
        /// Orientation used to order the pictures from the file
        /// </summary>
        public enum Orientation
        {
            SW = 0,
            S = 1,
            SE = 2,
            E = 3,
            NE = 4,
            N = 5,
            NW = 6,
            W = 7
        }

        /// <summary>
        /// Center of the unit
        /// </summary>
        public Point Center
        {
            get { return center; }
            set { center = value; }
        }
        protected Point center;

        /// <summary>
        /// TopLeft corner of the smaller total frame
        /// </summary>
        public Point TopLeft
        {
            get { return topLeft; }
        }
        protected Point topLeft;

        /// <summary>
        /// Get the position of the center of the selected frame ( origin is the top-left corner of the graofic)
        /// </summary>
        /// <param name="orientation">0-7</param>
        public Point FrameCenter(int orientation, UInt16 Frame)
        {
            // An out-of-range frame returns the unit's Center with no offset applied. Orientation
            // is not checked and must be 0-7, or the array access throws.
            if (Frame >= numberOfFrames)
            {
                return Center;
            }
            // the top-left corner of the graphic is at {0,0}
            Point absolutePos = new Point(this.center.X - FrameTopLeft[orientation, Frame].X, this.center.Y - FrameTopLeft[orientation, Frame].Y);
            return absolutePos;
        }

        /// <summary>
        /// Size of the smallest frame
        /// </summary>
        public Size InitialFrameSize
        {
            get { return initialFrameSize; }
        }
        protected Size initialFrameSize;

        /// <summary>
        /// Zoom applied to the frames (in percent)
        /// </summary>
        public UInt16 ZoomFactor
        {
            get { return zoomFactor; }
            set { zoomFactor = value; }
        }
        protected UInt16 zoomFactor;

        /// <summary>
        /// Just the multiplication of the XA_Image and ZoomFactor
        /// </summary>
        public Size FrameSize
        {
            get { return frameSize; }
        }
        protected Size frameSize;

        /// <summary>
        /// Number of frame in each direction
        /// </summary>
        public virtual UInt16 NumberOfFrames
        {
            get { return numberOfFrames; }
            set
            {
                numberOfFrames = value;
                // Setting the count reallocates both arrays and drops every stored frame and
                // offset.
                FrameArray = new Bitmap[8, numberOfFrames];
                FrameTopLeft = new Point[8, numberOfFrames];
            }
        }
        protected UInt16 numberOfFrames;

        /// <summary>
        /// Frame per second
        /// </summary>
        public UInt16 FPS
        {
            get { return fps; }
            set { fps = value; }
        }
        protected UInt16 fps;

        /// <summary>
        /// The picture of a frame in one orientation, with the centre of that frame; null when
        /// there are no frames or the frame is out of range. The stored frame's palette is drawn
        /// through SmokeAndShadow (index 255 transparent); unless the unit has no faction colour,
        /// entries 208-223 become sixteen shades, darkest first, of UnitColor (fixed colour) or of
        /// color (faction colour).
        /// </summary>
        public Bitmap GetFrame(Orientation orientation, UInt16 Frame, Color color, out Point center)
        {
            center = FrameCenter((int)orientation, Frame);
            if (numberOfFrames == 0 || Frame >= numberOfFrames)
            {
                return null;
            }
            Bitmap frame = FrameArray[(int)orientation, Frame];
            Color[] palette = SmokeAndShadow(frame.Palette).Entries;
            if (factionColored != ColorMode.NoFactionColor)
            {
                Color unit = factionColored == ColorMode.FixedColor ? unitColor : color;
                for (int i = 0; i < 16; i++)
                {
                    palette[208 + i] = Color.FromArgb(unit.R * (i + 1) / 16, unit.G * (i + 1) / 16, unit.B * (i + 1) / 16);
                }
            }
            // The picture is made in 32 bits, as not every GDI+ draws the alpha of a palette.
            Rectangle area = new Rectangle(Point.Empty, frame.Size);
            Bitmap picture = new Bitmap(frame.Width, frame.Height, PixelFormat.Format32bppArgb);
            BitmapData indexes = frame.LockBits(area, ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed);
            BitmapData pixels = picture.LockBits(area, ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
            for (int y = 0; y < area.Height; y++)
            {
                for (int x = 0; x < area.Width; x++)
                {
                    Marshal.WriteInt32(pixels.Scan0, y * pixels.Stride + 4 * x, palette[Marshal.ReadByte(indexes.Scan0, y * indexes.Stride + x)].ToArgb());
                }
            }
            frame.UnlockBits(indexes);
            picture.UnlockBits(pixels);
            return picture;
        }

        public static ColorPalette SmokeAndShadow(ColorPalette palette)
        {
            // Cascade of gray for smoke
            for (int i = 0; i < 16; i++)
            {
                // Entries 224-239 become translucent greys (alpha 200), from 191 up to 251 when i
                // is 15. The palette needs at least 256 entries.
                palette.Entries[224 + i] = Color.FromArgb(200, 191 + 4 * i, 191 + 4 * i, 191 + 4 * i);
            }
            // Cascade of gray with low values for Shadows
            for (int i = 0; i < 15; i++)
            {
                // Entries 240-254 become dark greys (alpha 200), from 0 up to 182 when i is 14.
                palette.Entries[240 + i] = Color.FromArgb(200, 13 * i, 13 * i, 13 * i);
            }
            // it's not well done on TS side, as there is no transparency
            palette.Entries[255] = Color.FromArgb(0, 0, 0, 0);
            return palette;
        }

        /// <summary>
        /// Loag Animation from file
        /// </summary>
        /// <param name="Path">Path to the Graphics file</param>
        /// <returns></returns>
        public bool Load(string Path)
        {
            Stream stream;
            if ((stream = File.OpenRead(Path)) != null)
            {
                BinaryFormatter Bformatter = new BinaryFormatter();
                // The binder lets only the listed types be rebuilt. Any other type in the file
                // throws SerializationException out of Load, once the file is closed.
                Bformatter.Binder = new UnitAnimationBinder();
                UnitAnimationInfo UAnim;
                try
                {
                    UAnim = (UnitAnimationInfo)Bformatter.Deserialize(stream);
                }
                finally
                {
                    stream.Close();
                }
                this.UnitColor = UAnim.UnitColor;
                this.FactionColored = (ColorMode)UAnim.FactionColored;
                // The count must be set before the arrays are assigned, because its setter
                // replaces both arrays with empty ones.
                this.NumberOfFrames = UAnim.NumberOfFrames;
                this.FrameArray = UAnim.FrameBitmap;
                this.FrameTopLeft = UAnim.FrameTopLeft;
                this.Center = UAnim.Center;
                this.topLeft = UAnim.TopLeft;
                this.initialFrameSize = UAnim.InitialFrameSize;
                this.frameSize = UAnim.FrameSize;
                this.FPS = UAnim.FPS;
                this.ZoomFactor = UAnim.ZoomFactor;
                this.Rotation = UAnim.Rotation;
                this.Name = UAnim.Name;
                this.Version = UAnim.Version;
                this.Author = UAnim.Author;
                this.Description = UAnim.Description;
                this.Credits = UAnim.Credits;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Save Animation in File
        /// </summary>
        /// <param name="FileName">File Name (with local path)</param>
        /// <returns></returns>
        public bool Save(string FileName)
        {
            Stream stream;
            if ((stream = File.Create(FileName)) != null)
            {
                UnitAnimationInfo UAnim = new UnitAnimationInfo();
                UAnim.UnitColor = this.UnitColor;
                UAnim.FactionColored = (int)this.FactionColored;
                UAnim.FrameTopLeft = this.FrameTopLeft;
                UAnim.FrameBitmap = this.FrameArray;
                UAnim.Center = this.Center;
                UAnim.TopLeft = this.TopLeft;
                UAnim.InitialFrameSize = this.InitialFrameSize;
                UAnim.FrameSize = this.FrameSize;
                UAnim.NumberOfFrames = this.NumberOfFrames;
                UAnim.FPS = this.FPS;
                UAnim.ZoomFactor = this.ZoomFactor;
                UAnim.Rotation = this.Rotation;
                UAnim.Name = this.Name;
                UAnim.Version = this.Version;
                UAnim.Author = this.Author;
                UAnim.Description = this.Description;
                UAnim.Credits = this.Credits;

                BinaryFormatter Bformatter = new BinaryFormatter();
                Bformatter.Serialize(stream, UAnim);
                stream.Close();

                MessageBox.Show("Animation saved", "Report", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return true;
            }
            MessageBox.Show("Animation not saved", "Report", MessageBoxButtons.OK, MessageBoxIcon.Error);
            return false;
        }

        /// <summary>
        /// Allows to remove frame from the batch (global storage)
        /// </summary>
        private void ReduceNbFrames(UInt16 StartingFrame, UInt16 EndingFrame, UInt16 FrameStep)
        {
            //compute the real number of frames
            int index = 0, number = 0, position = StartingFrame;
            // The first pass only counts how many frames will be kept. Start 0, end 10, step 4
            // keeps 0, 4, 8 and 10, so 4 frames. The last frame is always clamped to EndingFrame.
            // When start equals end, exactly one frame is kept.
            while (index < 2)
            {
                number++;
                position += FrameStep;
                if (position >= EndingFrame)
                {
                    position = EndingFrame;
                    index++;
                    if (StartingFrame == EndingFrame)
                    {
                        index++;
                    }
                }
            }

            //allocation
            Bitmap[,] TempFrameArray = new Bitmap[8, number];
            Point[,] TempFrameTopLeft = new Point[8, number];
            for (int j = 0; j < 8; j++)
            {
                index = 0;
                number = 0;
                position = StartingFrame;
                // This loop must step exactly like the counting loop above, or number overruns the
                // temporary arrays.
                while (index < 2)
                {
                    TempFrameArray[j, number] = FrameArray[j, position];
                    TempFrameTopLeft[j, number] = FrameTopLeft[j, position];
                    number++;
                    position += FrameStep;
                    if (position >= EndingFrame)
                    {
                        position = EndingFrame;
                        index++;
                        if (StartingFrame == EndingFrame)
                        {
                            index++;
                        }
                    }
                }
            }

            //storage
            numberOfFrames = (UInt16)number;
            // Writes the field directly and reallocates by hand, since the arrays are refilled
            // from the temporary copies right after.
            FrameArray = new Bitmap[8, numberOfFrames];
            FrameTopLeft = new Point[8, numberOfFrames];
            for (int j = 0; j < 8; j++)
            {
                for (int i = 0; i < NumberOfFrames; i++)
                {
                    FrameArray[j, i] = TempFrameArray[j, i];
                    FrameTopLeft[j, i] = TempFrameTopLeft[j, i];
                }
            }
        }

        /// <summary>
        /// Allow to save the animation
        /// </summary>
        public void Save(UInt16 StartingFrame, UInt16 EndingFrame, UInt16 FrameStep)
        {
            SaveFileDialog FileSaveDialog = new SaveFileDialog();
            FileSaveDialog.Filter = "Units animation(*.gfx_unit)| *.Gfx_Unit";
            FileSaveDialog.FilterIndex = 1;
            FileSaveDialog.RestoreDirectory = false;
            FileSaveDialog.InitialDirectory = Application.StartupPath + "\\GFX\\Units\\";
            if (FileSaveDialog.ShowDialog() == DialogResult.OK)
            {
                //Get the path relative to the current directory
                string Path = CPathLibary.GetRelativePath(FileSaveDialog.FileName, Directory.GetCurrentDirectory());
                // The reduction changes this object for good, so later exports work on the reduced
                // frame set.
                ReduceNbFrames(StartingFrame, EndingFrame, FrameStep);
                Save(Path);
            }
        }

        /// <summary>
        /// Convert the set of picture into a storyboard
        /// </summary>
        public void SaveStoryboard(UInt16 StartingFrame, UInt16 EndingFrame, UInt16 FrameStep)
        {
            //Open browser
            SaveFileDialog FileSaveDialog = new SaveFileDialog();
            FileSaveDialog.Filter = "Storyboard(*.bmp)| *.bmp";
            FileSaveDialog.FilterIndex = 1;
            FileSaveDialog.RestoreDirectory = false;
            FileSaveDialog.InitialDirectory = Application.StartupPath + "\\GFX\\Units\\";
            if (FileSaveDialog.ShowDialog() == DialogResult.OK)
            {
                //Get the path relative to the current directory
                string Path = CPathLibary.GetRelativePath(FileSaveDialog.FileName, Directory.GetCurrentDirectory());

                ReduceNbFrames(StartingFrame, EndingFrame, FrameStep);

                // Each cell is the zoomed frame plus 4 pixels of width and 2 of height.
                Size FrameSize = new Size(this.FrameSize.Width * ZoomFactor / 100 + 4, this.FrameSize.Height * ZoomFactor / 100 + 2);
                // Cells are separated and framed by 1-pixel lines. With 3 frames of width 50, the
                // width is 50*3+3+1=154, and 8 orientation rows add 9 lines of height.
                Size StoryboardFrameSize = new Size(FrameSize.Width * NumberOfFrames + NumberOfFrames + 1, FrameSize.Height * 8 + 9);
                Bitmap storyboard = new Bitmap(StoryboardFrameSize.Width, StoryboardFrameSize.Height);
                Graphics gStoryboard = Graphics.FromImage(storyboard);
                // The background colour is palette entry 240 of the first frame, so
                // FrameArray[0,0] must be an indexed bitmap with a full palette.
                gStoryboard.Clear(FrameArray[0, 0].Palette.Entries[240]);

                Bitmap color = new Bitmap(FrameSize.Width, FrameSize.Height);
                Graphics gColor = Graphics.FromImage(color);
                gColor.Clear(FrameArray[0, 0].Palette.Entries[255]);//transparency

                for (int orientation = 0; orientation < 8; orientation++)
                {
                    for (int frame = 0; frame < NumberOfFrames; frame++)
                    {
                        Point pTopLeft = new Point(frame * FrameSize.Width + frame, orientation * FrameSize.Height + orientation);
                        Rectangle DestRect = new Rectangle(pTopLeft.X, pTopLeft.Y, FrameSize.Width, FrameSize.Height);
                        // The cell is first filled with palette entry 255 before the frame is
                        // drawn on top.
                        gStoryboard.DrawImage(color, DestRect);

                        // A frame sits in its cell where it sits in the smallest total frame,
                        // zoomed like the frame.
                        pTopLeft.X += (FrameTopLeft[orientation, frame].X - TopLeft.X) * ZoomFactor / 100;
                        pTopLeft.Y += (FrameTopLeft[orientation, frame].Y - TopLeft.Y) * ZoomFactor / 100;
                        DestRect = new Rectangle(pTopLeft.X, pTopLeft.Y, FrameArray[orientation, frame].Size.Width * ZoomFactor / 100, FrameArray[orientation, frame].Size.Height * ZoomFactor / 100);
                        gStoryboard.DrawImage(FrameArray[orientation, frame], DestRect);
                    }
                }
                storyboard.Save(Path, ImageFormat.Bmp);
                gColor.Dispose();
                color.Dispose();
                gStoryboard.Dispose();
                storyboard.Dispose();
                MessageBox.Show("Storyboard created\nFrame size is " + FrameSize.ToString(), "Report", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }


        /// <summary>
        /// Allow to save storyboard
        /// </summary>
        public void SavePreview(UInt16 StartingFrame, UInt16 EndingFrame, UInt16 FrameStep)
        {
            //Open browser
            SaveFileDialog FileSaveDialog = new SaveFileDialog();
            FileSaveDialog.Filter = "Storyboard(*.png)| *.png";
            FileSaveDialog.FilterIndex = 1;
            FileSaveDialog.RestoreDirectory = false;
            FileSaveDialog.InitialDirectory = Application.StartupPath + "\\GFX\\Units\\";
            if (FileSaveDialog.ShowDialog() == DialogResult.OK)
            {
                //Get the path relative to the current directory
                string Path = CPathLibary.GetRelativePath(FileSaveDialog.FileName, Directory.GetCurrentDirectory());

                ReduceNbFrames(StartingFrame, EndingFrame, FrameStep);

                Size FrameSize = new Size(this.FrameSize.Width * ZoomFactor / 100 + 4, this.FrameSize.Height * ZoomFactor / 100 + 2);
                Bitmap tmpFileImage = new Bitmap(FrameSize.Width, FrameSize.Height);
                Bitmap compress = new Bitmap(FrameSize.Width, FrameSize.Height);
                Graphics g = Graphics.FromImage(tmpFileImage);
                ImageCodecInfo CodecInfo = null;
                foreach (ImageCodecInfo Codec in ImageCodecInfo.GetImageEncoders())
                {
                    if (Codec.MimeType == "image/png")
                    {
                        CodecInfo = Codec;
                        break;
                    }
                }
                Encoder ParamEncoder = Encoder.SaveFlag;
                EncoderParameters ListEncoder = new EncoderParameters(1);
                // encoded multiframe PNG
                EncoderParameter EncPar = new EncoderParameter(ParamEncoder, (long)EncoderValue.MultiFrame);
                ListEncoder.Param[0] = EncPar;
                for (int orientation = 0; orientation < 8; orientation++)
                {
                    for (int frame = 0; frame < NumberOfFrames; frame++)
                    {
                        g.Clear(FrameArray[0, 0].Palette.Entries[255]);
                        Point pTopLeft = new Point(FrameTopLeft[orientation, frame].X / 2, FrameTopLeft[orientation, frame].Y / 2);
                        Rectangle DestRect = new Rectangle(pTopLeft.X, pTopLeft.Y, FrameSize.Width, FrameSize.Height);
                        DestRect = new Rectangle(pTopLeft.X, pTopLeft.Y, FrameArray[orientation, frame].Size.Width * ZoomFactor / 100, FrameArray[orientation, frame].Size.Height * ZoomFactor / 100);
                        g.DrawImage(FrameArray[orientation, frame], DestRect);
                        // The first image creates the file and each later one is appended to it.
                        // This depends on the loops visiting orientation 0, frame 0 first.
                        if (orientation == 0 && frame == 0)
                        {
                            compress.Dispose();
                            compress = new Bitmap(tmpFileImage);
                            compress.Save(Path, CodecInfo, ListEncoder);
                            // The later images are added as pages of that file.
                            ListEncoder.Param[0] = new EncoderParameter(ParamEncoder, (long)EncoderValue.FrameDimensionPage);
                        }
                        else
                        {
                            compress.SaveAdd(tmpFileImage, ListEncoder);
                        }
                    }
                }
                // The last call closes the file.
                ListEncoder.Param[0] = new EncoderParameter(ParamEncoder, (long)EncoderValue.Flush);
                compress.SaveAdd(ListEncoder);
                g.Dispose();
                tmpFileImage.Dispose();
                compress.Dispose();

                MessageBox.Show("Storyboard created\nFrame size is " + FrameSize.ToString(), "Report", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
    }

    /// <summary>
    /// Only lets the types stored in an animation file be read back
    /// </summary>
    internal sealed class UnitAnimationBinder : SerializationBinder
    {
        /// <summary>
        /// Types are matched on their full name only; the assembly name in the file is ignored.
        /// </summary>
        private static readonly Type[] AllowedTypes =
        {
            typeof(UnitAnimationInfo),
            typeof(Bitmap),
            typeof(Bitmap[,]),
            typeof(Point),
            typeof(Point[,]),
            typeof(Size),
            typeof(Color),
            typeof(byte[])
        };

        public override Type BindToType(string assemblyName, string typeName)
        {
            foreach (Type allowedType in AllowedTypes)
            {
                if (allowedType.FullName == typeName)
                {
                    return allowedType;
                }
            }
            throw new SerializationException("Unexpected type in animation file: " + typeName);
        }
    }

    /// <summary>
    /// Inherits of UnitAnimation and add the capacity to create an Animation from a FO2 file
    /// </summary>
    public class UnitAnimationBuilder : UnitAnimation
    {
        protected Bitmap pictureFile;

        public UnitAnimationBuilder()
        {
            pictureFile = null;
        }
        public void SetPictureFile(string FileName)
        { 
            if (pictureFile != null)
            {
                pictureFile.Dispose();
            }
            pictureFile = new Bitmap(FileName);
            // Resets to zero frames through the base setter, which empties both frame arrays until
            // the frames are rebuilt.
            this.NumberOfFrames = 0;
        }

        public void PossibleNfOfFrames(ref ComboBox comboBox)
        {
            comboBox.Items.Clear();
            for (int i = 1; i <= 64; i++)
            {
                // A count is offered when i frames plus i+1 one-pixel separators fill the width
                // exactly. For width 401, 4 frames of 99 pixels plus 5 separators fit, so 4 is
                // listed.
                if ((pictureFile.Width - 1 - i) % i == 0)
                {
                    comboBox.Items.Add(i);
                }
            }
        }

        /// <summary>
        /// Number of frame in each direction. Setting it cuts the picture file: that many columns
        /// by 8 rows in Orientation order, the cells framed by 1-pixel separators. A frame keeps
        /// the part of its cell that is not palette index 255 (transparent), FrameTopLeft being
        /// its place in the cell; TopLeft and FrameSize bound all the frames, InitialFrameSize is
        /// the cell and the centre starts in its middle.
        /// </summary>
        public override ushort NumberOfFrames
        {
            get { return numberOfFrames; }
            set
            {
                base.NumberOfFrames = value;
                if (value == 0)
                {
                    return;
                }
                initialFrameSize = new Size((pictureFile.Width - 1 - value) / value, (pictureFile.Height - 9) / 8);
                center = new Point(initialFrameSize.Width / 2, initialFrameSize.Height / 2);
                Rectangle[,] cut = new Rectangle[8, value];
                Rectangle all = Rectangle.Empty;
                BitmapData data = pictureFile.LockBits(new Rectangle(Point.Empty, pictureFile.Size), ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed);
                for (int orientation = 0; orientation < 8; orientation++)
                {
                    for (int frame = 0; frame < value; frame++)
                    {
                        Point cell = new Point(1 + frame * (initialFrameSize.Width + 1), 1 + orientation * (initialFrameSize.Height + 1));
                        int left = initialFrameSize.Width, top = initialFrameSize.Height, right = 0, bottom = 0;
                        for (int y = 0; y < initialFrameSize.Height; y++)
                        {
                            for (int x = 0; x < initialFrameSize.Width; x++)
                            {
                                if (Marshal.ReadByte(data.Scan0, (cell.Y + y) * data.Stride + cell.X + x) != 255)
                                {
                                    left = Math.Min(left, x);
                                    top = Math.Min(top, y);
                                    right = Math.Max(right, x + 1);
                                    bottom = Math.Max(bottom, y + 1);
                                }
                            }
                        }
                        // An empty cell keeps one transparent pixel.
                        Rectangle box = right == 0 ? new Rectangle(0, 0, 1, 1) : Rectangle.FromLTRB(left, top, right, bottom);
                        if (right != 0)
                        {
                            all = all.IsEmpty ? box : Rectangle.Union(all, box);
                        }
                        FrameTopLeft[orientation, frame] = box.Location;
                        box.Offset(cell);
                        cut[orientation, frame] = box;
                    }
                }
                pictureFile.UnlockBits(data);
                for (int orientation = 0; orientation < 8; orientation++)
                {
                    for (int frame = 0; frame < value; frame++)
                    {
                        FrameArray[orientation, frame] = pictureFile.Clone(cut[orientation, frame], PixelFormat.Format8bppIndexed);
                    }
                }
                topLeft = all.Location;
                frameSize = all.Size;
            }
        }
    }
}
