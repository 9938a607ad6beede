Partial Module CompFEM3Com

    ''' <summary>
    ''' Deletes the Ndel elements marked Kdel(i) = 1. The other elements and the nodes they still
    ''' use close up in their old order, and every restraint, load and spring that named a deleted
    ''' element or node goes with it. Coordinate-position loads name neither and stay. Rows close
    ''' up in place, so the arrays keep their old length beyond the new counts.
    ''' </summary>
    Public Sub ElemDelete()
        Dim i, j, k, n As Integer
        ' Knew and Nnew hold the new element and node numbers; 0 means deleted. The unused node
        ' slots of a bar element hold 0, so Nnew(0) is put back to 0 and they stay 0.
        Dim Knew(NelemC), Nnew(NpointC) As Integer
        n = 0
        For i = 1 To NelemC
            If Kdel(i) = 0 Then
                n = n + 1
                Knew(i) = n
                For j = 1 To 20
                    Nnew(NNelemC(i, j)) = 1
                Next j
            End If
        Next i
        Nnew(0) = 0
        k = 0
        For i = 1 To NpointC
            If Nnew(i) > 0 Then
                k = k + 1
                Nnew(i) = k
                Xdata(k) = Xdata(i) : Ydata(k) = Ydata(i) : Zdata(k) = Zdata(i)
            End If
        Next i
        NpointC = k
        For i = 1 To NelemC
            k = Knew(i)
            If k > 0 Then
                KindEC(k) = KindEC(i) : NumMatC(k) = NumMatC(i) : AngleYBarC(k) = AngleYBarC(i)
                For j = 1 To 20
                    NNelemC(k, j) = Nnew(NNelemC(i, j))
                Next j
                For j = 1 To 3
                    CosYBar(k, j) = CosYBar(i, j)
                Next j
            End If
        Next i
        NelemC = n
        '節点拘束
        k = 0
        For i = 1 To NboundPC
            If Nnew(NrestPC(i)) > 0 Then
                k = k + 1
                NrestPC(k) = Nnew(NrestPC(i))
                For j = 1 To 6
                    JdirectPC(k, j) = JdirectPC(i, j) : VdirectPC(k, j) = VdirectPC(i, j)
                Next j
            End If
        Next i
        NboundPC = k : NboundPb = k
        '面拘束
        k = 0
        For i = 1 To NboundSC
            If Knew(KBsurfC(i, 1)) > 0 Then
                k = k + 1
                KBsurfC(k, 1) = Knew(KBsurfC(i, 1)) : KBsurfC(k, 2) = KBsurfC(i, 2)
                For j = 1 To 3
                    JdirectSC(k, j) = JdirectSC(i, j) : VdirectSC(k, j) = VdirectSC(i, j)
                Next j
            End If
        Next i
        NboundSC = k : NboundSb = k
        '節点荷重
        k = 0
        For i = 1 To NforceC
            If Nnew(KPforceC(i)) > 0 Then
                k = k + 1
                KPforceC(k) = Nnew(KPforceC(i))
                For j = 1 To 6
                    ForceC(k, j) = ForceC(i, j)
                Next j
            End If
        Next i
        NforceC = k : Nforceb = k
        '表面分布荷重
        k = 0
        For i = 1 To NsurfC
            If Knew(KPsurfC(i, 1)) > 0 Then
                k = k + 1
                KPsurfC(k, 1) = Knew(KPsurfC(i, 1)) : KPsurfC(k, 2) = KPsurfC(i, 2)
                For j = 1 To 3
                    PsurfC(k, j) = PsurfC(i, j)
                Next j
            End If
        Next i
        NsurfC = k : Nsurfb = k
        'バネ支持（節点番号2が0以下なら2つめの節点なし）
        k = 0
        For i = 1 To NspringC
            n = KPspringC(i, 2)
            If n > 0 Then n = Nnew(n)
            If Nnew(KPspringC(i, 1)) > 0 And (n > 0 Or KPspringC(i, 2) <= 0) Then
                k = k + 1
                KPspringC(k, 1) = Nnew(KPspringC(i, 1)) : KPspringC(k, 2) = n
                For j = 1 To 3
                    CspringC(k, j) = CspringC(i, j) : FspringC(k, j) = FspringC(i, j)
                Next j
            End If
        Next i
        NspringC = k : Nspringb = k
    End Sub

End Module
