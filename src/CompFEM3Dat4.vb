''' <summary>
''' Applies a uniform distributed load p to the outer faces of solid elements that lie inside a
''' region set on the form. Button1_Click reads p, the optional X, Y and Z ranges and the cylinder,
''' and lets CondCheck refuse them. It then runs Elem3DPrep and InnerCheck2, which mark inner faces
''' in KSelem, before SurfTreat, which appends rows to the shared KPsurfC/PsurfC arrays; that order
''' is required. HDatDupCheck then merges repeated faces, KdataChange marks the model as changed,
''' and AnalDat6 may write it out before the form closes.
''' </summary>
Public Class CompFEM3Dat4
    ''' <summary>
    ''' Appends a row with the normal load p for every outer face of a kind-0 element whose eight
    ''' points all pass CondCheck2. The new arrays are sized for the worst case, six faces per
    ''' element, and only rows 1 to NsurfC are used.
    ''' </summary>
    Private Sub SurfTreat(ByVal p As Single)
        Dim i, j, js, ie, jR As Integer
        ' ic starts at the existing row count, so new rows follow the old ones.
        Dim ic As Integer = NsurfC
        ' Worst-case bound, for example NsurfC = 4 and NelemC = 10 gives an upper bound of 64; row
        ' 0 stays unused.
        Dim KPsurfC2(NsurfC + 6 * NelemC, 2) As Integer
        Dim PsurfC2(NsurfC + 6 * NelemC, 3) As Single
        ' Old rows are copied whole, including PsurfC columns 2 and 3.
        For i = 1 To NsurfC
            KPsurfC2(i, 1) = KPsurfC(i, 1)
            KPsurfC2(i, 2) = KPsurfC(i, 2)
            For j = 1 To 3
                PsurfC2(i, j) = PsurfC(i, j)
            Next j
        Next i
        For ie = 1 To NelemC
            If KindEC(ie) = 0 Then
                For js = 1 To 6
                    ' KSelem > 0 marks an inner face, which InnerCheck2 has just set.
                    If KSelem(ie, js) <= 0 Then
                        Call SurfaceSet(ie, js, KsurfPoint)
                        ' jR stays 0 only if every one of the eight points passes; the first
                        ' failing point makes it positive and skips the face.
                        jR = 0
                        For i = 1 To 8
                            Call CondCheck2(jR, Xdata(KsurfPoint(i)), Ydata(KsurfPoint(i)), Zdata(KsurfPoint(i)))
                            If jR > 0 Then Exit For
                        Next i
                        If jR = 0 Then
                            ic = ic + 1
                            KPsurfC2(ic, 1) = ie
                            KPsurfC2(ic, 2) = js
                            ' Only column 1 is written, so columns 2 and 3 of a new row stay 0
                            ' from the fresh array.
                            PsurfC2(ic, 1) = p
                        End If
                    End If
                Next js
            End If
        Next ie
        NsurfC = ic
        Nsurfb = ic
        ' The enlarged arrays replace the old ones, and the counts above now point into them.
        KPsurfC = KPsurfC2
        PsurfC = PsurfC2
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ic As Integer
        ' Val returns 0 for empty or non-numeric text, so such input is refused along with an
        ' explicit 0.
        Dim p As Single = CSng(Val(TextBox11.Text))
        If p = 0 Then
            MsgBox("分布荷重が入力されていません！", MsgBoxStyle.OkOnly, "設定エラー")
            Exit Sub
        End If
        '+++ Conditon Setting ++++++++++++++++++++++++++++++++++++++++++++++
        If CheckBox4.Checked = True Then
            ' KAxis(n) = 1 makes CondCheck apply the range entered for that axis; 0 leaves the
            ' axis free.
            KAxis(1) = 1
            Xrange(1) = CSng(Val(TextBox1.Text))
            Xrange(2) = CSng(Val(TextBox2.Text))
        Else
            KAxis(1) = 0
        End If
        If CheckBox5.Checked = True Then
            KAxis(2) = 1
            Yrange(1) = CSng(Val(TextBox3.Text))
            Yrange(2) = CSng(Val(TextBox4.Text))
        Else
            KAxis(2) = 0
        End If
        If CheckBox6.Checked = True Then
            KAxis(3) = 1
            Zrange(1) = CSng(Val(TextBox5.Text))
            Zrange(2) = CSng(Val(TextBox6.Text))
        Else
            KAxis(3) = 0
        End If
        If CheckBox7.Checked = True Then
            ' KindCylinder is 1, 2 or 3 by radio button and 0 without a cylinder; Load checks
            ' RadioButton3, so 1 is the default.
            If RadioButton3.Checked = True Then
                KindCylinder = 1
            ElseIf RadioButton4.Checked = True Then
                KindCylinder = 2
            Else
                KindCylinder = 3
            End If
            Ac = CSng(Val(TextBox7.Text))
            Bc = CSng(Val(TextBox8.Text))
            Rrange(1) = CSng(Val(TextBox9.Text))
            Rrange(2) = CSng(Val(TextBox10.Text))
        Else
            KindCylinder = 0
        End If
        ' ic must start at 0, because CondCheck reports -2 or -1 through it.
        ic = 0
        Call CondCheck(ic)
        If ic = -2 Then
            MsgBox("範囲指定がありません！", MsgBoxStyle.OkOnly, "条件エラー")
            Exit Sub
        End If
        If ic = -1 Then
            MsgBox("条件範囲が間違っています！", MsgBoxStyle.OkOnly, "条件エラー")
            Exit Sub
        End If
        Elem3DPrep()
        InnerCheck2(1, NelemC)
        Call SurfTreat(p)
        ' A face that already had a load keeps one row, with the new value.
        Call HDatDupCheck(ic)
        KdataChange = 1
        If MsgBox("新しい構造データをファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認") = MsgBoxResult.Yes Then
            InOut = 1
            Dim AnalDat6Inst As New AnalDat6
            AnalDat6Inst.Show()
        End If
        ' The form closes whether or not the data is written out.
        Me.Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
    Private Sub CompFEM3Dat4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.RadioButton3.Checked = True
    End Sub
End Class
