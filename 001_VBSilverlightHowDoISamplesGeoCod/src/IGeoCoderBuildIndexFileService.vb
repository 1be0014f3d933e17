' Client-side WCF contract for two service operations, each split into an asynchronous Begin/End
' pair; End takes the IAsyncResult that Begin returned.
Option Strict On
Option Explicit On



''' <summary>
''' Client endpoint configuration binds to this contract by this ConfigurationName.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService")>  _
Public Interface IGeoCoderBuildIndexFileService
    
    ''' <summary>
    ''' AsyncPattern:=true pairs this Begin method with EndGetDataSource as one operation.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IGeoCoderBuildIndexFileService/GetDataSource", ReplyAction:="http://tempuri.org/IGeoCoderBuildIndexFileService/GetDataSourceResponse")>  _
    Function BeginGetDataSource(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    
    ''' <summary>
    ''' Yields the data source as string key/value pairs.
    ''' </summary>
    Function EndGetDataSource(ByVal result As System.IAsyncResult) As Global.System.Collections.Generic.Dictionary(Of String, String)
    
    <System.ServiceModel.OperationContractAttribute(AsyncPattern:=true, Action:="http://tempuri.org/IGeoCoderBuildIndexFileService/BuildIndexFile", ReplyAction:="http://tempuri.org/IGeoCoderBuildIndexFileService/BuildIndexFileResponse")>  _
    Function BeginBuildIndexFile(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
    
    ''' <summary>
    ''' Completes the build call begun by BeginBuildIndexFile and yields its Boolean reply.
    ''' </summary>
    Function EndBuildIndexFile(ByVal result As System.IAsyncResult) As Boolean
    
End Interface
