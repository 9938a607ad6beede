' Holds the program's model and display state as public module fields, plus geometry and
' bookkeeping helpers that read and write that state. Element loops treat KindEC(k) = 0 as a
' 20-node element and any other value as a two-node bar, and they take node numbers from NNelemC.
' AxisValueTreat marks every element as drawable in KdrawElem before AxisCheck computes the model
' bounding box. CosCalc needs CosYBar filled beforehand because it builds CosZBar from it. The
' boundary duplicate checks compact the shared boundary tables in place and lower their counts.
Partial Module CompFEM3Com
    '----- CommonData Parameter -----
    Public Const DotLine As String = "-----------------------------------------------"
    Public Const CrateA As Single = 0.001 '断面積の閾値の割合
    ''' <summary>
    ''' Dpai is 2π and Pai is π, both held at Single precision.
    ''' </summary>
    Public Const Dpai As Single = 6.283185, Pai As Single = 3.141593
    Public CalcRes, Cr, DirOpen, Fadd, Fm, Fy, Title As String
    Public UFileA(6) As String
    Public Timst As Date
    ''' <summary>
    ''' AxisMax and AxisMin receive the model bounding box from AxisCheck at indices 1 to 3 for X, Y
    ''' and Z; index 0 is not touched here.
    ''' </summary>
    Public AxisMax(3), AxisMin(3), CenterPos(3), Dratio(3), EpsX(3), GravMultiC(3), PosGaus(3), VE3DCut(2), WeightG(3) As Single
    Public InitCond, InOut, Kcolorfill, KcomSide, KcontourPoint, KdataChange, KdispENum, KdispMat, KdispPNum, KdispSNum, KDrawDatMod As Integer
    Public KE1, KE2, KfileOK, Kfinish, KindBatch, KindDPL, KindGravC, KindPost, KindSolver, KmouseDchange, KmouseDset, KmouseElem As Integer
    Public KmousePoint, KmouseSurf, KnewUFileA, KnumDisp, KnumSb, KnumSize, Kscreen, KStage, Kvalue, MpropC, MultiColor As Integer
    Public Nall, NboundP, NboundPb, NboundPC, NboundPCb, NboundSC, NboundSb, Ndel, NdimC, NDisp, NDmatrix, NelemC, NforceC As Integer
    Public Nforceb, NforceAC, NforceAb, Ngaus, NKmax, NmatC, NpointC, NSdraw, NspringC, Nspringb, NsurfC, Nsurfb As Integer
    Public Cfix, CInc, CRed, DispRatio, DistFactor, EpsCalc, EpsL, EyeAngle, Eyeh, HFactor, Rlenmax, Rlenmodel As Single
    Public VdispMin, VdispMax, XaxisMax, XaxisMin, Xlower, XRotate, Xupper, XYscale, YaxisMax, YaxisMin, Ylower, YRotate, Yupper, ZRotate As Single
    Public Ds(20), Dt(20), Du(20), Tf(), Dx(20), Dy(20), Dz(20), RlenBar() As Double
    Public BarForce(,), BarYShear(,), BarZShear(,), BarYMoment(,), BarZMoment(,), CosXBar(,), CosZBar(,), RJmat(3, 3), RinvJ(3, 3) As Double
    ''' <summary>
    ''' Shape(1..20) holds the shape-function weights that CalFunc reads after calling ShapeFunc.
    ''' </summary>
    Public Efb(), Ek(,), Ekb(,), EForce(), Shape(20), XG(27), YG(27), ZG(27), Trans(,) As Double
    ''' <summary>
    ''' JdirectPC and JdirectSC hold per-direction entries for boundary records, with 6 columns for
    ''' points and 3 for surfaces; the duplicate checks treat a value above 0 as set and copy it
    ''' together with the matching VdirectPC or VdirectSC value.
    ''' </summary>
    Public Koption(3), KboundSet(2), KE3DCut(2), KsurfPoint(8), JdirectPC(,), JdirectSC(,), KBsurfC(,), NNelemC(,) As Integer
    Public AngleYBarC(), CosYBar(,), CspringC(,), DataMatC(,), ForceC(,), ForceAC(,), FspringC(,), PsurfC(,), Tdisp(,), Tu(), Tfx(), TransMat(4, 4), VdirectPC(,), VdirectSC(,) As Single
    Public Kdel() As Integer
    ''' <summary>
    ''' XE, YE and ZE carry the 20 node coordinates of the current element for CalFunc; Xnew, Ynew
    ''' and Znew receive displaced coordinates from AxisSet.
    ''' </summary>
    Public Xdata(), Ydata(), Zdata(), XFA(), YFA(), ZFA(), Xdraw(8), Ydraw(8), XE(20), YE(20), ZE(20), Xmodel(), Ymodel(), Zmodel(), Xnew(), Ynew(), Znew(), Xscreen(), Yscreen(), Xview(), Yview(), Zview(), Xmouse(2), Ymouse(2), Xvar(3) As Single
    ''' <summary>
    ''' KdrawElem(k) above 0 includes element k in the bounding-box routines; KindEC(k) = 0 makes an
    ''' element use 20 node columns of NNelemC, and other values use 2.
    ''' </summary>
    Public KAppPoint(), KAppSide(,), KinnerLine(), KdrawElem(), KdrawElemOld(), Kcomp(), KEInside(,), KEorder(), KindEC(), KPforceC(), KPspringC(,), KPsurfC(,), KRcomp(), KSelem(,), KSorder(), Lcomp(), NPrefer(), NrestPC(), NumMatC(), NvarP(), NvarPSum(), NvarPD() As Integer
    '-- Call 3DSet --
    Public Sub AdjustRatio(ByRef ratio As Single)
        Dim ix As Integer, r As Single, rx As Single
        ' r is 0.05 divided by ratio; the branches below truncate r to two significant digits and
        ' store that back in ratio.
        r = 0.05 / ratio
        ' r below 1 replaces ratio with 1 whatever its size.
        If r < 1 Then
            ratio = 1
            Exit Sub
        ElseIf r < 10 Then
            ' For 1 ≤ r < 10 one decimal is kept by truncation: r = 2.57 gives 25.7, Int gives 25,
            ' and ratio becomes 2.5.
            rx = r * 10
            ratio = Int(rx) / 10
        Else
            rx = r
            ix = 0
            ' Divides by 10 until one digit remains before the point and counts the divisions in
            ' ix: r = 537 ends with rx = 5.37 and ix = 2.
            Do
                rx = rx / 10
                ix = ix + 1
            Loop Until rx < 10
            ' Truncating rx*10 keeps two digits, then 10^(ix-1) restores the magnitude: 5.37
            ' becomes 53 and ratio becomes 530; for r = 53.7, ix = 1 and ratio is 53.
            rx = Int(rx * 10)
            If ix < 2 Then
                ratio = rx
            Else
                ratio = rx * 10 ^ (ix - 1)
            End If
        End If
    End Sub
    Public Sub AreaCalc(ByRef area As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal xb As Single, ByVal yb As Single)
        ' Twice the signed area of triangle (x1,y1),(x2,y2),(xb,yb), positive when the points run
        ' counterclockwise; for (0,0),(1,0),(0,1) it gives 1.
        area = (x1 * y2 - y1 * x2) + (x2 * yb - y2 * xb) + (xb * y1 - yb * x1)
    End Sub
    ''' <summary>
    ''' Sets kh to 1 as soon as one point (xbuf(k), ybuf(k)) has a doubled signed area of at least
    ''' epsA against every tested edge of the xbuf2/ybuf2 outline, so it sits strictly left of each
    ''' of them. Otherwise kh stays 0. With nmax below 1 no loop runs and kh is 0.
    ''' </summary>
    Public Sub AreaCheck(ByRef kh As Integer, ByVal nmax As Integer, ByVal epsA As Single, ByRef xbuf() As Single, ByRef xbuf2() As Single, ByRef ybuf() As Single, ByRef ybuf2() As Single)
        Dim k, j, kall As Integer
        Dim xbuf1, ybuf1, xb1, xb2, yb1, yb2, area As Single
        '-- 初期値: kh=0
        kh = 0
        '-- 断面積をチェック
        For k = 1 To nmax
            ' The edge walk starts with vertex nmax as the previous point, so the first edge runs
            ' from vertex nmax to vertex 1 and later edges join vertices j-1 and j up to nmax-1.
            xbuf1 = xbuf(k) : ybuf1 = ybuf(k) : xb1 = xbuf2(nmax) : yb1 = ybuf2(nmax)
            kall = 0
            For j = 1 To nmax - 1
                xb2 = xbuf2(j) : yb2 = ybuf2(j)
                Call AreaCalc(area, xb1, yb1, xb2, yb2, xbuf1, ybuf1)
                ' An area below epsA puts the point on or right of this edge, so the point fails
                ' and the next one is tried.
                If area < epsA Then
                    kall = 1
                    Exit For
                End If
                xb1 = xb2 : yb1 = yb2
            Next j
            If kall = 0 Then
                kh = 1
                Exit For
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Computes the X, Y, Z bounding box over the nodes of elements k1..k2 whose KdrawElem entry is
    ''' positive, and returns its largest side in rlenmax. The first qualifying node seeds both
    ''' axmin and axmax. If no element qualifies, both arrays keep their incoming values and rlenmax
    ''' is taken from them.
    ''' </summary>
    Public Sub AxisCheck(ByVal k1 As Integer, ByVal k2 As Integer, ByRef rlenmax As Single, ByRef axmax() As Single, ByRef axmin() As Single, ByRef xdb() As Single, ByRef ydb() As Single, ByRef zdb() As Single)
        Dim ix, k, i, j, m, nm As Integer
        Dim kd As Single
        '-- 初期値: ix=0
        ix = 0
        For k = k1 To k2
            ' GoTo Label2200 jumps to Next k, which drops elements that are not drawn.
            If KdrawElem(k) <= 0 Then GoTo Label2200
            If KindEC(k) = 0 Then
                nm = 20
            Else
                nm = 2
            End If
            For m = 1 To nm
                i = NNelemC(k, m)
                ' After seeding, the single ElseIf below is enough, because once min ≤ max a value
                ' can lie below the minimum or above the maximum but not both.
                If ix = 0 Then
                    '-- ix=0の時の計算処理
                    ix = 1
                    axmin(1) = xdb(i)
                    axmin(2) = ydb(i)
                    axmin(3) = zdb(i)
                    For j = 1 To 3
                        axmax(j) = axmin(j)
                    Next j
                Else
                    '-- ix=1の時の計算処理
                    For j = 1 To 3
                        Select Case j
                            Case 1
                                kd = xdb(i)
                            Case 2
                                kd = ydb(i)
                            Case 3
                                kd = zdb(i)
                        End Select
                        If kd < axmin(j) Then
                            axmin(j) = kd
                        ElseIf kd > axmax(j) Then
                            axmax(j) = kd
                        End If
                    Next j
                End If
            Next m
Label2200:
        Next k
        ' The largest of the three extents wins: a box of 4 by 10 by 2 gives rlenmax = 10.
        rlenmax = axmax(1) - axmin(1)
        For j = 2 To 3
            kd = axmax(j) - axmin(j)
            If kd > rlenmax Then rlenmax = kd
        Next j
    End Sub
    ''' <summary>
    ''' Two-axis form of AxisCheck that returns the X and Y range of the nodes of drawn elements
    ''' k1..k2. k2 is passed ByRef but left unchanged. With no drawn element the four outputs keep
    ''' their incoming values.
    ''' </summary>
    Public Sub AxisCheckS(ByVal k1 As Integer, ByRef k2 As Integer, ByRef xmin As Single, ByRef xmax As Single, ByRef ymin As Single, ByRef ymax As Single, ByRef xdb() As Single, ByRef ydb() As Single)
        Dim ix, k, i, m, nm As Integer
        '-- 初期値: ix=0
        ix = 0
        For k = k1 To k2
            If KdrawElem(k) <= 0 Then GoTo Label2200
            If KindEC(k) = 0 Then
                nm = 20
            Else
                nm = 2
            End If
            For m = 1 To nm
                i = NNelemC(k, m)
                If ix = 0 Then
                    '-- ix=0の時の計算処理
                    ix = 1
                    xmin = xdb(i)
                    xmax = xmin
                    ymin = ydb(i)
                    ymax = ymin
                Else
                    '-- ix=1の時の計算処理
                    If xdb(i) < xmin Then
                        xmin = xdb(i)
                    ElseIf xdb(i) > xmax Then
                        xmax = xdb(i)
                    End If
                    If ydb(i) < ymin Then
                        ymin = ydb(i)
                    ElseIf ydb(i) > ymax Then
                        ymax = ydb(i)
                    End If
                End If
            Next m
Label2200:
        Next k
    End Sub
    ''' <summary>
    ''' Puts the min and max of the first np points into indices 1 and 2 of xrange and yrange, with
    ''' point 1 seeding both; np below 1 leaves the ranges untouched.
    ''' </summary>
    Public Sub AxisCheckSet(ByVal np As Integer, ByRef xrange() As Single, ByRef yrange() As Single, ByRef xdb() As Single, ByRef ydb() As Single)
        Dim k As Integer
        For k = 1 To np
            If k = 1 Then
                xrange(1) = xdb(1) : xrange(2) = xdb(1)
                yrange(1) = ydb(1) : yrange(2) = ydb(1)
            Else
                If xdb(k) < xrange(1) Then
                    xrange(1) = xdb(k)
                ElseIf xdb(k) > xrange(2) Then
                    xrange(2) = xdb(k)
                End If
                If ydb(k) < yrange(1) Then
                    yrange(1) = ydb(k)
                ElseIf ydb(k) > yrange(2) Then
                    yrange(2) = ydb(k)
                End If
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Deformed node positions are the original coordinates plus columns 1 to 3 of tdb scaled by
    ''' DispRatio, so DispRatio = 0 reproduces the undeformed model; tdb needs at least NpointC
    ''' rows.
    ''' </summary>
    Public Sub AxisSet(ByRef tdb(,) As Single)
        '-- データセットT
        Dim k As Integer
        For k = 1 To NpointC
            Xnew(k) = Xdata(k) + DispRatio * tdb(k, 1) '実際の節点座標X,Y,Z
            Ynew(k) = Ydata(k) + DispRatio * tdb(k, 2)
            Znew(k) = Zdata(k) + DispRatio * tdb(k, 3)
        Next k
    End Sub
    ''' <summary>
    ''' Copies node coordinates into xbuf, ybuf and zbuf and rounds each nonzero one through
    ''' RoundTreat, using a digit count nth and a direction flag k derived from the model size. It
    ''' first resets KdrawElem to all 1 so AxisCheck measures every element, and that call
    ''' overwrites AxisMax and AxisMin.
    ''' </summary>
    Public Sub AxisValueTreat(ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)
        Dim rlenmaxA, ratio As Single, k, itemp, nn1, i1, nth As Integer
        ReDim KdrawElem(NelemC) : For i1 = 1 To NelemC : KdrawElem(i1) = 1 : Next i1
        '-- 座標軸の数値処理
        Call AxisCheck(1, NelemC, rlenmaxA, AxisMax, AxisMin, Xdata, Ydata, Zdata)
        '-- 座標軸最短幅の閾値の設定
        ratio = rlenmaxA * 0.00002
        '-- 座標軸表示用の設定間隔を求める
        nth = 0 : itemp = Int(ratio)
        ' ratio is 2e-5 of the largest model extent. At 1 or more (k = 0) it is divided by 10
        ' until CInt gives one digit, counting steps in nth; below 1 (k = 1) it is multiplied by
        ' 10 until CInt is nonzero. Extent 1000 turns 0.02 into 0.2 and then 2, so k = 1 and nth =
        ' 2. Extent 2,000,000 turns 40 into 4, so k = 0 and nth = 1.
        If itemp > 0 Then
            k = 0
            Do
                If CInt(ratio) < 10 Then Exit Do
                nth = nth + 1
                ratio = ratio * 0.1
            Loop
        Else
            k = 1
            Do
                ' CInt rounds to nearest with ties to even, so 0.5 counts as 0 and one more
                ' multiply follows, while 0.6 stops the loop.
                If CInt(ratio) > 0 Then Exit Do
                nth = nth + 1
                ratio = ratio * 10
            Loop
        End If
        '-- 座標軸のまるめ処理
        For nn1 = 1 To NpointC
            ' Plain copies come first, so coordinates equal to 0 stay exact in the buffers.
            xbuf(nn1) = Xdata(nn1) : ybuf(nn1) = Ydata(nn1) : zbuf(nn1) = Zdata(nn1)
        Next nn1
        For nn1 = 1 To NpointC
            ' Zero coordinates bypass RoundTreat and keep the 0 copied above.
            If Xdata(nn1) <> 0.0 Then Call RoundTreat(k, nth, xbuf(nn1))
            If Ydata(nn1) <> 0.0 Then Call RoundTreat(k, nth, ybuf(nn1))
            If Zdata(nn1) <> 0.0 Then Call RoundTreat(k, nth, zbuf(nn1))
        Next nn1
    End Sub
    ''' <summary>
    ''' Returns in mb the largest half-bandwidth counted in unknowns. For each element, and each
    ''' spring with a positive second node, the lowest and highest kcbuf positions of its nodes
    ''' bound a range whose nvarb entries are summed. Element nodes at positions 4, 6 and 5 with 3
    ''' unknowns each give 3 + 3 + 3 = 9.
    ''' </summary>
    Public Sub BandWidth3(ByRef mb As Integer, ByVal kcbuf() As Integer, ByVal nvarb() As Integer)
        Dim nbmax, i, k, nb, ka, kb, kalb, kblb, nx, ny As Integer
        '-- 初期化: nbmax=0
        nbmax = 0
        For k = 1 To NelemC
            If KindEC(k) = 0 Then
                nx = 20
            Else
                nx = 2
            End If
            For i = 1 To nx
                nb = NNelemC(k, i)
                kb = kcbuf(nb)
                ' The first node seeds both ends of the range, and later nodes widen it.
                If i = 1 Then
                    kalb = kb
                    kblb = kb
                ElseIf kb < kalb Then
                    kalb = kb
                ElseIf kb > kblb Then
                    kblb = kb
                End If
            Next i
            ny = 0
            For ka = kalb To kblb
                ny = ny + nvarb(ka)
            Next ka
            If ny > nbmax Then
                nbmax = ny
            End If
        Next k
        If NspringC > 0 Then
            For k = 1 To NspringC
                ka = KPspringC(k, 1) : kb = KPspringC(k, 2)
                ' A spring whose second node entry is 0 or below adds no coupling and is skipped.
                If kb <= 0 Then GoTo Label_3
                kalb = kcbuf(ka) : kblb = kcbuf(kb)
                ' Orders the two positions so the summing loop runs upward.
                If kalb > kblb Then
                    nx = kalb : kalb = kblb : kblb = nx
                End If
                ny = 0
                For ka = kalb To kblb
                    ny = ny + nvarb(ka)
                Next ka
                If ny > nbmax Then
                    nbmax = ny
                End If
Label_3:
            Next k
        End If
        '-- 半帯幅nbd
        mb = nbmax
    End Sub
    ''' <summary>
    ''' Merges boundary point records that name the same node in NrestPC. The first record of each
    ''' group keeps its place, set directions from later records overwrite its values, and the later
    ''' records are removed. nd returns the number removed. Nodes 5, 7, 5 give nd = 1 and records 5,
    ''' 7, with record 3's set directions merged into record 1.
    ''' </summary>
    Public Sub BDatDupCheck(ByRef nd As Integer)
        '-- 境界条件の重複節点のチェック
        Dim i, j, k, nc As Integer
        Dim ksb() As Integer
        ReDim ksb(NboundPC)
        nd = 0
        For i = 1 To NboundPC - 1
            ' ksb marks removed records with -1; a record already merged into an earlier one is
            ' never used as a base, so each duplicate is counted once.
            If ksb(i) <> 0 Then GoTo Label_30
            For j = i + 1 To NboundPC
                If NrestPC(i) <> NrestPC(j) Then GoTo Label_20
                nd = nd + 1
                ksb(j) = -1
                '-- j方向
                For k = 1 To 6
                    ' Only directions above 0 in the duplicate are taken over; unset ones keep the
                    ' earlier record's value.
                    If JdirectPC(j, k) <= 0 Then GoTo Label_19
                    JdirectPC(i, k) = JdirectPC(j, k)
                    VdirectPC(i, k) = VdirectPC(j, k)
Label_19:
                Next k
Label_20:
            Next j
Label_30:
        Next i
        '-- 交換
        If nd > 0 Then
            ' Snapshot of the tables so compaction can rewrite them from the first row.
            Dim kdirb1(NboundPC), kdirb2(NboundPC, 6) As Integer, vdirb(NboundPC, 6) As Single
            For i = 1 To NboundPC
                kdirb1(i) = NrestPC(i)
                For j = 1 To 6
                    kdirb2(i, j) = JdirectPC(i, j)
                    vdirb(i, j) = VdirectPC(i, j)
                Next j
            Next i
            '-- 異なる節点をコピーする
            nc = 0
            ' Unmarked records are packed to the front in their original order; rows past the new
            ' count keep their old content.
            For i = 1 To NboundPC
                If ksb(i) <> 0 Then GoTo Label_100
                nc = nc + 1
                NrestPC(nc) = kdirb1(i)
                For j = 1 To 6
                    JdirectPC(nc, j) = kdirb2(i, j)
                    VdirectPC(nc, j) = vdirb(i, j)
                Next j
Label_100:
            Next i
            '--  節点数nboundP
            NboundPC = nc : NboundPb = nc
        End If
    End Sub
    ''' <summary>
    ''' Surface form of BDatDupCheck: records match when both KBsurfC columns agree, three direction
    ''' columns are merged, and NboundSC and NboundSb take the reduced count.
    ''' </summary>
    Public Sub BSDatDupCheck(ByRef nd As Integer)
        '-- 境界条件の重複節点のチェック
        Dim i, j, k, nc As Integer
        Dim ksb() As Integer
        ReDim ksb(NboundSC)
        nd = 0
        For i = 1 To NboundSC - 1
            If ksb(i) <> 0 Then GoTo Label_30
            For j = i + 1 To NboundSC
                ' Both key columns must match; an equal first column alone does not merge records.
                If KBsurfC(i, 1) <> KBsurfC(j, 1) Then GoTo Label_20
                If KBsurfC(i, 2) <> KBsurfC(j, 2) Then GoTo Label_20
                nd = nd + 1
                ksb(j) = -1
                For k = 1 To 3
                    If JdirectSC(j, k) <= 0 Then GoTo Label_19
                    JdirectSC(i, k) = JdirectSC(j, k)
                    VdirectSC(i, k) = VdirectSC(j, k)
Label_19:
                Next k
Label_20:
            Next j
Label_30:
        Next i
        '-- 交換
        If nd > 0 Then
            Dim kdirb1(NboundSC, 2) As Integer, kdirb2(NboundSC, 3) As Integer, vdirb(NboundSC, 3) As Single
            For i = 1 To NboundSC
                kdirb1(i, 1) = KBsurfC(i, 1) : kdirb1(i, 2) = KBsurfC(i, 2)
                For j = 1 To 3
                    kdirb2(i, j) = JdirectSC(i, j)
                    vdirb(i, j) = VdirectSC(i, j)
                Next j
            Next i
            '-- 異なる面をコピーする
            nc = NboundSC - nd
            nc = 0
            For i = 1 To NboundSC
                If ksb(i) <> 0 Then GoTo Label_100
                nc = nc + 1
                KBsurfC(nc, 1) = kdirb1(i, 1) : KBsurfC(nc, 2) = kdirb1(i, 2)
                For j = 1 To 3
                    JdirectSC(nc, j) = kdirb2(i, j)
                    VdirectSC(nc, j) = vdirb(i, j)
                Next j
Label_100:
            Next i
            '--  面数nboundS
            NboundSC = nc : NboundSb = nc
        End If
    End Sub
    ''' <summary>
    ''' Maps local coordinates (s, t, u) of the current 20-node element to a global point by
    ''' weighting XE, YE and ZE with Shape. It returns in sf the squared distance from that point to
    ''' (xc, yc, zc), without a square root. sf is 0 when the local point lands exactly on the
    ''' target.
    ''' </summary>
    Public Sub CalFunc(ByRef sf As Single, ByVal s As Single, ByVal t As Single, ByVal u As Single, ByVal xc As Single, ByVal yc As Single, ByVal zc As Single)
        Dim i As Integer, xb, yb, zb, xt, yt, zt As Single
        ' ShapeFunc, called with 0 as first argument, must fill Shape(1..20) before the sums
        ' below.
        Call ShapeFunc(0, s, t, u)
        xt = 0.0 : yt = 0.0 : zt = 0.0
        For i = 1 To 20
            xt = xt + Shape(i) * XE(i)
            yt = yt + Shape(i) * YE(i)
            zt = zt + Shape(i) * ZE(i)
        Next i
        xb = xt - xc : yb = yt - yc : zb = zt - zc
        sf = xb * xb + yb * yb + zb * zb
    End Sub
    ''' <summary>
    ''' Skips lines up to the exact marker line, then one more line, then reads NpointC lines. Comma
    ''' fields 1 to 3 become columns 1 to 3 of tfbuf, and field 0 is not read. CSng parses with the
    ''' current culture's number format. A file without the marker line throws at its end.
    ''' </summary>
    Public Sub CfileDispU(ByVal fxx As String, ByRef tfbuf(,) As Single)
        Dim i, k As Integer, fm1 As String
        Dim bufst() As String
        Using sr As New System.IO.StreamReader(fxx)
            Do
                fm1 = sr.ReadLine
            Loop Until fm1 Is Nothing OrElse fm1 = "＊＊ 変位の出力１ ＊＊"
            fm1 = sr.ReadLine
            ' tfbuf needs at least NpointC rows and columns 1 to 3, and each data line needs at
            ' least four comma fields.
            For i = 1 To NpointC
                fm1 = sr.ReadLine
                bufst = fm1.Split(","c)
                For k = 1 To 3
                    tfbuf(i, k) = CSng(bufst(k))
                Next k
            Next i
        End Using
    End Sub
    ''' <summary>
    ''' Cycles through 24 colors with (kb - 1) Mod 24, so kb = 1 and kb = 25 both give Black. For kb
    ''' of 0 or below, VB's Mod yields a negative remainder (kb = 0 gives -1), no case matches, and
    ''' colorx keeps its incoming value.
    ''' </summary>
    Public Sub ColorSet(ByVal kb As Integer, ByRef colorx As System.Drawing.Color)
        Select Case (kb - 1) Mod 24
            Case 0 : colorx = System.Drawing.Color.Black
            Case 1 : colorx = System.Drawing.Color.Green
            Case 2 : colorx = System.Drawing.Color.DarkOrange
            Case 3 : colorx = System.Drawing.Color.FromArgb(0, 0, 128)
            Case 4 : colorx = System.Drawing.Color.FromArgb(128, 0, 0)
            Case 5 : colorx = System.Drawing.Color.FromArgb(192, 99, 0)
            Case 6 : colorx = System.Drawing.Color.Violet
            Case 7 : colorx = System.Drawing.Color.DarkBlue
            Case 8 : colorx = System.Drawing.Color.FromArgb(90, 90, 90)
            Case 9 : colorx = System.Drawing.Color.DarkGreen
            Case 10 : colorx = System.Drawing.Color.DarkRed
            Case 11 : colorx = System.Drawing.Color.Brown
            Case 12 : colorx = System.Drawing.Color.FromArgb(0, 128, 99)
            Case 13 : colorx = System.Drawing.Color.FromArgb(192, 99, 99)
            Case 14 : colorx = System.Drawing.Color.LimeGreen
            Case 15 : colorx = System.Drawing.Color.Purple
            Case 16 : colorx = System.Drawing.Color.Gray
            Case 17 : colorx = System.Drawing.Color.FromArgb(99, 99, 192)
            Case 18 : colorx = System.Drawing.Color.FromArgb(160, 128, 0)
            Case 19 : colorx = System.Drawing.Color.FromArgb(160, 128, 99)
            Case 20 : colorx = System.Drawing.Color.BurlyWood
            Case 21 : colorx = System.Drawing.Color.DarkSeaGreen
            Case 22 : colorx = System.Drawing.Color.DarkKhaki
            Case 23 : colorx = System.Drawing.Color.DarkOrchid
        End Select
    End Sub
    ''' <summary>
    ''' Copies the first nx model nodes into view space with Y and Z exchanged, and shifts the new
    ''' Z, taken from the model Y, by rlenb.
    ''' </summary>
    Public Sub CoordiChange(ByVal nx As Integer, ByVal rlenb As Single)
        Dim k As Integer
        For k = 1 To nx
            Xview(k) = Xmodel(k) : Yview(k) = Zmodel(k) : Zview(k) = Ymodel(k) + rlenb
        Next k
    End Sub
    ''' <summary>
    ''' For every bar element (KindEC &gt; 0), computes its length into RlenBar and the unit vector
    ''' from its first to its second node into CosXBar. It then sets CosZBar to the cross product
    ''' CosXBar × CosYBar, so CosYBar must already be filled. Solid elements are skipped.
    ''' </summary>
    Public Sub CosCalc()
        Dim k, i, ip, iq As Integer, rl, aval(3) As Double
        '--J>0の時
        For k = 1 To NelemC
            If KindEC(k) <= 0 Then GoTo Label_100
            ip = NNelemC(k, 1) : iq = NNelemC(k, 2)
            aval(1) = Xdata(iq) - Xdata(ip)
            aval(2) = Ydata(iq) - Ydata(ip)
            aval(3) = Zdata(iq) - Zdata(ip)
            ' With KindDPL > 0 the displaced bar is used. ip and iq are reused as offsets
            ' NvarPSum(Kcomp(node) - 1), and the displacement components read from Tfx through
            ' Lcomp at offsets +1, +2 and +3 are added to the difference.
            If KindDPL > 0 Then
                ip = NvarPSum(Kcomp(ip) - 1) : iq = NvarPSum(Kcomp(iq) - 1)
                aval(1) = aval(1) + Tfx(Lcomp(iq + 1)) - Tfx(Lcomp(ip + 1))
                aval(2) = aval(2) + Tfx(Lcomp(iq + 2)) - Tfx(Lcomp(ip + 2))
                aval(3) = aval(3) + Tfx(Lcomp(iq + 3)) - Tfx(Lcomp(ip + 3))
            End If
            rl = 0.0
            For i = 1 To 3
                rl = rl + aval(i) * aval(i)
            Next i
            ' Coincident ends give length 0, and the Double divisions below then yield non-finite
            ' cosines rather than an error.
            RlenBar(k) = Math.Sqrt(rl)
            For i = 1 To 3
                CosXBar(k, i) = aval(i) / RlenBar(k)
            Next i
            '-- Z軸の方向余弦
            rl = CosXBar(k, 2) * CosYBar(k, 3)
            CosZBar(k, 1) = rl - CosXBar(k, 3) * CosYBar(k, 2)
            rl = CosXBar(k, 3) * CosYBar(k, 1)
            CosZBar(k, 2) = rl - CosXBar(k, 1) * CosYBar(k, 3)
            rl = CosXBar(k, 1) * CosYBar(k, 2)
            CosZBar(k, 3) = rl - CosXBar(k, 2) * CosYBar(k, 1)
Label_100:
        Next k
    End Sub
    ''' <summary>
    ''' Writes into acos(1..3) the Single-precision unit vector from aval1 to aval2; equal points
    ''' give length 0 and non-finite components.
    ''' </summary>
    Public Sub CosCalc2(ByVal aval1() As Single, ByVal aval2() As Single, ByRef acos() As Single)
        Dim i As Integer, rl, aval(3) As Single
        For i = 1 To 3
            aval(i) = aval2(i) - aval1(i)
        Next i
        rl = 0.0
        For i = 1 To 3
            rl = rl + aval(i) * aval(i)
        Next i
        rl = Math.Sqrt(rl)
        For i = 1 To 3
            acos(i) = aval(i) / rl
        Next i
    End Sub
    ''' <summary>
    ''' Intersects segment A (points 1 and 2 of xbuf, ybuf) with segment C (xbufc, ybufc). On a
    ''' crossing inside both, alphab and beta get the crossing's distance from each segment's start
    ''' divided by that segment's length. Otherwise alphab stays -1 and beta is unchanged. Lengths
    ''' are tested against eps and end positions against eps².
    ''' </summary>
    Private Sub CrosPoint(ByRef alphab As Single, ByRef beta As Single, ByVal eps As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal xbufc() As Single, ByVal ybufc() As Single)
        Dim a1, b1, c1, d1, e1, f1, g1, h1, alen, alenc, al2 As Single
        '-- 初期値alphabeta=-1
        alphab = -1.0
        '-- エラー処理1
        al2 = eps * eps
        ' (a1, c1) and (b1, d1) are normals of A and C, so a1·x + c1·y and b1·x + d1·y are
        ' constant along each line.
        a1 = ybuf(2) - ybuf(1) : b1 = ybufc(2) - ybufc(1)
        c1 = -(xbuf(2) - xbuf(1)) : d1 = -(xbufc(2) - xbufc(1))
        alen = Math.Sqrt(CDbl(a1 * a1 + c1 * c1)) : alenc = Math.Sqrt(CDbl(b1 * b1 + d1 * d1))
        ' A segment shorter than eps gives no usable direction, so the result stays -1.
        If alen < eps Or alenc < eps Then
            '-- alen<epsの時の処理
            Exit Sub
        End If
        '-- エラー処理2
        Dim x1, y1, x2, y2 As Single
        ' When A is horizontal and C vertical, the crossing takes C's X and A's Y. A product (x2 −
        ' end1)(x2 − end2) below eps² means x2 lies between the ends or within tolerance of one.
        If Math.Abs(a1) < eps And Math.Abs(d1) < eps Then
            x2 = xbufc(1) : y2 = ybuf(1)
            c1 = x2 - xbuf(1) : d1 = y2 - ybufc(1)
            e1 = c1 * (x2 - xbuf(2))
            h1 = d1 * (y2 - ybufc(2))
            If e1 < al2 And h1 < al2 Then
                alphab = Math.Abs(c1) / alen
                beta = Math.Abs(d1) / alenc
            End If
            Exit Sub
        ElseIf Math.Abs(c1) < eps And Math.Abs(b1) < eps Then
            x2 = xbuf(1) : y2 = ybufc(1)
            c1 = y2 - ybuf(1) : d1 = x2 - xbufc(1)
            e1 = c1 * (y2 - ybuf(2))
            h1 = d1 * (x2 - xbufc(2))
            If e1 < al2 And h1 < al2 Then
                alphab = Math.Abs(c1) / alen
                beta = Math.Abs(d1) / alenc
            End If
            Exit Sub
        Else
            x1 = a1 * xbuf(1) + c1 * ybuf(1)
            y1 = b1 * xbufc(1) + d1 * ybufc(1)
            ' Cramer's rule on the two line equations: h1 is the determinant, and a value within
            ' eps² means parallel lines, for which no crossing is reported.
            h1 = a1 * d1 - c1 * b1
            If Math.Abs(h1) <= al2 Then
                '-- Math.Abs(h1)<eps^2の時の処理
                Exit Sub
            Else
                ' A (0,0)-(2,2) and C (0,2)-(2,0) give x1 = 0, y1 = -4, h1 = -8 and the crossing
                ' (1,1); the end tests give -1, and alphab = beta = √2/√8 = 0.5.
                x2 = (x1 * d1 - y1 * c1) / h1
                y2 = (y1 * a1 - x1 * b1) / h1
                c1 = x2 - xbuf(1) : d1 = y2 - ybuf(1)
                e1 = c1 * (x2 - xbuf(2))
                h1 = d1 * (y2 - ybuf(2))
                ' The crossing must lie within A first, and only then is it checked against C.
                If e1 >= al2 Or h1 >= al2 Then
                    '-- e1>=eps^2 Or h1>=eps^2の時の処理
                    Exit Sub
                Else
                    e1 = x2 - xbufc(1) : f1 = y2 - ybufc(1)
                    g1 = e1 * (x2 - xbufc(2))
                    h1 = f1 * (y2 - ybufc(2))
                    If g1 < al2 And h1 < al2 Then
                        alphab = Math.Sqrt(CDbl(c1 * c1 + d1 * d1)) / alen
                        beta = Math.Sqrt(CDbl(e1 * e1 + f1 * f1)) / alenc
                    End If
                End If
            End If
        End If
    End Sub
End Module
