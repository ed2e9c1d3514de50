Imports System.Net

Public Class clsUpdateTests
    <Fact>
    Public Sub CheckUpdateReturnsOnlyAHigherListedVersion()
        Using server As New UpdateServer("NameParseCheck 1.10.0" & vbCrLf & "Other 2.0.0" & vbCrLf)
            ' Routes clsUpdate's web requests to the local server, whose Answer accepts a
            ' proxy-style request line ending in /Versions.txt.
            WebRequest.DefaultWebProxy = New WebProxy(server.Address)
            ' 1.10.0 beats 1.9.0, so versions compare by number rather than as text; an equal or
            ' lower listed version yields an empty string.
            Assert.Equal("1.10.0", clsUpdate.CheckUpdate("NameParseCheck", "1.9.0"))
            Assert.Equal("", clsUpdate.CheckUpdate("NameParseCheck", "1.10.0"))
            Assert.Equal("", clsUpdate.CheckUpdate("NameParseCheck", "2.0.0"))
            Assert.Equal("", clsUpdate.CheckUpdate("Unlisted", "1.0.0"))

            ' NameParseCheck's own assembly is version 1.0.0.
            server.Versions = "NameParseCheck 1.0.1"
            Assert.Equal("1.0.1", clsUpdate.CheckUpdate(GetType(clsName).Assembly))
            server.Versions = "NameParseCheck 1.0.0"
            Assert.Equal("", clsUpdate.CheckUpdate(GetType(clsName).Assembly))
        End Using
    End Sub
End Class
