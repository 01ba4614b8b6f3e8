Imports AutoUpdate.wsupdate
Imports Xunit

''' <summary>
''' These tests only build clients and set properties, so they need no running server.
''' </summary>
Public Class UpdateFileServiceTests

    <Fact>
    Public Sub NewClientTakesTheSettingsAddressWithoutDefaultCredentials()
        Dim service As New UpdateFileService()
        Assert.Equal("https://www.updates.example/UpdateFileService.asmx", service.Url)
        Assert.False(service.UseDefaultCredentials)
    End Sub

    <Fact>
    Public Sub CallersDefaultCredentialsStayWhenUrlLeavesLocalhost()
        Dim service As New UpdateFileService()
        ' The caller turns credentials on while Url is at localhost; moving Url back to the remote
        ' address must leave that choice at True.
        service.Url = "http://localhost:8765/UpdateFileService.asmx"
        service.UseDefaultCredentials = True
        service.Url = "https://www.updates.example/UpdateFileService.asmx"
        Assert.True(service.UseDefaultCredentials)
    End Sub
End Class
