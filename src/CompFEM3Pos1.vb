''' <summary>
''' Contour map of the solid stresses (KindPost 1) and stress view of the members (KindPost 3)
''' read from the result file Fy.
''' </summary>
Public Class CompFEM3Pos1
    ''' <summary>
    ''' Copy of KindPost taken at load: 1 draws solid contours, and any other value draws members,
    ''' with colours only for 3.
    ''' </summary>
    Dim Kpost As Integer
    ''' <summary>
    ''' Knode(i) &gt; 0 flags a node that has a stress row in the file; Sval(i, k) holds its 10
    ''' components.
    ''' </summary>
    Dim Knode() As Integer
    ''' <summary>
    ''' Bval(element, end 1 or 2, component 1 to 13) holds member results read from the file.
    ''' </summary>
    Dim Sval(,), Bval(,,) As Single
    ''' <summary>
    ''' Range of the selected component, set on each redraw by MinMaxSet and also used by the
    ''' legend.
    ''' </summary>
    Friend Vmin, Vmax As Single
    ''' <summary>
    ''' Ten bands from the minimum (blue) to the maximum (red).
    ''' </summary>
    Dim Bandcol() As Color = {Color.Blue, Color.DodgerBlue, Color.DeepSkyBlue, Color.Cyan, Color.SpringGreen, _
                              Color.LimeGreen, Color.GreenYellow, Color.Yellow, Color.Orange, Color.Red}

    Private Function BandColor(ByVal v As Single) As Color
        Dim k As Integer
        ' All values equal: one colour, the lowest band.
        If Vmax > Vmin Then k = Int((v - Vmin) / (Vmax - Vmin) * 10)
        ' v = Vmax gives 10, and values outside the range, which face interpolation can produce,
        ' are clamped to a valid band.
        If k > 9 Then k = 9
        If k < 0 Then k = 0
        BandColor = Bandcol(k)
    End Function

    Private Sub MinMaxSet(ByVal v As Single, ByRef L As Integer)
        ' L = 0 makes the first value seed both Vmin and Vmax; later calls only widen the range.
        If L = 0 Or v < Vmin Then Vmin = v
        If L = 0 Or v > Vmax Then Vmax = v
        L = 1
    End Sub

    Private Sub PictureDraw()
        Dim bmp As New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Dim gr As Graphics = Graphics.FromImage(bmp)
        Dim SfontC As New Font("ＭＳ ゴシック", 9)
        Dim SolidPen As New Pen(Color.Black, 4)
        Dim kc, i, j, k, n, ii, jj, L, KEnew, KS, Ndiv As Integer
        Dim X1, Y1, s, t, v, xf(8), yf(8), vf(8) As Single
        ' Index 0 is unused. Entries 1 to 4 give the corners of a piece in order round the edge,
        ' and entry 5 gives its centre.
        Dim sOff() As Single = {0, 0, 1, 1, 0, 0.5}
        Dim tOff() As Single = {0, 0, 0, 1, 1, 0.5}

        ' Setting the up-downs during Load fires this handler before any item is selected, and
        ' this check stops that call.
        If ComboBox1.SelectedIndex < 0 Then Exit Sub
        kc = ComboBox1.SelectedIndex + 1
        ' 最小値・最大値
        L = 0
        For i = 1 To NelemC
            If Kpost = 3 And KindEC(i) > 0 Then
                Call MinMaxSet(Bval(i, 1, kc), L)
                Call MinMaxSet(Bval(i, 2, kc), L)
            End If
        Next i
        If Kpost = 1 Then
            For i = 1 To NpointC
                If Knode(i) > 0 Then
                    ' Tu is filled only for flagged nodes; the face loop below reads it through
                    ' vf.
                    Tu(i) = Sval(i, kc)
                    Call MinMaxSet(Tu(i), L)
                End If
            Next i
        End If
        XRotate = NumericUpDown1.Value
        YRotate = NumericUpDown2.Value
        ZRotate = NumericUpDown3.Value

        gr.Clear(Color.White)
        ' The drawing is 120 pixels narrower so that the legend, placed at Width - 110, has room.
        Call ViewSet(gr, PictureBox1.Width - 120, PictureBox1.Height, Xdata, Ydata, Zdata)
        Ndiv = 7
        For ii = 1 To NSdraw
            KEnew = KEorder(ii)
            KS = KSorder(ii)
            If KS > 0 Then
                Call SurfaceSet(KEnew, KS, KsurfPoint)
                For jj = 1 To 8
                    L = KsurfPoint(jj)
                    X1 = Xscreen(L)
                    Y1 = Yscreen(L)
                    Call XYCalc(X1, Y1)
                    xf(jj) = X1
                    yf(jj) = Y1
                    vf(jj) = Tu(L)
                Next jj
                ' 等高線: the face is cut into Ndiv x Ndiv pieces, each filled in the band of the
                ' value at its centre. The face points follow nodes 1-8 of the 20-node solid, so
                ' ShapeFunc on u = 1 interpolates both the position and the value.
                If Kpost = 1 Then
                    For i = 0 To Ndiv - 1
                        For j = 0 To Ndiv - 1
                            For k = 1 To 5
                                ' Example with Ndiv 7, i = 0 and k = 3: s = 2 × 1 / 7 - 1 ≈
                                ' -0.714; k = 1 gives -1, the face edge.
                                s = 2 * (i + sOff(k)) / Ndiv - 1
                                t = 2 * (j + tOff(k)) / Ndiv - 1
                                Call ShapeFunc(0, s, t, 1)
                                X1 = 0 : Y1 = 0 : v = 0
                                For jj = 1 To 8
                                    X1 += Shape(jj) * xf(jj)
                                    Y1 += Shape(jj) * yf(jj)
                                    v += Shape(jj) * vf(jj)
                                Next jj
                                Xdraw(k) = X1
                                Ydraw(k) = Y1
                            Next k
                            ' The four corners fill the piece; v is still the value from k = 5,
                            ' the centre.
                            Call PaintExe(gr, 4, BandColor(v), 0)
                        Next j
                    Next i
                End If
                For jj = 1 To 8
                    Xdraw(jj) = xf(jj)
                    Ydraw(jj) = yf(jj)
                Next jj
                ' For contours the fill is Transparent so the bands just painted stay visible;
                ' other kinds fill the face with White.
                Call PaintExe(gr, 8, IIf(Kpost = 1, Color.Transparent, Color.White), 1)
            Else
                ' 部材: each half in the colour of its own end
                For jj = 1 To 2
                    L = NNelemC(KEnew, jj)
                    X1 = Xscreen(L)
                    Y1 = Yscreen(L)
                    Call XYCalc(X1, Y1)
                    xf(jj) = X1
                    yf(jj) = Y1
                Next jj
                X1 = 0.5 * (xf(1) + xf(2))
                Y1 = 0.5 * (yf(1) + yf(2))
                For jj = 1 To 2
                    ' Without Kpost 3 the pen keeps its black colour.
                    If Kpost = 3 Then SolidPen.Color = BandColor(Bval(KEnew, jj, kc))
                    gr.DrawLine(SolidPen, xf(jj), yf(jj), X1, Y1)
                Next jj
            End If
        Next ii
        ' 表題と凡例
        gr.DrawString(Title, SfontC, Brushes.Black, 4, 4)
        X1 = PictureBox1.Width - 110
        gr.DrawString(ComboBox1.Text, SfontC, Brushes.Black, X1, 30)
        ' With all values equal, only band 0 is listed.
        If Vmax > Vmin Then n = 9 Else n = 0
        For k = n To 0 Step -1
            ' Rows run top to bottom from band 9 at y = 50 down to band 0 at y = 230. Each row is
            ' labelled with its upper bound, for example 100 for band 9 when the range is 0 to
            ' 100.
            Y1 = 50 + 20 * (n - k)
            gr.FillRectangle(New SolidBrush(Bandcol(k)), X1, Y1, 20, 20)
            gr.DrawString((Vmin + (Vmax - Vmin) * (k + 1) / 10).ToString("G4"), SfontC, Brushes.Black, X1 + 24, Y1 - 6)
        Next k
        ' Y1 still holds the lowest row, so Vmin is written below it.
        gr.DrawString(Vmin.ToString("G4"), SfontC, Brushes.Black, X1 + 24, Y1 + 14)
        gr.Dispose()
        PictureBox1.Image = bmp
    End Sub

    Private Sub CompFEM3Pos1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim aa As String
        Dim s() As String
        Dim i, j, k, n As Integer

        Kpost = KindPost
        Dim f0 As New System.IO.StreamReader(Fy)
        If Kpost = 1 Then
            Me.Text = "等高線図（立体要素）"
            ComboBox1.Items.AddRange(New String() {"σx", "σy", "σz", "τxy", "τyz", "τzx", "σmax", "σmin", "τmax", "σmises"})
            ' One row per node of the solids, in node order: NodeCount flags those nodes.
            ReDim Knode(NpointC), Sval(NpointC, 10)
            ' NodeCount flags the nodes; the file rows must follow exactly these nodes in
            ' ascending order.
            Call NodeCount(n, Knode)
            Do
                aa = f0.ReadLine()
            Loop Until aa = "＊＊ 立体要素の節点応力の出力 ＊＊"
            ' The line after the heading is skipped and not parsed.
            aa = f0.ReadLine()
            For i = 1 To NpointC
                If Knode(i) > 0 Then
                    ' Field 0 is skipped, and fields 1 to 10 are the stresses.
                    s = f0.ReadLine().Split(",")
                    For k = 1 To 10
                        Sval(i, k) = CSng(s(k))
                    Next k
                End If
            Next i
        Else
            Me.Text = "応力図（部材要素）"
            ComboBox1.Items.AddRange(New String() {"σf", "軸力", "ＦyB", "ＦzB", "ＭxB", "ＭyB", "ＭzB", "σbU", "σbL", "σAU", "σAL", "τA", "τp"})
            ' Two rows per member, for its first and second node.
            ReDim Bval(NelemC, 2, 13)
            Do
                aa = f0.ReadLine()
            Loop Until aa = "＊＊ 部材要素の応力・軸力等の出力 ＊＊"
            aa = f0.ReadLine()
            For i = 1 To NelemC
                If KindEC(i) > 0 Then
                    For j = 1 To 2
                        ' Fields 0 and 1 are skipped; fields 2 to 14 fill components 1 to 13.
                        s = f0.ReadLine().Split(",")
                        For k = 1 To 13
                            Bval(i, j, k) = CSng(s(k + 1))
                        Next k
                    Next j
                End If
            Next i
        End If
        f0.Close()
        NumericUpDown1.Value = XRotate
        NumericUpDown2.Value = YRotate
        NumericUpDown3.Value = ZRotate
        ' σmises (index 9) is the default for solids and 軸力 (index 1) for members; this assignment
        ' fires the first drawing.
        ComboBox1.SelectedIndex = IIf(Kpost = 1, 9, 1)
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles ComboBox1.SelectedIndexChanged, NumericUpDown1.ValueChanged, NumericUpDown2.ValueChanged, NumericUpDown3.ValueChanged
        Call PictureDraw()
    End Sub
End Class
