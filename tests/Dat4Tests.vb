Public Class Dat4Tests
    ''' <summary>Sets p on the faces in Z = z..z of model1 (two stacked bricks and a strut) and returns NsurfC.</summary>
    Private Function SetLoads(p As String, z As String) As Integer
        Using f As New CompFEM3Dat4
            f.Show()
            f.TextBox11.Text = p
            f.CheckBox6.Checked = True
            f.TextBox5.Text = z
            f.TextBox6.Text = z
            AnswerBoxes(Sub() f.Button1.PerformClick(), DialogResult.No)
        End Using
        Return NsurfC
    End Function

    <Fact>
    Public Sub RangePicksOnlyOuterFaces()
        DfileInpCU(DataFile("model1.dat"))
        NsurfC = 0
        Boxes.Clear()
        Assert.Equal(0, SetLoads("", "2"))
        Assert.Contains("分布荷重", Boxes(0))
        Assert.Equal(1, SetLoads("5", "2"))
        Assert.Equal({2, 1, 5}, {KPsurfC(1, 1), KPsurfC(1, 2), PsurfC(1, 1)})
        Assert.Equal(1, SetLoads("5", "1"))
    End Sub
End Class
