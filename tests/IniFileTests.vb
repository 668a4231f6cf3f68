''' <summary>
''' Checks that GetString looks up a key only inside its named section and ignores case in section
''' and key names. It also checks that spaces around "=" are trimmed and that the default comes back
''' when the section or key is missing.
''' </summary>
Public Class IniFileTests
    <Fact>
    Public Sub ReadsTheValueOfItsOwnSectionOnly()
        Dim strPath As String = Path.GetTempFileName()
        File.WriteAllLines(strPath, {"[General]", "StartWithLastProfile=1", "", "[Profile0]", "Name=default", "Path = Profiles/abc.default", "[Profile1]", "path=Profiles/xyz.work"})
        Dim objIni As New PriveTro.IniFile(strPath)
        Assert.Equal("Profiles/abc.default", objIni.GetString("Profile0", "Path", ""))
        Assert.Equal("Profiles/xyz.work", objIni.GetString("profile1", "Path", ""))
        Assert.Equal("", objIni.GetString("Profile2", "Path", ""))
        Assert.Equal("none", objIni.GetString("General", "Path", "none"))
    End Sub
End Class
