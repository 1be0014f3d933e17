' Example of the 001 client, with its endpoint in App.config: opens it, prints the service's data
' sources and the index build's result, then closes it, each step on the Completed event of the one before.
Module Program
    Private ReadOnly Finished As New System.Threading.ManualResetEvent(False)
    Private WithEvents Client As New GeoCoderBuildIndexFileServiceClient()

    Sub Main()
        Client.OpenAsync()
        Finished.WaitOne()
    End Sub

    Private Function Failed(e As System.ComponentModel.AsyncCompletedEventArgs) As Boolean
        If e.Error Is Nothing Then Return False
        Console.WriteLine("Error: " & e.Error.GetType().Name & ": " & e.Error.GetBaseException().Message)
        Finished.Set()
        Return True
    End Function

    Private Sub Client_OpenCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles Client.OpenCompleted
        If Not Failed(e) Then Client.GetDataSourceAsync()
    End Sub

    Private Sub Client_GetDataSourceCompleted(sender As Object, e As GetDataSourceCompletedEventArgs) Handles Client.GetDataSourceCompleted
        If Failed(e) Then Return
        For Each source In e.Result
            Console.WriteLine(source.Key & " = " & source.Value)
        Next
        Client.BuildIndexFileAsync()
    End Sub

    Private Sub Client_BuildIndexFileCompleted(sender As Object, e As BuildIndexFileCompletedEventArgs) Handles Client.BuildIndexFileCompleted
        If Failed(e) Then Return
        Console.WriteLine("Index built: " & e.Result)
        Client.CloseAsync()
    End Sub

    Private Sub Client_CloseCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles Client.CloseCompleted
        If Not Failed(e) Then Console.WriteLine("Closed")
        Finished.Set()
    End Sub
End Module
