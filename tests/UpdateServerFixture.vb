Imports System
Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Starts the update service's stand-in on a folder of a few files for the call tests, and
''' stops it at the end.
''' </summary>
Public Class UpdateServerFixture
    Implements IDisposable

    Public Shared ReadOnly FileNames() As String = {"data.zip", "readme.txt", "setup.exe"}

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Private ReadOnly server As Process

    Public Sub New()
        Directory.CreateDirectory(folder)
        For Each name As String In FileNames
            File.WriteAllText(Path.Combine(folder, name), name)
        Next
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateServer.exe") & """ """ & folder & """")
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        server = Process.Start(start)
        ' The stand-in writes its one line once it listens.
        server.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
        Directory.Delete(folder, True)
    End Sub
End Class
