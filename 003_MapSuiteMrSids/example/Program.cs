// Example of SidImage: loads an image and saves the region of width x height pixels centred on
// (cx, cy) at full resolution, downscaled to a quarter and upscaled four times, after printing its
// levels and georeference and unlocking it with the password when it is locked.
// Usage: SidImageExample.exe <image> <output folder> <cx> <cy> <width> <height> [password]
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
            Console.WriteLine("Levels: " + image.GetMaxLevel());
            double xResolution = 0, yResolution = 0, xu = 0, yu = 0, xRotation = 0, yRotation = 0;
            if (image.GetXResolution(ref xResolution) && image.GetYResolution(ref yResolution) && image.GetXU(ref xu) && image.GetYU(ref yu)
                && image.GetXRotate(ref xRotation) && image.GetYRotate(ref yRotation))
            {
                Console.WriteLine("Georeference: resolution {0} x {1}, upper left ({2}, {3}), rotation {4}, {5}", xResolution, yResolution, xu, yu, xRotation, yRotation);
            }
            else
            {
                Console.WriteLine("Georeference: none");
            }
            if (image.IsLocked() && !(args.Length > 6 && image.SetPassword(args[6])))
            {
                Console.WriteLine("The image is locked: give its password");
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
