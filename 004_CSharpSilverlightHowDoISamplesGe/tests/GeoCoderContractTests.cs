/*
 * Tests the GeoCoder contract end to end: a server hosts the service over a temp folder holding
 * two .shp files, and a ChannelFactory channel calls GetDataSource and BuildIndexFile through
 * their Begin/End pairs.
 */
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using CSharp_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService;
using Xunit;

public class GeoCoderContractTests
{
    [Fact]
    public void BeginEndPairsReturnTheDataSourcesAndBuildTheIndex()
    {
        string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(folder);
        File.WriteAllText(Path.Combine(folder, "roads.shp"), "roads");
        File.WriteAllText(Path.Combine(folder, "cities.shp"), "cities");
        // Port 0 lets the system pick a free port, which the service then takes once the listener
        // stops.
        TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        string address = "http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/GeoCoderBuildIndexFileService.svc";
        listener.Stop();

        using (GeoCoderServer.GeoCoderBuildIndexFileService.Start(address, folder))
        {
            IGeoCoderBuildIndexFileService service = new ChannelFactory<IGeoCoderBuildIndexFileService>(new BasicHttpBinding(), address).CreateChannel();
            // With a null callback and state, the End call waits for the result.
            var sources = service.EndGetDataSource(service.BeginGetDataSource(null, null));
            Assert.Equal(2, sources.Count);
            // Keys are file names and values are full paths.
            Assert.Equal(Path.Combine(folder, "roads.shp"), sources["roads.shp"]);
            Assert.Equal(Path.Combine(folder, "cities.shp"), sources["cities.shp"]);
            Assert.True(service.EndBuildIndexFile(service.BeginBuildIndexFile(null, null)));
            Assert.True(File.Exists(Path.Combine(folder, GeoCoderServer.GeoCoderBuildIndexFileService.IndexFileName)));
        }
    }
}
