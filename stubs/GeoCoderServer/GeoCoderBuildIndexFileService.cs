// Stand-in for the GeoCoder index service's server, which is not in the project: it hosts the
// IGeoCoderBuildIndexFileService contract with BasicHttpBinding over a folder of data files.
// Usage: GeoCoderServer.exe <http address on 127.0.0.1> <data folder>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading;

namespace GeoCoderServer
{
    [ServiceContract]
    public interface IGeoCoderBuildIndexFileService
    {
        [OperationContract]
        Dictionary<string, string> GetDataSource();

        [OperationContract]
        bool BuildIndexFile();
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class GeoCoderBuildIndexFileService : IGeoCoderBuildIndexFileService
    {
        public const string IndexFileName = "GeoCoder.index";
        private readonly string dataFolder;

        public GeoCoderBuildIndexFileService(string dataFolder)
        {
            this.dataFolder = Path.GetFullPath(dataFolder);
        }

        // One pair per data file: its name and its full path.
        public Dictionary<string, string> GetDataSource()
        {
            return Directory.GetFiles(dataFolder).Where(file => Path.GetFileName(file) != IndexFileName)
                .ToDictionary(file => Path.GetFileName(file), file => file);
        }

        // Writes an index that lists every data source; with none, writes nothing.
        public bool BuildIndexFile()
        {
            Dictionary<string, string> sources = GetDataSource();
            if (sources.Count == 0)
            {
                return false;
            }
            File.WriteAllLines(Path.Combine(dataFolder, IndexFileName), sources.Select(source => source.Key + "\t" + source.Value));
            return true;
        }

        public static ServiceHost Start(string address, string dataFolder)
        {
            ServiceHost host = new ServiceHost(new GeoCoderBuildIndexFileService(dataFolder));
            host.AddServiceEndpoint(typeof(IGeoCoderBuildIndexFileService), new BasicHttpBinding(), address);
            host.Open();
            return host;
        }

        static void Main(string[] args)
        {
            using (Start(args[0], args[1]))
            {
                Console.WriteLine("GeoCoder index service at {0} over {1}", args[0], Path.GetFullPath(args[1]));
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
