''' <summary>
''' A dialog that adds fixed-displacement boundary conditions in bulk, either to nodes or to element
''' faces that lie inside a user-given coordinate range. Button1_Click reads the chosen directions
''' and range settings into shared variables, checks them with CondCheck, and then runs BoundPTreat
''' for nodes or BoundTreat for faces. Each of these appends the new entries after the existing ones
''' in the shared boundary arrays. The old count is kept in KboundSet(2) so that Button3_Click can
''' undo the last bulk addition by setting the count back.
''' </summary>
Public Class CompFEM3Dat3
    ''' <summary>
    ''' Fix flags for the three displacement directions, at indices 1 to 3 (index 0 is not used); a
    ''' value above 0 means that direction is fixed.
    ''' </summary>
    Dim KfixDisp(3) As Integer
    ''' <summary>
    ''' Appends every node for which CondCheck2 leaves iR at 0 to NrestPC, JdirectPC and VdirectPC.
    ''' A node that is already in the list is added again as a separate entry.
    ''' </summary>
    Private Sub BoundPTreat()
        '--- Dim Variables --------------------------------------
        Dim i, iR, j As Integer
        Dim ic As Integer = 0
        Dim xb, yb, zb As Single
        Dim NrestP2() As Integer
        Dim JdirectP2(,) As Integer
        Dim VdirectP2(,) As Single
        '--------------------------------------------------------
        For i = 1 To NpointC
            iR = 0
            xb = Xdata(i)
            yb = Ydata(i)
            zb = Zdata(i)
            Call CondCheck2(iR, xb, yb, zb)
            If iR = 0 Then ic = ic + 1
        Next i
        ' The first pass only counts the matching nodes so the new arrays can be sized once. The
        ' second pass below must use the same test, or the entries will not fit.
        ic = NboundPC + ic
        ' ReDim without Preserve clears the arrays, so the existing entries are copied across by
        ' hand. For example, with NboundPC = 5 and 3 matching nodes, the arrays are sized to 8,
        ' and the new entries go to slots 6 to 8.
        ReDim NrestP2(ic), JdirectP2(ic, 6), VdirectP2(ic, 6)
        If NboundPC > 0 Then
            For i = 1 To NboundPC
                NrestP2(i) = NrestPC(i)
                For j = 1 To 6
                    JdirectP2(i, j) = JdirectPC(i, j)
                    VdirectP2(i, j) = VdirectPC(i, j)
                Next j
            Next i
        End If
        ' Numbering restarts after the existing entries, so new nodes are appended rather than
        ' overwriting them.
        ic = NboundPC
        For i = 1 To NpointC
            iR = 0
            xb = Xdata(i)
            yb = Ydata(i)
            zb = Zdata(i)
            Call CondCheck2(iR, xb, yb, zb)
            If iR = 0 Then
                ic = ic + 1
                NrestP2(ic) = i
                ' Only directions 1 to 3 are set, to fixed with a value of 0; slots 4 to 6 of a
                ' new entry keep their cleared value of 0.
                For j = 1 To 3
                    If KfixDisp(j) > 0 Then
                        JdirectP2(ic, j) = 1
                        VdirectP2(ic, j) = 0.0!
                    End If
                Next j
            End If
        Next i
        NboundPC = ic
        ' The shared arrays are resized to the exact new count and refilled from the temporary
        ' copies; their index 0 stays unused.
        ReDim NrestPC(NboundPC), JdirectPC(NboundPC, 6), VdirectPC(NboundPC, 6)
        For i = 1 To NboundPC
            NrestPC(i) = NrestP2(i)
            For j = 1 To 6
                JdirectPC(i, j) = JdirectP2(i, j)
                VdirectPC(i, j) = VdirectP2(i, j)
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Face version of BoundPTreat. For every element with KindEC equal to 0, it tests all 6 faces,
    ''' and appends the (element, face) pair to KBsurfC when all 8 face nodes from SurfaceSet pass
    ''' CondCheck2.
    ''' </summary>
    Private Sub BoundTreat()
        '--- Dim Variables --------------------------------------
        Dim i, j, js, ie, jR As Integer
        Dim ic As Integer = 0
        Dim xb, yb, zb As Single
        Dim KBsurfC2(,), JdirectS2(,) As Integer
        Dim VdirectS2(,) As Single
        '--------------------------------------------------------
        For ie = 1 To NelemC
            If KindEC(ie) = 0 Then
                For js = 1 To 6
                    Call SurfaceSet(ie, js, KsurfPoint)
                    jR = 0
                    ' The loop stops at the first node that gives a nonzero jR, so one node
                    ' outside the range rejects the whole face.
                    For i = 1 To 8
                        xb = Xdata(KsurfPoint(i))
                        yb = Ydata(KsurfPoint(i))
                        zb = Zdata(KsurfPoint(i))
                        Call CondCheck2(jR, xb, yb, zb)
                        If jR > 0 Then Exit For
                    Next i
                    If jR = 0 Then ic = ic + 1
                Next js
            End If
        Next ie
        ic = NboundSC + ic
        ' Counting first and then filling works like BoundPTreat; both passes must use the same
        ' element filter and face test, or ic will run past the array bounds.
        ReDim KBsurfC2(ic, 2), JdirectS2(ic, 3), VdirectS2(ic, 3)
        If NboundSC > 0 Then
            For i = 1 To NboundSC
                KBsurfC2(i, 1) = KBsurfC(i, 1)
                KBsurfC2(i, 2) = KBsurfC(i, 2)
                For j = 1 To 3
                    JdirectS2(i, j) = JdirectSC(i, j)
                    VdirectS2(i, j) = VdirectSC(i, j)
                Next j
            Next i
        End If
        ic = NboundSC
        For ie = 1 To NelemC
            If KindEC(ie) = 0 Then
                For js = 1 To 6
                    Call SurfaceSet(ie, js, KsurfPoint)
                    jR = 0
                    For i = 1 To 8
                        xb = Xdata(KsurfPoint(i))
                        yb = Ydata(KsurfPoint(i))
                        zb = Zdata(KsurfPoint(i))
                        Call CondCheck2(jR, xb, yb, zb)
                        If jR > 0 Then Exit For
                    Next i
                    If jR = 0 Then
                        ic = ic + 1
                        ' Column 1 stores the element number and column 2 stores the face number,
                        ' from 1 to 6, as given to SurfaceSet.
                        KBsurfC2(ic, 1) = ie
                        KBsurfC2(ic, 2) = js
                        For j = 1 To 3
                            If KfixDisp(j) > 0 Then
                                JdirectS2(ic, j) = 1
                                VdirectS2(ic, j) = 0.0!
                            End If
                        Next j
                    End If
                Next js
            End If
        Next ie
        NboundSC = ic
        ' Only the first three direction columns exist for faces, unlike the six columns for
        ' nodes.
        ReDim KBsurfC(NboundSC, 2), JdirectSC(NboundSC, 3), VdirectSC(NboundSC, 3)
        For i = 1 To NboundSC
            KBsurfC(i, 1) = KBsurfC2(i, 1)
            KBsurfC(i, 2) = KBsurfC2(i, 2)
            For j = 1 To 3
                JdirectSC(i, j) = JdirectS2(i, j)
                VdirectSC(i, j) = VdirectS2(i, j)
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' The Apply handler. The order matters: all settings are read and checked before any boundary
    ''' array is changed, so an error exit leaves the data as it was.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If RadioButton1.Checked = True Then
            KboundSet(1) = 1
        Else
            KboundSet(1) = 2
        End If
        If CheckBox1.Checked = True Then
            KfixDisp(1) = 1
        Else
            KfixDisp(1) = 0
        End If
        If CheckBox2.Checked = True Then
            KfixDisp(2) = 1
        Else
            KfixDisp(2) = 0
        End If
        If CheckBox3.Checked = True Then
            KfixDisp(3) = 1
        Else
            KfixDisp(3) = 0
        End If
        ' At least one direction must be fixed; otherwise an error box is shown and nothing is
        ' changed.
        Dim i, ic As Integer
        ic = 0
        For i = 1 To 3
            If KfixDisp(i) > 0 Then
                ic = 1
                Exit For
            End If
        Next i
        If ic = 0 Then
            MsgBox("固定する変位がチェックされていません！", MsgBoxStyle.OkOnly, "設定エラー")
            Exit Sub
        End If
        '+++ Conditon Setting ++++++++++++++++++++++++++++++++++++++++++++++
        If CheckBox4.Checked = True Then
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
        ' The cylinder condition is turned off by KindCylinder = 0. Otherwise it is 1 or 2 from
        ' the first two radio buttons and 3 for the remaining choice, together with the Ac, Bc and
        ' radius range settings.
        If CheckBox7.Checked = True Then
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
        ic = 0
        ' CondCheck reports problems through ic: -2 and -1 are the two error cases handled here;
        ' any other value lets the process go on.
        Call CondCheck(ic)
        If ic = -2 Then
            MsgBox("範囲指定がありません！", MsgBoxStyle.OkOnly, "条件エラー")
            Exit Sub
        End If
        If ic = -1 Then
            MsgBox("条件範囲が間違っています！", MsgBoxStyle.OkOnly, "条件エラー")
            Exit Sub
        End If
        ' The count is saved before the arrays grow, because the undo in Button3_Click relies on
        ' it. Running Apply twice saves the count from after the first run, so only the latest
        ' batch can be undone.
        If KboundSet(1) = 1 Then
            KboundSet(2) = NboundPC
            Call BoundPTreat()
        Else
            KboundSet(2) = NboundSC
            Call BoundTreat()
        End If
        ' Records which mode was applied last, so that the undo knows which count to restore.
        KboundSet(0) = KboundSet(1)
        KdataChange = 1
        '===================================================================================================
        If MsgBox("新しい構造データをファイルへ出力しますか？", MsgBoxStyle.YesNo, "計算終了確認") = MsgBoxResult.Yes Then
            ' InOut = 1 is set before the AnalDat6 form is shown, when the user chooses to write
            ' the new structure data to a file.
            InOut = 1
            Dim AnalDat6Inst As New AnalDat6
            AnalDat6Inst.Show()
        End If
        Me.Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Undoes the last bulk addition. The new entries were appended after the old ones, so setting
    ''' the count back to KboundSet(2) drops exactly those entries. The arrays are not shrunk.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim MsgData As String
        If KboundSet(0) = 0 Then
            MsgData = "境界の一括設定は実施されていません！"
            MsgBox(MsgData, MsgBoxStyle.OkOnly, "処理中止")
        Else
            If KboundSet(0) = 1 Then
                NboundPC = KboundSet(2)
                MsgData = "境界節点の一括設定を元へ戻しました！"
            Else
                NboundSC = KboundSet(2)
                MsgData = "境界面の一括設定を元へ戻しました！"
            End If
            ' Clearing the flag allows only one undo; a second press shows the "not performed"
            ' message instead.
            KboundSet(0) = 0
            MsgBox(MsgData, MsgBoxStyle.OkOnly, "処理終了")
        End If
        Me.Close()
    End Sub
    Private Sub CompFEM3Dat3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A mode of 0 means it has not been set yet, so node mode is used as the default; after
        ' that, the radio buttons show the last mode chosen.
        If KboundSet(1) = 0 Then KboundSet(1) = 1
        If KboundSet(1) = 1 Then
            Me.RadioButton1.Checked = True
        Else
            Me.RadioButton2.Checked = True
        End If
        Me.RadioButton3.Checked = True
    End Sub
End Class
