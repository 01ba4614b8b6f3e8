' Stand-in for the update service, not the real service: it serves HelloWorld and
' UpdateFile over SOAP 1.1 at http://localhost:8765/UpdateFileService.asmx, so that the
' client can be run and tested here. UpdateFile answers the names of the files in the
' folder given on the command line, read at each call.
Imports System
Imports System.IO
Imports System.Linq
Imports System.ServiceModel
Imports System.Threading

<ServiceContract([Namespace]:="https://www.updates.example/")>
Public Class UpdateServer

    Private Shared updateFolder As String

    <OperationContract(Action:="https://www.updates.example/HelloWorld"), XmlSerializerFormat>
    Public Function HelloWorld() As String
        Return "Hello World"
    End Function

    <OperationContract(Action:="https://www.updates.example/UpdateFile"), XmlSerializerFormat>
    Public Function UpdateFile() As String()
        Return Directory.GetFiles(updateFolder).Select(Function(file) Path.GetFileName(file)).ToArray()
    End Function

    Public Shared Sub Main(ByVal args() As String)
        updateFolder = args(0)
        Dim address As String = "http://localhost:8765/UpdateFileService.asmx"
        Dim host As New ServiceHost(GetType(UpdateServer))
        host.AddServiceEndpoint(GetType(UpdateServer), New BasicHttpBinding(), address)
        host.Open()
        Console.WriteLine("Serving " & updateFolder & " at " & address)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Class
