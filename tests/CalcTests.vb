' closed.dat holds three separate parts with closed-form answers: a 20-node cube 10×10×10 (E 1000,
' ν 0, base face fixed, top loads Σ −100: δZ −0.01), a frame cantilever L 1000 (E 2e5, I 1e6, tip
' Fz −1000: δZ −PL³/3EI, root moment 1e6; its tip member is pinned at the tip) and two trusses
' between two supports with Fx 1000 at the middle (±500 in each, −500 at each support).
Public Class CalcTests

    Private Function RunCalc(band As Boolean, large As Boolean, Optional name As String = "closed.dat", Optional lines As String() = Nothing) As String()
        Dim dat = Path.Combine(Path.GetTempPath(), name)
        If lines Is Nothing Then File.Copy(DataFile(name), dat, True) Else File.WriteAllLines(dat, lines)
        Fm = dat : KindBatch = 0
        Boxes.Clear()
        Using f As New CompFEM3Calc
            f.Show()
            f.RadioButton2.Checked = band
            f.CheckBox1.Checked = large
            AnswerBoxes(Sub() f.Button1.PerformClick())
        End Using
        Return File.ReadAllLines(Fy)
    End Function

    ''' <summary>The values of the first row after head whose leading fields are keys.</summary>
    Private Function Row(rep As String(), head As String, ParamArray keys As String()) As Double()
        Dim i = Array.IndexOf(rep, head)
        Do
            i += 1
        Loop Until rep(i).Split(","c).Take(keys.Length).Select(Function(s) s.Trim()).SequenceEqual(keys)
        Return rep(i).Split(","c).Skip(keys.Length).Select(Function(s) Val(s)).ToArray()
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub EachSolverGivesClosedFormResults(band As Boolean)
        Dim rep = RunCalc(band, False)
        Assert.Contains(If(band, "＊＊＊ 計算結果（バンドマトリックス法） ＊＊＊", "＊＊＊ 計算結果（スカイライン法） ＊＊＊"), rep)
        Assert.Equal(-0.01, Row(rep, "＊＊ 変位の出力１ ＊＊", "17")(2), 6)
        Assert.Equal(-1.666667, Row(rep, "＊＊ 変位の出力１ ＊＊", "23")(2), 5)
        Dim react = "＊＊ 拘束境界の節点反力 ＊＊"
        Assert.Equal(-100 / 12, Row(rep, react, "1")(2), 4)
        Assert.Equal({0, 0, 1000, 0, -1000000, 0}, Row(rep, react, "21"))
        Assert.Equal(-500, Row(rep, react, "26")(0))
        Dim bar = "＊＊ 部材要素の応力・軸力等の出力 ＊＊"
        Assert.Equal({5, 500, 0, 0, 0, 0, 0}, Row(rep, bar, "4", "24").Take(7))
        Assert.Equal(5, Row(rep, bar, "3", "22")(7))
        Assert.Equal({1000000, 2, 21}, Row(rep, "＜最大値データ（部材要素の応力・軸力等）＞", "曲げＭzB max"))
        Assert.Single(rep, "＜最大値データ（変位）＞")
        Assert.Single(rep.Where(Function(s) s.StartsWith("軸力 min")))
        Assert.Equal("計算確認", Boxes.Single().Split(":"c)(0))
    End Sub

    ' spring.dat: node 2 at (0, 3, 4), held in X, on a truss (EA/L 200) and a spring (100) along (0, 0.6,
    ' 0.8) from fixed node 1, with ground springs 50 in Y and Z: K = [[158, 144], [144, 242]], Fy 175.
    ' spring2.dat: a truss EA/L 1000 from fixed node 1 to node 2 and a spring k 1000 from node 3
    ' back to node 2, whose unknowns come first; Fx 10 at node 3.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SpringsGiveClosedFormResults(band As Boolean)
        Dim d = Row(RunCalc(band, False, "spring.dat"), "＊＊ 変位の出力１ ＊＊", "2")
        Assert.Equal(2.42, d(1), 4)
        Assert.Equal(-1.44, d(2), 4)
        Dim rep = RunCalc(band, False, "spring2.dat")
        Assert.Equal(0.01, Row(rep, "＊＊ 変位の出力１ ＊＊", "2")(0), 6)
        Assert.Equal(0.02, Row(rep, "＊＊ 変位の出力１ ＊＊", "3")(0), 6)
    End Sub

    <Fact>
    Public Sub LargeDeformationConverges()
        Dim rep = RunCalc(False, True)
        Assert.Equal("計算確認", Boxes.Single().Split(":"c)(0))
        Assert.InRange(Row(rep, "大変形計算を適用", "収束計算回数")(0), 2, 9)
        ' On the moved coordinates the cantilever tip also comes back along the axis.
        Dim tip = Row(rep, "＊＊ 変位の出力１ ＊＊", "23")
        Assert.Equal(-1.6667, tip(2), 3)
        Assert.True(tip(0) < -0.001)
    End Sub

    <Fact>
    Public Sub OtherProgramsFileIsRefused()
        Fm = Path.Combine(Path.GetTempPath(), "other.dat")
        File.WriteAllLines(Fm, {"プログラム名,FEM3D", "要素種類（0:六面体、1:四面体）,0"})
        Boxes.Clear()
        Using f As New CompFEM3Calc
            f.Show()
            File.Delete(Fy)
            AnswerBoxes(Sub() f.Button1.PerformClick())
            Assert.True(f.Visible)
        End Using
        Assert.Equal("ファイルエラー", Boxes.Single().Split(":"c)(0))
        Assert.False(File.Exists(Fy))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CoordinateLoadOutsideTheModelStopsTheRun(band As Boolean)
        Dim dat = File.ReadAllLines(DataFile("closed.dat")).Select(Function(s) s.Replace("座標位置荷重数, 0", "座標位置荷重数, 1"))
        Dim rep = RunCalc(band, False, "outside.dat", dat.Concat({"-", "座標位置荷重", "1, 50, 50, 50, 0, 0, -1"}).ToArray())
        Assert.Equal("データエラー", Boxes.Single().Split(":"c)(0))
        ' The run stops there: the result file is closed after its heading, with no results.
        Assert.Contains("＜＜複合３次元構造解析の計算結果＞＞", rep)
        Assert.DoesNotContain("＊＊ 変位の出力１ ＊＊", rep)
    End Sub

    <Fact>
    Public Sub BatchGivesEachModelItsOwnResults()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "batch")).FullName
        Dim names = {"closed.dat", "model2.dat", "other.dat"}
        File.Copy(DataFile("closed.dat"), Path.Combine(dir, names(0)), True)
        File.Copy(DataFile("model2.dat"), Path.Combine(dir, names(1)), True)
        File.WriteAllLines(Path.Combine(dir, names(2)), {"プログラム名,Bars3D"})
        KindBatch = 1 : Boxes.Clear()
        Using f As New CompFEM3CalB
            f.Show()
            f.ListBox1.Items.AddRange(names.Select(Function(n) Path.Combine(dir, n)).ToArray())
            AnswerBoxes(Sub() f.Button1.PerformClick())
        End Using
        Assert.StartsWith("バッチ処理完了:  2 個のファイルの解析計算が終了しました。", Boxes.Single())
        Assert.Contains("解析しなかったファイル：" & Path.Combine(dir, names(2)), Boxes.Single().Replace(vbCrLf, ""))
        Dim disp = Function(rep As String()) rep.SkipWhile(Function(s) s <> "＊＊ 変位の出力１ ＊＊").TakeWhile(Function(s) Not s.StartsWith("---"))
        For i = 0 To 1
            Dim batch = File.ReadAllLines(Path.Combine(dir, Path.ChangeExtension(names(i), ".rep")))
            Assert.Equal(disp(RunCalc(False, False, names(i))), disp(batch))
        Next
    End Sub
End Class
