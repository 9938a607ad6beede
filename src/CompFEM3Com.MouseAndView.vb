' Supports the interactive 3D view and model setup of a finite-element program. It converts mouse
' positions to axis values, picks nodes near a click or inside a dragged box, projects nodes in
' perspective, hides elements beyond a cut plane and flags faces shared by two solids. It also
' renumbers nodes to shrink the equation bandwidth, builds per-node unknown counts with running
' totals, merges duplicate springs, resizes material data, persists menu options and runs a
' three-variable pattern search. Most routines read and write module-level arrays such as NNelemC,
' KindEC and KdrawElem and the counts NpointC and NelemC, so callers must size and fill those
' first. KindEC 0 marks a 20-node solid, whose nodes and six faces are visited, while other kinds
' are handled through their first two nodes.
Partial Module CompFEM3Com

    ''' <summary>
    ''' Minimizes CalFunc over (s, t, u) for the fixed point (xc, yc, zc) by coordinate pattern
    ''' search. Each pass probes every variable one step below and above its current value and keeps
    ''' whichever lowers the best value sfm. That variable's step ratio then grows by CInc on
    ''' success or shrinks by CRed on failure. s0 receives the starting value, k the number of
    ''' passes, and s, t, u return the best point.
    ''' </summary>
    Public Sub KHSolver(ByRef k As Integer, ByVal kmax As Integer, ByRef s0 As Single, ByRef sfm As Single, ByRef s As Single, ByRef t As Single, ByRef u As Single, ByVal xc As Single, ByVal yc As Single, ByVal zc As Single)

        'Nonlinear simultaneous equation solver

        'S0 --> Sfm

        Dim n As Integer
        Dim ic As Integer
        Dim jc As Integer
        Dim kc As Integer
        n = 3
        Xvar(1) = s
        Xvar(2) = t
        Xvar(3) = u
        Dim i As Integer
        For i = 1 To n
            ' Each step starts at one tenth of the variable's magnitude, and EpsX is the smallest
            ' step allowed.
            Dratio(i) = 0.1
            EpsX(i) = 0.0001
        Next i

        Dim s1() As Single
        Dim x01() As Single
        ReDim s1(0 To n)
        ReDim x01(0 To n)

        Dim ri As Single
        Dim s9 As Single
        Dim si As Single
        Dim x0i As Single
        k = 0
        CalFunc(s0, s, t, u, xc, yc, zc)
        sfm = s0

RepeatPoint:
        ic = 0
        k = k + 1
        For i = 1 To n
            si = Xvar(i)
            x0i = si
            ' Example: s = 2 gives ri = 0.2, so 1.8 and 2.2 are probed; s = 0 gives ri = 0, which
            ' is raised to 0.0001 so the probes still move.
            ri = si * Dratio(i)
            If Math.Abs(ri) < EpsX(i) Then ri = EpsX(i)
            ' ic records whether this variable's start value or step differs from the previous
            ' pass, and it is always set on the first pass; the search stops once a whole pass
            ' leaves all of them unchanged, or at kmax passes.
            If k = 1 Or x0i <> s1(i) Or ri <> x01(i) Then ic = 1
            s1(i) = x0i
            x01(i) = ri

            jc = 0
            kc = 1

OptimizeAround:
            If kc = 1 Then
                Xvar(i) = si - ri
            Else
                Xvar(i) = si + ri
            End If
            ' Probes use the other variables as already updated earlier in this pass, and the plus
            ' probe is compared with sfm after any gain from the minus probe, so x0i ends at the
            ' better of the two.
            CalFunc(s9, Xvar(1), Xvar(2), Xvar(3), xc, yc, zc)

            If s9 < sfm Then
                jc = 1
                sfm = s9
                x0i = Xvar(i)
            End If

            kc = kc + 1
            If kc <= 2 Then GoTo OptimizeAround

            ' The variable is restored to its best value, which is unchanged if neither probe
            ' helped, before the next variable is probed.
            Xvar(i) = x0i
            If jc <= 0 Then GoTo MuchError
            Dratio(i) = CInc * Dratio(i)
            GoTo GoAhead

MuchError:
            Dim ratio0 As Single
            ratio0 = Dratio(i)
            Dratio(i) = CRed * ratio0
            ' Shrinking is undone when the resulting step would fall below EpsX, so the step stops
            ' changing and a later pass can count as converged.
            If Math.Abs(Xvar(i) * Dratio(i)) < EpsX(i) Then Dratio(i) = ratio0

GoAhead:
        Next i

        If k >= kmax Then GoTo fin
        If ic = 1 Then GoTo RepeatPoint
fin:
        ' The best point found is returned even when kmax cut the search short.
        s = Xvar(1)
        t = Xvar(2)
        u = Xvar(3)

    End Sub

    ''' <summary>
    ''' Returns a global edge number for local edge kk (1 to 4) of face kb (1 to 6) of element ib,
    ''' with 12 edges per element. Face 1 uses edges 1 to 4 and face 2 uses edges 12 down to 9.
    ''' Faces 3 to 6 each combine one edge from 1 to 4, one from 9 to 12 and two from 5 to 8.
    ''' Example: ib = 3, kb = 2, kk = 1 gives 24 + 12 = 36.
    ''' </summary>
    Public Function KSideLine(ByVal ib As Integer, ByVal kb As Integer, ByVal kk As Integer) As Integer

        Dim k As Integer
        Select Case kb
            Case 1
                k = kk
            Case 2
                k = 13 - kk
            Case 3
                Select Case kk
                    Case 1
                        k = 5
                    Case 2
                        k = 9
                    Case 3
                        k = 6
                    Case 4
                        k = 1
                End Select
            Case 4
                Select Case kk
                    Case 1
                        k = 7
                    Case 2
                        k = 11
                    Case 3
                        k = 8
                    Case 4
                        k = 3
                End Select
            Case 5
                Select Case kk
                    Case 1
                        k = 6
                    Case 2
                        k = 10
                    Case 3
                        k = 7
                    Case 4
                        k = 2
                End Select
            Case 6
                Select Case kk
                    Case 1
                        k = 8
                    Case 2
                        k = 12
                    Case 3
                        k = 5
                    Case 4
                        k = 4
                End Select
        End Select
        KSideLine = 12 * (ib - 1) + k

    End Function

    ''' <summary>
    ''' Keeps rows 1 to nm1 and columns 1 to 14 of DataMatC while reallocating it to nm2 rows; added
    ''' rows, and row and column 0, come back as zero. nm2 must be at least nm1, or the copy back
    ''' indexes past the new bounds.
    ''' </summary>
    Public Sub MDatSet2(ByVal nm1 As Integer, ByVal nm2 As Integer)

        'This routine is used to copy the material data,
        'DataMatC(i, j).
        'Also the number of materials is changed.

        Dim dum(,) As Single
        ReDim dum(0 To nm1, 0 To 14)

        Dim j As Integer
        Dim i As Integer
        For i = 1 To nm1
            For j = 1 To 14
                dum(i, j) = DataMatC(i, j)
            Next j
        Next i

        ReDim DataMatC(0 To nm2, 0 To 14)
        For i = 1 To nm1
            For j = 1 To 14
                DataMatC(i, j) = dum(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Refines an ordering nsort that is already sorted by the position-indexed key list work.
    ''' Within each run of equal work values it reorders nodes by the coordinate chosen by kbuf(2)
    ''' (1 = x, 2 = y, 3 = z). Within each run of equal second keys it reorders them again by the
    ''' coordinate chosen by kbuf(3). work itself is not reordered, since its values are equal
    ''' inside each run.
    ''' </summary>
    Public Sub MiniSort2(ByVal kbuf() As Integer, ByRef nsort() As Integer, ByVal work() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)

        'This is a modified version of MiniSort.

        Dim k As Integer
        Dim kp As Integer
        Dim l As Integer
        Dim i As Integer
        Dim ks As Integer
        Dim kf As Integer
        Dim np As Integer
        Dim nf As Integer
        Dim lx As Integer
        Dim x As Single

        Dim ns(10) As Integer
        Dim ns1(10) As Integer
        Dim nsb(10) As Integer
        Dim work1(10) As Single
        Dim work2(10) As Single
        k = 1

100:
        ' Scans for the start of the next run of equal primary keys; the routine ends when k
        ' reaches NpointC.
        If work(k) = work(k + 1) Then GoTo 110
        k = k + 1
150:
        If k >= NpointC Then Exit Sub
        GoTo 100

110:
        x = work(k)
        kp = k

        ' Extends the run kp..k while the primary key stays equal.
        For l = kp + 1 To NpointC
            If x <> work(l) Then Exit For
            k = l
        Next l

        lx = k - kp + 1
        ReDim ns1(0 To lx)
        ReDim work1(0 To lx)

        np = 0
        For l = kp To k
            np = np + 1
            ' ns1 starts as the identity over run positions 1..lx, and work1 holds each node's
            ' second key.
            ns1(np) = np
            i = nsort(l)
            Select Case kbuf(2)
                Case 1
                    work1(np) = xbuf(i)
                Case 2
                    work1(np) = ybuf(i)
                Case 3
                    work1(np) = zbuf(i)
            End Select
        Next l

        ' The code after this treats work1 as sorted and ns1 as the matching permutation of run
        ' positions.
        ShellSortStd(lx, ns1, work1)

        ks = 1
231:
        ' The same run scan is applied to the second key, inside the primary run.
        If work1(ks) <> work1(ks + 1) Then GoTo 232

        x = work1(ks)
        kf = ks

        For l = kf + 1 To lx
            If x <> work1(l) Then Exit For
            ks = l
        Next l

        nf = ks - kf + 1
        ReDim ns(0 To nf)
        ReDim work2(0 To nf)
        ReDim nsb(0 To nf)

        np = 0
        For l = kf To ks
            np = np + 1
            nsb(np) = ns1(l)
            ns(np) = np
            ' kp + ns1(l) - 1 turns a run-relative position back into a position in nsort, so i is
            ' the node stored there.
            i = nsort(kp + ns1(l) - 1)
            Select Case kbuf(3)
                Case 1
                    work2(np) = xbuf(i)
                Case 2
                    work2(np) = ybuf(i)
                Case 3
                    work2(np) = zbuf(i)
            End Select
        Next l

        ShellSortStd(nf, ns, work2)

        ' nsb saved the run positions before the third-key sort, so nsb(ns(l)) applies that sort's
        ' permutation to slice kf..ks of ns1.
        For l = 1 To nf
            np = kf + l - 1
            ns1(np) = nsb(ns(l))
        Next l

232:
        ks = ks + 1
        If ks < lx Then GoTo 231

        ' Final run positions are mapped to node numbers first and written back afterwards, so no
        ' entry of nsort is read after being overwritten. Example: positions 4 to 6 with equal
        ' work and node x values 3, 1, 2 end up holding the old nodes from positions 5, 6 and 4.
        For l = 1 To lx
            np = kp + ns1(l) - 1
            ns1(l) = nsort(np)
        Next l
        For l = 1 To lx
            nf = kp + l - 1
            nsort(nf) = ns1(l)
        Next l

        k = k + 1
        GoTo 150

    End Sub

    ''' <summary>
    ''' Applies the affine map in TransMat to points 1..nb in place. Columns 1 to 3 form the linear
    ''' part and column 4 is the offset for each output coordinate k.
    ''' </summary>
    Public Sub ModelTrans(ByVal nb As Integer, ByRef xbuf() As Single, ByRef ybuf() As Single, ByRef zbuf() As Single)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim s As Single
        Dim alpha(3) As Single

        For j = 1 To nb

            ' The original coordinates are copied into alpha because xbuf(j) is overwritten at k =
            ' 1 while k = 2 and 3 still need its old value.
            alpha(1) = xbuf(j)
            alpha(2) = ybuf(j)
            alpha(3) = zbuf(j)

            For k = 1 To 3
                s = 0.0#
                For i = 1 To 3
                    s = s + TransMat(k, i) * alpha(i)
                Next i
                s = s + TransMat(k, 4)

                Select Case k
                    Case 1
                        xbuf(j) = s
                    Case 2
                        ybuf(j) = s
                    Case 3
                        zbuf(j) = s
                End Select

            Next k
        Next j

    End Sub

    ''' <summary>
    ''' Converts the two mouse positions in Xmouse and Ymouse from pixels to axis values in place,
    ''' so each captured pair must be converted only once.
    ''' </summary>
    Public Sub MouseCalc()

        Dim i As Integer
        Dim x As Single
        Dim y As Single
        Dim xx As Single
        Dim yy As Single
        For i = 1 To 2
            x = Xmouse(i)
            y = Ymouse(i)
            ' Screen y grows downward, hence Yupper - y. When Cfix is at least 1 it stretches x;
            ' otherwise y is divided by it. Example: Xlower = 50, XYscale = 10, XaxisMin = 0, Cfix
            ' = 1 and x = 150 give xx = 10.
            If Cfix < 1.0# Then GoTo 20
            xx = Cfix * (x - Xlower) / XYscale + XaxisMin
            yy = (Yupper - y) / XYscale + YaxisMin
            GoTo 10
20:
            xx = (x - Xlower) / XYscale + XaxisMin
            yy = (Yupper - y) / XYscale / Cfix + YaxisMin
10:
            Xmouse(i) = xx
            Ymouse(i) = yy
        Next i

    End Sub

    ''' <summary>
    ''' Applies the same conversion as MouseCalc to one point, returning the result through xb and
    ''' yb instead of overwriting the input.
    ''' </summary>
    Public Sub MouseCalcS(ByVal xa As Single, ByRef xb As Single, ByVal ya As Single, ByRef yb As Single)

        If Cfix < 1.0# Then GoTo 20
        xb = Cfix * (xa - Xlower) / XYscale + XaxisMin
        yb = (Yupper - ya) / XYscale + YaxisMin
        GoTo 10
20:
        xb = (xa - Xlower) / XYscale + XaxisMin
        yb = (Yupper - ya) / XYscale / Cfix + YaxisMin
10:

    End Sub

    ''' <summary>
    ''' Finds in kp the node closest to (xb, yb) in the projected coordinates xmb and ymb. Only
    ''' nodes of the NSdraw drawn surfaces or line elements are considered, and kp stays 0 if there
    ''' are none.
    ''' </summary>
    Public Sub MousePointSearch(ByRef kp As Integer, ByVal xb As Single, ByVal yb As Single, ByRef xmb() As Single, ByRef ymb() As Single)

        Dim ns As Integer
        Dim ke As Integer
        Dim kf As Integer
        Dim j As Integer
        Dim i As Integer
        Dim u As Single
        Dim v As Single
        Dim d As Single
        Dim dmin As Single
        Dim kcheck() As Integer

        ReDim kcheck(0 To NpointC)
        kp = 0

        ' Walks the draw list backward, and only a strictly smaller distance replaces the current
        ' choice, so a tie goes to the node met first, from the later-drawn entry.
        For ns = NSdraw To 1 Step -1
            ke = KEorder(ns)
            kf = KSorder(ns)
            ' A face number of zero or less marks a line element, whose two end nodes are checked
            ' instead of a face.
            If kf <= 0 Then GoTo LineCheck

            SurfaceSet(ke, kf, KsurfPoint)
            For j = 1 To 8
                i = KsurfPoint(j)
                ' kcheck stops nodes shared by several faces from being measured again; squared
                ' distance is enough for comparing.
                If kcheck(i) = 0 Then
                    kcheck(i) = 1
                    u = xmb(i) - xb
                    v = ymb(i) - yb
                    d = u * u + v * v
                    If kp = 0 Or d < dmin Then
                        kp = i
                        dmin = d
                    End If
                End If
            Next j
            GoTo nextns
LineCheck:
            For j = 1 To 2
                i = NNelemC(ke, j)
                If kcheck(i) = 0 Then
                    kcheck(i) = 1
                    u = xmb(i) - xb
                    v = ymb(i) - yb
                    d = u * u + v * v
                    If kp = 0 Or d < dmin Then
                        kp = i
                        dmin = d
                    End If
                End If
            Next j

nextns:
        Next ns

    End Sub

    ''' <summary>
    ''' Marks in kbuf every node used by a 20-node solid (KindEC 0) and returns in nx how many of
    ''' points 1..NpointC are marked. kbuf is not cleared here, so any positive value already in it
    ''' is counted too.
    ''' </summary>
    Public Sub NodeCount(ByRef nx As Integer, ByRef kbuf() As Integer)

        Dim i As Integer
        Dim j As Integer
        For i = 1 To NelemC
            If KindEC(i) <> 0 Then GoTo 10
            For j = 1 To 20
                kbuf(NNelemC(i, j)) = 1
            Next j
10:
        Next i

        nx = 0
        For i = 1 To NpointC
            If kbuf(i) <= 0 Then GoTo 20
            nx = nx + 1
20:
        Next i

    End Sub

    ''' <summary>
    ''' Gives each node its number of unknowns: 3 by default, and 6 for the first two nodes of any
    ''' element with KindEC above 1. Running totals then go into NvarPSum. Example: counts 3, 6, 3
    ''' give totals 3, 9, 12, so node i's unknowns end at NvarPSum(i).
    ''' </summary>
    Public Sub NvarPDSet()

        ReDim NvarP(0 To NpointC)
        ReDim NvarPSum(0 To NpointC)

        Dim i As Integer
        For i = 1 To NpointC
            NvarP(i) = 3
        Next i

        Dim j As Integer
        Dim k As Integer
        For i = 1 To NelemC
            If KindEC(i) <= 1 Then GoTo 10
            For j = 1 To 2
                k = NNelemC(i, j)
                NvarP(k) = 6
            Next j
10:
        Next i

        j = 0
        For i = 1 To NpointC
            j = j + NvarP(i)
            NvarPSum(i) = j
        Next i

    End Sub

    ''' <summary>
    ''' Computes the same counts as NvarPDSet, but stores them under each node's new number
    ''' kcbuf(i). Every entry is covered only when kcbuf maps 1..NpointC onto itself.
    ''' </summary>
    Public Sub NvarPSet2(ByVal kcbuf() As Integer, ByRef nvarb() As Integer)

        Dim i As Integer
        For i = 1 To NpointC
            nvarb(kcbuf(i)) = 3
        Next i

        Dim j As Integer
        Dim k As Integer
        For i = 1 To NelemC
            If KindEC(i) <= 1 Then GoTo 10
            For j = 1 To 2
                k = NNelemC(i, j)
                nvarb(kcbuf(k)) = 6
            Next j
10:
        Next i

    End Sub

    ''' <summary>
    ''' Reads the menu options in the same five-line order OptFileOut writes them: three Koption
    ''' values, then Kscreen and KcomSide. Val turns unreadable lines into 0. Any exception, such as
    ''' a missing file, is swallowed, leaving values not yet read as they were.
    ''' </summary>
    Public Sub OptFileIn()

        Dim fnopt As String
        fnopt = DirOpen & "\CompFEM3Menu.tmp"

        Try

            Dim sr As New System.IO.StreamReader(fnopt)
            Dim i As Integer
            For i = 1 To 3
                Koption(i) = Val(sr.ReadLine)
            Next i
            Kscreen = Val(sr.ReadLine)
            KcomSide = Val(sr.ReadLine)
            sr.Close()
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Writes the options one per line in the order OptFileIn expects; unlike the reader, I/O
    ''' errors here reach the caller.
    ''' </summary>
    Public Sub OptFileOut()

        Dim fnopt As String
        fnopt = DirOpen & "\CompFEM3Menu.tmp"

        Dim sw As New System.IO.StreamWriter(fnopt)
        Dim i As Integer
        For i = 1 To 3
            sw.WriteLine(Koption(i))
        Next i
        sw.WriteLine(Kscreen)
        sw.WriteLine(KcomSide)
        sw.Close()

    End Sub

    ''' <summary>
    ''' For solids among elements k1..k2, resets negative KSelem face flags to 0 and leaves other
    ''' values as they are.
    ''' </summary>
    Public Sub OuterReset(ByVal k1 As Integer, ByVal k2 As Integer)

        Dim i As Integer
        Dim j As Integer
        For i = k1 To k2
            If KindEC(i) <> 0 Then GoTo 20

            For j = 1 To 6
                If KSelem(i, j) < 0 Then KSelem(i, j) = 0
            Next j

20:
        Next i

    End Sub

    ''' <summary>
    ''' Flags in KEInside each face shared by two drawn solids, marking it on both elements so that
    ''' only outer faces stay unflagged. KEInside is reallocated, and so cleared, on every call.
    ''' </summary>
    Public Sub OutSideCheck()

        'This is a modified version of outside check for surface elements.

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim ma As Integer
        Dim na As Integer
        Dim mch As Integer
        Dim ms As Integer
        Dim ns As Integer
        Dim ki As Integer
        Dim nso(8) As Integer

        ReDim KEInside(0 To NelemC, 0 To 6)

        ' The last element needs no outer pass, since its faces are compared as a partner k of
        ' earlier elements.
        For i = 1 To NelemC - 1
            If KdrawElem(i) <= 0 Then GoTo 40
            If KindEC(i) <> 0 Then GoTo 40

            For j = 1 To 6
                If KEInside(i, j) <> 0 Then GoTo 30
                SurfaceSet(i, j, KsurfPoint)

                ki = 0

                For k = i + 1 To NelemC

                    If KdrawElem(k) <= 0 Then GoTo 20
                    If KindEC(k) <> 0 Then GoTo 20

                    For l = 1 To 6
                        If KEInside(k, l) <> 0 Then GoTo 10

                        SurfaceSet(k, l, nso)

                        ' A shared face is listed by the neighbour in the opposite direction. So
                        ' after finding the first corner ma at nso(na), the code walks forward
                        ' through KsurfPoint and backward through nso, wrapping at 8. Example: na
                        ' = 3 compares KsurfPoint(2..8) with nso(2, 1, 8, 7, 6, 5, 4).
                        ma = KsurfPoint(1)
                        mch = 0
                        For na = 1 To 8
                            If ma = nso(na) Then GoTo 70
                        Next na
                        GoTo 10

70:
                        ms = na
                        For ns = 2 To 8
                            ms = ms - 1
                            If ms < 1 Then ms = 8
                            If KsurfPoint(ns) <> nso(ms) Then mch = 1 : Exit For
                        Next ns
                        If mch <> 0 Then GoTo 10
                        ki = 1
                        KEInside(i, j) = 1
                        KEInside(k, l) = 1
                        ' A face can match only one other face, so the search moves on to the next
                        ' face of element i.
                        GoTo 30
10:
                    Next l
20:
                Next k

                If ki = 1 Then GoTo 40

30:
            Next j
40:
        Next i

    End Sub

    ''' <summary>
    ''' Fills the polygon made of the first ncount points of Xdraw and Ydraw with colorx, and
    ''' outlines it in black when kind is positive.
    ''' </summary>
    Public Sub PaintExe(ByRef gr As Graphics, ByVal ncount As Integer, ByVal colorx As Color, ByVal kind As Integer)

        Dim i As Integer
        Dim a(ncount - 1) As Point
        Dim brush1 As New SolidBrush(colorx)
        For i = 1 To ncount
            ' Point holds integers; the 0.001 nudges exact halves upward, so a coordinate of 2.5
            ' becomes 2.501 and rounds to 3 rather than to the even 2.
            a(i - 1).X = Xdraw(i) + 0.001
            a(i - 1).Y = Ydraw(i) + 0.001
        Next i

        gr.FillPolygon(brush1, a)
        brush1.Dispose()
        If kind <= 0 Then Exit Sub
        gr.DrawPolygon(Pens.Black, a)

    End Sub

    ''' <summary>
    ''' Projects the nodes of the drawn elements k1..k2, scaling x and y by rlenscreen / z, with y
    ''' measured from the eye height Eyeh. Solids project all 20 nodes and other kinds their first
    ''' two. Example: rlenscreen = 500, z = 1000 and x = 40 give 20.
    ''' </summary>
    Public Sub PerspecCalc(ByVal k1 As Integer, ByVal k2 As Integer, ByVal rlenscreen As Single, ByRef xvbuf() As Single, ByRef yvbuf() As Single, ByRef zvbuf() As Single, ByRef xsbuf() As Single, ByRef ysbuf() As Single)

        'This subprogram calculates screen coordinates from perspective coordinates

        Dim n As Integer
        Dim j As Integer
        Dim i As Integer
        Dim ilast As Integer
        Dim d As Single
        Dim kdone() As Integer

        ' kdone keeps shared nodes from being projected more than once.
        ReDim kdone(0 To NpointC)

        For n = k1 To k2
            If KdrawElem(n) <= 0 Then GoTo 20
            If KindEC(n) <> 0 Then GoTo 30
            ilast = 20
            GoTo 40
30:
            ilast = 2
40:
            For i = 1 To ilast
                j = NNelemC(n, i)
                If kdone(j) <> 0 Then GoTo 10
                d = rlenscreen / zvbuf(j)
                xsbuf(j) = d * xvbuf(j)
                ysbuf(j) = d * (yvbuf(j) - Eyeh)
                kdone(j) = 1
10:
            Next i

20:
        Next n

    End Sub

    ''' <summary>
    ''' Hides (KdrawElem = 0) every drawn element with at least one node on the cut-off side of the
    ''' plane normal to axis KE3DCut(1). With KE3DCut(2) positive, nodes below VE3DCut(1) -
    ''' VE3DCut(2) are cut; otherwise nodes above VE3DCut(1) + VE3DCut(2) are cut. Example: VE3DCut
    ''' values 10 and 0.5 with KE3DCut(2) = 1 hide any element with a node under 9.5.
    ''' </summary>
    Public Sub PlaneCutElem()

        Dim y3 As Single
        If KE3DCut(2) > 0 Then
            y3 = VE3DCut(1) - VE3DCut(2)
        Else
            y3 = VE3DCut(1) + VE3DCut(2)
        End If

        Dim kch As Integer
        Dim i As Integer
        Dim ilast As Integer
        Dim j As Integer
        Dim k As Integer
        Dim y1 As Single
        For i = 1 To NelemC
            If KdrawElem(i) <= 0 Then GoTo 10
            If KindEC(i) <> 0 Then GoTo 20
            ilast = 20
            GoTo 30
20:
            ilast = 2
30:
            kch = 0
            For j = 1 To ilast
                k = NNelemC(i, j)
                Select Case KE3DCut(1)
                    Case 1
                        y1 = Xdata(k)
                    Case 2
                        y1 = Ydata(k)
                    Case 3
                        y1 = Zdata(k)
                End Select

                If KE3DCut(2) > 0 Then GoTo 40
                If y1 > y3 Then GoTo 50
                GoTo 60
40:
                If y1 < y3 Then GoTo 50
60:
                GoTo 70
50:
                kch = 1
70:
                ' One node past the threshold is enough, so the node loop stops at the first.
                If kch <= 0 Then GoTo 90
                KdrawElem(i) = 0
                Exit For
90:
            Next j

10:
        Next i

    End Sub

    ''' <summary>
    ''' Chooses a node numbering with a smaller bandwidth. It measures the bandwidth mbx of the
    ''' original order, then tries a sort with each axis in turn as primary key and adopts the best
    ''' only if it beats mbx. Kcomp maps old to new numbers and KRcomp inverts it; NvarP and
    ''' NvarPSum are rebuilt in the new order, and mb returns the bandwidth kept.
    ''' </summary>
    Public Sub PnumImproveNew(ByRef mb As Integer, ByVal mbx As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)

        'This is a modified version of PnumImprove3 and
        'is faster than PnumImprove3

        Dim j As Integer
        Dim i As Integer
        Dim ncc As Integer
        Dim k1 As Integer
        Dim k2 As Integer
        Dim ml As Integer
        Dim kcp1(3) As Integer
        Dim kcp2(3) As Integer
        Dim kcomb(NpointC) As Integer
        Dim KcompX(NpointC) As Integer
        Dim amax As Single
        Dim mm1 As Integer
        Dim mm2 As Integer
        Dim am(3) As Single

        ReDim Kcomp(0 To NpointC)
        ReDim KRcomp(0 To NpointC)
        ReDim NvarP(0 To NpointC)
        ReDim NvarPSum(0 To NpointC)

        For j = 1 To NpointC
            Kcomp(j) = j
        Next j
        NvarPSet2(Kcomp, NvarP)
        BandWidth3(mbx, Kcomp, NvarP)

        ' Every element is marked drawable before AxisCheck takes the coordinate ranges, and stays
        ' marked after this routine.
        For i = 1 To NelemC
            KdrawElem(i) = 1
        Next i
        AxisCheck(1, NelemC, amax, AxisMax, AxisMin, xbuf, ybuf, zbuf)

        ml = 0

        For k1 = 1 To 3

            kcp1(1) = k1
            Select Case k1
                Case 1
                    mm1 = 2
                    mm2 = 3
                Case 2
                    mm1 = 3
                    mm2 = 1
                Case 3
                    mm1 = 1
                    mm2 = 2
            End Select

            ' The secondary key is the remaining axis with the larger extent. Example: extents x
            ' 10, y 2, z 5 with x as primary give keys 1, 3, 2.
            am(mm1) = AxisMax(mm1) - AxisMin(mm1)
            am(mm2) = AxisMax(mm2) - AxisMin(mm2)
            If am(mm1) <= am(mm2) Then GoTo 50

            kcp1(2) = mm1
            kcp1(3) = mm2
            GoTo 60

50:
            kcp1(2) = mm2
            kcp1(3) = mm1

60:
            ShellSort2(kcp1, KcompX, xbuf, ybuf, zbuf)
            NvarPSet2(KcompX, kcomb)
            BandWidth3(mb, KcompX, kcomb)
            ncc = 0
            ' The first trial is always kept, and later ones only if strictly narrower.
            If k1 = 1 Or mb < ml Then ncc = 1
            If ncc <= 0 Then GoTo 70

            For k2 = 1 To 3
                kcp2(k2) = kcp1(k2)
            Next k2
            ml = mb
70:
        Next k1

        ' When no trial beats the original, mb = mbx and Kcomp and NvarP keep the identity order.
        If ml < mbx Then GoTo 80
        mb = mbx
        GoTo 90

80:
        ' The best trial is sorted again because KcompX and kcomb now hold the results of the last
        ' axis tried.
        For k1 = 1 To 3
            kcp1(k1) = kcp2(k1)
        Next k1
        ShellSort2(kcp1, KcompX, xbuf, ybuf, zbuf)
        NvarPSet2(KcompX, kcomb)
        BandWidth3(mb, KcompX, kcomb)

        For i = 1 To NpointC
            Kcomp(i) = KcompX(i)
            NvarP(i) = kcomb(i)
        Next i

90:
        ' KRcomp(new number) gives back the original node.
        For i = 1 To NpointC
            j = Kcomp(i)
            KRcomp(j) = i
        Next i

        j = 0
        For i = 1 To NpointC
            j = j + NvarP(i)
            NvarPSum(i) = j
        Next i

    End Sub

    ''' <summary>
    ''' Marks in KAppPoint the nodes of drawn surfaces and line elements whose screen position lies
    ''' in a box, borders included, and counts them in nd. The box runs in x from Xmouse(1) to
    ''' Xmouse(2) and in y from Ymouse(2) to Ymouse(1). The bounds must be in that order, or no node
    ''' passes.
    ''' </summary>
    Public Sub PointSearch(ByRef nd As Integer)

        Dim aa As Single
        Dim ch As Single
        Dim i As Integer
        Dim ilast As Integer
        Dim k As Integer
        Dim kf As Integer
        Dim ke As Integer
        Dim kp As Integer
        Dim ns As Integer

        ' Only the first eight nodes of each face are tested.
        ilast = 8
        ' KinnerLine is reallocated, and so cleared, with room for 12 edges per element, matching
        ' the numbering KSideLine produces.
        ReDim KinnerLine(0 To 12 * NelemC)
        For i = 1 To NpointC
            KAppPoint(i) = 0
        Next i

        nd = 0
        For ns = 1 To NSdraw
            ke = KEorder(ns)
            kf = KSorder(ns)
            If kf <= 0 Then GoTo LineCheck

            'High order surface element
            SurfaceSet(ke, kf, KsurfPoint)
            For k = 1 To ilast
                kp = KsurfPoint(k)
                ' Nodes already counted are skipped, so a node shared by several faces is counted
                ' once.
                If KAppPoint(kp) <> 0 Then GoTo 10
                ch = Xscreen(kp) - Xmouse(1)
                aa = Xscreen(kp) - Xmouse(2)
                If ch < 0 Or aa > 0 Then GoTo 10
                ch = Yscreen(kp) - Ymouse(2)
                aa = Yscreen(kp) - Ymouse(1)
                If ch < 0 Or aa > 0 Then GoTo 10
                KAppPoint(kp) = 1
                nd = nd + 1
10:
            Next k
            GoTo nextes

LineCheck:
            For k = 1 To 2
                kp = NNelemC(ke, k)
                If KAppPoint(kp) <> 0 Then GoTo 20
                ch = Xscreen(kp) - Xmouse(1)
                aa = Xscreen(kp) - Xmouse(2)
                If ch < 0 Or aa > 0 Then GoTo 20
                ch = Yscreen(kp) - Ymouse(2)
                aa = Yscreen(kp) - Ymouse(1)
                If ch < 0 Or aa > 0 Then GoTo 20
                KAppPoint(kp) = 1
                nd = nd + 1
20:
            Next k
nextes:
        Next ns

    End Sub

    ''' <summary>
    ''' kh is 0 only when the ranges overlap by at least eps in both x and y. With x ranges 0..5
    ''' and 4.9..10 and eps 0.2, 5 &lt; 5.1, so kh = 1.
    ''' </summary>
    Public Sub RangeCheck(ByRef kh As Integer, ByVal eps As Single, ByRef xrange() As Single, ByRef xrange2() As Single, ByRef yrange() As Single, ByRef yrange2() As Single)

        kh = 0
        If xrange(2) < xrange2(1) + eps Or xrange2(2) < xrange(1) + eps Then GoTo 10
        If yrange(2) < yrange2(1) + eps Or yrange2(2) < yrange(1) + eps Then GoTo 10
        Exit Sub

10:
        kh = 1
    End Sub

    ''' <summary>
    ''' Turns a mouse drag into a rotation angle theta = kc * 3 * length / 50, where kc is +1, -1 or
    ''' 0 depending on kind and the drag direction. Example: a drag of 30 by 40 pixels has length 50
    ''' and gives theta = 3 or -3, or 0 when the direction does not suit kind.
    ''' </summary>
    Public Sub RotateCalc(ByVal kind As Integer, ByRef theta As Single)

        Dim kc As Integer
        Dim a As Integer
        Dim b As Integer
        Dim L As Integer
        Dim s As Single

        ' Drag deltas are held as integers, so fractional mouse values are rounded.
        a = Xmouse(2) - Xmouse(1)
        b = Ymouse(2) - Ymouse(1)
        Select Case kind
            Case 1
                '4
                If a > 0 Then GoTo 10
                ' For kind 1, a at most 0 with b negative gives +1, and a positive with b at least
                ' 0 gives -1. The other two quadrants leave kc at 0, which is what yields no
                ' rotation, since kind is only a local copy. A kind outside 1 to 4 also gives 0.
                If b >= 0 Then kind = 0 Else kc = 1
                GoTo 60
10:
                If b >= 0 Then kc = -1 Else kind = 0
                GoTo 60
            Case 2
                '2
                If a > 0 Then GoTo 20
                If b >= 0 Then kc = 1 Else kind = 0
                GoTo 60
20:
                If b >= 0 Then kind = 0 Else kc = -1
                GoTo 60
            Case 3
                '3
                If a > 0 Then GoTo 30
                If b >= 0 Then kind = 0 Else kc = -1
                GoTo 60
30:
                If b >= 0 Then kc = 1 Else kind = 0
                GoTo 60
            Case 4
                '1
                If a > 0 Then GoTo 40
                If b >= 0 Then kc = -1 Else kind = 0
                GoTo 60
40:
                If b >= 0 Then kind = 0 Else kc = 1
                GoTo 60
        End Select

60:
        L = a * a + b * b
        s = CSng(Math.Sqrt(L))
        theta = CSng(kc * 3.0# * s / 50.0#)


    End Sub

    ''' <summary>
    ''' Prepares rounding of zb to one significant digit. kind is 0 when the integer part is
    ''' positive, with nb the number of divisions by ten that bring CInt below 10. Otherwise kind is
    ''' 1 and nb is the number of multiplications by ten until CInt is positive. Example: 345 gives
    ''' kind 0, nb = 2; 0.034 gives kind 1, nb = 2.
    ''' </summary>
    Public Sub RoundPrep(ByRef kind As Integer, ByRef nb As Integer, ByVal zb As Single)

        Dim a As Single

        a = zb
        nb = 0

        If CInt(Int(a)) <= 0 Then GoTo 10
        kind = 0

20:
        ' CInt rounds, so 9.7 counts as 10 and gives nb = 1.
        If CInt(a) < 10 Then GoTo 30
        nb = nb + 1
        a = a * 0.1
        GoTo 20

10:
        kind = 1

40:
        If CInt(a) > 0 Then GoTo 30
        nb = nb + 1
        a = a * 10
        GoTo 40
30:
    End Sub

    ''' <summary>
    ''' Applies RoundPrep's result: kind 1 scales zb up by 10^nb, rounds it and scales it back,
    ''' while kind 0 does the reverse. Example: 345 with nb 2 becomes 3.45, then 3, then 300; 0.034
    ''' with nb 2 becomes 3.4, then 3, then 0.03. CInt rounds halves to even.
    ''' </summary>
    Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef zb As Single)

        Dim ia As Integer

        If kind = 0 Then GoTo 10
        ia = CInt(CSng(zb * 10 ^ nb))
        zb = CSng(ia * 10 ^ (-nb))
        GoTo 20
10:
        ia = CInt(CSng(zb * 10 ^ (-nb)))
        zb = CSng(ia * 10 ^ nb)
20:
    End Sub

    ''' <summary>
    ''' Merges springs that share the node in KPspringC(i, 1). Each later duplicate is flagged, its
    ''' nonzero stiffness components and their forces are copied over the first spring's, and the
    ''' arrays are then compacted. nd returns the number of duplicates removed, and NspringC and
    ''' Nspringb become the new count.
    ''' </summary>
    Public Sub SDatDupCheck(ByRef nd As Integer)

        Dim CspringD(,) As Single
        Dim j As Integer
        Dim KPspringD(,) As Integer
        Dim FspringD(,) As Single
        Dim k As Integer
        Dim i As Integer
        Dim kcheck() As Integer

        ReDim kcheck(0 To NspringC)

        nd = 0
        For i = 1 To NspringC - 1
            ' A flagged spring has already been merged into an earlier one, so it never acts as
            ' the kept spring. Example: springs 1, 2 and 3 on one node give nd = 2, and only
            ' spring 1 remains.
            If kcheck(i) <> 0 Then GoTo 10
            For j = i + 1 To NspringC
                If KPspringC(i, 1) <> KPspringC(j, 1) Then GoTo 20
                nd = nd + 1
                kcheck(j) = -1
                For k = 1 To 3
                    ' Zero components in a duplicate leave the kept spring's values in place; with
                    ' several duplicates, the last nonzero one wins.
                    If CspringC(j, k) <> 0.0# Then
                        CspringC(i, k) = CspringC(j, k)
                        FspringC(i, k) = FspringC(j, k)
                    End If
                Next k
20:
            Next j
10:
        Next i

        ' With no duplicates, the arrays and counts are left untouched.
        If nd <= 0 Then GoTo 70
        ReDim KPspringD(0 To NspringC, 0 To 2)
        ReDim CspringD(0 To NspringC, 0 To 3)
        ReDim FspringD(0 To NspringC, 0 To 3)

        For i = 1 To NspringC
            For k = 1 To 2
                KPspringD(i, k) = KPspringC(i, k)
            Next k
            For k = 1 To 3
                CspringD(i, k) = CspringC(i, k)
                FspringD(i, k) = FspringC(i, k)
            Next k
        Next i

        ' Compaction reads from the D copies and keeps, in order, only unflagged springs; the
        ' second node column of dropped springs is discarded.
        j = 0
        For i = 1 To NspringC
            If kcheck(i) <> 0 Then GoTo 30
            j = j + 1
            For k = 1 To 2
                KPspringC(j, k) = KPspringD(i, k)
            Next k
            For k = 1 To 3
                CspringC(j, k) = CspringD(i, k)
                FspringC(j, k) = FspringD(i, k)
            Next k
30:
        Next i

        Nspringb = j
        NspringC = j
70:
    End Sub

End Module
