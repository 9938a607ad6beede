''' <summary>
''' Draws the loaded structure and edits its data by picking: the mouse rectangle selects
''' elements, faces or nodes, and CompFEM3Draw2 edits the data kind chosen with RadioButton1-6
''' (KmouseDset 1-6) one at a time or in bulk (RadioButton7 / 8, KDrawDatMod 0 / 1).
''' </summary>
Public Class CompFEM3Draw
    ''' <summary>
    ''' 1 while the left button is held on the picture; Xmouse/Ymouse then hold the pixel corners.
    ''' </summary>
    Dim Kdrag As Integer

    ''' <summary>
    ''' Draws the model with the view angles of the text boxes into a new Bitmap shown by
    ''' PictureBox1, and writes the numbers whose boxes are checked.
    ''' </summary>
    Private Sub DrawExecute()
        ' Other menu jobs (データチェック and others) call Elem3DPrep or change the model while this
        ' window is open, so the arrays are sized again when the counts have changed.
        If UBound(KdrawElem) <> NelemC Or UBound(Xmodel) <> NpointC Then Call Elem3DPrep()
        If UBound(KAppSide, 1) <> NelemC Or UBound(KAppPoint) <> NpointC Then
            ReDim KAppSide(NelemC, 6), KAppPoint(NpointC), KdrawElemOld(NelemC)
        End If
        XRotate = Val(TextBox1.Text) : YRotate = Val(TextBox2.Text) : ZRotate = Val(TextBox3.Text)
        KdispENum = IIf(CheckBox1.Checked, 1, 0)
        KdispPNum = IIf(CheckBox2.Checked, 1, 0)
        KdispSNum = IIf(CheckBox3.Checked, 1, 0)

        Dim bmp As New Bitmap(PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height)
        Dim gr As Graphics = Graphics.FromImage(bmp)
        gr.Clear(Color.White)
        Call ViewSet(gr, bmp.Width, bmp.Height, Xdata, Ydata, Zdata)
        gr.DrawString(Title, New Font("ＭＳ ゴシック", 8), Brushes.Black, 4, 4)
        Call SurfaceDrawC1(gr, KE1, KE2, 1, 0)
        Call NumberDraw(gr)
        gr.Dispose()
        If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
        PictureBox1.Image = bmp
    End Sub

    ''' <summary>
    ''' Writes element numbers at the centre of their nodes, node numbers at the nodes and face
    ''' numbers at the centre of the drawn faces, as KdispENum, KdispPNum and KdispSNum ask.
    ''' </summary>
    Private Sub NumberDraw(ByRef gr As Graphics)
        Dim ns, ke, ks, j, kp, kpt As Integer
        Dim X1, Y1, Xs, Ys As Single
        Dim kdone(NpointC) As Integer
        Dim fonta As New Font("ＭＳ ゴシック", KnumSize, FontStyle.Bold)
        If KdispENum > 0 Then
            For ke = KE1 To KE2
                If KdrawElem(ke) > 0 Then
                    If KindEC(ke) = 0 Then kpt = 20 Else kpt = 2
                    Xs = 0 : Ys = 0
                    For j = 1 To kpt
                        kp = NNelemC(ke, j)
                        X1 = Xscreen(kp) : Y1 = Yscreen(kp) : Call XYCalc(X1, Y1)
                        Xs += X1 / kpt : Ys += Y1 / kpt
                    Next j
                    gr.DrawString(CStr(ke), fonta, Brushes.Blue, Xs, Ys)
                End If
            Next ke
        End If
        For ns = 1 To NSdraw
            ke = KEorder(ns) : ks = KSorder(ns)
            If ks > 0 Then
                Call SurfaceSet(ke, ks, KsurfPoint) : kpt = 8
            Else
                KsurfPoint(1) = NNelemC(ke, 1) : KsurfPoint(2) = NNelemC(ke, 2) : kpt = 2
            End If
            Xs = 0 : Ys = 0
            For j = 1 To kpt
                kp = KsurfPoint(j)
                X1 = Xscreen(kp) : Y1 = Yscreen(kp) : Call XYCalc(X1, Y1)
                Xs += X1 / kpt : Ys += Y1 / kpt
                If KdispPNum > 0 And kdone(kp) = 0 Then
                    kdone(kp) = 1
                    Call DrawNodeVar(gr, CStr(kp), X1, Y1)
                End If
            Next j
            If KdispSNum > 0 And ks > 0 Then gr.DrawString(CStr(ks), fonta, Brushes.Green, Xs, Ys)
        Next ns
    End Sub

    ''' <summary>
    ''' Selects with the rectangle in Xmouse/Ymouse (screen units) and opens CompFEM3Draw2 for what
    ''' was picked; nothing picked opens nothing.
    ''' </summary>
    Private Sub MousePick()
        Dim nd, ns, ke, ks, k1, k2 As Integer
        KmouseDset = Array.IndexOf({RadioButton1.Checked, RadioButton2.Checked, RadioButton3.Checked, _
            RadioButton4.Checked, RadioButton5.Checked, RadioButton6.Checked}, True) + 1
        KDrawDatMod = IIf(RadioButton8.Checked, 1, 0)
        nd = 0
        If KDrawDatMod = 0 Then '一つずつの変更
            Call ElemSearch3(nd)
            Call SurfPileCheck(NSdraw)
            ' SurfSort orders far to near, so the last picked entry is the nearest face.
            nd = 0
            For ns = NSdraw To 1 Step -1
                ke = KEorder(ns) : ks = KSorder(ns)
                If ks > 0 Then
                    If KAppSide(ke, ks) > 0 Then nd = 1 : KmouseElem = ke : KmouseSurf = ks : Exit For
                ElseIf KAppSide(ke, 1) > 0 Then
                    ' A member is picked with face -1, as Draw2 and Dat2 take member loads.
                    nd = 1 : KmouseElem = ke : KmouseSurf = -1 : Exit For
                End If
            Next ns
        Else '一括変更
            Select Case KmouseDset
                Case 1 '要素
                    For ke = 1 To NelemC : KdrawElemOld(ke) = KdrawElem(ke) : Next
                    Call ElemSearch(k1, k2, Xscreen, Yscreen)
                    If k1 > 0 Then nd = 1
                Case 2, 4, 6 '節点
                    Call PointSearch(nd)
                Case 3, 5 '面
                    Call ElemSearch3(nd)
                    Call SurfPileCheck(NSdraw)
                    nd = 0
                    For ke = 1 To NelemC
                        ' A face restraint on a member means nothing (the solver would restrain
                        ' node 0), so members stay unmarked for kind 3.
                        If KmouseDset = 3 And KindEC(ke) > 0 Then KAppSide(ke, 1) = 0
                        For ks = 1 To 6
                            If KAppSide(ke, ks) > 0 Then nd += 1
                        Next ks
                    Next ke
            End Select
        End If
        If nd <= 0 Then Exit Sub

        KmouseDchange = 0
        Dim CompFEM3Draw2Inst As New CompFEM3Draw2
        CompFEM3Draw2Inst.ShowDialog()
        CompFEM3Draw2Inst.Dispose()
        If KDrawDatMod > 0 And KmouseDset = 1 Then
            For ke = 1 To NelemC : KdrawElem(ke) = KdrawElemOld(ke) : Next
        End If
        If KmouseDchange > 0 Then KdataChange = 1
        Call DrawExecute()
    End Sub

    Private Sub CompFEM3Draw_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ReDim KAppSide(NelemC, 6), KAppPoint(NpointC), KdrawElemOld(NelemC)
        Call DrawExecute()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call DrawExecute()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub CheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles CheckBox1.CheckedChanged, CheckBox2.CheckedChanged, CheckBox3.CheckedChanged
        Call DrawExecute()
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' Other windows share the view state (Elem3DPrep clears Xscreen), so the picture is
        ' projected again before it is picked from.
        Call DrawExecute()
        Xmouse(1) = e.X : Ymouse(1) = e.Y : Xmouse(2) = e.X : Ymouse(2) = e.Y
        Kdrag = 1
    End Sub

    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If Kdrag = 0 Then Exit Sub
        Xmouse(2) = e.X : Ymouse(2) = e.Y
        PictureBox1.Invalidate()
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        Dim X1, Y1 As Single
        If Kdrag = 0 Then Exit Sub
        Kdrag = 0
        PictureBox1.Invalidate()
        ' The search routines take corner 1 top-left and corner 2 bottom-right.
        X1 = Math.Min(Xmouse(1), e.X) : Xmouse(2) = Math.Max(Xmouse(1), e.X) : Xmouse(1) = X1
        Y1 = Math.Min(Ymouse(1), e.Y) : Ymouse(2) = Math.Max(Ymouse(1), e.Y) : Ymouse(1) = Y1
        Call MouseCalc()
        Call MousePick()
    End Sub

    ''' <summary>
    ''' The Bitmap is shown by the PictureBox itself; only the rubber band is drawn here.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        If Kdrag > 0 Then Call DrawFocusRect(e.Graphics)
    End Sub

End Class
