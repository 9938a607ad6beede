Imports System.Drawing

Public Class PostViewTests
    ''' <summary>Opens view T through CompFEM3Post (KindPost kind) on a model and its result file.</summary>
    Private Function OpenView(Of T As Form)(kind As Integer, model As String, result As String) As T
        KindPost = kind
        Dim p As New CompFEM3Post
        p.Show()
        p.TextBox1.Text = DataFile(model)
        p.TextBox2.Text = result
        p.Button1.PerformClick()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>The colour drawn at the screen point between nodes n1 and n2 (r of the way).</summary>
    Private Function ColorAt(f As CompFEM3Pos1, n1 As Integer, n2 As Integer, r As Single) As Integer
        Dim x = (1 - r) * Xscreen(n1) + r * Xscreen(n2), y = (1 - r) * Yscreen(n1) + r * Yscreen(n2)
        XYCalc(x, y)
        Return CType(f.PictureBox1.Image, Bitmap).GetPixel(x, y).ToArgb()
    End Function

    <Fact>
    Public Sub ContourMapTakesSolidStresses()
        Using f = OpenView(Of CompFEM3Pos1)(1, "model1.dat", DataFile("model1.rep"))
            Assert.Equal("σmises", f.ComboBox1.Text)
            Assert.Equal(21.18724F, f.Vmin)
            Assert.Equal(312.6891F, f.Vmax)
            ' The top of the column (nodes 25-32): about 30 at its centre, the lowest band.
            Assert.Equal(Color.Blue.ToArgb(), ColorAt(f, 26, 30, 0.5))
            f.ComboBox1.SelectedIndex = 0
            Assert.Equal(-67.42144F, f.Vmin)
            Assert.Equal(202.7246F, f.Vmax)
        End Using
    End Sub

    <Fact>
    Public Sub StressViewTakesMemberAxialForce()
        Using f = OpenView(Of CompFEM3Pos1)(3, "model1.dat", DataFile("model1.rep"))
            Assert.Equal("軸力", f.ComboBox1.Text)
            ' One truss member, the same force at both ends: one colour.
            Assert.Equal(-1.330357F, f.Vmin)
            Assert.Equal(-1.330357F, f.Vmax)
            Assert.Equal(Color.Blue.ToArgb(), ColorAt(f, 29, 33, 0.75))
        End Using
    End Sub

    <Fact>
    Public Sub DisplacementViewMovesTipByRatio()
        Using f = OpenView(Of CompFEM3Pos6)(2, "model2.dat", DataFile("model2.rep"))
            ' Tip node 20 moves 0.001403138 on a 1.9 long beam: 0.05 / (0.001403138 / 1.9) = 67.7.
            Assert.Equal(67.0F, DispRatio)
            Assert.Equal(Zdata(20) + 67 * Tdisp(20, 3), Znew(20))
            f.TextBox1.Text = "100"
            Assert.Equal(-0.1403138F, Znew(20), 5)
        End Using
    End Sub

    <Fact>
    Public Sub DisplacementViewDrawsModelWhenNothingMoves()
        Dim rep = Path.Combine(Path.GetTempPath(), "zero.rep")
        File.WriteAllLines(rep, {"＊＊ 変位の出力１ ＊＊", ""}.Concat(Enumerable.Range(1, 20).Select(Function(i) i & ", 0, 0, 0")))
        DispRatio = 5
        Using f = OpenView(Of CompFEM3Pos6)(2, "model2.dat", rep)
            Assert.Equal("5", f.TextBox1.Text)
            Assert.Equal(Xdata(20), Xnew(20))
        End Using
    End Sub
End Class
