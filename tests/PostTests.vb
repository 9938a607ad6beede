''' <summary>
''' Drives CompFEM3Post on model1 and its result file in several KindPost modes. RunPost sets the
''' mode, fills the two file boxes and answers the message boxes. SaveAs must be started before
''' RunPost, because its timer answers the save dialog that the run opens. The tests check the
''' written file, the key-value box and the error box for a file without results.
''' </summary>
Public Class PostTests
    ''' <summary>Answers the next save dialog (Mono's file dialog form) with name.</summary>
    Private Shared Sub SaveAs(name As String)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   ' The save dialog is a form whose type name is DialogForm. Its
                                   ' editable combo box takes the file name, and the accept click
                                   ' is posted so it runs after this tick.
                                   If f.GetType().Name = "DialogForm" Then
                                       t.Stop()
                                       f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = name
                                       f.BeginInvoke(Sub() CType(f.AcceptButton, Button).PerformClick())
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    Private Shared Sub RunPost(kind As Integer, rep As String, answer As DialogResult)
        DirOpen = Path.GetTempPath()
        KindPost = kind
        Boxes.Clear()
        Using f As New CompFEM3Post
            f.Show()
            f.TextBox1.Text = DataFile("model1.dat")
            f.TextBox2.Text = rep
            AnswerBoxes(Sub() f.Button1.PerformClick(), answer)
        End Using
    End Sub

    <Fact>
    Public Sub RoundedResultKeepsNodesAndReadsBack()
        Dim outf = Path.Combine(Path.GetTempPath(), "model1r.rep")
        File.Delete(outf)
        SaveAs(outf)
        RunPost(4, DataFile("model1.rep"), DialogResult.Yes)
        Dim lines = File.ReadAllLines(outf)
        ' Rows in the written file show three-decimal values, yet node 27's small δX still reads
        ' back from it as 2.502139E-05.
        Assert.Contains(lines, Function(x) x.StartsWith(" 3,  -36.049,  -36.049,  -144.198,   0,   .068,"))
        Assert.Contains(lines, Function(x) x.StartsWith(" 32,  -23.522,"))
        Dim t(NpointC, 3) As Single
        CfileDispU(outf, t)
        Assert.Equal(2.502139E-05F, t(27, 1))
    End Sub

    <Fact>
    Public Sub KeyValuesShowLargestDisplacementAndNode()
        RunPost(5, DataFile("model1.rep"), DialogResult.No)
        Assert.Contains("δX,        2.502139E-05,       27", Boxes.Single())
    End Sub

    <Theory>
    <InlineData(2)>
    <InlineData(4)>
    <InlineData(5)>
    Public Sub ResultFileWithoutResultsIsReported(kind As Integer)
        ' The data file itself stands in for a result file of a run that stopped: no section is there.
        Dim read = Threading.Tasks.Task.Run(Sub() RunPost(kind, DataFile("model1.dat"), DialogResult.OK))
        Assert.True(read.Wait(10000))
        Assert.Equal("ファイルエラー", Boxes.Single().Split(":"c)(0))
    End Sub
End Class
