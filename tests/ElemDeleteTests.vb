''' <summary>
''' Deleting element 2 of column2.dat leaves one 20-node element with its face load, passes
''' DataCheck, and lets a batch calculation through CompFEM3Cal4 set Kfinish to 1.
''' </summary>
Public Class ElemDeleteTests
    <Fact>
    Public Sub DeletingUpperBrickLeavesSolvableModel()
        DfileInpCU(DataFile("column2.dat"))
        ReDim Kdel(NelemC)
        Kdel(2) = 1 : Ndel = 1
        ElemDelete()
        Assert.Equal({1, 20, 0, 1, 1, 3}, {NelemC, NpointC, NforceC, NsurfC, KPsurfC(1, 1), KPsurfC(1, 2)})
        Dim num As Integer
        DataCheck(0, num)
        Assert.Equal(0, num)
        KindDPL = 0 : NKmax = 1 : EpsCalc = 0.001 : KindBatch = 1 : Kfinish = 0
        Fy = Path.Combine(Path.GetTempPath(), "ElemDelete.txt")
        AnswerBoxes(Sub() Call New CompFEM3Cal4().Show())
        Assert.Equal(1, Kfinish)
    End Sub
End Class
