Imports System
Imports System.Threading
Imports AutoUpdate.wsupdate

Module Program

    ''' <summary>
    ''' Resets itself after each WaitOne, so one event lets Main wait for each background call in
    ''' turn; both handlers Set it.
    ''' </summary>
    Private ReadOnly completed As New AutoResetEvent(False)

    Sub Main()
        Dim service As New UpdateFileService()
        Console.WriteLine("Url: " & service.Url)
        Console.WriteLine("UseDefaultCredentials: " & service.UseDefaultCredentials)
        ' Blocking calls come first and return their results directly before any handler is
        ' attached.
        Console.WriteLine(service.HelloWorld())
        For Each name As String In service.UpdateFile()
            Console.WriteLine(name)
        Next

        AddHandler service.HelloWorldCompleted, AddressOf OnHelloWorldCompleted
        AddHandler service.UpdateFileCompleted, AddressOf OnUpdateFileCompleted
        ' Each WaitOne holds Main until the matching handler has run, so UpdateFileAsync starts
        ' only after HelloWorld completes and the process cannot exit before the output appears.
        service.HelloWorldAsync()
        completed.WaitOne()
        service.UpdateFileAsync()
        completed.WaitOne()
    End Sub

    Private Sub OnHelloWorldCompleted(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)
        If (e.Error Is Nothing) Then
            Console.WriteLine("HelloWorldAsync: " & e.Result)
        Else
            Console.WriteLine("HelloWorldAsync failed: " & e.Error.Message)
        End If
        ' Set runs on both the success and the failure branch, so a failed call still releases
        ' Main.
        completed.Set()
    End Sub

    Private Sub OnUpdateFileCompleted(ByVal sender As Object, ByVal e As UpdateFileCompletedEventArgs)
        If (e.Error Is Nothing) Then
            Console.WriteLine("UpdateFileAsync: " & String.Join(", ", e.Result))
        Else
            Console.WriteLine("UpdateFileAsync failed: " & e.Error.Message)
        End If
        completed.Set()
    End Sub
End Module
