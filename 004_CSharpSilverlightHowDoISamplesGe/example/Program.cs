// Example of the 004 contract: a ChannelFactory calls the GeoCoder index service through the
// contract's Begin/End pairs and prints what comes back. Usage: GeoCoderContractExample.exe [address]
using System;
using System.ServiceModel;
using CSharp_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService;

static class Program
{
    static void Main(string[] args)
    {
        string address = args.Length > 0 ? args[0] : "http://127.0.0.1:8733/GeoCoderBuildIndexFileService.svc";
        ChannelFactory<IGeoCoderBuildIndexFileService> factory = new ChannelFactory<IGeoCoderBuildIndexFileService>(new BasicHttpBinding(), address);
        IGeoCoderBuildIndexFileService service = factory.CreateChannel();
        foreach (var source in service.EndGetDataSource(service.BeginGetDataSource(null, null)))
        {
            Console.WriteLine(source.Key + " = " + source.Value);
        }
        Console.WriteLine("Index built: " + service.EndBuildIndexFile(service.BeginBuildIndexFile(null, null)));
        factory.Close();
    }
}
