namespace CSharp_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService {
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService")]
    public interface IGeoCoderBuildIndexFileService {
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/IGeoCoderBuildIndexFileService/GetDataSource", ReplyAction="http://tempuri.org/IGeoCoderBuildIndexFileService/GetDataSourceResponse")]
        System.IAsyncResult BeginGetDataSource(System.AsyncCallback callback, object asyncState);
        
        System.Collections.Generic.Dictionary<string, string> EndGetDataSource(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/IGeoCoderBuildIndexFileService/BuildIndexFile", ReplyAction="http://tempuri.org/IGeoCoderBuildIndexFileService/BuildIndexFileResponse")]
        System.IAsyncResult BeginBuildIndexFile(System.AsyncCallback callback, object asyncState);
        
        bool EndBuildIndexFile(System.IAsyncResult result);
    }
}
