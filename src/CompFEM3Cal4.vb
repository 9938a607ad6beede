Imports System.IO

Public Class CompFEM3Cal4

    ''' <summary>
    ''' Result file writer. ResFile1U opens it on path Fy, and ResFile2 to ResFile4, StressOut,
    ''' ForceCalc, ForceOut and BForceCalc write through it. The Load handler closes it when the run
    ''' finishes or when the form has already been disposed.
    ''' </summary>
    Dim SwK As StreamWriter
    '
    Dim Nbound, NBvar, Neff, NxF As Integer
    ''' <summary>
    ''' Progress-bar end values, set to 0 and 100 by the Load handler; progress is a blend of the
    ''' two divided by Fw2.
    ''' </summary>
    Dim Fw1, Fw2 As Single
    ''' <summary>
    ''' Nrest, Jdirect and Vdirect form the merged restraint table, sorted by node number;
    ''' Jdirect(n, d) nonzero marks direction d as held. KBfix lists one global variable index per
    ''' held direction, in order of compact node position. Nw counts how many solid elements added
    ''' to each compact node's stress sum.
    ''' </summary>
    Dim Jdirect(,), KBfix(), Nrest(), Nw() As Integer
    ''' <summary>
    ''' Node numbers where the DispMax and StMax extremes occur, using indices 1 to 6 and 1 to 10. A
    ''' zero in KStMax(7) means no stress line has been recorded yet.
    ''' </summary>
    Dim KDispMax(6), KStMax(10) As Integer
    ''' <summary>
    ''' Element and node numbers for the member extremes that FMaxMin tracks, indexed 0 to 10 like
    ''' the summary rows in ResFile4; ForceCalc allocates them.
    ''' </summary>
    Dim KEfmax(), KEfmin(), KPfmax(), KPfmin() As Integer
    ''' <summary>
    ''' B is the 6×60 strain-displacement matrix at the current Gauss point, D the 6×6 isotropic
    ''' elasticity matrix (rebuilt only when the material changes), and Db their product D·B.
    ''' </summary>
    Dim B(,), D(,), Db(,) As Double
    ''' <summary>
    ''' Signed extremes: DispMax keeps the signed value of largest magnitude per displacement
    ''' component. StMax does the same per stress item, except σmax and σmin, which keep the true
    ''' maximum and minimum.
    ''' </summary>
    Dim DispMax(6), StMax(10) As Single
    ''' <summary>
    ''' Eu is the 60-term displacement vector of the current solid element, set by StressCalc before
    ''' CoeffMatrix reads it. Sgaus holds six stresses at each of up to 27 Gauss points, and Spoint
    ''' the six stresses extrapolated to each of the 20 nodes.
    ''' </summary>
    Dim Eu(), Sgaus(,), Spoint(,) As Double
    ''' <summary>
    ''' Tk is the band matrix in upper storage: Tk(i, j) holds row i, column i + j − 1, with j = 1
    ''' the diagonal, and its rows are window-local when the band is split. Tp sums nodal stresses
    ''' per compact node. Ua holds the pivot row divided by the pivot during elimination. VBfix is
    ''' the prescribed value for each KBfix entry. VBmat saves, per held direction, the band row
    ''' that the split solve replaces with an identity row.
    ''' </summary>
    Dim Tp(,), Tk(,), Ua(), VBfix(), VBmat(,) As Double
    ''' <summary>
    ''' Prescribed value per merged restraint record and direction, read only where the matching
    ''' Jdirect entry is nonzero.
    ''' </summary>
    Dim Vdirect(,) As Double
    ''' <summary>
    ''' Signed largest and smallest member results, indexed like KEfmax and KEfmin.
    ''' </summary>
    Dim Zfmax(), Zfmin() As Single

    ''' <summary>
    ''' Extrapolation matrix filled by TrSet in StressCalc: row n times the 27 Gauss-point stresses
    ''' in Sgaus gives the stresses at element node n.
    ''' </summary>
    Dim Tr(20, 27) As Single

    ''' <summary>
    ''' InitializeComponent must run before the Load handler touches PictureBox1, PictureBox2,
    ''' ProgressBar1 or the labels.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        '　フォーム構造を構成しているコンポーネントを初期化します。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Computes the reaction at each restrained node. For every element containing the node, it
    ''' rebuilds the element stiffness, multiplies it by the element's solved displacements, and
    ''' sums the rows belonging to that node over all such elements. Directions not held in Jdirect
    ''' are printed as zero. An element matrix is rebuilt once for every restrained node it touches,
    ''' so the work grows with Nbound times NelemC.
    ''' </summary>
    Private Sub BForceCalc()
        Dim CbuK As String
        Dim I, L, M, N, E, Ne, K, II, JJ, KK, MS, NS, [IS], KM As Integer
        Dim NSUM As Single
        Dim EE, RNU As Double
        Dim Ebuf(6), BuK(60), Zbuf(60) As Single

        SwK.WriteLine(DotLine)
        SwK.WriteLine("＊＊ 拘束境界の節点反力 ＊＊")
        CbuK = "＜節点番号、Ｆx、Ｆy、Ｆz、Ｍx、Ｍy、Ｍz＞"
        SwK.WriteLine(CbuK)
        '
        KK = 0
        ' The outer loop runs over the merged restraint records, each of which has a distinct
        ' node, in ascending node order.
        For L = 1 To Nbound
            For I = 1 To 6
                Ebuf(I) = 0
            Next
            E = Nrest(L)
            ' NS nodes, MS variables per node, IS = NS × MS matrix size: solid 20 × 3 = 60, truss
            ' 2 × 3 = 6, other members 2 × 6 = 12.
            For N = 1 To NelemC
                Select Case KindEC(N)
                    Case 0
                        NS = 20
                        MS = 3
                        [IS] = 60
                    Case 1
                        NS = 2
                        MS = 3
                        [IS] = 6
                    Case Else
                        NS = 2
                        MS = 6
                        [IS] = 12
                End Select

                ' JJ becomes the position of node E in this element's node list, or stays 0 when
                ' the element does not contain it.
                JJ = 0
                For I = 1 To NS
                    If NNelemC(N, I) = E Then JJ = I : Exit For
                Next
                If JJ > 0 Then
                    II = 0
                    For K = 1 To NS
                        Ne = NNelemC(N, K)
                        I = NvarPSum(Kcomp(Ne) - 1)
                        For M = 1 To MS
                            II = II + 1
                            KK = Lcomp(I + M)
                            If KK > 0 Then Zbuf(II) = Tf(KK) Else Zbuf(II) = 0
                        Next
                    Next
                    ' CoeffMatrix2 fills only the upper triangle, so it is mirrored into the lower
                    ' half before the full product Ek·u. Member matrices from ElemMatrixBar2 are
                    ' already full.
                    If KindEC(N) = 0 Then
                        ' KM starts at 0 and carries the material number last loaded into D across
                        ' calls, so D is rebuilt only when the material changes.
                        ElemMatrix2(N, KM, EE, RNU, Zbuf)
                        For I = 2 To 60
                            For K = 1 To I - 1
                                Ek(I, K) = Ek(K, I)
                            Next K
                        Next I
                    Else
                        ElemMatrixBar2(N)
                    End If
                    ' BuK is the element's nodal force vector Ek·u in global directions.
                    For I = 1 To [IS]
                        NSUM = 0
                        For K = 1 To [IS]
                            NSUM = NSUM + Ek(I, K) * Zbuf(K)
                        Next
                        BuK(I) = NSUM
                    Next
                    ' Offset of node JJ's rows in BuK; for example, JJ = 3 with MS = 3 takes rows
                    ' 7 to 9.
                    K = MS * (JJ - 1)
                    For I = 1 To MS
                        K = K + 1
                        Ebuf(I) = Ebuf(I) + BuK(K)
                    Next I
                End If
            Next N

            ' Components not held at this node are zeroed before printing.
            CbuK = Str(E)
            For I = 1 To 6
                If Jdirect(L, I) = 0 Then Ebuf(I) = 0
                CbuK = CbuK + ",  " + Str(Ebuf(I))
            Next I
            SwK.WriteLine(CbuK)
        Next L
        '
    End Sub
    ''' <summary>
    ''' Builds B from Dx, Dy, Dz as the latest ShapeFunc and JacobElem calls leave them. Rows 1–3
    ''' are the normal strains and rows 4–6 the engineering shears γxy, γyz, γzx. Columns 3(M − 1) +
    ''' 1 to + 3 are u, v, w of node M, the order NPrefer and Eu use. The matrix is cleared first
    ''' because only nine entries per node are written.
    ''' </summary>
    Private Sub BMatrix()
        Dim I, N, M As Integer
        '
        For I = 1 To 6
            For N = 1 To 60
                B(I, N) = 0
            Next
        Next
        '
        For M = 1 To 20
            N = 3 * (M - 1)
            B(1, N + 1) = Dx(M)
            B(2, N + 2) = Dy(M)
            B(3, N + 3) = Dz(M)
            B(4, N + 1) = Dy(M)
            B(4, N + 2) = Dx(M)
            B(5, N + 2) = Dz(M)
            B(5, N + 3) = Dy(M)
            B(6, N + 1) = Dz(M)
            B(6, N + 3) = Dx(M)
        Next
        '
    End Sub
    ''' <summary>
    ''' Integrates one solid element over the Gauss grid. At each point it forms B and Db = D·B.
    ''' With istage = 0 it adds Bᵀ·Db times det J and the three weights into the upper triangle of
    ''' Ek, which ElemMatrix has cleared. With istage &gt; 0 it stores the point stresses Db·Eu in
    ''' Sgaus instead. D must be set before the call, and Eu too for the stress pass.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal ie As Integer, ByVal istage As Integer)
        Dim I, E, K, N, M, L, Ne, [Me], Le As Integer
        Dim Idata As Integer = 0
        Dim Det, Alpha, Ra, Rb, Rc As Double
        '
        For L = 1 To Ngaus
            Rc = PosGaus(L)
            For [Me] = 1 To Ngaus
                Rb = PosGaus([Me])
                For Ne = 1 To Ngaus
                    ' Idata numbers the points with the last coordinate passed to ShapeFunc
                    ' varying fastest. Sgaus rows follow this numbering, and StressCalc multiplies
                    ' Tr into them by the same index.
                    Idata = Idata + 1
                    Ra = PosGaus(Ne)
                    ShapeFunc(1, Rc, Rb, Ra)
                    JacobElem(ie, 0, Idata, Det)
                    ' Point weight: det J times the three one-dimensional weights. At the centre
                    ' point of the three-point rule this is det J × 0.8888889³ ≈ 0.702 det J.
                    Alpha = Det * WeightG(L) * WeightG([Me]) * WeightG(Ne)
                    BMatrix()
                    For N = 1 To 6
                        For M = 1 To 60
                            Db(N, M) = 0
                            For I = 1 To 6
                                Db(N, M) = Db(N, M) + D(N, I) * B(I, M)
                            Next
                        Next
                        ' In the stress pass, each stress row is taken as soon as that row of Db
                        ' is complete.
                        If istage > 0 Then
                            Sgaus(Idata, N) = 0
                            Le = 0
                            For I = 1 To 20
                                For E = 1 To 3
                                    Le = Le + 1
                                    Sgaus(Idata, N) = Sgaus(Idata, N) + Db(N, Le) * Eu(Le)
                                Next
                            Next
                        End If
                    Next
                    If istage = 0 Then
                        For M = 1 To 60
                            ' Only K ≥ M is accumulated. Store reads just this half, and
                            ' BForceCalc mirrors it when it needs the full matrix.
                            For K = M To 60
                                For N = 1 To 6
                                    Ek(M, K) = Ek(M, K) + B(N, M) * Db(N, K) * Alpha
                                Next
                            Next
                        Next
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Stiffness-only form of CoeffMatrix used by the reaction pass: the same point loop and
    ''' upper-triangle accumulation into Ek, with no stress branch.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal ie As Integer)
        Dim I, K, N, M, L, Ne, [Me] As Integer
        Dim Idata As Integer = 0
        Dim Det, Alpha, Ra, Rb, Rc As Double
        '
        For L = 1 To Ngaus
            Rc = PosGaus(L)
            For [Me] = 1 To Ngaus
                Rb = PosGaus([Me])
                For Ne = 1 To Ngaus
                    Idata = Idata + 1
                    Ra = PosGaus(Ne)
                    ShapeFunc(1, Rc, Rb, Ra)
                    JacobElem(ie, 0, Idata, Det)
                    Alpha = Det * WeightG(L) * WeightG([Me]) * WeightG(Ne)
                    BMatrix()
                    For N = 1 To 6
                        For M = 1 To 60
                            Db(N, M) = 0
                            For I = 1 To 6
                                Db(N, M) = Db(N, M) + D(N, I) * B(I, M)
                            Next
                        Next
                    Next
                    For M = 1 To 60
                        For K = M To 60
                            For N = 1 To 6
                                Ek(M, K) = Ek(M, K) + B(N, M) * Db(N, K) * Alpha
                            Next
                        Next
                    Next
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds the member stiffness for kind 1 (truss, axial only, 6 variables) and kind 2 (beam
    ''' with both ends fully connected, 12 variables) in local axes. It uses material columns 1, 2,
    ''' 4, 5, 6 and 7 (EE, ANU, AREA, AXIY, AXIZ, XJp). Ekb = k·Trans turns global end displacements
    ''' into local end forces, which ForceCalc uses. With istage = 0, Ek is then overwritten by
    ''' Transᵀ·Ekb, the global stiffness. ElemMatrixBar must clear Ek and Trans first.
    ''' </summary>
    Private Sub CoeffMatrixBar(ByVal istage As Integer, ByVal ie As Integer)
        Dim I, J, K, N As Integer
        Dim NvarB As Integer = 0
        Dim Dens, EE, ANU, AREA, AXIY, AXIZ, XJp As Double
        Dim EG, Rlen, Rlen2, Rlen3 As Double
        Dim Ra, Rb, Rc, Rd, Alpha, BETA, Ry, Rz As Double
        Dim buk As Double

        N = NumMatC(ie)
        EE = DataMatC(N, 1)
        ANU = DataMatC(N, 2)
        Dens = DataMatC(N, 3)
        AREA = DataMatC(N, 4)
        AXIY = DataMatC(N, 5)
        AXIZ = DataMatC(N, 6)
        XJp = DataMatC(N, 7)

        ' Shear modulus G = E / (2(1 + ν)); for example, E = 205000 and ν = 0.3 give about 78846.
        EG = EE / (2 * (1 + ANU))
        Rlen = RlenBar(ie)
        Rlen2 = Rlen * Rlen
        Rlen3 = Rlen * Rlen2
        ' Stiffness terms, with L the member length: Ra = EA/L for axial. Rb and Rc are 12EIz/L³
        ' and 6EIz/L² for bending in the local x-y plane, and Rd and Alpha the same with Iy for
        ' the x-z plane. BETA = GJ/L is torsion, and Ry, Rz = 4EI/L. The far-end rotation term
        ' 2EI/L appears below as 0.5·Ry and 0.5·Rz.
        Ra = EE * AREA / Rlen
        Rb = 12 * EE * AXIZ / Rlen3
        Rc = 6 * EE * AXIZ / Rlen2
        Rd = 12 * EE * AXIY / Rlen3
        Alpha = 6 * EE * AXIY / Rlen2
        BETA = EG * XJp / Rlen
        Ry = 4 * EE * AXIY / Rlen
        Rz = 4 * EE * AXIZ / Rlen

        Select Case KindEC(ie)
            Case 1
                ' Truss variables are u, v, w at each end. Only the axial pair (1 and 4) gets
                ' stiffness; every other entry stays zero from ElemMatrixBar.
                NvarB = 6
                Ek(1, 1) = Ra
                Ek(1, 4) = -Ra
                Ek(4, 1) = -Ra
                Ek(4, 4) = Ra

            Case 2
                ' Variable order per end is u, v, w, θx, θy, θz, with rows 7–12 for end 2. v
                ' couples with θz through positive Rc, and w with θy through negative Alpha,
                ' following the right-hand rotation sense.
                NvarB = 12
                Ek(1, 1) = Ra
                Ek(1, 7) = -Ra
                Ek(7, 1) = -Ra
                Ek(2, 2) = Rb
                Ek(2, 6) = Rc
                Ek(6, 2) = Rc
                Ek(2, 8) = -Rb
                Ek(8, 2) = -Rb
                Ek(2, 12) = Rc
                Ek(12, 2) = Rc
                Ek(3, 3) = Rd
                Ek(3, 5) = -Alpha
                Ek(5, 3) = -Alpha
                Ek(3, 9) = -Rd
                Ek(9, 3) = -Rd
                Ek(3, 11) = -Alpha
                Ek(11, 3) = -Alpha
                Ek(4, 4) = BETA
                Ek(4, 10) = -BETA
                Ek(10, 4) = -BETA
                Ek(5, 5) = Ry
                Ek(5, 9) = Alpha
                Ek(9, 5) = Alpha
                Ek(5, 11) = 0.5 * Ry
                Ek(11, 5) = 0.5 * Ry
                Ek(6, 6) = Rz
                Ek(6, 8) = -Rc
                Ek(8, 6) = -Rc
                Ek(6, 12) = 0.5 * Rz
                Ek(12, 6) = 0.5 * Rz
                Ek(7, 7) = Ra
                Ek(8, 8) = Rb
                Ek(8, 12) = -Rc
                Ek(12, 8) = -Rc
                Ek(9, 9) = Rd
                Ek(9, 11) = Alpha
                Ek(11, 9) = Alpha
                Ek(10, 10) = BETA
                Ek(11, 11) = Ry
                Ek(12, 12) = Rz

        End Select

        ' Ekb(I, J) is the sum of k(I, K)·Trans(K, J) over NvarB variables; a truss uses only the
        ' 6×6 corner of Trans.
        For I = 1 To NvarB
            For J = 1 To NvarB
                buk = 0
                For K = 1 To NvarB
                    buk = buk + Ek(I, K) * Trans(K, J)
                Next
                Ekb(I, J) = buk
            Next
        Next

        ' Global stiffness Transᵀ·k·Trans, written back into Ek in full so both halves hold
        ' values.
        If istage = 0 Then
            For I = 1 To NvarB
                For J = 1 To NvarB
                    buk = 0
                    For K = 1 To NvarB
                        buk = buk + Trans(K, I) * Ekb(K, J)
                    Next
                    Ek(I, J) = buk
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds the member stiffness for kinds 3 and 4, beams with one pinned end. Kind 3 leaves end
    ''' 1's rotations uncoupled and kind 4 end 2's, using the propped-cantilever terms 3EI/L³,
    ''' 3EI/L² and 3EI/L. The result is then blended with 0.1 % of the fully connected beam
    ''' stiffness, so every rotation, including the pinned end's and torsion, keeps a small nonzero
    ''' diagonal. The transformation to Ekb and, for istage = 0, to global Ek follows as in
    ''' CoeffMatrixBar.
    ''' </summary>
    Private Sub CoeffMatrixBar2(ByVal istage As Integer, ByVal ie As Integer)
        Dim I, J, K, Ncase, Nin As Integer
        Dim Dens, EE, ANU, AREA, AXIY, AXIZ, XJp As Double
        Dim EG, Rb, Rc, Rd, Rd0, Rd1 As Double
        Dim AAC, AAF, BBc, BBf, Rky, Rkz As Double
        Dim BBp As Single
        Dim buk As Double

        BBp = 0.999
        Ncase = KindEC(ie)
        Nin = NumMatC(ie)

        EE = DataMatC(Nin, 1)
        ANU = DataMatC(Nin, 2)
        Dens = DataMatC(Nin, 3)
        AREA = DataMatC(Nin, 4)
        AXIY = DataMatC(Nin, 5)
        AXIZ = DataMatC(Nin, 6)
        XJp = DataMatC(Nin, 7)

        EG = EE / (2 * (1 + ANU))
        ' Rb, Rc and Rd here are L, L² and L³, not the stiffness terms of CoeffMatrixBar.
        Rb = RlenBar(ie)
        Rc = Rb * Rb
        Rd = Rb * Rc

        Rd1 = EE * AREA / Rb
        Rd0 = EG * XJp / Rb

        If Ncase = 2 Then
            AAC = 12 * EE * AXIZ / Rd
            AAF = 6 * EE * AXIZ / Rc
            BBc = 12 * EE * AXIY / Rd
            BBf = 6 * EE * AXIY / Rc
            Rky = 4 * EE * AXIY / Rb
            Rkz = 4 * EE * AXIZ / Rb
        Else
            ' Pinned-end coefficients: the fixed end's rotational stiffness is 3EI/L rather than
            ' 4EI/L, and the shear and coupling terms drop to 3EI/L³ and 3EI/L².
            AAC = 3 * EE * AXIZ / Rd
            AAF = 3 * EE * AXIZ / Rc
            BBc = 3 * EE * AXIY / Rd
            BBf = 3 * EE * AXIY / Rc
            Rky = 3 * EE * AXIY / Rb
            Rkz = 3 * EE * AXIZ / Rb
        End If

        ' The axial terms are identical for both kinds and are not blended below.
        Ek(1, 1) = Rd1
        Ek(1, 7) = -Rd1
        Ek(7, 1) = -Rd1
        Ek(7, 7) = Rd1
        Select Case Ncase
            Case 3
                Ek(2, 2) = AAC
                Ek(2, 8) = -AAC
                Ek(2, 12) = AAF
                Ek(3, 3) = BBc
                Ek(3, 9) = -BBc
                Ek(3, 11) = -BBf
                Ek(8, 2) = -AAC
                Ek(8, 8) = AAC
                Ek(8, 12) = -AAF
                Ek(9, 3) = -BBc
                Ek(9, 9) = BBc
                Ek(9, 11) = BBf
                Ek(11, 3) = -BBf
                Ek(11, 9) = BBf
                Ek(11, 11) = Rky
                Ek(12, 2) = AAF
                Ek(12, 8) = -AAF
                Ek(12, 12) = Rkz

            Case 4
                Ek(2, 2) = AAC
                Ek(2, 6) = AAF
                Ek(2, 8) = -AAC
                Ek(3, 3) = BBc
                Ek(3, 5) = -BBf
                Ek(3, 9) = -BBc
                Ek(5, 3) = -BBf
                Ek(5, 5) = Rky
                Ek(5, 9) = BBf
                Ek(6, 2) = AAF
                Ek(6, 6) = Rkz
                Ek(6, 8) = -AAF
                Ek(8, 2) = -AAC
                Ek(8, 6) = -AAF
                Ek(8, 8) = AAC
                Ek(9, 3) = -BBc
                Ek(9, 5) = BBf
                Ek(9, 9) = BBc

        End Select

        ' Recomputes the fully connected values 12EI/L³, 6EI/L² and 4EI/L for the 0.1 % share,
        ' reusing the same variables.
        AAC = 12 * EE * AXIZ / Rd
        AAF = 6 * EE * AXIZ / Rc
        BBc = 12 * EE * AXIY / Rd
        BBf = 6 * EE * AXIY / Rc
        Rky = 4 * EE * AXIY / Rb
        Rkz = 4 * EE * AXIZ / Rb

        ' Each bending entry becomes 0.999 × pinned value + 0.001 × connected value and is then
        ' mirrored. For kind 3, entry (5,5) was 0 and becomes 0.001 × 4EIy/L, while (11,11)
        ' becomes 0.999 × 3EIy/L + 0.001 × 4EIy/L = 3.001 EIy/L.
        Ek(2, 2) = BBp * Ek(2, 2) + 0.001F * AAC
        Ek(2, 6) = BBp * Ek(2, 6) + 0.001F * AAF
        Ek(6, 2) = Ek(2, 6)
        Ek(2, 8) = BBp * Ek(2, 8) - 0.001F * AAC
        Ek(8, 2) = Ek(2, 8)
        Ek(2, 12) = BBp * Ek(2, 12) + 0.001F * AAF
        Ek(12, 2) = Ek(2, 12)
        Ek(3, 3) = BBp * Ek(3, 3) + 0.001F * BBc
        Ek(3, 5) = BBp * Ek(3, 5) - 0.001F * BBf
        Ek(5, 3) = Ek(3, 5)
        Ek(3, 9) = BBp * Ek(3, 9) - 0.001F * BBc
        Ek(9, 3) = Ek(3, 9)
        Ek(3, 11) = BBp * Ek(3, 11) - 0.001F * BBf
        Ek(11, 3) = Ek(3, 11)
        ' Torsion gets only the 0.1 % share of GJ/L, since the pinned matrices above carry none.
        Ek(4, 4) = 0.001F * Rd0
        Ek(4, 10) = -0.001F * Rd0
        Ek(10, 4) = Ek(4, 10)
        Ek(5, 5) = BBp * Ek(5, 5) + 0.001F * Rky
        Ek(5, 9) = BBp * Ek(5, 9) + 0.001F * BBf
        Ek(9, 5) = Ek(5, 9)
        ' The far-end coupling 2EI/L exists only in the connected matrix, so only its 0.1 % share,
        ' 0.0005 × 4EI/L, is entered.
        Ek(5, 11) = 0.0005F * Rky
        Ek(11, 5) = Ek(5, 11)
        Ek(6, 6) = BBp * Ek(6, 6) + 0.001F * Rkz
        Ek(6, 8) = BBp * Ek(6, 8) - 0.001F * AAF
        Ek(8, 6) = Ek(6, 8)
        Ek(6, 12) = BBp * Ek(6, 12) + 0.0005F * Rkz
        Ek(12, 6) = Ek(6, 12)
        Ek(8, 8) = BBp * Ek(8, 8) + 0.001F * AAC
        Ek(8, 12) = BBp * Ek(8, 12) - 0.001F * AAF
        Ek(12, 8) = Ek(8, 12)
        Ek(9, 9) = BBp * Ek(9, 9) + 0.001F * BBc
        Ek(9, 11) = BBp * Ek(9, 11) + 0.001F * BBf
        Ek(11, 9) = Ek(9, 11)
        Ek(10, 10) = 0.001F * Rd0
        Ek(11, 11) = BBp * Ek(11, 11) + 0.001F * Rky
        Ek(12, 12) = BBp * Ek(12, 12) + 0.001F * Rkz

        ' Same transformation as CoeffMatrixBar, always over 12 variables.
        For I = 1 To 12
            For J = 1 To 12
                buk = 0
                For K = 1 To 12
                    buk = buk + Ek(I, K) * Trans(K, J)
                Next
                Ekb(I, J) = buk
            Next
        Next
        If istage = 0 Then
            For I = 1 To 12
                For J = 1 To 12
                    buk = 0
                    For K = 1 To 12
                        buk = buk + Trans(K, I) * Ekb(K, J)
                    Next
                    Ek(I, J) = buk
                Next
            Next
        End If

    End Sub
    ''' <summary>
    ''' Diagnostic dump: writes Tf(i1) to Tf(i2) to a fixed file in DirOpen, then Stop breaks into
    ''' the debugger.
    ''' </summary>
    Private Sub Debug1(ByVal i1 As Integer, ByVal i2 As Integer)
        Dim FileNameO As String = DirOpen + "\FEM3DCal4debug1.dat"
        Dim Cbuf As String
        Dim I As Integer
        Dim E As Single
        '
        Dim Nfree As Integer = FreeFile()
        FileOpen(Nfree, FileNameO, OpenMode.Output)
        Cbuf = "＜＜右辺値のデータ＞＞"
        WriteLine(Nfree, Cbuf)
        Cbuf = "行番号、右辺値"
        WriteLine(Nfree, Cbuf)
        For I = i1 To i2
            E = Tf(I)
            Cbuf = Str(I) + ",   " + Str(E)
            WriteLine(Nfree, Cbuf)
        Next
        FileClose(Nfree)
        '
        Stop
        '
    End Sub
    ''' <summary>
    ''' Diagnostic dump of the nonzero band entries of global rows nb + 1 to nb + nx, which sit in
    ''' window rows 1 to nx of Tk. Each entry is written with its global column, five pairs per
    ''' printed line, then the code stops in the debugger.
    ''' </summary>
    Private Sub Debug3(ByVal mh As Integer, ByVal nb As Integer, ByVal nx As Integer)
        Dim FileNameO As String = DirOpen + "\FEM3DCal4debug3.dat"
        Dim Cbuf As String
        Dim L, I, JJ, K, N As Integer
        Dim E As Single
        '
        Dim Nfree As Integer = FreeFile()
        FileOpen(Nfree, FileNameO, OpenMode.Output)
        Cbuf = "＜＜剛性マトリックスデータ＞＞"
        WriteLine(Nfree, Cbuf)
        For L = nb + 1 To nb + nx
            Cbuf = "行" + Str(L)
            WriteLine(Nfree, Cbuf)
            N = 0
            JJ = L - nb
            For I = 1 To mh
                E = Tk(JJ, I)
                If E <> 0 Then
                    K = L + I - 1
                    If N = 0 Then
                        Cbuf = Str(K) + ",  " + Str(E)
                    Else
                        Cbuf = Cbuf + ",    " + Str(K) + ",  " + Str(E)
                    End If
                    ' N counts the pairs already in Cbuf, so the fifth pair (N = 4) flushes the
                    ' line.
                    If N = 4 Then
                        PrintLine(Nfree, Cbuf)
                        N = 0
                    Else
                        N = N + 1
                    End If
                End If
            Next
            If N > 0 Then PrintLine(Nfree, Cbuf)
        Next
        '
        FileClose(Nfree)
        '
        Stop
        '
    End Sub
    ''' <summary>
    ''' Diagnostic dump of the nx × nx matrix Ek for element ie, five values per line, followed by a
    ''' debugger stop.
    ''' </summary>
    Private Sub DebugEK(ByVal ie As Integer, ByVal nx As Integer)
        Dim Kcomma As Integer
        Dim Cbuf As String = ""
        Dim I, J As Integer
        '
        Dim Nfree As Integer = FreeFile()
        Dim FileNameO As String = DirOpen + "\CompFEM3Cal4Ddebug.dat"
        FileOpen(Nfree, FileNameO, OpenMode.Output)
        WriteLine(Nfree, "＜要素マトリックス＞")
        WriteLine(Nfree, "要素番号", ie)

        For I = 1 To nx
            Cbuf = "行" + Str(I)
            WriteLine(Nfree, Cbuf)
            Kcomma = 0
            For J = 1 To nx
                If Kcomma = 0 Then
                    Cbuf = Str(Ek(I, J))
                Else
                    Cbuf = Cbuf + ",  " + Str(Ek(I, J))
                End If
                If Kcomma = 4 Then
                    PrintLine(Nfree, Cbuf)
                    Kcomma = 0
                Else
                    Kcomma = Kcomma + 1
                End If
            Next J
            If Kcomma <> 0 Then PrintLine(Nfree, Cbuf)
        Next I

        FileClose(Nfree)
        Stop

    End Sub
    ''' <summary>
    ''' Prepares one 20-node solid and calls CoeffMatrix for its stiffness (istage = 0) or its point
    ''' stresses (istage &gt; 0). kb, e and rnu carry the last material's number, Young's modulus
    ''' and Poisson's ratio between calls, so D is rebuilt only on a material change. It fills
    ''' NPrefer with the 60 equation numbers, and XE, YE, ZE with node coordinates, moved by Tfx
    ''' when KindDPL &gt; 0. kset reports whether the element touches the current window of a split
    ''' solve.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal istage As Integer, _
                           ByRef kb As Integer, ByRef e As Double, ByRef rnu As Double, _
                           ByVal nbase As Integer, ByVal i1 As Integer, _
                           ByVal i2 As Integer, ByRef kset As Integer)
        Dim I, J, K, KD, N As Integer
        Dim N1, N2, N3, IC, NIE As Integer
        Dim Ra, rlame, rmio As Double

        NIE = NumMatC(ie)
        If NIE <> kb Then
            For I = 1 To 6
                For J = 1 To 6
                    D(I, J) = 0
                Next
            Next
            '
            kb = NIE
            'ヤングモジュール
            e = DataMatC(NIE, 1)
            'poisson比
            rnu = DataMatC(NIE, 2)

            ' Isotropic elasticity with a = E/((1 + ν)(1 − 2ν)): normal diagonal a(1 − ν), normal
            ' off-diagonal aν, shear G = E/(2(1 + ν)). With E = 200000 and ν = 0.3, a ≈ 384615,
            ' the diagonal ≈ 269231, the off-diagonal ≈ 115385 and G ≈ 76923. ν = 0.5 makes 1 − 2ν
            ' zero.
            Ra = e / ((1 + rnu) * (1 - 2 * rnu))
            rlame = Ra * (1 - rnu)
            rmio = Ra * rnu
            Ra = e / (2 * (1 + rnu))

            D(1, 1) = rlame
            D(2, 2) = rlame
            D(3, 3) = rlame
            D(1, 2) = rmio
            D(1, 3) = rmio
            D(2, 1) = rmio
            D(2, 3) = rmio
            D(3, 1) = rmio
            D(3, 2) = rmio
            D(4, 4) = Ra
            D(5, 5) = Ra
            D(6, 6) = Ra
            '
        End If
        '

        For I = 1 To 60
            For J = I To 60
                Ek(I, J) = 0
            Next
        Next
        K = 0
        For N = 1 To 20
            N1 = NNelemC(ie, N)
            XE(N) = Xdata(N1)
            YE(N) = Ydata(N1)
            ZE(N) = Zdata(N1)
            ' KD steps through node N1's global variables, and NPrefer(K) receives each one's
            ' equation number, 0 for a direction held at zero.
            KD = NvarPSum(Kcomp(N1) - 1)
            For I = 1 To 3
                K = K + 1 : KD = KD + 1
                NPrefer(K) = Lcomp(KD)
                ' Current geometry: each coordinate moves by the previous iteration's
                ' displacement. A direction held at zero reads Tfx(0), which this file never
                ' writes.
                If KindDPL > 0 Then
                    Ra = Tfx(Lcomp(KD))
                    Select Case I
                        Case 1
                            XE(N) = XE(N) + Ra
                        Case 2
                            YE(N) = YE(N) + Ra
                        Case 3
                            ZE(N) = ZE(N) + Ra
                    End Select
                End If
            Next
        Next
        ' Window filter for the split solve: unless one of the 60 equation numbers lies in nbase +
        ' i1 to nbase + i2, kset becomes 0 and the element is left unbuilt. Without a split, or in
        ' the stress pass, kset keeps the caller's value.
        If istage = 0 And NDmatrix > 1 Then
            kset = 1
            IC = 0
            N1 = nbase + i1
            N2 = nbase + i2
            For I = 1 To 60
                N3 = NPrefer(I)
                If N1 <= N3 And N3 <= N2 Then
                    IC = 1
                    Exit For
                End If
            Next
            If IC = 0 Then
                kset = 0
                Exit Sub
            End If
        End If

        CoeffMatrix(ie, istage)

    End Sub
    ''' <summary>
    ''' Reaction-pass form of ElemMatrix with the same material caching and coordinate gathering.
    ''' Displacements for the moved geometry come from zbuf, three per node in node order, rather
    ''' than from Tfx. NPrefer is not set, and CoeffMatrix2 always builds the stiffness.
    ''' </summary>
    Private Sub ElemMatrix2(ByVal ie As Integer, ByRef kb As Integer, ByRef e As Double, ByRef rnu As Double, _
                           ByVal zbuf() As Single)
        Dim I, J, K, N As Integer
        Dim Ra, rlame, rmio As Double

        Dim NIE As Integer = NumMatC(ie)
        If NIE <> kb Then
            For I = 1 To 6
                For J = 1 To 6
                    D(I, J) = 0
                Next
            Next
            '
            kb = NIE
            'ヤングモジュール
            e = DataMatC(NIE, 1)
            'poisson比
            rnu = DataMatC(NIE, 2)

            Ra = e / ((1 + rnu) * (1 - 2 * rnu))
            rlame = Ra * (1 - rnu)
            rmio = Ra * rnu
            Ra = e / (2 * (1 + rnu))

            D(1, 1) = rlame
            D(2, 2) = rlame
            D(3, 3) = rlame
            D(1, 2) = rmio
            D(1, 3) = rmio
            D(2, 1) = rmio
            D(2, 3) = rmio
            D(3, 1) = rmio
            D(3, 2) = rmio
            D(4, 4) = Ra
            D(5, 5) = Ra
            D(6, 6) = Ra
        End If
        '

        For I = 1 To 60
            For J = I To 60
                Ek(I, J) = 0
            Next
        Next
        K = 0
        For N = 1 To 20
            Dim N1 As Integer = NNelemC(ie, N)
            XE(N) = Xdata(N1)
            YE(N) = Ydata(N1)
            ZE(N) = Zdata(N1)
            For I = 1 To 3
                K = K + 1
                If KindDPL > 0 Then
                    Select Case I
                        Case 1
                            XE(N) = XE(N) + zbuf(K)
                        Case 2
                            YE(N) = YE(N) + zbuf(K)
                        Case 3
                            ZE(N) = ZE(N) + zbuf(K)
                    End Select
                End If

            Next I
        Next N

        CoeffMatrix2(ie)

    End Sub
    ''' <summary>
    ''' Prepares a member element. It gathers NPrefer for both ends and, when istage &gt; 0, the
    ''' solved global end displacements into Efb. It clears Ek and Trans and applies the same window
    ''' filter as ElemMatrix. Then TransMatrix builds Trans, and the stiffness comes from
    ''' CoeffMatrixBar for kinds below 3 or CoeffMatrixBar2 otherwise. Kind 1 uses 3 slots per end,
    ''' the others 6.
    ''' </summary>
    Private Sub ElemMatrixBar(ByVal ie As Integer, ByVal istage As Integer, _
                              ByVal nbase As Integer, ByVal i1 As Integer, _
                              ByVal i2 As Integer, ByRef kset As Integer)
        Dim N, M, L, K1, IC, N1, N2, N3 As Integer
        Dim K, NvarB, KD As Integer
        K = 0
        For M = 1 To 2
            L = NNelemC(ie, M)
            If KindEC(ie) < 3 Then
                If KindEC(ie) = 1 Then
                    K1 = 3
                    NvarB = 6
                Else
                    K1 = 6
                    NvarB = 12
                End If
                ' KD starts at node L's variable base. A direction held at zero maps to Tf(0),
                ' which no routine in this file writes.
                KD = NvarPSum(Kcomp(L) - 1)
                For N = 1 To K1
                    K = K + 1
                    KD = KD + 1
                    NPrefer(K) = Lcomp(KD)
                    If istage > 0 Then Efb(K) = Tf(Lcomp(KD))
                Next
            Else
                ' Kinds 3 and above always use 6 slots per end. When the node has fewer variables
                ' (N1 from NvarP), the extra slots get equation 0 and displacement 0, so Store
                ' drops them.
                NvarB = 12
                KD = NvarPSum(Kcomp(L) - 1)
                N1 = NvarP(Kcomp(L))
                For N = 1 To 6
                    K = K + 1
                    KD = KD + 1
                    If N > N1 Then
                        NPrefer(K) = 0
                    Else
                        NPrefer(K) = Lcomp(KD)
                    End If
                    If istage > 0 Then
                        If N > N1 Then
                            Efb(K) = 0
                        Else
                            Efb(K) = Tf(Lcomp(KD))
                        End If
                    End If
                Next

            End If

        Next M
        ' The stiffness builders write only selected entries, so Ek must start from zero; Trans is
        ' cleared before TransMatrix as well.
        For M = 1 To NvarB
            For N = 1 To NvarB
                Ek(M, N) = 0
                Trans(M, N) = 0
            Next
        Next

        If istage = 0 And NDmatrix > 1 Then
            kset = 1
            IC = 0
            N1 = nbase + i1
            N2 = nbase + i2
            For M = 1 To NvarB
                N3 = NPrefer(M)
                If N1 <= N3 And N3 <= N2 Then
                    IC = 1
                    Exit For
                End If
            Next M
            If IC = 0 Then
                kset = 0
                Exit Sub
            End If
        End If

        TransMatrix(ie)

        If KindEC(ie) < 3 Then
            CoeffMatrixBar(istage, ie)
        Else
            CoeffMatrixBar2(istage, ie)
        End If
    End Sub
    ''' <summary>
    ''' Reaction-pass form of ElemMatrixBar: it gathers only NPrefer, applies no window filter, and
    ''' always builds the global stiffness (istage 0).
    ''' </summary>
    Private Sub ElemMatrixBar2(ByVal ie As Integer)
        Dim N, M, L, K1, N1 As Integer
        Dim K, NvarB, KD As Integer
        K = 0
        For M = 1 To 2
            L = NNelemC(ie, M)
            If KindEC(ie) < 3 Then
                If KindEC(ie) = 1 Then
                    K1 = 3
                    NvarB = 6
                Else
                    K1 = 6
                    NvarB = 12
                End If
                KD = NvarPSum(Kcomp(L) - 1)
                For N = 1 To K1
                    K = K + 1
                    KD = KD + 1
                    NPrefer(K) = Lcomp(KD)
                Next
            Else
                NvarB = 12
                KD = NvarPSum(Kcomp(L) - 1)
                N1 = NvarP(Kcomp(L))
                For N = 1 To 6
                    K = K + 1
                    KD = KD + 1
                    If N > N1 Then
                        NPrefer(K) = 0
                    Else
                        NPrefer(K) = Lcomp(KD)
                    End If
                Next
            End If
        Next M
        For M = 1 To NvarB
            For N = 1 To NvarB
                Ek(M, N) = 0
                Trans(M, N) = 0
            Next
        Next
        '
        TransMatrix(ie)
        If KindEC(ie) < 3 Then
            CoeffMatrixBar(0, ie)
        Else
            CoeffMatrixBar2(0, ie)
        End If

    End Sub
    ''' <summary>
    ''' Refines a root of the cubic in EquaValue by false position inside [xleft, xright]. The
    ''' tolerance is 10⁻⁶ times |f| at the starting guess xanswer. It stops once |f| at the new
    ''' estimate is below that tolerance, or after 100 steps. Each step keeps the end whose value
    ''' has the opposite sign to f at the estimate. If both ends give the same value, it returns
    ''' xleft.
    ''' </summary>
    Private Sub EquaCalc(ByVal cbuf() As Double, ByRef xanswer As Double, _
                         ByVal xleft As Double, ByVal xright As Double)
        Dim ic, ICmax As Integer
        Dim cc, Delta, buf, bb As Double
        buf = EquaValue(cbuf, xanswer)
        Delta = Math.Abs(buf) * 0.000001
        ICmax = 100
        ic = 0
        Do
            bb = EquaValue(cbuf, xleft)
            cc = EquaValue(cbuf, xright)
            buf = cc - bb
            If buf = 0 Then
                xanswer = xleft
                Exit Sub
            End If
            ' Secant root through (xleft, bb) and (xright, cc); for example, bb = −2 at 0 and cc =
            ' 6 at 4 give (0·6 − 4·(−2))/8 = 1.
            xanswer = (xleft * cc - xright * bb) / buf
            buf = EquaValue(cbuf, xanswer)
            If buf * cc > 0 Then
                xright = xanswer
            Else
                xleft = xanswer
            End If
            ic = ic + 1
        Loop Until Math.Abs(buf) < Delta Or ic = ICmax
    End Sub
    ''' <summary>
    ''' Evaluates x³ + cbuf(2)·x² + cbuf(1)·x + cbuf(0), with the leading coefficient fixed at 1.
    ''' </summary>
    Private Function EquaValue(ByVal cbuf() As Double, ByVal xb As Double) As Double
        EquaValue = xb ^ 3 + cbuf(2) * xb * xb + cbuf(1) * xb + cbuf(0)
    End Function
    ''' <summary>
    ''' Loads given by coordinates. ElemFA finds the solid element Ne holding the point, and the
    ''' force is spread to its 20 nodes by Shape, which must then hold that point's shape values. Ne
    ''' = 0 means the point lies outside the model, which closes the form and ends the run.
    ''' </summary>
    Private Sub FALoadSet(ByVal nx As Integer)
        Dim K, M, I, N, L, Ne, Le As Integer
        Dim Lbase As Integer
        Dim Ra, Rb, Rc As Single
        Dim Pa, Pb, Pc As Single
        '
        Call AxisCheck(1, NelemC, Rlenmax, AxisMax, AxisMin, Xdata, Ydata, Zdata)
        EpsL = Rlenmax * 0.00001
        CInc = 3.0
        CRed = 0.2

        '
        For K = 1 To NforceAC
            Ra = XFA(K) : Rb = YFA(K) : Rc = ZFA(K)
            ElemFA(Ne, Pa, Pb, Pc, Ra, Rb, Rc)
            If Ne = 0 Then
                MsgBox("座標位置荷重の座標が構造外にあります！", MsgBoxStyle.OkOnly, "データエラー")
                Close()
                Exit Sub
            End If
            '
            For M = 1 To 20
                N = NNelemC(Ne, M)
                I = Kcomp(N)
                Lbase = NvarPSum(I - 1)
                ' Each force component goes to the node's translation equation in proportion to
                ' Shape(M). Held-at-zero directions are skipped, as are equations above nx in a
                ' split solve.
                For L = 1 To 3
                    Le = Lbase + L
                    If Lcomp(Le) > 0 And Lcomp(Le) <= nx Then _
                        Tf(Lcomp(Le)) = Tf(Lcomp(Le)) + Shape(M) * ForceAC(K, L)
                Next
            Next
        Next
        '
    End Sub
    ''' <summary>
    ''' Point loads: each record's ForceC values are written into Tf for each of the node's
    ''' variables. The write is an assignment, not a sum, so it must run first after Tf is cleared,
    ''' and a later record for the same node replaces an earlier one. Equation 0 and equations above
    ''' nx are skipped.
    ''' </summary>
    Private Sub FLoadSet(ByVal nx As Integer)
        Dim I, M, N, L, Lbase, No As Integer
        '
        For I = 1 To NforceC
            No = KPforceC(I)
            L = Kcomp(No)
            M = NvarP(L)
            Lbase = NvarPSum(L - 1)
            For N = 1 To M
                Lbase = Lbase + 1
                If Lcomp(Lbase) > 0 And Lcomp(Lbase) <= nx Then _
              Tf(Lcomp(Lbase)) = ForceC(I, N)
            Next
        Next
        '
    End Sub
    ''' <summary>
    ''' Tracks signed extremes over member ends. ic = 0 means nothing is recorded yet: the first end
    ''' seeds every slot and ic becomes 1. Index I = 0 is σf, 1–6 are the forces and moments in
    ''' EForce at offset jj, and 7–12 are zbuf(1..6). Slots 0–6 keep both max and min. I = 7/8 give
    ''' the max/min of slot 7 and 9/10 the max/min of slot 8, while 11 and 12 give only the maxima
    ''' of slots 9 and 10.
    ''' </summary>
    Private Sub FMaxMin(ByRef ic As Integer, ByVal ie As Integer, _
                        ByVal ii As Integer, ByVal jj As Integer, _
                        ByVal zbuf() As Single)
        Dim I As Integer
        Dim E As Single
        '
        If ic = 0 Then
            For I = 0 To 12
                Select Case I
                    Case 0
                        E = zbuf(0)
                    Case 7 To 12
                        E = zbuf(I - 6)
                    Case Else
                        E = EForce(jj + I)
                        ' A truss carries no moment.
                        If I > 3 And KindEC(ie) = 1 Then E = 0
                End Select
                If I < 7 Then
                    KEfmax(I) = ie
                    KEfmin(I) = ie
                    KPfmax(I) = ii
                    KPfmin(I) = ii
                    Zfmax(I) = E
                    Zfmin(I) = E
                ElseIf I < 11 Then
                    Select Case I
                        Case 7
                            KEfmax(7) = ie
                            KPfmax(7) = ii
                            Zfmax(7) = E
                        Case 8
                            KEfmin(7) = ie
                            KPfmin(7) = ii
                            Zfmin(7) = E
                        Case 9
                            KEfmax(8) = ie
                            KPfmax(8) = ii
                            Zfmax(8) = E
                        Case 10
                            KEfmin(8) = ie
                            KPfmin(8) = ii
                            Zfmin(8) = E
                    End Select
                Else
                    KEfmax(I - 2) = ie
                    KPfmax(I - 2) = ii
                    Zfmax(I - 2) = E
                End If
            Next
            ic = 1
            Exit Sub
        End If
        For I = 0 To 12
            Select Case I
                Case 0
                    E = zbuf(0)
                Case 7 To 12
                    E = zbuf(I - 6)
                Case Else
                    E = EForce(jj + I)
                    If I > 3 And KindEC(ie) = 1 Then E = 0
            End Select
            If I < 7 Then
                ' The minimum is tested first; after seeding, one value cannot be both a new
                ' minimum and a new maximum.
                If E < Zfmin(I) Then
                    KEfmin(I) = ie
                    KPfmin(I) = ii
                    Zfmin(I) = E
                ElseIf E > Zfmax(I) Then
                    KEfmax(I) = ie
                    KPfmax(I) = ii
                    Zfmax(I) = E
                End If
            ElseIf I < 11 Then
                Select Case I
                    Case 7
                        If E > Zfmax(7) Then
                            KEfmax(7) = ie
                            KPfmax(7) = ii
                            Zfmax(7) = E
                        End If
                    Case 8
                        If E < Zfmin(7) Then
                            KEfmin(7) = ie
                            KPfmin(7) = ii
                            Zfmin(7) = E
                        End If
                    Case 9
                        If E > Zfmax(8) Then
                            KEfmax(8) = ie
                            KPfmax(8) = ii
                            Zfmax(8) = E
                        End If
                    Case 10
                        If E < Zfmin(8) Then
                            KEfmin(8) = ie
                            KPfmin(8) = ii
                            Zfmin(8) = E
                        End If
                End Select
            Else
                If E > Zfmax(I - 2) Then
                    KEfmax(I - 2) = ie
                    KPfmax(I - 2) = ii
                    Zfmax(I - 2) = E
                End If
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Member results. For each member (kind &gt; 0), ElemMatrixBar with istage 1 rebuilds Ekb and
    ''' the global end displacements, and EForce = Ekb·Efb gives local end forces. The end terms
    ''' that the load routines stored in BarForce and the other Bar* arrays are added back, and
    ''' stresses are derived per end. ForceOut prints each end and FMaxMin tracks it. This must run
    ''' after the solve and before ResFile4.
    ''' </summary>
    Private Sub ForceCalc()
        Dim CbuK As String
        Dim I, M, E, KB, N, L, [IS], MS, NS, Ne, Icount, IT As Integer
        Dim Ecs, EbL, EbU, EsL, EsS, EsF, NSUM As Double
        Dim Ebuf(6) As Single
        Dim Eu(6) As Double
        ' Extremes use indices 0 to 10, and reallocating also zeroes them.
        ReDim KEfmax(10), KEfmin(10), KPfmax(10), KPfmin(10)
        ReDim Zfmax(10), Zfmin(10)
        '
        CbuK = "＜要素No.、節点No.、σf、軸力、ＦyB、ＦzB、ＭxB、ＭyB，ＭzB"
        CbuK = CbuK + "、     σbU、σbL、σAU、σAL、τA、τp＞"
        '
        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＊＊ 部材要素の応力・軸力等の出力 ＊＊")
        SwK.WriteLine(CbuK)
        '
        Application.DoEvents()
        Icount = 0
        IT = 1
        M = 0
        '
        For I = 1 To NelemC
            If KindEC(I) > 0 Then
                If KindEC(I) = 1 Then
                    [IS] = 6
                    MS = 3
                Else
                    [IS] = 12
                    MS = 6
                End If
                NS = 0
                ' NS is passed as kset; with istage 1 the window filter is skipped, so the
                ' stiffness is always built.
                ElemMatrixBar(I, IT, 0, 0, 0, NS)
                For L = 1 To [IS]
                    NSUM = 0
                    For N = 1 To [IS]
                        NSUM = NSUM + Ekb(L, N) * Efb(N)
                    Next
                    EForce(L) = NSUM
                Next
                ' Ecs is material column 4, the area that CoeffMatrixBar also uses.
                E = NumMatC(I)
                Ecs = DataMatC(E, 4)
                For N = 1 To 2
                    Ne = NNelemC(I, N)
                    ' Offset of this end's values in EForce: 0 for end 1, MS for end 2.
                    NS = MS * (N - 1)
                    For L = 1 To MS
                        Eu(L) = EForce(NS + L)
                    Next
                    ' End 1 is negated so the axial value has one sign at both ends: stretching
                    ' (u2 > u1) gives −EAΔ/L at end 1 and +EAΔ/L at end 2, and both print as
                    ' positive.
                    If N = 1 Then Eu(1) = -Eu(1)
                    EForce(NS + 1) = Eu(1) + BarForce(I, N)  'AxialForce
                    EForce(NS + 2) = Eu(2) + BarYShear(I, N)
                    EForce(NS + 3) = Eu(3) + BarZShear(I, N)
                    ' σf is the axial force over the area; for example, 12000 / 40 = 300.
                    Ebuf(0) = EForce(NS + 1) / Ecs
                    KB = 0
                    ' Members (kinds 2 to 4) take the bending branch. Trusses (kind 1) report
                    ' axial stress alone, with bending and torsion stresses 0.
                    If KindEC(I) > 1 Then KB = 1
                    If KB = 0 Then
                        For L = 1 To 6
                            Ebuf(L) = 0
                        Next
                        Ebuf(3) = Ebuf(0)
                        Ebuf(4) = Ebuf(0)
                    Else
                        EForce(NS + 4) = Eu(4)   ' Mx
                        EForce(NS + 5) = Eu(5) + BarYMoment(I, N)   'My
                        EForce(NS + 6) = Eu(6) + BarZMoment(I, N)    'MZ

                        ' Bending stresses are My over columns 8 and 9 and Mz over columns 10 and
                        ' 11, with opposite signs on the two faces. Ebuf(1) to Ebuf(5) first hold
                        ' the four combinations of the y and z parts.
                        EbL = -EForce(NS + 5) / DataMatC(E, 8)
                        EbU = EForce(NS + 5) / DataMatC(E, 9)
                        EsL = -EForce(NS + 6) / DataMatC(E, 10)
                        EsS = EForce(NS + 6) / DataMatC(E, 11)
                        Ebuf(1) = EbL + EsL
                        Ebuf(2) = Ebuf(1)
                        Ebuf(3) = EbL + EsS
                        Ebuf(4) = EbU + EsL
                        Ebuf(5) = EbU + EsS
                        ' Ebuf(1) ends as the largest and Ebuf(2) as the smallest of the four
                        ' combinations; for example, combinations 5, −3, 8, −1 give 8 and −3.
                        For L = 3 To 5
                            If Ebuf(L) > Ebuf(1) Then
                                Ebuf(1) = Ebuf(L)
                            ElseIf Ebuf(L) < Ebuf(2) Then
                                Ebuf(2) = Ebuf(L)
                            End If
                        Next
                        ' The totals add σf to the bending extremes, and Ebuf(6) is |Mx| over
                        ' column 14.
                        Ebuf(3) = Ebuf(1) + Ebuf(0)
                        Ebuf(4) = Ebuf(2) + Ebuf(0)
                        Ebuf(6) = Math.Abs(EForce(NS + 4)) / DataMatC(E, 14)

                    End If
                    ' Shear stress is the resultant of |Fy| and |Fz| times a factor taken from
                    ' columns 12 and 13, weighted by each shear's share, over the area. With |Fy|
                    ' = 30, |Fz| = 10 and factors 1.5 and 1.2, the factor is (45 + 12)/40 = 1.425
                    ' and the resultant 31.62, so Ebuf(5) = 45.06 / area. With no shear the factor
                    ' is 0.
                    EsL = Math.Abs(EForce(NS + 2))
                    EsS = Math.Abs(EForce(NS + 3))
                    EsF = Math.Sqrt(EsL * EsL + EsS * EsS)
                    EbU = EsL + EsS
                    If EbU = 0 Then
                        EbL = 0
                    Else
                        EbL = (EsL * DataMatC(E, 12) + EsS * DataMatC(E, 13)) / EbU
                    End If
                    Ebuf(5) = EbL * EsF / Ecs
                    '
                    ForceOut(I, Ne, NS, Ebuf)
                    FMaxMin(M, I, Ne, NS, Ebuf)
                Next N
                '
            End If
            ' The counter lets the form process messages once every 100 elements.
            If Icount < 99 Then
                Icount = Icount + 1
            Else
                Application.DoEvents()
                Icount = 0
            End If
        Next I
        '
    End Sub
    ''' <summary>
    ''' Writes one member-end line: element, node, σf, axial force and the two shears, then the
    ''' three moments (zero for a truss), then the six stresses, in the column order of ForceCalc's
    ''' header.
    ''' </summary>
    Private Sub ForceOut(ByVal Ie As Integer, ByVal ii As Integer, _
                         ByVal Jj As Integer, ByVal Zbuf() As Single)
        Dim I As Integer
        Dim E As Single
        Dim CbuK As String = Str(Ie) + ",  " + Str(ii) + ",  " + Str(Zbuf(0))
        For I = 1 To 3
            E = EForce(Jj + I)
            CbuK = CbuK + ",  " + Str(E)
        Next
        For I = 4 To 6
            E = EForce(Jj + I)
            ' A truss carries no moment.
            If KindEC(Ie) = 1 Then E = 0
            CbuK = CbuK + ",  " + Str(E)
        Next
        For I = 1 To 6
            If I = 1 Then
                CbuK = CbuK + ",     " + Str(Zbuf(I))
            Else
                CbuK = CbuK + ",  " + Str(Zbuf(I))
            End If
        Next
        SwK.WriteLine(CbuK)
        '
    End Sub
    ''' <summary>
    ''' Self-weight. For solids it integrates the element mass and splits it over the 20 nodes in
    ''' proportion to the integrated ρ·N_k², scaled so the shares sum to the mass, then multiplies
    ''' by GravMultiC per direction. Members go to GLoadSet1 (kinds below 3) or GLoadSet2. Every
    ''' contribution is added into Tf, so Tf must be cleared before the load pass.
    ''' </summary>
    Private Sub GLoadSet(ByVal nx As Integer)
        Dim I, K, M, N, L, No, [IS], II As Integer
        Dim Ra, Rb, Rc, Rd, Rm, Det As Double
        Dim Rmass, Rs, Rw, Ruvw, Rsum, Xgra As Double
        Dim Zbuf(20) As Double
        '
        II = 0

        For I = 1 To NelemC
            If KindEC(I) = 0 Then
                [IS] = NumMatC(I)
                ' Material column 3 is used as the mass density.
                Rs = DataMatC([IS], 3)
                For N = 1 To 20
                    Zbuf(N) = 0
                    M = NNelemC(I, N)
                    XE(N) = Xdata(M)
                    YE(N) = Ydata(M)
                    ZE(N) = Zdata(M)
                    ' Current geometry: coordinates move by the previous iteration's displacement
                    ' when KindDPL > 0.
                    If KindDPL > 0 Then
                        [IS] = NvarPSum(Kcomp(M) - 1)
                        For L = 1 To 3
                            II = Lcomp([IS] + L)
                            If II > 0 And II <= nx Then
                                Select Case L
                                    Case 1
                                        XE(N) = XE(N) + Tfx(II)
                                    Case 2
                                        YE(N) = YE(N) + Tfx(II)
                                    Case 3
                                        ZE(N) = ZE(N) + Tfx(II)
                                End Select
                            End If
                        Next

                    End If

                Next N
                '
                Ra = 0 : Rm = 0
                II = 0
                For N = 1 To Ngaus
                    Rc = PosGaus(N)
                    For M = 1 To Ngaus
                        Rb = PosGaus(M)
                        For L = 1 To Ngaus
                            II = II + 1
                            Rd = PosGaus(L)
                            ShapeFunc(1, Rc, Rb, Rd)
                            JacobElem(I, No, II, Det)
                            ' Rmass is this point's share of the element mass. Ra sums it into the
                            ' element mass, Zbuf(K) gathers the diagonal terms ρN_K², and Rm their
                            ' total.
                            Rw = Det * WeightG(N) * WeightG(M) * WeightG(L)
                            Rmass = Rs * Rw
                            If KindGravC > 0 Then
                                Ra = Ra + Rmass
                                For K = 1 To 20
                                    Ruvw = Rmass * Shape(K) * Shape(K)
                                    Rm = Rm + Ruvw
                                    Zbuf(K) = Zbuf(K) + Ruvw
                                Next
                            End If
                        Next
                    Next
                Next
                ' Scaling Zbuf by mass / Rm makes the shares sum to the element mass. With mass 8,
                ' Rm = 4 and Zbuf(1) = 0.5, node 1 gets 1.0, and GravMultiC(3) = −9.8 would put
                ' −9.8 on its z equation.
                If KindGravC > 0 And Rm <> 0 Then
                    Rsum = Ra / Rm
                    For M = 1 To 20
                        Ruvw = Zbuf(M) * Rsum
                        II = NNelemC(I, M)
                        N = NvarPSum(Kcomp(II) - 1)
                        For L = 1 To 3
                            N = N + 1
                            Xgra = Ruvw * GravMultiC(L)
                            If Lcomp(N) > 0 And Lcomp(N) <= nx Then _
                                Tf(Lcomp(N)) = Tf(Lcomp(N)) + Xgra
                        Next
                    Next
                End If
            ElseIf KindEC(I) < 3 Then
                GLoadSet1(nx, I)
            Else
                GLoadSet2(nx, I)
            End If
        Next I
        '
    End Sub
    ''' <summary>
    ''' Self-weight of a truss or connected beam as a uniform load. The total weight in each global
    ''' direction is split into local y, z and axial parts by the direction cosines. Each part sends
    ''' half to each end, turned back to global with the same cosines. For kind 2, the end moments
    ''' wL²/12 are added too. The opposite of each end term accumulates in the Bar* arrays for
    ''' ForceCalc to add.
    ''' </summary>
    Private Sub GLoadSet1(ByVal nx As Integer, ByVal ie As Integer)
        Dim N, I, M, L As Integer
        Dim Rb, Rc As Double
        Dim AREA, Rs, Ruvw As Double
        Dim KDsum(2), EX(3) As Integer
        Dim Eu(3), Zbuf(3) As Double
        '
        N = NumMatC(ie)
        Rs = DataMatC(N, 3)
        AREA = DataMatC(N, 4)
        ' The member is skipped entirely unless material column 3 is positive.
        If Rs > 0 Then
            For I = 1 To 2
                L = NNelemC(ie, I)
                KDsum(I) = NvarPSum(Kcomp(L) - 1)
            Next I
            ' Weight per unit gravity ρ·A·L; for example, ρ = 7.85e-6, A = 2000 and L = 3000 give
            ' 47.1.
            Rb = Rs * AREA * RlenBar(ie)
            For I = 1 To 3
                If GravMultiC(I) <> 0 Then
                    Rc = Rb * GravMultiC(I)
                    Eu(1) = Rc * CosYBar(ie, I)
                    Eu(2) = Rc * CosZBar(ie, I)
                    Eu(3) = Rc * CosXBar(ie, I)
                    If Eu(1) <> 0 Then
                        Rs = 0.5 * Eu(1)
                        For L = 1 To 3
                            Zbuf(L) = Rs * CosYBar(ie, L)
                        Next
                        '
                        For N = 1 To 2
                            M = KDsum(N)
                            For L = 1 To 3
                                EX(L) = Lcomp(M + L)
                                If EX(L) > 0 And EX(L) <= nx Then _
                            Tf(EX(L)) = Tf(EX(L)) + Zbuf(L)
                            Next
                        Next
                        BarYShear(ie, 1) = BarYShear(ie, 1) - Rs
                        BarYShear(ie, 2) = BarYShear(ie, 2) - Rs
                        If KindEC(ie) = 2 Then
                            ' Ruvw = (W/2)·L/6 = WL/12 = wL²/12. For example, W = 12 over L = 3
                            ' gives 3, applied positive at end 1 and negative at end 2.
                            Ruvw = Rs * RlenBar(ie) / 6
                            For L = 1 To 3
                                Zbuf(L) = Ruvw * CosZBar(ie, L)
                            Next
                            For N = 1 To 2
                                M = KDsum(N)
                                For L = 1 To 3
                                    EX(L) = Lcomp(M + L + 3)
                                    If EX(L) > 0 And EX(L) <= nx Then
                                        If N = 1 Then
                                            Tf(EX(L)) = Tf(EX(L)) + Zbuf(L)
                                        Else
                                            Tf(EX(L)) = Tf(EX(L)) - Zbuf(L)

                                        End If
                                    End If
                                Next
                            Next
                            BarZMoment(ie, 1) = BarZMoment(ie, 1) - Ruvw
                            BarZMoment(ie, 2) = BarZMoment(ie, 2) + Ruvw
                        End If
                    End If
                    If Eu(2) <> 0 Then
                        Rs = 0.5 * Eu(2)
                        For L = 1 To 3
                            Zbuf(L) = Rs * CosZBar(ie, L)
                        Next
                        For N = 1 To 2
                            M = KDsum(N)
                            For L = 1 To 3
                                EX(L) = Lcomp(M + L)
                                If EX(L) > 0 And EX(L) <= nx Then _
                            Tf(EX(L)) = Tf(EX(L)) + Zbuf(L)
                            Next
                        Next
                        BarZShear(ie, 1) = BarZShear(ie, 1) - Rs
                        BarZShear(ie, 2) = BarZShear(ie, 2) - Rs
                        If KindEC(ie) = 2 Then
                            ' A local-z load bends about local y with the opposite moment sense,
                            ' hence −Rs·L/6.
                            Ruvw = -Rs * RlenBar(ie) / 6
                            For L = 1 To 3
                                Zbuf(L) = Ruvw * CosYBar(ie, L)
                            Next
                            For N = 1 To 2
                                M = KDsum(N)
                                For L = 1 To 3
                                    EX(L) = Lcomp(M + L + 3)
                                    If EX(L) > 0 And EX(L) <= nx Then
                                        If N = 1 Then
                                            Tf(EX(L)) = Tf(EX(L)) + Zbuf(L)
                                        Else
                                            Tf(EX(L)) = Tf(EX(L)) - Zbuf(L)
                                        End If
                                    End If
                                Next
                            Next
                            BarYMoment(ie, 1) = BarYMoment(ie, 1) - Ruvw
                            BarYMoment(ie, 2) = BarYMoment(ie, 2) + Ruvw
                        End If
                    End If
                    If Eu(3) <> 0 Then
                        Rs = 0.5 * Eu(3)
                        For L = 1 To 3
                            Zbuf(L) = Rs * CosXBar(ie, L)
                        Next
                        For N = 1 To 2
                            M = KDsum(N)
                            For L = 1 To 3
                                EX(L) = Lcomp(M + L)
                                If EX(L) > 0 And EX(L) <= nx Then _
                             Tf(EX(L)) = Tf(EX(L)) + Zbuf(L)
                            Next
                        Next
                        ' Both ends take the same global share, while the stored axial end terms
                        ' differ in sign.
                        BarForce(ie, 1) = BarForce(ie, 1) + Rs
                        BarForce(ie, 2) = BarForce(ie, 2) - Rs
                    End If
                End If
            Next I
        End If
    End Sub
    ''' <summary>
    ''' Self-weight for pinned-end members. Transverse parts use propped-cantilever reactions: 3/8
    ''' at the pinned end, and 5/8 plus moment wL²/8 at the other. These are blended 0.999 to 0.001
    ''' with the connected values (half each, wL²/12), as CoeffMatrixBar2 blends the stiffness.
    ''' Axial parts go half to each end.
    ''' </summary>
    Private Sub GLoadSet2(ByVal nx As Integer, ByVal ie As Integer)
        Dim N, I, M, L, No, II As Integer
        Dim Ra, Rb, Rc As Double
        Dim AREA, Rs, Ruvw, Xgra As Double
        Dim Ec2, Ec3, Ec4 As Double
        Dim KDsum(2), EX(3) As Integer
        Dim Zbuf(3), Eu(2) As Double
        Dim BBp As Single
        BBp = 0.999
        N = NumMatC(ie)
        Rs = DataMatC(N, 3)
        AREA = DataMatC(N, 4)
        If Rs > 0 Then
            For I = 1 To 2
                L = NNelemC(ie, I)
                KDsum(I) = NvarPSum(Kcomp(L) - 1)
            Next I
            Ruvw = Rs * AREA * RlenBar(ie)
            For I = 1 To 3
                If GravMultiC(I) <> 0 Then
                    Xgra = Ruvw * GravMultiC(I)
                    Ec2 = Xgra * CosYBar(ie, I)
                    Ec3 = Xgra * CosZBar(ie, I)
                    Ec4 = Xgra * CosXBar(ie, I)
                    If Ec2 <> 0 Then
                        Select Case KindEC(ie)
                            Case 3
                                Eu(1) = 3 * Ec2 / 8
                                Eu(2) = 5 * Ec2 / 8
                                Rs = Ec2 * RlenBar(ie) / 8
                            Case 4
                                Eu(1) = 5 * Ec2 / 8
                                Eu(2) = 3 * Ec2 / 8
                                Rs = Ec2 * RlenBar(ie) / 8
                        End Select
                        ' Example for kind 3 with W = 8 and L = 2: end shares are 0.999·3 + 0.004
                        ' = 3.001 and 0.999·5 + 0.004 = 4.999. The end moments are Rc ≈ 0.00133 at
                        ' end 1 and Rb = 0.999·2 + 0.00133 ≈ 1.99933 at end 2.
                        Ra = 0.0005F * Ec2
                        Eu(1) = BBp * Eu(1) + Ra
                        Eu(2) = BBp * Eu(2) + Ra
                        Select Case KindEC(ie)
                            Case 3
                                Rc = 0.001F * Ec2 * RlenBar(ie) / 12
                                Rb = BBp * Rs + Rc
                            Case 4
                                Rb = 0.001F * Ec2 * RlenBar(ie) / 12
                                Rc = BBp * Rs + Rb
                        End Select
                        For L = 1 To 2
                            M = KDsum(L)
                            For N = 1 To 3
                                II = Lcomp(M + N)
                                If II > 0 And II <= nx Then _
                                    Tf(II) = Tf(II) + Eu(L) * CosYBar(ie, N)
                            Next
                            For N = 1 To 3
                                II = Lcomp(M + N + 3)
                                If II > 0 And II <= nx Then
                                    If L = 1 Then
                                        Tf(II) = Tf(II) + Rc * CosZBar(ie, N)
                                    Else
                                        Tf(II) = Tf(II) - Rb * CosZBar(ie, N)
                                    End If
                                End If
                            Next
                        Next
                        ' The end terms are stored with opposite sign for ForceCalc to add.
                        BarYShear(ie, 1) = BarYShear(ie, 1) - Eu(1)
                        BarYShear(ie, 2) = BarYShear(ie, 2) - Eu(2)
                        BarZMoment(ie, 1) = BarZMoment(ie, 1) - Rc
                        BarZMoment(ie, 2) = BarZMoment(ie, 2) + Rb
                    End If
                    If Ec3 <> 0 Then
                        Select Case KindEC(ie)
                            Case 3
                                Eu(1) = 3 * Ec3 / 8
                                Eu(2) = 5 * Ec3 / 8
                                ' A local-z load bends about local y with the opposite sense,
                                ' hence the minus signs here and in Rc and Rb.
                                Rs = -Ec3 * RlenBar(ie) / 8
                            Case 4
                                Eu(1) = 5 * Ec3 / 8
                                Eu(2) = 3 * Ec3 / 8
                                Rs = -Ec3 * RlenBar(ie) / 8
                        End Select
                        Ra = 0.0005F * Ec3
                        Eu(1) = BBp * Eu(1) + Ra
                        Eu(2) = BBp * Eu(2) + Ra
                        Select Case KindEC(ie)
                            Case 3
                                Rc = -0.001F * Ec3 * RlenBar(ie) / 12
                                Rb = BBp * Rs + Rc
                            Case 4
                                Rb = -0.001F * Ec3 * RlenBar(ie) / 12
                                Rc = BBp * Rs + Rb
                        End Select
                        For L = 1 To 2
                            M = KDsum(L)
                            For N = 1 To 3
                                II = Lcomp(M + N)
                                If II > 0 And II <= nx Then _
                            Tf(II) = Tf(II) + Eu(L) * CosZBar(ie, N)
                            Next
                            For N = 1 To 3
                                II = Lcomp(M + N + 3)
                                If II > 0 And II <= nx Then
                                    If L = 1 Then
                                        Tf(II) = Tf(II) + Rc * CosYBar(ie, N)
                                    Else
                                        Tf(II) = Tf(II) - Rb * CosYBar(ie, N)
                                    End If
                                End If
                            Next
                        Next
                        BarZShear(ie, 1) = BarZShear(ie, 1) - Eu(1)
                        BarZShear(ie, 2) = BarZShear(ie, 2) - Eu(2)
                        BarYMoment(ie, 1) = BarYMoment(ie, 1) - Rc
                        BarYMoment(ie, 2) = BarYMoment(ie, 2) + Rb
                    End If
                    If Ec4 <> 0 Then
                        Rs = 0.5 * Ec4
                        For L = 1 To 3
                            Zbuf(L) = Rs * CosXBar(ie, L)
                        Next
                        For M = 1 To 2
                            No = KDsum(M)
                            For L = 1 To 3
                                EX(L) = Lcomp(No + L)
                                If EX(L) > 0 And EX(L) <= nx Then _
                                     Tf(EX(L)) = Tf(EX(L)) + Zbuf(L)
                            Next
                        Next
                        BarForce(ie, 1) = BarForce(ie, 1) + Rs
                        BarForce(ie, 2) = BarForce(ie, 2) - Rs
                    End If
                End If
            Next I
        End If
    End Sub
    ''' <summary>
    ''' Distributed loads. For a solid face, KPsurfC gives the element and face id, and SurfaceCond
    ''' supplies the 8 face node positions (Ipos) and which natural coordinate is fixed (Isc).
    ''' Pressure PsurfC(M, 1) is integrated over the face by the 2D Gauss rule and sent to the face
    ''' nodes along SurfaceVector's vector. Wgaus(Ic3) is never set in the loop, so it keeps what
    ''' SurfaceCond left. Members go to HLoadSet1 or HLoadSet2.
    ''' </summary>
    Private Sub HLoadSet(ByVal nx As Integer)
        Dim M, N, I, J, L, K, Isc, Ic1, Ic2, Ic3, II, IP, Lp, KK As Integer
        Dim Ra, Rb, Rc As Double
        Dim Ipos(8) As Integer
        Dim Cv(3), Cx(3), Cy(3), Cz(3) As Single
        Dim Wgaus(3) As Double
        '
        For M = 1 To NsurfC
            N = KPsurfC(M, 1) : K = KPsurfC(M, 2)
            If KindEC(N) = 0 Then
                SurfaceCond(K, Isc, Ipos, Wgaus)
                For I = 1 To 20
                    J = NNelemC(N, I)
                    XE(I) = Xdata(J)
                    YE(I) = Ydata(J)
                    ZE(I) = Zdata(J)

                    ' Current geometry: every node moves by the previous iteration's displacement
                    ' when KindDPL > 0.
                    If KindDPL > 0 Then
                        II = NvarPSum(Kcomp(J) - 1)
                        XE(I) = XE(I) + Tfx(Lcomp(II + 1))
                        YE(I) = YE(I) + Tfx(Lcomp(II + 2))
                        ZE(I) = ZE(I) + Tfx(Lcomp(II + 3))
                    End If

                Next I

                Ra = 0 : Rb = 0 : Rc = 0
                ' The even face positions 2, 4, 6 and 8 give a mean point in Cx(1), and positions
                ' 2 and 4 become Cx(2) and Cx(3); SurfaceVector takes these three points.
                For I = 2 To 8 Step 2

                    K = Ipos(I)
                    J = NNelemC(N, K)
                    Ra = Ra + Xdata(J)
                    Rb = Rb + Ydata(J)
                    Rc = Rc + Zdata(J)
                    Select Case I
                        Case 2
                            Cx(2) = Xdata(J)
                            Cy(2) = Ydata(J)
                            Cz(2) = Zdata(J)
                        Case 4
                            Cx(3) = Xdata(J)
                            Cy(3) = Ydata(J)
                            Cz(3) = Zdata(J)

                    End Select
                    If KindDPL > 0 Then
                        II = NvarPSum(Kcomp(J) - 1)
                        Ra = Ra + Tfx(Lcomp(II + 1))
                        Rb = Rb + Tfx(Lcomp(II + 2))
                        Rc = Rc + Tfx(Lcomp(II + 3))
                        If I = 2 Or I = 4 Then
                            If I = 2 Then
                                L = 2
                            Else
                                L = 3
                            End If
                            Cx(L) = Cx(L) + Tfx(Lcomp(II + 1))
                            Cy(L) = Cy(L) + Tfx(Lcomp(II + 2))
                            Cz(L) = Cz(L) + Tfx(Lcomp(II + 3))
                        End If
                    End If
                Next I
                Cx(1) = Ra / 4 : Cy(1) = Rb / 4 : Cz(1) = Rc / 4
                SurfaceVector(Cv, Cx, Cy, Cz)
                ' Isc picks the two natural coordinates that vary over the face (Ic1, Ic2) and the
                ' fixed one (Ic3): 1 fixes the third, 2 the second, 3 the first.
                Select Case Isc
                    Case 1
                        Ic1 = 1 : Ic2 = 2 : Ic3 = 3
                    Case 2
                        Ic1 = 1 : Ic2 = 3 : Ic3 = 2
                    Case 3
                        Ic1 = 2 : Ic2 = 3 : Ic3 = 1
                End Select
                Lp = 0
                For L = 1 To Ngaus
                    Wgaus(Ic1) = PosGaus(L)
                    For I = 1 To Ngaus
                        Wgaus(Ic2) = PosGaus(I)
                        Lp = Lp + 1
                        ShapeFunc(1, Wgaus(1), Wgaus(2), Wgaus(3))
                        JacobElem2(N, Lp, Ra, Ipos)
                        Rb = 0
                        ' Rb is the length of column Ic3 of RinvJ, as JacobElem2 leaves it, times
                        ' the two weights; it scales the pressure at this point.
                        For K = 1 To 3
                            Rc = RinvJ(K, Ic3)
                            Rb = Rb + Rc * Rc
                        Next K
                        Rb = Math.Sqrt(Rb) * WeightG(L) * WeightG(I)
                        For K = 1 To 8
                            II = Ipos(K)
                            IP = Kcomp(NNelemC(N, II))
                            ' Face node II receives −p·N_II·Rb along each component of Cv,
                            ' skipping equation 0 and equations above nx.
                            Rc = PsurfC(M, 1) * Shape(II) * Rb
                            KK = NvarPSum(IP - 1)
                            For J = 1 To 3
                                KK = KK + 1
                                If Lcomp(KK) > 0 And Lcomp(KK) <= nx Then _
                                Tf(Lcomp(KK)) = Tf(Lcomp(KK)) - Rc * Cv(J)
                            Next
                        Next K
                    Next I
                Next L
            ElseIf KindEC(N) < 3 Then
                HLoadSet1(nx, M, N)
            Else
                HLoadSet2(nx, M, N)
            End If
        Next M
        '
    End Sub
    ''' <summary>
    ''' Uniform line load on a truss or connected beam, with PsurfC(ib, 1..3) the intensities along
    ''' local y, z and x. Each component gives half its total qL to each end, turned to global by
    ''' the matching cosines, and kind 2 also gets end moments qL²/12. The Bar* end terms are
    ''' assigned, not added, so GLoadSet must run after this routine to keep both.
    ''' </summary>
    Private Sub HLoadSet1(ByVal nx As Integer, ByVal ib As Integer, ByVal ie As Integer)
        Dim I, J, K As Integer
        Dim Ra, Rb As Double
        Dim Ipos(2) As Integer
        Dim Zbuf(3) As Double
        '
        For I = 1 To 2
            J = NNelemC(ie, I)
            Ipos(I) = NvarPSum(Kcomp(J) - 1)
        Next I
        ' Half the total load; for example, q = 2 over L = 3 gives 3 per end, and for kind 2, Rb =
        ' 3·3/6 = 1.5 = qL²/12.
        Ra = 0.5 * PsurfC(ib, 1) * RlenBar(ie)
        For J = 1 To 3
            Zbuf(J) = Ra * CosYBar(ie, J)

        Next
        For I = 1 To 2
            For J = 1 To 3
                K = Lcomp(Ipos(I) + J)
                If K > 0 And K <= nx Then _
                    Tf(K) = Tf(K) + Zbuf(J)
            Next
        Next
        BarYShear(ie, 1) = -Ra
        BarYShear(ie, 2) = -Ra
        If KindEC(ie) = 2 Then
            Rb = Ra * RlenBar(ie) / 6
            For J = 1 To 3
                Zbuf(J) = Rb * CosZBar(ie, J)
            Next
            For I = 1 To 2
                For J = 1 To 3
                    K = Lcomp(Ipos(I) + 3 + J)
                    If K > 0 And K <= nx Then
                        If I = 1 Then
                            Tf(K) = Tf(K) + Zbuf(J)
                        Else
                            Tf(K) = Tf(K) - Zbuf(J)
                        End If
                    End If
                Next
            Next
            BarZMoment(ie, 1) = -Rb
            BarZMoment(ie, 2) = Rb
        End If

        '
        Ra = 0.5 * PsurfC(ib, 2) * RlenBar(ie)
        For J = 1 To 3
            Zbuf(J) = Ra * CosZBar(ie, J)
        Next
        For I = 1 To 2
            For J = 1 To 3
                K = Lcomp(Ipos(I) + J)
                If K > 0 And K <= nx Then _
                    Tf(K) = Tf(K) + Zbuf(J)
            Next
        Next
        BarZShear(ie, 1) = -Ra
        BarZShear(ie, 2) = -Ra
        If KindEC(ie) = 2 Then
            ' A local-z load bends about local y with the opposite sense, so the moment takes a
            ' minus sign.
            Rb = -Ra * RlenBar(ie) / 6
            For J = 1 To 3
                Zbuf(J) = Rb * CosYBar(ie, J)
            Next
            For I = 1 To 2
                For J = 1 To 3
                    K = Lcomp(Ipos(I) + 3 + J)
                    If K > 0 And K <= nx Then
                        If I = 1 Then
                            Tf(K) = Tf(K) + Zbuf(J)
                        Else
                            Tf(K) = Tf(K) - Zbuf(J)
                        End If
                    End If
                Next
            Next
            BarYMoment(ie, 1) = -Rb
            BarYMoment(ie, 2) = Rb
        End If
        '
        Ra = 0.5 * PsurfC(ib, 3) * RlenBar(ie)
        For J = 1 To 3
            Zbuf(J) = Ra * CosXBar(ie, J)
        Next
        For I = 1 To 2
            For J = 1 To 3
                K = Lcomp(Ipos(I) + J)
                If K > 0 And K <= nx Then _
                    Tf(K) = Tf(K) + Zbuf(J)
            Next
        Next
        BarForce(ie, 1) = Ra
        BarForce(ie, 2) = -Ra
        '
    End Sub
    ''' <summary>
    ''' Line load on a pinned-end member, from intensities PsurfC(ib, 1..3) in local y, z and x. It
    ''' uses the same 3/8–5/8 propped-cantilever split, fixed-end moment qL²/8 and 0.999/0.001 blend
    ''' as GLoadSet2. The Bar* end terms are assigned rather than added.
    ''' </summary>
    Private Sub HLoadSet2(ByVal nx As Integer, ByVal ib As Integer, ByVal ie As Integer)
        Dim I, J, K, M, N As Integer
        Dim BBp As Single
        Dim EC2, EC, EC3, EC4 As Double
        Dim Ipos(2) As Integer
        Dim Cbuf(3), Zbuf(3) As Single
        Dim Eu(2) As Double
        '
        BBp = 0.999
        Zbuf(1) = PsurfC(ib, 1)
        Zbuf(2) = PsurfC(ib, 2)
        Zbuf(3) = PsurfC(ib, 3)
        For I = 1 To 2
            J = NNelemC(ie, I)
            Ipos(I) = NvarPSum(Kcomp(J) - 1)
        Next
        Select Case KindEC(ie)
            Case 3
                Eu(1) = 3 * Zbuf(1) * RlenBar(ie) / 8
                Eu(2) = 5 * Zbuf(1) * RlenBar(ie) / 8
                EC4 = Zbuf(1) * RlenBar(ie) * RlenBar(ie) / 8
            Case 4
                Eu(1) = 5 * Zbuf(1) * RlenBar(ie) / 8
                Eu(2) = 3 * Zbuf(1) * RlenBar(ie) / 8
                EC4 = Zbuf(1) * RlenBar(ie) * RlenBar(ie) / 8
        End Select
        ' EC is 0.001 × qL/2, the connected end share, and EC·L/6 is 0.001 × qL²/12. The end with
        ' the fixed-end moment takes 0.999·EC4 plus that.
        EC = 0.0005F * CDbl(Zbuf(1)) * RlenBar(ie)
        Eu(1) = BBp * Eu(1) + EC
        Eu(2) = BBp * Eu(2) + EC
        If KindEC(ie) = 3 Then
            EC3 = EC * RlenBar(ie) / 6
            EC2 = BBp * EC4 + EC3
        Else
            EC2 = EC * RlenBar(ie) / 6
            EC3 = BBp * EC4 + EC2
        End If
        '
        For M = 1 To 2
            For N = 1 To 3
                I = Lcomp(Ipos(M) + N)
                If I > 0 And I <= nx Then _
                    Tf(I) = Tf(I) + Eu(M) * CosYBar(ie, N)
            Next
            For N = 1 To 3

                I = Lcomp(Ipos(M) + N + 3)
                If I > 0 And I <= nx Then
                    If M = 1 Then
                        Tf(I) = Tf(I) + EC3 * CosZBar(ie, N)
                    Else
                        Tf(I) = Tf(I) - EC2 * CosZBar(ie, N)

                    End If

                End If
            Next
        Next
        BarYShear(ie, 1) = -Eu(1)
        BarYShear(ie, 2) = -Eu(2)
        BarZMoment(ie, 1) = -EC3
        BarZMoment(ie, 2) = EC2
        Select Case KindEC(ie)
            Case 3
                Eu(1) = 3 * Zbuf(2) * RlenBar(ie) / 8
                Eu(2) = 5 * Zbuf(2) * RlenBar(ie) / 8
                EC4 = -Zbuf(2) * RlenBar(ie) * RlenBar(ie) / 8
            Case 4
                Eu(1) = 5 * Zbuf(2) * RlenBar(ie) / 8
                Eu(2) = 3 * Zbuf(2) * RlenBar(ie) / 8
                EC4 = -Zbuf(2) * RlenBar(ie) * RlenBar(ie) / 8
        End Select
        EC = 0.0005F * CDbl(Zbuf(2)) * RlenBar(ie)
        Eu(1) = BBp * Eu(1) + EC
        Eu(2) = BBp * Eu(2) + EC
        If KindEC(ie) = 3 Then
            EC3 = -EC * RlenBar(ie) / 6
            EC2 = BBp * EC4 + EC3
        Else
            EC2 = -EC * RlenBar(ie) / 6
            EC3 = BBp * EC4 + EC2
        End If
        '
        For M = 1 To 2
            For N = 1 To 3
                I = Lcomp(Ipos(M) + N)
                If I > 0 And I <= nx Then _
                    Tf(I) = Tf(I) + Eu(M) * CosZBar(ie, N)
            Next
            For N = 1 To 3
                I = Lcomp(Ipos(M) + N + 3)
                If I > 0 And I <= nx Then
                    If M = 1 Then
                        Tf(I) = Tf(I) + EC3 * CosYBar(ie, N)
                    Else
                        Tf(I) = Tf(I) - EC2 * CosYBar(ie, N)
                    End If
                End If
            Next
        Next
        BarZShear(ie, 1) = -Eu(1)
        BarZShear(ie, 2) = -Eu(2)
        BarYMoment(ie, 1) = -EC3
        BarYMoment(ie, 2) = EC2
        '
        EC = 0.5 * Zbuf(3) * RlenBar(ie)
        For J = 1 To 3
            Cbuf(J) = EC * CosXBar(ie, J)
        Next
        For I = 1 To 2
            For J = 1 To 3
                K = Lcomp(Ipos(I) + J)
                If K > 0 And K <= nx Then _
                    Tf(K) = Tf(K) + Cbuf(J)
            Next
        Next
        BarForce(ie, 1) = EC
        BarForce(ie, 2) = -EC
        '
    End Sub
    ''' <summary>
    ''' Sets up the solve. It allocates the element work arrays and merges point restraints and
    ''' surface restraints (8 nodes each, via SurfaceSet) into one table sorted by node. It lists
    ''' each held direction in KBfix and VBfix, numbers the equations in Lcomp, and loads the
    ''' three-point Gauss rule. Directions held at zero get equation 0 and leave the system, while
    ''' nonzero ones stay for RestCond or MatrixCalcD. With no restraints the program ends.
    ''' </summary>
    Private Sub InitialSet1()
        Dim N, M, K, Ia, Ib, Ibase, Ic, ION, IK, N1, N2 As Integer
        Dim Icond As Integer
        Dim Ip, Ir, I, J As Integer
        Dim Nrest1(), Jdirect1(,), Kbound(), Ipos() As Integer
        Dim Vdirect1(,) As Single
        '
        Nall = NvarPSum(NpointC)
        ReDim NPrefer(60), Ek(60, 60), B(6, 60), D(6, 6), Db(6, 60)
        ReDim Nw(NpointC), Eu(60), Sgaus(27, 6), Spoint(20, 6), Tp(NpointC, 6)
        ReDim CosXBar(NelemC, 3), CosZBar(NelemC, 3), RlenBar(NelemC), Ekb(12, 12)
        ReDim Trans(12, 12), EForce(12), Efb(12), BarForce(NelemC, 2), BarYShear(NelemC, 2)
        ReDim BarZShear(NelemC, 2), BarYMoment(NelemC, 2), BarZMoment(NelemC, 2)

        '
        Icond = NboundPC
        ' Each surface restraint expands to the 8 nodes of its face.
        If NboundSC > 0 Then Icond = Icond + 8 * NboundSC
        If Icond > 0 Then
            ReDim Nrest1(Icond), Jdirect1(Icond, 6), Vdirect1(Icond, 6)
            ION = 0
            If NboundPC > 0 Then
                For N = 1 To NboundPC
                    ION = ION + 1
                    Nrest1(ION) = NrestPC(N)
                    For M = 1 To 6
                        Jdirect1(ION, M) = JdirectPC(N, M)
                        Vdirect1(ION, M) = VdirectPC(N, M)
                    Next
                Next
            End If
            If NboundSC > 0 Then
                ReDim Ipos(8)
                For N = 1 To NboundSC
                    Ip = KBsurfC(N, 1)
                    Ir = KBsurfC(N, 2)
                    SurfaceSet(Ip, Ir, Ipos)
                    For M = 1 To 8
                        ION = ION + 1
                        Nrest1(ION) = Ipos(M)
                        ' Surface restraints set translations only; directions 4–6 stay 0 from the
                        ' ReDim.
                        For J = 1 To 3
                            Jdirect1(ION, J) = JdirectSC(N, J)
                            Vdirect1(ION, J) = VdirectSC(N, J)
                        Next
                    Next
                Next
            End If
            ' Merges duplicates. When two records share a node, each direction held in the later
            ' one replaces the earlier's if the earlier leaves it free or holds a smaller value.
            ' For example, an earlier value of 2 and a later value of 5 keep 5. The later record
            ' is then dropped by zeroing its node.
            N1 = Icond - 1
            For N = 1 To N1
                N2 = N + 1
                For M = N2 To Icond
                    If Nrest1(N) = Nrest1(M) Then
                        For I = 1 To 6
                            If Jdirect1(M, I) > 0 Then
                                Ia = 0
                                If Jdirect1(N, I) = 0 Then
                                    Ia = 1
                                Else
                                    If Vdirect1(M, I) > Vdirect1(N, I) Then Ia = 1
                                End If
                                If Ia > 0 Then
                                    Jdirect1(N, I) = 1
                                    Vdirect1(N, I) = Vdirect1(M, I)
                                End If
                            End If
                        Next
                        Nrest1(M) = 0
                    End If
                Next
            Next
            '
            Nbound = 0
            ' Nbound counts the records that still carry a node.
            For N = 1 To Icond
                If Nrest1(N) > 0 Then Nbound = Nbound + 1
            Next
            '
            ReDim Nrest(Nbound), Jdirect(Nbound, 6), Vdirect(Nbound, 6)
            '
            For N = 1 To Nbound
                ' Selection sort: each pass picks the smallest remaining node number, copies its
                ' record to position N and zeroes it in Nrest1, so Nrest ends up ascending.
                Ibase = 0
                For M = 1 To Icond
                    If Nrest1(M) > 0 Then
                        If Ibase = 0 Then
                            ION = M : Ibase = 1
                        ElseIf Nrest1(M) < Nrest1(ION) Then
                            ION = M
                        End If
                    End If
                Next
                Nrest(N) = Nrest1(ION)
                For I = 1 To 6
                    Jdirect(N, I) = Jdirect1(ION, I)
                    Vdirect(N, I) = Vdirect1(ION, I)
                Next
                Nrest1(ION) = 0
            Next
            '
            ReDim Kbound(Nbound)
            ' NBvar counts held directions only up to each node's own variable count, so
            ' directions 4–6 of a 3-variable node are ignored. Kbound marks every record as not
            ' yet listed.
            NBvar = 0
            For N = 1 To Nbound
                Kbound(N) = 1
                M = Kcomp(Nrest(N))
                K = NvarP(M)
                For I = 1 To K
                    If Jdirect(N, I) <> 0 Then
                        NBvar = NBvar + 1
                    End If
                Next
            Next
            ReDim KBfix(NBvar), VBfix(NBvar)
            ' A second selection orders held directions by compact node position, so KBfix rises
            ' with the variable index. KBfix is the variable base plus the direction; if 6
            ' variables come before the node, direction 2 gives 8.
            Ia = 0
            For N = 1 To Nbound
                Ic = 0
                For M = 1 To Nbound
                    If Kbound(M) > 0 Then
                        If Ic = 0 Then
                            IK = M : Ib = Kcomp(Nrest(M)) : Ic = 1
                        ElseIf Kcomp(Nrest(M)) < Ib Then
                            IK = M : Ib = Kcomp(Nrest(M))
                        End If
                    End If
                Next
                K = NvarP(Ib)
                Ib = NvarPSum(Ib - 1)
                For M = 1 To K
                    If Jdirect(IK, M) <> 0 Then
                        Ia = Ia + 1
                        KBfix(Ia) = Ib + M : VBfix(Ia) = Vdirect(IK, M)
                    End If
                Next
                Kbound(IK) = 0
            Next
        Else
            MsgBox("拘束条件が設定されていません！", MsgBoxStyle.OkOnly, "データエラー")
            End
        End If
        '
        '
        ReDim Lcomp(Nall)
        ' Equation numbering: every variable starts at 1, directions held at zero become 0, and
        ' the rest are renumbered consecutively. With Nall = 6 and zero restraints at 2 and 5,
        ' Lcomp = 1, 0, 2, 3, 0, 4 and Neff = 4. Positive entries rise with the variable index,
        ' which SpringSet and Store rely on.
        For N = 1 To Nall
            Lcomp(N) = 1
        Next
        '
        Icond = 0
        For N = 1 To NBvar
            If VBfix(N) = 0 Then
                Icond = Icond + 1
                Lcomp(KBfix(N)) = 0
            End If
        Next
        Neff = Nall - Icond
        ReDim Tf(Neff)
        ' Tfx, the previous solution, is allocated only for KindDPL > 0.
        If KindDPL > 0 Then ReDim Tfx(Neff)
        M = 0
        For N = 1 To Nall
            If Lcomp(N) > 0 Then M = M + 1 : Lcomp(N) = M
        Next
        '
        PosGaus(3) = 0.7745967
        PosGaus(1) = -PosGaus(3)
        PosGaus(2) = 0
        WeightG(1) = 0.5555556
        WeightG(3) = WeightG(1)
        WeightG(2) = 0.8888889

    End Sub
    ''' <summary>
    ''' Builds Tf for the single-band solve. FLoadSet assigns and must go first, while FALoadSet,
    ''' HLoadSet and GLoadSet add. HLoadSet assigns member end terms that GLoadSet then adds to, so
    ''' this order keeps both.
    ''' </summary>
    Private Sub LoadSet()
        '
        If NforceC > 0 Then Call FLoadSet(Neff)
        If NforceAC > 0 Then Call FALoadSet(Neff)
        If NsurfC > 0 Then Call HLoadSet(Neff)
        If KindGravC > 0 Then Call GLoadSet(Neff)
        '
    End Sub
    ''' <summary>
    ''' Same order as LoadSet but limited to equations 1 to nx, so values above nx, which hold
    ''' earlier passes' solutions in a split solve, stay untouched.
    ''' </summary>
    Private Sub LoadSet2(ByVal nx As Integer)
        '
        If NforceC > 0 Then Call FLoadSet(nx)
        If NforceAC > 0 Then Call FALoadSet(nx)
        If NsurfC > 0 Then Call HLoadSet(nx)
        If KindGravC > 0 Then Call GLoadSet(nx)
        '
    End Sub
    ''' <summary>
    ''' Split band solve, used when Tk holds only a window of NxF + mh − 1 rows. Passes run from
    ''' Kbase = NDmatrix down to 1, each treating equations 1 to Nxb. Each pass rebuilds the loads,
    ''' assembles and forward-eliminates block by block with Solver1D, then back-substitutes only
    ''' its last block with Solver2D. With NDmatrix 3, NxF 100 and Neff 290, it solves rows 201–290,
    ''' then 101–200, then 1–100, in 3 + 2 + 1 = 6 blocks, which is Rtotal.
    ''' </summary>
    Private Sub MatrixCalcD(ByVal istage As Integer, ByVal mh As Integer)
        '
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        Dim Cbuf, Cwork As String
        Application.DoEvents()
        Dim Rsum, Rtotal As Single
        Dim Kbase, Ik, Im, IL, Nbase, Nxb, NC, I2, K1, K2, NA, Ie, N2, Np, Nvarb As Integer
        Dim LE, I, J, K, Ke, L, KK As Integer
        Dim E, Eee, Poisson As Double
        '
        Cbuf = ""
        Rsum = 0
        Rtotal = NDmatrix * (NDmatrix + 1) / 2
        For Kbase = NDmatrix To 1 Step -1
            If Kbase = NDmatrix Then
                Nxb = Neff
            Else
                Nxb = NxF * Kbase
            End If
            '
            For I = 1 To Nxb
                Tf(I) = 0
            Next
            ' GLoadSet adds to the member end terms, so they are cleared before each pass
            ' rebuilds the loads. Otherwise self-weight would count once per pass.
            ReDim BarForce(NelemC, 2), BarYShear(NelemC, 2), BarZShear(NelemC, 2)
            ReDim BarYMoment(NelemC, 2), BarZMoment(NelemC, 2)
            Call LoadSet2(Nxb)
            If IsDisposed Then GG.Dispose() : Exit Sub

            '
            For IL = 1 To Kbase
                ' Block IL starts at global row Nbase + 1. K1 is the first window row to clear: 1
                ' for the first block, mh afterwards, because rows 1 to mh − 1 carry the previous
                ' block's tail. K2 is the last window row: NxF + mh − 1, or up to Nxb in the last
                ' block.
                Nbase = NxF * (IL - 1)
                If IL = 1 Then
                    K1 = 1
                Else
                    K1 = mh
                End If
                If IL < Kbase Then
                    K2 = NxF + mh - 1
                Else
                    K2 = Nxb - Nbase
                End If

                ' Carries the overlap: window rows NxF + 1 to NxF + mh − 1, updated but not yet
                ' pivoted, move to rows 1 to mh − 1. Their right sides already sit in Tf at global
                ' indices.
                If IL > 1 Then
                    For I = 1 To mh - 1
                        KK = NxF + I
                        For J = 1 To mh
                            Tk(I, J) = Tk(KK, J)
                        Next
                    Next
                End If
                For I = K1 To K2
                    For KK = 1 To mh
                        Tk(I, KK) = 0
                    Next
                Next
                ' NC is the number of rows this block pivots: NxF, except in the last block, which
                ' pivots all its rows.
                If IL < Kbase Then
                    NC = NxF
                Else
                    NC = K2
                End If

                LE = Nbase + K1
                NA = Nbase + K2
                ' Ke bounds the rows whose right side a restraint in this block can reach: up to
                ' mh − 1 past the block end, capped at Nxb.
                Ke = NA + mh - 1
                If Ke > Nxb Then Ke = Nxb
                Application.DoEvents()
                I2 = 0
                N2 = 0
                For Ie = 1 To NelemC
                    Cwork = "要素" + Str(Ie) + "   "
                    TimCal(1, Cbuf)
                    Cwork = Cwork + Cbuf
                    '
                    GG.Clear(Color.White)
                    GG.DrawString(Cwork, Myfont, Newbrush, 1, 1)
                    ' Elements outside the window come back with Np = 0 and are not stored.
                    If KindEC(Ie) = 0 Then
                        ElemMatrix(Ie, istage, N2, Eee, Poisson, Nbase, K1, K2, Np)
                        Nvarb = 60
                    Else
                        ElemMatrixBar(Ie, istage, Nbase, K1, K2, Np)
                        If KindEC(Ie) = 1 Then
                            Nvarb = 6
                        Else
                            Nvarb = 12
                        End If
                    End If

                    If Np > 0 Then StoreD(Nvarb, mh, Nbase, K1, K2)
                    '

                    If I2 < 99 Then
                        I2 = I2 + 1
                    Else
                        Application.DoEvents()
                        I2 = 0
                    End If
                Next Ie
                If NspringC > 0 Then SpringSetD(mh, Nbase, K1, K2)

                ' Imposes each nonzero prescribed value whose equation L lies in this block. Rows
                ' above L move their column-L term to the right side and clear it. Row L is saved
                ' in VBmat, replaced by an identity row, and gets Tf = value. Rows below L use the
                ' saved row, because K(I2, L) = K(L, I2) sits in row L, which has already been
                ' overwritten.
                For K = 1 To NBvar
                    L = Lcomp(KBfix(K))
                    If LE <= L And L <= NA Then
                        E = VBfix(K)
                        For I2 = Nbase + 1 To Ke
                            I = I2 - Nbase
                            If I2 < L Then
                                Ik = L - I2 + 1
                                If Ik <= mh Then
                                    Tf(I2) = Tf(I2) - Tk(I, Ik) * E
                                    Tk(I, Ik) = 0
                                End If

                            ElseIf I2 = L Then
                                For Ik = 1 To mh
                                    VBmat(K, Ik) = Tk(I, Ik)
                                    If Ik = 1 Then
                                        Tk(I, Ik) = 1
                                    Else
                                        Tk(I, Ik) = 0
                                    End If
                                Next
                                Tf(I2) = E
                            Else
                                Ik = I2 - L + 1
                                If Ik <= mh Then Tf(I2) = Tf(I2) - VBmat(K, Ik) * E
                            End If
                        Next
                    End If
                Next
                ' In the last block of a reduced pass, columns beyond Nxb belong to unknowns
                ' solved earlier. Their terms move to the right side using those values in Tf and
                ' are then cleared. For row I, the first such column is K = NC − I + 2, global Nxb
                ' + 1.
                If Kbase < NDmatrix And IL = Kbase Then
                    For I = NC - mh + 2 To NC
                        For K = NC - I + 2 To mh
                            Im = Nbase + I
                            I2 = Im + K - 1
                            Tf(Im) = Tf(Im) - Tk(I, K) * Tf(I2)
                            Tk(I, K) = 0
                        Next
                    Next
                End If
                K1 = Nbase + 1
                K2 = Nbase + NC
                ' Forward-eliminates the NC pivot rows of this window, whose right sides are
                ' global rows K1 to K2.
                Call Solver1D(mh, K1, K2, NA)

                Application.DoEvents()

                If KindDPL = 0 Then
                    Rsum = Rsum + 1
                    ' Progress rises toward 80 % over the Rtotal blocks, but only when KindDPL =
                    ' 0.
                    ProgressBar1.Value = CInt(80 * Rsum / Rtotal)
                End If
            Next IL
            '
            Nbase = NxF * (Kbase - 1)
            K1 = Nbase + 1
            K2 = Nxb
            Call Solver2D(mh, K1, K2)
            Application.DoEvents()
            '
        Next Kbase
        GG.Dispose() : Myfont.Dispose() : Newbrush.Dispose()
    End Sub
    ''' <summary>
    ''' Chooses one full band (NDmatrix = 1) or a split band and allocates Tk. The full band needs
    ''' about 8 × Neff × mb bytes plus 5 %; if that is under 1000 × FreeMemoryGet(), one block is
    ''' used. Otherwise NDmatrix follows from how many rows fit, and each block gets NxF = ⌈Neff /
    ''' NDmatrix⌉ rows. Too little memory, or a last block shorter than mb, ends the program.
    ''' </summary>
    Private Sub MemorySet(ByVal mb As Integer)
        Dim M, NX As Integer
        Dim Zalem, Zmem, Zsize As Single
        '
        Zalem = 1000 * FreeMemoryGet()
        Zmem = 8.0 * Neff * mb * 1.05
        If Zmem < Zalem Then
            NDmatrix = 1
        Else
            ' The smallest split needs 8(mb + 10)(mb + 100) bytes, and the message rounds it up to
            ' tenths of GB; for example, 2.35e9 gives (23 + 1)/10 = 2.4.
            Zmem = 8.0 * (mb + 10) * (mb + 100)
            If Zmem > Zalem Then
                Zsize = Zmem / 100000000.0
                Zmem = (Int(Zsize) + 1) / 10
                MsgBox("バンド幅が大き過ぎるため、配列変数のメモリーが足りません！" + vbCrLf _
                + "バンドマトリックス法で必要な空きメモリー容量は約" + Str(Zmem) _
                + "ＧＢです。", MsgBoxStyle.OkOnly, "メモリー不足")
                End
            End If
            ' Rows that fit: free / 8 / (mb + 10) − mb. With 8e8 free and mb = 90 that is 999910
            ' rows, and Neff = 2000000 gives CInt(2.0002 + 1) = 3 blocks.
            Zsize = Zalem / 8 / (mb + 10) - mb
            NDmatrix = CInt(Neff / Zsize + 1)
            '
        End If
        '
        If NDmatrix = 1 Then
            ReDim Tk(Neff, mb)
            '
        Else
            ReDim VBmat(NBvar, mb)
            M = 0
            ' NxF rounds up. For example, Neff 1001 with NDmatrix 4 gives NxF 251, leaving 1001 −
            ' 753 = 248 rows for the last block, which must be at least mb.
            NxF = Int(Neff / NDmatrix)
            '
            If Neff Mod NDmatrix > 0 Then NxF = NxF + 1

            If (Neff - NxF * (NDmatrix - 1)) < mb Then
                M = 1
            End If
            If M = 0 Then
                ' The window holds NxF rows plus mb − 1 overlap rows; a failed allocation ends the
                ' program, as a band too wide does above.
                Try
                    ReDim Tk(NxF + mb - 1, mb)
                Catch
                    MsgBox("ＦＥＭ行列の分割メモリーがオーバーしました！" + vbCrLf _
                           + "自動分割の分割数" + LTrim(Str(NDmatrix)) + "では不足です。", _
                           MsgBoxStyle.OkOnly, "メモリーエラー")
                    End
                End Try
            Else
                '
                NX = Int(Neff / (mb + 1))
                MsgBox("ＦＥＭ行列分割数が大きすぎます！" + _
                       vbCrLf + "自動分割の分割数" + LTrim(Str(NDmatrix)) + _
                       "を" + Str(NX) + "以下にできません。", MsgBoxStyle.OkOnly, "計算条件エラー")
                End
            End If

            '
        End If
        '
    End Sub
    ''' <summary>
    ''' Shows the estimated remaining time: elapsed seconds b1 scaled by rmesh / crate, the
    ''' remaining fraction over the done fraction. A negative elapsed value is moved up by one day.
    ''' For example, 120 s with 0.25 done and 0.75 left gives 360 s, shown as " 0h 6min 1s".
    ''' </summary>
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)
        Dim GG As Graphics = PictureBox1.CreateGraphics
        Dim Cbuf As String
        Dim Ctim As String = ""
        Dim b2 As Single
        '
        If b1 < 0 Then b1 = b1 + 86400
        b2 = b1 * rmesh / crate
        TimConv(Ctim, b2)
        Cbuf = "残り " + Ctim

        GG.Clear(Color.White)
        GG.DrawString(Cbuf, New Font("ＭＳ ゴシック", 9), _
                      Brushes.Black, 1, 1)
        GG.Dispose()
        '
    End Sub
    ''' <summary>
    ''' Opens the result file at Fy, replacing any existing file, and writes the heading, Title and
    ''' the input file name Fm.
    ''' </summary>
    Private Sub ResFile1U()
        '
        SwK = New StreamWriter(Fy)
        SwK.WriteLine("＜＜複合３次元構造解析の計算結果＞＞")
        SwK.WriteLine(Title)
        Dim Cbuf As String = "［入力データファイル］," + Fm
        SwK.WriteLine(Cbuf)
        '
        SwK.WriteLine(DotLine)
        '
    End Sub
    ''' <summary>
    ''' Writes the split count (only when split), then Neff, the half bandwidth Mb, and the element
    ''' count of Tk including index 0: (rows + 1)(Mb + 1), where rows is Neff or the window NxF + Mb
    ''' − 1. For example, Neff 1000 and Mb 50 unsplit give 1001 × 51 = 51051.
    ''' </summary>
    Private Sub ResFile2(ByVal Mb As Integer)
        Dim Nrow, Ne As Integer
        Dim Cbuf As String

        If NDmatrix > 1 Then
            Cbuf = "ＦＥＭ行列分割数," + Str(NDmatrix)
            SwK.WriteLine(Cbuf)
        End If
        SwK.WriteLine(DotLine)
        SwK.WriteLine("＊＊＊ 計算結果（バンドマトリックス法） ＊＊＊")
        Cbuf = "計算マトリックスの変数個数、ハーフバンド幅、保存インデックス数"
        SwK.WriteLine(Cbuf)
        If NDmatrix = 1 Then
            Nrow = Neff
        Else
            Nrow = NxF + Mb - 1
        End If
        Ne = (Nrow + 1) * (Mb + 1)
        Cbuf = "   " + Str(Neff) + ",   " + Str(Mb) + ",   " + Str(Ne)
        SwK.WriteLine(Cbuf)
        SwK.WriteLine(DotLine)

    End Sub
    ''' <summary>
    ''' Writes the iteration summary (only for KindDPL &gt; 0: count nk, converged or not by iconv,
    ''' and the ratio eps). Then it writes the translations of every node and the rotations of nodes
    ''' with more than 3 variables. A direction held at zero reads Tf(0), which stays 0 in this
    ''' file.
    ''' </summary>
    Private Sub ResFile3(ByVal iconv As Integer, ByVal nk As Integer, ByVal eps As Single)
        Dim Cbuf As String
        Dim N, I, J As Integer
        Dim Ebuf(6) As Single
        '
        If KindDPL > 0 Then
            SwK.WriteLine("大変形計算を適用")
            If iconv = 0 Then
                Cbuf = "非収束計算回数," + Str(nk)
            Else
                Cbuf = "収束計算回数," + Str(nk)
            End If
            SwK.WriteLine(Cbuf)
            Cbuf = "誤差率," + Str(eps)
            SwK.WriteLine(Cbuf)
            SwK.WriteLine(DotLine)
        End If
        SwK.WriteLine("＊＊ 変位の出力１ ＊＊")
        SwK.WriteLine("＜節点番号、δX、δY、δZ＞")
        For N = 1 To NpointC
            I = NvarPSum(Kcomp(N) - 1)
            For J = 1 To 3
                Ebuf(J) = Tf(Lcomp(I + J))
                ' Compares by magnitude but keeps the signed value; on a tie the earlier node
                ' stays.
                If Math.Abs(Ebuf(J)) > Math.Abs(DispMax(J)) Then
                    DispMax(J) = Ebuf(J)
                    KDispMax(J) = N
                End If
            Next J
            Cbuf = Str(N) + ",  " + Str(Ebuf(1)) + ",  " + Str(Ebuf(2))
            Cbuf = Cbuf + ",  " + Str(Ebuf(3))
            SwK.WriteLine(Cbuf)
        Next
        '
        SwK.WriteLine("＊＊ 変位の出力２ ＊＊")
        SwK.WriteLine("＜節点番号、θx、θy、θz＞")
        For N = 1 To NpointC
            If NvarP(Kcomp(N)) > 3 Then
                '
                I = NvarPSum(Kcomp(N) - 1)
                For J = 4 To 6
                    Ebuf(J) = Tf(Lcomp(I + J))
                    If Math.Abs(Ebuf(J)) > Math.Abs(DispMax(J)) Then
                        DispMax(J) = Ebuf(J)
                        KDispMax(J) = N
                    End If
                Next J
                Cbuf = Str(N) + ",  " + Str(Ebuf(4)) + ",  " + Str(Ebuf(5))
                Cbuf = Cbuf + ",  " + Str(Ebuf(6))
                SwK.WriteLine(Cbuf)
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Writes the extremes summary and builds CalcRes for the final message. For displacements all
    ''' six are written, but only translations go to CalcRes; all ten solid stress items go to both.
    ''' Member items get a max row each and a min row for items 0–8; only σf and items 7–10 go to
    ''' CalcRes.
    ''' </summary>
    Private Sub ResFile4()
        Dim CbuT As String = ""
        Dim Cbuf, Cbuf2 As String
        Dim KS As String
        Dim J, K, N1 As Integer
        '
        SwK.WriteLine(DotLine)
        Cbuf = "＜最大値データ（変位）＞"
        SwK.WriteLine(Cbuf)
        CalcRes = Cbuf
        Cbuf = "注）絶対値の最大。"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        Cbuf = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        For J = 1 To 6
            Select Case J
                Case 1
                    Cbuf = "δX"
                Case 2
                    Cbuf = "δY"
                Case 3
                    Cbuf = "δZ"
                Case 4
                    Cbuf = "θX"
                Case 5
                    Cbuf = "θY"
                Case 6
                    Cbuf = "θZ"
            End Select
            Cbuf = Cbuf + ",  "
            ' Pads to column 10 before the value and column 30 before the node; for example, "δX,
            ' " is 5 characters and gets 5 spaces.
            Cbuf = Cbuf + Space(10 - Len(Cbuf)) + Str(DispMax(J)) + ",  "
            Cbuf = Cbuf + Space(30 - Len(Cbuf)) + Str(KDispMax(J))
            SwK.WriteLine(Cbuf)
            If J < 4 Then CalcRes = CalcRes + Cr + Cbuf
        Next J
        '
        Cbuf = "＜最大値データ（立体要素の応力）＞"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        Cbuf = "注）σmax、σminは正負込みの最大、最小。その他は絶対値の最大。"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        Cbuf = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        For J = 1 To 10
            Select Case J
                Case 1
                    Cbuf = "σx"
                Case 2
                    Cbuf = "σy"
                Case 3
                    Cbuf = "σz"
                Case 4
                    Cbuf = "τxy"
                Case 5
                    Cbuf = "τyz"
                Case 6
                    Cbuf = "τzx"
                Case 7
                    Cbuf = "σmax"
                Case 8
                    Cbuf = "σmin"
                Case 9
                    Cbuf = "τmax"
                Case 10
                    Cbuf = "σmises"
            End Select
            Cbuf = Cbuf + ",  "
            Cbuf = Cbuf + Space(10 - Len(Cbuf)) + Str(StMax(J)) + ",  "
            Cbuf = Cbuf + Space(30 - Len(Cbuf)) + Str(KStMax(J))
            SwK.WriteLine(Cbuf)
            CalcRes = CalcRes + Cr + Cbuf
        Next J
        Cbuf = "＜最大値データ（部材要素の応力・軸力等）＞"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        Cbuf = "注）正負の最大、最小。"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        Cbuf = "変数項目、    変数値、         要素番号、   節点番号"
        SwK.WriteLine(Cbuf)
        CalcRes = CalcRes + Cr + Cbuf
        For J = 0 To 10
            Select Case J
                Case 0
                    CbuT = "軸σf "
                    N1 = 5
                Case 1
                    CbuT = "軸力 "
                    N1 = 6
                Case 2
                    CbuT = "剪断ＦyB "
                    N1 = 2
                Case 3
                    CbuT = "剪断ＦzB "
                    N1 = 2
                Case 4
                    CbuT = "捩りＭxB "
                    N1 = 2
                Case 5
                    CbuT = "曲げＭyB "
                    N1 = 2
                Case 6
                    CbuT = "曲げＭzB "
                    N1 = 2
                Case 7
                    CbuT = "曲げσb "
                    N1 = 3
                Case 8
                    CbuT = "合計σA "
                    N1 = 3
                Case 9
                    CbuT = "剪断τA "
                    N1 = 3
                Case 10
                    CbuT = "捩りτp "
                    N1 = 3
            End Select
            For K = 1 To 2
                Select Case K
                    Case 1
                        Cbuf = CbuT + "max," + Space(N1)
                        Cbuf2 = Str(Zfmax(J))
                        KS = Space(16 - Len(Cbuf2))
                        Cbuf = Cbuf + Cbuf2 + "," + KS
                        Cbuf2 = Str(KEfmax(J))
                        KS = Space(12 - Len(Cbuf2))
                        Cbuf = Cbuf + Cbuf2 + "," + KS + Str(KPfmax(J))
                        SwK.WriteLine(Cbuf)
                        If J = 0 Or J > 6 Then CalcRes = CalcRes + Cr + Cbuf
                    Case 2
                        ' Items 9 and 10 have no minimum row, matching FMaxMin, which keeps only
                        ' their maxima.
                        If J < 9 Then
                            Cbuf = CbuT + "min," + Space(N1)
                            Cbuf2 = Str(Zfmin(J))
                            KS = Space(16 - Len(Cbuf2))
                            Cbuf = Cbuf + Cbuf2 + "," + KS
                            Cbuf2 = Str(KEfmin(J))
                            KS = Space(12 - Len(Cbuf2))
                            Cbuf = Cbuf + Cbuf2 + "," + KS + Str(KPfmin(J))
                            SwK.WriteLine(Cbuf)
                            If J = 0 Or J > 6 Then CalcRes = CalcRes + Cr + Cbuf
                        End If
                End Select
            Next K
        Next J
        '
    End Sub
    ''' <summary>
    ''' Imposes value ub on equation k in the full band while keeping it symmetric. Column-k terms
    ''' of rows above move to the right side, row k's terms move to the right sides of rows below,
    ''' all cleared; then the diagonal becomes 1 and Tf(k) = ub. It must run after Store and
    ''' SpringSet and before Solver1. For mb = 3 and k = 5, rows 3 and 4 lose offsets 3 and 2, and
    ''' rows 6 and 7 use Tk(5, 2) and Tk(5, 3).
    ''' </summary>
    Private Sub RestCond(ByVal k As Integer, ByVal mb As Integer, ByVal ub As Double)
        Dim M, I, ICC, IMAX As Integer
        '
        If k > 1 Then
            ' ICC is the first row whose band reaches column k, never below 1.
            ICC = k - mb + 1
            If ICC < 1 Then ICC = 1
            For M = ICC To k - 1
                I = k - M + 1
                If ub <> 0 Then Tf(M) = Tf(M) - Tk(M, I) * ub
                Tk(M, I) = 0
            Next
        End If
        '
        If k < Neff Then
            IMAX = mb
            ' Near the end, row k's band is shorter: IMAX = Neff − k + 1.
            If k + mb - 1 > Neff Then IMAX = Neff - k + 1
            For I = 2 To IMAX
                If ub <> 0 Then
                    M = k + I - 1
                    Tf(M) = Tf(M) - Tk(k, I) * ub
                End If
                Tk(k, I) = 0
            Next
        End If
        '
        Tk(k, 1) = 1
        Tf(k) = ub
        '
    End Sub
    ''' <summary>
    ''' Forward elimination of the symmetric band in Tk. Each pivot row is scaled into Ua and
    ''' Tf(KBase) is divided by the pivot, but the Tk row keeps its unscaled values, which Solver2
    ''' relies on when it divides by Tk(K, 1). Because only the upper half is stored, the multiplier
    ''' for row K3 is Tk(KBase, J), the mirror of the entry below the pivot. The last row, which
    ''' eliminates nothing, only has Tf(Neff) divided by its pivot.
    ''' </summary>
    Private Sub Solver1(ByVal mb As Integer)
        Dim Cbuf, crem As String
        Dim N, J, K, L, K2, K3, IGA, KBase As Integer
        Dim crate, rmem, cfin, Rr, sum, T0, T1 As Single
        Dim Ep As Double
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        '
        crem = ""
        ' Progress state: crate starts at 0.8 and drops by 0.06 at each update, which comes about
        ' every Neff/10 rows as cfin counts down from rmem.
        crate = 0.8
        rmem = Neff / 10 - 0.001
        cfin = rmem
        IGA = 0
        Dim Timsta As Date = Now
        T0 = TimeLap(Timst, Timsta)  '初期設定にかかった時間を計算
        Application.DoEvents()

        N = 0
        For KBase = 1 To Neff
            L = mb
            ' Band length of this row, shortened in the last mb − 1 rows; for example, Neff 100,
            ' mb 5 and KBase 98 give 3.
            If KBase + mb - 1 > Neff Then L = Neff - KBase + 1
            Ep = Tk(KBase, 1)
            ' A zero pivot (a singular stiffness) reports the row and ends the program, as the
            ' skyline solver does.
            If Ep = 0 Then
                Cbuf = "pivotvalue=0 AT k=" + Str(KBase)
                Cbuf = Cbuf + vbCrLf + "計算を終了させます！"
                MsgBox(Cbuf, MsgBoxStyle.OkOnly, "計算エラー")
                End
            End If
            For K = 2 To L
                Ua(K) = Tk(KBase, K) / Ep
            Next
            Tf(KBase) = Tf(KBase) / Ep
            For J = 2 To L
                Ep = Tk(KBase, J)
                If Ep <> 0 Then
                    ' Row K3 = KBase + J − 1 loses Ep times the scaled pivot row. Column K of the
                    ' pivot row lands at band column K − J + 1 of row K3.
                    K3 = J + KBase - 1
                    For K = J To L
                        If Ua(K) <> 0 Then
                            K2 = K - J + 1
                            Tk(K3, K2) = Tk(K3, K2) - Ep * Ua(K)
                        End If
                    Next
                    Tf(K3) = Tf(K3) - Ep * Tf(KBase)
                End If
            Next

            cfin = cfin - 1
            If cfin <= 0 Then
                Cbuf = "ｿﾙﾊﾞｰ1  k=" + Str(KBase) + "  "
                Call TimCal(1, crem)
                Cbuf = Cbuf + crem
                GG.Clear(Color.White)
                GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
                '
                crate = crate - 0.06
                Rr = 1 - crate
                sum = crate * Fw1 + Rr * Fw2
                If KindDPL = 0 Then
                    ProgressBar1.Value = CInt(100 * sum / Fw2)
                    '
                    If IGA > 0 And IGA < 9 Then
                        Dim Timend As Date = Now
                        T1 = TimeLap(Timst, Timend)  ' 現在の時間と初期設定にかかった時間を計算
                        T1 = T1 - T0                  ' 残り処理
                        ReqTime(Rr - 0.23, crate, T1)
                    End If
                End If
                '
                IGA = IGA + 1
                cfin = rmem
            End If
            '
            If N < 999 Then
                N = N + 1
            Else
                Application.DoEvents()
                N = 0
            End If
        Next KBase
        GG.Dispose()
        '
    End Sub
    ''' <summary>
    ''' Forward elimination on one window of the split band, as Solver1 does on the full band.
    ''' Window row IW pairs with global right-side row IW + k1 − 1, and rows k1 to k2 are pivoted.
    ''' Updates reach up to mh − 1 rows past the last pivot, and MatrixCalcD carries those rows to
    ''' the next block.
    ''' </summary>
    Private Sub Solver1D(ByVal mh As Integer, ByVal k1 As Integer, _
                         ByVal k2 As Integer, ByVal nn As Integer)
        Dim Cbuf, crem As String
        Dim N, J, ip0, im0, IW, K, Kc As Integer
        Dim crate, rmem As Single
        Dim Ep As Double
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        '
        crem = ""
        Cbuf = "ｿﾙﾊﾞｰ1D 計算中   "
        Call TimCal(1, crem)
        Cbuf = Cbuf + crem
        GG.Clear(Color.White)
        GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
        ' The status label refreshes about once per tenth of the block's rows.
        crate = (k2 - k1 + 1) / 10 - 0.001
        '
        rmem = crate
        Application.DoEvents()
        N = 0
        For IW = 1 To (k2 - k1 + 1)
            ip0 = mh
            If IW + mh - 1 > nn Then ip0 = nn - IW + 1
            Ep = Tk(IW, 1)
            For K = 2 To ip0 : Ua(K) = Tk(IW, K) / Ep : Next
            Tf(IW + k1 - 1) = Tf(IW + k1 - 1) / Ep
            For J = 2 To ip0
                Ep = Tk(IW, J)
                If Ep <> 0 Then
                    im0 = J + IW - 1
                    For K = J To ip0
                        If Ua(K) <> 0 Then
                            Kc = K - J + 1
                            Tk(im0, Kc) = Tk(im0, Kc) - Ep * Ua(K)
                        End If
                    Next
                    Tf(im0 + k1 - 1) = Tf(im0 + k1 - 1) - _
                      Ep * Tf(IW + k1 - 1)
                End If
            Next

            rmem = rmem - 1
            If rmem <= 0 Then
                Cbuf = "ｿﾙﾊﾞｰ1D  k=" + Str(IW) + "  "
                Call TimCal(1, crem)
                Cbuf = Cbuf + crem
                GG.Clear(Color.White)
                GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
                '
                rmem = crate
            End If
            If N < 999 Then
                N = N + 1
            Else
                Application.DoEvents()
                N = 0
            End If
        Next IW
        '
        GG.Dispose() : Myfont.Dispose() : Newbrush.Dispose()
        '
    End Sub
    ''' <summary>
    ''' Back substitution after Solver1. Tf(K) is already divided by its pivot while Tk's row is
    ''' not, so x_K = Tf(K) − (Σ Tk(K, J)·x_(K+J−1)) / Tk(K, 1). Tf(Neff) is already final, so the
    ''' loop starts at Neff − 1, and Tf ends holding the solution.
    ''' </summary>
    Private Sub Solver2(ByVal Mb As Integer)
        '
        Dim Cbuf, crem As String
        Dim Ep As Double
        Dim J, K, L, K3 As Integer
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        '
        crem = ""
        Cbuf = "ｿﾙﾊﾞｰ2 計算中   "
        Call TimCal(1, crem)
        Cbuf = Cbuf + crem
        GG.Clear(Color.White)
        GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
        '
        For K = Neff - 1 To 1 Step -1
            Ep = 0
            L = Mb
            If K + Mb - 1 > Neff Then L = Neff - K + 1
            For J = 2 To L
                K3 = J + K - 1
                Ep = Ep + Tk(K, J) * Tf(K3)
            Next
            Tf(K) = Tf(K) - Ep / Tk(K, 1)
        Next
        GG.Dispose()
        '
    End Sub
    ''' <summary>
    ''' Back substitution over global rows k1 to k2, with window row K − k1 + 1. Columns beyond k2
    ''' read Tf values solved in earlier passes; in a reduced pass MatrixCalcD has cleared the band
    ''' terms that reach past Nxb.
    ''' </summary>
    Private Sub Solver2D(ByVal Mh As Integer, ByVal k1 As Integer, _
                         ByVal k2 As Integer)
        Dim Cbuf, crem As String
        Dim Ep As Double
        Dim J, K, L As Integer
        Dim KB, K3 As Integer
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        '
        crem = ""
        Cbuf = "ｿﾙﾊﾞｰ2D 計算中   "
        Call TimCal(1, crem)
        Cbuf = Cbuf + crem
        GG.Clear(Color.White)
        GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
        For K = k2 To k1 Step -1
            KB = K - k1 + 1
            Ep = 0
            L = Mh
            If K + Mh - 1 > Neff Then L = Neff - K + 1
            For J = 2 To L
                K3 = J + K - 1
                Ep = Ep + Tk(KB, J) * Tf(K3)
            Next
            Tf(K) = Tf(K) - Ep / Tk(KB, 1)
        Next
        '
        GG.Dispose() : Myfont.Dispose() : Newbrush.Dispose()
        '
    End Sub
    ''' <summary>
    ''' Adds springs to the full band. A ground spring (second node 0) lowers the node's three
    ''' translation diagonals by CspringC and adds FspringC to Tf. A two-node spring uses the
    ''' cosines n from CosCalc2. Each node's own block gets −CspringC·n nᵀ and force ±FspringC·n (+
    ''' at the first node). The cross block +CspringC·n nᵀ is stored once, from the node with the
    ''' smaller variable base, so the offset M − N + 1 stays positive.
    ''' </summary>
    Private Sub SpringSet()
        Dim I, J, JL, K, L, M, N, N1, N2, IP As Integer
        Dim R As Single
        Dim Cosb(3), V1(3), V2(3), Cbuf(3), Fbuf(3) As Single
        '
        For I = 1 To NspringC
            If KPspringC(I, 2) = 0 Then
                J = NvarPSum(Kcomp(KPspringC(I, 1)) - 1)
                For K = 1 To 3
                    J = J + 1
                    N = Lcomp(J)
                    If N > 0 Then
                        Tk(N, 1) = Tk(N, 1) - CspringC(I, K)
                        Tf(N) = Tf(N) + FspringC(I, K)
                    End If
                Next
            Else
                N1 = KPspringC(I, 1)
                N2 = KPspringC(I, 2)
                V1(1) = Xdata(N1)
                V1(2) = Ydata(N1)
                V1(3) = Zdata(N1)
                V2(1) = Xdata(N2)
                V2(2) = Ydata(N2)
                V2(3) = Zdata(N2)
                CosCalc2(V1, V2, Cosb)
                For J = 1 To 3
                    Cbuf(J) = CspringC(I, 1) * Cosb(J)
                    Fbuf(J) = FspringC(I, 1) * Cosb(J)
                Next
                N1 = NvarPSum(Kcomp(N1) - 1)
                N2 = NvarPSum(Kcomp(N2) - 1)
                For IP = 1 To 2
                    If IP = 1 Then
                        J = N1
                        R = 1
                    Else
                        J = N2
                        R = -1
                    End If
                    For K = 1 To 3
                        J = J + 1
                        N = Lcomp(J)
                        If N > 0 Then
                            Tk(N, 1) = Tk(N, 1) - Cbuf(K) * Cosb(K)
                            Tf(N) = Tf(N) + R * Fbuf(K)
                            If K < 3 Then
                                ' Upper triangle of the node's own block: component L > K of the
                                ' same node sits at variable J − K + L.
                                For L = K + 1 To 3
                                    JL = J - K + L
                                    M = Lcomp(JL)
                                    If M > 0 Then Tk(N, M - N + 1) = Tk(N, M - N + 1) - Cbuf(K) * Cosb(L)
                                Next
                            End If
                            If IP = 1 And N1 < N2 Then
                                For L = 1 To 3
                                    JL = N2 + L
                                    M = Lcomp(JL)
                                    If M > 0 Then Tk(N, M - N + 1) = Tk(N, M - N + 1) + Cbuf(K) * Cosb(L)
                                Next
                            ElseIf IP = 2 And N2 < N1 Then
                                For L = 1 To 3
                                    JL = N1 + L
                                    M = Lcomp(JL)
                                    If M > 0 Then Tk(N, M - N + 1) = Tk(N, M - N + 1) + Cbuf(K) * Cosb(L)
                                Next
                            End If
                        End If
                    Next
                Next
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Split-band version, handling ground springs only and only for equations in the current
    ''' window, stored at window row N − nbase. A spring between two nodes ends the program with a
    ''' message.
    ''' </summary>
    Private Sub SpringSetD(ByVal mh As Integer, ByVal nbase As Integer, _
                           ByVal i1 As Integer, ByVal i2 As Integer)
        Dim I, J, K, N, N1, N2 As Integer
        '
        N1 = nbase + i1
        N2 = nbase + i2
        '
        For I = 1 To NspringC
            If KPspringC(I, 2) = 0 Then
                N = KPspringC(I, 1)
                K = NvarPSum(Kcomp(N) - 1)
                For J = 1 To 3
                    K = K + 1 : N = Lcomp(K)
                    If N1 <= N And N <= N2 Then
                        Tk(N - nbase, 1) = Tk(N - nbase, 1) - CspringC(I, J)
                        Tf(N) = Tf(N) + FspringC(I, J)
                    End If
                Next
            Else
                MsgBox("バンドマトリックス法の分割計算は、節点間バネに対応していません！", _
                       MsgBoxStyle.OkOnly, "計算中止")
                End
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Scatters the element matrix's upper triangle into the band. An equation pair goes to the
    ''' smaller equation's row at offset |Ip − Jp| + 1, which holds because Ek is symmetric. For
    ''' example, Ip = 10 and Jp = 7 add Ek(I, J) to Tk(7, 4). Pairs with equation 0 are dropped. The
    ''' renumbering must keep every pair within the band width mb.
    ''' </summary>
    Private Sub Store(ByVal Nvarb As Integer)
        Dim I, J, Ip, Jp As Integer
        '
        For I = 1 To Nvarb
            Ip = NPrefer(I)
            If Ip > 0 Then
                For J = I To Nvarb
                    Jp = NPrefer(J)
                    If Jp > 0 Then
                        If Ip > Jp Then
                            Tk(Jp, Ip - Jp + 1) = Tk(Jp, Ip - Jp + 1) + Ek(I, J)
                        Else
                            Tk(Ip, Jp - Ip + 1) = Tk(Ip, Jp - Ip + 1) + Ek(I, J)
                        End If
                    End If
                Next J
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Window version of Store: only pairs whose smaller equation lies in nbase + i1 to nbase + i2
    ''' are added, at window row (smaller equation − nbase).
    ''' </summary>
    Private Sub StoreD(ByVal Nvarb As Integer, _
                       ByVal mh As Integer, _
                       ByVal nbase As Integer, ByVal i1 As Integer, _
                       ByVal i2 As Integer)
        Dim I, J, L, M, NSP, N2, Ip, Jp As Integer
        '
        NSP = nbase + i1
        N2 = nbase + i2
        For I = 1 To Nvarb
            Ip = NPrefer(I)
            If Ip > 0 Then
                For J = I To Nvarb
                    Jp = NPrefer(J)
                    If Jp > 0 Then
                        If Ip > Jp Then
                            If NSP <= Jp And Jp <= N2 Then
                                L = Jp - nbase
                                M = Ip - Jp + 1
                                Tk(L, M) = Tk(L, M) + Ek(I, J)
                            End If
                        ElseIf NSP <= Ip And Ip <= N2 Then
                            L = Ip - nbase
                            M = Jp - Ip + 1
                            Tk(L, M) = Tk(L, M) + Ek(I, J)
                        End If
                    End If
                Next J
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Nodal stresses of the solids. Each solid's 60 displacements go into Eu, and ElemMatrix in
    ''' the stress pass fills Sgaus at the Gauss points. Tr maps these to the 20 nodes, and the
    ''' results are summed per compact node with a count in Nw. A node prints the average over the
    ''' solid elements sharing it; nodes with no solid element are skipped. StressOut adds principal
    ''' stresses, τmax and von Mises.
    ''' </summary>
    Private Sub StressCalc(ByVal mh As Integer)
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Cbuf, crem As String
        Dim N, K, J, L, M, KD, KB, Ie, Ic, Im1 As Integer
        Dim Ee, Rn, S1, S2, S3, S4, S5, S6 As Double
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        '
        crem = ""
        Cbuf = "応力 計算中   "
        Call TimCal(1, crem)
        Cbuf = Cbuf + crem
        GG.Clear(Color.White)
        GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
        '
        Call TrSet(Tr)
        '
        KB = 1
        For N = 1 To NpointC
            Nw(N) = 0
            For L = 1 To 6
                Tp(N, L) = 0
            Next
        Next
        Application.DoEvents()
        K = 0
        For L = 1 To NelemC
            If KindEC(L) = 0 Then
                Ic = 0
                For N = 1 To 20
                    Ie = NNelemC(L, N)
                    KD = NvarPSum(Kcomp(Ie) - 1)
                    For M = 1 To 3
                        Ic = Ic + 1 : KD = KD + 1
                        Eu(Ic) = Tf(Lcomp(KD))
                    Next
                Next
                Ic = 0
                ' istage is KB = 1. Im1 starts at 0 and carries the cached material number, and Ic
                ' is passed as kset, which the stress pass leaves alone.
                ElemMatrix(L, KB, Im1, Ee, Rn, 0, 0, 0, Ic)

                For N = 1 To 20
                    For J = 1 To 6
                        Spoint(N, J) = 0
                        For Ic = 1 To 27
                            Spoint(N, J) = Spoint(N, J) + Tr(N, Ic) * Sgaus(Ic, J)
                        Next
                    Next
                Next
                '
                For N = 1 To 20
                    Ie = Kcomp(NNelemC(L, N))
                    Nw(Ie) = Nw(Ie) + 1
                    For J = 1 To 6
                        Tp(Ie, J) = Tp(Ie, J) + Spoint(N, J)
                    Next
                Next
            End If
            If K < 99 Then
                K = K + 1
            Else
                Application.DoEvents()
                K = 0
            End If
        Next
        '
        SwK.WriteLine(DotLine)
        SwK.WriteLine("＊＊ 立体要素の節点応力の出力 ＊＊")
        Cbuf = "＜節点番号、σx、σy、σz、τxy、τyz、τzx、"
        Cbuf = Cbuf + "σmax、σmin、τmax、σmises＞"
        SwK.WriteLine(Cbuf)
        Application.DoEvents()
        K = 0
        For N = 1 To NpointC
            Ie = Kcomp(N)
            If Nw(Ie) > 0 Then
                ' Average over Nw(Ie) elements; for example, a node shared by 4 solids with summed
                ' σx = 400 gets 100.
                S1 = Tp(Ie, 1) / Nw(Ie)
                S2 = Tp(Ie, 2) / Nw(Ie)
                S3 = Tp(Ie, 3) / Nw(Ie)
                S4 = Tp(Ie, 4) / Nw(Ie)
                S5 = Tp(Ie, 5) / Nw(Ie)
                S6 = Tp(Ie, 6) / Nw(Ie)
                StressOut(N, S1, S2, S3, S4, S5, S6)
            End If
            If K < 999 Then
                K = K + 1
            Else
                Application.DoEvents()
                K = 0
            End If
        Next
        '
    End Sub
    ''' <summary>
    ''' Writes one node's stresses with σmax, σmin, τmax and von Mises, and updates StMax and
    ''' KStMax. The principal stresses are the roots of λ³ − I1λ² + I2λ − I3 = 0, stored in Eu(2),
    ''' Eu(1), Eu(0) as −I1, I2, −I3. The cubic's stationary points Zc and Chin bound the smallest
    ''' and largest roots from outside, and EquaCalc searches beyond each.
    ''' </summary>
    Private Sub StressOut(ByVal ip As Integer, _
                           ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, _
                           ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double)
        Dim N, IC As Integer
        Dim S1, S2, S3, Rleft, Rright, SG, Root, Zc, Chin, Rmax, Rmin As Double
        Dim Eu(2) As Double
        Dim Zbuf(10) As Single
        Dim Cbuf As String
        '
        Zbuf(1) = sx
        Zbuf(2) = sy
        Zbuf(3) = sz
        Zbuf(4) = txy
        Zbuf(5) = tyz
        Zbuf(6) = tzx
        '
        Eu(2) = -(sx + sy + sz)
        S1 = sx * sy + sy * sz + sz * sx
        S2 = txy * txy + tyz * tyz + tzx * tzx
        Eu(1) = S1 - S2
        S1 = sx * sy * sz
        S2 = sx * tyz * tyz + sy * tzx * tzx + sz * txy * txy
        S3 = 2 * txy * tyz * tzx
        Eu(0) = -(S1 - S2 + S3)
        '
        S1 = Eu(2) ^ 2 - 3 * Eu(1)
        S2 = Math.Sqrt(S1)
        Zc = (-Eu(2) - S2) / 3
        Chin = (-Eu(2) + S2) / 3
        '
        Rmax = sx
        Rmin = sx
        For N = 1 To 5
            Select Case N
                Case 1
                    SG = sy
                Case 2
                    SG = sz
                Case 3
                    SG = txy
                Case 4
                    SG = tyz
                Case 5
                    SG = tzx
            End Select
            If SG > Rmax Then
                Rmax = SG
            ElseIf SG < Rmin Then
                Rmin = SG
            End If
        Next
        ' The spread of the six components sets the search spans: the largest root in [Chin, Chin
        ' + S1] and the smallest in [Zc − S1, Zc]. In the example, [66.7, 166.7] gives 100 and
        ' [−100, 0] gives 0.
        S1 = Rmax - Rmin
        Root = Chin
        Rleft = Chin
        Rright = Chin + S1
        EquaCalc(Eu, Root, Rleft, Rright)
        '
        Zbuf(7) = Root
        Root = Zc
        Rleft = Zc - S1
        Rright = Zc
        EquaCalc(Eu, Root, Rleft, Rright)
        '
        Zbuf(8) = Root
        ' τmax = (σmax − σmin)/2, and von Mises = √(½Σ(σi − σj)² + 3Στ²); the uniaxial example
        ' gives 50 and 100.
        Zbuf(9) = 0.5 * (Zbuf(7) - Zbuf(8))
        S1 = 0.5 * ((sx - sy) ^ 2 + (sy - sz) ^ 2 + (sz - sx) ^ 2)
        S1 = S1 + 3 * (txy ^ 2 + tyz ^ 2 + tzx ^ 2)
        Zbuf(10) = Math.Sqrt(S1)
        '
        Cbuf = Str(ip)
        For N = 1 To 10
            Cbuf = Cbuf + ",  " + Str(Zbuf(N))
        Next
        '
        SwK.WriteLine(Cbuf)
        '
        If KStMax(7) = 0 Then
            ' The first node printed seeds σmax and σmin regardless of sign. Every other item
            ' keeps the signed value of largest magnitude, starting from 0.
            IC = 1
        Else
            IC = 0
        End If
        For N = 1 To 10
            Select Case N
                Case 7
                    If IC > 0 Or Zbuf(7) > StMax(7) Then
                        StMax(7) = Zbuf(7)
                        KStMax(7) = ip
                    End If
                Case 8
                    If IC > 0 Or Zbuf(8) < StMax(8) Then
                        StMax(8) = Zbuf(8)
                        KStMax(8) = ip : IC = 0
                    End If
                Case Else
                    If Math.Abs(Zbuf(N)) > _
                       Math.Abs(StMax(N)) Then
                        StMax(N) = Zbuf(N)
                        KStMax(N) = ip
                    End If
            End Select
        Next
        '
    End Sub
    ''' <summary>
    ''' Formats seconds as hours, minutes and seconds, adding 1 before rounding the seconds. For
    ''' 3725.4 s: 1 h, 125.4 s left, 2 min, CInt(6.4) = 6, giving " 1h 2min 6s", since Str puts a
    ''' space before non-negative numbers.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        Dim HOUR, Rm As Single
        '
        HOUR = Int(rsec / 3600)
        rsec = rsec - HOUR * 3600
        Rm = Int(rsec / 60)
        rsec = CInt(rsec + 1 - Rm * 60)
        tima = Str(HOUR) + "h" + Str(Rm) + "min" + Str(rsec) + "s"
    End Sub
    ''' <summary>
    ''' Seconds from date1 to date2, computed from the time of day to the millisecond. When the
    ''' calendar dates differ it adds one day (86400 s) once, so a lap across one midnight stays
    ''' positive. For example, 23:59:50 to 00:00:10 the next day gives 86400 + 10 − 86390 = 20.
    ''' </summary>
    Private Function TimeLap(ByVal date1 As Date, ByVal date2 As Date) As Single
        Dim Rm, R1 As Single
        '
        R1 = 0
        If date1.Date <> date2.Date Then R1 = 3600 * 24
        Rm = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        Rm = Rm + 0.001 * date1.Millisecond
        '
        R1 = R1 + 3600 * date2.Hour + 60 * date2.Minute
        R1 = R1 + date2.Second + 0.001 * date2.Millisecond
        '
        TimeLap = R1 - Rm
        '
    End Function
    '
    Private Sub CompFEM3Cal4_Load(ByVal sender As System.Object, ByVal ev As System.EventArgs) Handles MyBase.Load

        ' Runs the whole analysis when the form loads. Setup is renumbering, InitialSet1 and
        ' MemorySet; then comes the solve loop over NK; then output through ResFile3, StressCalc,
        ' ForceCalc, BForceCalc and ResFile4. It ends with a message, or Kfinish = 1 in batch
        ' mode, before the form closes. GG draws status text in PictureBox2 throughout.
        Dim GG As Graphics = PictureBox2.CreateGraphics
        Dim Myfont As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        Dim Mb, Kmax, K, M, N, L, Ie, K1, K2, NK, IK1, Kerr, ZZ As Integer
        Dim E, Eub, EE, Rn, Ed As Double
        Dim Rsum, Rate, BBr, Ueb, [Rem], Dt, Fmem As Single
        Dim ZMb1p() As Single
        Dim ZMb2p() As Single
        Dim ZMb3p() As Single

        Dim Cbuf, CbuM, CalcMsg As String
        Dim I As Integer = 0
        ' Shown first so the labels and progress bar are visible during the calculation.
        Me.Show()
        CbuM = ""
        Call TimCal(0, CbuM)
        '
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Fw1 = 0 : Fw2 = 100
        Call ResFile1U()
        Cbuf = "初期設定処理  "
        Call TimCal(1, CbuM)
        Cbuf = Cbuf + CbuM
        GG.Clear(Color.White)
        GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)

        ' AxisValueTreat fills per-node values for PnumImproveNew, which renumbers the nodes and
        ' returns Mb, the half bandwidth that every band routine uses; the work arrays are freed
        ' right after.
        ReDim ZMb1p(NpointC), ZMb2p(NpointC), ZMb3p(NpointC)
        Call AxisValueTreat(ZMb1p, ZMb2p, ZMb3p)
        Call PnumImproveNew(Mb, ZZ, ZMb1p, ZMb2p, ZMb3p)
        Erase ZMb1p, ZMb2p, ZMb3p

        Application.DoEvents()

        ' Order matters: InitialSet1 sets Neff and NBvar, which MemorySet needs to size Tk and
        ' VBmat, and ResFile2 reports the NDmatrix and NxF that MemorySet chose.
        Call InitialSet1()
        ReDim Ua(Mb)
        Call MemorySet(Mb)
        Call ResFile2(Mb)
        If NDmatrix > 1 Then Label2.Text = "分割計算を実施しています。"
        Call VCosCalc(Kerr)
        If Kerr > 0 Then
            End
        End If

        ' Each iteration is worth 0.8/NKmax of the bar, 0.2 of that after assembly and 0.8 after
        ' the solve. With NKmax 4 the bar shows 4 % after the first assembly and 20 % after the
        ' first solve.
        Rsum = 0 : Rate = 0.8 / NKmax
        For NK = 1 To NKmax
            Call CosCalc()

            N = 0 : K1 = 0
            If NDmatrix = 1 Then
                Call LoadSet()
                ' A data error in LoadSet has closed the form, which ends the run.
                If IsDisposed Then SwK.Close() : GG.Dispose() : Exit Sub
                Application.DoEvents()
                I = 0
                For Ie = 1 To NelemC
                    Cbuf = "要素" + Str(Ie) + "   "
                    Call TimCal(1, CbuM)
                    Cbuf = Cbuf + CbuM
                    '
                    GG.Clear(Color.White)
                    GG.DrawString(Cbuf, Myfont, Newbrush, 1, 1)
                    K2 = 0
                    ' N = 0 selects the stiffness pass. Without a split the window filter is off,
                    ' so Store runs for every element.
                    If KindEC(Ie) = 0 Then
                        ElemMatrix(Ie, N, K1, EE, Rn, 0, 0, 0, K2)
                        L = 60
                    Else
                        ElemMatrixBar(Ie, N, 0, 0, 0, K2)
                        If KindEC(Ie) = 1 Then
                            L = 6
                        Else
                            L = 12
                        End If
                    End If
                    Call Store(L)
                    '
                    If I < 99 Then
                        I = I + 1
                    Else
                        Application.DoEvents()
                        I = 0
                    End If
                Next Ie
                If NspringC > 0 Then Call SpringSet()
                '
                Rsum = Rsum + 0.2 * Rate
                Ueb = (1 - Rsum) * Fw1 + Rsum * Fw2
                ProgressBar1.Value = CInt(100 * Ueb / Fw2)
                '
                For K = 1 To NBvar
                    IK1 = Lcomp(KBfix(K))
                    If IK1 > 0 Then
                        Ed = VBfix(K)
                        Call RestCond(IK1, Mb, Ed)
                    End If
                Next
                '
                Call Solver1(Mb)
                Application.DoEvents()
                ' After the back substitution, Tf holds the displacements by equation number.
                Call Solver2(Mb)

            Else
                Call MatrixCalcD(N, Mb)
                If IsDisposed Then SwK.Close() : GG.Dispose() : Exit Sub
                Rsum = Rsum + 0.2 * Rate
            End If
            Rsum = Rsum + 0.8 * Rate
            Ueb = (1 - Rsum) * Fw1 + Rsum * Fw2
            ProgressBar1.Value = CInt(100 * Ueb / Fw2)

            Dim Timend As Date = Now
            Dt = TimeLap(Timst, Timend)
            [Rem] = 1 - Rsum

            Call ReqTime(Rsum, [Rem], Dt)
            Application.DoEvents()

            ' Convergence check: Eub is the largest change between the new solution Tf and the
            ' previous Tfx, and E the largest previous magnitude. From the second iteration on,
            ' their ratio must fall below EpsCalc; for example, a change of 0.001 against 2.0
            ' gives 0.0005. Tfx takes the new solution in the same loop.
            If NKmax > 1 Then
                Eub = 0
                E = 0
                For K = 1 To Neff
                    Ed = Math.Abs((Tf(K) - Tfx(K)))
                    If Ed > Eub Then Eub = Ed
                    Ed = Math.Abs(Tfx(K))
                    If Ed > E Then E = Ed
                    Tfx(K) = Tf(K)
                Next
                If NK > 1 Then
                    BBr = Eub / E
                    If BBr < EpsCalc Then Kmax = 1 : M = NK : Exit For
                End If
                ' Reaching NKmax without converging leaves Kmax at 0, which is reported as
                ' non-convergence below.
                If NK = NKmax Then M = NK : Exit For
                ' Reset for the next iteration: Store adds into Tk and the load routines into Tf,
                ' so both restart from zero. The split path clears its own window and needs only
                ' VBmat reset.
                If NDmatrix = 1 Then
                    For K = 1 To Neff
                        For L = 1 To Mb
                            Tk(K, L) = 0
                        Next
                        Tf(K) = 0
                    Next
                Else
                    For K = 1 To NBvar
                        For L = 1 To Mb
                            VBmat(K, L) = 0
                        Next
                    Next
                End If
                Call VCosCalc2()
                ' The load routines add into these member end terms, so they are cleared between
                ' iterations.
                For Ie = 1 To NelemC
                    If KindEC(Ie) > 0 Then
                        For L = 1 To 2
                            BarForce(Ie, L) = 0
                            BarYShear(Ie, L) = 0
                            BarZShear(Ie, L) = 0
                            BarYMoment(Ie, L) = 0
                            BarZMoment(Ie, L) = 0
                        Next
                    End If
                Next
            Else
                ' A single solve: Kmax = 1 marks a result, and M stays 0.
                Kmax = 1
                Exit For
            End If
            '
        Next NK
        ' Kmax = 0 only after NKmax iterations without convergence; no results are written, and
        ' the message gives the count.
        If Kmax = 0 Then
            SwK.Close()
            Cbuf = "計算が収束しませんでした！"
            Cbuf = Cbuf + vbCrLf + "繰返し計算回数" + Str(M)
            CalcMsg = "計算エラー"
        Else
            ' Output order: ResFile3 reads Tf as displacements, StressCalc and ForceCalc rebuild
            ' element results from it, and ResFile4 prints the extremes those routines gathered
            ' and fills CalcRes.
            Call ResFile3(Kmax, M, BBr)
            Application.DoEvents()
            Call StressCalc(Mb)
            Call ForceCalc()
            Application.DoEvents()
            Call BForceCalc()
            Application.DoEvents()
            Call ResFile4()
            '
            ProgressBar1.Value = 100
            Call TimCal(1, CbuM)
            Fmem = Int(FreeMemoryGet() / 1000.0)
            Cbuf = "END   " + CbuM + "   " + Str(Fmem) + "MB free"
            SwK.WriteLine(Cbuf)
            SwK.Close()
            Label1.Text = "計算終了！"
            Label2.Text = "計算結果をファイルへ出力しました。"
            Label3.Text = Cbuf
            Cbuf = "計算が終了しました。"
            If KindDPL > 0 Then _
                   Cbuf = Cbuf + Cr + "繰返し計算回数" + Str(M)
            Cbuf = Cbuf + Cr + CalcRes
            CalcMsg = "計算確認"
        End If
        Me.BringToFront()
        ' In batch mode no message box appears; Kfinish is set to 1 instead.
        If KindBatch = 0 Then
            MsgBox(Cbuf, MsgBoxStyle.OkOnly, CalcMsg)
        Else
            Kfinish = 1
        End If
        GG.Dispose()
        Me.Close()
    End Sub

End Class
