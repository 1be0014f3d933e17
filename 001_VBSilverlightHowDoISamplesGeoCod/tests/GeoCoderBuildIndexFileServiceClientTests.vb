''' <summary>
''' Tests the service client against a real service host on a loopback port. Most tests build a
''' temporary data folder with NewFolder, take an address from FreeAddress and start
''' GeoCoderServer.GeoCoderBuildIndexFileService on it for that folder. WaitFor drives one async
''' call at a time, turning each Completed event into a blocking return value. The calls follow the
''' client's order: open, list data sources, then close; or a single index build; or a call to an
''' address where nothing listens.
''' </summary>
Public Class GeoCoderBuildIndexFileServiceClientTests
    ''' <summary>
    ''' Each file's content is its own name, so files are non-empty and easy to tell apart. A random
    ''' folder name under the temp path keeps tests from sharing files. Called with no names, it
    ''' returns an empty folder.
    ''' </summary>
    Private Shared Function NewFolder(ParamArray dataFiles() As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        For Each name In dataFiles
            File.WriteAllText(Path.Combine(folder, name), name)
        Next
        Return folder
    End Function

    ''' <summary>
    ''' Binding port 0 makes the OS choose an unused port. The port is read back and the listener
    ''' stopped, so the service host can bind it.
    ''' </summary>
    Private Shared Function FreeAddress() As String
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return "http://127.0.0.1:" & port & "/GeoCoderBuildIndexFileService.svc"
    End Function

    ''' <summary>
    ''' The caller gets the handler and must both attach it and start the call. The handler stores
    ''' the event args and signals. The wait lasts up to 30000 ms, and the test fails if no event
    ''' arrives, so the result is read only after the signal.
    ''' </summary>
    Private Shared Function WaitFor(Of T As AsyncCompletedEventArgs)(subscribeAndStart As Action(Of EventHandler(Of T))) As T
        Dim result As T = Nothing
        Using done As New ManualResetEvent(False)
            subscribeAndStart(Sub(sender, e)
                                  result = e
                                  done.Set()
                              End Sub)
            Assert.True(done.WaitOne(30000), "no Completed event")
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returning from inside the Using means the host is disposed only after WaitFor has received
    ''' the Completed event.
    ''' </summary>
    Private Shared Function BuildIndexFile(folder As String) As BuildIndexFileCompletedEventArgs
        Dim address = FreeAddress()
        Using host = GeoCoderServer.GeoCoderBuildIndexFileService.Start(address, folder)
            Dim client As New GeoCoderBuildIndexFileServiceClient(New BasicHttpBinding(), New EndpointAddress(address))
            Return WaitFor(Of BuildIndexFileCompletedEventArgs)(Sub(handler)
                                                                     AddHandler client.BuildIndexFileCompleted, handler
                                                                     client.BuildIndexFileAsync()
                                                                 End Sub)
        End Using
    End Function

    <Fact>
    Public Sub OpensListsTheDataSourcesAndCloses()
        Dim folder = NewFolder("roads.shp", "cities.shp")
        Dim address = FreeAddress()
        Using host = GeoCoderServer.GeoCoderBuildIndexFileService.Start(address, folder)
            Dim client As New GeoCoderBuildIndexFileServiceClient(New BasicHttpBinding(), New EndpointAddress(address))
            Dim opened = WaitFor(Of AsyncCompletedEventArgs)(Sub(handler)
                                                                 AddHandler client.OpenCompleted, handler
                                                                 client.OpenAsync()
                                                             End Sub)
            Assert.Null(opened.Error)
            Assert.Equal(CommunicationState.Opened, client.State)

            Dim sources = WaitFor(Of GetDataSourceCompletedEventArgs)(Sub(handler)
                                                                          AddHandler client.GetDataSourceCompleted, handler
                                                                          client.GetDataSourceAsync()
                                                                      End Sub)
            ' The service lists one entry per file, keyed by file name with the full path as
            ' value; for example "roads.shp" maps to Path.Combine(folder, "roads.shp").
            Assert.Equal(2, sources.Result.Count)
            Assert.Equal(Path.Combine(folder, "roads.shp"), sources.Result("roads.shp"))
            Assert.Equal(Path.Combine(folder, "cities.shp"), sources.Result("cities.shp"))

            Dim closed = WaitFor(Of AsyncCompletedEventArgs)(Sub(handler)
                                                                 AddHandler client.CloseCompleted, handler
                                                                 client.CloseAsync()
                                                             End Sub)
            Assert.Null(closed.Error)
            Assert.Equal(CommunicationState.Closed, client.State)
        End Using
    End Sub

    <Fact>
    Public Sub BuildIndexFileWritesAnIndexOnlyWhenThereAreDataSources()
        Dim folder = NewFolder("roads.shp", "cities.shp")
        Assert.True(BuildIndexFile(folder).Result)
        Dim index = File.ReadAllText(Path.Combine(folder, GeoCoderServer.GeoCoderBuildIndexFileService.IndexFileName))
        Assert.Contains(Path.Combine(folder, "roads.shp"), index)
        Assert.Contains(Path.Combine(folder, "cities.shp"), index)

        ' With no data files the build returns False and writes no index, so the folder stays
        ' empty.
        Dim empty = NewFolder()
        Assert.False(BuildIndexFile(empty).Result)
        Assert.Empty(Directory.GetFiles(empty))
    End Sub

    <Fact>
    Public Sub UnreachableServiceEndsWithErrorAndResultThrows()
        ' No host is started here, so nothing listens on the free port.
        Dim client As New GeoCoderBuildIndexFileServiceClient(New BasicHttpBinding(), New EndpointAddress(FreeAddress()))
        Dim sources = WaitFor(Of GetDataSourceCompletedEventArgs)(Sub(handler)
                                                                      AddHandler client.GetDataSourceCompleted, handler
                                                                      client.GetDataSourceAsync()
                                                                  End Sub)
        Assert.IsType(Of EndpointNotFoundException)(sources.Error)
        ' Once Error is set, reading Result throws a TargetInvocationException rather than the
        ' endpoint exception itself.
        Assert.Throws(Of Reflection.TargetInvocationException)(Function() sources.Result)
    End Sub
End Class
