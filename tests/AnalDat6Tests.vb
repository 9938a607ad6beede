Public Class AnalDat6Tests
    ''' <summary>Reads or saves path through the form as the menu opens it (InOut 0 reads, 1 saves).</summary>
    Private Shared Sub RunForm(mode As Integer, path As String)
        InOut = mode
        Using f As New AnalDat6
            f.Show()
            f.TextBox1.Text = path
            AnswerBoxes(Sub() f.Button1.PerformClick())
        End Using
    End Sub

    <Fact>
    Public Sub SavedModelReadsBackWithBackupAndRecentList()
        DirOpen = Path.GetTempPath()
        Dim saved = Path.Combine(DirOpen, "AnalDat6Test.dat")
        File.WriteAllText(saved, "old")
        RunForm(0, DataFile("model1.dat"))
        Dim n = NpointC, ne = NelemC, x = Xdata(n), z = Zdata(n)
        Koption(1) = 1
        RunForm(1, saved)
        Assert.Equal("old", File.ReadAllText(Path.Combine(DirOpen, "AnalDat6Test.bak")))
        NpointC = 0 : NelemC = 0
        RunForm(0, saved)
        Assert.Equal({n, ne}, {NpointC, NelemC})
        Assert.Equal({x, z}, {Xdata(n), Zdata(n)})
        Assert.Equal(saved, Fm)
        Assert.Equal(Path.Combine(DirOpen, "AnalDat6Test.rep"), Fy)
        ' Read again while already in slot 1: it must not appear twice.
        Assert.Equal({saved, DataFile("model1.dat")}, {UFileA(1), UFileA(2)})
    End Sub

    <Fact>
    Public Sub OtherProgramsFileIsRefused()
        DirOpen = Path.GetTempPath()
        RunForm(0, DataFile("model1.dat"))
        Dim n = NpointC
        Boxes.Clear()
        RunForm(0, DataFile("base_fem3d.dat"))
        Assert.Equal(DataFile("model1.dat"), Fm)
        Assert.Equal(n, NpointC)
        Assert.Contains(Boxes, Function(b) b.Contains("データファイルが違います"))
        ' An empty name cannot be written: the save is refused and Fm stays.
        Boxes.Clear()
        RunForm(1, "")
        Assert.Equal(DataFile("model1.dat"), Fm)
        Assert.Contains(Boxes, Function(b) b.StartsWith("ファイルエラー"))
    End Sub
End Class
