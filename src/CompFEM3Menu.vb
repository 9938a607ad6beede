' Main menu window that routes the user to the program's data, calculation and result windows. On
' load it sets a few shared values, reads the option flags and the recent-file list, and shows
' both in its menus. Most handlers assign shared values such as InOut, Fm, KindPost or KindBatch
' and only then create and show a new window, so each value is already set when that window is
' built. Handlers that run calculations, show results, read files or end the program first call
' DataStoreCheck and stop on vbNo. Handlers that edit existing structure data instead require
' NelemC and NpointC to be at least one.
Option Explicit On

Public Class CompFEM3Menu

    ''' <summary>
    ''' Opens recent-file slot i through the same AnalDat6 window as the file-read menu, after the
    ''' same unsaved-data check. Fm must be set before the form is created, and InOut 0 selects
    ''' reading, as in MenuFile0_Click.
    ''' </summary>
    Private Sub UFileAOpen(ByVal i As Integer)
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        Fm = UFileA(i)
        InOut = 0
        Dim AnalDat6Inst As New AnalDat6
        AnalDat6Inst.Show()
    End Sub
    ''' <summary>
    ''' Rebuilds the six recent-file items from UFileA(1) to UFileA(6), one If block per slot. A
    ''' non-empty slot is enabled and labelled with its number and name, so UFileA(2) = "x.dat"
    ''' gives "2: x.dat". An empty slot is disabled and its text cleared. Slot 0 is never read here.
    ''' </summary>
    Private Sub UFileAtreat()
        If UFileA(1) <> "" Then
            UseFileA1.Enabled = True
            UseFileA1.Text = "1: " & UFileA(1)
        Else
            UseFileA1.Enabled = False
            UseFileA1.Text = ""
        End If
        If UFileA(2) <> "" Then
            UseFileA2.Enabled = True
            UseFileA2.Text = "2: " & UFileA(2)
        Else
            UseFileA2.Enabled = False
            UseFileA2.Text = ""
        End If
        If UFileA(3) <> "" Then
            UseFileA3.Enabled = True
            UseFileA3.Text = "3: " & UFileA(3)
        Else
            UseFileA3.Enabled = False
            UseFileA3.Text = ""
        End If
        If UFileA(4) <> "" Then
            UseFileA4.Enabled = True
            UseFileA4.Text = "4: " & UFileA(4)
        Else
            UseFileA4.Enabled = False
            UseFileA4.Text = ""
        End If
        If UFileA(5) <> "" Then
            UseFileA5.Enabled = True
            UseFileA5.Text = "5: " & UFileA(5)
        Else
            UseFileA5.Enabled = False
            UseFileA5.Text = ""
        End If
        If UFileA(6) <> "" Then
            UseFileA6.Enabled = True
            UseFileA6.Text = "6: " & UFileA(6)
        Else
            UseFileA6.Enabled = False
            UseFileA6.Text = ""
        End If
        ' Clearing the flag makes UseFileA_Popup skip the rebuild until KnewUFileA is set above
        ' zero again.
        KnewUFileA = 0
    End Sub


    Private Sub CompFEM3Menu_Load(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) _
                                  Handles MyBase.Load

        ' DirOpen starts as the folder that holds the running executable.
        DirOpen = System.Windows.Forms.Application.StartupPath

        Cr = vbCrLf
        MpropC = 14
        '****オプションファイルデータの処理******************************************************
        Dim i As Integer
        ' All three flags default to 1 before OptFileIn runs, so a flag stays on unless OptFileIn
        ' sets it otherwise.
        For i = 1 To 3
            Koption(i) = 1
        Next
        OptFileIn()
        ' Only positive flags change a check mark here; a flag of zero or less leaves that item as
        ' it already was.
        If Koption(1) > 0 Then MenuOpt1.Checked = True
        If Koption(2) > 0 Then MenuOpt2.Checked = True
        If Koption(3) > 0 Then MenuOpt3.Checked = True
        '****最近使ったのファイルデータの処理******************************************************
        UseFileAIn()
        UFileAtreat()
    End Sub

    Private Sub menuCal0_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles menuCal0.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        ' A result of vbNo from DataStoreCheck cancels the action before any window opens. The same
        ' check guards every calculation and result view and the program exit.
        If iconf = vbNo Then Exit Sub
        ' KindBatch is 0 here and 1 in MenuCalB_Click, set before the calculation window is
        ' created.
        KindBatch = 0
        Dim CompFEM3CalcInst As New CompFEM3Calc
        CompFEM3CalcInst.Show()
    End Sub

    Private Sub menuContour_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles menuContour.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        ' One post window class serves five menu items, told apart only by KindPost: 1 here, 2 in
        ' menuDisp, 3 in MenuStDraw, 4 in MenuPostM and 5 in MenuPostKD.
        KindPost = 1
        Dim CompFEM3PostInst As New CompFEM3Post
        CompFEM3PostInst.Show()
    End Sub

    Private Sub menuDisp_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles menuDisp.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        KindPost = 2
        Dim CompFEM3PostInst As New CompFEM3Post
        CompFEM3PostInst.Show()
    End Sub

    Private Sub MenuPostM_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuPostM.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        KindPost = 4
        Dim CompFEM3PostInst As New CompFEM3Post
        CompFEM3PostInst.Show()
    End Sub
    Private Sub MenuPostKD_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MenuPostKD.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        KindPost = 5
        Dim CompFEM3PostInst As New CompFEM3Post
        CompFEM3PostInst.Show()

    End Sub

    Private Sub menuEnd_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles menuEnd.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        ' End stops the whole program at once, closing every open window with it.
        If iconf = vbNo Then Exit Sub
        End

    End Sub

    Private Sub MenuFile0_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile0.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        ' Fm is not assigned here, so it keeps whatever value it last had, for example from
        ' UFileAOpen.
        InOut = 0
        Dim AnalDat6Inst As New AnalDat6
        AnalDat6Inst.Show()
    End Sub

    Private Sub MenuFile1_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile1.Click
        ' Opens with no data check and no requirement on the element or point counts.
        Dim CompFEM3Dat1Inst As New CompFEM3Dat1
        CompFEM3Dat1Inst.Show()

    End Sub

    Private Sub MenuFile3_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile3.Click
        ' InOut 1 selects writing through the same AnalDat6 window, and unlike reading it is not
        ' guarded by DataStoreCheck.
        InOut = 1
        Dim AnalDat6Inst As New AnalDat6
        AnalDat6Inst.Show()

    End Sub


    Private Sub MenuFile5_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile5.Click
        ' Or evaluates both tests; a zero count of either elements or points shows the error and
        ' opens nothing.
        If NelemC < 1 Or NpointC < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        ' Elem3DPrep runs before the drawing window is created.
        Elem3DPrep()
        Dim CompFEM3DrawInst As New CompFEM3Draw
        CompFEM3DrawInst.Show()

    End Sub

    Private Sub MenuFile6_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile6.Click
        If NelemC < 1 Or NpointC < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Dim AnalDat8Inst As New AnalDat8
        AnalDat8Inst.Show()

    End Sub

    Private Sub MenuFile7_Click(ByVal sender As System.Object, _
                                    ByVal e As System.EventArgs)
        Dim CompFEM3Dat9Inst As New CompFEM3Dat9
        CompFEM3Dat9Inst.Show()

    End Sub

    Private Sub MenuFile8_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile8.Click
        Dim iconf As Integer
        ' Calls DataCheck with a first argument of 1; nothing is opened here.
        DataCheck(1, iconf)

    End Sub

    Private Sub MenuFile11_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuFile11.Click
        If NelemC < 1 Or NpointC < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        ' InputBox gives an empty string when the user cancels or enters nothing, and the handler
        ' then ends with no change.
        Dim st As String = InputBox("削除する要素番号（複数はカンマ区切り）", "要素の削除")
        If st = "" Then Exit Sub
        ' Every number is checked before anything is deleted, so a wrong one changes nothing.
        ReDim Kdel(NelemC)
        Ndel = 0
        ' Each comma-separated piece goes through Val and CInt, so text or an empty piece becomes
        ' 0 and is rejected, and "1.6" becomes element 2.
        For Each s As String In st.Split(CChar(","))
            Dim ie As Integer = CInt(Val(s))
            If ie < 1 Or ie > NelemC Then
                MsgBox("要素番号" & Str(ie) & "はありません！", MsgBoxStyle.OkOnly, "データエラー")
                Exit Sub
            End If
            ' A repeated number is marked once and counted once, so the input "4,7,4" gives Ndel
            ' 2.
            If Kdel(ie) = 0 Then Ndel = Ndel + 1
            Kdel(ie) = 1
        Next
        ' ElemDelete works from the Kdel marks. The message reads NelemC and NpointC after it
        ' returns, so it reports the counts that ElemDelete leaves.
        ElemDelete()
        KdataChange = 1
        MsgBox(Str(Ndel) & "個の要素を削除しました。要素数" & Str(NelemC) & "、節点数" & Str(NpointC), MsgBoxStyle.OkOnly, "要素の削除")
    End Sub

    Private Sub UseFileA1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA1.Click
        ' Each of the six recent-file handlers passes its own slot number, from 1 to 6, to
        ' UFileAOpen.
        UFileAOpen(1)
    End Sub

    Private Sub UseFileA2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA2.Click
        UFileAOpen(2)
    End Sub

    Private Sub UseFileA3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA3.Click
        UFileAOpen(3)
    End Sub

    Private Sub UseFileA4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA4.Click
        UFileAOpen(4)
    End Sub

    Private Sub UseFileA5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA5.Click
        UFileAOpen(5)
    End Sub

    Private Sub UseFileA6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA6.Click
        UFileAOpen(6)
    End Sub

    Private Sub UseFileA_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseFileA.Popup
        ' The submenu is rebuilt only while KnewUFileA is positive, and UFileAtreat sets it back
        ' to 0.
        If KnewUFileA > 0 Then UFileAtreat()
    End Sub

    Private Sub MenuVolume_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) _
                                Handles MenuVolume.Click
        Dim iconf As Integer
        ' The volume window is guarded by DataStoreCheck but not by the element and point counts.
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        Dim CompFEM3VolInst As New CompFEM3Vol
        CompFEM3VolInst.Show()

    End Sub

    Private Sub MenuBoundS_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles MenuBoundS.Click
        ' Boundary and load entry both need existing structure data, using the same count test as
        ' MenuFile5.
        If NelemC < 1 Or NpointC < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Dim CompFEM3Dat3Inst As New CompFEM3Dat3
        CompFEM3Dat3Inst.Show()

    End Sub

    Private Sub MenuLoadH_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles MenuLoadH.Click
        If NelemC < 1 Or NpointC < 1 Then
            MsgBox("構造データが入力されていません！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If
        Dim CompFEM3Dat4Inst As New CompFEM3Dat4
        CompFEM3Dat4Inst.Show()

    End Sub

    Private Sub MenuOpt1_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MenuOpt1.Click
        ' Each click flips the check mark and the flag together between 0 and 1, then writes all
        ' flags through OptFileOut, so every toggle is saved at once.
        If MenuOpt1.Checked = True Then
            MenuOpt1.Checked = False
            Koption(1) = 0
        Else
            MenuOpt1.Checked = True
            Koption(1) = 1
        End If
        OptFileOut()

    End Sub

    Private Sub MenuOpt2_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MenuOpt2.Click
        ' Same toggle-and-save pattern as MenuOpt1, for flag 2.
        If MenuOpt2.Checked = True Then
            MenuOpt2.Checked = False
            Koption(2) = 0
        Else
            MenuOpt2.Checked = True
            Koption(2) = 1
        End If
        OptFileOut()

    End Sub

    Private Sub MenuOpt3_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MenuOpt3.Click
        ' Same toggle-and-save pattern as MenuOpt1, for flag 3.
        If MenuOpt3.Checked = True Then
            MenuOpt3.Checked = False
            Koption(3) = 0
        Else
            MenuOpt3.Checked = True
            Koption(3) = 1
        End If
        OptFileOut()

    End Sub

    Private Sub MenuCalB_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles MenuCalB.Click
        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        ' KindBatch 1 is set before CompFEM3CalB is created, after the same unsaved-data check as
        ' the other calculation item.
        KindBatch = 1
        Dim CompFEM3CalBInst As New CompFEM3CalB
        CompFEM3CalBInst.Show()

    End Sub

    Private Sub MenuFileC_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MenuFileC.Click
        ' Opens the same window class as MenuFile7_Click, with no data check.
        Dim CompFEM3Dat9Inst As New CompFEM3Dat9
        CompFEM3Dat9Inst.Show()

    End Sub

    Private Sub MenuStDraw_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) _
                            Handles MenuStDraw.Click

        Dim iconf As Integer
        DataStoreCheck(iconf)
        If iconf = vbNo Then Exit Sub
        ' KindPost 3 selects this view in the shared post window.
        KindPost = 3
        Dim CompFEM3PostInst As New CompFEM3Post
        CompFEM3PostInst.Show()

    End Sub

End Class
