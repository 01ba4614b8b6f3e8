Imports System
Imports System.Linq
Imports System.Net
Imports System.Reflection
Imports System.Threading.Tasks
Imports AutoUpdate.wsupdate
Imports Xunit

Public Class CallTests
    Implements IClassFixture(Of UpdateServerFixture)

    Private ReadOnly service As New UpdateFileService()

    Public Sub New()
        service.Url = "http://localhost:8765/UpdateFileService.asmx"
    End Sub

    <Fact>
    Public Sub BlockingCallsAnswer()
        Assert.Equal("Hello World", service.HelloWorld())
        ' The server lists files in directory order, so the names are sorted before comparing them
        ' with FileNames, which is already in sorted order.
        Assert.Equal(UpdateServerFixture.FileNames, service.UpdateFile().OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Async Function BackgroundCallsRaiseTheirEventsWithResultsAndUserState() As Task
        ' Each TaskCompletionSource turns a completed event into a task the test can await.
        Dim hello As New TaskCompletionSource(Of HelloWorldCompletedEventArgs)()
        Dim update As New TaskCompletionSource(Of UpdateFileCompletedEventArgs)()
        AddHandler service.HelloWorldCompleted, Sub(sender, e) hello.SetResult(e)
        AddHandler service.UpdateFileCompleted, Sub(sender, e) update.SetResult(e)
        Dim helloState As New Object()
        Dim updateState As New Object()

        ' A second call starts only after the first has completed, so the events and states cannot
        ' be confused.
        service.HelloWorldAsync(helloState)
        Dim helloArgs As HelloWorldCompletedEventArgs = Await hello.Task
        service.UpdateFileAsync(updateState)
        Dim updateArgs As UpdateFileCompletedEventArgs = Await update.Task

        ' Assert.Same checks that the exact user-state object given to the call comes back in its
        ' event.
        Assert.Same(helloState, helloArgs.UserState)
        Assert.Equal("Hello World", helloArgs.Result)
        Assert.Same(updateState, updateArgs.UserState)
        Assert.Equal(UpdateServerFixture.FileNames, updateArgs.Result.OrderBy(Function(name) name))
    End Function

    <Fact>
    Public Async Function CancelAsyncCancelsThePendingCallOfItsUserState() As Task
        Dim update As New TaskCompletionSource(Of UpdateFileCompletedEventArgs)()
        AddHandler service.UpdateFileCompleted, Sub(sender, e) update.SetResult(e)
        Dim state As New Object()

        service.UpdateFileAsync(state)
        ' Cancelled right after starting, before a reply can arrive; the event still fires with
        ' Cancelled set, and reading Result then throws.
        service.CancelAsync(state)
        Dim updateArgs As UpdateFileCompletedEventArgs = Await update.Task

        Assert.True(updateArgs.Cancelled)
        Assert.Same(state, updateArgs.UserState)
        Assert.Throws(Of InvalidOperationException)(Function() updateArgs.Result)
    End Function

    <Fact>
    Public Async Function CallsFailWhereNothingListens() As Task
        ' Nothing listens on port 1, so the blocking call throws WebException, while the
        ' background call reports the same WebException through Error.
        service.Url = "http://localhost:1/UpdateFileService.asmx"
        Assert.Throws(Of WebException)(Function() service.HelloWorld())

        Dim hello As New TaskCompletionSource(Of HelloWorldCompletedEventArgs)()
        AddHandler service.HelloWorldCompleted, Sub(sender, e) hello.SetResult(e)
        service.HelloWorldAsync()
        Dim helloArgs As HelloWorldCompletedEventArgs = Await hello.Task

        Assert.IsType(Of WebException)(helloArgs.Error)
        Assert.Throws(Of TargetInvocationException)(Function() helloArgs.Result)
    End Function
End Class
