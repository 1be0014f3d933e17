// Example of SidImage: loads an image and saves the region of width x height pixels centred on
// (cx, cy) at full resolution, downscaled to a quarter and upscaled four times.
// Usage: SidImageExample.exe <image> <output folder> <cx> <cy> <width> <height>
using System;
using System.IO;
using MapSuiteMrSids;

static class Program
{
    static void Main(string[] args)
    {
        int cx = int.Parse(args[2]), cy = int.Parse(args[3]), width = int.Parse(args[4]), height = int.Parse(args[5]);
        using (SidImage image = new SidImage())
        {
            if (!image.Load(args[0]))
            {
                Console.WriteLine("Can't open " + args[0]);
                return;
            }
            Directory.CreateDirectory(args[1]);
            Report("region.bmp", image.SaveBitmap(Path.Combine(args[1], "region.bmp"), cx, cy, width, height));
            Report("downscaled.bmp", image.SaveScaledBitmap(Path.Combine(args[1], "downscaled.bmp"), cx, cy, width, height, width / 4, height / 4));
            Report("upscaled.bmp", image.SaveScaledBitmap(Path.Combine(args[1], "upscaled.bmp"), cx, cy, width, height, width * 4, height * 4));
        }
    }

    static void Report(string name, System.Drawing.Bitmap saved)
    {
        Console.WriteLine(saved == null ? name + ": the region does not lie within the image" : name + ": " + saved.Width + " x " + saved.Height);
    }
}
