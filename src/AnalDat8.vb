''' <summary>
''' Moves the model: reads six values from the text boxes, builds a transform from them with
''' TmatrixCalA, applies it to the nodes and the coordinate-position loads, marks the data changed
''' and offers to save through AnalDat6.
''' </summary>
Public Class AnalDat8

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '設定

        Dim xs, ys, zs, xr, yr, zr As Single

        ' Val reads an empty or non-numeric box as 0, so such a box gives 0 for that value.
        xs = CSng(Val(TextBox1.Text))
        ys = CSng(Val(TextBox2.Text))
        zs = CSng(Val(TextBox3.Text))
        xr = CSng(Val(TextBox4.Text))
        yr = CSng(Val(TextBox5.Text))
        zr = CSng(Val(TextBox6.Text))

        Call TmatrixCalA(xs, ys, zs, xr, yr, zr)
        Call ModelTrans(NpointC, Xdata, Ydata, Zdata)
        ' Coordinate-position loads move with the nodes, or the solver finds them outside the
        ' structure.
        Call ModelTrans(NforceAC, XFA, YFA, ZFA)
        KdataChange = 1

        If MsgBox("移動した構造データをファイルへ出力しますか？", MsgBoxStyle.YesNo, "ファイル保存") = MsgBoxResult.Yes Then
            ' InOut must be 1 before AnalDat6 loads, because its Load handler uses it to choose
            ' between reading and saving.
            InOut = 1
            Dim AnalDat6Inst As New AnalDat6
            AnalDat6Inst.Show()
        End If
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()

    End Sub

End Class
