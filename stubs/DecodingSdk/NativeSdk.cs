// Stand-in for the native raster decoding SDK that SidImage (part 003) reads images through, which
// can't be had. In place of the SDK's own format it reads an image file that System.Drawing opens
// (BMP, PNG). Each stage does its own part: the reader decodes the image at full size and at
// power-of-two reductions, the colour transformer turns a greyscale image into RGB, the
// multi-resolution filter serves magnifications above 1, and the viewer filter hands on 8-bit RGB.
// The stand-in's own conventions: the georeference comes from a world file beside the image (same
// name, extension .sdw: x resolution, y rotation, x rotation, y resolution, upper-left x and y, a
// line each), and an image is locked while a password file (extension .pwd) lies beside it,
// unlocking with the password on that file's first line.
// The stages live on the managed side; callers hold them by native handles.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

public enum LTIColorSpace
{
    Grayscale = 1,
    RGB = 769
}

public static unsafe class NativeSdk
{
    private static readonly Dictionary<IntPtr, LizardTech.Stage> stages = new Dictionary<IntPtr, LizardTech.Stage>();

    private static void* Register(LizardTech.Stage stage)
    {
        stage.Handle = Marshal.AllocHGlobal(1);
        stages.Add(stage.Handle, stage);
        return (void*)stage.Handle;
    }

    private static LizardTech.Stage StageOf(void* handle)
    {
        return stages[(IntPtr)handle];
    }

    private static LizardTech.Stage Connect(void* stage, void* input)
    {
        LizardTech.Stage connected = StageOf(stage);
        connected.Input = StageOf(input);
        return connected;
    }

    /// <summary>
    /// Opens the image file named by the ANSI chars; null when it can't be read as an image.
    /// </summary>
    public static LizardTech.LTIImageStage* CreateImageReader(sbyte* fileName)
    {
        try
        {
            return (LizardTech.LTIImageStage*)Register(new LizardTech.ImageReader(new string(fileName)));
        }
        catch (ArgumentException)
        {
            return null;
        }
    }

    /// <summary>
    /// Frees a stage together with the stages it reads from, or a block of memory.
    /// </summary>
    public static void Delete(void* pointer)
    {
        LizardTech.Stage stage;
        if (stages.TryGetValue((IntPtr)pointer, out stage))
        {
            stages.Remove(stage.Handle);
            if (stage.Input != null)
            {
                Delete((void*)stage.Input.Handle);
            }
        }
        Marshal.FreeHGlobal((IntPtr)pointer);
    }

    public static LTIColorSpace GetColorSpace(LizardTech.LTIImage* image)
    {
        return StageOf(image).ColorSpace;
    }

    /// <summary>
    /// How many times the image can be halved.
    /// </summary>
    public static int GetNumLevels(LizardTech.LTIImage* image)
    {
        return StageOf(image).Reader.Levels;
    }

    /// <summary>
    /// Fills coord with the six values of the image's world file; false when it has none.
    /// </summary>
    public static bool GetGeoCoord(LizardTech.LTIImage* image, double* coord)
    {
        double[] geoCoord = StageOf(image).Reader.GeoCoord;
        if (geoCoord == null)
        {
            return false;
        }
        Marshal.Copy(geoCoord, 0, (IntPtr)coord, 6);
        return true;
    }

    public static bool IsLocked(LizardTech.LTIImage* image)
    {
        return StageOf(image).Reader.Locked;
    }

    /// <summary>
    /// Unlocks the image with the password's ANSI chars; returns whether it is unlocked.
    /// </summary>
    public static bool SetPassword(LizardTech.LTIImage* image, sbyte* password)
    {
        LizardTech.ImageReader reader = StageOf(image).Reader;
        reader.Locked = reader.Locked && new string(password) != reader.Password;
        return !reader.Locked;
    }

    public static LizardTech.LTIColorTransformer* CreateColorTransformer()
    {
        return (LizardTech.LTIColorTransformer*)Register(new LizardTech.ColorTransformer());
    }

    public static void SetColorTransformerInput(LizardTech.LTIColorTransformer* transformer, LizardTech.LTIImageStage* input, LTIColorSpace colorSpace, int bands)
    {
        LizardTech.ColorTransformer stage = (LizardTech.ColorTransformer)Connect(transformer, input);
        stage.TargetColorSpace = colorSpace;
        stage.TargetBands = bands;
    }

    public static LizardTech.LTIMultiResFilter* CreateMultiResFilter()
    {
        return (LizardTech.LTIMultiResFilter*)Register(new LizardTech.MultiResFilter());
    }

    public static void SetMultiResFilterInput(LizardTech.LTIMultiResFilter* filter, LizardTech.LTIImageStage* input)
    {
        Connect(filter, input);
    }

    public static LizardTech.LTIViewerImageFilter* CreateViewerImageFilter()
    {
        return (LizardTech.LTIViewerImageFilter*)Register(new LizardTech.Stage());
    }

    /// <summary>
    /// The reader's samples are 8-bit already and the colour transformer makes them RGB, so the
    /// viewer filter hands them on as they are, whatever it is asked for.
    /// </summary>
    public static void SetViewerImageFilterInput(LizardTech.LTIViewerImageFilter* filter, LizardTech.LTIImageStage* input, bool eightBit, bool rgb)
    {
        Connect(filter, input);
    }

    /// <summary>
    /// Reads the region of width x height full-resolution pixels whose upper-left pixel is (x, y)
    /// at the given magnification into pixels, a byte a band, band after band for each pixel,
    /// row after row; false when the stage can't read it.
    /// </summary>
    public static bool ReadRegion(LizardTech.LTIImageStage* stage, int x, int y, int width, int height, double magnification, byte* pixels)
    {
        LizardTech.Stage source = StageOf(stage);
        byte[] read = source.Read(x, y, width, height, magnification);
        if (read == null || read.Length == 0 || read.Length != (int)(width * magnification) * (int)(height * magnification) * source.Bands)
        {
            return false;
        }
        Marshal.Copy(read, 0, (IntPtr)pixels, read.Length);
        return true;
    }
}

namespace LizardTech
{
    public struct LTIImage { }
    public struct LTIImageStage { }
    public struct LTIColorTransformer { }
    public struct LTIMultiResFilter { }
    public struct LTIViewerImageFilter { }

    /// <summary>
    /// A stage of the chain; as it stands, it hands on what its input reads.
    /// </summary>
    internal class Stage
    {
        public IntPtr Handle;
        public Stage Input;

        public virtual ImageReader Reader { get { return Input.Reader; } }

        public virtual LTIColorSpace ColorSpace { get { return Input.ColorSpace; } }

        public virtual int Bands { get { return Input.Bands; } }

        /// <summary>
        /// The region of width x height full-resolution pixels at (x, y), read at the given
        /// magnification, Bands bytes a pixel; null when it can't be read.
        /// </summary>
        public virtual byte[] Read(int x, int y, int width, int height, double magnification)
        {
            return Input.Read(x, y, width, height, magnification);
        }
    }

    internal class ImageReader : Stage
    {
        private readonly int width, height, bands;
        private readonly byte[] pixels;
        public readonly int Levels;
        public readonly double[] GeoCoord;
        public readonly string Password;
        public bool Locked;

        public ImageReader(string fileName)
        {
            string worldFile = Path.ChangeExtension(fileName, ".sdw"), passwordFile = Path.ChangeExtension(fileName, ".pwd");
            if (File.Exists(worldFile))
            {
                GeoCoord = File.ReadAllLines(worldFile).Take(6).Select(line => double.Parse(line, CultureInfo.InvariantCulture)).ToArray();
            }
            Locked = File.Exists(passwordFile);
            if (Locked)
            {
                Password = File.ReadLines(passwordFile).FirstOrDefault();
            }
            using (Bitmap bitmap = new Bitmap(fileName))
            {
                width = bitmap.Width;
                height = bitmap.Height;
                bool grey = (bitmap.PixelFormat & PixelFormat.Indexed) != 0 && bitmap.Palette.Entries.All(c => c.R == c.G && c.G == c.B);
                bands = grey ? 1 : 3;
                pixels = new byte[width * height * bands];
                BitmapData data = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                byte[] row = new byte[width * 3];
                for (int y = 0; y < height; y++)
                {
                    Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length);
                    for (int x = 0; x < width; x++)
                    {
                        for (int band = 0; band < bands; band++)
                        {
                            // The bitmap's rows hold blue, green, red.
                            pixels[(y * width + x) * bands + band] = row[x * 3 + 2 - band];
                        }
                    }
                }
                bitmap.UnlockBits(data);
            }
            for (int size = Math.Min(width, height); size > 1; size /= 2)
            {
                Levels++;
            }
        }

        public override ImageReader Reader { get { return this; } }

        public override LTIColorSpace ColorSpace { get { return bands == 1 ? LTIColorSpace.Grayscale : LTIColorSpace.RGB; } }

        public override int Bands { get { return bands; } }

        /// <summary>
        /// Reads at full size or at a power-of-two reduction, each pixel then the mean of its block;
        /// nothing while the image is locked.
        /// </summary>
        public override byte[] Read(int x, int y, int regionWidth, int regionHeight, double magnification)
        {
            int factor = (int)Math.Round(1 / magnification);
            if (Locked || magnification > 1 || (factor & (factor - 1)) != 0 || x < 0 || y < 0 || x + regionWidth > width || y + regionHeight > height)
            {
                return null;
            }
            int readWidth = regionWidth / factor, readHeight = regionHeight / factor;
            byte[] read = new byte[readWidth * readHeight * bands];
            for (int j = 0; j < readHeight; j++)
            {
                for (int i = 0; i < readWidth; i++)
                {
                    for (int band = 0; band < bands; band++)
                    {
                        int sum = 0;
                        for (int v = 0; v < factor; v++)
                        {
                            for (int u = 0; u < factor; u++)
                            {
                                sum += pixels[((y + j * factor + v) * width + x + i * factor + u) * bands + band];
                            }
                        }
                        read[(j * readWidth + i) * bands + band] = (byte)(sum / (factor * factor));
                    }
                }
            }
            return read;
        }
    }

    /// <summary>
    /// Turns a greyscale image into TargetBands bands of the same grey.
    /// </summary>
    internal class ColorTransformer : Stage
    {
        public LTIColorSpace TargetColorSpace;
        public int TargetBands;

        public override LTIColorSpace ColorSpace { get { return TargetColorSpace; } }

        public override int Bands { get { return TargetBands; } }

        public override byte[] Read(int x, int y, int width, int height, double magnification)
        {
            byte[] grey = Input.Read(x, y, width, height, magnification);
            if (grey == null)
            {
                return null;
            }
            byte[] read = new byte[grey.Length * TargetBands];
            for (int i = 0; i < read.Length; i++)
            {
                read[i] = grey[i / TargetBands];
            }
            return read;
        }
    }

    /// <summary>
    /// Serves the magnifications above 1, which the reader can't, by repeating each full-size pixel.
    /// </summary>
    internal class MultiResFilter : Stage
    {
        public override byte[] Read(int x, int y, int width, int height, double magnification)
        {
            if (magnification <= 1)
            {
                return Input.Read(x, y, width, height, magnification);
            }
            byte[] source = Input.Read(x, y, width, height, 1);
            if (source == null)
            {
                return null;
            }
            int factor = (int)magnification, bands = Bands, readWidth = width * factor;
            byte[] read = new byte[source.Length * factor * factor];
            for (int j = 0; j < height * factor; j++)
            {
                for (int i = 0; i < readWidth; i++)
                {
                    for (int band = 0; band < bands; band++)
                    {
                        read[(j * readWidth + i) * bands + band] = source[(j / factor * width + i / factor) * bands + band];
                    }
                }
            }
            return read;
        }
    }
}
