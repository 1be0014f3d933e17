' Client proxy for a remote service contract with two parameterless operations, GetDataSource,
' which returns a string-to-string dictionary, and BuildIndexFile, which returns a Boolean. Each
' operation can be called as a Begin/End pair or through an XxxAsync method that raises an
' XxxCompleted event. An XxxAsync call hands three cached delegates to ClientBase.InvokeAsync,
' which calls OnBeginXxx, then OnEndXxx when the call finishes, and finally posts OnXxxCompleted.
' Begin/End calls go through Channel, which CreateChannel supplies as the nested channel class,
' where each call becomes a named BeginInvoke/EndInvoke. Opening and closing the client follow the
' same three-delegate pattern through ICommunicationObject.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Net
Imports System.ServiceModel
Imports System.Threading



''' <summary>
''' Event data for GetDataSourceCompleted, built by OnGetDataSourceCompleted from the results array
''' that OnEndGetDataSource produced.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class GetDataSourceCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the array returned by OnEndGetDataSource, whose only element is the dictionary.
    ''' </summary>
    Private results() As Object
    
    Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' Error, Cancelled and UserState are passed to the base class, so the inherited properties
        ' and the check in Result use them.
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            ' AsyncCompletedEventArgs throws here if the call reported an error or was cancelled,
            ' so handlers should check Error or Cancelled before reading Result.
            Me.RaiseExceptionIfNecessary
            ' Element 0 is where OnEndGetDataSource put the dictionary.
            Return CType(Me.results(0),System.Collections.Generic.Dictionary(Of String, String))
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class BuildIndexFileCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Holds the array returned by OnEndBuildIndexFile, whose only element is the boxed Boolean.
    ''' </summary>
    Private results() As Object
    
    Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        ' Error, Cancelled and UserState go to the base class so that Result can check them.
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As Boolean
        Get
            ' Throws instead of returning a value when the call failed or was cancelled.
            Me.RaiseExceptionIfNecessary
            ' Unboxes the Boolean that OnEndBuildIndexFile stored at index 0.
            Return CType(Me.results(0),Boolean)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class GeoCoderBuildIndexFileServiceClient
    Inherits System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService)
    Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService
    
    ''' <summary>
    ''' The twelve delegate fields form four groups of begin, end and completion callbacks, one
    ''' group each for GetDataSource, BuildIndexFile, Open and Close. Each field is filled on the
    ''' first matching XxxAsync call and reused after that.
    ''' </summary>
    Private onBeginGetDataSourceDelegate As BeginOperationDelegate

    Private onEndGetDataSourceDelegate As EndOperationDelegate

    ''' <summary>
    ''' ClientBase.InvokeAsync posts the completion through a SendOrPostCallback so that the
    ''' Completed event runs on the synchronization context of the caller.
    ''' </summary>
    Private onGetDataSourceCompletedDelegate As System.Threading.SendOrPostCallback

    Private onBeginBuildIndexFileDelegate As BeginOperationDelegate

    Private onEndBuildIndexFileDelegate As EndOperationDelegate

    Private onBuildIndexFileCompletedDelegate As System.Threading.SendOrPostCallback

    ''' <summary>
    ''' The Open and Close groups let the client's own open and close run through the same
    ''' InvokeAsync path as the service operations.
    ''' </summary>
    Private onBeginOpenDelegate As BeginOperationDelegate

    Private onEndOpenDelegate As EndOperationDelegate

    Private onOpenCompletedDelegate As System.Threading.SendOrPostCallback

    Private onBeginCloseDelegate As BeginOperationDelegate

    Private onEndCloseDelegate As EndOperationDelegate

    Private onCloseCompletedDelegate As System.Threading.SendOrPostCallback
    
    '''<remarks/>
    Public Sub New()
        ' Takes the binding and address from the default endpoint in the client configuration.
        MyBase.New
    End Sub
    
    '''<remarks/>
    Public Sub New(ByVal endpointConfigurationName As String)
        ' Chooses a named endpoint from the client configuration.
        MyBase.New(endpointConfigurationName)
    End Sub
    
    '''<remarks/>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        ' Uses the named endpoint configuration but replaces its address with the given string.
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    '''<remarks/>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    '''<remarks/>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        ' Takes the binding and address directly, without reading endpoint configuration.
        MyBase.New(binding, remoteAddress)
    End Sub
    
    '''<remarks/>
    Public Property CookieContainer() As System.Net.CookieContainer
        Get
            ' The cookie manager is a property of the inner channel. Judging by the setter's
            ' message, it exists only when the binding has an HttpCookieContainerBindingElement.
            Dim cookieManager As System.ServiceModel.Channels.IHttpCookieContainerManager = Me.InnerChannel.GetProperty(Of System.ServiceModel.Channels.IHttpCookieContainerManager)
            If (Not (cookieManager) Is Nothing) Then
                Return cookieManager.CookieContainer
            Else
                ' If there is no cookie manager, the getter returns Nothing, while the setter
                ' throws in the same case.
                Return Nothing
            End If
        End Get
        Set
            Dim cookieManager As System.ServiceModel.Channels.IHttpCookieContainerManager = Me.InnerChannel.GetProperty(Of System.ServiceModel.Channels.IHttpCookieContainerManager)
            If (Not (cookieManager) Is Nothing) Then
                cookieManager.CookieContainer = value
            Else
                Throw New System.InvalidOperationException("Unable to set the CookieContainer. Please make sure the binding contains an HttpCookieContainerBindingElement.")
            End If
        End Set
    End Property
    
    '''<remarks/>
    Public Event GetDataSourceCompleted As System.EventHandler(Of GetDataSourceCompletedEventArgs)
    
    '''<remarks/>
    Public Event BuildIndexFileCompleted As System.EventHandler(Of BuildIndexFileCompletedEventArgs)
    
    '''<remarks/>
    Public Event OpenCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    Public Event CloseCompleted As System.EventHandler(Of System.ComponentModel.AsyncCompletedEventArgs)
    
    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function BeginGetDataSource(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.BeginGetDataSource
        ' Channel is the object returned by CreateChannel, so this call reaches the nested channel
        ' class.
        Return MyBase.Channel.BeginGetDataSource(callback, asyncState)
    End Function
    
    '''<remarks/>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function EndGetDataSource(ByVal result As System.IAsyncResult) As System.Collections.Generic.Dictionary(Of String, String) Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.EndGetDataSource
        Return MyBase.Channel.EndGetDataSource(result)
    End Function
    
    ''' <summary>
    ''' The operation has no parameters, so inValues (always Nothing from GetDataSourceAsync) is
    ''' ignored. Casting Me to the contract makes this call the public BeginGetDataSource.
    ''' </summary>
    Private Function OnBeginGetDataSource(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return CType(Me,VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).BeginGetDataSource(callback, asyncState)
    End Function
    
    Private Function OnEndGetDataSource(ByVal result As System.IAsyncResult) As Object()
        ' EndGetDataSource rethrows any service or transport fault. InvokeAsync then reports the
        ' fault as the Error of the completion event.
        Dim retVal As System.Collections.Generic.Dictionary(Of String, String) = CType(Me,VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).EndGetDataSource(result)
        ' InvokeAsync expects an object array. This single-element array becomes results in
        ' GetDataSourceCompletedEventArgs.
        Return New Object() {retVal}
    End Function
    
    Private Sub OnGetDataSourceCompleted(ByVal state As Object)
        ' If no handler is attached, no event args are built and the result is dropped.
        If (Not (Me.GetDataSourceCompletedEvent) Is Nothing) Then
            ' InvokeAsync passes its own completion args as state. They carry Results, Error,
            ' Cancelled and UserState.
            Dim e As System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs)
            RaiseEvent GetDataSourceCompleted(Me, New GetDataSourceCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
        End If
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetDataSourceAsync()
        ' Calls the other overload with no user state, so handlers see Nothing in UserState.
        Me.GetDataSourceAsync(Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetDataSourceAsync(ByVal userState As Object)
        ' The delegates are created on the first call only. Later calls reuse the same instances.
        If (Me.onBeginGetDataSourceDelegate Is Nothing) Then
            Me.onBeginGetDataSourceDelegate = AddressOf Me.OnBeginGetDataSource
        End If
        If (Me.onEndGetDataSourceDelegate Is Nothing) Then
            Me.onEndGetDataSourceDelegate = AddressOf Me.OnEndGetDataSource
        End If
        If (Me.onGetDataSourceCompletedDelegate Is Nothing) Then
            Me.onGetDataSourceCompletedDelegate = AddressOf Me.OnGetDataSourceCompleted
        End If
        ' Nothing is passed as the in values because GetDataSource takes no arguments.
        MyBase.InvokeAsync(Me.onBeginGetDataSourceDelegate, Nothing, Me.onEndGetDataSourceDelegate, Me.onGetDataSourceCompletedDelegate, userState)
    End Sub
    
    ''' <summary>
    ''' Begin half of the BuildIndexFile pair. It goes through Channel to the nested channel class.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function BeginBuildIndexFile(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.BeginBuildIndexFile
        Return MyBase.Channel.BeginBuildIndexFile(callback, asyncState)
    End Function
    
    ''' <summary>
    ''' End half of the pair. It returns the service's Boolean or rethrows the fault of the call.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Function EndBuildIndexFile(ByVal result As System.IAsyncResult) As Boolean Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.EndBuildIndexFile
        Return MyBase.Channel.EndBuildIndexFile(result)
    End Function
    
    Private Function OnBeginBuildIndexFile(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Like OnBeginGetDataSource, this ignores inValues and routes through the public interface
        ' method.
        Return CType(Me,VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).BeginBuildIndexFile(callback, asyncState)
    End Function
    
    Private Function OnEndBuildIndexFile(ByVal result As System.IAsyncResult) As Object()
        Dim retVal As Boolean = CType(Me,VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).EndBuildIndexFile(result)
        ' Boxes the Boolean into a one-element array, which BuildIndexFileCompletedEventArgs reads
        ' as element 0.
        Return New Object() {retVal}
    End Function
    
    Private Sub OnBuildIndexFileCompleted(ByVal state As Object)
        ' Without a handler, the completion is dropped.
        If (Not (Me.BuildIndexFileCompletedEvent) Is Nothing) Then
            Dim e As System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs)
            RaiseEvent BuildIndexFileCompleted(Me, New BuildIndexFileCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState))
        End If
    End Sub
    
    '''<remarks/>
    Public Overloads Sub BuildIndexFileAsync()
        ' The parameterless overload sends Nothing as the user state.
        Me.BuildIndexFileAsync(Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub BuildIndexFileAsync(ByVal userState As Object)
        ' The three delegates are created once and cached, in the same way as for
        ' GetDataSourceAsync.
        If (Me.onBeginBuildIndexFileDelegate Is Nothing) Then
            Me.onBeginBuildIndexFileDelegate = AddressOf Me.OnBeginBuildIndexFile
        End If
        If (Me.onEndBuildIndexFileDelegate Is Nothing) Then
            Me.onEndBuildIndexFileDelegate = AddressOf Me.OnEndBuildIndexFile
        End If
        If (Me.onBuildIndexFileCompletedDelegate Is Nothing) Then
            Me.onBuildIndexFileCompletedDelegate = AddressOf Me.OnBuildIndexFileCompleted
        End If
        ' No in values are passed because BuildIndexFile takes no parameters.
        MyBase.InvokeAsync(Me.onBeginBuildIndexFileDelegate, Nothing, Me.onEndBuildIndexFileDelegate, Me.onBuildIndexFileCompletedDelegate, userState)
    End Sub
    
    Private Function OnBeginOpen(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' BeginOpen is called through ICommunicationObject, so the open runs on the client's
        ' communication-object state machine.
        Return CType(Me,System.ServiceModel.ICommunicationObject).BeginOpen(callback, asyncState)
    End Function
    
    Private Function OnEndOpen(ByVal result As System.IAsyncResult) As Object()
        CType(Me,System.ServiceModel.ICommunicationObject).EndOpen(result)
        ' Opening produces no value. For that reason OnOpenCompleted raises plain
        ' AsyncCompletedEventArgs with no Result.
        Return Nothing
    End Function
    
    Private Sub OnOpenCompleted(ByVal state As Object)
        ' Runs only if something is subscribed to OpenCompleted. Otherwise errors from EndOpen are
        ' not reported.
        If (Not (Me.OpenCompletedEvent) Is Nothing) Then
            Dim e As System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs)
            RaiseEvent OpenCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
        End If
    End Sub
    
    '''<remarks/>
    Public Overloads Sub OpenAsync()
        ' The parameterless overload uses Nothing as the user state.
        Me.OpenAsync(Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub OpenAsync(ByVal userState As Object)
        ' The Open delegates are cached on first use.
        If (Me.onBeginOpenDelegate Is Nothing) Then
            Me.onBeginOpenDelegate = AddressOf Me.OnBeginOpen
        End If
        If (Me.onEndOpenDelegate Is Nothing) Then
            Me.onEndOpenDelegate = AddressOf Me.OnEndOpen
        End If
        If (Me.onOpenCompletedDelegate Is Nothing) Then
            Me.onOpenCompletedDelegate = AddressOf Me.OnOpenCompleted
        End If
        MyBase.InvokeAsync(Me.onBeginOpenDelegate, Nothing, Me.onEndOpenDelegate, Me.onOpenCompletedDelegate, userState)
    End Sub
    
    Private Function OnBeginClose(ByVal inValues() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Closing goes through ICommunicationObject.BeginClose in the same way as opening.
        Return CType(Me,System.ServiceModel.ICommunicationObject).BeginClose(callback, asyncState)
    End Function
    
    Private Function OnEndClose(ByVal result As System.IAsyncResult) As Object()
        CType(Me,System.ServiceModel.ICommunicationObject).EndClose(result)
        ' Closing also returns no value, so there is no results array.
        Return Nothing
    End Function
    
    Private Sub OnCloseCompleted(ByVal state As Object)
        ' An unobserved close completes silently, including any error captured from EndClose.
        If (Not (Me.CloseCompletedEvent) Is Nothing) Then
            Dim e As System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs = CType(state,System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).InvokeAsyncCompletedEventArgs)
            RaiseEvent CloseCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState))
        End If
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CloseAsync()
        ' Uses Nothing as the user state.
        Me.CloseAsync(Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub CloseAsync(ByVal userState As Object)
        ' The Close delegates are created on first use and then reused.
        If (Me.onBeginCloseDelegate Is Nothing) Then
            Me.onBeginCloseDelegate = AddressOf Me.OnBeginClose
        End If
        If (Me.onEndCloseDelegate Is Nothing) Then
            Me.onEndCloseDelegate = AddressOf Me.OnEndClose
        End If
        If (Me.onCloseCompletedDelegate Is Nothing) Then
            Me.onCloseCompletedDelegate = AddressOf Me.OnCloseCompleted
        End If
        MyBase.InvokeAsync(Me.onBeginCloseDelegate, Nothing, Me.onEndCloseDelegate, Me.onCloseCompletedDelegate, userState)
    End Sub
    
    ''' <summary>
    ''' ClientBase calls this to build the object behind Channel. Returning the nested class turns
    ''' each contract call into a named BeginInvoke or EndInvoke.
    ''' </summary>
    Protected Overrides Function CreateChannel() As VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService
        Return New GeoCoderBuildIndexFileServiceClientChannel(Me)
    End Function
    
    ''' <summary>
    ''' Channel implementation of the contract. Each method names its operation as a string and
    ''' passes an empty argument array to ChannelBase.
    ''' </summary>
    Private Class GeoCoderBuildIndexFileServiceClientChannel
        Inherits System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService).ChannelBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService)
        Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService
        
        Public Sub New(ByVal client As System.ServiceModel.ClientBase(Of VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService))
            ' Links the channel to its owning client so that ChannelBase sends calls over the
            ' client's inner channel.
            MyBase.New(client)
        End Sub
        
        Public Function BeginGetDataSource(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.BeginGetDataSource
            ' An upper bound of -1 declares a zero-length array, which matches the operation's
            ' empty parameter list.
            Dim _args(-1) As Object
            ' The string must match the contract's operation name, or ChannelBase cannot find the
            ' operation.
            Dim _result As System.IAsyncResult = MyBase.BeginInvoke("GetDataSource", _args, callback, asyncState)
            Return _result
        End Function
        
        Public Function EndGetDataSource(ByVal result As System.IAsyncResult) As System.Collections.Generic.Dictionary(Of String, String) Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.EndGetDataSource
            Dim _args(-1) As Object
            ' EndInvoke returns Object. The cast works only if the reply really is a
            ' string-to-string dictionary.
            Dim _result As System.Collections.Generic.Dictionary(Of String, String) = CType(MyBase.EndInvoke("GetDataSource", _args, result),System.Collections.Generic.Dictionary(Of String, String))
            Return _result
        End Function
        
        Public Function BeginBuildIndexFile(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.BeginBuildIndexFile
            Dim _args(-1) As Object
            ' Same pattern as BeginGetDataSource, using the BuildIndexFile operation name.
            Dim _result As System.IAsyncResult = MyBase.BeginInvoke("BuildIndexFile", _args, callback, asyncState)
            Return _result
        End Function
        
        Public Function EndBuildIndexFile(ByVal result As System.IAsyncResult) As Boolean Implements VB_Silverlight_HowDoISamples.GeoCoderBuildIndexFileService.IGeoCoderBuildIndexFileService.EndBuildIndexFile
            Dim _args(-1) As Object
            ' Unboxes the reply to Boolean. That reply becomes the Result seen by
            ' BuildIndexFileCompleted handlers.
            Dim _result As Boolean = CType(MyBase.EndInvoke("BuildIndexFile", _args, result),Boolean)
            Return _result
        End Function
    End Class
End Class
