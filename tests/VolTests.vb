''' <summary>
''' Opens the volume form on the cube data file, clicks its button while message boxes are
''' auto-answered, and checks the volumes in the one box shown.
''' </summary>
Public Class VolTests
    <Fact>
    Public Sub CubeAndMemberVolumes()
        DirOpen = Path.GetTempPath()
        Boxes.Clear()
        Using f As New CompFEM3Vol
            f.Show()
            f.TextBox1.Text = DataFile("cube.dat")
            AnswerBoxes(Sub() f.Button1.PerformClick())
        End Using
        ' Single throws unless exactly one message box was captured, so any extra or missing box
        ' fails the test.
        Dim s = Boxes.Single()
        Assert.Contains("立体要素の体積： 1000" & vbCrLf, s)
        Assert.Contains("部材要素の体積： .02" & vbCrLf, s)
        Assert.Contains("材料 1： 1000" & vbCrLf & "材料 2： .02", s)
    End Sub
End Class
