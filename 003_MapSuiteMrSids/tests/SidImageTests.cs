/*
 * Tests SidImage against small PNG and BMP images written to the temp folder. It covers region
 * reads at full size and scaled, greyscale output as RGB, and null results with no image, outside
 * the image or after disposal. It also covers the level count, the georeference from an .sdw world
 * file and locking by a .pwd file beside the image. NewImage draws four coloured quadrants and
 * AssertQuadrants checks one pixel near each corner of a result, so a region centred on the image
 * centre shows all four colours.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using MapSuiteMrSids;
using Xunit;

public class SidImageTests
{
    private static readonly Color[] Quadrants = { Color.FromArgb(255, 0, 0), Color.FromArgb(0, 255, 0), Color.FromArgb(0, 0, 255), Color.FromArgb(255, 255, 0) };

    private static string NewFile(string extension)
    {
        return Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + extension);
    }

    // Red, green, blue and yellow quadrants, top left to bottom right.
    private static string NewImage(int width, int height)
    {
        string path = NewFile(".png");
        using (Bitmap bitmap = new Bitmap(width, height))
        using (Graphics graphics = Graphics.FromImage(bitmap))
        {
            for (int i = 0; i < 4; i++)
            {
                using (SolidBrush brush = new SolidBrush(Quadrants[i]))
                {
                    // (i % 2) picks the left or right half and i / 2 the top or bottom; for width
                    // 200, i = 1 starts at x = 100, y = 0.
                    graphics.FillRectangle(brush, i % 2 * width / 2, i / 2 * height / 2, width / 2, height / 2);
                }
            }
            bitmap.Save(path, ImageFormat.Png);
        }
        return path;
    }

    private static SidImage Open(string path)
    {
        SidImage image = new SidImage();
        Assert.True(image.Load(path));
        return image;
    }

    /// <summary>
    /// The margin moves each checked pixel that many pixels in from its corner.
    /// </summary>
    private static void AssertQuadrants(Bitmap bitmap, int width, int height, int margin)
    {
        Assert.Equal(new Size(width, height), bitmap.Size);
        Assert.Equal(Quadrants[0].ToArgb(), bitmap.GetPixel(margin, margin).ToArgb());
        Assert.Equal(Quadrants[1].ToArgb(), bitmap.GetPixel(width - 1 - margin, margin).ToArgb());
        Assert.Equal(Quadrants[2].ToArgb(), bitmap.GetPixel(margin, height - 1 - margin).ToArgb());
        Assert.Equal(Quadrants[3].ToArgb(), bitmap.GetPixel(width - 1 - margin, height - 1 - margin).ToArgb());
    }

    [Fact]
    public void SaveBitmapWritesTheRegionAtFullResolution()
    {
        string saved = NewFile(".bmp");
        using (SidImage image = Open(NewImage(200, 100)))
        {
            // Centre (100, 50) with 40 x 20 spans x 80 to 120 and y 40 to 60, so each corner of
            // the result lies in a different quadrant.
            image.SaveBitmap(saved, 100, 50, 40, 20);
        }
        using (Bitmap bitmap = new Bitmap(saved))
        {
            AssertQuadrants(bitmap, 40, 20, 0);
        }
    }

    [Fact]
    public void ScaledBitmapsAreDownscaledAndUpscaledInTheRegionsColours()
    {
        using (SidImage image = Open(NewImage(1200, 1200)))
        {
            // The 1000-pixel region from 100 to 1100 shrinks tenfold to 100 x 100.
            using (Bitmap down = image.SaveScaledBitmap(NewFile(".bmp"), 600, 600, 1000, 1000, 100, 100))
            {
                AssertQuadrants(down, 100, 100, 10);
            }
            using (Bitmap up = image.GetScaledBitmap(600, 600, 20, 20, 100, 100))
            {
                AssertQuadrants(up, 100, 100, 5);
                // Output pixel 45 maps to source 590 + 45 / 5 = 599, still left of and above the
                // centre 600, so it stays red.
                Assert.Equal(Quadrants[0].ToArgb(), up.GetPixel(45, 45).ToArgb());
            }
        }
    }

    [Fact]
    public void GreyscaleImageComesBackAsRgbGreys()
    {
        string path = NewFile(".bmp");
        using (Bitmap grey = new Bitmap(8, 4, PixelFormat.Format8bppIndexed))
        {
            ColorPalette palette = grey.Palette;
            for (int i = 0; i < 256; i++)
            {
                palette.Entries[i] = Color.FromArgb(i, i, i);
            }
            grey.Palette = palette;
            BitmapData data = grey.LockBits(new Rectangle(0, 0, 8, 4), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
            byte[] row = { 90, 90, 90, 90, 200, 200, 200, 200 };
            for (int y = 0; y < 4; y++)
            {
                // Rows start Stride bytes apart, which can be more than the 8 pixel bytes.
                System.Runtime.InteropServices.Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, 8);
            }
            grey.UnlockBits(data);
            grey.Save(path, ImageFormat.Bmp);
        }
        using (SidImage image = Open(path))
        using (Bitmap bitmap = image.GetBitmap(4, 2, 8, 4))
        {
            Assert.Equal(Color.FromArgb(90, 90, 90).ToArgb(), bitmap.GetPixel(0, 0).ToArgb());
            Assert.Equal(Color.FromArgb(200, 200, 200).ToArgb(), bitmap.GetPixel(7, 3).ToArgb());
        }
    }

    [Fact]
    public void NoPixelsWithoutAnImageOrOutsideIt()
    {
        string saved = NewFile(".bmp");
        using (SidImage image = new SidImage())
        {
            Assert.False(image.Load(NewFile(".png")));
            Assert.Null(image.GetBitmap(10, 10, 4, 4));
            Assert.True(image.Load(NewImage(200, 100)));
            // Centre 190 with width 40 runs to x = 210, past the 200-pixel width.
            Assert.Null(image.SaveBitmap(saved, 190, 50, 40, 20));
            Assert.False(File.Exists(saved));
            image.Dispose();
            Assert.Null(image.GetBitmap(10, 10, 4, 4));
        }
    }

    [Fact]
    public void MaxLevelIsHowOftenTheImageHalves()
    {
        using (SidImage image = new SidImage())
        {
            Assert.Equal(0, image.GetMaxLevel());
            Assert.True(image.Load(NewImage(200, 100)));
            // The smaller side, 100, halves six times to 1 in integer steps: 50, 25, 12, 6, 3, 1.
            Assert.Equal(6, image.GetMaxLevel());
        }
    }

    [Fact]
    public void GeoreferenceComesFromTheWorldFile()
    {
        string path = NewImage(20, 20);
        double value = -1;
        using (SidImage image = Open(path))
        {
            Assert.False(image.GetXResolution(ref value));
            // Without a world file the getter returns false and leaves its argument untouched.
            Assert.Equal(-1, value);
        }
        // The lines are x resolution, y rotation, x rotation, y resolution, upper-left x and
        // upper-left y, the order in which the final assertion reads them back.
        File.WriteAllLines(Path.ChangeExtension(path, ".sdw"), new[] { "2.5", "0.1", "0.2", "-2.5", "1000.5", "2000.5" });
        double xResolution = 0, yRotation = 0, xRotation = 0, yResolution = 0, xu = 0, yu = 0;
        using (SidImage image = Open(path))
        {
            Assert.True(image.GetXResolution(ref xResolution) && image.GetYRotate(ref yRotation) && image.GetXRotate(ref xRotation)
                && image.GetYResolution(ref yResolution) && image.GetXU(ref xu) && image.GetYU(ref yu));
        }
        Assert.Equal(new[] { 2.5, 0.1, 0.2, -2.5, 1000.5, 2000.5 }, new[] { xResolution, yRotation, xRotation, yResolution, xu, yu });
    }

    [Fact]
    public void LockedImageReadsOnlyOnceUnlocked()
    {
        string path = NewImage(20, 20);
        // The password is the file's first line, so the trailing newline is not part of it.
        File.WriteAllText(Path.ChangeExtension(path, ".pwd"), "secret\n");
        using (SidImage image = Open(path))
        {
            Assert.True(image.IsLocked());
            Assert.Null(image.GetBitmap(10, 10, 4, 4));
            Assert.False(image.SetPassword("wrong"));
            Assert.True(image.IsLocked());
            Assert.True(image.SetPassword("secret"));
            Assert.False(image.IsLocked());
            Assert.NotNull(image.GetBitmap(10, 10, 4, 4));
        }
    }
}
