Public Class DataEntryTests
    <Fact>
    Public Sub RaisedElementCountReachesDat2Grid()
        DfileInpCU(DataFile("model1.dat"))
        Koption(2) = 1
        Dim f1 As New CompFEM3Dat1
        f1.Show()
        f1.TextBox3.Text = "4"
        f1.Button1.PerformClick()
        Dim f2 = Application.OpenForms.OfType(Of CompFEM3Dat2)().Single()
        Try
            Assert.Equal(" 4", f2.DataGrid1(0, 3).Value)
            Assert.Equal(" 1", f2.DataGrid1(1, 2).Value)
        Finally
            f2.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SampleFilesCombineIntoCheckedModel()
        Using f As New CompFEM3Dat9
            f.Show()
            f.TextBox1.Text = DataFile("base_fem3d.dat")
            f.TextBox2.Text = DataFile("add_bars3d.dat")
            Boxes.Clear()
            AnswerBoxes(Sub() f.Button1.PerformClick(), DialogResult.No)
        End Using
        Assert.Equal(5, NelemC)
        Assert.Equal(21, NpointC)
        Dim kh, num As Integer
        VCosCalc(kh)
        Assert.Equal(0, kh)
        Boxes.Clear()
        AnswerBoxes(Sub() DataCheck(1, num))
        Assert.Equal(0, num)
        Assert.Contains(Boxes, Function(b) b.StartsWith("データＯＫ"))
    End Sub

    <Fact>
    Public Sub Bars3DFileDropsFaceRestraintsAndCoordinateLoadsOfEarlierModel()
        DfileInpCU(DataFile("model1.dat"))
        DfileBars3DInpU(DataFile("add_bars3d.dat"))
        Assert.Equal(0, NboundSC)
        Assert.Equal(0, NforceAC)
    End Sub

    <Fact>
    Public Sub DataCheckListsWrongNodeNumber()
        DfileInpCU(DataFile("model1.dat"))
        NNelemC(1, 1) = 99
        KBsurfC(1, 1) = 9
        KPsurfC(1, 1) = 9
        Boxes.Clear()
        Dim num As Integer
        AnswerBoxes(Sub() DataCheck(1, num))
        Assert.Equal(3, num)
        Assert.Contains(Boxes, Function(b) b.Contains("節点番号 99は定義されていません"))
    End Sub

    <Fact>
    Public Sub BulkFixedBoundaryAddsRestraints()
        DfileInpCU(DataFile("model1.dat"))
        Using f As New CompFEM3Dat3
            f.Show()
            f.RadioButton1.Checked = True
            f.CheckBox1.Checked = True
            f.CheckBox2.Checked = True
            f.CheckBox3.Checked = True
            f.CheckBox6.Checked = True
            f.TextBox5.Text = "0"
            f.TextBox6.Text = "0"
            AnswerBoxes(Sub() f.Button1.PerformClick(), DialogResult.No)
        End Using
        Assert.Equal(10, NboundPC)
        Assert.Equal(1, NrestPC(2))
        Assert.Equal(33, NrestPC(10))
        Assert.Equal(1, JdirectPC(10, 3))
    End Sub
End Class
