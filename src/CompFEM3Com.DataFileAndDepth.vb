' Reads and writes the comma-separated model file that fills this module's shared arrays, and
' supplies helpers for drawing the model. DfileInpCU and DfileOutCU must agree line for line: a
' header of counts, then fixed sections in a fixed order, each present only when its count is
' positive. DispMax and DispRateSet turn nodal displacements into a scale ratio for the deformed
' drawing. The DistComp routines compare two drawable items (faces of eight node entries or the
' first two nodes of elements) and return ic = 0 or 1 to say which lies nearer the viewpoint. They
' do this by checking where edges cross on screen, through CrosPoint, and then comparing squared
' model distances shifted by Rlenmodel and Eyeh.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module CompFEM3Com

    '---------------------------------------------------------------
    'ファイル入力サブルーチン
    '---------------------------------------------------------------
    Public Sub DfileInpCU(ByVal fxx As String)
        ' n holds the column offset for the flag/value pairs in the restraint and spring rows.
        Dim i, j, n As Integer
        ' The Using block disposes the reader on every way out of it, including the early Exit Sub
        ' calls after a header mismatch.
        Using objReader As New System.IO.StreamReader(fxx)
            ' Every row is split on commas, so column 0 is the label or number and the data start
            ' at column 1; spacing between values does not matter.
            Dim stArray() As String = objReader.ReadLine.Split(CChar(","))

            ' On a wrong header, a message is shown and the routine returns before any ReDim, so
            ' the arrays loaded earlier are left untouched.
            If stArray(0) <> "プログラム名" Then
                MsgBox("本ソフトのUTF-8データファイルとは違います！", MsgBoxStyle.OkOnly, "データエラー")
                objReader.Close()
                Exit Sub
            End If
            If stArray(1) <> "CompFEM3D" Then
                MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
                objReader.Close()
                Exit Sub
            End If
            ' The second line is the title, kept whole, so commas in it are not split.
            Title = objReader.ReadLine
            ' The next 13 lines are "label,value" pairs. Only column 1 is read and the label is
            ' never checked, so the order of these lines alone decides which count they fill; it
            ' matches the order DfileOutCU writes.
            stArray = objReader.ReadLine.Split(CChar(","))
            NpointC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NelemC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NmatC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NboundPC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NboundSC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NforceC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NforceAC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NsurfC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NspringC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            KindGravC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            Ngaus = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            NdimC = CInt(stArray(1))
            stArray = objReader.ReadLine.Split(CChar(","))
            MpropC = CInt(stArray(1))

            ' ReDim without Preserve throws away the old contents and sizes each array to its
            ' count, so data live at index 1..N and index 0 stays unused. A count of 0 still gives
            ' one slot, and the matching loop below does nothing.
            ReDim KindEC(NelemC)
            ReDim NNelemC(NelemC, 20)
            ReDim NumMatC(NelemC)
            ReDim AngleYBarC(NelemC)
            ReDim CosYBar(NelemC, 3)
            ' CosYBar is sized here but not filled by this routine.
            ReDim Xdata(NpointC), Ydata(NpointC), Zdata(NpointC)
            ReDim DataMatC(NmatC, MpropC)
            ReDim NrestPC(NboundPC)
            ReDim JdirectPC(NboundPC, 6), VdirectPC(NboundPC, 6)
            ReDim KBsurfC(NboundSC, 2), JdirectSC(NboundSC, 3), VdirectSC(NboundSC, 3)
            ReDim KPforceC(NforceC)
            ReDim ForceC(NforceC, 6)
            ReDim ForceAC(NforceAC, 3)
            ReDim XFA(NforceAC)
            ReDim YFA(NforceAC)
            ReDim ZFA(NforceAC)
            ReDim KPsurfC(NsurfC, 2), PsurfC(NsurfC, 3)
            ReDim KPspringC(NspringC, 2), CspringC(NspringC, 3), FspringC(NspringC, 3)

            ' These two skipped lines are the dashed separator and the column heading that
            ' DfileOutCU writes before the element rows.
            objReader.ReadLine()
            objReader.ReadLine()
            ' The element number in column 0 is ignored and row order sets the index. Kind is in
            ' column 1, material in column 2, the 20 node numbers in columns 3..22 (j = 1 reads
            ' column 3, j = 20 reads column 22), and the angle in column 23.
            For i = 1 To NelemC
                stArray = objReader.ReadLine.Split(CChar(","))
                KindEC(i) = CInt(stArray(1))
                NumMatC(i) = CInt(stArray(2))
                For j = 1 To 20
                    NNelemC(i, j) = CInt(stArray(j + 2))
                Next
                AngleYBarC(i) = CSng(stArray(23))
            Next
            objReader.ReadLine()
            objReader.ReadLine()
            ' The node number in column 0 is ignored; X, Y and Z are in columns 1..3.
            For i = 1 To NpointC
                stArray = objReader.ReadLine.Split(CChar(","))
                Xdata(i) = CSng(stArray(1))
                Ydata(i) = CSng(stArray(2))
                Zdata(i) = CSng(stArray(3))
            Next
            objReader.ReadLine()
            objReader.ReadLine()
            ' Each material row holds MpropC values in columns 1..MpropC. DataMatC was sized from
            ' the MpropC read in the header, so both must agree.
            For i = 1 To NmatC
                stArray = objReader.ReadLine.Split(CChar(","))
                For j = 1 To MpropC
                    DataMatC(i, j) = CSng(stArray(j))
                Next
            Next
            ' The node-restraint section has three lines before its data (separator, title, column
            ' heading), while the load sections below have only two; the skip counts must match
            ' the writer.
            If NboundPC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                ' Column 1 is the node. With n = 2j the six flag/value pairs sit in columns 2..13;
                ' for example j = 1 reads columns 2 and 3, and j = 6 reads columns 12 and 13.
                For i = 1 To NboundPC
                    stArray = objReader.ReadLine.Split(CChar(","))
                    NrestPC(i) = CInt(stArray(1))
                    For j = 1 To 6
                        n = 2 * j
                        JdirectPC(i, j) = CInt(stArray(n))
                        VdirectPC(i, j) = CSng(stArray(n + 1))
                    Next
                Next
            End If

            ' The restraint-surface section also has three lines before its data.
            If NboundSC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                objReader.ReadLine()
                ' Columns 1 and 2 hold the element and face numbers, so the pairs start one column
                ' later than for node restraints: j = 1 reads columns 3 and 4, and j = 3 reads
                ' columns 7 and 8.
                For i = 1 To NboundSC
                    stArray = objReader.ReadLine.Split(CChar(","))
                    KBsurfC(i, 1) = CInt(stArray(1))
                    KBsurfC(i, 2) = CInt(stArray(2))
                    For j = 1 To 3
                        n = 2 * j
                        JdirectSC(i, j) = CInt(stArray(n + 1))
                        VdirectSC(i, j) = CSng(stArray(n + 2))
                    Next
                Next
            End If
            ' The load sections place their title inside the heading, so only separator and
            ' heading are skipped.
            If NforceC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                ' Column 1 is the node; columns 2..7 are the six components, in the order Fx, Fy,
                ' Fz, Mx, My, Mz given in the writer's heading.
                For i = 1 To NforceC
                    stArray = objReader.ReadLine.Split(CChar(","))
                    KPforceC(i) = CInt(stArray(1))
                    For j = 1 To 6
                        ForceC(i, j) = CSng(stArray(j + 1))
                    Next
                Next
            End If
            If NforceAC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                ' Columns 1..3 give the load position and columns 4..6 the three force components.
                For i = 1 To NforceAC
                    stArray = objReader.ReadLine.Split(CChar(","))
                    XFA(i) = CSng(stArray(1))
                    YFA(i) = CSng(stArray(2))
                    ZFA(i) = CSng(stArray(3))
                    For j = 1 To 3
                        ForceAC(i, j) = CSng(stArray(j + 3))
                    Next
                Next
            End If

            If NsurfC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                ' Columns 1 and 2 hold the element and face; columns 3..5 hold the two normal
                ' values and the tangential value named in the writer's heading.
                For i = 1 To NsurfC
                    stArray = objReader.ReadLine.Split(CChar(","))
                    For j = 1 To 2
                        KPsurfC(i, j) = CInt(stArray(j))
                    Next
                    For j = 1 To 3
                        PsurfC(i, j) = CSng(stArray(j + 2))
                    Next
                Next
            End If
            If NspringC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                ' Columns 1 and 2 are the two nodes. Stiffness and force then alternate per axis:
                ' X in columns 3 and 4, Y in 5 and 6, Z in 7 and 8.
                For i = 1 To NspringC
                    stArray = objReader.ReadLine.Split(CChar(","))
                    For j = 1 To 2
                        KPspringC(i, j) = CInt(stArray(j))
                    Next
                    For j = 1 To 3
                        n = 2 * j
                        CspringC(i, j) = CSng(stArray(n + 1))
                        FspringC(i, j) = CSng(stArray(n + 2))
                    Next
                Next
            End If
            ' The gravity line has no leading number, so the three multipliers are read from
            ' columns 0..2. GravMultiC is not resized here and must already hold index 3.
            If KindGravC > 0 Then
                objReader.ReadLine()
                objReader.ReadLine()
                stArray = objReader.ReadLine.Split(CChar(","))
                For j = 1 To 3
                    GravMultiC(j) = CSng(stArray(j - 1))
                Next
            End If
        End Using

    End Sub
    ''------------------------------------------------------------------------
    ''ファイル出力サブルーチン
    ''------------------------------------------------------------------------
    Public Sub DfileOutCU(ByVal fxx As String)
        ' st1 is the separator line that the reader skips; st collects one output line at a time.
        Dim st, st1 As String
        Dim j, i As Integer
        st1 = "-------------------------------------------------------"
        ' StreamWriter opened with only a path writes UTF-8, the encoding named in the reader's
        ' error message. It is closed explicitly at the end, not by Using.
        Dim objWriter = New StreamWriter(fxx)
        ' This exact header is what DfileInpCU checks in columns 0 and 1.
        st = "プログラム名,CompFEM3D"
        objWriter.WriteLine(st)
        objWriter.WriteLine(Title)
        ' Str puts a space before non-negative numbers, so Str(12) gives " 12" and the line reads
        ' "節点数, 12"; the reader uses only the text after the comma.
        st = "節点数," & Str(NpointC)
        objWriter.WriteLine(st)
        st = "要素数," & Str(NelemC)
        objWriter.WriteLine(st)
        st = "材料データ数," & Str(NmatC)
        objWriter.WriteLine(st)
        st = "拘束節点数," & Str(NboundPC)
        objWriter.WriteLine(st)
        st = "拘束面数," & Str(NboundSC)
        objWriter.WriteLine(st)
        st = "荷重節点数," & Str(NforceC)
        objWriter.WriteLine(st)
        st = "座標位置荷重数," & Str(NforceAC)
        objWriter.WriteLine(st)
        st = "表面分布荷重数," & Str(NsurfC)
        objWriter.WriteLine(st)
        st = "バネ支持個数," & Str(NspringC)
        objWriter.WriteLine(st)
        st = "自重の有無（0:なし、1:あり）," & Str(KindGravC)
        objWriter.WriteLine(st)
        st = "ガウス積分点数," & Str(Ngaus)
        objWriter.WriteLine(st)
        ' NdimC and MpropC are set to 6 and 14 before being written, so every saved file declares
        ' these values whatever was loaded. The material loop below therefore writes 14 columns,
        ' which needs DataMatC to be at least that wide.
        NdimC = 6
        MpropC = 14
        st = "１節点当りの変数の数," & Str(NdimC)
        objWriter.WriteLine(st)
        st = "材料データの成分数," & Str(MpropC)
        objWriter.WriteLine(st)

        ' Separator and heading form the two lines the reader skips before element rows.
        objWriter.WriteLine(st1)
        objWriter.WriteLine("要素データ（要素番号、要素種類、材料番号、20節点番号、断面Y軸の角度）")
        For i = 1 To NelemC
            ' The leading Str(i) fills column 0, which the reader ignores; the remaining 23 values
            ' land in columns 1..23.
            st = Str(i) & ",  " & Str(KindEC(i))
            st = st & ",  " & Str(NumMatC(i))
            For j = 1 To 20
                st = st & ",  " & Str(NNelemC(i, j))
            Next
            st = st & ",   " & Str(AngleYBarC(i))
            objWriter.WriteLine(st)
        Next
        objWriter.WriteLine(st1)
        st = "節点データ（節点番号、Ｘ座標、Ｙ座標、Ｚ座標）"
        objWriter.WriteLine(st)
        For i = 1 To NpointC
            st = Str(i)
            st = st & ",  " & Str(Xdata(i))
            st = st & ",  " & Str(Ydata(i))
            st = st & ",  " & Str(Zdata(i))
            objWriter.WriteLine(st)
        Next
        objWriter.WriteLine(st1)
        ' The heading is built in two statements but written as one line, so the reader's two-line
        ' skip still holds.
        st = "材料データ (材料No.、E、ν、γ、A、ＩyB、ＩzB、K、    Ｚy1、Ｚy2、"
        st = st & "Ｚz1、Ｚz2、Ｃsy、Ｃsz、Ｚp）"
        objWriter.WriteLine(st)
        For i = 1 To NmatC
            st = Str(i)
            For j = 1 To MpropC
                ' The extra padding before column 8 only changes spacing; the reader splits on
                ' commas.
                If j = 8 Then
                    st = st & ",      " & Str(DataMatC(i, j))
                Else
                    st = st & ",  " & Str(DataMatC(i, j))
                End If
            Next
            objWriter.WriteLine(st)
        Next
        ' A section with a zero count is omitted entirely. This matches the reader's guards, and
        ' the section order here must stay the same as there.
        If NboundPC > 0 Then
            objWriter.WriteLine(st1)
            ' Title and column heading are separate lines here, giving the three lines the reader
            ' skips for restraint sections.
            objWriter.WriteLine("拘束節点データ")
            st = "拘束No.、節点番号、X拘束・値、Y拘束・値、Z拘束・値、"
            st = st & "θx拘束・値、θy拘束・値、θz拘束・値"
            objWriter.WriteLine(st)
            For i = 1 To NboundPC
                st = Str(i) & ",  " & Str(NrestPC(i))
                ' Each direction writes its flag and then its value, giving the 2j / 2j+1 columns
                ' the reader expects.
                For j = 1 To 6
                    st = st & ",   " & Str(JdirectPC(i, j))
                    st = st & ",  " & Str(VdirectPC(i, j))
                Next
                objWriter.WriteLine(st)
            Next
        End If
        If NboundSC > 0 Then
            objWriter.WriteLine(st1)
            objWriter.WriteLine("拘束面データ")
            st = "拘束No.、要素番号、面番号、X拘束・値、Y拘束・値、Z拘束・値"
            objWriter.WriteLine(st)
            For i = 1 To NboundSC
                st = Str(i) & ",  " & Str(KBsurfC(i, 1))
                st = st & ",  " & Str(KBsurfC(i, 2))
                ' Pairs follow element and face numbers, so they start at column 3.
                For j = 1 To 3
                    st = st & ",   " & Str(JdirectSC(i, j))
                    st = st & ",  " & Str(VdirectSC(i, j))
                Next
                objWriter.WriteLine(st)
            Next
        End If
        If NforceC > 0 Then
            objWriter.WriteLine(st1)
            ' Title and heading share one line, so load sections have two lines before data.
            objWriter.WriteLine("荷重節点 (荷重No.、節点番号、Ｆx、Ｆy、Ｆz、Ｍx、Ｍy、Ｍz）")
            For i = 1 To NforceC
                st = Str(i) & ",  " & Str(KPforceC(i))
                For j = 1 To 6
                    st = st & ",  " & Str(ForceC(i, j))
                Next
                objWriter.WriteLine(st)
            Next
        End If
        If NforceAC > 0 Then
            objWriter.WriteLine(st1)
            st = "座標位置荷重 (荷重No.、X座標、Y座標、Z座標、ＦX、ＦY、Ｆz）"
            objWriter.WriteLine(st)
            For i = 1 To NforceAC
                ' Position comes first and force second, matching columns 1..3 and 4..6 on input.
                st = Str(i) & ",  " & Str(XFA(i)) & ",  " & Str(YFA(i))
                st = st & ",  " & Str(ZFA(i))
                For j = 1 To 3
                    st = st & ",   " & Str(ForceAC(i, j))
                Next
                objWriter.WriteLine(st)
            Next
        End If
        If NsurfC > 0 Then
            objWriter.WriteLine(st1)
            st = "表面分布荷重データ（荷重No.、要素番号、面番号、"
            st = st & "垂直分布荷重1、垂直分布荷重2、接線分布荷重）"
            objWriter.WriteLine(st)
            For i = 1 To NsurfC
                st = Str(i)
                For j = 1 To 2
                    st = st & ",  " & Str(KPsurfC(i, j))
                Next
                For j = 1 To 3
                    st = st & ",  " & Str(PsurfC(i, j))
                Next
                objWriter.WriteLine(st)
            Next
        End If
        If NspringC > 0 Then
            objWriter.WriteLine(st1)
            st = "バネ支持データ (No.、節点番号1、節点番号2、Ｋx、Ｆsx、Ｋy、Ｆsy、Ｋz、Ｆsz）"
            objWriter.WriteLine(st)
            For i = 1 To NspringC
                ' Stiffness and force alternate per axis, matching the reader's n + 1 / n + 2
                ' columns.
                st = Str(i)
                For j = 1 To 2
                    st = st & ",  " & Str(KPspringC(i, j))
                Next
                For j = 1 To 3
                    st = st & ",  " & Str(CspringC(i, j))
                    st = st & ",  " & Str(FspringC(i, j))
                Next
                objWriter.WriteLine(st)
            Next
        End If
        If KindGravC > 0 Then
            objWriter.WriteLine(st1)
            st = "自重のX、Y、Z軸方向の倍率"
            objWriter.WriteLine(st)
            ' No index column is written here, which is why the reader takes the multipliers from
            ' columns 0..2.
            st = Str(GravMultiC(1))
            For j = 2 To 3
                st = st & ",  " & Str(GravMultiC(j))
            Next
            objWriter.WriteLine(st)
        End If
        ' Close flushes the buffered text to disk. The confirmation message is reached only if
        ' every write above succeeded.
        objWriter.Close()

        st = "データをファイルへ保存しました。"
        MsgBox(st, MsgBoxStyle.OkOnly, "ファイル保存完了")

    End Sub
    ''------------------------------------------------------------------
    '''変形図用の変位の最大値取得関数
    ''------------------------------------------------------------------
    Public Function DispMax(ByVal k1 As Integer, ByRef k2 As Integer, ByRef tdb(,) As Single) As Single

        ' Scans elements k1..k2 and returns the largest absolute value in columns 1..3 of tdb over
        ' the nodes of elements marked for drawing.
        Dim i, j, k, n, nct As Integer
        Dim vv As Single

        ' Starting at 0 means a range with no drawn element returns 0.
        DispMax = 0.0#
        For i = k1 To k2
            If KdrawElem(i) > 0 Then
                ' Kind 0 uses all 20 node slots; any other kind uses only the first two.
                If KindEC(i) = 0 Then
                    nct = 20
                Else
                    nct = 2
                End If
                For k = 1 To nct
                    j = NNelemC(i, k)
                    ' Only the first three columns per node are compared; for example, values
                    ' (0.1, -0.4, 0.2) give 0.4. Any further columns of tdb are not considered.
                    For n = 1 To 3
                        vv = Math.Abs(tdb(j, n))
                        If vv > DispMax Then
                            DispMax = vv
                        End If
                    Next
                Next
            End If
        Next
    End Function

    ''------------------------------------------------------------------
    '''変形図用の変位を倍率をr による変形図面の比率get
    ''------------------------------------------------------------------
    Public Sub DispRateSet(ByRef ratio As Single, ByVal tfdb(,) As Single)

        Dim xxm As Single

        ' AxisCheck fills xxm from the coordinates for elements KE1..KE2. The ratio is the largest
        ' displacement over xxm, e.g. 0.02 / 4 = 0.005, and AdjustRatio may then change it through
        ' its ByRef argument.
        Call AxisCheck(KE1, KE2, xxm, AxisMax, AxisMin, Xdata, Ydata, Zdata)
        ratio = DispMax(KE1, KE2, tfdb) / xxm
        Call AdjustRatio(ratio)

    End Sub
    ''--------------------------------------------------------------------
    ''２節点の距離比較モデル座標上の距離を検討し，距離が短いもの採用
    ''２節点に対し,表面４線の最短距離を算定する．
    ''--------------------------------------------------------------------
    Public Sub DistComp(ByRef ic As Integer, ByVal kbuf() As Integer)

        ' Compares the face listed in KsurfPoint with the face in kbuf. Both hold eight entries
        ' whose corners sit at odd positions. ic = 0 means the KsurfPoint face is nearer, and 1
        ' means the kbuf face is nearer or the two are tied.
        Dim ib, in1, i, j, k As Integer
        Dim xz, ws As Single
        Dim m1, m2, m3 As Integer
        Dim a, b, xm, ym, zm, ru1, ru2, dx, dy, dz, dd1 As Single
        Dim xbuf(2), x1(2), ybuf(2), y1(2) As Single
        m1 = 8
        ws = 0.25
        ic = -1
        ' Step 2 visits i = 1, 3, 5, 7 and m3 = i + 2 wraps 9 to 1, so the corner edges are 1-3,
        ' 3-5, 5-7 and 7-1.
        For i = 1 To m1 - 1 Step 2
            m2 = KsurfPoint(i)
            m3 = i + 2
            If m3 > m1 Then
                m3 = 1
            End If
            m3 = KsurfPoint(m3)
            xbuf(1) = Xscreen(m2)
            ybuf(1) = Yscreen(m2)
            xbuf(2) = Xscreen(m3)
            ybuf(2) = Yscreen(m3)
            dx = Xmodel(m2) - Xmodel(m3)
            dy = Ymodel(m2) - Ymodel(m3)
            dz = Zmodel(m2) - Zmodel(m3)
            ' dd1 is a tolerance for CrosPoint equal to 1/10000 of the edge's model length; for an
            ' edge of length 2 it is 0.0002.
            dd1 = 0.0001 * Math.Sqrt(dx * dx + dy * dy + dz * dz)
            For j = 1 To m1 - 1 Step 2
                in1 = kbuf(j)
                ib = j + 2
                If ib > m1 Then
                    ib = 1
                End If
                ib = kbuf(ib)
                k = 0
                ' Edges that share a node are skipped, because touching faces meet there and that
                ' meeting point says nothing about which one is in front.
                If m2 = in1 Or m2 = ib Then
                    k = 1
                ElseIf m3 = in1 Or m3 = ib Then
                    k = 1
                End If
                If k = 0 Then
                    x1(1) = Xscreen(in1)
                    y1(1) = Yscreen(in1)
                    x1(2) = Xscreen(ib)
                    y1(2) = Yscreen(ib)
                    ' CrosPoint returns a position a along the first edge and b along the second;
                    ' the code treats a >= 0 as a crossing found.
                    Call CrosPoint(a, b, dd1, xbuf, ybuf, x1, y1)
                    If a >= 0 Then
                        ' The crossing point in the model is interpolated along the edge; for
                        ' example, a = 0.25 gives 0.75 × P(m2) + 0.25 × P(m3).
                        xz = 1.0E0 - a
                        xm = xz * Xmodel(m2) + a * Xmodel(m3)
                        ' Adding Rlenmodel to y and subtracting Eyeh from z makes ru1 the squared
                        ' distance from the point (0, -Rlenmodel, Eyeh).
                        ym = xz * Ymodel(m2) + a * Ymodel(m3) + Rlenmodel
                        zm = xz * Zmodel(m2) + a * Zmodel(m3) - Eyeh
                        ru1 = xm * xm + ym * ym + zm * zm
                        xz = 1.0E0 - b
                        xm = xz * Xmodel(in1) + b * Xmodel(ib)
                        ym = xz * Ymodel(in1) + b * Ymodel(ib) + Rlenmodel
                        zm = xz * Zmodel(in1) + b * Zmodel(ib) - Eyeh
                        ru2 = xm * xm + ym * ym + zm * zm
                        ' The smaller squared distance marks the nearer face; equal distances give
                        ' ic = 1.
                        If ru1 < ru2 Then
                            ic = 0
                        Else
                            ic = 1
                        End If
                        ' The first crossing found decides the result, and no further edge pairs
                        ' are tested.
                        GoTo ex1
                    End If
                End If
            Next
        Next
ex1:
        ' This fallback runs when no edges cross on screen and compares the centres of the four
        ' corners. ws = 0.25 averages them, e.g. x values 0, 2, 2, 0 give 1.
        If ic < 0 Then
            xm = 0.0#
            ym = 0.0#
            zm = 0.0#
            ' Only the odd-position corner entries enter the sum for each face.
            For i = 1 To m1 - 1 Step 2
                m2 = KsurfPoint(i)
                xm = xm + Xmodel(m2)
                ym = ym + Ymodel(m2)
                zm = zm + Zmodel(m2)
            Next
            xm = ws * xm
            ym = ws * ym + Rlenmodel
            zm = ws * zm - Eyeh
            ru1 = xm * xm + ym * ym + zm * zm
            xm = 0.0#
            ym = 0.0#
            zm = 0.0#
            For i = 1 To m1 - 1 Step 2
                m2 = kbuf(i)
                xm = xm + Xmodel(m2)
                ym = ym + Ymodel(m2)
                zm = zm + Zmodel(m2)
            Next
            xm = ws * xm
            ym = ws * ym + Rlenmodel
            zm = ws * zm - Eyeh
            ru2 = xm * xm + ym * ym + zm * zm
            If ru1 < ru2 Then
                ic = 0
            Else
                ic = 1
            End If
        End If
    End Sub
    ''--------------------------------------------------------------------
    ''２節点の距離比較モデル座標上の距離を検討し，距離が短いもの採用
    ''２節点に対し,表面４線の最短距離を算定する．
    ''--------------------------------------------------------------------
    Public Sub DistComp1(ByRef ic As Integer, ByVal ibe As Integer)

        ' Compares the KsurfPoint face with the segment between the first two nodes of element
        ' ibe; ic = 0 means the face is nearer. With no crossing, ic stays -1.
        Dim ib, in1, m2, m3, i As Integer
        Dim xz As Single
        Dim m1 As Integer
        Dim a, b, xm, ym, zm, ru1, ru2, dx, dy, dz, dd1 As Single
        Dim xbuf(2), x1(2), y1(2), ybuf(2) As Single

        m1 = 8
        ic = -1
        xm = 0.0#
        ym = 0.0#
        ' Unlike DistComp, i runs over all eight entries. m3 wraps only past 8, so the edges are
        ' 1-3, 2-4, and so on through 6-8, then 7-1 and 8-1.
        For i = 1 To m1
            m2 = KsurfPoint(i)
            m3 = i + 2
            If m3 > m1 Then
                m3 = 1
            End If
            m3 = KsurfPoint(m3)
            xbuf(1) = Xscreen(m2)
            ybuf(1) = Yscreen(m2)
            xbuf(2) = Xscreen(m3)
            ybuf(2) = Yscreen(m3)
            dx = Xmodel(m2) - Xmodel(m3)
            dy = Ymodel(m2) - Ymodel(m3)
            dz = Zmodel(m2) - Zmodel(m3)
            dd1 = 0.0001 * Math.Sqrt(dx * dx + dy * dy + dz * dz)
            ' Only node slots 1 and 2 of ibe form the segment, whatever the element's kind.
            in1 = NNelemC(ibe, 1)
            ib = NNelemC(ibe, 2)
            x1(1) = Xscreen(in1)
            y1(1) = Yscreen(in1)
            x1(2) = Xscreen(ib)
            y1(2) = Yscreen(ib)
            Call CrosPoint(a, b, dd1, xbuf, ybuf, x1, y1)
            If a >= 0 Then
                xz = 1.0E0 - a
                xm = xz * Xmodel(m2) + a * Xmodel(m3)
                ym = xz * Ymodel(m2) + a * Ymodel(m3) + Rlenmodel
                zm = xz * Zmodel(m2) + a * Zmodel(m3) - Eyeh
                ru1 = xm * xm + ym * ym + zm * zm
                xz = 1.0E0 - b
                xm = xz * Xmodel(in1) + b * Xmodel(ib)
                ym = xz * Ymodel(in1) + b * Ymodel(ib) + Rlenmodel
                zm = xz * Zmodel(in1) + b * Zmodel(ib) - Eyeh
                ru2 = xm * xm + ym * ym + zm * zm
                ' ic = 0 when the face point is nearer; ties give 1.
                If ru1 < ru2 Then
                    ic = 0
                Else
                    ic = 1
                End If
                GoTo ex1
            End If
        Next
ex1:
    End Sub
    ''--------------------------------------------------------------------
    ''２節点の距離比較モデル座標上の距離を検討し，距離が短いもの採用
    ''２節点に対し,表面４線の最短距離を算定する．
    ''--------------------------------------------------------------------
    Public Sub DistComp2(ByRef ic As Integer, ByVal ibe As Integer, ByRef kbuf() As Integer)

        ' Same test as DistComp1, but the face comes from kbuf and the comparison is reversed: ic
        ' = 0 here means the element segment is nearer.
        Dim ib, in1, m2, m3, i As Integer
        Dim xz As Single
        Dim m1 As Integer
        Dim a, b, xm, ym, zm, ru1, ru2, dx, dy, dz, dd1 As Single
        Dim xbuf(2), x1(2), y1(2), ybuf(2) As Single

        m1 = 8
        ic = -1
        xm = 0.0#
        ym = 0.0#
        For i = 1 To m1
            m2 = kbuf(i)
            m3 = i + 2
            If m3 > m1 Then
                m3 = 1
            End If
            m3 = kbuf(m3)
            xbuf(1) = Xscreen(m2)
            ybuf(1) = Yscreen(m2)
            xbuf(2) = Xscreen(m3)
            ybuf(2) = Yscreen(m3)
            dx = Xmodel(m2) - Xmodel(m3)
            dy = Ymodel(m2) - Ymodel(m3)
            dz = Zmodel(m2) - Zmodel(m3)
            dd1 = 0.0001 * Math.Sqrt(dx * dx + dy * dy + dz * dz)
            in1 = NNelemC(ibe, 1)
            ib = NNelemC(ibe, 2)
            x1(1) = Xscreen(in1)
            y1(1) = Yscreen(in1)
            x1(2) = Xscreen(ib)
            y1(2) = Yscreen(ib)
            Call CrosPoint(a, b, dd1, xbuf, ybuf, x1, y1)
            If a >= 0 Then
                xz = 1.0E0 - a
                xm = xz * Xmodel(m2) + a * Xmodel(m3)
                ym = xz * Ymodel(m2) + a * Ymodel(m3) + Rlenmodel
                zm = xz * Zmodel(m2) + a * Zmodel(m3) - Eyeh
                ru1 = xm * xm + ym * ym + zm * zm
                xz = 1.0E0 - b
                xm = xz * Xmodel(in1) + b * Xmodel(ib)
                ym = xz * Ymodel(in1) + b * Ymodel(ib) + Rlenmodel
                zm = xz * Zmodel(in1) + b * Zmodel(ib) - Eyeh
                ru2 = xm * xm + ym * ym + zm * zm
                ' Since ru2 belongs to the element, a nearer element gives ic = 0 and a tie gives
                ' 1. With no crossing, ic stays -1.
                If ru2 < ru1 Then
                    ic = 0
                Else
                    ic = 1
                End If
                GoTo ex1
            End If
        Next
ex1:
    End Sub
    ''--------------------------------------------------------------------
    ''２節点の距離比較モデル座標上の距離を検討し，距離が短いもの採用
    ''--------------------------------------------------------------------
    Public Sub DistComp3(ByRef ic As Integer, ByVal i1 As Integer, ByVal i2 As Integer)

        ' Compares the midpoints of the first two nodes of elements i1 and i2. The result is
        ' always set to 0 or 1, and -1 is never returned.
        ic = -1
        Dim i, in1 As Integer
        Dim ws, xm, ym, zm, ru1, ru2 As Single
        xm = 0.0E0
        ym = 0.0E0
        zm = 0.0E0
        ws = 0.5E0
        ' With ws = 0.5 the sum is the midpoint; nodes at x = 2 and x = 6 give x = 4.
        For i = 1 To 2
            in1 = NNelemC(i1, i)
            xm = xm + ws * Xmodel(in1)
            ym = ym + ws * Ymodel(in1)
            zm = zm + ws * Zmodel(in1)
        Next
        ' The same Rlenmodel and Eyeh shift as in the other routines makes ru1 a squared distance
        ' from the viewpoint.
        ym = ym + Rlenmodel
        zm = zm - Eyeh
        ru1 = xm * xm + ym * ym + zm * zm
        xm = 0.0E0
        ym = 0.0E0
        zm = 0.0E0
        ws = 0.5E0
        For i = 1 To 2
            in1 = NNelemC(i2, i)
            xm = xm + ws * Xmodel(in1)
            ym = ym + ws * Ymodel(in1)
            zm = zm + ws * Zmodel(in1)
        Next
        ym = ym + Rlenmodel
        zm = zm - Eyeh
        ru2 = xm * xm + ym * ym + zm * zm
        ' ic = 0 means element i1 is nearer; equal distances give 1.
        If ru1 < ru2 Then
            ic = 0
        Else
            ic = 1
        End If

    End Sub

End Module
