''' <summary>
''' Checks that one transform run moves a node and a coordinate load alike. Rotating (1, 0, 0) by
''' 90° about Z gives (0, 1, 0), and the shift (1, 2, 3) then gives (1, 3, 3), with the data marked
''' as changed.
''' </summary>
Public Class AnalDat8Tests
    <Fact>
    Public Sub RotationAboutZThenShiftMovesNodesAndCoordinateLoads()
        NpointC = 1 : Xdata = {0, 1} : Ydata = {0, 0} : Zdata = {0, 0}
        NforceAC = 1 : XFA = {0, 1} : YFA = {0, 0} : ZFA = {0, 0}
        Using f As New AnalDat8
            f.Show()
            f.TextBox1.Text = "1" : f.TextBox2.Text = "2" : f.TextBox3.Text = "3" : f.TextBox6.Text = "90"
            AnswerBoxes(Sub() f.Button1.PerformClick(), DialogResult.No)
        End Using
        For Each p In {({Xdata(1), Ydata(1), Zdata(1)}), ({XFA(1), YFA(1), ZFA(1)})}
            Assert.Equal(1.0F, p(0), 4)
            Assert.Equal(3.0F, p(1), 4)
            Assert.Equal(3.0F, p(2), 4)
        Next
        Assert.Equal(1, KdataChange)
    End Sub
End Class
