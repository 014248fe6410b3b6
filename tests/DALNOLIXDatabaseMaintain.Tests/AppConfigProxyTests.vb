Imports System.IO

Public Class AppConfigProxyTests

    ''' <summary>
    ''' Each call makes a new temp folder holding an empty app.exe and an app.exe.config around
    ''' pConfig, so the tests never share a config file.
    ''' </summary>
    Private Shared Function newExe(ByVal pConfig As String) As String
        Dim xFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(xFolder)
        Dim xExe As String = Path.Combine(xFolder, "app.exe")
        File.WriteAllText(xExe, "")
        File.WriteAllText(xExe & ".config", "<?xml version=""1.0""?><configuration>" & pConfig & "</configuration>")
        Return xExe
    End Function

    <Fact>
    Public Sub ReadsAndWritesAppSettingsWithDefaults()
        Dim xExe As String = newExe("<appSettings><add key=""a"" value=""1""/></appSettings>")
        Dim xConfig As New AppConfigProxy(xExe)
        Assert.Equal("1", xConfig.getAppString("a", "x"))
        Assert.Equal("x", xConfig.getAppString("b", "x"))
        ' setAppString changes the existing key a, but on the missing key c nothing is saved, as
        ' xAgain shows; addAppSetting is what adds b.
        xConfig.setAppString("a", "2")
        xConfig.setAppString("c", "3")
        xConfig.addAppSetting("b", "4")

        ' A second proxy on the same exe reads the file again, so these assertions check what was
        ' written to disk.
        Dim xAgain As New AppConfigProxy(xExe)
        Assert.Equal("2", xAgain.getAppString("a", "x"))
        Assert.Equal("4", xAgain.getAppString("b", "x"))
        Assert.Equal("x", xAgain.getAppString("c", "x"))
    End Sub

    <Fact>
    Public Sub ReplacesAndReadsConnectionStringsWithDefaults()
        Dim xExe As String = newExe("")
        Dim xConfig As New AppConfigProxy(xExe)
        Assert.Equal("default", xConfig.readConnectionString("baseConnectionString", "default"))
        ' Saving the same name twice keeps only the second value; a name never saved reads back as
        ' the default.
        xConfig.saveConnectionString("baseConnectionString", "Data Source=one")
        xConfig.saveConnectionString("baseConnectionString", "Data Source=two")

        Dim xAgain As New AppConfigProxy(xExe)
        Assert.Equal("Data Source=two", xAgain.readConnectionString("baseConnectionString", "default"))
        Assert.Equal("default", xAgain.readConnectionString("other", "default"))
    End Sub
End Class
