''' <summary>
''' Reports the volume of the model in a chosen data file. Button1_Click reads the file with
''' DfileInfU and DfileInpCU and calls TmpFileOut. It then integrates each solid with a 27-point
''' Gauss rule and takes each member as area × length, summing the results for solids, for members
''' and per material number. Button3 and the FileOk handler pick the file through KfileOK, and Load
''' uses TmpFileIn when Fm is empty.
''' </summary>
Public Class CompFEM3Vol

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '実行

        Dim ss As String
        Dim kh, err, i, j, k, n, ie, m, ig As Integer
        Dim det, v As Double
        Dim vs, vb As Single
        Dim vmat() As Single

        Fm = TextBox1.Text
        kh = 0
        err = 0
        Try
            ' An exception from either read step becomes err = -1 and the message below.
            Call DfileInfU(0, Fm, kh)
            If kh = 0 Then Call DfileInpCU(Fm)
        Catch ex As Exception
            err = -1
        End Try

        If err < 0 Then
            ss = "入力データファイルを読み込めません！"
            MsgBox(ss, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If
        ' DfileInfU reports only unknown files (kh = -1) itself; FEM3D and Bars3D files are refused
        ' here.
        If kh <> 0 Then
            If kh > 0 Then MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If

        Call TmpFileOut()

        ' The 3-point Gauss rule of the solvers' InitialSet1.
        PosGaus(3) = 0.7745967
        ' The points are ±√0.6 and 0, with weights 5/9 and 8/9. The weights sum to 2, so det J = 1
        ' throughout gives 2 × 2 × 2 = 8, the volume of the cube from -1 to 1.
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0
        WeightG(1) = 0.5555556
        WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889

        ' Indexed by material number from 1 to NmatC; index 0 is unused.
        ReDim vmat(NmatC)
        vs = 0 : vb = 0
        For ie = 1 To NelemC
            m = NumMatC(ie)
            v = 0
            If KindEC(ie) = 0 Then
                ' Solid: sum of det J × wi wj wk over the 27 Gauss points.
                For n = 1 To 20
                    ' The element's 20 node coordinates go into XE, YE and ZE before the Gauss
                    ' loop.
                    k = NNelemC(ie, n)
                    XE(n) = Xdata(k)
                    YE(n) = Ydata(k)
                    ZE(n) = Zdata(k)
                Next n
                ig = 0
                For i = 1 To 3
                    For j = 1 To 3
                        For k = 1 To 3
                            ' ig counts 1 to 27 in i, j, k order and is passed to JacobElem.
                            ig = ig + 1
                            ShapeFunc(1, PosGaus(i), PosGaus(j), PosGaus(k))
                            JacobElem(ie, 0, ig, det)
                            v = v + det * WeightG(i) * WeightG(j) * WeightG(k)
                        Next k
                    Next j
                Next i
                vs = vs + v
            Else
                ' Member: section area × length between its two nodes.
                k = NNelemC(ie, 1)
                n = NNelemC(ie, 2)
                v = (Xdata(n) - Xdata(k)) ^ 2 + (Ydata(n) - Ydata(k)) ^ 2 + (Zdata(n) - Zdata(k)) ^ 2
                ' Example: nodes (0,0,0) and (3,4,0) give length 5, and area 0.01 gives 0.05.
                v = DataMatC(m, 4) * Math.Sqrt(v)
                vb = vb + v
            End If
            ' Solids and members both add to the total of their material.
            vmat(m) = vmat(m) + v
        Next ie

        ss = "立体要素の体積：" & Str(vs) & vbCrLf
        ss = ss & "部材要素の体積：" & Str(vb) & vbCrLf
        ss = ss & "合計体積：" & Str(vs + vb) & vbCrLf & vbCrLf
        ss = ss & "材料番号別の体積"
        For m = 1 To NmatC
            ss = ss & vbCrLf & "材料" & Str(m) & "：" & Str(vmat(m))
        Next m
        MsgBox(ss, MsgBoxStyle.OkOnly, "体積計算の結果")

        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '入力データファイル指定

        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & _
                                 "データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        ' KfileOK is reset before the dialog and set only by FileOk, so Cancel leaves Fm and the
        ' text box unchanged.
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
        End If

    End Sub

    Private Sub CompFEM3Vol_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Fm = "" Then
            Call TmpFileIn()
        End If

        TextBox1.Text = Fm

    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1

    End Sub

End Class
