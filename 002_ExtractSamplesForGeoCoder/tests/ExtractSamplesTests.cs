/*
 * Tests that ExtractSamples.Install unpacks the sample archives found in a HowDoISamples folder
 * two levels above the test assembly, with 7z.exe in Miscellaneous/InstallationFiles, and that it
 * throws InstallException once that tool is gone. The first test builds the folders and archives
 * itself. The second deletes the tool that the first copies in, so the two tests share files on
 * disk.
 */
using System.Collections;
using System.Configuration.Install;
using System.IO;
using System.IO.Compression;
using ExtractSamplesForGeoCoder;
using Xunit;

public class ExtractSamplesTests
{
    [Fact]
    public void InstallExtractsEveryArchiveThatIsThere()
    {
        string root = Directory.GetParent(Path.GetDirectoryName(typeof(ExtractSamples).Assembly.Location)).Parent.FullName;
        string samples = Path.Combine(root, "HowDoISamples"), tools = Path.Combine(root, "Miscellaneous", "InstallationFiles");
        // Clearing earlier output stops folders from a previous run from passing the checks.
        if (Directory.Exists(samples)) Directory.Delete(samples, true);
        Directory.CreateDirectory(tools);
        File.Copy("7z.exe", Path.Combine(tools, "7z.exe"), true);
        string[] archives = {
            "CSharp HowDoISamples/CSharp Silverlight HowDoISamples", "CSharp HowDoISamples/CSharp Silverlight HowDoISamples.Web",
            "VB HowDoISamples/VB Silverlight HowDoISamples", "VB HowDoISamples/VB Silverlight HowDoISamples.Web" };
        // The loop starts at 1, so the first archive is never created, and the test expects
        // Install to skip it rather than fail.
        for (int i = 1; i < archives.Length; i++)
        {
            string content = Path.Combine(samples, "content" + i);
            Directory.CreateDirectory(Path.Combine(content, "sub"));
            File.WriteAllText(Path.Combine(content, "sub", "sample.txt"), archives[i]);
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(samples, archives[i])));
            ZipFile.CreateFromDirectory(content, Path.Combine(samples, archives[i] + ".zip"));
        }

        new ExtractSamples().Install(new Hashtable());

        Assert.False(Directory.Exists(Path.Combine(samples, archives[0])));
        for (int i = 1; i < archives.Length; i++)
            Assert.Equal(archives[i], File.ReadAllText(Path.Combine(samples, archives[i], "sub", "sample.txt")));
    }

    [Fact]
    public void InstallFailsWhenTheExtractorIsMissing()
    {
        string root = Directory.GetParent(Path.GetDirectoryName(typeof(ExtractSamples).Assembly.Location)).Parent.FullName;
        File.Delete(Path.Combine(root, "Miscellaneous", "InstallationFiles", "7z.exe"));

        Assert.Throws<InstallException>(() => new ExtractSamples().Install(new Hashtable()));
    }
}
