Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.IO

Partial Module CompFEM3Com

    ''' <summary>
    ''' Evaluates the 20-node hexahedral shape functions into Shape(1..20) at natural coordinates
    ''' (s, t, u), normally each in -1..1. Nodes 1-8 lie on the face u=+1 (odd numbers at corners,
    ''' even at mid-edges), 9-12 are the mid-height nodes of the four vertical edges, and 13-20 lie
    ''' on the face u=-1. The values add up to 1 at any point, and each one is 1 at its own node and
    ''' 0 at the other 19.
    ''' </summary>
    Public Sub ShapeFunc(ByVal kind As Integer, ByVal s As Double, ByVal t As Double, ByVal u As Double)
        'Shape function for 20 points solid element
        Dim ss1, ss2, ss3, tt1, tt2, tt3, uu1, uu2, uu3 As Double
        ' The ...1, ...2 and ...3 variables are (1+x), (1-x) and (1-x^2). Corner functions use
        ' (1±s)(1±t)(1±u)(±s±t±u-2)/8 and mid-edge functions use a quadratic factor over 4.
        ' Example: at s=-1, t=-1, u=1 Shape(1) = 2*2*2*(1+1+1-2)/8 = 1. At s=0, t=-1, u=1 Shape(2)
        ' = 1*2*2/4 = 1.
        ss1 = 1.0# + s : ss2 = 1.0# - s : ss3 = 1.0# - s * s
        tt1 = 1.0# + t : tt2 = 1.0# - t : tt3 = 1.0# - t * t
        uu1 = 1.0# + u : uu2 = 1.0# - u : uu3 = 1.0# - u * u

        'Shape function
        Shape(1) = ss2 * tt2 * uu1 * (-s - t + u - 2.0#) / 8.0#
        Shape(2) = ss3 * tt2 * uu1 / 4.0#
        Shape(3) = ss1 * tt2 * uu1 * (s - t + u - 2.0#) / 8.0#
        Shape(4) = ss1 * tt3 * uu1 / 4.0#
        Shape(5) = ss1 * tt1 * uu1 * (s + t + u - 2.0#) / 8.0#
        Shape(6) = ss3 * tt1 * uu1 / 4.0#
        Shape(7) = ss2 * tt1 * uu1 * (-s + t + u - 2.0#) / 8.0#
        Shape(8) = ss2 * tt3 * uu1 / 4.0#
        Shape(9) = ss2 * tt2 * uu3 / 4.0#
        Shape(10) = ss1 * tt2 * uu3 / 4.0#
        Shape(11) = ss1 * tt1 * uu3 / 4.0#
        Shape(12) = ss2 * tt1 * uu3 / 4.0#

        Shape(13) = ss2 * tt2 * uu2 * (-s - t - u - 2.0#) / 8.0#
        Shape(14) = ss3 * tt2 * uu2 / 4.0#
        Shape(15) = ss1 * tt2 * uu2 * (s - t - u - 2.0#) / 8.0#
        Shape(16) = ss1 * tt3 * uu2 / 4.0#
        Shape(17) = ss1 * tt1 * uu2 * (s + t - u - 2.0#) / 8.0#
        Shape(18) = ss3 * tt1 * uu2 / 4.0#
        Shape(19) = ss2 * tt1 * uu2 * (-s + t - u - 2.0#) / 8.0#
        Shape(20) = ss2 * tt3 * uu2 / 4.0#

        ' Ds, Dt and Du receive the partial derivatives of each Shape entry with respect to s, t
        ' and u. With kind <= 0 they are not written and keep the values from the last call. For
        ' example, Ds(1) is d/ds of (1-s)(1-t)(1+u)(-s-t+u-2)/8, which reduces to
        ' (1-t)(1+u)(2s+t-u+1)/8.
        If kind > 0 Then
            'Derivatives
            Ds(1) = tt2 * uu1 * (s + t - u + 1.0# + s) / 8.0#
            Ds(2) = -tt2 * uu1 * s / 2.0#
            Ds(3) = tt2 * uu1 * (s - t + u - 1.0# + s) / 8.0#
            Ds(4) = tt3 * uu1 / 4.0#
            Ds(5) = tt1 * uu1 * (s + t + u - 1.0# + s) / 8.0#
            Ds(6) = -tt1 * uu1 * s / 2.0#
            Ds(7) = tt1 * uu1 * (s - t - u + 1.0# + s) / 8.0#
            Ds(8) = -tt3 * uu1 / 4.0#
            Ds(9) = -tt2 * uu3 / 4.0#
            Ds(10) = tt2 * uu3 / 4.0#
            Ds(11) = tt1 * uu3 / 4.0#
            Ds(12) = -tt1 * uu3 / 4.0#

            Ds(13) = tt2 * uu2 * (s + t + u + 1.0# + s) / 8.0#
            Ds(14) = -tt2 * uu2 * s / 2.0#
            Ds(15) = tt2 * uu2 * (s - t - u - 1.0# + s) / 8.0#
            Ds(16) = tt3 * uu2 / 4.0#
            Ds(17) = tt1 * uu2 * (s + t - u - 1.0# + s) / 8.0#
            Ds(18) = -tt1 * uu2 * s / 2.0#
            Ds(19) = tt1 * uu2 * (s - t + u + 1.0# + s) / 8.0#
            Ds(20) = -tt3 * uu2 / 4.0#

            Dt(1) = ss2 * uu1 * (s + t - u + 1.0# + t) / 8.0#
            Dt(2) = -ss3 * uu1 / 4.0#
            Dt(3) = ss1 * uu1 * (-s + t - u + 1.0# + t) / 8.0#
            Dt(4) = -ss1 * uu1 * t / 2.0#
            Dt(5) = ss1 * uu1 * (s + t + u - 1.0# + t) / 8.0#
            Dt(6) = ss3 * uu1 / 4.0#
            Dt(7) = ss2 * uu1 * (-s + t + u - 1.0# + t) / 8.0#
            Dt(8) = -ss2 * uu1 * t / 2.0#
            Dt(9) = -ss2 * uu3 / 4.0#
            Dt(10) = -ss1 * uu3 / 4.0#
            Dt(11) = ss1 * uu3 / 4.0#
            Dt(12) = ss2 * uu3 / 4.0#

            Dt(13) = ss2 * uu2 * (s + t + u + 1.0# + t) / 8.0#
            Dt(14) = -ss3 * uu2 / 4.0#
            Dt(15) = ss1 * uu2 * (-s + t + u + 1.0# + t) / 8.0#
            Dt(16) = -ss1 * uu2 * t / 2.0#
            Dt(17) = ss1 * uu2 * (s + t - u - 1.0# + t) / 8.0#
            Dt(18) = ss3 * uu2 / 4.0#
            Dt(19) = ss2 * uu2 * (-s + t - u - 1.0# + t) / 8.0#
            Dt(20) = -ss2 * uu2 * t / 2.0#

            Du(1) = ss2 * tt2 * (-s - t + u - 1.0# + u) / 8.0#
            Du(2) = ss3 * tt2 / 4.0#
            Du(3) = ss1 * tt2 * (s - t + u - 1.0# + u) / 8.0#
            Du(4) = ss1 * tt3 / 4.0#
            Du(5) = ss1 * tt1 * (s + t + u - 1.0# + u) / 8.0#
            Du(6) = ss3 * tt1 / 4.0#
            Du(7) = ss2 * tt1 * (-s + t + u - 1.0# + u) / 8.0#
            Du(8) = ss2 * tt3 / 4.0#
            Du(9) = -ss2 * tt2 * u / 2.0#
            Du(10) = -ss1 * tt2 * u / 2.0#
            Du(11) = -ss1 * tt1 * u / 2.0#
            Du(12) = -ss2 * tt1 * u / 2.0#

            Du(13) = ss2 * tt2 * (s + t + u + 1.0# + u) / 8.0#
            Du(14) = -ss3 * tt2 / 4.0#
            Du(15) = ss1 * tt2 * (-s + t + u + 1.0# + u) / 8.0#
            Du(16) = -ss1 * tt3 / 4.0#
            Du(17) = ss1 * tt1 * (-s - t + u + 1.0# + u) / 8.0#
            Du(18) = -ss3 * tt1 / 4.0#
            Du(19) = ss2 * tt1 * (s - t + u + 1.0# + u) / 8.0#
            Du(20) = -ss2 * tt3 / 4.0#
        End If
    End Sub

    ''' <summary>
    ''' Sorts points 1..NpointC by the coordinate that kbuf(1) selects (1 = Xdata, 2 = Ydata, 3 =
    ''' Zdata). It then returns each point's rank in kcbuf, where kcbuf(p) is the sorted position of
    ''' point p. Any other kbuf(1) leaves work at its default zeros.
    ''' </summary>
    Public Sub ShellSort2(ByVal kbuf() As Integer, ByRef kcbuf() As Integer, ByVal xbuf() As Single, _
                          ByVal ybuf() As Single, ByVal zbuf() As Single)
        Dim i As Integer
        Dim nsort(NpointC) As Integer, work(NpointC) As Single
        Select Case kbuf(1)
            Case 1
                For i = 1 To NpointC
                    nsort(i) = i : work(i) = Xdata(i)
                Next
            Case 2
                For i = 1 To NpointC
                    nsort(i) = i : work(i) = Ydata(i)
                Next
            Case 3
                For i = 1 To NpointC
                    nsort(i) = i : work(i) = Zdata(i)
                Next
        End Select
        ' After this call nsort lists the original point numbers in ascending key order, and work
        ' holds the keys in the same order.
        Call ShellSortStd(NpointC, nsort, work)
        ' MiniSort2 receives the sorted nsort and work before ranks are derived, so any reordering
        ' it does to nsort also changes kcbuf.
        Call MiniSort2(kbuf, nsort, work, xbuf, ybuf, zbuf)
        ' Inverts the permutation. If point 7 ends up in slot 1 of nsort, then kcbuf(7) = 1.
        For i = 1 To NpointC
            kcbuf(nsort(i)) = i
        Next
    End Sub

    ''' <summary>
    ''' Shell sort of work(1..nx) in ascending order, carrying nsort along so each key keeps its
    ''' tag. The gap starts at nx\2 and is halved until it reaches 0. For example, nx=5 uses gaps 2
    ''' and 1 and then returns. Equal keys are shifted past each other because only work(i) &lt; wx
    ''' stops the shift.
    ''' </summary>
    Public Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)
        Dim i, j, k, l As Integer
        Dim wx As Single
        j = nx
1:      j = j \ 2
        ' The final pass uses gap 1, a plain insertion sort, so the array is fully ordered before
        ' this exit.
        If j = 0 Then Exit Sub
        For k = j + 1 To nx
            wx = work(k)
            l = nsort(k)
            ' Gapped insertion: entries larger than or equal to wx move up by j. If the loop runs
            ' out instead of jumping to 3, i has already stepped below 1, and i + j is the first
            ' slot of this chain.
            For i = k - j To 1 Step -j
                If work(i) < wx Then
                    GoTo 3
                End If
                work(i + j) = work(i)
                nsort(i + j) = nsort(i)
            Next i
3:          work(i + j) = wx
            nsort(i + j) = l
        Next k
        ' Label 1 halves the gap again. The GoTo loop ends only through the j = 0 exit.
        GoTo 1
    End Sub

    ''' <summary>
    ''' For each point spring whose KPspringC(i, 2) is positive, clears columns 2 and 3 of both
    ''' CspringC and FspringC. Column 1 is left as it is.
    ''' </summary>
    Public Sub SpringCheck2()
        'Point spring-----screen data
        Dim i, j As Integer
        For i = 1 To NspringC
            If KPspringC(i, 2) > 0 Then
                For j = 2 To 3
                    CspringC(i, j) = 0.0 : FspringC(i, j) = 0.0
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' For face kb (1..6), sets kind to the natural coordinate that is fixed on that face (1 = u, 2
    ''' = t, 3 = s) and writes ±1 into the matching gpos slot (3, 2 or 1). It also fills kbuf with
    ''' the face's eight local node numbers. The other gpos entries are not touched, and any kb
    ''' outside 1..6 leaves all outputs unchanged.
    ''' </summary>
    Public Sub SurfaceCond(ByVal kb As Integer, ByRef kind As Integer, ByRef kbuf() As Integer, _
                           ByRef gpos() As Double)
        Dim i As Integer
        Select Case kb
            Case 1
                kind = 1 : gpos(3) = 1.0
                For i = 1 To 8
                    kbuf(i) = i
                Next

            Case 2
                kind = 1 : gpos(3) = -1.0
                ' On each face the nodes run around its boundary, alternating corner and mid-edge.
                ' The local order matches SurfaceSet case for case, so kbuf(i) here refers to the
                ' same node as SurfaceSet's kbuf(i).
                kbuf(1) = 13 : kbuf(2) = 20 : kbuf(3) = 19 : kbuf(4) = 18
                kbuf(5) = 17 : kbuf(6) = 16 : kbuf(7) = 15 : kbuf(8) = 14

            Case 3
                kind = 2 : gpos(2) = -1.0
                kbuf(1) = 1 : kbuf(2) = 9 : kbuf(3) = 13 : kbuf(4) = 14
                kbuf(5) = 15 : kbuf(6) = 10 : kbuf(7) = 3 : kbuf(8) = 2

            Case 4
                kind = 2 : gpos(2) = 1.0
                kbuf(1) = 5 : kbuf(2) = 11 : kbuf(3) = 17 : kbuf(4) = 18
                kbuf(5) = 19 : kbuf(6) = 12 : kbuf(7) = 7 : kbuf(8) = 6

            Case 5
                kind = 3 : gpos(1) = 1.0
                kbuf(1) = 3 : kbuf(2) = 10 : kbuf(3) = 15 : kbuf(4) = 16
                kbuf(5) = 17 : kbuf(6) = 11 : kbuf(7) = 5 : kbuf(8) = 4

            Case 6
                kind = 3 : gpos(1) = -1.0
                kbuf(1) = 7 : kbuf(2) = 12 : kbuf(3) = 19 : kbuf(4) = 20
                kbuf(5) = 13 : kbuf(6) = 9 : kbuf(7) = 1 : kbuf(8) = 8
        End Select
    End Sub

    ''' <summary>
    ''' Same six face orderings as SurfaceCond, but it writes the global node numbers of element ib,
    ''' taken from NNelemC, into kbuf. SurfaceVector, SurfPileCheck and SurfSort rely on this order,
    ''' because entries 1, 2 and 3 are a corner, a mid-edge node and the next corner.
    ''' </summary>
    Public Sub SurfaceSet(ByVal ib As Integer, ByVal kb As Integer, ByRef kbuf() As Integer)
        Select Case kb
            Case 1 'Upper surface (u=1.0)
                kbuf(1) = NNelemC(ib, 1) : kbuf(2) = NNelemC(ib, 2)
                kbuf(3) = NNelemC(ib, 3) : kbuf(4) = NNelemC(ib, 4)
                kbuf(5) = NNelemC(ib, 5) : kbuf(6) = NNelemC(ib, 6)
                kbuf(7) = NNelemC(ib, 7) : kbuf(8) = NNelemC(ib, 8)

            Case 2 'Lower surface (u=-1.0)
                kbuf(1) = NNelemC(ib, 13) : kbuf(2) = NNelemC(ib, 20)
                kbuf(3) = NNelemC(ib, 19) : kbuf(4) = NNelemC(ib, 18)
                kbuf(5) = NNelemC(ib, 17) : kbuf(6) = NNelemC(ib, 16)
                kbuf(7) = NNelemC(ib, 15) : kbuf(8) = NNelemC(ib, 14)

            Case 3 'Side (t=-1.0)
                kbuf(1) = NNelemC(ib, 1) : kbuf(2) = NNelemC(ib, 9)
                kbuf(3) = NNelemC(ib, 13) : kbuf(4) = NNelemC(ib, 14)
                kbuf(5) = NNelemC(ib, 15) : kbuf(6) = NNelemC(ib, 10)
                kbuf(7) = NNelemC(ib, 3) : kbuf(8) = NNelemC(ib, 2)

            Case 4 'Side (t=1.0)
                kbuf(1) = NNelemC(ib, 5) : kbuf(2) = NNelemC(ib, 11)
                kbuf(3) = NNelemC(ib, 17) : kbuf(4) = NNelemC(ib, 18)
                kbuf(5) = NNelemC(ib, 19) : kbuf(6) = NNelemC(ib, 12)
                kbuf(7) = NNelemC(ib, 7) : kbuf(8) = NNelemC(ib, 6)

            Case 5 'Side (s=1.0)
                kbuf(1) = NNelemC(ib, 3) : kbuf(2) = NNelemC(ib, 10)
                kbuf(3) = NNelemC(ib, 15) : kbuf(4) = NNelemC(ib, 16)
                kbuf(5) = NNelemC(ib, 17) : kbuf(6) = NNelemC(ib, 11)
                kbuf(7) = NNelemC(ib, 5) : kbuf(8) = NNelemC(ib, 4)

            Case 6 'Side (s=-1.0)
                kbuf(1) = NNelemC(ib, 7) : kbuf(2) = NNelemC(ib, 12)
                kbuf(3) = NNelemC(ib, 19) : kbuf(4) = NNelemC(ib, 20)
                kbuf(5) = NNelemC(ib, 13) : kbuf(6) = NNelemC(ib, 9)
                kbuf(7) = NNelemC(ib, 1) : kbuf(8) = NNelemC(ib, 8)
        End Select
    End Sub

    ''' <summary>
    ''' Writes into planevec the unit normal of the plane through points 1, 2 and 3, computed as
    ''' (P2-P1) x (P3-P1) divided by its length. Which way the normal points follows from the order
    ''' of the points. For example, P1=(0,0,0), P2=(1,0,0), P3=(0,1,0) gives (0,0,1).
    ''' </summary>
    Public Sub SurfaceVector(ByVal planevec() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, _
                             ByVal zbuf() As Single)
        Dim p1, p2, p3 As Single
        p1 = (ybuf(2) - ybuf(1)) * (zbuf(3) - zbuf(1))
        p1 -= (zbuf(2) - zbuf(1)) * (ybuf(3) - ybuf(1))
        p2 = (zbuf(2) - zbuf(1)) * (xbuf(3) - xbuf(1))
        p2 -= (xbuf(2) - xbuf(1)) * (zbuf(3) - zbuf(1))
        p3 = (xbuf(2) - xbuf(1)) * (ybuf(3) - ybuf(1))
        p3 -= (ybuf(2) - ybuf(1)) * (xbuf(3) - xbuf(1))
        Dim pp As Single
        ' pp is the length of the cross product. It is 0 when the three points are collinear or
        ' coincide.
        pp = Sqrt(p1 * p1 + p2 * p2 + p3 * p3)
        planevec(1) = p1 / pp : planevec(2) = p2 / pp : planevec(3) = p3 / pp
    End Sub

    ''' <summary>
    ''' Compares every pair of active faces from the current draw list, using their screen
    ''' positions. When a pair overlaps, one face of the pair is switched off in KAppSide. nb must
    ''' be at least the number of KEorder entries whose KAppSide is positive, because that many are
    ''' copied into kebuf/ksbuf.
    ''' </summary>
    Public Sub SurfPileCheck(ByVal nb As Integer)
        'Surface to surface,
        Dim ip, ie, is1, jp, is2, n, m1 As Integer
        Dim i1, k2, kb, kc As Integer
        Dim ks1, ks2 As Integer
        Dim k1buf(8) As Integer
        Dim kebuf(nb), ksbuf(nb) As Integer
        Dim wx1(8), wy1(8), wx2(2), wy2(2) As Single
        Dim wx11(8), wy11(8), wx12(2), wy12(2) As Single
        Dim x, y, wbuf As Single  'Distance from o point on the screen
        Dim nw As Integer
        nw = 8                        'Plane 8 point data

        'Total element data
        k2 = 0
        ' Gathers the (element, side) pairs from the draw order that are still marked in KAppSide.
        ' Their relative order stays as SurfSort left it.
        For ie = 1 To NSdraw
            is1 = KEorder(ie) : ks1 = KSorder(ie)
            'Surface application check
            If KAppSide(is1, ks1) > 0 Then
                k2 = k2 + 1 : kebuf(k2) = is1 : ksbuf(k2) = ks1
            End If
        Next ie

        For ip = 1 To k2
            ' An entry zeroed by an earlier erase is skipped. The erase in the inner loop also
            ' zeroes kebuf, so a removed face is never used again as either member of a pair.
            is1 = kebuf(ip) : If is1 <= 0 Then GoTo 6
            ks1 = ksbuf(ip)
            ' KsurfPoint keeps the nodes of face ip through the whole inner loop, while k1buf is
            ' refilled for each candidate jp.
            Call SurfaceSet(is1, ks1, KsurfPoint) 'Each surface set
            For i1 = 1 To nw                    'on screen
                ' The wx arrays take Xscreen values and the wy arrays take Yscreen values.
                n = KsurfPoint(i1) : wx1(i1) = Xscreen(n) : wy1(i1) = Yscreen(n)
            Next
            ' The code uses wx2(2)-wx2(1) and wy2(2)-wy2(1) as the face's spans on screen.
            Call AxisCheckSet(nw, wx2, wy2, wx1, wy1)
            y = wy2(2) - wy2(1) : x = wx2(2) - wx2(1)
            If x > y Then y = x
            ' The tolerance is 0.001 of the larger span, and wbuf holds its square. For example,
            ' spans 200 and 150 give y=200, a tolerance of 0.2 and wbuf=0.04.
            wbuf = 0.001 * y : wbuf = wbuf * wbuf

            ' Only later entries are compared, so each unordered pair is tested once.
            For jp = ip + 1 To k2
                is2 = kebuf(jp) : If is2 <= 0 Then GoTo 5
                ks2 = ksbuf(jp)
                Call SurfaceSet(is2, ks2, k1buf)
                For i1 = 1 To nw
                    m1 = k1buf(i1) : wx11(i1) = Xscreen(m1) : wy11(i1) = Yscreen(m1)
                Next
                Call AxisCheckSet(nw, wx12, wy12, wx11, wy11)
                ' kb is returned by RangeCheck. Only kb = 0 moves on to AreaCheck, which can set
                ' kb above 0, and only then is DistComp called.
                Call RangeCheck(kb, CSng(0.001 * y), wx2, wx12, wy2, wy12)

                If kb = 0 Then
                    Call AreaCheck(kb, nw, wbuf, wx1, wx11, wy1, wy11)
                    If kb > 0 Then
                        Call DistComp(kc, k1buf) 'Line pile check
                        ' kc from DistComp selects which face of the pair is cleared. With kc = 0
                        ' the later face jp goes. Otherwise face ip goes, and the jump to 6 stops
                        ' comparing it against the rest.
                        If kc = 0 Then 'Erase depended line
                            KAppSide(is2, ksbuf(jp)) = 0 : kebuf(jp) = 0
                        Else 'Erase elem1 line
                            KAppSide(is1, ksbuf(ip)) = 0 : kebuf(ip) = 0
                            GoTo 6
                        End If
                    End If
                End If
5:          Next
6:      Next
    End Sub

    ''' <summary>
    ''' Builds KEorder/KSorder, the draw list for elements k1..k2 that have KdrawElem set, and then
    ''' reorders it. Elements with KindEC = 0 add one entry per side whose KSelem is 0, with KSorder
    ''' = side 1..6. Every other element adds a single entry with KSorder = 0.
    ''' </summary>
    Public Sub SurfSort(ByVal k1 As Integer, ByVal k2 As Integer)
        Dim i1, i2, n1, n2, m1, m2 As Integer
        Dim ie, ie2, is1, kb As Integer
        Dim k2buf(8) As Integer
        Dim ks1 As Integer = 6           'No. of surface
        Dim nw As Integer = 8            'Plane 4-8 point data

        ' The first pass only counts entries so the arrays can be sized. The second pass must
        ' apply the same tests so that it fills exactly NSdraw slots.
        NSdraw = 0 'No. of elements to be checked drawing or not
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                If KindEC(ie) = 0 Then
                    For is1 = 1 To ks1
                        If KSelem(ie, is1) = 0 Then NSdraw += 1
                    Next
                Else
                    NSdraw += 1
                End If
            End If
        Next
        ReDim KEorder(NSdraw), KSorder(NSdraw)

        ie2 = 0
        For ie = k1 To k2
            If KdrawElem(ie) > 0 Then
                If KindEC(ie) = 0 Then
                    For is1 = 1 To ks1
                        If KSelem(ie, is1) = 0 Then
                            ie2 = ie2 + 1 : KEorder(ie2) = ie : KSorder(ie2) = is1
                        End If
                    Next
                Else
                    ie2 = ie2 + 1 : KEorder(ie2) = ie : KSorder(ie2) = 0
                End If
            End If
        Next

        'Sorting laying depended
        For i1 = 1 To NSdraw - 1
            n1 = KEorder(i1) : m1 = KSorder(i1)
            ' KsurfPoint holds the face at slot i1 and k2buf the face at slot i2. Both are filled
            ' only for face entries (side > 0).
            If m1 > 0 Then Call SurfaceSet(n1, m1, KsurfPoint) 'Each surface set
            For i2 = i1 + 1 To NSdraw
                n2 = KEorder(i2) : m2 = KSorder(i2)
                If m2 > 0 Then Call SurfaceSet(n2, m2, k2buf)
                If m1 > 0 Then
                    If m2 > 0 Then
                        Call DistComp(kb, k2buf)       'Surface => Surface
                    Else
                        Call DistComp1(kb, n2)         ' ^        => Element
                    End If
                Else
                    If m2 > 0 Then
                        Call DistComp2(kb, n1, k2buf)  'Element  => Surface
                    Else
                        Call DistComp3(kb, n1, n2)     'Element  => Element
                    End If
                End If
                ' kb = 0 from the comparison moves entry i2 ahead of i1. The new i1 entry is then
                ' compared with the remaining ones, which gives a selection-style pass. For
                ' example, with A, B, C, if A versus B gives 0, the list becomes B, A, C and B is
                ' tested against C next.
                If kb = 0 Then
                    'Change element order
                    KEorder(i1) = n2 : KSorder(i1) = m2
                    KEorder(i2) = n1 : KSorder(i2) = m1
                    ' n1, m1 and KsurfPoint must follow the swapped-in entry, otherwise later
                    ' comparisons would still use the old slot-i1 data. When m2 = 0 KsurfPoint is
                    ' not refreshed, but it is not read while m1 = 0.
                    n1 = n2 : m1 = m2
                    If m2 > 0 Then
                        For is1 = 1 To nw
                            KsurfPoint(is1) = k2buf(is1)
                        Next
                    End If
                End If
            Next i2
        Next i1
    End Sub

    ''' <summary>
    ''' With ktim &lt;= 0, stores the current time in Timst as the start mark. With ktim &gt; 0,
    ''' writes the whole seconds elapsed since Timst into timn as hours, minutes and seconds. ktim
    ''' itself is not changed.
    ''' </summary>
    Public Sub TimCal(ByRef ktim As Integer, ByRef timn As String)
        Dim tf2 As Date
        Dim kt, hour, min, sec As Single

        tf2 = VB.Now
        'Time calculation
        If ktim > 0 Then
            ' Example: 3725 s gives hour = 1, then kt = 125, min = 2 and sec = 5.
            kt = DateDiff(DateInterval.Second, Timst, tf2)
            hour = Int(kt / 3600.0!)
            kt = kt - hour * 3600.0!
            min = Int(kt / 60.0!)
            sec = kt - min * 60.0!
            sec = Int(sec)
            ' Str puts a leading space before non-negative numbers, so 3725 s becomes " 1h 2min
            ' 5s".
            timn = Str(hour) & "h" & Str(min) & "min" & Str(sec) & "s"

        Else
            Timst = tf2
        End If
    End Sub

    ''' <summary>
    ''' Replaces tr2buf with tr2buf x tr1buf, with both taken as 4x4 matrices indexed 1..4. tr1buf
    ''' is only read.
    ''' </summary>
    Public Sub TmatMulti(ByRef tr1buf(,) As Single, ByRef tr2buf(,) As Single)
        Dim xbuf As Single
        Dim i, j, k As Integer

        ' The copy is needed because tr2buf is overwritten while the product is formed. Without
        ' it, later terms would read entries that have already been changed.
        Dim trbuf(4, 4) As Single
        For i = 1 To 4
            For j = 1 To 4
                trbuf(i, j) = tr2buf(i, j)
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                xbuf = 0.0
                For k = 1 To 4
                    xbuf += trbuf(i, k) * tr1buf(k, j)
                Next
                tr2buf(i, j) = xbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds TransMat = T x Rx x Ry x Rz, where T is a translation by (xs, ys, zs). For a column
    ''' vector this rotates about z first, then y, then x, and translates last. ReDim clears
    ''' TransMat before it is rebuilt.
    ''' </summary>
    Public Sub TmatrixCalA(ByVal xs As Single, ByVal ys As Single, ByVal zs As Single, ByVal xr As Single, _
                           ByVal yr As Single, ByVal zr As Single)
        Dim i, j, k As Integer
        Dim dbuf, t1, t2, t3, xbuf As Single
        Dim trn1(4, 4), trn2(4, 4), trn3(4, 4), trn4(4, 4) As Single
        ReDim TransMat(4, 4)
        ' The angles are multiplied by this factor, close to pi/180, so xr, yr and zr are treated
        ' as degrees.
        dbuf = 0.017453294
        t1 = xr * dbuf : t2 = yr * dbuf : t3 = zr * dbuf

        'Defining transformation matrix
        For i = 1 To 4
            trn1(i, i) = 1.0#
        Next
        ' The translation sits in column 4, so it acts on column vectors whose fourth component is
        ' 1.
        trn1(1, 4) = xs : trn1(2, 4) = ys : trn1(3, 4) = zs 'Translation

        'Pitch (rotation x-axial direction)
        dbuf = Cos(t1) : xbuf = Sin(t1)
        trn2(1, 1) = 1.0#
        trn2(2, 2) = dbuf : trn2(2, 3) = -xbuf
        trn2(3, 2) = xbuf : trn2(3, 3) = dbuf
        trn2(4, 4) = 1.0#

        'Roll (rotation y-axial direction)
        dbuf = Cos(t2) : xbuf = Sin(t2)
        trn3(1, 1) = dbuf : trn3(1, 3) = xbuf
        trn3(2, 2) = 1.0#
        trn3(3, 1) = -xbuf : trn3(3, 3) = dbuf
        trn3(4, 4) = 1.0#

        'Yaw (rotation z-axial direction)
        dbuf = Cos(t3) : xbuf = Sin(t3)
        trn4(1, 1) = dbuf : trn4(1, 2) = -xbuf
        trn4(2, 1) = xbuf : trn4(2, 2) = dbuf
        trn4(3, 3) = 1.0#
        trn4(4, 4) = 1.0#

        'Matrix calculation
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn1(i, k) * trn2(k, j)
                Next
                TransMat(i, j) = dbuf
            Next
        Next
        ' trn1 is reused as scratch for (T x Rx) x Ry, and TransMat then receives the product with
        ' Rz.
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += TransMat(i, k) * trn3(k, j)
                Next
                trn1(i, j) = dbuf
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn1(i, k) * trn4(k, j)
                Next
                TransMat(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Same rotations and product order as TmatrixCalA, but without translation, so trbuf = Rx x Ry
    ''' x Rz with angles in degrees. The caller must supply trbuf dimensioned at least (4, 4). It
    ''' also serves as the intermediate buffer between the first two products.
    ''' </summary>
    Public Sub TmatrixCalD(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, _
                           ByRef trbuf(,) As Single)
        'To earth base coodinate
        Dim i, j, k As Integer
        Dim dbuf, t1, t2, t3, xbuf As Single
        Dim trn1(4, 4), trn2(4, 4), trn3(4, 4), trn4(4, 4) As Single
        dbuf = 0.017453294
        t1 = xr * dbuf : t2 = yr * dbuf : t3 = zr * dbuf
        'Defining transformation matrix
        For i = 1 To 4
            trn1(i, i) = 1.0#
        Next

        'Pitch (rotation x-axial direction)
        dbuf = Cos(t1) : xbuf = Sin(t1)
        trn2(1, 1) = 1.0#
        trn2(2, 2) = dbuf : trn2(2, 3) = -xbuf
        trn2(3, 2) = xbuf : trn2(3, 3) = dbuf
        trn2(4, 4) = 1.0#

        'Roll (rotation y-axial direction)
        dbuf = Cos(t2) : xbuf = Sin(t2)
        trn3(1, 1) = dbuf : trn3(1, 3) = xbuf
        trn3(2, 2) = 1.0#
        trn3(3, 1) = -xbuf : trn3(3, 3) = dbuf
        trn3(4, 4) = 1.0#

        'Yaw (rotation z-axial direction)
        dbuf = Cos(t3) : xbuf = Sin(t3)
        trn4(1, 1) = dbuf : trn4(1, 2) = -xbuf
        trn4(2, 1) = xbuf : trn4(2, 2) = dbuf
        trn4(3, 3) = 1.0#
        trn4(4, 4) = 1.0#

        'Matrix calculation (trn1 * trn2 * trn3 * trn4)
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn1(i, k) * trn2(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trbuf(i, k) * trn3(k, j)
                Next
                trn1(i, j) = dbuf
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn1(i, k) * trn4(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Uses the same structure as TmatrixCalD, but each sine has its sign flipped, so every
    ''' single-axis matrix is the transpose of its TmatrixCalD counterpart. They are still
    ''' multiplied in x, y, z order. trbuf carries the intermediate product and then the result.
    ''' </summary>
    Public Sub TmatrixCalE(ByVal xr As Single, ByVal yr As Single, ByVal zr As Single, _
                           ByRef trbuf(,) As Single)
        'Earth base to local coodinate
        Dim i, j, k As Integer
        Dim dbuf, t1, t2, t3, xbuf As Single
        Dim trn1(4, 4), trn2(4, 4), trn3(4, 4), trn4(4, 4) As Single
        dbuf = 0.017453294
        t1 = xr * dbuf : t2 = yr * dbuf : t3 = zr * dbuf
        'Defining transformation matrix
        For i = 1 To 4
            trn1(i, i) = 1.0#
        Next

        'Pitch (rotation x-axial direction)
        dbuf = Cos(t1) : xbuf = Sin(t1)
        trn2(1, 1) = 1.0#
        ' Here the x rotation has +sin at (2,3) and -sin at (3,2), the reverse of TmatrixCalD.
        trn2(2, 2) = dbuf : trn2(2, 3) = xbuf
        trn2(3, 2) = -xbuf : trn2(3, 3) = dbuf
        trn2(4, 4) = 1.0#

        'Roll (rotation y-axial direction)
        dbuf = Cos(t2) : xbuf = Sin(t2)
        trn3(1, 1) = dbuf : trn3(1, 3) = -xbuf
        trn3(2, 2) = 1.0#
        trn3(3, 1) = xbuf : trn3(3, 3) = dbuf
        trn3(4, 4) = 1.0#

        'Yaw (rotation z-axial direction)
        dbuf = Cos(t3) : xbuf = Sin(t3)
        trn4(1, 1) = dbuf : trn4(1, 2) = xbuf
        trn4(2, 1) = -xbuf : trn4(2, 2) = dbuf
        trn4(3, 3) = 1.0#
        trn4(4, 4) = 1.0#

        'Matrix calculation (trn1 * trn2 * trn3 * trn4)
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn1(i, k) * trn2(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trbuf(i, k) * trn3(k, j)
                Next
                trn1(i, j) = dbuf
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn1(i, k) * trn4(k, j)
                Next
                trbuf(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds TransMat = Rz x (Ry x Rx) from angles already in radians, since no degree factor is
    ''' applied. For a column vector this rotates about x first, which is the reverse of the order
    ''' in TmatrixCalA. Row and column 4 stay as identity.
    ''' </summary>
    Public Sub TMatrixCos(ByVal thetax As Single, ByVal thetay As Single, ByVal thetaz As Single)
        Dim i, j, k As Integer
        Dim dbuf, ybuf As Single
        Dim trn1(4, 4), trn2(4, 4), trn3(4, 4), trn4(4, 4) As Single
        ReDim TransMat(4, 4)

        dbuf = Cos(thetax) : ybuf = Sin(thetax)
        trn1(1, 1) = 1.0#
        trn1(2, 2) = dbuf : trn1(2, 3) = -ybuf
        trn1(3, 2) = ybuf : trn1(3, 3) = dbuf
        trn1(4, 4) = 1.0#

        dbuf = Cos(thetay) : ybuf = Sin(thetay)
        trn2(1, 1) = dbuf : trn2(1, 3) = ybuf
        trn2(2, 2) = 1.0#
        trn2(3, 1) = -ybuf : trn2(3, 3) = dbuf
        trn2(4, 4) = 1.0#

        ' trn3 holds Ry x Rx. The next loop multiplies Rz on the left of it.
        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn2(i, k) * trn1(k, j)
                Next
                trn3(i, j) = dbuf
            Next
        Next

        dbuf = Cos(thetaz) : ybuf = Sin(thetaz)
        trn4(1, 1) = dbuf : trn4(1, 2) = -ybuf
        trn4(2, 1) = ybuf : trn4(2, 2) = dbuf
        trn4(3, 3) = 1.0#
        trn4(4, 4) = 1.0#

        For i = 1 To 4
            For j = 1 To 4
                dbuf = 0.0
                For k = 1 To 4
                    dbuf += trn4(i, k) * trn3(k, j)
                Next
                TransMat(i, j) = dbuf
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads Fm and then Fy, one line each, from CompFEM3D.tmp in DirOpen, the same order
    ''' TmpFileOut writes them. Any exception is swallowed, so a missing file leaves both values
    ''' unchanged. A file with only one line sets Fy to Nothing.
    ''' </summary>
    Public Sub TmpFileIn()
        Dim fn As String
        fn = DirOpen & "\CompFEM3D.tmp"
        Try
            Dim sr As New StreamReader(fn)
            Fm = sr.ReadLine : Fy = sr.ReadLine
            sr.Close()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes Fm and Fy as two lines to CompFEM3D.tmp in DirOpen and replaces any earlier content.
    ''' Errors are not caught here and reach the caller.
    ''' </summary>
    Public Sub TmpFileOut()
        Dim fn As String
        fn = DirOpen & "\CompFEM3D.tmp"
        Dim sw As New StreamWriter(fn)
        sw.WriteLine(Fm) : sw.WriteLine(Fy)
        sw.Close()
    End Sub

    ''' <summary>
    ''' Loads the 3x3 direction-cosine matrix of element ie (rows from CosXBar, CosYBar, CosZBar)
    ''' onto the diagonal blocks of Trans. There are two blocks for a 6x6 layout, or four for 12x12
    ''' when KindEC(ie) &gt; 1. Off-diagonal blocks are not written, so they keep whatever Trans
    ''' already held.
    ''' </summary>
    Public Sub TransMatrix(ByVal ie As Integer)
        Dim i, j As Integer
        Dim xbuf As Double
        Dim trn(3, 3) As Double

        'To earth base coodinate
        For i = 1 To 3
            ' Row i of trn is taken from the i-th cosine array, so trn(i, j) = CosXBar(ie, j) for
            ' i = 1, and likewise for Y and Z.
            For j = 1 To 3
                Select Case i
                    Case 1
                        xbuf = CosXBar(ie, j)
                    Case 2
                        xbuf = CosYBar(ie, j)
                    Case 3
                        xbuf = CosZBar(ie, j)
                End Select
                trn(i, j) = xbuf
            Next
        Next

        'Building transformation matrix
        For i = 1 To 3
            For j = 1 To 3
                xbuf = trn(i, j)
                Trans(i, j) = xbuf : Trans(i + 3, j + 3) = xbuf
                ' Blocks 3 and 4, at offsets 6 and 9, are filled only for KindEC above 1. For
                ' other kinds those entries of Trans are left untouched.
                If KindEC(ie) > 1 Then
                    Trans(i + 6, j + 6) = xbuf : Trans(i + 9, j + 9) = xbuf
                End If
            Next
        Next
    End Sub

End Module
