' Routines for a 3D finite-element model that serve the viewer and the solver input: eye-distance
' and back-face tests, picking elements and faces with a mouse rectangle, drawing helpers and the
' screen scale, locating the element that holds a point, merging duplicate input entries, and
' building the element Jacobian. They share module arrays. KdrawElem holds per-element draw flags,
' set by Elem3DPrep and narrowed by ElemSearch. KSelem holds per-face status: InnerCheck2
' recreates it and marks shared faces 1, then EyeCheck marks faces turned away from the eye -1.
' Xmouse and Ymouse hold the rectangle corners. XE, YE and ZE hold one element's node coordinates,
' filled by ElemCheck and read by the Jacobian routines.
Partial Module CompFEM3Com

    ''' <summary>
    ''' Compares the squared distances of model points k1 and k2 from the eye at (0, -Rlenmodel,
    ''' Eyeh), without a square root since only the order matters. With kind 0, ic is 0 when k1 is
    ''' strictly nearer. With kind above 0 the roles swap and ic is 0 when k2 is strictly nearer.
    ''' Ties give 1. Example: k1 at squared distance 4 and k2 at 9 give ic 0 for kind 0 and ic 1 for
    ''' kind 1.
    ''' </summary>
    Public Sub DistCompStd(kind As Integer, ByRef ic As Integer, k1 As Integer, k2 As Integer)
        Dim aa, dd, ee, pa, pb, pc As Single
        aa = Xmodel(k1)
        dd = Ymodel(k1) + Rlenmodel
        ee = Zmodel(k1) - Eyeh
        pb = aa * aa + dd * dd + ee * ee
        If kind > 0 Then pc = pb

        aa = Xmodel(k2)
        dd = Ymodel(k2) + Rlenmodel
        ee = Zmodel(k2) - Eyeh
        pa = aa * aa + dd * dd + ee * ee
        If kind = 0 Then pc = pa Else pb = pa

        If pb < pc Then ic = 0 Else ic = 1
    End Sub
    ''' <summary>
    ''' Outlines the rubber-band rectangle between mouse corners 1 and 2 in dark gray. The corners
    ''' are sorted per axis first, so width and height never go negative whichever way the drag
    ''' went.
    ''' </summary>
    Public Sub DrawFocusRect(ByRef gr As Drawing.Graphics)
        Dim ScrRect As New Drawing.Rectangle
        Dim ScrPoint1, ScrPoint2 As Drawing.Point

        If Xmouse(1) <= Xmouse(2) Then
            ScrPoint1.X = Xmouse(1)
            ScrPoint2.X = Xmouse(2)
        Else
            ScrPoint1.X = Xmouse(2)
            ScrPoint2.X = Xmouse(1)
        End If
        If Ymouse(1) <= Ymouse(2) Then
            ScrPoint1.Y = Ymouse(1)
            ScrPoint2.Y = Ymouse(2)
        Else
            ScrPoint1.Y = Ymouse(2)
            ScrPoint2.Y = Ymouse(1)
        End If
        ScrRect.X = ScrPoint1.X : ScrRect.Y = ScrPoint1.Y
        ScrRect.Width = ScrPoint2.X - ScrPoint1.X
        ScrRect.Height = ScrPoint2.Y - ScrPoint1.Y
        gr.DrawRectangle(Drawing.Pens.DarkGray, ScrRect)
    End Sub
    ''' <summary>
    ''' Draws label aa at (xb, yb) in purple over four white copies shifted one pixel left, right,
    ''' up and down. The white outline keeps the text readable over lines and fills. The bold
    ''' 10-point font is created on each call and disposed at the end.
    ''' </summary>
    Public Sub DrawNodeVar(ByRef gr As Drawing.Graphics, aa As String, xb As Single, yb As Single)
        Dim fonta As New Drawing.Font("ＭＳ ゴシック", 10.0!, Drawing.FontStyle.Bold)
        Dim xc, yc As Single
        xc = xb - 1.0!
        yc = yb
        gr.DrawString(aa, fonta, Drawing.Brushes.White, xc, yc)
        xc = xb + 1.0!
        gr.DrawString(aa, fonta, Drawing.Brushes.White, xc, yc)

        xc = xb
        yc = yb - 1.0!
        gr.DrawString(aa, fonta, Drawing.Brushes.White, xc, yc)
        yc = yb + 1.0!
        gr.DrawString(aa, fonta, Drawing.Brushes.White, xc, yc)
        gr.DrawString(aa, fonta, Drawing.Brushes.Purple, xb, yb)
        fonta.Dispose()
    End Sub
    ''' <summary>
    ''' Sets XYscale, the model-to-screen factor, to the smaller of the x fit and the y fit, so both
    ''' ranges fit within xlen by ylen. Cfix, vertical dpi over horizontal dpi, goes into one axis
    ''' to allow for non-square pixels. Example: equal dpi, xlen 800 over a range of 10 gives 80,
    ''' and ylen 600 over a range of 5 gives 120, so XYscale is 80.
    ''' </summary>
    Public Sub DrawScale(dpixb As Single, dpiyb As Single, xlen As Single, ylen As Single, xmin As Single, xmax As Single, ymin As Single, ymax As Single)
        Dim aa, bb, xl, yl As Single
        Cfix = dpiyb / dpixb
        aa = xmax - xmin
        bb = ymax - ymin
        ' Both branches give the same ratio of xl to yl. The branch only decides which axis
        ' carries the Cfix factor, so the chosen scale differs between branches by a factor of
        ' Cfix.
        If Cfix < 1.0 Then
            If aa <> 0.0 Then xl = xlen / aa
            If bb <> 0.0 Then yl = ylen / bb / Cfix
        Else
            If aa <> 0.0 Then xl = Cfix * xlen / aa
            If bb <> 0.0 Then yl = ylen / bb
        End If
        ' A zero range on one axis lets the other axis decide. When both ranges are zero, neither
        ' xl nor yl is assigned and XYscale becomes 0.
        If aa = 0.0 Then
            XYscale = yl
        ElseIf bb = 0.0 Then
            XYscale = xl
        ElseIf yl < xl Then
            XYscale = yl
        Else
            XYscale = xl
        End If
    End Sub
    ''' <summary>
    ''' Sizes the per-element draw flags and the per-point model, screen and view coordinate arrays
    ''' for NelemC elements and NpointC points. ReDim without Preserve clears them, so anything
    ''' stored there before is lost. It then marks every element 1 to NelemC as drawn and sets the
    ''' display switches and the view distance values to zero.
    ''' </summary>
    Public Sub Elem3DPrep()
        ReDim KdrawElem(NelemC)
        ReDim Xmodel(NpointC)
        ReDim Ymodel(NpointC)
        ReDim Zmodel(NpointC)
        ReDim Xscreen(NpointC)
        ReDim Yscreen(NpointC)
        ReDim Xview(NpointC)
        ReDim Yview(NpointC)
        ReDim Zview(NpointC)
        KE1 = 1
        KE2 = NelemC
        KnumDisp = 0
        KnumSize = 8
        For i As Integer = KE1 To KE2
            KdrawElem(i) = 1
        Next i
        KdispENum = 0
        KdispPNum = 0
        KdispSNum = 0
        KdispMat = 0
        Rlenmax = 0.0
        DistFactor = 0.0
    End Sub
    ''' <summary>
    ''' Tests whether point (xb, yb, zb) lies in the 20-node element ie. It copies the element's
    ''' node coordinates into XE, YE and ZE, where they stay for later calls, and takes their
    ''' bounding box. A point more than EpsL outside that box on any axis is rejected without
    ''' solving. Otherwise KHSolver starts from s = t = u = 0.2, and the point is accepted when each
    ''' returned local coordinate lies strictly within ±ch(klevel).
    ''' </summary>
    Public Sub ElemCheck(ByRef ic As Integer, ie As Integer, klevel As Integer, ByRef s As Single, ByRef t As Single, ByRef u As Single, xb As Single, yb As Single, zb As Single)
        Dim ch(1) As Single, chm(1) As Single
        ' ch(0) is the tight bound for the first pass in ElemFA and ch(1) the looser bound for the
        ' second pass. Example: s = 1.02 fails at level 0 (limit 1.001) but passes at level 1
        ' (limit 1.05).
        ch(0) = 1.001 : ch(1) = 1.05
        chm(0) = -0.001 : chm(1) = -0.05
        ic = 0
        Dim icsearch, kpass, kp As Integer
        Dim ra, rb As Single
        Dim xe1, xe2, ye1, ye2, ze1, ze2 As Single
        For k As Integer = 1 To 20
            kp = NNelemC(ie, k)
            XE(k) = Xdata(kp)
            YE(k) = Ydata(kp)
            ZE(k) = Zdata(kp)
            If k = 1 Then
                xe2 = XE(1) : xe1 = xe2
                ye2 = YE(1) : ye1 = ye2
                ze2 = ZE(1) : ze1 = ze2
            Else
                ' ElseIf is enough here, because a value below the current minimum cannot also be
                ' above the current maximum.
                If XE(k) < xe1 Then
                    xe1 = XE(k)
                ElseIf XE(k) > xe2 Then
                    xe2 = XE(k)
                End If
                If YE(k) < ye1 Then
                    ye1 = YE(k)
                ElseIf YE(k) > ye2 Then
                    ye2 = YE(k)
                End If
                If ZE(k) < ze1 Then
                    ze1 = ZE(k)
                ElseIf ZE(k) > ze2 Then
                    ze2 = ZE(k)
                End If
            End If
        Next k
        icsearch = 0
        ' The axes are tested in turn; y and z are checked only when the earlier axis passed.
        If xb < xe1 - EpsL Then
            icsearch = 1
        ElseIf xb > xe2 + EpsL Then
            icsearch = 1
        End If
        If icsearch = 0 Then
            If yb < ye1 - EpsL Then
                icsearch = 1
            ElseIf yb > ye2 + EpsL Then
                icsearch = 1
            End If
        End If
        If icsearch = 0 Then
            If zb < ze1 - EpsL Then
                icsearch = 1
            ElseIf zb > ze2 + EpsL Then
                icsearch = 1
            End If
        End If

        If icsearch = 0 Then
            s = 0.2
            t = 0.2
            u = 0.2
            KHSolver(kpass, 100, ra, rb, s, t, u, xb, yb, zb)
            If s > -ch(klevel) And s < ch(klevel) Then
                If t > -ch(klevel) And t < ch(klevel) Then
                    If u > -ch(klevel) And u < ch(klevel) Then ic = 1
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds the first solid element (KindEC 0) that contains point (xi, yi, zi), in two passes.
    ''' The tight tolerance runs over all elements first, and the loose one only if that found
    ''' nothing. So an element holding the point cleanly wins over a near miss with a lower index.
    ''' kelem is 0 when both passes fail; on success s, t and u hold the found element's local
    ''' coordinates.
    ''' </summary>
    Public Sub ElemFA(ByRef kelem As Integer, ByRef s As Single, ByRef t As Single, ByRef u As Single, xi As Single, yi As Single, zi As Single)
        Dim ic, klevel As Integer
        kelem = 0
        For k As Integer = 1 To 2
            If k = 1 Then
                klevel = 0
            Else
                klevel = 1
            End If
            For ke As Integer = 1 To NelemC
                If KindEC(ke) = 0 Then
                    ElemCheck(ic, ke, klevel, s, t, u, xi, yi, zi)
                    If ic > 0 Then
                        kelem = ke
                        Exit For
                    End If
                End If
            Next ke
            If kelem > 0 Then
                Exit For
            End If
        Next k
    End Sub
    ''' <summary>
    ''' Sets icc to 1 when elements ie and ib share a node at any odd position 1 to 7 or 13 to 19 of
    ''' their node lists, returning at the first match. With no shared node, icc is left as it came
    ''' in, so the caller must set it to 0 beforehand.
    ''' </summary>
    Public Sub ElemRelation(ByRef icc As Integer, ie As Integer, ib As Integer)
        Dim k, kk, npa As Integer
        For k = 1 To 7 Step 2
            npa = NNelemC(ie, k)
            For kk = 1 To 7 Step 2
                If npa = NNelemC(ib, kk) Then
                    icc = 1
                    Exit Sub
                End If
            Next kk
            For kk = 13 To 19 Step 2
                If npa = NNelemC(ib, kk) Then
                    icc = 1
                    Exit Sub
                End If
            Next kk
        Next k
        For k = 13 To 19 Step 2
            npa = NNelemC(ie, k)
            For kk = 1 To 7 Step 2
                If npa = NNelemC(ib, kk) Then
                    icc = 1
                    Exit Sub
                End If
            Next kk
            For kk = 13 To 19 Step 2
                If npa = NNelemC(ib, kk) Then
                    icc = 1
                    Exit Sub
                End If
            Next kk
        Next k
    End Sub
    ''' <summary>
    ''' Narrows the drawn set to the elements whose every node lies inside the mouse rectangle,
    ''' using screen coordinates xsb and ysb: 20 nodes for solid elements, 2 for the others.
    ''' Elements already hidden stay hidden. k1 and k2 return the lowest and highest selected
    ''' element numbers. If nothing is selected, k1 is 0 and the draw flags are restored from the
    ''' copy taken at the start.
    ''' </summary>
    Public Sub ElemSearch(ByRef k1 As Integer, ByRef k2 As Integer, ByRef xsb() As Single, ByRef ysb() As Single)
        Dim kk, ke, kp1, kdm, kpm As Integer
        Dim ks1, ks2 As Integer
        Dim dp1, dp2 As Single
        Dim kdrawe(NelemC) As Integer

        kk = 0
        For ke = 1 To NelemC
            kdrawe(ke) = KdrawElem(ke)
            If KdrawElem(ke) > 0 Then
                If KindEC(ke) = 0 Then
                    kdm = 20
                Else
                    kdm = 2
                End If
                For kp1 = 1 To kdm
                    kpm = NNelemC(ke, kp1)
                    ' The test needs Xmouse(1) ≤ x ≤ Xmouse(2) and Ymouse(2) ≤ y ≤ Ymouse(1).
                    ' Unlike DrawFocusRect, the corners must therefore already be in that order.
                    dp1 = xsb(kpm) - Xmouse(1)
                    dp2 = xsb(kpm) - Xmouse(2)
                    If dp1 >= 0.0 And dp2 <= 0.0 Then
                        dp1 = ysb(kpm) - Ymouse(2)
                        dp2 = ysb(kpm) - Ymouse(1)
                        If dp1 >= 0.0 And dp2 <= 0.0 Then
                            ' An element counts as selected only once its last node passes. The
                            ' first node outside sets its flag to 0 and ends its node loop.
                            If kp1 = kdm Then
                                KdrawElem(ke) = 1
                                If kk = 0 Then
                                    kk = 1
                                    ks1 = ke : ks2 = ke
                                Else
                                    ' Because ke only rises, the first selected element fixes ks1;
                                    ' later ones can only raise ks2.
                                    If ke < ks1 Then
                                        ks1 = ke
                                    ElseIf ke > ks2 Then
                                        ks2 = ke
                                    End If
                                End If
                            End If
                        Else
                            KdrawElem(ke) = 0
                            Exit For
                        End If
                    Else
                        KdrawElem(ke) = 0
                        Exit For
                    End If
                Next kp1
            End If
        Next ke
        k1 = ks1
        k2 = ks2
        ' ks1 is assigned only when something was selected, so a value of 0 here means an empty
        ' selection.
        If k1 = 0 Then
            For ke = 1 To NelemC
                KdrawElem(ke) = kdrawe(ke)
            Next ke
        End If
    End Sub
    ''' <summary>
    ''' Counts in nd the visible faces and line elements lying wholly inside the mouse rectangle,
    ''' marking each in KAppSide. Entries come from the draw list KEorder/KSorder of length NSdraw.
    ''' A positive side number names a face of a solid; it is checked through its eight SurfaceSet
    ''' nodes and skipped when KEInside marks it. Any other side number means a two-node element,
    ''' checked on its two nodes and recorded as side 1. The corner order is the same as in
    ''' ElemSearch.
    ''' </summary>
    Public Sub ElemSearch3(ByRef nd As Integer)
        Dim ke, kp, kw, ksf As Integer
        Dim dp1, dp2 As Single
        ' KAppSide is cleared first, so marks from an earlier rectangle do not carry over.
        For ke = 1 To NelemC
            For kw = 1 To 6
                KAppSide(ke, kw) = 0
            Next kw
        Next ke
        nd = 0

        For ks = 1 To NSdraw
            ke = KEorder(ks)
            ksf = KSorder(ks)
            If ksf > 0 Then
                If KEInside(ke, ksf) = 0 Then
                    Call SurfaceSet(ke, ksf, KsurfPoint)

                    For kw = 1 To 8
                        kp = KsurfPoint(kw)
                        dp1 = Xscreen(kp) - Xmouse(1)
                        dp2 = Xscreen(kp) - Xmouse(2)
                        If dp1 >= 0.0 And dp2 <= 0.0 Then
                            dp1 = Yscreen(kp) - Ymouse(2)
                            dp2 = Yscreen(kp) - Ymouse(1)
                            If dp1 >= 0.0 And dp2 <= 0.0 Then
                                If kw = 8 Then
                                    KAppSide(ke, ksf) = 1
                                    nd = nd + 1
                                End If
                            Else
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Next kw
                End If
            Else
                For kw = 1 To 2
                    kp = NNelemC(ke, kw)
                    dp1 = Xscreen(kp) - Xmouse(1)
                    dp2 = Xscreen(kp) - Xmouse(2)
                    If dp1 >= 0.0 And dp2 <= 0.0 Then
                        dp1 = Yscreen(kp) - Ymouse(2)
                        dp2 = Yscreen(kp) - Ymouse(1)
                        If dp1 >= 0.0 And dp2 <= 0.0 Then
                            If kw = 2 Then
                                KAppSide(ke, 1) = 1
                                nd = nd + 1
                            End If
                        Else
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next kw
            End If
        Next ks
    End Sub

    Private Sub ErrorDisp(kind As Integer, num As Integer, ByRef abuf() As String)
        Dim bcr, cc As String
        bcr = vbCrLf
        cc = ""
        For k As Integer = 1 To num
            cc &= abuf(k) & bcr
        Next k
        If kind > 0 Then cc &= "データチェックを打切りました！！"
        MsgBox(cc, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "データエラー")
    End Sub
    ''' <summary>
    ''' Marks -1 each face of a drawn solid element in k1 to k2 that points away from the eye. Faces
    ''' whose KSelem is not 0, such as the shared faces marked by InnerCheck2, are skipped. For each
    ''' face, the centre is the mean of the nodes at list positions 2, 4, 6 and 8. The normal is the
    ''' cross product of the vectors from that centre to the nodes at positions 2 and 4. Z is
    ''' shifted by -Eyeh, so the eye sits at (0, -Rlenmodel, 0) in these coordinates.
    ''' </summary>
    Public Sub EyeCheck(k1 As Integer, k2 As Integer, ByRef xmb() As Single, ByRef ymb() As Single, ByRef zmb() As Single)
        Dim xa(3) As Single
        Dim za(3) As Single
        Dim xmav(3) As Single, ymav(3) As Single
        Dim ya(3) As Single
        Dim k, kd, ks, ksp, klem, ksu, knum As Integer
        Dim pab, pbb, pcb, pvb, pwb, pyb, pzb As Single
        klem = 6
        ksu = 8
        knum = 4
        For kd = k1 To k2
            If KdrawElem(kd) > 0 Then
                If KindEC(kd) = 0 Then
                    For ks = 1 To klem
                        If KSelem(kd, ks) = 0 Then
                            Call SurfaceSet(kd, ks, KsurfPoint)
                            pwb = 0.0 : pyb = 0.0 : pzb = 0.0
                            For k = 2 To ksu Step 2
                                ksp = KsurfPoint(k)
                                pwb += xmb(ksp)
                                pyb += ymb(ksp)
                                pzb = pzb + zmb(ksp) - Eyeh
                                If k = 2 Then
                                    xa(2) = xmb(ksp)
                                    ya(2) = ymb(ksp)
                                    za(2) = zmb(ksp) - Eyeh
                                ElseIf k = 4 Then
                                    xa(3) = xmb(ksp)
                                    ya(3) = ymb(ksp)
                                    za(3) = zmb(ksp) - Eyeh
                                End If
                            Next k
                            xa(1) = pwb / knum
                            ya(1) = pyb / knum
                            za(1) = pzb / knum
                            pab = -xa(1)
                            pbb = -(Rlenmodel + ya(1))
                            pcb = -za(1)
                            pvb = Math.Sqrt(CDbl(pab * pab + pbb * pbb + pcb * pcb))
                            xmav(1) = pab / pvb
                            xmav(2) = pbb / pvb
                            xmav(3) = pcb / pvb
                            pab = (ya(2) - ya(1)) * (za(3) - za(1))
                            pab -= (za(2) - za(1)) * (ya(3) - ya(1))
                            pbb = (za(2) - za(1)) * (xa(3) - xa(1))
                            pbb -= (xa(2) - xa(1)) * (za(3) - za(1))
                            pcb = (xa(2) - xa(1)) * (ya(3) - ya(1))
                            pcb -= (ya(2) - ya(1)) * (xa(3) - xa(1))
                            pvb = Math.Sqrt(CDbl(pab * pab + pbb * pbb + pcb * pcb))
                            ymav(1) = pab / pvb
                            ymav(2) = pbb / pvb
                            ymav(3) = pcb / pvb
                            pab = 0.0
                            For k = 1 To 3
                                pab += xmav(k) * ymav(k)
                            Next k
                            ' The test is the dot product of the unit vector from the centre to
                            ' the eye with the unit normal. Zero counts as turned away, so a face
                            ' seen exactly edge-on is marked as well.
                            If pab <= 0.0 Then KSelem(kd, ks) = -1
                        End If
                    Next ks
                End If
            End If
        Next kd
    End Sub
    ''' <summary>
    ''' Merges force entries that name the same node in KPforceC. Each later duplicate is flagged in
    ''' ws and folded into the first entry. The list is then compacted in its original order, and
    ''' NforceC and Nforceb are set to the kept count, while nd returns the number removed. Example:
    ''' nodes 5, 7, 5 give nd 1 and the list 5, 7 with NforceC 2.
    ''' </summary>
    Public Sub FDatDupCheck(ByRef nd As Integer)
        Dim ws(NforceC) As Integer
        Dim k, ke, kp As Integer
        nd = 0
        For ke = 1 To NforceC - 1
            ' Flagged entries are never used as a base. No entry can be counted twice, because any
            ' entry sharing a node with a flagged one was flagged along with it.
            If ws(ke) = 0 Then
                For ks = ke + 1 To NforceC
                    If KPforceC(ke) = KPforceC(ks) Then
                        nd = nd + 1
                        ws(ks) = -1
                        For kp = 1 To 6
                            ' Only nonzero components are carried over, so a zero never
                            ' replaces the earlier one. Among several duplicates, the last
                            ' nonzero value wins.
                            If ForceC(ks, kp) <> 0.0 Then ForceC(ke, kp) = ForceC(ks, kp)
                        Next kp
                    End If
                Next ks
            End If
        Next ke
        If nd > 0 Then
            Dim kpfa(NforceC) As Integer
            Dim pfab(NforceC, 6) As Single
            For ke = 1 To NforceC
                kpfa(ke) = KPforceC(ke)
                For kk = 1 To 6
                    pfab(ke, kk) = ForceC(ke, kk)
                Next kk
            Next ke
            k = 0
            For ke = 1 To NforceC
                If ws(ke) = 0 Then
                    k += 1
                    KPforceC(k) = kpfa(ke)
                    For kk = 1 To 6
                        ForceC(k, kk) = pfab(ke, kk)
                    Next kk
                End If
            Next ke
            Nforceb = k : NforceC = k
        End If
    End Sub
    Public Sub FileName(fxx As String, ByRef fxb As String)
        Dim k As Integer
        ' The name is cut at the first dot of the file name, so "dir.1\model.v2.dat" gives "dir.1\model".
        k = InStr(Math.Max(InStrRev(fxx, "\"), InStrRev(fxx, "/")) + 1, fxx, ".")
        ' InStr returns 0 when no dot follows the last separator, and the whole name is then
        ' returned unchanged.
        If k > 0 Then
            fxb = Left(fxx, k - 1)
        Else
            fxb = fxx
        End If
    End Sub
    Public Function FreeMemoryGet() As Single
        Dim PerCnt As New Diagnostics.PerformanceCounter
        PerCnt.CategoryName = "Memory"
        PerCnt.CounterName = "Available KBytes"
        ' The counter reports kilobytes; the fallback divides bytes by 1024, so both sources give
        ' the same unit.
        FreeMemoryGet = PerCnt.NextValue
        ' Where the counter is missing (Mono) it gives 0: the free memory then comes from the VB runtime.
        If FreeMemoryGet <= 0 Then FreeMemoryGet = New Devices.ComputerInfo().AvailablePhysicalMemory / 1024
        PerCnt.Dispose()
        PerCnt = Nothing
    End Function
    ''' <summary>
    ''' Returns point numg of a 14-point rule as local coordinates s, t, u and weight w. The points
    ''' fall into three groups of 4, 4 and 6; each group shares one weight, and its coordinates are
    ''' permutations of two values. The weights sum to 1: 4 × 0.11268793 + 4 × 0.07349304 + 6 ×
    ''' 0.04254602 ≈ 1.0000. A numg outside 1 to 14 leaves all four outputs unchanged.
    ''' </summary>
    Public Sub GausSet(numg As Integer, ByRef s As Single, ByRef t As Single, ByRef u As Single, ByRef w As Single)
        Select Case numg
            Case 1
                s = 0.3108859 : t = s : u = s : w = 0.11268793
            Case 2
                s = 0.06734224 : t = 0.3108859 : u = t : w = 0.11268793
            Case 3
                s = 0.3108859 : t = 0.06734224 : u = s : w = 0.11268793
            Case 4
                s = 0.3108859 : t = s : u = 0.06734224 : w = 0.11268793
            Case 5
                s = 0.0927353 : t = s : u = s : w = 0.07349304
            Case 6
                s = 0.72179425 : t = 0.0927353 : u = t : w = 0.07349304
            Case 7
                s = 0.0927353 : t = 0.72179425 : u = s : w = 0.07349304
            Case 8
                s = 0.0927353 : t = s : u = 0.72179425 : w = 0.07349304
            Case 9
                s = 0.4544963 : t = 0.0455037 : u = t : w = 0.04254602
            Case 10
                s = 0.0455037 : t = 0.4544963 : u = s : w = 0.04254602
            Case 11
                s = 0.0455037 : t = s : u = 0.4544963 : w = 0.04254602
            Case 12
                s = 0.4544963 : t = s : u = 0.0455037 : w = 0.04254602
            Case 13
                s = 0.4544963 : t = 0.0455037 : u = s : w = 0.04254602
            Case 14
                s = 0.0455037 : t = 0.4544963 : u = t : w = 0.04254602
        End Select
    End Sub
    ''' <summary>
    ''' Merges entries whose ordered node pair in KPsurfC columns 1 and 2 matches, so (3, 8) and (8,
    ''' 3) stay distinct. Unlike FDatDupCheck, all three PsurfC values of a later duplicate
    ''' overwrite those of the first entry, zeros included, so the last duplicate wins outright. The
    ''' list is then compacted, NsurfC and Nsurfb are set to the kept count, and nd returns the
    ''' number removed.
    ''' </summary>
    Public Sub HDatDupCheck(ByRef nd As Integer)
        Dim ws(NsurfC) As Integer
        Dim k As Integer
        nd = 0
        For ke As Integer = 1 To NsurfC - 1
            If ws(ke) = 0 Then
                For ks As Integer = ke + 1 To NsurfC
                    If KPsurfC(ke, 1) = KPsurfC(ks, 1) Then
                        If KPsurfC(ke, 2) = KPsurfC(ks, 2) Then
                            nd = nd + 1
                            ws(ks) = -1
                            For kk As Integer = 1 To 3
                                PsurfC(ke, kk) = PsurfC(ks, kk)
                            Next kk
                        End If
                    End If
                Next ks
            End If
        Next ke
        If nd > 0 Then
            Dim kpsurf(NsurfC, 2) As Integer, psurf(NsurfC, 3) As Single
            For ks As Integer = 1 To NsurfC
                For kp As Integer = 1 To 2
                    kpsurf(ks, kp) = KPsurfC(ks, kp)
                Next kp
                For kp As Integer = 1 To 3
                    psurf(ks, kp) = PsurfC(ks, kp)
                Next kp
            Next ks
            k = 0
            For ks As Integer = 1 To NsurfC
                If ws(ks) = 0 Then
                    k += 1
                    For kp As Integer = 1 To 2
                        KPsurfC(k, kp) = kpsurf(ks, kp)
                    Next kp
                    For kp As Integer = 1 To 3
                        PsurfC(k, kp) = psurf(ks, kp)
                    Next kp
                End If
            Next ks
            Nsurfb = k : NsurfC = k
        End If
    End Sub
    ''' <summary>
    ''' Finds faces shared by two drawn solid elements in k1 to k2 and marks them inner. Both faces
    ''' get KSelem = 1, and the four lines KSideLine lists for each face get KinnerLine = 1. KSelem
    ''' and KinnerLine are recreated empty on every call, which also wipes EyeCheck's -1 marks, so
    ''' this must run before EyeCheck. KsideNo keeps a face that has already matched from being
    ''' searched again.
    ''' </summary>
    Public Sub InnerCheck2(k1 As Integer, k2 As Integer)
        Dim ksch(2 * 4) As Integer
        Dim ke, ks, kp, ksb, kpb, kpc, kpd, kk, pp As Integer
        Dim klem, knuma, kdlcnt As Integer
        klem = 6 : knuma = 4 : kdlcnt = 2 * 4 - 1
        ReDim KinnerLine(12 * NelemC)
        Dim KsideNo(NelemC, klem) As Integer
        ReDim KSelem(NelemC, klem)

        For ke = k1 To k2 - 1
            If KdrawElem(ke) > 0 Then
                If KindEC(ke) = 0 Then
                    For ks = 1 To klem
                        If ks = 1 Then kk = 0
                        If KsideNo(ke, ks) = 0 Then
                            Call SurfaceSet(ke, ks, KsurfPoint)
                            kpb = 0
                            For kb = ke + 1 To k2
                                If KdrawElem(kb) > 0 And KindEC(kb) = 0 Then
                                    ' ElemRelation is called only while kk is 0. Once it finds a
                                    ' node shared with ke, the faces of kb are compared. kk goes
                                    ' back to 0 at the first face of ke and after any element that
                                    ' is hidden or not solid.
                                    If kk = 0 Then Call ElemRelation(kk, ke, kb)
                                    If kk > 0 Then
                                        For ksb = 1 To klem
                                            If KsideNo(kb, ksb) = 0 Then
                                                Call SurfaceSet(kb, ksb, ksch)
                                                ' Only positions 1, 3, 5 and 7 of each face's node
                                                ' list take part. The first node of the ke face is
                                                ' looked up in the kb face, and the other nodes of
                                                ' the ke face must then appear walking backwards
                                                ' around the kb face. Example: a ke face A, B, C, D
                                                ' and a kb face B, A, D, C put A at kp 3, then pp
                                                ' runs 1, 7, 5 and finds B, C, D.
                                                kpc = KsurfPoint(1)
                                                kpd = 0
                                                For kp = 1 To kdlcnt Step 2
                                                    If kpc = ksch(kp) Then
                                                        pp = kp
                                                        For pk = 3 To kdlcnt Step 2
                                                            pp -= 2
                                                            If pp < 1 Then pp = kdlcnt
                                                            If KsurfPoint(pk) <> ksch(pp) Then
                                                                kpd = 1
                                                                Exit For
                                                            End If
                                                        Next pk
                                                        If kpd = 0 Then
                                                            kpb = 1
                                                            KSelem(ke, ks) = 1
                                                            KSelem(kb, ksb) = 1
                                                            KsideNo(ke, ks) = 1
                                                            KsideNo(kb, ksb) = 1
                                                            For pk = 1 To knuma
                                                                pp = KSideLine(ke, ks, pk)
                                                                KinnerLine(pp) = 1
                                                                pp = KSideLine(kb, ksb, pk)
                                                                KinnerLine(pp) = 1
                                                            Next pk
                                                        End If
                                                        ' Once that first node is found, this kb face is
                                                        ' finished whether or not the order matched; on a
                                                        ' mismatch the next face of kb is tried.
                                                        Exit For
                                                    End If
                                                Next kp
                                                If kpb = 1 Then Exit For
                                            End If
                                        Next ksb
                                    End If
                                    ' The first match ends the search over later elements for this
                                    ' face of ke.
                                    If kpb = 1 Then Exit For
                                Else
                                    kk = 0
                                End If
                            Next kb
                        End If
                    Next ks
                End If
            End If
        Next ke
    End Sub
    ''' <summary>
    ''' Builds the Jacobian RJmat at one point of element ie from the 20 node coordinates in XE, YE
    ''' and ZE and the local derivatives Ds, Dt and Du, which must already hold values for that
    ''' point. RinvJ receives the adjugate and dj the determinant, expanded along the first row. Dx,
    ''' Dy and Dz receive adjugate times local derivatives divided by dj. With kgaus above 0, the
    ''' point's global position is also stored in XG, YG and ZG at index numg, using Shape.
    ''' </summary>
    Public Sub JacobElem(ie As Integer, kgaus As Integer, numg As Integer, ByRef dj As Double)
        Dim s, d As Double
        For i As Integer = 1 To 3 Step 1
            For j As Integer = 1 To 3
                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0
            Next j
        Next i

        If kgaus > 0 Then
            XG(numg) = 0.0 : YG(numg) = 0.0 : ZG(numg) = 0.0
            For k As Integer = 1 To 20
                XG(numg) += XE(k) * Shape(k)
                YG(numg) += YE(k) * Shape(k)
                ZG(numg) += ZE(k) * Shape(k)
            Next k
        End If
        For k As Integer = 1 To 20
            For j As Integer = 1 To 3
                Select Case j
                    Case 1
                        d = XE(k)
                    Case 2
                        d = YE(k)
                    Case 3
                        d = ZE(k)
                End Select
                RJmat(1, j) += Ds(k) * d
                RJmat(2, j) += Dt(k) * d
                RJmat(3, j) += Du(k) * d
            Next j
        Next k
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)
        s = RJmat(1, 1) * RinvJ(1, 1) + RJmat(1, 2) * RinvJ(2, 1)
        dj = s + RJmat(1, 3) * RinvJ(3, 1)

        ' A determinant of zero or less shows a message naming the element and point, saying the
        ' Jacobian volume is negative or zero. End then stops the whole program.
        If dj <= 0.0 Then
            MsgBox("要素" & LTrim(Str(ie)) & "（ガウス点" & LTrim(Str(numg)) & "）でヤコビアン体積が負か０になりました。", MsgBoxStyle.OkOnly, "計算実行エラー")
            End
        End If
        For j As Integer = 1 To 20
            For i As Integer = 1 To 3
                ' Example: with RJmat = 2I, RinvJ is 4I and dj is 8, so Dx(j) = 4·Ds(j)/8 =
                ' Ds(j)/2.
                s = RinvJ(i, 1) * Ds(j) + RinvJ(i, 2) * Dt(j)
                s = (s + RinvJ(i, 3) * Du(j)) / dj

                Select Case i
                    Case 1
                        Dx(j) = s
                    Case 2
                        Dy(j) = s
                    Case 3
                        Dz(j) = s
                End Select
            Next i
        Next j
    End Sub
    ''' <summary>
    ''' Works like JacobElem but sums over only the eight nodes named by knode(1) to knode(8), which
    ''' index into the 20-entry XE, YE, ZE, Ds, Dt and Du. It leaves the Jacobian in RJmat and its
    ''' adjugate in RinvJ; it computes neither a determinant nor global derivatives, so dj keeps the
    ''' value passed in.
    ''' </summary>
    Public Sub JacobElem2(ie As Integer, numg As Integer, ByRef dj As Double, knode() As Integer)
        Dim d As Double
        Dim kload As Integer
        For i As Integer = 1 To 3 Step 1
            For j As Integer = 1 To 3
                RinvJ(i, j) = 0.0
                RJmat(i, j) = 0.0
            Next j
        Next i

        ' Nodes not listed in knode add nothing, so the result is the Jacobian of the eight listed
        ' nodes alone.
        For k As Integer = 1 To 8
            kload = knode(k)
            For j As Integer = 1 To 3
                Select Case j
                    Case 1
                        d = XE(kload)
                    Case 2
                        d = YE(kload)
                    Case 3
                        d = ZE(kload)
                End Select
                RJmat(1, j) += Ds(kload) * d
                RJmat(2, j) += Dt(kload) * d
                RJmat(3, j) += Du(kload) * d
            Next j
        Next k
        RinvJ(1, 1) = RJmat(2, 2) * RJmat(3, 3) - RJmat(2, 3) * RJmat(3, 2)
        RinvJ(1, 2) = RJmat(1, 3) * RJmat(3, 2) - RJmat(1, 2) * RJmat(3, 3)
        RinvJ(1, 3) = RJmat(1, 2) * RJmat(2, 3) - RJmat(1, 3) * RJmat(2, 2)
        RinvJ(2, 1) = RJmat(2, 3) * RJmat(3, 1) - RJmat(2, 1) * RJmat(3, 3)
        RinvJ(2, 2) = RJmat(1, 1) * RJmat(3, 3) - RJmat(1, 3) * RJmat(3, 1)
        RinvJ(2, 3) = RJmat(1, 3) * RJmat(2, 1) - RJmat(1, 1) * RJmat(2, 3)
        RinvJ(3, 1) = RJmat(2, 1) * RJmat(3, 2) - RJmat(2, 2) * RJmat(3, 1)
        RinvJ(3, 2) = RJmat(1, 2) * RJmat(3, 1) - RJmat(1, 1) * RJmat(3, 2)
        RinvJ(3, 3) = RJmat(1, 1) * RJmat(2, 2) - RJmat(1, 2) * RJmat(2, 1)

    End Sub


End Module
