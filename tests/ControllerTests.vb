Imports System.IO
Imports Xunit

Public Class ControllerTests
    Private ReadOnly Controller As New PelveTec.Controller

    <Fact>
    Public Sub ConvertPreferenceFileReadsKeyValueLines()
        Dim ConfigFile As String = Path.GetTempFileName()
        File.WriteAllLines(ConfigFile, {"FullScreen=False", "ThemeColour1=#FF0000", "ProjectFolder=C:\Club=2024", "not a setting", ""})
        Dim Values = Controller.ConvertPreferenceFile(ConfigFile)
        File.Delete(ConfigFile)

        Assert.Equal(3, Values.Count)
        Assert.Equal("False", Values("FullScreen"))
        Assert.Equal("#FF0000", Values("ThemeColour1"))
        Assert.Equal("C:\Club=2024", Values("ProjectFolder"))
    End Sub

    <Fact>
    Public Sub IsValidFileNameRefusesWindowsReservedCharacters()
        Assert.True(Controller.IsValidFileName("Season 2024"))
        Assert.False(Controller.IsValidFileName("Season: 2024?"))
        Assert.False(Controller.IsValidFileName("  "))
    End Sub
End Class
