Imports System.IO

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

    ''' <summary>
    ''' Without a licence the program runs in demo mode: the vote file list holds the samples, and a VoteClass
    ''' keeps a sample's name as its vote file though no such file exists (ModifyPlayerList's demo path). The
    ''' samples' texts come from My.Resources, which Mono can't read once an incremental WPF build has added
    ''' System.Xaml's RootNamespaceAttribute to the assembly, so this test leaves them out.
    ''' </summary>
    <Fact>
    Public Sub DemoModeListsTheSampleVoteFiles()
        Dim Votes As New PelveTec.VoteClass
        Dim Samples As List(Of String) = Controller.VoteFileList()

        Assert.True(Controller.IsDemoMode())
        Assert.NotEmpty(Samples)
        For Each Name As String In Samples
            Votes.VoteFile = Name
            Assert.Equal(Name, Votes.VoteFile)
        Next
    End Sub
End Class
