''' <summary>
''' Checks picking on the structure drawing of model1 and the merging of node loads. PickBulk
''' chooses a data kind and bulk mode, then drags a rectangle over the given nodes by calling
''' PictureBox1's protected mouse handlers. A timer fills and confirms the CompFEM3Draw2 dialog that
''' the drag opens. The tests then read the shared model arrays and message boxes, and call
''' FDatDupCheck and PointSearch directly.
''' </summary>
Public Class DrawTests
    ''' <summary>
    ''' Opens 構造の作画 on model1 with the given data kind and bulk mode, drags a rectangle on the
    ''' picture around the given nodes, and answers the CompFEM3Draw2 dialog with value in cell 0.
    ''' </summary>
    Private Sub PickBulk(kind As Integer, nodes As Integer(), value As String)
        DfileInpCU(DataFile("model1.dat"))
        Elem3DPrep()
        Using f As New CompFEM3Draw
            f.Show()
            CType(f.GroupBox3.Controls("RadioButton" & kind), RadioButton).Checked = True
            f.RadioButton8.Checked = True
            ' The bounds start from the extremes so the first node sets all four of them. XYCalc
            ' turns each node's screen units into picture pixels in place.
            Dim x1 = Single.MaxValue, y1 = Single.MaxValue, x2 = Single.MinValue, y2 = Single.MinValue
            For Each n In nodes
                Dim x = Xscreen(n), y = Yscreen(n)
                XYCalc(x, y)
                x1 = Math.Min(x1, x) : y1 = Math.Min(y1, y) : x2 = Math.Max(x2, x) : y2 = Math.Max(y2, y)
            Next
            Dim t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' The tick puts value in the first cell of the dialog's table
                                   ' and presses Button1; the timer stops at the first dialog
                                   ' found.
                                   For Each d In Application.OpenForms.OfType(Of CompFEM3Draw2)().ToList()
                                       t.Stop()
                                       CType(d.DataGrid1.DataSource, System.Data.DataTable).Rows(0)(0) = value
                                       d.Button1.PerformClick()
                                   Next
                               End Sub
            t.Start()
            ' OnMouseDown, OnMouseMove and OnMouseUp are protected members of Control, so they are
            ' invoked through reflection on the picture box.
            Dim mouse = Sub(name As String, x As Single, y As Single) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                .Invoke(f.PictureBox1, {New MouseEventArgs(MouseButtons.Left, 1, CInt(x), CInt(y), 0)})
            Boxes.Clear()
            AnswerBoxes(Sub()
                            ' The drag runs from 3 pixels past the lower-right bound to 3 pixels
                            ' past the upper-left one, so every given node lies inside the box.
                            mouse("OnMouseDown", x2 + 3, y2 + 3)
                            mouse("OnMouseMove", x1, y1)
                            mouse("OnMouseUp", x1 - 3, y1 - 3)
                        End Sub)
            t.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub BulkSurfaceLoadOnPickedTopFace()
        KdataChange = 0
        PickBulk(5, {25, 26, 27, 28, 29, 30, 31, 32}, "-7")
        ' The top face of element 2 already carries a load: the new value replaces it.
        Assert.Equal(1, Boxes.Count)
        Assert.StartsWith("処理終了: データ変更を終了しました。", Boxes(0))
        Assert.Equal(1, NsurfC)
        Assert.Equal({2, 1}, {KPsurfC(1, 1), KPsurfC(1, 2)})
        Assert.Equal({-7.0F, 0.0F, 0.0F}, {PsurfC(1, 1), PsurfC(1, 2), PsurfC(1, 3)})
        Assert.Equal(1, KdataChange)
    End Sub

    <Fact>
    Public Sub BulkMaterialChangeOnPickedElement()
        ' Range(13, 20) gives nodes 13 to 32. Only element 2 takes material 3, elements 1 and 3
        ' keep theirs, and NmatC becomes 3.
        PickBulk(1, Enumerable.Range(13, 20).ToArray(), "3")
        Assert.Equal({1, 3, 2}, {NumMatC(1), NumMatC(2), NumMatC(3)})
        Assert.Equal(3, NmatC)
        Assert.Equal({1, 1, 1}, {KdrawElem(1), KdrawElem(2), KdrawElem(3)})
    End Sub

    <Fact>
    Public Sub NegativeLoadOnLoadedNodeIsKeptWhenMerged()
        NforceC = 2
        ReDim KPforceC(2), ForceC(2, 6)
        KPforceC(1) = 27 : ForceC(1, 1) = 10
        KPforceC(2) = 27 : ForceC(2, 3) = -5
        ' Both records are on node 27. Merging leaves one record with FX 10 from the first and FZ
        ' −5 from the second, so the negative value is not lost.
        FDatDupCheck(0)
        Assert.Equal(1, NforceC)
        Assert.Equal({10.0F, 0.0F, -5.0F}, {ForceC(1, 1), ForceC(1, 2), ForceC(1, 3)})
    End Sub

    <Fact>
    Public Sub BoxAroundNoNodePicksNothing()
        DfileInpCU(DataFile("model1.dat"))
        Elem3DPrep()
        Using f As New CompFEM3Draw
            f.Show()
            ' Screen units: a small box around the point (0, 0), above the picture of model1.
            Xmouse(1) = -0.05 : Xmouse(2) = 0.05 : Ymouse(1) = 0.05 : Ymouse(2) = -0.05
            Dim nd As Integer
            PointSearch(nd)
            Assert.Equal(0, nd)
        End Using
    End Sub
End Class
