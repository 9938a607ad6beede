Public Class CompFEM3Cal5

    '       計算実行プログラム；CompFEM3Cal5

#Region "宣言書き"
    ''' <summary>
    ''' Filled by BMatrix for one integration point: rows are εx, εy, εz, γxy, γyz, γzx, and column
    ''' 3(i−1)+d belongs to direction d of element node i, so the 60 columns follow the same order
    ''' as Eu and NPrefer.
    ''' </summary>
    Dim B(,) As Double              'Ｂマトリックス
    ''' <summary>
    ''' Isotropic 6×6 elasticity matrix built by ElemMatrix or ElemMatrix2; it is rebuilt only when
    ''' the element's material number differs from the caller's cached one, so a caller that starts
    ''' its cache at 0 forces a rebuild.
    ''' </summary>
    Dim D(,) As Double              'Ｄマトリックス
    ''' <summary>
    ''' D·B at the current integration point; CoeffMatrix uses it both for the stiffness update and,
    ''' in the stress stage, for the Gauss-point stresses.
    ''' </summary>
    Dim Db(,) As Double             'ＤＢマトリックス
    ''' <summary>
    ''' Idiag(j) is the position in Tk of the diagonal of equation j; column j stores its rows
    ''' consecutively and ends there, so it holds Idiag(j) − Idiag(j−1) entries, and Idiag(0) stays
    ''' 0 so equation 1 needs no special case.
    ''' </summary>
    Dim Idiag() As Integer          'ディアゴナル要素用インデックス
    ''' <summary>
    ''' Nonzero in direction 1–6 marks a constrained direction of the merged record; BForceCalc
    ''' prints a reaction only where it is nonzero.
    ''' </summary>
    Dim Jdirect(,) As Integer       '節点における境界条件の拘束指示（６）
    ''' <summary>
    ''' Unreduced DOF numbers (NvarPSum base plus direction), listed in ascending order of node
    ''' position; entry k pairs with VBfix(k).
    ''' </summary>
    Dim KBfix() As Integer          '代入拘束設定用インデックス
    ''' <summary>
    ''' Per displacement or rotation component 1–6, the node whose value had the largest magnitude
    ''' in ResFile3.
    ''' </summary>
    Dim KDispMax(6) As Integer      '最大変位の節点No.
    ''' <summary>
    ''' Slots 0–6 follow ForceCalc's columns (axial stress, axial force, two shears, three moments);
    ''' 7 is bending, 8 combined, 9 shear and 10 torsional stress; FMaxMin fills them and ResFile4
    ''' prints them.
    ''' </summary>
    Dim KEfmax() As Integer         '要素応力での最大値、要素No.（0～10)
    Dim KEfmin() As Integer         '要素応力での最小値、要素No.（0～10)
    Dim KPfmax() As Integer         '要素応力での最大値、要素内の節点No.（0～10)
    Dim KPfmin() As Integer         '要素応力での最小値、要素内の節点No.（0～10)
    ''' <summary>
    ''' Slot 7 still at 0 is what StressOut reads as "no node written yet".
    ''' </summary>
    Dim KStMax(10) As Integer       '最大応力の節点No.
    Dim Nbound As Integer           '拘束条件の設定節点数
    Dim Nrest() As Integer          '拘束条件の設定節点No.
    ''' <summary>
    ''' Number of solid elements that added stresses to each node, indexed by node position Kcomp;
    ''' StressCalc divides the summed stresses by it, and nodes left at 0 are not printed.
    ''' </summary>
    Dim Nw() As Integer             '節点における要素の応力重ね書き数
    ''' <summary>
    ''' Signed value with the largest magnitude per component; only magnitudes are compared, so −5
    ''' replaces 4.
    ''' </summary>
    Dim DispMax(6) As Single        '節点変位の最大値(6)
    ''' <summary>
    ''' The 60 displacements of the current solid element in the column order of B, read by
    ''' CoeffMatrix when istage &gt; 0.
    ''' </summary>
    Dim Eu() As Double              '節点変位
    Dim NBvar As Integer            '拘束条件設定ベクトル要素数
    ''' <summary>
    ''' Equation count after removing DOFs fixed at zero; Tf, Idiag and both solvers run over
    ''' 1..Neff.
    ''' </summary>
    Dim Neff As Integer             'Ｋマトリックスの有効要素数
    ''' <summary>
    ''' Total stored stiffness entries, equal to Idiag(Neff); Tk is sized to it.
    ''' </summary>
    Dim NumEff As Integer           'Ｋマトリックスの有効記憶要素数の最大値
    ''' <summary>
    ''' Stresses at the 27 Gauss points of the current solid; row 9(i−1)+3(j−1)+k matches the
    ''' counter Nga in CoeffMatrix.
    ''' </summary>
    Dim Sgaus(,) As Double          'ガウス点の応力
    ''' <summary>
    ''' Stresses at the 20 element nodes, formed from Sgaus through the Tr weights.
    ''' </summary>
    Dim Spoint(,) As Double         '節点応力
    ''' <summary>
    ''' Opened by ResFile1U and closed at the end of the Load handler; every result writer appends
    ''' to it, so they may run only between those two points.
    ''' </summary>
    Dim SwK As System.IO.StreamWriter   '結果出力ファイル
    Dim StMax(10) As Single         '最大応力
    ''' <summary>
    ''' Skyline store of the upper triangle of the global stiffness; Solver1 replaces it in place
    ''' with the pivots on the diagonal and the off-diagonal factor entries.
    ''' </summary>
    Dim Tk() As Double              'Kマトリックス
    ''' <summary>
    ''' Running sums of the six stress components per node position, later divided by Nw.
    ''' </summary>
    Dim Tp(,) As Double             '節点応力を積算する配列
    ''' <summary>
    ''' Weights set by CompFEM3Com.TrSet: node j receives Σk Tr(j,k)·Sgaus(k,·).
    ''' </summary>
    Dim Tr(20, 27) As Single         '積分点と節点の関係テーブル
    ''' <summary>
    ''' Prescribed values paired with KBfix; those equal to 0 are removed from the equations through
    ''' Lcomp, the rest are imposed by RestCond.
    ''' </summary>
    Dim VBfix() As Double           '代入拘束値設定ベクトル
    Dim Vdirect(,) As Single        '節点における境界条件の拘束値（６）
    Dim Zfmax() As Single           '要素応力での最大値（値0～10)
    Dim Zfmin() As Single           '要素応力での最小値（値0～10)
    ''' <summary>
    ''' Start and end of the progress scale, set to 0 and 100 in the Load handler; progress bar
    ''' values are 100·(interpolated value)/Fw2.
    ''' </summary>
    Dim Fw1 As Single               '計算ゲージ幅(Start)
    Dim Fw2 As Single               '計算ゲージ幅(End)
#End Region

    ''' <summary>
    ''' Writes the reaction of every constrained node: for each element containing the node, it
    ''' rebuilds the element's global stiffness, multiplies it by that element's solved
    ''' displacements and sums the rows of the node. Tf must already hold displacements (after
    ''' Solver2) and Nrest/Jdirect must come from InitialSet1; BR comes from Ek·BS alone, so no load
    ''' term is subtracted.
    ''' </summary>
    Private Sub BForceCalc()
        '
        '           拘束節点の反力計算（Ｆx,Ｆy,Ｆz,Ｍx,Ｍy,Ｍz)
        Dim [As] As String, BF(6) As Single, BR(60) As Single, BS(60) As Single
        Dim I As Integer, Ib As Integer, Ie As Integer, J As Integer, K As Integer
        Dim KB As Integer, KD As Integer, KP As Integer, M As Integer, N As Integer
        Dim Nbase As Integer, Nn As Integer, Nsize As Integer, RA As Single
        Dim Emod As Double, Rnu As Double, Kr As Integer
        '
        SwK.WriteLine(CompFEM3Com.DotLine)
        SwK.WriteLine("＊＊ 拘束境界の節点反力 ＊＊")
        [As] = "＜節点番号、Ｆx、Ｆy、Ｆz、Ｍx、Ｍy、Ｍz＞"
        SwK.WriteLine([As])
        K = 0           ' 節点G.No.初期設定
        '
        '  拘束条件設定対象節点でのループ開始
        For Ib = 1 To Nbound
            '
            '   節点反力初期設定
            For I = 1 To 6
                BF(I) = 0.0!
            Next I
            ' KP is the node number as used in NNelemC, so it is matched directly against element
            ' connectivity.
            KP = Nrest(Ib)
            '
            '   全要素でのループ開始
            For Ie = 1 To CompFEM3Com.NelemC
                '
                '   要素が立体要素かバー要素かでの条件分岐
                Select Case CompFEM3Com.KindEC(Ie)
                    ' Solids have 20 nodes with 3 DOFs (60 terms), kind 1 members 2 nodes with 3
                    ' DOFs (6) and every other kind 2 nodes with 6 DOFs (12).
                    Case 0
                        Nbase = 20
                        Nn = 3
                        Nsize = 60
                    Case 1
                        Nbase = 2
                        Nn = 3
                        Nsize = 6
                    Case Else
                        Nbase = 2
                        Nn = 6
                        Nsize = 12
                End Select
                '
                '   対象拘束節点が対象要素の1頂点かのチェック
                N = 0
                ' N ends as the node's 1-based position inside the element, or 0 when this element
                ' does not use KP and is skipped.
                For KB = 1 To Nbase
                    If CompFEM3Com.NNelemC(Ie, KB) = KP Then
                        N = KB
                        Exit For
                    End If
                Next KB
                '
                If N > 0 Then
                    '
                    '   変位のベクトルをセットする
                    M = 0
                    ' BS follows the element's DOF order. Slots whose DOF was eliminated are 0.
                    For KB = 1 To Nbase
                        J = CompFEM3Com.NNelemC(Ie, KB)
                        I = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(J) - 1)
                        For KD = 1 To Nn
                            M += 1
                            K = CompFEM3Com.Lcomp(I + KD)
                            If K > 0 Then
                                BS(M) = CompFEM3Com.Tf(K)
                            Else
                                BS(M) = 0.0!
                            End If
                        Next KD
                    Next KB
                    '
                    '   要素マトリックスをセットする
                    If CompFEM3Com.KindEC(Ie) = 0 Then
                        ' Kr is 0 on the first call, so D is built then and reused while the
                        ' material repeats. ElemMatrix2 fills only the upper triangle of Ek, so
                        ' the lower one is mirrored before the full product below.
                        Call ElemMatrix2(Ie, Kr, Emod, Rnu, BS)
                        For I = 2 To 60
                            For J = 1 To I - 1
                                CompFEM3Com.Ek(I, J) = CompFEM3Com.Ek(J, I)
                            Next J
                        Next I
                    Else
                        ' For members the coefficient routine runs at stage 0, which leaves both
                        ' triangles of Ek in global axes, so no mirroring is needed.
                        Call ElemMatrixBar2(Ie)
                    End If
                    '   要素反力計算
                    For I = 1 To Nsize
                        RA = 0.0!
                        For J = 1 To Nsize
                            RA = RA + CompFEM3Com.Ek(I, J) * BS(J)
                        Next J
                        BR(I) = RA
                    Next I
                    '   節点反力計算
                    KB = Nn * (N - 1)
                    ' KB starts at Nn·(N−1); for example Nn = 3 and N = 4 pick BR(10) to BR(12),
                    ' the three rows of the fourth node.
                    For I = 1 To Nn
                        KB = KB + 1
                        BF(I) = BF(I) + BR(KB)
                    Next I
                End If
            Next Ie
            [As] = Str(KP)
            For I = 1 To 6
                ' Directions not constrained at this node print as 0; for solids only the first
                ' three slots can be nonzero.
                If (Jdirect(Ib, I) = 0) Then BF(I) = 0
                [As] = [As] & ",  " & Str(BF(I))
            Next I
            SwK.WriteLine([As])
        Next Ib
    End Sub

    ''' <summary>
    ''' Assembles the strain–displacement matrix from CompFEM3Com.Dx, Dy and Dz as the last
    ''' ShapeFunc and JacobElem calls left them, so callers must evaluate those for the same
    ''' integration point first.
    ''' </summary>
    Private Sub BMatrix()
        '
        '           Ｂマトリックスの設定
        Dim I As Integer, J As Integer, K As Integer
        '
        '   Ｂマトリックスの初期設定
        For I = 1 To 6
            For J = 1 To 60
                B(I, J) = 0.0#
            Next J
        Next I
        '
        For I = 1 To 20
            ' K is the column offset of node I; for example node 2 uses columns 4, 5 and 6.
            K = 3 * (I - 1)
            B(1, K + 1) = CompFEM3Com.Dx(I)
            B(2, K + 2) = CompFEM3Com.Dy(I)
            B(3, K + 3) = CompFEM3Com.Dz(I)
            ' The shear rows are engineering strains, each the sum of two cross derivatives, which
            ' is why D carries the plain shear modulus on its shear diagonal.
            B(4, K + 1) = CompFEM3Com.Dy(I)
            B(4, K + 2) = CompFEM3Com.Dx(I)
            B(5, K + 2) = CompFEM3Com.Dz(I)
            B(5, K + 3) = CompFEM3Com.Dy(I)
            B(6, K + 1) = CompFEM3Com.Dz(I)
            B(6, K + 3) = CompFEM3Com.Dx(I)
        Next I
    End Sub

    ''' <summary>
    ''' Integrates one solid over the 3×3×3 Gauss points: with istage 0 it adds BᵀDB·weight into the
    ''' upper triangle of Ek, otherwise it only computes D·B·Eu at each point into Sgaus. D and the
    ''' element coordinates must already be set by ElemMatrix.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal ie As Integer, ByVal istage As Integer)
        '
        '           係数（剛性）マトリックスの設定
        Dim R As Double, R0 As Double, R1 As Double, R2 As Double, R3 As Double
        Dim Ii As Integer, Ij As Integer, K As Integer, L As Integer, M As Integer
        Dim Ik As Integer, Il As Integer, Jd As Integer, Jb As Integer
        Dim Nga As Integer

        ' Nga counts points with the third coordinate fastest, so point (Ii, Ij, K) is
        ' 9(Ii−1)+3(Ij−1)+K; JacobElem and Sgaus are both addressed with it.
        Nga = 0
        For Ii = 1 To CompFEM3Com.Ngaus
            R1 = CompFEM3Com.PosGaus(Ii)                '第1次元
            For Ij = 1 To CompFEM3Com.Ngaus
                R2 = CompFEM3Com.PosGaus(Ij)            '第2次元
                For K = 1 To CompFEM3Com.Ngaus
                    Nga += 1                            '積分点
                    R3 = CompFEM3Com.PosGaus(K)         '第3次元
                    Call CompFEM3Com.ShapeFunc(1, R1, R2, R3)
                    Call CompFEM3Com.JacobElem(ie, 0, Nga, R0)
                    ' R is the integration weight: the value returned in R0 times the three Gauss
                    ' weights; at the centre point all three are 0.8888889, giving about 0.702·R0.
                    R = R0 * CompFEM3Com.WeightG(Ii) * CompFEM3Com.WeightG(Ij) * CompFEM3Com.WeightG(K)
                    ' Must follow ShapeFunc and JacobElem, since BMatrix reads the derivatives
                    ' they leave in CompFEM3Com.
                    Call BMatrix()
                    For Ik = 1 To 6
                        For Il = 1 To 60
                            Db(Ik, Il) = 0.0
                            For M = 1 To 6
                                Db(Ik, Il) += D(Ik, M) * B(M, Il)
                            Next M
                        Next Il
                        '
                        '   ガウス点の応力計算
                        If (istage > 0) Then
                            ' Stress component Ik at this point is row Ik of D·B times the element
                            ' displacements Eu, which StressCalc fills before calling ElemMatrix.
                            Sgaus(Nga, Ik) = 0.0
                            L = 0
                            For Jd = 1 To 20
                                For Jb = 1 To 3
                                    L += 1
                                    Sgaus(Nga, Ik) += Db(Ik, L) * Eu(L)
                                Next Jb
                            Next Jd
                        End If
                    Next Ik
                    '
                    '    ガウス積分での重ね書き
                    If (istage = 0) Then
                        ' Only the upper triangle (M ≥ Il) is accumulated; ElemMatrix zeroes just
                        ' that triangle and Store reads only it.
                        For Il = 1 To 60
                            For M = Il To 60
                                For Ik = 1 To 6
                                    CompFEM3Com.Ek(Il, M) += B(Ik, Il) * Db(Ik, M) * R
                                Next Ik
                            Next M
                        Next Il
                    End If
                Next K
            Next Ij
        Next Ii
    End Sub

    ''' <summary>
    ''' Same stiffness integration as CoeffMatrix at stage 0, without the stress branch; ElemMatrix2
    ''' uses it for the reaction pass.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal ie As Integer)
        '
        '           係数（剛性）マトリックスの設定
        Dim R As Double, R0 As Double, R1 As Double, R2 As Double, R3 As Double
        Dim Ii As Integer, Ij As Integer, K As Integer, L As Integer, M As Integer
        Dim Ik As Integer, Il As Integer
        Dim Nga As Integer

        Nga = 0
        For Ii = 1 To CompFEM3Com.Ngaus
            R1 = CompFEM3Com.PosGaus(Ii)                '第1次元
            For Ij = 1 To CompFEM3Com.Ngaus
                R2 = CompFEM3Com.PosGaus(Ij)            '第2次元
                For K = 1 To CompFEM3Com.Ngaus
                    Nga += 1                            '積分点
                    R3 = CompFEM3Com.PosGaus(K)         '第3次元
                    Call CompFEM3Com.ShapeFunc(1, R1, R2, R3)
                    Call CompFEM3Com.JacobElem(ie, 0, Nga, R0)
                    R = R0 * CompFEM3Com.WeightG(Ii) * CompFEM3Com.WeightG(Ij) * CompFEM3Com.WeightG(K)
                    Call BMatrix()
                    For Ik = 1 To 6
                        For Il = 1 To 60
                            Db(Ik, Il) = 0.0
                            For L = 1 To 6
                                Db(Ik, Il) += D(Ik, L) * B(L, Il)
                            Next L
                        Next Il
                    Next Ik
                    '
                    '   ガウス積分での重ね書き
                    For Il = 1 To 60
                        For M = Il To 60
                            For Ik = 1 To 6
                                CompFEM3Com.Ek(Il, M) += B(Ik, Il) * Db(Ik, M) * R
                            Next Ik
                        Next M
                    Next Il
                Next K
            Next Ij
        Next Ii
    End Sub

    ''' <summary>
    ''' Builds the local stiffness of a truss (kind 1, 6 DOFs) or a 3D beam (kind 2, 12 DOFs), forms
    ''' Ekb = Ek·Trans, and with istage 0 replaces Ek by Transᵀ·Ekb in global axes. ElemMatrixBar
    ''' must have zeroed Ek and filled Trans, since only nonzero terms are written here.
    ''' </summary>
    Private Sub CoeffMatrixBar(ByVal istage As Integer, ByVal ie As Integer)
        '
        '           バーの場合の係数マトリックスの設定
        Dim Ik As Integer, Il As Integer, M As Integer, Nvar As Integer
        Dim A As Double
        '
        M = CompFEM3Com.NumMatC(ie)
        Dim E, F, F1, G, G1, G2 As Double
        Dim C, CA, Dens, CIY, CIZ, L1, L2, L3 As Double
        ' Material columns: 1 elastic modulus, 2 Poisson's ratio, 4 area, 5 and 6 the inertias for
        ' bending about local y and z, 7 the torsion term placed on rotation about the member
        ' axis; column 3 is the density GLoadSet1 uses.
        C = CompFEM3Com.DataMatC(M, 1)
        CA = CompFEM3Com.DataMatC(M, 2)
        Dens = CompFEM3Com.DataMatC(M, 3)
        A = CompFEM3Com.DataMatC(M, 4)
        CIY = CompFEM3Com.DataMatC(M, 5)
        CIZ = CompFEM3Com.DataMatC(M, 6)
        F = CompFEM3Com.DataMatC(M, 7)
        ' F1 is the shear modulus E/(2(1+ν)); for E = 200000 and ν = 0.25 it is 80000.
        F1 = C / (2.0 * (1.0 + CA))
        G = CompFEM3Com.RlenBar(ie)
        G1 = G * G
        G2 = G * G1
        ' E here is the axial stiffness EA/L, not the modulus; modulus 200000, area 100 and length
        ' 1000 give 20000.
        E = C * A / G
        ' L1 to L7 are 12EIz/L³, 6EIz/L², 12EIy/L³, 6EIy/L², GJ/L, 4EIy/L and 4EIz/L; the far-end
        ' rotation terms use half of L6 and L7, i.e. 2EI/L.
        L1 = 12.0 * C * CIZ / G2
        L2 = 6.0 * C * CIZ / G1
        L3 = 12.0 * C * CIY / G2
        Dim L4, L5, L6 As Double
        L4 = 6.0 * C * CIY / G1
        L5 = F1 * F / G
        L6 = 4.0 * C * CIY / G
        Dim L7 As Double
        L7 = 4.0 * C * CIZ / G
        '
        '   係数マトリックスの設定
        Select Case CompFEM3Com.KindEC(ie)
            ' A truss has three translations per node, so the axial terms sit at local DOF 1 and 4
            ' and every other term stays 0.
            Case 1
                Nvar = 6
                CompFEM3Com.Ek(1, 1) = E
                CompFEM3Com.Ek(1, 4) = -E
                CompFEM3Com.Ek(4, 1) = -E
                CompFEM3Com.Ek(4, 4) = E
            ' Local order per node is u, v, w, θx, θy, θz; the v–θz block carries +L2 while the
            ' w–θy block carries −L4, following the right-hand signs of the two bending planes.
            Case 2
                Nvar = 12
                CompFEM3Com.Ek(1, 1) = E
                CompFEM3Com.Ek(1, 7) = -E
                CompFEM3Com.Ek(7, 1) = -E
                CompFEM3Com.Ek(2, 2) = L1
                CompFEM3Com.Ek(2, 6) = L2
                CompFEM3Com.Ek(6, 2) = L2
                CompFEM3Com.Ek(2, 8) = -L1
                CompFEM3Com.Ek(8, 2) = -L1
                CompFEM3Com.Ek(2, 12) = L2
                CompFEM3Com.Ek(12, 2) = L2
                CompFEM3Com.Ek(3, 3) = L3
                CompFEM3Com.Ek(3, 5) = -L4
                CompFEM3Com.Ek(5, 3) = -L4
                CompFEM3Com.Ek(3, 9) = -L3
                CompFEM3Com.Ek(9, 3) = -L3
                CompFEM3Com.Ek(3, 11) = -L4
                CompFEM3Com.Ek(11, 3) = -L4
                CompFEM3Com.Ek(4, 4) = L5
                CompFEM3Com.Ek(4, 10) = -L5
                CompFEM3Com.Ek(10, 4) = -L5
                CompFEM3Com.Ek(5, 5) = L6
                CompFEM3Com.Ek(5, 9) = L4
                CompFEM3Com.Ek(9, 5) = L4
                CompFEM3Com.Ek(5, 11) = 0.5 * L6
                CompFEM3Com.Ek(11, 5) = 0.5 * L6
                CompFEM3Com.Ek(6, 6) = L7
                CompFEM3Com.Ek(6, 8) = -L2
                CompFEM3Com.Ek(8, 6) = -L2
                CompFEM3Com.Ek(6, 12) = 0.5 * L7
                CompFEM3Com.Ek(12, 6) = 0.5 * L7
                CompFEM3Com.Ek(7, 7) = E
                CompFEM3Com.Ek(8, 8) = L1
                CompFEM3Com.Ek(8, 12) = -L2
                CompFEM3Com.Ek(12, 8) = -L2
                CompFEM3Com.Ek(9, 9) = L3
                CompFEM3Com.Ek(9, 11) = L4
                CompFEM3Com.Ek(11, 9) = L4
                CompFEM3Com.Ek(10, 10) = L5
                CompFEM3Com.Ek(11, 11) = L6
                CompFEM3Com.Ek(12, 12) = L7
        End Select
        '
        '   座標変換行列によるマトリックスの座標変換
        For Ik = 1 To Nvar
            ' Ekb = Ek·Trans maps global displacements to local end forces; ForceCalc uses it in
            ' the stress stage, so it is formed for every istage.
            For Il = 1 To Nvar
                A = 0.0
                For M = 1 To Nvar
                    A += CompFEM3Com.Ek(Ik, M) * CompFEM3Com.Trans(M, Il)
                Next M
                CompFEM3Com.Ekb(Ik, Il) = A
            Next Il
        Next Ik
        '
        '   係数マトリックスの代入（座標変換行列による）
        If (istage = 0) Then
            ' Ek becomes Transᵀ·Ekb, the global matrix Store needs; with istage > 0 Ek stays in
            ' local axes.
            For Ik = 1 To Nvar
                For Il = 1 To Nvar
                    A = 0.0
                    For M = 1 To Nvar
                        A += CompFEM3Com.Trans(M, Ik) * CompFEM3Com.Ekb(M, Il)
                    Next M
                    CompFEM3Com.Ek(Ik, Il) = A
                Next Il
            Next Ik
        End If
    End Sub

    ''' <summary>
    ''' Stiffness of a beam with one end's bending rotations released; KindEC 3 releases node 1 and
    ''' KindEC 4 releases node 2. KindEC is reused as Ncase to pick the pattern, and the matrix is
    ''' always 12 x 12. The released end's rows 5 and 6 (kind 3) or 11 and 12 (kind 4) receive only
    ''' the small clamped share added below.
    ''' </summary>
    Private Sub CoeffMatrixBar2(ByVal istage As Integer, ByVal ie As Integer)
        '
        '           バーの場合の係数マトリックスの設定
        Dim Eps As Single
        Dim Ik, Il, M, Ncase As Integer
        Dim A As Double

        ' Weight of the released-end matrix; the clamped matrix contributes the remaining 0.001,
        ' so each blended bending term is 0.999·Ks + 0.001·Ke.
        Eps = 0.999
        '
        Ncase = CompFEM3Com.KindEC(ie)
        ' Ncase is the element's KindEC; ElemMatrixBar and ElemMatrixBar2 send only kinds 3 and
        ' above here.
        M = CompFEM3Com.NumMatC(ie)
        Dim E, F, F1, G, G1, G2 As Double
        Dim C, CA, Dens, CIY, CIZ, L1, L2, L3 As Double
        C = CompFEM3Com.DataMatC(M, 1)
        CA = CompFEM3Com.DataMatC(M, 2)
        Dens = CompFEM3Com.DataMatC(M, 3)
        A = CompFEM3Com.DataMatC(M, 4)
        CIY = CompFEM3Com.DataMatC(M, 5)
        CIZ = CompFEM3Com.DataMatC(M, 6)
        F = CompFEM3Com.DataMatC(M, 7)
        F1 = C / (2.0 * (1.0 + CA))
        G = CompFEM3Com.RlenBar(ie)
        G1 = G * G
        G2 = G * G1
        E = C * A / G
        Dim L4, L5, L6, L7 As Double
        L5 = F1 * F / G
        If Ncase = 2 Then
            L1 = 12.0 * C * CIZ / G2
            L2 = 6.0 * C * CIZ / G1
            L3 = 12.0 * C * CIY / G2
            L4 = 6.0 * C * CIY / G1
            L6 = 4.0 * C * CIY / G
            L7 = 4.0 * C * CIZ / G
        Else
            ' Released coefficients come from the 3EI family; for kind 3, Ek(2,2) is 3EIz/L³ here
            ' and 0.999·3 + 0.001·12 = 3.009 EIz/L³ after the blend.
            L1 = 3.0 * C * CIZ / G2
            L2 = 3.0 * C * CIZ / G1
            L3 = 3.0 * C * CIY / G2
            L4 = 3.0 * C * CIY / G1
            L6 = 3.0 * C * CIY / G
            L7 = 3.0 * C * CIZ / G
        End If
        '
        '   係数マトリックスの設定
        CompFEM3Com.Ek(1, 1) = E
        ' The axial terms are set once and are not blended.
        CompFEM3Com.Ek(1, 7) = -E
        CompFEM3Com.Ek(7, 1) = -E
        CompFEM3Com.Ek(7, 7) = E
        ' Case 3 couples the translations only with node 2's rotations 11 and 12; case 4 only with
        ' node 1's rotations 5 and 6.
        Select Case Ncase
            Case 3
                CompFEM3Com.Ek(2, 2) = L1
                CompFEM3Com.Ek(2, 8) = -L1
                CompFEM3Com.Ek(2, 12) = L2
                CompFEM3Com.Ek(3, 3) = L3
                CompFEM3Com.Ek(3, 9) = -L3
                CompFEM3Com.Ek(3, 11) = -L4
                CompFEM3Com.Ek(8, 2) = -L1
                CompFEM3Com.Ek(8, 8) = L1
                CompFEM3Com.Ek(8, 12) = -L2
                CompFEM3Com.Ek(9, 3) = -L3
                CompFEM3Com.Ek(9, 9) = L3
                CompFEM3Com.Ek(9, 11) = L4
                CompFEM3Com.Ek(11, 3) = -L4
                CompFEM3Com.Ek(11, 9) = L4
                CompFEM3Com.Ek(11, 11) = L6
                CompFEM3Com.Ek(12, 2) = L2
                CompFEM3Com.Ek(12, 8) = -L2
                CompFEM3Com.Ek(12, 12) = L7
            Case 4
                CompFEM3Com.Ek(2, 2) = L1
                CompFEM3Com.Ek(2, 6) = L2
                CompFEM3Com.Ek(2, 8) = -L1
                CompFEM3Com.Ek(3, 3) = L3
                CompFEM3Com.Ek(3, 5) = -L4
                CompFEM3Com.Ek(3, 9) = -L3
                CompFEM3Com.Ek(5, 3) = -L4
                CompFEM3Com.Ek(5, 5) = L6
                CompFEM3Com.Ek(5, 9) = L4
                CompFEM3Com.Ek(6, 2) = L2
                CompFEM3Com.Ek(6, 6) = L7
                CompFEM3Com.Ek(6, 8) = -L2
                CompFEM3Com.Ek(8, 2) = -L1
                CompFEM3Com.Ek(8, 6) = -L2
                CompFEM3Com.Ek(8, 8) = L1
                CompFEM3Com.Ek(9, 3) = -L3
                CompFEM3Com.Ek(9, 5) = L4
                CompFEM3Com.Ek(9, 9) = L3
        End Select
        '
        '   べた拘束のための接線剛性設定（ＫP=EPS*Ks+0.001*Ke)
        L1 = 12.0 * C * CIZ / G2
        ' L1–L7 are recomputed as the clamped coefficients Ke for the blend; the released values
        ' now live only in Ek.
        L2 = 6.0 * C * CIZ / G1
        L3 = 12.0 * C * CIY / G2
        L4 = 6.0 * C * CIY / G1
        L6 = 4.0 * C * CIY / G
        L7 = 4.0 * C * CIZ / G
        '
        CompFEM3Com.Ek(2, 2) = Eps * CompFEM3Com.Ek(2, 2) + 0.001! * L1
        ' Each lower entry copies the upper one after blending, keeping Ek symmetric.
        CompFEM3Com.Ek(2, 6) = Eps * CompFEM3Com.Ek(2, 6) + 0.001! * L2
        CompFEM3Com.Ek(6, 2) = CompFEM3Com.Ek(2, 6)
        CompFEM3Com.Ek(2, 8) = Eps * CompFEM3Com.Ek(2, 8) - 0.001! * L1
        CompFEM3Com.Ek(8, 2) = CompFEM3Com.Ek(2, 8)
        CompFEM3Com.Ek(2, 12) = Eps * CompFEM3Com.Ek(2, 12) + 0.001! * L2
        CompFEM3Com.Ek(12, 2) = CompFEM3Com.Ek(2, 12)
        CompFEM3Com.Ek(3, 3) = Eps * CompFEM3Com.Ek(3, 3) + 0.001! * L3
        CompFEM3Com.Ek(3, 5) = Eps * CompFEM3Com.Ek(3, 5) - 0.001! * L4
        CompFEM3Com.Ek(5, 3) = CompFEM3Com.Ek(3, 5)
        CompFEM3Com.Ek(3, 9) = Eps * CompFEM3Com.Ek(3, 9) - 0.001! * L3
        CompFEM3Com.Ek(9, 3) = CompFEM3Com.Ek(3, 9)
        CompFEM3Com.Ek(3, 11) = Eps * CompFEM3Com.Ek(3, 11) - 0.001! * L4
        CompFEM3Com.Ek(11, 3) = CompFEM3Com.Ek(3, 11)
        ' Torsion rows 4 and 10 receive only 0.001·GJ/L, with no Eps term.
        CompFEM3Com.Ek(4, 4) = 0.001! * L5
        CompFEM3Com.Ek(4, 10) = -0.001! * L5
        CompFEM3Com.Ek(10, 4) = CompFEM3Com.Ek(4, 10)
        CompFEM3Com.Ek(5, 5) = Eps * CompFEM3Com.Ek(5, 5) + 0.001! * L6
        CompFEM3Com.Ek(5, 9) = Eps * CompFEM3Com.Ek(5, 9) + 0.001! * L4
        CompFEM3Com.Ek(9, 5) = CompFEM3Com.Ek(5, 9)
        ' Neither case block sets the coupling between the two ends' rotations about local y, so
        ' it is only 0.0005·L6, i.e. 0.001 of the clamped 2EIy/L.
        CompFEM3Com.Ek(5, 11) = 0.0005! * L6
        CompFEM3Com.Ek(11, 5) = CompFEM3Com.Ek(5, 11)
        CompFEM3Com.Ek(6, 6) = Eps * CompFEM3Com.Ek(6, 6) + 0.001! * L7
        CompFEM3Com.Ek(6, 8) = Eps * CompFEM3Com.Ek(6, 8) - 0.001! * L2
        CompFEM3Com.Ek(8, 6) = CompFEM3Com.Ek(6, 8)
        CompFEM3Com.Ek(6, 12) = Eps * CompFEM3Com.Ek(6, 12) + 0.0005! * L7
        CompFEM3Com.Ek(12, 6) = CompFEM3Com.Ek(6, 12)
        CompFEM3Com.Ek(8, 8) = Eps * CompFEM3Com.Ek(8, 8) + 0.001! * L1
        CompFEM3Com.Ek(8, 12) = Eps * CompFEM3Com.Ek(8, 12) - 0.001! * L2
        CompFEM3Com.Ek(12, 8) = CompFEM3Com.Ek(8, 12)
        CompFEM3Com.Ek(9, 9) = Eps * CompFEM3Com.Ek(9, 9) + 0.001! * L3
        CompFEM3Com.Ek(9, 11) = Eps * CompFEM3Com.Ek(9, 11) + 0.001! * L4
        CompFEM3Com.Ek(11, 9) = CompFEM3Com.Ek(9, 11)
        CompFEM3Com.Ek(10, 10) = 0.001! * L5
        CompFEM3Com.Ek(11, 11) = Eps * CompFEM3Com.Ek(11, 11) + 0.001! * L6
        CompFEM3Com.Ek(12, 12) = Eps * CompFEM3Com.Ek(12, 12) + 0.001! * L7
        '
        '   座標変換行列によるマトリックスの座標変換
        For Ik = 1 To 12
            ' Same two-step transform as CoeffMatrixBar, fixed at 12 DOFs.
            For Il = 1 To 12
                A = 0.0
                For M = 1 To 12
                    A += CompFEM3Com.Ek(Ik, M) * CompFEM3Com.Trans(M, Il)
                Next M
                CompFEM3Com.Ekb(Ik, Il) = A
            Next Il
        Next Ik
        '
        '   係数マトリックスの代入（座標変換行列による）
        If (istage = 0) Then
            For Ik = 1 To 12
                For Il = 1 To 12
                    A = 0.0
                    For M = 1 To 12
                        A += CompFEM3Com.Trans(M, Ik) * CompFEM3Com.Ekb(M, Il)
                    Next M
                    CompFEM3Com.Ek(Ik, Il) = A
                Next Il
            Next Ik
        End If
    End Sub

    Private Sub Debug1(ByVal mh As Integer, ByVal nx As Integer)
        '
        ' Ｋマトリックス数値の出力
        Dim I, J, K, [In], Nn As Integer
        Dim R As Single
        Dim [As], Ds As String
        '
        ' デバッグ結果の出力ファイルを開く
        Dim F1 As Integer = FreeFile()
        Ds = CompFEM3Com.DirOpen & "\FEM3debug1.dat"
        FileOpen(F1, Ds, OpenMode.Output)

        [As] = "＜＜剛性マトリックスデータ＞＞"
        WriteLine(F1, [As])
        For I = 1 To nx
            [As] = "行" & Str(I)
            WriteLine(F1, [As])
            ' Nn limits the scan to the band width mh and to the last equation nx.
            Nn = I + mh - 1
            If Nn > nx Then Nn = nx
            K = 0
            For J = I To Nn
                ' Entry (I, J) sits at Idiag(J) − (J − I) and exists only past Idiag(J−1); with
                ' Idiag(4) = 10 and Idiag(5) = 14, entry (3, 5) is at 12 and is stored.
                [In] = Idiag(J) - (J - I)
                If [In] > Idiag(J - 1) Then
                    R = Tk([In])
                    If R <> 0.0! Then
                        If K = 0 Then
                            [As] = Str(J) & ",  " & Str(R)
                        Else
                            [As] = [As] & ",    " & Str(J) & ",  " & Str(R)
                        End If
                        ' K counts pairs already on the line; the fifth pair prints it and starts
                        ' a new one, and any leftover prints after the row.
                        If K = 4 Then
                            PrintLine(F1, [As])
                            K = 0
                        Else
                            K = K + 1
                        End If
                    End If
                End If
            Next J
            If K > 0 Then PrintLine(F1, [As])
        Next I
        FileClose(F1)
        '
        Stop
    End Sub

    ''' <summary>
    ''' Dumps Tf(n1) to Tf(n2) as index/value pairs, five per line, to FEM3debug2.dat, then halts at
    ''' Stop.
    ''' </summary>
    Private Sub Debug2(ByVal n1 As Integer, ByVal n2 As Integer)
        '
        ' Tfベクトル数値の出力
        Dim I, K As Integer
        Dim [As], Ds As String
        '
        ' デバッグ結果の出力ファイルを開く
        Dim F1 As Integer = FreeFile()
        Ds = CompFEM3Com.DirOpen & "\FEM3debug2.dat"
        FileOpen(F1, Ds, OpenMode.Output)

        [As] = "Tfﾍﾞｸﾄﾙ"
        WriteLine(F1, [As])
        K = 0
        [As] = ""
        For I = n1 To n2
            [As] += "  " & Str(I) & ",  " & Str(CompFEM3Com.Tf(I))
            If K = 4 Then
                PrintLine(F1, [As])
                K = 0
                [As] = ""
            Else
                K += 1
            End If
        Next I
        If K > 0 Then PrintLine(F1, [As])
        FileClose(F1)
        '
        Stop
    End Sub

    ''' <summary>
    ''' Dumps the first nx rows and columns of Ek for element ie, five values per line, to
    ''' CompFEM3Cal5Ddebug.dat, then halts at Stop.
    ''' </summary>
    Private Sub DebugEK(ByVal ie As Integer, ByVal nx As Integer)
        '
        ' ＥＫマトリックス数値の出力
        Dim I, J, K As Integer
        Dim [As] As String = ""
        Dim Ds As String
        '
        ' デバッグ結果の出力ファイルを開く
        Dim F1 As Integer = FreeFile()
        Ds = CompFEM3Com.DirOpen & "\CompFEM3Cal5Ddebug.dat"
        FileOpen(F1, Ds, OpenMode.Output)

        WriteLine(F1, "＜要素マトリックス＞")
        WriteLine(F1, "要素番号", ie)
        For I = 1 To nx
            [As] = "行" & Str(I)
            WriteLine(F1, [As])
            K = 0
            For J = 1 To nx
                If K = 0 Then
                    [As] = Str(CompFEM3Com.Ek(I, J))
                Else
                    [As] += ",  " & Str(CompFEM3Com.Ek(I, J))
                End If
                If K = 4 Then
                    PrintLine(F1, [As])
                    K = 0
                Else
                    K += 1
                End If
            Next J
            If K <> 0 Then PrintLine(F1, [As])
        Next I
        FileClose(F1)
        '
        Stop
    End Sub

    ''' <summary>
    ''' Prepares one solid and calls CoeffMatrix: builds D if the material changed, zeroes the upper
    ''' triangle of Ek, copies the 20 node coordinates into XE/YE/ZE (shifted by Tfx in
    ''' large-displacement runs) and fills NPrefer with each element DOF's equation number. kb, e
    ''' and rnu are the caller's cache of the last material.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal istage As Integer, _
                            ByRef kb As Integer, ByRef e As Double, ByRef rnu As Double)
        '
        '           立体要素の場合の要素マトリックスの設定
        '               ie  ：要素番号（入力値）
        Dim Node, J, K, L, Nbase As Integer
        Dim R As Double
        '
        Nbase = CompFEM3Com.NumMatC(ie)
        '
        '   物性テンソルの設定
        If Nbase <> kb Then
            ' Runs only when the material number differs from kb; otherwise D, e and rnu from the
            ' previous element are kept.
            For K = 1 To 6
                For L = 1 To 6
                    D(K, L) = 0.0
                Next L
            Next K
            kb = Nbase
            e = CompFEM3Com.DataMatC(Nbase, 1)
            rnu = CompFEM3Com.DataMatC(Nbase, 2)
            ' Example E = 210000, ν = 0.3: R ≈ 403846, H ≈ 282692, H1 ≈ 121154, H2 ≈ 80769. A
            ' Poisson's ratio of 0.5 makes the denominator zero.
            R = e / ((1.0# + rnu) * (1.0# - 2.0 * rnu))
            Dim H As Double = R * (1.0# - rnu)
            Dim H1 As Double = R * rnu
            Dim H2 As Double = e / (2.0# * (1.0# + rnu))
            D(1, 1) = H : D(2, 2) = H : D(3, 3) = H
            D(1, 2) = H1 : D(1, 3) = H1 : D(2, 1) = H1
            D(2, 3) = H1 : D(3, 1) = H1 : D(3, 2) = H1
            D(4, 4) = H2 : D(5, 5) = H2 : D(6, 6) = H2
        End If
        '
        '   要素マトリックスの初期設定
        For K = 1 To 60
            ' Only the upper triangle is cleared because CoeffMatrix accumulates and Store reads
            ' only that triangle.
            For L = K To 60
                CompFEM3Com.Ek(K, L) = 0.0
            Next L
        Next K

        '   節点数に関するＤＯ-LOOP
        L = 0
        For K = 1 To 20
            Node = CompFEM3Com.NNelemC(ie, K)
            CompFEM3Com.XE(K) = CompFEM3Com.Xdata(Node)
            CompFEM3Com.YE(K) = CompFEM3Com.Ydata(Node)
            CompFEM3Com.ZE(K) = CompFEM3Com.Zdata(Node)
            ' Nbase is reused as the node's unreduced DOF base; only its first three DOFs are
            ' taken, even for a node with six.
            Nbase = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Node) - 1)

            '   自由度に関するＤＯ-LOOP
            For J = 1 To 3
                L += 1
                Nbase += 1
                ' NPrefer(L) is the equation number of element DOF L, or 0 when that DOF was
                ' removed; Store skips zeros.
                CompFEM3Com.NPrefer(L) = CompFEM3Com.Lcomp(Nbase)
                '
                '   大変形の場合、仮決め節点座標を修正
                If CompFEM3Com.KindDPL > 0 Then
                    ' Adds the previous pass's displacement in direction J; for a removed DOF
                    ' Lcomp is 0 and Tfx(0) is read, which this class never writes.
                    R = CompFEM3Com.Tfx(CompFEM3Com.Lcomp(Nbase))
                    Select Case J
                        Case 1
                            CompFEM3Com.XE(K) += R
                        Case 2
                            CompFEM3Com.YE(K) += R
                        Case 3
                            CompFEM3Com.ZE(K) += R
                        Case Else
                    End Select
                End If
            Next J
        Next K

        '   係数マトリックスの設定－座標変換行列無し
        Call CoeffMatrix(ie, istage)

    End Sub

    ''' <summary>
    ''' Variant of ElemMatrix for BForceCalc: the same material cache and coordinate gathering, but
    ''' the large-displacement shift comes from zbuf in element DOF order instead of Tfx, NPrefer is
    ''' not touched, and CoeffMatrix2 always builds stiffness.
    ''' </summary>
    Private Sub ElemMatrix2(ByVal ie As Integer, ByRef kb As Integer, ByRef e As Double, ByRef rnu As Double, _
                            ByVal zbuf() As Single)
        '
        '           立体要素の場合の要素マトリックスの設定
        '               ie  ：要素番号（入力値）
        Dim Node, J, K, L, NIE As Integer
        Dim Nvar As Integer
        Dim H, H1, H2, R As Double
        '
        NIE = CompFEM3Com.NumMatC(ie)
        '
        '   物性テンソルの設定
        If NIE <> kb Then
            For K = 1 To 6
                For L = 1 To 6
                    D(K, L) = 0.0
                Next L
            Next K
            kb = NIE
            e = CompFEM3Com.DataMatC(NIE, 1)
            rnu = CompFEM3Com.DataMatC(NIE, 2)
            R = e / ((1.0# + rnu) * (1.0# - 2.0 * rnu))
            H = R * (1.0# - rnu)
            H1 = R * rnu
            H2 = e / (2.0# * (1.0# + rnu))
            D(1, 1) = H : D(2, 2) = H : D(3, 3) = H
            D(1, 2) = H1 : D(1, 3) = H1 : D(2, 1) = H1
            D(2, 3) = H1 : D(3, 1) = H1 : D(3, 2) = H1
            D(4, 4) = H2 : D(5, 5) = H2 : D(6, 6) = H2
        End If
        '
        '   要素マトリックスの初期設定
        For K = 1 To 60
            For L = K To 60
                CompFEM3Com.Ek(K, L) = 0.0#
            Next L
        Next K

        '   節点数に関するＤＯ-LOOP
        Nvar = 0
        For K = 1 To 20
            Node = CompFEM3Com.NNelemC(ie, K)
            CompFEM3Com.XE(K) = CompFEM3Com.Xdata(Node)
            CompFEM3Com.YE(K) = CompFEM3Com.Ydata(Node)
            CompFEM3Com.ZE(K) = CompFEM3Com.Zdata(Node)

            '   自由度に関するＤＯ-LOOP
            For J = 1 To 3
                ' Nvar is element DOF slot 3(K−1)+J, the order in which BForceCalc filled zbuf.
                Nvar += 1
                '
                '   大変形の場合、仮決め節点座標を修正
                If CompFEM3Com.KindDPL > 0 Then
                    Select Case J
                        Case 1
                            CompFEM3Com.XE(K) += zbuf(Nvar)
                        Case 2
                            CompFEM3Com.YE(K) += zbuf(Nvar)
                        Case 3
                            CompFEM3Com.ZE(K) += zbuf(Nvar)
                        Case Else
                    End Select
                End If
            Next J
        Next K

        '   係数マトリックスの設定－座標変換行列無し
        Call CoeffMatrix2(ie)
    End Sub

    ''' <summary>
    ''' Prepares one member: fills NPrefer with equation numbers and, when istage &gt; 0, Efb with
    ''' the current Tf values of the element's DOFs; then zeroes Ek and Trans, lets TransMatrix
    ''' build the rotation and calls the coefficient routine for the kind.
    ''' </summary>
    Private Sub ElemMatrixBar(ByVal ie As Integer, ByVal istage As Integer)
        '
        '           バーの場合の要素マトリックスの設定
        Dim Node, I, J, K, L, M, Nbase As Integer

        L = 0
        For I = 1 To 2
            Node = CompFEM3Com.NNelemC(ie, I)
            ' Kinds 1 and 2 take 3 or 6 DOFs per node straight from Lcomp; kinds 3 and up always
            ' reserve 6 slots per node.
            If CompFEM3Com.KindEC(ie) < 3 Then
                If CompFEM3Com.KindEC(ie) = 1 Then
                    J = 3 : K = 6
                Else
                    J = 6 : K = 12
                End If
                Nbase = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Node) - 1)
                '
                '   自由度に関するＤＯ-LOOP
                For M = 1 To J
                    L += 1
                    Nbase += 1
                    CompFEM3Com.NPrefer(L) = CompFEM3Com.Lcomp(Nbase)
                    If istage > 0 Then CompFEM3Com.Efb(L) = CompFEM3Com.Tf(CompFEM3Com.Lcomp(Nbase))
                Next M
            Else
                K = 12
                Nbase = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Node) - 1)
                ' J is the node's actual DOF count NvarP, used to blank the slots beyond it.
                J = CompFEM3Com.NvarP(CompFEM3Com.Kcomp(Node))
                '
                '   自由度に関するＤＯ-LOOP
                For M = 1 To 6
                    L += 1
                    Nbase += 1
                    ' For a node with three DOFs, slots 4–6 get NPrefer 0 and Efb 0, so Store
                    ' skips them and ForceCalc sees no rotation there.
                    If M > J Then
                        CompFEM3Com.NPrefer(L) = 0
                    Else
                        CompFEM3Com.NPrefer(L) = CompFEM3Com.Lcomp(Nbase)
                    End If
                    If istage > 0 Then
                        If M > J Then
                            CompFEM3Com.Efb(L) = 0.0#
                        Else
                            CompFEM3Com.Efb(L) = CompFEM3Com.Tf(CompFEM3Com.Lcomp(Nbase))
                        End If
                    End If
                Next M
            End If
        Next I
        '
        '   要素マトリックス、座標変換行列の初期設定
        For I = 1 To K
            ' The coefficient routines write only nonzero terms, so Ek and Trans are cleared over
            ' the K×K block first.
            For J = 1 To K
                CompFEM3Com.Ek(I, J) = 0.0
                CompFEM3Com.Trans(I, J) = 0.0
            Next J
        Next I
        '
        '   座標変換行列の設定
        Call CompFEM3Com.TransMatrix(ie)

        '   係数マトリックスの設定
        If CompFEM3Com.KindEC(ie) < 3 Then
            ' Kinds 1 and 2 use the truss or fixed-end beam matrix, kinds 3 and above the blended
            ' end-released matrix.
            Call CoeffMatrixBar(istage, ie)
        Else
            Call CoeffMatrixBar2(istage, ie)
        End If

    End Sub

    ''' <summary>
    ''' Same as ElemMatrixBar without filling Efb and always at stage 0, so Ek ends in global axes;
    ''' BForceCalc uses it.
    ''' </summary>
    Private Sub ElemMatrixBar2(ByVal ie As Integer)
        '
        '           バーの場合の要素マトリックスの設定
        Dim Node, I, J, K, L, M, Nbase As Integer

        L = 0
        For I = 1 To 2
            Node = CompFEM3Com.NNelemC(ie, I)
            If CompFEM3Com.KindEC(ie) < 3 Then
                If CompFEM3Com.KindEC(ie) = 1 Then
                    J = 3 : K = 6
                Else
                    J = 6 : K = 12
                End If
                Nbase = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Node) - 1)
                '
                '   自由度に関するＤＯ-LOOP
                For M = 1 To J
                    L += 1
                    Nbase += 1
                    CompFEM3Com.NPrefer(L) = CompFEM3Com.Lcomp(Nbase)
                Next M
            Else
                K = 12
                Nbase = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Node) - 1)
                J = CompFEM3Com.NvarP(CompFEM3Com.Kcomp(Node))
                '
                '   自由度に関するＤＯ-LOOP
                For M = 1 To 6
                    L += 1
                    Nbase += 1
                    If M > J Then
                        CompFEM3Com.NPrefer(L) = 0
                    Else
                        CompFEM3Com.NPrefer(L) = CompFEM3Com.Lcomp(Nbase)
                    End If
                Next M
            End If
        Next I
        '
        '   要素マトリックス、座標変換行列の初期設定
        For I = 1 To K
            For J = 1 To K
                CompFEM3Com.Ek(I, J) = 0.0
                CompFEM3Com.Trans(I, J) = 0.0
            Next J
        Next I
        '
        '   座標変換行列の設定
        Call CompFEM3Com.TransMatrix(ie)

        '   係数マトリックスの設定
        If CompFEM3Com.KindEC(ie) < 3 Then
            Call CoeffMatrixBar(0, ie)
        Else
            Call CoeffMatrixBar2(0, ie)
        End If

    End Sub

    ''' <summary>
    ''' Finds a root of the monic cubic in cbuf by false position between xleft and xright and
    ''' returns it in xanswer; on entry xanswer only scales the tolerance.
    ''' </summary>
    Private Sub EquaCalc(ByVal cbuf() As Double, ByRef xanswer As Double, _
                        ByVal xleft As Double, ByVal xright As Double)
        '
        'はさみうち法による根の計算（収束まで実行）
        '           引数；cbuf();入力方程式の係数（０がＸの０乗)
        '               -xanswer,xleft,xright;根、Ｘの初期値範囲
        Dim I, Nd As Integer
        Dim A, Delta, Dx As Double
        '
        'Dx:増分値、Delta:収束値
        '
        '初期値の関数値より収束値を決める。
        A = EquaValue(cbuf, xanswer)
        ' Delta is 10⁻⁶ of |f| at the starting guess; if that guess is already a root, Delta is 0
        ' and only Nd or a zero denominator ends the loop.
        Delta = Math.Abs(A) * 0.000001                  '収束値
        Nd = 100                                        '最大反復回数
        '
        I = 0
        Do
            Dim B As Double = EquaValue(cbuf, xleft)    '左辺値
            Dim C As Double = EquaValue(cbuf, xright)   '右辺値
            Dx = C - B
            ' Equal end values give no secant, so the left end is returned.
            If Dx = 0 Then
                xanswer = xleft                         '分母=0
                Exit Sub
            End If
            ' Secant through both ends; for x³ − 8 on [0, 4], f is −8 and 56, so the first point
            ' is (0·56 − 4·(−8))/64 = 0.5.
            xanswer = (xleft * C - xright * B) / Dx     'はさみうち法による根
            A = EquaValue(cbuf, xanswer)                '根での関数値
            '
            '   式の符号
            If A * C > 0.0# Then
                ' A·C > 0 means the new point has the sign of the right end, so the root lies left
                ' of it and the right end moves; without a sign change in the first bracket the
                ' result is just the last point after 100 steps.
                xright = xanswer
            Else
                xleft = xanswer
            End If
            I = I + 1
        Loop Until Math.Abs(A) < Delta Or I = Nd
        '
    End Sub

    ''' <summary>
    ''' Evaluates x³ + cbuf(2)x² + cbuf(1)x + cbuf(0); the cubic coefficient is fixed at 1 and
    ''' cbuf(3) is not read. For cbuf = (−8, 0, 0) and x = 2 it returns 0.
    ''' </summary>
    Private Function EquaValue(ByVal cbuf() As Double, ByVal xb As Double) As Double
        '
        '三次方程式の値を求める。
        '   引数；cbuf()=4次元の配列の内、0～2で定義
        '           (0)が０次(X^0)、(1)が1次(X^1)、.....
        Return xb ^ 3 + cbuf(2) * xb * xb + cbuf(1) * xb + cbuf(0)
    End Function

    ''' <summary>
    ''' Applies loads given at coordinates: for each, CompFEM3Com.ElemFA finds the containing
    ''' element, and the force is spread over its 20 nodes in proportion to the shape function
    ''' values at that point.
    ''' </summary>
    Private Sub FALoadSet()
        '
        '   座標位置荷重の設定
        Dim I, J, Ie, Ip, K, L, Ini As Integer
        Dim RR, RS, RT, R1, R2, R3 As Single
        '
        ' 微小長さの設定
        Call CompFEM3Com.AxisCheck(1, CompFEM3Com.NelemC, CompFEM3Com.Rlenmax, _
                            CompFEM3Com.AxisMax, CompFEM3Com.AxisMin, _
                            CompFEM3Com.Xdata, CompFEM3Com.Ydata, CompFEM3Com.Zdata)
        ' EpsL is 10⁻⁵ of the largest length from AxisCheck; EpsL, CInc and CRed are set here,
        ' before the first ElemFA call.
        CompFEM3Com.EpsL = 0.00001 * CompFEM3Com.Rlenmax
        CompFEM3Com.CInc = 3.0
        CompFEM3Com.CRed = 0.2
        '
        ' 座標位置荷重のノードフォースを求め荷重マトリックスに加える。
        For I = 1 To CompFEM3Com.NforceAC
            RR = CompFEM3Com.XFA(I)
            RS = CompFEM3Com.YFA(I)
            RT = CompFEM3Com.ZFA(I)
            ' Ie and the shape values come back from ElemFA; Shape() is used below without another
            ' ShapeFunc call, so it must still hold the values at the load point.
            Call CompFEM3Com.ElemFA(Ie, R1, R2, R3, RR, RS, RT)
            ' No containing element: the form closes, and the Load handler notices through
            ' IsDisposed after LoadSet returns.
            If Ie = 0 Then
                MsgBox("座標位置荷重の座標が構造外にあります！", , "データエラー")
                Me.Close()
                Exit Sub
            End If
            '
            ' 節点数に関するｄｏ再帰
            For J = 1 To 20
                ' Ip's unreduced DOF base is NvarPSum at position Kcomp(Ip) − 1; its three
                ' translations receive Shape(J) times the force components.
                Ip = CompFEM3Com.NNelemC(Ie, J)
                Ini = CompFEM3Com.Kcomp(Ip)
                L = CompFEM3Com.NvarPSum(Ini - 1)
                For K = 1 To 3
                    L += 1
                    ' Removed DOFs (Lcomp 0) are skipped, so load on a DOF fixed at zero is
                    ' dropped.
                    If CompFEM3Com.Lcomp(L) > 0 Then _
                        CompFEM3Com.Tf(CompFEM3Com.Lcomp(L)) += CompFEM3Com.Shape(J) * CompFEM3Com.ForceAC(I, K)
                Next K
            Next J
        Next I
    End Sub

    ''' <summary>
    ''' Puts each point load's components into the equations of its node, for as many DOFs as the
    ''' node has (NvarP).
    ''' </summary>
    Private Sub FLoadSet()
        '
        '   点集中荷重の設定
        Dim I, J, K, Nii, Ini, Nn As Integer
        '
        ' 点集中荷重のノードフォースを求め荷重マトリックスに加える。
        For I = 1 To CompFEM3Com.NforceC
            Nii = CompFEM3Com.KPforceC(I)
            Ini = CompFEM3Com.Kcomp(Nii)
            Nn = CompFEM3Com.NvarP(Ini)
            K = CompFEM3Com.NvarPSum(Ini - 1)
            For J = 1 To Nn
                K += 1
                ' The value is assigned, not added, so a second point load on the same DOF
                ' replaces the first; LoadSet calls this first, and later load types add on top.
                If CompFEM3Com.Lcomp(K) > 0 Then _
                        CompFEM3Com.Tf(CompFEM3Com.Lcomp(K)) = _
                              CompFEM3Com.ForceC(I, J)
            Next J
        Next I
    End Sub

    ''' <summary>
    ''' Tracks extremes of member results over all member ends; the first call (ic = 0) seeds every
    ''' slot from the given end and sets ic to 1, later calls compare.
    ''' </summary>
    Private Sub FMaxMin(ByRef ic As Integer, ByVal Ie As Integer, _
                        ByVal Ii As Integer, ByVal Jj As Integer, _
                        ByVal zbuf() As Single)
        '
        '       要素応力の最大値、最小値のチェック
        '               ic：初期設定用チェック変数（=0:初期設定を行う）
        '               ie：要素番号
        '               ii：要素内節点No.
        '               jj：EForceでの開始指定番号
        '               zbuf：要素応力等の配列
        Dim I As Integer
        Dim R As Single
        '
        If ic = 0 Then
            '
            '   要素応力の最大値、最小値の初期設定
            For I = 0 To 12
                ' I = 0 is the axial stress zbuf(0), 1–6 are this end's forces EForce(Jj+1..Jj+6),
                ' and 7–12 map to zbuf(1..6).
                Select Case I
                    Case 0
                        R = zbuf(0)
                    Case 1 To 6
                        R = CompFEM3Com.EForce(Jj + I)
                        '   トラス部材はモーメントなし
                        If I > 3 And CompFEM3Com.KindEC(Ie) = 1 Then R = 0.0!
                    Case Else
                        R = zbuf(I - 6)
                End Select
                ' Slots 0–6 keep both a minimum and a maximum of the same quantity.
                If I < 7 Then
                    '
                    '   軸応力～曲げモーメントまで
                    KEfmax(I) = Ie : KEfmin(I) = Ie : KPfmax(I) = Ii : KPfmin(I) = Ii
                    Zfmax(I) = R : Zfmin(I) = R
                Else
                    '
                    '   最大、最小応力の初期設定
                    Select Case I
                        ' zbuf(1)/(2) are max/min bending, (3)/(4) max/min combined, (5) shear and
                        ' (6) torsional stress, so I = 7..10 feed max and min of slots 7 and 8,
                        ' while I = 11 and 12 feed only the maxima of slots 9 and 10.
                        Case 7
                            KEfmax(7) = Ie : KPfmax(7) = Ii : Zfmax(7) = R
                        Case 8
                            KEfmin(7) = Ie : KPfmin(7) = Ii : Zfmin(7) = R
                        Case 9
                            KEfmax(8) = Ie : KPfmax(8) = Ii : Zfmax(8) = R
                        Case 10
                            KEfmin(8) = Ie : KPfmin(8) = Ii : Zfmin(8) = R
                        Case Else
                            '
                            '   それ以外の最大値
                            KEfmax(I - 2) = Ie : KPfmax(I - 2) = Ii : Zfmax(I - 2) = R
                    End Select
                End If
            Next I
            ic = 1
        Else
            '
            '   要素応力の最大値、最小値のチェック
            For I = 0 To 12
                Select Case I
                    Case 0
                        R = zbuf(0)
                    Case 1 To 6
                        R = CompFEM3Com.EForce(Jj + I)
                        If I > 3 And CompFEM3Com.KindEC(Ie) = 1 Then R = 0.0!
                    Case Else
                        R = zbuf(I - 6)
                End Select
                If I < 7 Then
                    '
                    '   軸応力～曲げモーメントまで
                    If R < Zfmin(I) Then
                        ' ElseIf suffices because seeding set min and max equal, so no value can
                        ' be both below the minimum and above the maximum.
                        KEfmin(I) = Ie : KPfmin(I) = Ii : Zfmin(I) = R
                    ElseIf R > Zfmax(I) Then
                        KEfmax(I) = Ie : KPfmax(I) = Ii : Zfmax(I) = R
                    End If
                Else
                    '
                    '   最大、最小応力
                    Select Case I
                        Case 7
                            If R > Zfmax(7) Then
                                KEfmax(7) = Ie : KPfmax(7) = Ii : Zfmax(7) = R
                            End If
                        Case 8
                            If R < Zfmin(7) Then
                                KEfmin(7) = Ie : KPfmin(7) = Ii : Zfmin(7) = R
                            End If
                        Case 9
                            If R > Zfmax(8) Then
                                KEfmax(8) = Ie : KPfmax(8) = Ii : Zfmax(8) = R
                            End If
                        Case 10
                            If R < Zfmin(8) Then
                                KEfmin(8) = Ie : KPfmin(8) = Ii : Zfmin(8) = R
                            End If
                        Case Else
                            '   それ以外の最大値
                            If R > Zfmax(I - 2) Then
                                KEfmax(I - 2) = Ie : KPfmax(I - 2) = Ii : Zfmax(I - 2) = R
                            End If
                    End Select
                End If
            Next I
        End If

    End Sub

    ''' <summary>
    ''' Computes and prints end forces and stresses of every member: local end forces from Ekb·Efb,
    ''' corrected by the fixed-end forces the load routines stored in BarForce, BarYShear,
    ''' BarZShear, BarYMoment and BarZMoment, then section stresses and extremes through ForceOut
    ''' and FMaxMin. Tf must hold solved displacements.
    ''' </summary>
    Private Sub ForceCalc()
        '
        '           部材要素の応力・軸力等の出力
        Dim [As] As String = "＜要素No.、節点No.、σf、軸力、ＦyB、ＦzB、ＭxB、ＭyB，ＭzB"
        Dim Nvar, Ie, I, J, K, L, M, N, Nii, Nistage As Integer
        Dim Kx As Integer
        Dim Flag As Integer = 0
        Dim ZF(6) As Single
        '
        Dim AA, P1, MM, ABVP, ABVS, AF, ZR As Double
        Dim EF(6) As Double
        '
        '   Zfmax()、Zfmin()＝軸応力σf、軸力、剪断力、モーメント（0～6)
        '                       （7）：曲げσb、（8）：合計σA、
        '                       （9）：剪断τA、（10）：捩りτp
        '   KEfmax()、KEfmin()は要素No.、KPfmax()、KPfmin()は節点No.
        ReDim KEfmax(10)    ' 要素応力の最大値、要素No.（0～10)
        ReDim KEfmin(10)    ' 要素応力の最小値、要素No.（0～10)
        ReDim KPfmax(10)    ' 要素応力の最大値、節点No.（0～10)
        ReDim KPfmin(10)    ' 要素応力の最小値、節点No.（0～10)
        ReDim Zfmax(10)     ' 要素応力での最大値（値0～10)
        ReDim Zfmin(10)     ' 要素応力での最小値（値0～10)
        '
        [As] &= "、     σbU、σbL、σAU、σAL、τA、τp＞"
        SwK.WriteLine("--------------------------------------------------")
        SwK.WriteLine("＊＊ 部材要素の応力・軸力等の出力 ＊＊")
        SwK.WriteLine([As])
        Application.DoEvents()
        M = 0
        '
        Nistage = 1
        Kx = 0
        '
        ' 全要素でのループ開始
        For Ie = 1 To CompFEM3Com.NelemC
            If CompFEM3Com.KindEC(Ie) > 0 Then
                '
                '   計算準備（要素マトリックス作成）
                If CompFEM3Com.KindEC(Ie) = 1 Then
                    Nvar = 6 : N = 3
                Else
                    Nvar = 12 : N = 6
                End If
                ' Stage 1: Efb gets the element's current Tf values and Ekb = K_local·Trans; Ek
                ' stays in local axes and nothing is added to Tk.
                Call ElemMatrixBar(Ie, Nistage)
                '
                '   要素の荷重ベクトル設定
                For I = 1 To Nvar
                    ZR = 0.0
                    For J = 1 To Nvar
                        ZR = ZR + CompFEM3Com.Ekb(I, J) * CompFEM3Com.Efb(J)
                    Next J
                    CompFEM3Com.EForce(I) = ZR
                Next I
                '   断面データの取得
                K = CompFEM3Com.NumMatC(Ie)
                P1 = CompFEM3Com.DataMatC(K, 4)
                '
                ' 節点数に関するｄｏ再帰
                For I = 1 To 2
                    Nii = CompFEM3Com.NNelemC(Ie, I)
                    L = N * (I - 1)
                    For J = 1 To N
                        EF(J) = CompFEM3Com.EForce(L + J)
                    Next J
                    ' At end 1 the local axial end force has the opposite sign of the member force
                    ' at end 2, so negating it gives tension the same sign at both ends.
                    If I = 1 Then EF(1) = -EF(1)
                    '
                    CompFEM3Com.EForce(L + 1) = EF(1) + CompFEM3Com.BarForce(Ie, I)
                    ' Like the axial line above, these add the fixed-end forces the load routines
                    ' recorded for loads acting between the nodes.
                    CompFEM3Com.EForce(L + 2) = EF(2) + CompFEM3Com.BarYShear(Ie, I)
                    CompFEM3Com.EForce(L + 3) = EF(3) + CompFEM3Com.BarZShear(Ie, I)
                    ZF(0) = CompFEM3Com.EForce(L + 1) / P1
                    '
                    Flag = 0
                    If CompFEM3Com.KindEC(Ie) > 1 Then Flag = 1
                    If Flag = 0 Then
                        '   バー部材の場合
                        For J = 1 To 6 : ZF(J) = 0.0 : Next J
                        ZF(3) = ZF(0) : ZF(4) = ZF(0)
                    Else
                        '
                        '   梁部材の場合の応力計算（ＥＦの修正）
                        CompFEM3Com.EForce(L + 4) = EF(4)
                        CompFEM3Com.EForce(L + 5) = EF(5) + CompFEM3Com.BarYMoment(Ie, I)
                        CompFEM3Com.EForce(L + 6) = EF(6) + CompFEM3Com.BarZMoment(Ie, I)
                        '
                        ABVP = -CompFEM3Com.EForce(L + 5) / CompFEM3Com.DataMatC(K, 8)
                        ABVS = CompFEM3Com.EForce(L + 5) / CompFEM3Com.DataMatC(K, 9)
                        AA = -CompFEM3Com.EForce(L + 6) / CompFEM3Com.DataMatC(K, 10)
                        AF = CompFEM3Com.EForce(L + 6) / CompFEM3Com.DataMatC(K, 11)
                        ZF(1) = ABVP + AA : ZF(2) = ZF(1)
                        ZF(3) = ABVP + AF : ZF(4) = ABVS + AA : ZF(5) = ABVS + AF
                        For J = 3 To 5
                            If ZF(J) > ZF(1) Then
                                ZF(1) = ZF(J)
                            ElseIf ZF(J) < ZF(2) Then
                                ZF(2) = ZF(J)
                            End If
                        Next J
                        ZF(3) = ZF(1) + ZF(0) : ZF(4) = ZF(2) + ZF(0)
                        ZF(6) = Math.Abs(CompFEM3Com.EForce(L + 4)) / CompFEM3Com.DataMatC(K, 14)
                    End If
                    ABVP = Math.Abs(CompFEM3Com.EForce(L + 2))
                    ABVS = Math.Abs(CompFEM3Com.EForce(L + 3))
                    AA = Math.Sqrt(ABVP * ABVP + ABVS * ABVS)
                    MM = ABVP + ABVS
                    If MM = 0 Then
                        AF = 0.0
                    Else
                        AF = (ABVP * CompFEM3Com.DataMatC(K, 12) + _
                                ABVS * CompFEM3Com.DataMatC(K, 13)) / MM
                    End If
                    ZF(5) = AF * AA / P1
                    Call ForceOut(Ie, Nii, L, ZF)
                    '
                    '   要素応力の最大値、最小値のチェック
                    Call FMaxMin(Kx, Ie, Nii, L, ZF)
                Next I
            End If
            If M < 99 Then
                M = M + 1
            Else
                Application.DoEvents()
                M = 0
            End If
        Next Ie
    End Sub

    Private Sub ForceOut(ByVal Ie As Integer, ByVal Ii As Integer, _
                        ByVal Jj As Integer, ByVal zbuf() As Single)
        '
        '           要素応力の計算、出力
        '               zbuf:要素応力等の配列
        '               Ie  ：要素番号
        '               Ii  ：節点No.
        '               Jj  ：位置ポインター
        Dim [As] As String, RA As Single
        Dim L As Integer
        '
        '   文字型変数の設定
        [As] = Str(Ie) & ",  " & Str(Ii) & ",  " & Str(zbuf(0))
        '
        '   軸力～剪断力の設定
        For L = 1 To 3
            RA = CompFEM3Com.EForce(Jj + L)
            [As] = [As] & ",  " & Str(RA)
        Next L
        '
        '   モーメントの設定
        For L = 4 To 6
            RA = CompFEM3Com.EForce(Jj + L)
            '   トラス部材はモーメントなし
            If CompFEM3Com.KindEC(Ie) = 1 Then RA = 0.0!
            [As] = [As] & ",  " & Str(RA)
        Next L
        '
        '   曲げ応力、組合せ応力、剪断応力、捩り応力の設定
        For L = 1 To 6
            If L = 1 Then
                [As] = [As] & ",     " & Str(zbuf(L))
            Else
                [As] = [As] & ",  " & Str(zbuf(L))
            End If
        Next L
        '
        '   結果の出力
        SwK.WriteLine([As])
    End Sub

    Private Sub GLoadSet()
        '
        '   重量荷重の設定
        Dim Ini, Ip, L As Integer
        Dim T, Q, R0, Rm, SUM, SUMN As Double
        Dim N, I, J, K As Integer
        Dim V As Integer
        Dim Ga, Gb, R1, R2, R3 As Double
        Dim SF(20) As Double
        '
        ' 全要素でのループ開始
        For I = 1 To CompFEM3Com.NelemC
            ' 立体要素の場合
            If CompFEM3Com.KindEC(I) = 0 Then
                T = CompFEM3Com.DataMatC(CompFEM3Com.NumMatC(I), 3)
                ' 節点数に関するｄｏ再帰
                For J = 1 To 20
                    SF(J) = 0.0
                    Ip = CompFEM3Com.NNelemC(I, J)
                    CompFEM3Com.XE(J) = CompFEM3Com.Xdata(Ip)
                    CompFEM3Com.YE(J) = CompFEM3Com.Ydata(Ip)
                    CompFEM3Com.ZE(J) = CompFEM3Com.Zdata(Ip)
                    If CompFEM3Com.KindDPL > 0 Then
                        Ini = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Ip) - 1)
                        CompFEM3Com.XE(J) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(Ini + 1))
                        CompFEM3Com.YE(J) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(Ini + 2))
                        CompFEM3Com.ZE(J) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(Ini + 3))
                    End If
                Next J
                '
                SUM = 0.0
                SUMN = 0.0
                V = 0
                ' 積分点１に関するｄｏ再帰
                For N = 1 To CompFEM3Com.Ngaus
                    R1 = CompFEM3Com.PosGaus(N)
                    '  積分点２に関するｄｏ再帰
                    For K = 1 To CompFEM3Com.Ngaus
                        R2 = CompFEM3Com.PosGaus(K)
                        '  積分点３に関するｄｏ再帰
                        For L = 1 To CompFEM3Com.Ngaus
                            V = V + 1
                            R3 = CompFEM3Com.PosGaus(L)
                            ' ガウス積分における積分点のweight計算
                            Call CompFEM3Com.ShapeFunc(1, R1, R2, R3)
                            Call CompFEM3Com.JacobElem(I, 0, V, Ga)
                            Gb = Ga * CompFEM3Com.WeightG(N) * CompFEM3Com.WeightG(K) * CompFEM3Com.WeightG(L)
                            R0 = T * Gb
                            If CompFEM3Com.KindGravC > 0 Then
                                SUM += R0
                                For J = 1 To 20
                                    Rm = R0 * CompFEM3Com.Shape(J) * CompFEM3Com.Shape(J)
                                    SUMN += Rm
                                    SF(J) += Rm
                                Next J
                            End If
                        Next L
                    Next K
                Next N
                '
                '   重量荷重の節点への配分
                If CompFEM3Com.KindGravC > 0 And Not (SUMN = 0.0) Then
                    ' SUMN here is Σ∫ρ·N_j²dV, not the volume. Example: SUM = 100 and SUMN =
                    ' 25 give Q = 4, so a node with SF = 2 receives 8 times the gravity factor.
                    Q = SUM / SUMN
                    For J = 1 To 20
                        R0 = SF(J) * Q
                        Ip = CompFEM3Com.NNelemC(I, J)
                        Ini = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Ip) - 1)
                        For K = 1 To 3
                            Ini += 1
                            Rm = R0 * CompFEM3Com.GravMultiC(K)
                            If CompFEM3Com.Lcomp(Ini) > 0 Then
                                CompFEM3Com.Tf(CompFEM3Com.Lcomp(Ini)) += Rm
                            End If
                        Next K
                    Next J
                End If
            ElseIf CompFEM3Com.KindEC(I) < 3 Then
                GLoadSet1(I)
            Else
                GLoadSet2(I)
            End If
        Next I
    End Sub

    Private Sub GLoadSet1(ByVal ie As Integer)
        '
        '           バー要素（直線梁）の重量荷重の設定
        Dim T, GA, GB As Double
        Dim I, J, K, III, N, NP As Integer
        Dim P1, P2, P3 As Double
        Dim NL(2) As Integer
        Dim R(3) As Double
        '
        Dim R1, R2 As Double
        '
        N = CompFEM3Com.NumMatC(ie)
        T = CompFEM3Com.DataMatC(N, 3)
        R2 = CompFEM3Com.DataMatC(N, 4)
        '
        If T > 0.0 Then
            For I = 1 To 2
                NP = CompFEM3Com.NNelemC(ie, I)
                NL(I) = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(NP) - 1)
            Next I
            GA = T * R2 * CompFEM3Com.RlenBar(ie)
            '
            ' 重量荷重による荷重計算
            For J = 1 To 3
                If CompFEM3Com.GravMultiC(J) <> 0.0 Then
                    GB = GA * CompFEM3Com.GravMultiC(J)
                    P1 = GB * CompFEM3Com.CosYBar(ie, J)
                    P2 = GB * CompFEM3Com.CosZBar(ie, J)
                    P3 = GB * CompFEM3Com.CosXBar(ie, J)
                    '
                    ' Ｙ軸方向荷重による荷重ベクトルの計算
                    If P1 <> 0.0 Then
                        '
                        '   要素荷重ベクトルの設定
                        R1 = 0.5 * P1
                        For I = 1 To 3
                            R(I) = R1 * CompFEM3Com.CosYBar(ie, I)
                        Next I
                        For I = 1 To 2
                            III = NL(I)
                            For K = 1 To 3
                                N = CompFEM3Com.Lcomp(III + K)
                                If N > 0 Then CompFEM3Com.Tf(N) += R(K)
                            Next K
                        Next I
                        '
                        '   応力の修正（Ｆy,Mz)
                        CompFEM3Com.BarYShear(ie, 1) -= R1
                        CompFEM3Com.BarYShear(ie, 2) -= R1
                        If CompFEM3Com.KindEC(ie) = 2 Then
                            R2 = R1 * CompFEM3Com.RlenBar(ie) / 6.0
                            '
                            '   要素荷重ベクトルの設定
                            For I = 1 To 3
                                R(I) = R2 * CompFEM3Com.CosZBar(ie, I)
                            Next I
                            For I = 1 To 2
                                III = NL(I)
                                For K = 1 To 3
                                    N = CompFEM3Com.Lcomp(III + 3 + K)
                                    If N > 0 Then
                                        If I = 1 Then
                                            CompFEM3Com.Tf(N) += R(K)
                                        Else
                                            CompFEM3Com.Tf(N) -= R(K)
                                        End If
                                    End If
                                Next K
                            Next I
                            '
                            '   応力の修正（Ｍz)
                            CompFEM3Com.BarZMoment(ie, 1) -= R2
                            CompFEM3Com.BarZMoment(ie, 2) += R2
                        End If
                    End If
                    '
                    ' Ｚ軸方向荷重による荷重ベクトルの計算
                    If P2 <> 0.0 Then
                        '
                        '   要素荷重ベクトルの設定
                        R1 = 0.5 * P2
                        For I = 1 To 3
                            R(I) = R1 * CompFEM3Com.CosZBar(ie, I)
                        Next I
                        For I = 1 To 2
                            III = NL(I)
                            For K = 1 To 3
                                N = CompFEM3Com.Lcomp(III + K)
                                If N > 0 Then CompFEM3Com.Tf(N) += R(K)
                            Next K
                        Next I
                        '
                        '   応力の修正（Ｆz,My)
                        CompFEM3Com.BarZShear(ie, 1) -= R1
                        CompFEM3Com.BarZShear(ie, 2) -= R1
                        If CompFEM3Com.KindEC(ie) = 2 Then
                            R2 = -R1 * CompFEM3Com.RlenBar(ie) / 6.0
                            '
                            '   要素荷重ベクトルの設定
                            For I = 1 To 3
                                R(I) = R2 * CompFEM3Com.CosYBar(ie, I)
                            Next I
                            For I = 1 To 2
                                III = NL(I)
                                For K = 1 To 3
                                    N = CompFEM3Com.Lcomp(III + 3 + K)
                                    If N > 0 Then
                                        If I = 1 Then
                                            CompFEM3Com.Tf(N) += R(K)
                                        Else
                                            CompFEM3Com.Tf(N) -= R(K)
                                        End If
                                    End If
                                Next K
                            Next I
                            '
                            '   応力の修正（Ｍy)
                            CompFEM3Com.BarYMoment(ie, 1) -= R2
                            CompFEM3Com.BarYMoment(ie, 2) += R2
                        End If
                    End If
                    '
                    ' 要素軸方向荷重による荷重ベクトルの計算
                    If P3 <> 0.0 Then
                        '
                        '   要素荷重ベクトルの設定
                        R1 = 0.5 * P3
                        For I = 1 To 3
                            R(I) = R1 * CompFEM3Com.CosXBar(ie, I)
                        Next I
                        For I = 1 To 2
                            III = NL(I)
                            For K = 1 To 3
                                N = CompFEM3Com.Lcomp(III + K)
                                If N > 0 Then CompFEM3Com.Tf(N) += R(K)
                            Next K
                        Next I
                        '
                        '   応力の修正（Ｆx)
                        CompFEM3Com.BarForce(ie, 1) += R1
                        CompFEM3Com.BarForce(ie, 2) -= R1
                    End If
                End If
            Next J
        End If
    End Sub

    Private Sub GLoadSet2(ByVal ie As Integer)
        '
        '           バー要素（べた拘束）の重量荷重の設定
        '               ie：要素No
        Dim GA, GB As Double
        Dim I, J, K, III, L, N, NP As Integer
        Dim P1, P2, P3 As Double
        Dim NL(2) As Integer
        Dim RA(3) As Double
        Dim RB(2) As Double
        '
        Dim Eps As Single
        Dim R, R1, R2, R3, R4, S As Double
        '
        Eps = 0.999
        '
        N = CompFEM3Com.NumMatC(ie)
        R = CompFEM3Com.DataMatC(N, 3)
        R2 = CompFEM3Com.DataMatC(N, 4)
        '
        If R > 0.0 Then
            For I = 1 To 2
                NP = CompFEM3Com.NNelemC(ie, I)
                NL(I) = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(NP) - 1)
            Next I
            S = R * R2 * CompFEM3Com.RlenBar(ie)
            '
            ' 重量荷重による荷重計算
            For J = 1 To 3
                If CompFEM3Com.GravMultiC(J) <> 0.0 Then
                    '
                    GB = S * CompFEM3Com.GravMultiC(J)
                    P1 = GB * CompFEM3Com.CosYBar(ie, J)
                    P2 = GB * CompFEM3Com.CosZBar(ie, J)
                    P3 = GB * CompFEM3Com.CosXBar(ie, J)
                    '
                    ' Ｙ軸方向荷重による荷重ベクトルの計算
                    If P1 <> 0.0 Then
                        '
                        '   べた拘束の場合の要素荷重値の設定
                        Select Case CompFEM3Com.KindEC(ie)
                            Case 3
                                RB(1) = 3.0 * P1 / 8.0
                                RB(2) = 5.0 * P1 / 8.0
                                R1 = P1 * CompFEM3Com.RlenBar(ie) / 8.0
                            Case 4
                                RB(1) = 5.0 * P1 / 8.0
                                RB(2) = 3.0 * P1 / 8.0
                                R1 = P1 * CompFEM3Com.RlenBar(ie) / 8.0
                        End Select
                        '
                        '   重量荷重による要素荷重べた拘束の修正
                        R2 = 0.0005! * P1
                        RB(1) = Eps * RB(1) + R2
                        RB(2) = Eps * RB(2) + R2
                        Select Case CompFEM3Com.KindEC(ie)
                            Case 3
                                R3 = 0.001! * P1 * CompFEM3Com.RlenBar(ie) / 12.0
                                R4 = Eps * R1 + R3
                            Case 4
                                R4 = 0.001! * P1 * CompFEM3Com.RlenBar(ie) / 12.0
                                R3 = Eps * R1 + R4
                        End Select
                        '
                        '   要素荷重ベクトルの設定（Ｆy,Ｍz)
                        For I = 1 To 2
                            III = NL(I)
                            For K = 1 To 3
                                L = CompFEM3Com.Lcomp(III + K)
                                If L > 0 Then CompFEM3Com.Tf(L) += RB(I) * CompFEM3Com.CosYBar(ie, K)
                            Next K
                            For K = 1 To 3
                                L = CompFEM3Com.Lcomp(III + K + 3)
                                If L > 0 Then
                                    If I = 1 Then
                                        CompFEM3Com.Tf(L) += R3 * CompFEM3Com.CosZBar(ie, K)
                                    Else
                                        CompFEM3Com.Tf(L) -= R4 * CompFEM3Com.CosZBar(ie, K)
                                    End If
                                End If
                            Next K
                        Next I
                        '
                        '   応力の修正（Ｆy,Ｍz)
                        CompFEM3Com.BarYShear(ie, 1) -= RB(1)
                        CompFEM3Com.BarYShear(ie, 2) -= RB(2)
                        CompFEM3Com.BarZMoment(ie, 1) -= R3
                        CompFEM3Com.BarZMoment(ie, 2) += R4
                    End If
                    '
                    ' Ｚ軸方向荷重による荷重ベクトルの計算
                    If P2 <> 0.0 Then
                        '
                        '   べた拘束の場合の要素荷重値の設定
                        Select Case CompFEM3Com.KindEC(ie)
                            Case 3
                                RB(1) = 3.0 * P2 / 8.0
                                RB(2) = 5.0 * P2 / 8.0
                                R1 = -P2 * CompFEM3Com.RlenBar(ie) / 8.0
                            Case 4
                                RB(1) = 5.0 * P2 / 8.0
                                RB(2) = 3.0 * P2 / 8.0
                                R1 = -P2 * CompFEM3Com.RlenBar(ie) / 8.0
                        End Select
                        '
                        '   重量荷重による要素荷重べた拘束の修正
                        R2 = 0.0005! * P2
                        RB(1) = Eps * RB(1) + R2
                        RB(2) = Eps * RB(2) + R2
                        Select Case CompFEM3Com.KindEC(ie)
                            Case 3
                                R3 = -0.001! * P2 * CompFEM3Com.RlenBar(ie) / 12.0
                                R4 = Eps * R1 + R3
                            Case 4
                                R4 = -0.001! * P2 * CompFEM3Com.RlenBar(ie) / 12.0
                                R3 = Eps * R1 + R4
                        End Select
                        '
                        '   要素荷重ベクトルの設定（Ｆz,My)
                        For I = 1 To 2
                            III = NL(I)
                            For K = 1 To 3
                                L = CompFEM3Com.Lcomp(III + K)
                                If L > 0 Then CompFEM3Com.Tf(L) += RB(I) * CompFEM3Com.CosZBar(ie, K)
                            Next K
                            For K = 1 To 3
                                L = CompFEM3Com.Lcomp(III + K + 3)
                                If L > 0 Then
                                    If I = 1 Then
                                        CompFEM3Com.Tf(L) += R3 * CompFEM3Com.CosYBar(ie, K)
                                    Else
                                        CompFEM3Com.Tf(L) -= R4 * CompFEM3Com.CosYBar(ie, K)
                                    End If
                                End If
                            Next K
                        Next I
                        '
                        '   応力の修正（Ｆz,My)
                        CompFEM3Com.BarZShear(ie, 1) -= RB(1)
                        CompFEM3Com.BarZShear(ie, 2) -= RB(2)
                        CompFEM3Com.BarYMoment(ie, 1) -= R3
                        CompFEM3Com.BarYMoment(ie, 2) += R4
                    End If
                    '
                    ' 要素軸方向荷重による荷重ベクトルの計算
                    If P3 <> 0.0 Then
                        '
                        '   要素荷重ベクトルの設定
                        GA = 0.5 * P3
                        For I = 1 To 3
                            RA(I) = GA * CompFEM3Com.CosXBar(ie, I)
                        Next I
                        For I = 1 To 2
                            III = NL(I)
                            For K = 1 To 3
                                N = CompFEM3Com.Lcomp(III + K)
                                If N > 0 Then CompFEM3Com.Tf(N) += RA(K)
                            Next K
                        Next I
                        '
                        '   応力の修正（Ｆx)
                        CompFEM3Com.BarForce(ie, 1) += GA
                        CompFEM3Com.BarForce(ie, 2) -= GA
                    End If
                End If
            Next J
        End If
    End Sub

    Private Sub HLoadSet()
        '
        '   表面荷重の設定
        Dim F As Double
        Dim I, J, K, III, Ni, Nj, L, LA, LB, LC, Lo, Ik, Jc, Np As Integer
        Dim LS(8), INI As Integer
        Dim R1, R2, ZR, SUMX, SUMY, SUMZ As Double
        Dim SP(3), SF(3), SC(3), SK(3) As Single
        Dim SR(3) As Double
        '
        ' 全表面に対するＤｏ-Ｌｏｏｐ開始
        For I = 1 To CompFEM3Com.NsurfC
            Ni = CompFEM3Com.KPsurfC(I, 1)
            Nj = CompFEM3Com.KPsurfC(I, 2)
            If CompFEM3Com.KindEC(Ni) = 0 Then
                '
                '   表面荷重の頂点分布情報の設定
                Call CompFEM3Com.SurfaceCond(Nj, LA, LS, SR)
                '
                '   要素節点座標の設定
                For J = 1 To 20
                    III = CompFEM3Com.NNelemC(Ni, J)
                    CompFEM3Com.XE(J) = CompFEM3Com.Xdata(III)
                    CompFEM3Com.YE(J) = CompFEM3Com.Ydata(III)
                    CompFEM3Com.ZE(J) = CompFEM3Com.Zdata(III)
                    If CompFEM3Com.KindDPL > 0 Then
                        INI = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(III) - 1)
                        CompFEM3Com.XE(J) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 1))
                        CompFEM3Com.YE(J) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 2))
                        CompFEM3Com.ZE(J) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 3))
                    End If
                Next J
                SUMX = 0.0 : SUMY = 0.0 : SUMZ = 0.0
                For J = 2 To 8 Step 2
                    Nj = LS(J)
                    III = CompFEM3Com.NNelemC(Ni, Nj)
                    SUMX += CompFEM3Com.Xdata(III)
                    SUMY += CompFEM3Com.Ydata(III)
                    SUMZ += CompFEM3Com.Zdata(III)
                    Select Case J
                        Case 2
                            SC(2) = CompFEM3Com.Xdata(III)
                            SF(2) = CompFEM3Com.Ydata(III)
                            SP(2) = CompFEM3Com.Zdata(III)
                        Case 4
                            SC(3) = CompFEM3Com.Xdata(III)
                            SF(3) = CompFEM3Com.Ydata(III)
                            SP(3) = CompFEM3Com.Zdata(III)
                    End Select
                    If CompFEM3Com.KindDPL > 0 Then
                        INI = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(III) - 1)
                        SUMX += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 1))
                        SUMY += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 2))
                        SUMZ += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 3))
                        '
                        '   大変形の場合の表面法線の加算（第2,4節点のみ)
                        If J = 2 Or J = 4 Then
                            If J = 2 Then
                                K = 2
                            Else
                                K = 3
                            End If
                            SC(K) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 1))
                            SF(K) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 2))
                            SP(K) += CompFEM3Com.Tfx(CompFEM3Com.Lcomp(INI + 3))
                        End If
                    End If
                Next J
                SC(1) = SUMX / 4.0 : SF(1) = SUMY / 4.0 : SP(1) = SUMZ / 4.0
                Call CompFEM3Com.SurfaceVector(SK, SC, SF, SP)

                Select Case LA
                    Case 1
                        LB = 1 : LC = 2 : L = 3
                    Case 2
                        LB = 1 : LC = 3 : L = 2
                    Case 3
                        LB = 2 : LC = 3 : L = 1
                End Select
                Np = 0
                '
                ' 積分点（第1）に関するｄｏ再帰
                For J = 1 To CompFEM3Com.Ngaus
                    SR(LB) = CompFEM3Com.PosGaus(J)
                    ' 積分点（第2）に関するｄｏ再帰
                    For K = 1 To CompFEM3Com.Ngaus
                        SR(LC) = CompFEM3Com.PosGaus(K)
                        Np += 1
                        Call CompFEM3Com.ShapeFunc(1, SR(1), SR(2), SR(3))
                        Call CompFEM3Com.JacobElem2(Ni, Np, F, LS)
                        '
                        '   荷重単位面積の計算
                        R1 = 0.0
                        For III = 1 To 3
                            R2 = CompFEM3Com.RinvJ(III, L)
                            R1 += R2 * R2
                        Next III
                        '
                        '   荷重単位面積にＷ（ｋ）を掛けて補正する。
                        R1 = Math.Sqrt(R1) * CompFEM3Com.WeightG(J) * CompFEM3Com.WeightG(K)
                        '
                        '   表面荷重ベクトルの計算
                        For III = 1 To 8
                            Lo = LS(III)
                            Ik = CompFEM3Com.Kcomp(CompFEM3Com.NNelemC(Ni, Lo))
                            ZR = CompFEM3Com.PsurfC(I, 1) * CompFEM3Com.Shape(Lo) * R1
                            INI = CompFEM3Com.NvarPSum(Ik - 1)
                            For Jc = 1 To 3
                                INI += 1
                                If CompFEM3Com.Lcomp(INI) > 0 Then _
                                    CompFEM3Com.Tf(CompFEM3Com.Lcomp(INI)) -= (ZR * SK(Jc))
                            Next Jc
                        Next III
                    Next K
                Next J
            ElseIf CompFEM3Com.KindEC(Ni) < 3 Then
                HLoadSet1(I, Ni)
            Else
                HLoadSet2(I, Ni)
            End If
        Next I

    End Sub

    Private Sub HLoadSet1(ByVal ib As Integer, ByVal ie As Integer)
        '
        '           表面荷重の設定（ＫindＥC(ie)<=２の場合)
        '               ib=荷重番号（入力値）
        '               ie=要素番号（入力値）
        Dim I, J, K As Integer
        Dim R1, R2 As Double
        Dim Ns(2) As Integer
        Dim SR(3) As Double
        ' 節点数に関するＤＯ-LOOP
        For I = 1 To 2
            J = CompFEM3Com.NNelemC(ie, I)
            Ns(I) = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(J) - 1)
        Next I
        '   荷重マトリックスの設定（Ｆy,Ｍz)
        '
        '   要素荷重ベクトルの設定（Ｆy）
        R1 = 0.5 * CompFEM3Com.PsurfC(ib, 1) * CompFEM3Com.RlenBar(ie)
        For J = 1 To 3
            SR(J) = R1 * CompFEM3Com.CosYBar(ie, J)
        Next J
        For I = 1 To 2
            For J = 1 To 3
                K = CompFEM3Com.Lcomp(Ns(I) + J)
                If K > 0 Then CompFEM3Com.Tf(K) += SR(J)
            Next J
        Next I
        '
        '   せん断力（Ｆy)
        CompFEM3Com.BarYShear(ie, 1) = -R1
        CompFEM3Com.BarYShear(ie, 2) = -R1
        If CompFEM3Com.KindEC(ie) = 2 Then
            ' 曲げモーメント（Ｍz)
            R2 = R1 * CompFEM3Com.RlenBar(ie) / 6.0
            ' 要素荷重ベクトルの設定（Ｍz)
            For J = 1 To 3
                SR(J) = R2 * CompFEM3Com.CosZBar(ie, J)
            Next J
            For I = 1 To 2
                For J = 1 To 3
                    K = CompFEM3Com.Lcomp(Ns(I) + 3 + J)
                    If K > 0 Then
                        If I = 1 Then
                            CompFEM3Com.Tf(K) += SR(J)
                        Else
                            CompFEM3Com.Tf(K) -= SR(J)
                        End If
                    End If
                Next J
            Next I
            '
            '   応力の設定（Ｍz)
            CompFEM3Com.BarZMoment(ie, 1) = -R2
            CompFEM3Com.BarZMoment(ie, 2) = R2
        End If

        '   荷重マトリックスの設定（Ｆz,My)
        '
        '   せん断力（Ｆz)
        R1 = 0.5 * CompFEM3Com.PsurfC(ib, 2) * CompFEM3Com.RlenBar(ie)
        '   要素荷重ベクトルの設定（Ｆz)
        For J = 1 To 3
            SR(J) = R1 * CompFEM3Com.CosZBar(ie, J)
        Next J
        For I = 1 To 2
            For J = 1 To 3
                K = CompFEM3Com.Lcomp(Ns(I) + J)
                If K > 0 Then CompFEM3Com.Tf(K) += SR(J)
            Next J
        Next I
        '
        '   せん断力（Ｆz)
        CompFEM3Com.BarZShear(ie, 1) = -R1
        CompFEM3Com.BarZShear(ie, 2) = -R1
        If CompFEM3Com.KindEC(ie) = 2 Then
            ' 曲げモーメント（Ｍy)
            R2 = -R1 * CompFEM3Com.RlenBar(ie) / 6.0
            ' 要素荷重ベクトルの設定（Ｍy)
            For J = 1 To 3
                SR(J) = R2 * CompFEM3Com.CosYBar(ie, J)
            Next J
            For I = 1 To 2
                For J = 1 To 3
                    K = CompFEM3Com.Lcomp(Ns(I) + 3 + J)
                    If K > 0 Then
                        If I = 1 Then
                            CompFEM3Com.Tf(K) += SR(J)
                        Else
                            CompFEM3Com.Tf(K) -= SR(J)
                        End If
                    End If
                Next J
            Next I
            '
            '   応力の設定（Ｍy)
            CompFEM3Com.BarYMoment(ie, 1) = -R2
            CompFEM3Com.BarYMoment(ie, 2) = R2
        End If

        '   荷重マトリックスの設定（Ｆx)
        R1 = 0.5 * CompFEM3Com.PsurfC(ib, 3) * CompFEM3Com.RlenBar(ie)
        For J = 1 To 3
            SR(J) = R1 * CompFEM3Com.CosXBar(ie, J)
        Next J
        For I = 1 To 2
            For J = 1 To 3
                K = CompFEM3Com.Lcomp(Ns(I) + J)
                If K > 0 Then CompFEM3Com.Tf(K) += SR(J)
            Next J
        Next I
        '
        '   応力の設定（Ｆx)
        CompFEM3Com.BarForce(ie, 1) = R1
        CompFEM3Com.BarForce(ie, 2) = -R1

    End Sub

    Private Sub HLoadSet2(ByVal ib As Integer, ByVal ie As Integer)
        '
        '           表面荷重の設定（ＫindＥC(ie)>=３）
        '               ib;荷重番号（入力値)
        '               ie;要素No.（入力値)
        Dim R2, R3, R4, GA As Double
        Dim I, II, K, L As Integer
        Dim Ni As Integer
        Dim Ns(2) As Integer
        Dim RA(3), SL(3) As Single
        Dim RB(2) As Double
        '
        Dim Eps As Single
        Dim BR As Double
        '
        Eps = 0.999
        SL(1) = CompFEM3Com.PsurfC(ib, 1)
        SL(2) = CompFEM3Com.PsurfC(ib, 2)
        SL(3) = CompFEM3Com.PsurfC(ib, 3)
        '
        '   節点数に関するＤＯ-LOOP
        For I = 1 To 2
            Ni = CompFEM3Com.NNelemC(ie, I)
            Ns(I) = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Ni) - 1)
        Next I
        '
        Select Case CompFEM3Com.KindEC(ie)
            Case 3
                RB(1) = 3 * SL(1) * CompFEM3Com.RlenBar(ie) / 8.0
                RB(2) = 5 * SL(1) * CompFEM3Com.RlenBar(ie) / 8.0
                BR = SL(1) * CompFEM3Com.RlenBar(ie) * CompFEM3Com.RlenBar(ie) / 8.0
            Case 4
                RB(1) = 5 * SL(1) * CompFEM3Com.RlenBar(ie) / 8.0
                RB(2) = 3 * SL(1) * CompFEM3Com.RlenBar(ie) / 8.0
                BR = SL(1) * CompFEM3Com.RlenBar(ie) * CompFEM3Com.RlenBar(ie) / 8.0
        End Select
        '
        '   表面荷重による要素荷重べた拘束の修正
        R2 = CDbl(0.0005!) * SL(1) * CompFEM3Com.RlenBar(ie)
        RB(1) = Eps * RB(1) + R2
        RB(2) = Eps * RB(2) + R2
        If CompFEM3Com.KindEC(ie) = 3 Then
            R3 = R2 * CompFEM3Com.RlenBar(ie) / 6.0
            R4 = Eps * BR + R3
        Else
            R4 = R2 * CompFEM3Com.RlenBar(ie) / 6.0
            R3 = Eps * BR + R4
        End If
        '
        '   要素荷重ベクトルの設定（Ｆy,Ｍz)
        For I = 1 To 2
            II = Ns(I)
            For K = 1 To 3
                L = CompFEM3Com.Lcomp(II + K)
                If L > 0 Then CompFEM3Com.Tf(L) += RB(I) * CompFEM3Com.CosYBar(ie, K)
            Next K
            For K = 1 To 3
                L = CompFEM3Com.Lcomp(II + K + 3)
                If L > 0 Then
                    If I = 1 Then
                        CompFEM3Com.Tf(L) += R3 * CompFEM3Com.CosZBar(ie, K)
                    Else
                        CompFEM3Com.Tf(L) -= R4 * CompFEM3Com.CosZBar(ie, K)
                    End If
                End If
            Next K
        Next I
        '
        '   応力の設定（Ｆy,Ｍz)
        CompFEM3Com.BarYShear(ie, 1) = -RB(1)
        CompFEM3Com.BarYShear(ie, 2) = -RB(2)
        CompFEM3Com.BarZMoment(ie, 1) = -R3
        CompFEM3Com.BarZMoment(ie, 2) = R4
        '
        Select Case CompFEM3Com.KindEC(ie)
            Case 3
                RB(1) = 3 * SL(2) * CompFEM3Com.RlenBar(ie) / 8.0
                RB(2) = 5 * SL(2) * CompFEM3Com.RlenBar(ie) / 8.0
                BR = -SL(2) * CompFEM3Com.RlenBar(ie) * CompFEM3Com.RlenBar(ie) / 8.0
            Case 4
                RB(1) = 5 * SL(2) * CompFEM3Com.RlenBar(ie) / 8.0
                RB(2) = 3 * SL(2) * CompFEM3Com.RlenBar(ie) / 8.0
                BR = -SL(2) * CompFEM3Com.RlenBar(ie) * CompFEM3Com.RlenBar(ie) / 8.0
        End Select
        '
        '   表面荷重による要素荷重べた拘束の修正
        R2 = CDbl(0.0005!) * SL(2) * CompFEM3Com.RlenBar(ie)
        RB(1) = Eps * RB(1) + R2
        RB(2) = Eps * RB(2) + R2
        If CompFEM3Com.KindEC(ie) = 3 Then
            R3 = -R2 * CompFEM3Com.RlenBar(ie) / 6.0
            R4 = Eps * BR + R3
        Else
            R4 = -R2 * CompFEM3Com.RlenBar(ie) / 6.0
            R3 = Eps * BR + R4
        End If
        '
        '   要素荷重ベクトルの設定（Ｆz,My)
        For I = 1 To 2
            II = Ns(I)
            For K = 1 To 3
                L = CompFEM3Com.Lcomp(II + K)
                If L > 0 Then CompFEM3Com.Tf(L) += RB(I) * CompFEM3Com.CosZBar(ie, K)
            Next K
            For K = 1 To 3
                L = CompFEM3Com.Lcomp(II + K + 3)
                If L > 0 Then
                    If I = 1 Then
                        CompFEM3Com.Tf(L) += R3 * CompFEM3Com.CosYBar(ie, K)
                    Else
                        CompFEM3Com.Tf(L) -= R4 * CompFEM3Com.CosYBar(ie, K)
                    End If
                End If
            Next K
        Next I
        '
        '   応力の設定（Ｆz,My)
        CompFEM3Com.BarZShear(ie, 1) = -RB(1)
        CompFEM3Com.BarZShear(ie, 2) = -RB(2)
        CompFEM3Com.BarYMoment(ie, 1) = -R3
        CompFEM3Com.BarYMoment(ie, 2) = R4

        '   軸方向の要素荷重値の設定
        GA = 0.5 * SL(3) * CompFEM3Com.RlenBar(ie)
        '
        '   要素荷重ベクトルの設定
        For K = 1 To 3
            RA(K) = GA * CompFEM3Com.CosXBar(ie, K)
        Next K
        For I = 1 To 2
            II = Ns(I)
            For K = 1 To 3
                L = CompFEM3Com.Lcomp(II + K)
                If L > 0 Then CompFEM3Com.Tf(L) += RA(K)
            Next K
        Next I
        '
        '   応力の設定
        CompFEM3Com.BarForce(ie, 1) = GA
        CompFEM3Com.BarForce(ie, 2) = -GA
    End Sub

    Private Sub InitialSet1()
        '
        '   初期設定(1)
        Dim I, J, K, L, N, Nb, Ni, NN, Nv, Ik As Integer
        Dim LS() As Integer
        '
        CompFEM3Com.Nall = CompFEM3Com.NvarPSum(CompFEM3Com.NpointC)
        ReDim CompFEM3Com.NPrefer(60)
        ReDim CompFEM3Com.Ek(60, 60)
        ReDim B(6, 60), D(6, 6), Db(6, 60)
        ReDim Nw(CompFEM3Com.NpointC), Eu(60), Sgaus(27, 6)
        ReDim Spoint(20, 6)
        ReDim Tp(CompFEM3Com.NpointC, 6)
        ReDim CompFEM3Com.CosXBar(CompFEM3Com.NelemC, 3)         '要素軸方向の余弦(x)
        ReDim CompFEM3Com.CosZBar(CompFEM3Com.NelemC, 3)         '要素軸方向の余弦(z)
        ReDim CompFEM3Com.RlenBar(CompFEM3Com.NelemC)    '要素長さ
        '   座標変換行列、Ｋマトリックス(ローカル座標系)
        '   等を再定義・初期設定
        ReDim CompFEM3Com.Ekb(12, 12), CompFEM3Com.Trans(12, 12)
        '   要素荷重ベクトルEForce(),Efb()の最大軸数=12
        ReDim CompFEM3Com.EForce(12), CompFEM3Com.Efb(12)
        '   応力関連変数配列
        ReDim CompFEM3Com.BarForce(CompFEM3Com.NelemC, 2) '　         軸力Ｆx（要素数x節点数）
        ReDim CompFEM3Com.BarYShear(CompFEM3Com.NelemC, 2) '　         せん断力Ｆy（要素数x節点数）
        ReDim CompFEM3Com.BarZShear(CompFEM3Com.NelemC, 2) '　         せん断力Ｆz（要素数x節点数）
        ReDim CompFEM3Com.BarYMoment(CompFEM3Com.NelemC, 2) '　         モーメントＭy（要素数x節点数）
        ReDim CompFEM3Com.BarZMoment(CompFEM3Com.NelemC, 2) '　         モーメントＭz（要素数x節点数）
        '
        '
        '       独立拘束条件の設定
        '
        Nb = CompFEM3Com.NboundPC
        If CompFEM3Com.NboundSC > 0 Then Nb += 8 * CompFEM3Com.NboundSC
        '
        '   拘束条件の重ね書き、退避処理
        If (Nb > 0) Then
            Dim Nf(Nb) As Integer
            Dim Kb(Nb, 6) As Integer
            Dim Vb(Nb, 6) As Single
            Dim Nflag() As Integer
            K = 0
            '
            '   入力点拘束条件
            If (CompFEM3Com.NboundPC > 0) Then
                '
                ' 節点単位の拘束条件を設定
                For I = 1 To CompFEM3Com.NboundPC
                    K += 1
                    Nf(K) = CompFEM3Com.NrestPC(I)
                    For J = 1 To 6
                        Kb(K, J) = CompFEM3Com.JdirectPC(I, J)
                        Vb(K, J) = CompFEM3Com.VdirectPC(I, J)
                    Next J
                Next I
            End If
            '
            '   入力表面拘束条件
            If (CompFEM3Com.NboundSC > 0) Then
                '
                ' 節点単位の拘束条件を設定
                ReDim LS(8)
                For I = 1 To CompFEM3Com.NboundSC
                    Ni = CompFEM3Com.KBsurfC(I, 1)
                    NN = CompFEM3Com.KBsurfC(I, 2)
                    Call CompFEM3Com.SurfaceSet(Ni, NN, LS)
                    For J = 1 To 8
                        K += 1
                        Nf(K) = LS(J)
                        For Nv = 1 To 3
                            Kb(K, Nv) = CompFEM3Com.JdirectSC(I, Nv)
                            Vb(K, Nv) = CompFEM3Com.VdirectSC(I, Nv)
                        Next Nv
                    Next J
                Next I
            End If
            '
            '   拘束条件の重ね書き（自由度単位）
            For J = 1 To Nb - 1
                NN = J + 1
                For I = NN To Nb
                    If (Nf(J) = Nf(I)) Then
                        For K = 1 To 6
                            If (Kb(I, K) > 0) Then
                                L = 0
                                If (Kb(J, K) = 0) Then
                                    L = 1
                                ElseIf (Vb(I, K) > Vb(J, K)) Then
                                    L = 1
                                End If
                                If (L > 0) Then
                                    Kb(J, K) = 1
                                    Vb(J, K) = Vb(I, K)
                                End If
                            End If
                        Next K
                        Nf(I) = 0
                    End If
                Next I
            Next J
            '
            '   有効拘束条件数の算定
            Nbound = 0
            For I = 1 To Nb
                If (Nf(I) > 0) Then Nbound += 1
            Next I
            '
            '   拘束条件の配列を並べ変え
            ReDim Nrest(Nbound)
            ReDim Jdirect(Nbound, 6), Vdirect(Nbound, 6)
            For I = 1 To Nbound
                L = 0
                For J = 1 To Nb
                    If Nf(J) > 0 Then
                        If L = 0 Then
                            K = J
                            L = 1
                        ElseIf Nf(J) < Nf(K) Then
                            K = J
                        End If
                    End If
                Next J
                Nrest(I) = Nf(K)
                For J = 1 To 6
                    Jdirect(I, J) = Kb(K, J)
                    Vdirect(I, J) = Vb(K, J)
                Next J
                Nf(K) = 0
            Next I
            '
            '       代入拘束のための参照指示番号設定
            '       拘束条件設定用ベクトルのサイズ(ＮBvar)とポインターの設定
            ReDim Nflag(Nbound)
            NBvar = 0
            For I = 1 To Nbound
                Nflag(I) = 1
                Ik = CompFEM3Com.Kcomp(Nrest(I))
                Nb = CompFEM3Com.NvarP(Ik)
                For J = 1 To Nb
                    If Jdirect(I, J) <> 0 Then NBvar += 1
                Next J
            Next I
            ReDim KBfix(NBvar)                  ' ベクトルサイズ設定
            ReDim VBfix(NBvar)                  ' 　　　〃
            K = 0
            For I = 1 To Nbound                 ' 全拘束条件設定節点でループ
                L = 0
                For J = 1 To Nbound             ' 　　　　〃
                    If Nflag(J) > 0 Then
                        If L = 0 Then
                            N = J
                            Ik = CompFEM3Com.Kcomp(Nrest(J))
                            L = 1
                        ElseIf CompFEM3Com.Kcomp(Nrest(J)) < Ik Then
                            N = J
                            Ik = CompFEM3Com.Kcomp(Nrest(J))
                        End If
                    End If
                Next J
                Nb = Ik
                Ik = CompFEM3Com.NvarP(Nb)              ' 注目する節点の自由度数
                Nb = CompFEM3Com.NvarPSum(Nb - 1)       ' 自由度G.No.の基点
                For J = 1 To Ik                         ' 自由度の数だけループ
                    If (Jdirect(N, J) <> 0) Then        ' 拘束条件が入っているか?
                        K += 1
                        KBfix(K) = Nb + J               ' 自由度G.No.セット
                        VBfix(K) = Vdirect(N, J)        ' 拘束強制変位（力）をセット
                    End If
                Next J
                Nflag(N) = 0
            Next I
            '
        Else
            MsgBox("拘束条件が設定されていません！", , "データエラー")
            End
        End If

        '
        '   参照指示（ＬcoMP)の設定
        ReDim CompFEM3Com.Lcomp(CompFEM3Com.Nall)
        For I = 1 To CompFEM3Com.Nall : CompFEM3Com.Lcomp(I) = 1 : Next I
        Nv = 0
        For J = 1 To NBvar
            If VBfix(J) = 0.0 Then
                Nv += 1
                CompFEM3Com.Lcomp(KBfix(J)) = 0
            End If
        Next J
        Neff = CompFEM3Com.Nall - Nv
        ReDim CompFEM3Com.Tf(Neff)
        If CompFEM3Com.KindDPL > 0 Then ReDim CompFEM3Com.Tfx(Neff)
        '
        '   リストアドレスの設定
        K = 0
        For I = 1 To CompFEM3Com.Nall
            If (CompFEM3Com.Lcomp(I) > 0) Then
                K += 1
                CompFEM3Com.Lcomp(I) = K
            End If
        Next I

        '
        '   積分点と重みの設定 - 3次Gauss-Routine(3点積分)
        CompFEM3Com.PosGaus(3) = 0.7745967
        CompFEM3Com.PosGaus(1) = -CompFEM3Com.PosGaus(3)
        CompFEM3Com.PosGaus(2) = 0.0#
        '
        ' Weightの設定（3次Gaussの場合)
        ' Weight of Gauss-integration
        CompFEM3Com.WeightG(1) = 0.5555556
        CompFEM3Com.WeightG(3) = CompFEM3Com.WeightG(1)
        CompFEM3Com.WeightG(2) = 0.8888889

    End Sub

    Private Sub InitialSet2(ByVal mb As Integer)
        '
        '   初期設定(2)
        Dim I, K, J, L, N, Jl, Ik, Ip, Iv As Integer
        Dim Ie, Ji, Je, Jn, Jp, Jo, Jj As Integer
        Dim Nf As Integer
        Dim Cx As Single, Rv As Single
        '
        '   ディアゴナル・インデックスの設定のための配列確保
        Dim S(CompFEM3Com.NpointC) As Integer
        ReDim Idiag(Neff)
        Jj = 0
        For I = 1 To CompFEM3Com.NpointC
            J = 0
            For Ik = 1 To CompFEM3Com.NvarP(I)
                If CompFEM3Com.Lcomp(CompFEM3Com.NvarPSum(I - 1) + Ik) > 0 Then
                    J = 1
                    Exit For
                End If
            Next Ik
            If J > 0 Then
                For K = 1 To I
                    S(K) = 0
                Next K
                Ie = CompFEM3Com.KRcomp(I)
                '
                ' 全要素においてカットオフラインを作成。
                For J = 1 To CompFEM3Com.NelemC
                    If CompFEM3Com.KindEC(J) = 0 Then
                        Nf = 20
                    Else
                        Nf = 2
                    End If
                    K = 0
                    For N = 1 To Nf
                        If CompFEM3Com.NNelemC(J, N) = Ie Then
                            K = 1
                            Exit For
                        End If
                    Next N
                    If K > 0 Then
                        For N = 1 To Nf
                            Ip = CompFEM3Com.NNelemC(J, N)
                            L = CompFEM3Com.Kcomp(Ip)
                            If L <= I Then S(L) = 1
                        Next N
                    End If
                Next J
                '
                ' 全バネ要素においてカットオフラインを作成。
                If CompFEM3Com.NspringC > 0 Then
                    For K = 1 To CompFEM3Com.NspringC
                        Ji = CompFEM3Com.KPspringC(K, 1)
                        Jn = CompFEM3Com.KPspringC(K, 2)
                        If Ji = Ie Then
                            If Jn > 0 Then
                                J = CompFEM3Com.Kcomp(Jn)
                                If J <= I Then S(J) = 1
                            End If
                        ElseIf Jn = Ie Then
                            J = CompFEM3Com.Kcomp(Ji)
                            If J <= I Then S(J) = 1
                        End If
                    Next K
                End If
                '
                ' 関係する最小節点番号の探査
                N = 0
                For Ji = 1 To I
                    If S(Ji) > 0 Then
                        N = Ji : Exit For
                    End If
                Next Ji
                '
                ' 行の先頭となる自由度G.No.の探査
                Iv = 0
                For K = N To I
                    For Je = 1 To CompFEM3Com.NvarP(K)
                        Jp = CompFEM3Com.Lcomp(CompFEM3Com.NvarPSum(K - 1) + Je)
                        If Jp > 0 Then
                            Iv = CompFEM3Com.Lcomp(CompFEM3Com.NvarPSum(K - 1) + Je) : Exit For
                        End If
                    Next Je
                    If Iv > 0 Then Exit For
                Next K
                '
                ' ディアゴナル要素インデックスの設定
                For Je = 1 To CompFEM3Com.NvarP(I)
                    Jo = CompFEM3Com.Lcomp(CompFEM3Com.NvarPSum(I - 1) + Je)
                    If Jo > 0 Then
                        Jl = Jo - Iv + 1
                        Jj += Jl
                        Idiag(Jo) = Jj
                    End If
                Next Je
            End If
        Next I
        NumEff = Jj
        '
        '   必要メモリー数のチェック
        Cx = 1000.0! * CompFEM3Com.FreeMemoryGet()
        Rv = 8.0 * NumEff * 1.05
        If (Rv > Cx) Then
            Rv = (Int(Rv / 100000000) + 1) / 10
            MsgBox("変数の数が大き過ぎるため、配列変数のメモリーが足りません！" & vbCrLf & _
                    "スカイライン法で必要な空きメモリー容量は約" & Str(Rv) & "ＧＢです。", , "メモリー不足")
            End
        End If
        '
        '
        '   配列Ｔk()の設定
        ReDim Tk(NumEff)

    End Sub

    Private Sub LoadSet()
        '
        '荷重の設定
        If CompFEM3Com.NforceC > 0 Then Call FLoadSet()            ' 点集中荷重の設定
        If CompFEM3Com.NforceAC > 0 Then Call FALoadSet()            '   座標位置荷重の設定
        If CompFEM3Com.NsurfC > 0 Then Call HLoadSet()              ' 表面荷重の設定
        If CompFEM3Com.KindGravC > 0 Then Call GLoadSet()          ' 重量荷重の設定
    End Sub

    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, ByVal b1 As Single)
        '
        '
        '       残り時間の表示
        '           crate:計算率(0～1),rmesh:残り率、b1:経過時間（sec)
        Dim g As Graphics = PictureBox1.CreateGraphics
        Dim [As] As String
        Dim Trem As Single, TA As String = ""
        '
        ' 計算終了時間の表示
        If b1 < 0.0 Then b1 = b1 + 86400.0!
        Trem = b1 * rmesh / crate
        Call TimConv(TA, Trem)
        [As] = "残り " & TA
        g.Clear(Color.White)
        g.DrawString([As], New Font("ＭＳ ゴシック", 9), Brushes.Black, 1, 1)
        g.Dispose()
    End Sub

    Private Sub ResFile1U()
        '
        'ヘッダーの設定（ｏｐｅｎ、タイトル、入力データ名の表示）
        Dim [As] As String
        '
        ' 結果出力ファイルを開き、入力データファイル名とタイトルを出力
        SwK = New System.IO.StreamWriter(CompFEM3Com.Fy)
        SwK.WriteLine("＜＜複合３次元構造解析の計算結果＞＞")       'ファイルタイトル
        SwK.WriteLine(CompFEM3Com.Title)                            'タイトル
        [As] = "［入力データファイル］," & CompFEM3Com.Fm
        SwK.WriteLine([As])
        SwK.WriteLine(CompFEM3Com.DotLine)
        '
    End Sub

    Private Sub ResFile2(ByVal mb As Integer)
        '
        'マトリックス情報
        Dim [As] As String
        '
        [As] = "計算マトリックスの変数個数、ハーフバンド幅、保存インデックス数"
        SwK.WriteLine("＊＊＊ 計算結果（スカイライン法） ＊＊＊")
        SwK.WriteLine([As])
        [As] = "   " & Str(Neff) & ",   " & Str(mb) & ",   " & Str(NumEff)
        SwK.WriteLine([As])
        SwK.WriteLine(CompFEM3Com.DotLine)
        '
    End Sub

    Private Sub ResFile3(ByVal iconv As Integer, ByVal nk As Integer, ByVal eps As Single)
        '
        '           変位の出力
        Dim [As] As String, Zf(6) As Single
        Dim ii As Integer, jj As Integer, K As Integer
        '
        ' 大変形計算の場合の情報
        If CompFEM3Com.KindDPL > 0 Then
            SwK.WriteLine("大変形計算を適用")
            If iconv = 0 Then
                [As] = "非収束計算回数," & Str(nk)
            Else
                [As] = "収束計算回数," & Str(nk)
            End If
            SwK.WriteLine([As])
            [As] = "誤差率," & Str(eps)
            SwK.WriteLine([As])
            SwK.WriteLine(CompFEM3Com.DotLine)
        End If
        '
        SwK.WriteLine("＊＊ 変位の出力１ ＊＊")
        SwK.WriteLine("＜節点番号、δX、δY、δZ＞")
        For K = 1 To CompFEM3Com.NpointC
            ii = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(K) - 1)
            For jj = 1 To 3
                Zf(jj) = CompFEM3Com.Tf(CompFEM3Com.Lcomp(ii + jj))
                If Math.Abs(Zf(jj)) > Math.Abs(DispMax(jj)) Then
                    DispMax(jj) = Zf(jj) : KDispMax(jj) = K
                End If
            Next jj
            [As] = Str(K) & ",  " & Str(Zf(1)) & ",  " & Str(Zf(2))
            [As] = [As] & ",  " & Str(Zf(3))
            SwK.WriteLine([As])
        Next K
        ' 回転自由度を含む場合の変位２
        SwK.WriteLine("＊＊ 変位の出力２ ＊＊")
        SwK.WriteLine("＜節点番号、θx、θy、θz＞")
        For K = 1 To CompFEM3Com.NpointC
            If CompFEM3Com.NvarP(CompFEM3Com.Kcomp(K)) > 3 Then
                ii = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(K) - 1)
                For jj = 4 To 6
                    Zf(jj) = CompFEM3Com.Tf(CompFEM3Com.Lcomp(ii + jj))
                    If Math.Abs(Zf(jj)) > Math.Abs(DispMax(jj)) Then
                        DispMax(jj) = Zf(jj) : KDispMax(jj) = K
                    End If
                Next jj
                [As] = Str(K) & ",  " & Str(Zf(4)) & ",  " & Str(Zf(5))
                [As] = [As] & ",  " & Str(Zf(6))
                SwK.WriteLine([As])
            End If
        Next K
    End Sub

    Private Sub ResFile4()
        '       計算での最大値一覧作成
        Dim [As] As String = ""
        SwK.WriteLine(CompFEM3Com.DotLine)

        Dim ac As String
        Dim ds, s1 As String
        Dim jj, kk, K As Integer
        ac = "＜最大値データ（変位）＞"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes = ac
        ac = "注）絶対値の最大。"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        ac = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        For jj = 1 To 6
            Select Case jj
                Case 1
                    ac = "δX"
                Case 2
                    ac = "δY"
                Case 3
                    ac = "δZ"
                Case 4
                    ac = "θX"
                Case 5
                    ac = "θY"
                Case 6
                    ac = "θZ"
            End Select
            ac &= ",  "
            ac &= Space(10 - Len(ac)) & Str(DispMax(jj)) & ",  "
            ac &= Space(30 - Len(ac)) & Str(KDispMax(jj))
            SwK.WriteLine(ac)
            If jj < 4 Then CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        Next jj
        '
        ac = "＜最大値データ（立体要素の応力）＞"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        ac = "注）σmax、σminは正負込みの最大、最小。その他は絶対値の最大。"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        ac = "変数項目、  最大値、        節点番号"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        For jj = 1 To 10
            Select Case jj
                Case 1
                    ac = "σx"
                Case 2
                    ac = "σy"
                Case 3
                    ac = "σz"
                Case 4
                    ac = "τxy"
                Case 5
                    ac = "τyz"
                Case 6
                    ac = "τzx"
                Case 7
                    ac = "σmax"
                Case 8
                    ac = "σmin"
                Case 9
                    ac = "τmax"
                Case 10
                    ac = "σmises"
            End Select
            ac &= ",  "
            ac &= Space(10 - Len(ac)) & Str(StMax(jj)) & ",  "
            ac &= Space(30 - Len(ac)) & Str(KStMax(jj))
            SwK.WriteLine(ac)
            CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        Next jj
        '
        ac = "＜最大値データ（部材要素の応力・軸力等）＞"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        ac = "注）正負の最大、最小。"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        ac = "変数項目、    変数値、         要素番号、   節点番号"
        SwK.WriteLine(ac)
        CompFEM3Com.CalcRes += CompFEM3Com.Cr & ac
        For jj = 0 To 10
            Select Case jj
                Case 0
                    [As] = "軸σf "
                    kk = 5
                Case 1
                    [As] = "軸力 "
                    kk = 6
                Case 2
                    [As] = "剪断ＦyB "
                    kk = 2
                Case 3
                    [As] = "剪断ＦzB "
                    kk = 2
                Case 4
                    [As] = "捩りＭxB "
                    kk = 2
                Case 5
                    [As] = "曲げＭyB "
                    kk = 2
                Case 6
                    [As] = "曲げＭzB "
                    kk = 2
                Case 7
                    [As] = "曲げσb "
                    kk = 3
                Case 8
                    [As] = "合計σA "
                    kk = 3
                Case 9
                    [As] = "剪断τA "
                    kk = 3
                Case 10
                    [As] = "捩りτp "
                    kk = 3
            End Select
            For K = 1 To 2
                Select Case K
                    Case 1
                        ds = [As] & "max," & Space(kk)
                        s1 = Str(Zfmax(jj))
                        ac = Space(16 - Len(s1))
                        ds &= s1 & "," & ac
                        s1 = Str(KEfmax(jj))
                        ac = Space(12 - Len(s1))
                        ds &= s1 & "," & ac
                        ds &= Str(KPfmax(jj))
                        SwK.WriteLine(ds)
                        If jj = 0 Or jj > 6 Then CompFEM3Com.CalcRes += CompFEM3Com.Cr & ds
                    Case 2
                        If jj < 9 Then
                            ds = [As] & "min," & Space(kk)
                            s1 = Str(Zfmin(jj))
                            ac = Space(16 - Len(s1))
                            ds &= s1 & "," & ac
                            s1 = Str(KEfmin(jj))
                            ac = Space(12 - Len(s1))
                            ds &= s1 & "," & ac
                            ds &= Str(KPfmin(jj))
                            SwK.WriteLine(ds)
                            If jj = 0 Or jj > 6 Then CompFEM3Com.CalcRes += CompFEM3Com.Cr & ds
                        End If
                End Select
            Next K
        Next jj
    End Sub

    Private Sub RestCond(ByVal K As Integer, ByVal mb As Integer, ByVal Ub As Double)
        '
        '
        '           拘束条件の設定（Tk,Tfへの反映)
        '               K   ：拘束条件を設定する自由度番号
        '               mb  ：Ｋマトリックスのバンド幅
        '               Ub  ：代入変位量
        Dim I As Integer, J As Integer, Ij As Integer
        Dim Mx As Integer
        '
        If (K > 1) Then
            '   行方向への反映
            For J = Idiag(K - 1) + 1 To Idiag(K) - 1
                If (Ub <> 0.0) Then
                    I = K - Idiag(K) + J
                    CompFEM3Com.Tf(I) -= (Tk(J) * Ub)
                End If
                Tk(J) = 0.0
            Next J
        End If
        '
        '   列方向への反映
        If (K < Neff) Then
            Mx = mb
            If (K + mb - 1 > Neff) Then Mx = Neff - K + 1
            For J = 2 To Mx
                I = Idiag(K + J - 1) - J + 1
                If (I > Idiag(K + J - 2)) Then
                    If (Ub <> 0.0) Then
                        Ij = K + J - 1
                        CompFEM3Com.Tf(Ij) -= (Tk(I) * Ub)
                    End If
                    Tk(I) = 0.0
                End If
            Next J
        End If
        '
        '   拘束節点の代入（Tf,Tkへの反映）
        Tk(Idiag(K)) = 1.0
        CompFEM3Com.Tf(K) = Ub
        '
    End Sub

    Private Sub Solver1()
        '
        'スカイライン法ニテ計算（変形Ｃholesky分解）
        '   Ｋは上半マトリックス
        Dim I, J, K, N, Kx, L, Mx, Nn, Kc, Ig, Ih, Ig1, Ig2, Jk, Lc As Integer
        Dim A As Double
        Dim WFx, WFy, Nwf1, Tz As Single
        '
        'Solveing stage 1
        Dim g As Graphics = PictureBox2.CreateGraphics
        Dim Fnt As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        Dim pressa As Single, ND1 As Single, ND2 As Single
        Dim tima As String = ""
        Dim [As] As String = "ｿﾙﾊﾞｰ1 計算中   "
        Dim te As Date
        Dim T0 As Single
        Call CompFEM3Com.TimCal(1, tima)
        [As] &= tima
        g.Clear(Color.White)
        g.DrawString([As], Fnt, Newbrush, 1, 1)
        '
        ND2 = 0.8 : ND1 = (Neff / 10) - 0.001             '再表示間隔(N/10)
        WFx = ND1 : Mx = 0
        te = Now() : T0 = TimeLap(CompFEM3Com.Timst, te)
        Application.DoEvents()
        Lc = 0
        For I = 2 To Neff
            K = Idiag(I) - I        'ｶﾚﾝﾄ行のﾃﾞｨｱｺﾞﾅﾙの手前まで
            Kx = Idiag(I - 1) - K + 1 'カラム開始位置
            For J = Kx To I
                A = 0.0
                N = Idiag(J) - J
                Nn = 1              'ﾏﾄﾘｯｸｽの開始位置の設定(1:初期設定）
                If J > 1 Then Nn = Idiag(J - 1) - N + 1
                L = Kx
                If Nn > Kx Then L = Nn
                Ig = K + J

                '   行Iと行Jの共通範囲 L～J-1 を演算
                For Kc = L To J - 1
                    If L <= J - 1 Then
                        Ih = K + Kc
                        Ig1 = Idiag(Kc)
                        Ig2 = N + Kc
                        A = A + Tk(Ih) * Tk(Ig1) * Tk(Ig2)
                    End If
                Next Kc

                If J = I Then
                    Ig = K + I
                    Tk(Ig) = Tk(Ig) - A
                Else
                    Jk = Idiag(J)
                    Tk(Ig) = (Tk(Ig) - A) / Tk(Jk)
                End If
            Next J

            '
            '   Solver1の進捗状況の表示＋
            '   所要時間の表示（10回に１回)
            WFx -= 1
            If WFx <= 0 Then
                [As] = "ｿﾙﾊﾞｰ1  k=" & Str(Kc) & "  "
                Call CompFEM3Com.TimCal(1, tima)
                [As] &= tima
                g.Clear(Color.White)
                g.DrawString([As], Fnt, Newbrush, 1, 1)

                '   Progressbarを利用する場合
                ND2 -= 0.06 : pressa = 1.0 - ND2 : WFy = Fw1
                Nwf1 = ND2 * Fw1 + pressa * Fw2
                If CompFEM3Com.KindDPL = 0 Then
                    ProgressBar1.Value = CInt(100 * Nwf1 / Fw2)
                    If Mx > 0 And Mx < 9 Then
                        te = Now() : Tz = TimeLap(CompFEM3Com.Timst, te)
                        Tz = Tz - T0
                        Call ReqTime(pressa - 0.23, ND2, Tz)
                    End If
                End If
                Mx += 1

                WFx = ND1
            End If
            If Lc < 999 Then
                Lc += 1
            Else
                Application.DoEvents()
                Lc = 0
            End If
        Next I

        g.Dispose()

    End Sub

    Private Sub Solver2(ByVal mh As Integer)
        '
        'スカイライン法ニテ計算（前進代入・後退代入）
        'Kは下半マトリックス
        '   mh:帯幅
        Dim I, J, K, N, M, Nx, Ik As Integer
        Dim A As Double
        '
        'Solving stage 2
        Dim g As Graphics = PictureBox2.CreateGraphics
        Dim Fnt As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        Dim tima As String = ""
        Dim [As] As String = "ｿﾙﾊﾞｰ2 計算中   "
        Call CompFEM3Com.TimCal(1, tima)
        [As] &= tima
        g.Clear(Color.White)
        g.DrawString([As], Fnt, Newbrush, 1, 1)
        Application.DoEvents()
        ' solving for [Tf]
        For I = 2 To Neff
            A = 0.0
            K = Idiag(I) - I
            Nx = Idiag(I - 1) - K + 1 '
            M = I - 1
            If Nx <> I Then
                For N = Nx To M
                    Ik = K + N
                    A += Tk(Ik) * CompFEM3Com.Tf(N)
                Next N
            End If
            CompFEM3Com.Tf(I) -= A
        Next I

        '  ディアゴナルでの除算
        For I = 1 To Neff
            K = Idiag(I)
            If Tk(K) <= 0.0 Then
                [As] = "ｿﾙﾊﾞｰ2でﾋﾟﾎﾞｯﾄが0以下になりました！"
                MsgBox([As], , "計算エラー")
                End
            End If
            CompFEM3Com.Tf(I) /= Tk(K)
        Next I

        For J = Neff - 1 To 1 Step -1
            K = J + 1
            M = K + mh - 1
            If M > Neff Then M = Neff
            A = 0.0
            For N = K To M
                If (Idiag(N - 1) - Idiag(N) + N + 1 <= J) Then
                    I = Idiag(N) - N + J
                    A += Tk(I) * CompFEM3Com.Tf(N)
                End If
            Next N
            CompFEM3Com.Tf(J) -= A
        Next J
        g.Dispose()

    End Sub

    Private Sub SpringSet()
        '
        '           バネ要素の定義
        Dim X1(3), X2(3), Cx(3), Cs(3), Fs(3) As Single
        Dim Nx As Single
        Dim I, J, K, L, M, N1, N2, Ip, Jp, Kx, Ks As Integer

        '   バネＣバリューの設定
        For I = 1 To CompFEM3Com.NspringC
            If CompFEM3Com.KPspringC(I, 2) = 0 Then
                ' ２節点目が無い場合は、Ｋマトリックスのディアゴナル要素にバネＣバリューを加える。
                L = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(CompFEM3Com.KPspringC(I, 1)) - 1)
                '
                ' 節点の自由度に関するｄｏ再帰
                For K = 1 To 3
                    L += 1
                    If CompFEM3Com.Lcomp(L) > 0 Then
                        J = Idiag(CompFEM3Com.Lcomp(L))
                        Tk(J) -= CompFEM3Com.CspringC(I, K)
                        CompFEM3Com.Tf(CompFEM3Com.Lcomp(L)) += CompFEM3Com.FspringC(I, K)
                    End If
                Next K
            Else
                '
                '   2節点間のバネの場合
                N1 = CompFEM3Com.KPspringC(I, 1)
                N2 = CompFEM3Com.KPspringC(I, 2)
                X1(1) = CompFEM3Com.Xdata(N1)
                X1(2) = CompFEM3Com.Ydata(N1)
                X1(3) = CompFEM3Com.Zdata(N1)
                X2(1) = CompFEM3Com.Xdata(N2)
                X2(2) = CompFEM3Com.Ydata(N2)
                X2(3) = CompFEM3Com.Zdata(N2)
                Call CompFEM3Com.CosCalc2(X1, X2, Cx)
                '
                '   ２節点間の方向余弦によるバネ値、荷重値
                For K = 1 To 3
                    Cs(K) = CompFEM3Com.CspringC(I, 1) * Cx(K)
                    Fs(K) = CompFEM3Com.FspringC(I, 1) * Cx(K)
                Next K
                N1 = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(N1) - 1)
                N2 = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(N2) - 1)
                '
                ' ２節点に関するｄｏ再帰
                For K = 1 To 2
                    If K = 1 Then
                        L = N1
                        Nx = 1.0
                    Else
                        L = N2
                        Nx = -1.0
                    End If
                    ' 節点内の自由度に関するｄｏ再帰
                    ' (Ｋマトリックスのディアゴナル要素にバネＣバリューを加える。)
                    For J = 1 To 3
                        L += 1
                        Ip = CompFEM3Com.Lcomp(L)
                        If Ip > 0 Then
                            M = Idiag(Ip)
                            Tk(M) -= (Cs(J) * Cx(J))
                            CompFEM3Com.Tf(Ip) += (Nx * Fs(J))
                            '
                            '   同一節点内の他の自由度との関係
                            If J < 3 Then
                                For Kx = J + 1 To 3
                                    Ks = L + Kx - J
                                    Jp = CompFEM3Com.Lcomp(Ks)
                                    If Jp > 0 Then
                                        M = Idiag(Jp) - Jp + Ip
                                        Tk(M) -= (Cs(J) * Cx(Kx))
                                    End If
                                Next Kx
                            End If
                            '   相手節点の自由度との関係
                            If K = 1 And N1 < N2 Then
                                For Kx = 1 To 3
                                    Ks = N2 + Kx
                                    Jp = CompFEM3Com.Lcomp(Ks)
                                    If Jp > 0 Then
                                        M = Idiag(Jp) - Jp + Ip
                                        Tk(M) += (Cs(J) * Cx(Kx))
                                    End If
                                Next Kx
                            ElseIf K = 2 And N2 < N1 Then
                                For Kx = 1 To 3
                                    Ks = N1 + Kx
                                    Jp = CompFEM3Com.Lcomp(Ks)
                                    If Jp > 0 Then
                                        M = Idiag(Jp) - Jp + Ip
                                        Tk(M) += (Cs(J) * Cx(Kx))
                                    End If
                                Next Kx
                            End If
                        End If
                    Next J
                Next K
            End If
        Next I
    End Sub

    Private Sub Store(ByVal nvarb As Integer)
        '
        '   Ｋマトリックスの構築
        '       nvarb   :自由度の数
        Dim I, J, Ip, N1, N2 As Integer
        '
        ' 自由度に関するｄｏ再帰
        For I = 1 To nvarb
            N1 = CompFEM3Com.NPrefer(I)
            '
            '   独立拘束に設定された自由度は全体マトリックスの作成から除かれる
            If (N1 > 0) Then
                ' 自由度に関するｄｏ再帰2
                For J = I To nvarb
                    N2 = CompFEM3Com.NPrefer(J)
                    If (N2 > 0) Then
                        If N1 > N2 Then
                            Ip = Idiag(N1) - N1 + N2
                        Else
                            Ip = Idiag(N2) - N2 + N1
                        End If
                        Tk(Ip) += CompFEM3Com.Ek(I, J)
                    End If
                Next J
            End If
        Next I
    End Sub

    Private Sub StressCalc(ByVal mh As Integer)
        '
        '           応力計算
        '               mh：バンド幅
        Dim g As Graphics = PictureBox2.CreateGraphics
        Dim I, J, K, L, Mx, Ka, Iv, Ip, Kr As Integer
        Dim A As Integer
        Dim Ea, Emod, Rnu As Double
        Dim Ugx, Ugy, Ugz, Tgxy, Tgyz, Tgzx As Double
        '
        Dim Fnt As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        Dim tima As String = ""
        Dim [As] As String = "応力 計算中   "
        Call CompFEM3Com.TimCal(1, tima)
        [As] &= tima
        g.Clear(Color.White)
        g.DrawString([As], Fnt, Newbrush, 1, 1)
        '
        '   テーブルデータを作成する。
        CompFEM3Com.TrSet(Tr)
        '
        ' 配列Ｎw(),Ｔp()の初期設定
        Mx = 1
        For J = 1 To CompFEM3Com.NpointC
            Nw(J) = 0
            For K = 1 To 6
                Tp(J, K) = 0.0
            Next K
        Next J
        '
        Application.DoEvents()
        A = 0
        ' 全要素でのループ開始
        For I = 1 To CompFEM3Com.NelemC
            If CompFEM3Com.KindEC(I) = 0 Then
                '
                '   要素内節点の変位の設定
                Ka = 0
                For J = 1 To 20
                    Ip = CompFEM3Com.NNelemC(I, J)
                    Iv = CompFEM3Com.NvarPSum(CompFEM3Com.Kcomp(Ip) - 1)

                    '   自由度に関するｄｏ再帰
                    For K = 1 To 3
                        Ka += 1
                        Iv += 1
                        Eu(Ka) = CompFEM3Com.Tf(CompFEM3Com.Lcomp(Iv))
                    Next K
                Next J
                '
                '   要素マトリックスの計算（ガウス点応力）
                Call ElemMatrix(I, Mx, Kr, Emod, Rnu)
                '
                '   節点数に関するｄｏ再帰
                For J = 1 To 20
                    '
                    '   応力成分に関するｄｏ再帰
                    For K = 1 To 6
                        Spoint(J, K) = 0.0
                    Next K
                    ' ガウス点数に関するｄｏ再帰
                    For K = 1 To 27
                        Ea = Tr(J, K)
                        '
                        '   応力成分に関するｄｏ再帰
                        For L = 1 To 6
                            Spoint(J, L) += Ea * Sgaus(K, L)
                        Next L
                    Next K
                Next J
                '
                '   節点数に関するｄｏ再帰
                For J = 1 To 20
                    Ip = CompFEM3Com.Kcomp(CompFEM3Com.NNelemC(I, J))
                    Nw(Ip) += 1
                    '
                    '   応力成分に関するｄｏ再帰
                    For K = 1 To 6
                        Tp(Ip, K) += Spoint(J, K)
                    Next K
                Next J
            End If
            If A < 99 Then
                A += 1
            Else
                Application.DoEvents()
                A = 0
            End If
        Next I

        '
        '   応力の平均化、出力
        SwK.WriteLine(CompFEM3Com.DotLine)
        SwK.WriteLine("＊＊ 立体要素の節点応力の出力 ＊＊")
        [As] = "＜節点番号、σx、σy、σz、τxy、τyz、τzx、"
        [As] &= "σmax、σmin、τmax、σmises＞"
        SwK.WriteLine([As])
        Application.DoEvents()
        A = 0
        For J = 1 To CompFEM3Com.NpointC
            K = CompFEM3Com.Kcomp(J)
            If Nw(K) > 0 Then
                Ugx = Tp(K, 1) / Nw(K)
                Ugy = Tp(K, 2) / Nw(K)
                Ugz = Tp(K, 3) / Nw(K)
                Tgxy = Tp(K, 4) / Nw(K)
                Tgyz = Tp(K, 5) / Nw(K)
                Tgzx = Tp(K, 6) / Nw(K)
                Call StressOut(J, Ugx, Ugy, Ugz, Tgxy, Tgyz, Tgzx)
            End If
            If A < 999 Then
                A += 1
            Else
                Application.DoEvents()
                A = 0
            End If
        Next J
    End Sub


    Private Sub StressOut(ByVal ip As Integer, ByVal sx As Double, _
                            ByVal sy As Double, ByVal sz As Double, _
                            ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double)
        '
        '           応力の計算、出力
        '               ip  ：節点番号
        '               sx,sy,sz  ：応力成分
        '               txy,tyz,tzx：応力成分
        Dim [As] As String, Zf(10) As Single, By As Integer, Ee(2) As Double
        Dim L, J As Integer
        Dim Ya, Yb, Yc, Nx, Ka, Rright As Double, Root, Rleft As Double
        '
        '       Zf(1～3)  :直応力
        '       Zf(4～6)  :剪断応力
        '       Zf(7～10) :最大主応力、最小主応力、最大剪断応力、Mises応力
        Zf(1) = sx : Zf(2) = sy : Zf(3) = sz
        Zf(4) = txy : Zf(5) = tyz : Zf(6) = tzx
        '
        '   ３次方程式の係数の設定
        Ee(2) = -(sx + sy + sz)
        Ya = sx * sy + sy * sz + sz * sx
        Yb = txy * txy + tyz * tyz + tzx * tzx
        Ee(1) = Ya - Yb
        Ya = sx * sy * sz
        Yb = sx * tyz * tyz + sy * tzx * tzx + sz * txy * txy
        Yc = 2.0 * txy * tyz * tzx
        Ee(0) = -(Ya - Yb + Yc)
        '
        '   ３次方程式の極値の位置
        Ya = Ee(2) ^ 2 - 3.0 * Ee(1)
        Yb = Math.Sqrt(Ya)
        Yc = (-Ee(2) - Yb) / 3.0        '小さい側の極値
        Nx = (-Ee(2) + Yb) / 3.0        '大きい側の極値
        '
        '   探索幅の設定
        Ya = sx : Yb = sx : Dim Yd(5) As Double
        For L = 1 To 5
            Select Case L
                Case 1
                    Yd(L) = sy
                Case 2
                    Yd(L) = sz
                Case 3
                    Yd(L) = txy
                Case 4
                    Yd(L) = tyz
                Case 5
                    Yd(L) = tzx
            End Select
            If Yd(L) > Ya Then
                Ya = Yd(L)
            ElseIf Yd(L) < Yb Then
                Yb = Yd(L)
            End If
        Next L
        Ka = Ya - Yb
        ' The arguments are xanswer, xleft and xright in that order, so the result comes back in
        ' Root. The largest root is searched in [Nx, Nx + Ka].
        Root = Nx : Rleft = Nx : Rright = Nx + Ka
        Call EquaCalc(Ee, Root, Rleft, Rright) '最大主応力の計算
        Zf(7) = Root
        '   最小主応力(Zf(8）の計算
        Root = Yc
        ' The smallest root is searched in [Yc - Ka, Yc], and the result again comes back in Root.
        Rleft = Yc - Ka
        Rright = Yc
        Call EquaCalc(Ee, Root, Rleft, Rright) '最小主応力の計算
        Zf(8) = Root
        '   主剪断応力
        Zf(9) = 0.5 * (Zf(7) - Zf(8))
        '   mises応力の計算
        Yc = 0.5 * (Math.Pow((sx - sy), 2) + Math.Pow((sy - sz), 2) + Math.Pow((sz - sx), 2))
        Yc += 3.0 * (Math.Pow(txy, 2) + Math.Pow(tyz, 2) + Math.Pow(tzx, 2))
        Zf(10) = Math.Sqrt(Yc)

        '   文字型変数の設定
        [As] = Str(ip)
        For L = 1 To 10
            [As] &= ",  " & Str(Zf(L))
        Next L
        '
        '   結果の出力
        SwK.WriteLine([As])
        '
        '   最大応力のチェック
        If KStMax(7) = 0 Then
            ' The first node written (KStMax(7) still 0) seeds σmax and σmin. Other columns keep the
            ' value with the largest magnitude, starting from 0.
            By = 1
        Else
            By = 0
        End If
        For J = 1 To 10
            Select Case J
                Case 7
                    '(σ1)
                    If By > 0 Or Zf(7) > StMax(7) Then
                        StMax(7) = Zf(7) : KStMax(7) = ip
                    End If
                Case 8
                    '(σ3)
                    '最初の節点のデータで初期設定
                    If By > 0 Or Zf(8) < StMax(8) Then
                        StMax(8) = Zf(8) : KStMax(8) = ip
                        By = 0
                    End If
                Case Else
                    If Math.Abs(Zf(J)) > Math.Abs(StMax(J)) Then
                        StMax(J) = Zf(J) : KStMax(J) = ip
                    End If
            End Select
        Next J


    End Sub

    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)
        '
        '秒を、時、分、秒へ書き替える。
        Dim hou, min As Single
        hou = Int(rsec / 3600)
        rsec = rsec - hou * 3600
        min = Int(rsec / 60)
        rsec = CInt(rsec + 1 - min * 60)
        tima = Str(hou) & "h" & Str(min) & "min" & Str(rsec) & "s"
    End Sub

    Private Function TimeLap(ByVal date1 As Date, ByVal date2 As Date) As Single
        '
        '時間の差の算定
        Dim tim1, tim2, rgap As Single
        If date1.Date <> date2.Date Then rgap = 86400
        tim1 = date1.Hour * 3600 + date1.Minute * 60 + date1.Second
        tim1 += 0.001 * date1.Millisecond
        tim2 = rgap + date2.Hour * 3600 + date2.Minute * 60 + date2.Second
        tim2 += 0.001 * date2.Millisecond
        TimeLap = tim2 - tim1
    End Function

    Private Sub CompFEM3Cal5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        '計算実行プログラム；CompFEM3Cal5
        Dim g As Graphics = PictureBox2.CreateGraphics
        Dim Fnt As New Font("ＭＳ ゴシック", 9)
        Dim Newbrush As Brush = New SolidBrush(Color.Black)
        Show()

        Dim tima As String = ""
        Call CompFEM3Com.TimCal(0, tima)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Fw1 = 0.0 : Fw2 = 100.0
        Call ResFile1U()

        Dim [As] As String = "初期設定処理  "
        Call CompFEM3Com.TimCal(1, tima)
        [As] &= tima
        g.Clear(Color.White)
        g.DrawString([As], Fnt, Newbrush, 1, 1)

        '   軸座標のチェックと必要なら作成
        Dim xd() As Single              '節点座標（Ｘ）
        Dim yd() As Single              '節点座標（Ｙ）
        Dim zd() As Single              '節点座標（Ｚ）
        ReDim xd(CompFEM3Com.NpointC)
        ReDim yd(CompFEM3Com.NpointC)
        ReDim zd(CompFEM3Com.NpointC)
        Call CompFEM3Com.AxisValueTreat(xd, yd, zd)

        '   節点番号の最小化処理
        Dim Mb, Mhalf, Kr As Integer
        Call CompFEM3Com.PnumImproveNew(Mb, Mhalf, xd, yd, zd)
        Erase xd : Erase yd : Erase zd
        Application.DoEvents()

        '   初期設定(SkyLine)
        Call InitialSet1()
        Call InitialSet2(Mb)

        '   スカイライン情報の出力
        Call ResFile2(Mb)

        '   座標に関するベクトルの設定
        Call CompFEM3Com.VCosCalc(Kr)
        If (Kr > 0) Then End

        '   非線型（大変形）計算の処理
        '       変形の反復計算
        Dim Kstart, Nconv, Kq, Kk, Mx, K, I, N, Ni, Ie As Integer
        Dim ep, ND1, temp, RX, Nwf0, T0, freemem As Single
        Dim EPI, EPJ, Dtemp, Emod, Rnu As Double
        Dim te As Date

        Nconv = 0
        RX = 0.0
        ND1 = 0.8 / CompFEM3Com.NKmax         ' ＮＫＭａｘに関する処理比率
        For Kstart = 1 To CompFEM3Com.NKmax
            '   座標に関するベクトルの設定
            Call CompFEM3Com.CosCalc()
            '   荷重の設定
            Call LoadSet()
            ' A data error in LoadSet has closed the form, which ends the run.
            If IsDisposed Then SwK.Close() : g.Dispose() : Exit Sub

            Mx = 0 : Kr = 0
            Application.DoEvents()
            ' element by element generate the stiffness matrixes
            K = 0
            For I = 1 To CompFEM3Com.NelemC
                [As] = "要素" & Str(I) & "   "
                Call CompFEM3Com.TimCal(1, tima)
                [As] &= tima
                g.Clear(Color.White)
                g.DrawString([As], Fnt, Newbrush, 1, 1)
                If CompFEM3Com.KindEC(I) = 0 Then
                    '   立体要素の要素マトリックスの計算
                    Call ElemMatrix(I, Mx, Kr, Emod, Rnu)
                    N = 60
                Else
                    '   バーの要素マトリックスの計算
                    Call ElemMatrixBar(I, Mx)
                    If CompFEM3Com.KindEC(I) = 1 Then
                        N = 6
                    Else
                        N = 12
                    End If
                End If
                Call Store(N)

                If K < 99 Then
                    K += 1
                Else
                    Application.DoEvents()
                    K = 0
                End If
            Next I

            If CompFEM3Com.NspringC > 0 Then Call SpringSet()
            '
            '   拘束条件の代入（自由度に関するループ）
            '
            '   Progressbarを利用する場合
            RX += 0.2 * ND1
            Nwf0 = (1.0 - RX) * Fw1 + RX * Fw2
            ProgressBar1.Value = CInt(100 * Nwf0 / Fw2)
            For I = 1 To NBvar
                Ni = CompFEM3Com.Lcomp(KBfix(I))
                If Ni > 0 Then
                    Dtemp = VBfix(I)
                    Call RestCond(Ni, Mb, Dtemp)
                End If
            Next I

            '   Solveing stage 1,2
            Call Solver1()

            Call Solver2(Mb)

            '   所要時間の表示
            '
            '   Progressbarを利用する場合
            RX += 0.8 * ND1
            Nwf0 = (1.0 - RX) * Fw1 + RX * Fw2
            ProgressBar1.Value = CInt(100 * Nwf0 / Fw2)
            te = Now() : T0 = TimeLap(CompFEM3Com.Timst, te)
            temp = 1.0 - RX                     '残り比率
            Call ReqTime(RX, temp, T0)
            Application.DoEvents()

            '   大変形計算の収束判定
            If CompFEM3Com.NKmax > 1 Then
                '   収束判断と変形計算
                EPI = 0.0 : EPJ = 0.0
                For Kq = 1 To Neff
                    Dtemp = Math.Abs(CompFEM3Com.Tf(Kq) - CompFEM3Com.Tfx(Kq))
                    If Dtemp > EPI Then EPI = Dtemp
                    Dtemp = Math.Abs(CompFEM3Com.Tfx(Kq))
                    If Dtemp > EPJ Then EPJ = Dtemp
                    CompFEM3Com.Tfx(Kq) = CompFEM3Com.Tf(Kq)
                Next Kq
                If (Kstart > 1) Then
                    ep = EPI / EPJ
                    If (ep < CompFEM3Com.EpsCalc) Then Nconv = 1 : Kk = Kstart : Exit For
                End If
                If (Kstart = CompFEM3Com.NKmax) Then Kk = Kstart : Exit For
                For Kq = 1 To Neff
                    CompFEM3Com.Tf(Kq) = 0.0
                Next Kq
                For Kq = 1 To NumEff
                    Tk(Kq) = 0.0
                Next Kq
                Call CompFEM3Com.VCosCalc2()

                '   部材応力の初期設定
                For Ie = 1 To CompFEM3Com.NelemC
                    If CompFEM3Com.KindEC(Ie) > 0 Then
                        For Kq = 1 To 2
                            CompFEM3Com.BarForce(Ie, Kq) = 0.0
                            CompFEM3Com.BarYShear(Ie, Kq) = 0.0
                            CompFEM3Com.BarZShear(Ie, Kq) = 0.0
                            CompFEM3Com.BarYMoment(Ie, Kq) = 0.0
                            CompFEM3Com.BarZMoment(Ie, Kq) = 0.0
                        Next Kq
                    End If
                Next Ie
            Else : Nconv = 1 : Exit For
            End If
        Next Kstart
        '
        Me.BringToFront()
        If Nconv = 0 Then                       '　ＮKmaxで収束しない場合
            SwK.Close()
            [As] = "計算が収束しませんでした！"
            [As] &= vbCrLf & "繰返し計算回数" & Str(Kk)
            tima = "計算エラー"
        Else
            '   変位結果の出力
            Call ResFile3(Nconv, Kk, ep)
            System.Windows.Forms.Application.DoEvents()
            Call StressCalc(Mb)
            Call ForceCalc()
            Application.DoEvents()
            Call BForceCalc()
            Application.DoEvents()
            ' 最大値データ一覧表を作成、出力
            Call ResFile4()
            '
            '   Progressbarを利用する場合
            ProgressBar1.Value = 100
            Call CompFEM3Com.TimCal(1, tima)
            freemem = Int(CompFEM3Com.FreeMemoryGet() / 1000.0)
            [As] = "END   " & tima & "   " & Str(freemem) & "MB free"
            SwK.WriteLine([As])
            SwK.Close()
            '
            Label1.Text = "計算終了！"
            Label2.Text = "計算結果をファイルへ出力しました。"
            Label3.Text = [As]

            [As] = "計算が終了しました。"
            If CompFEM3Com.KindDPL > 0 Then [As] &= CompFEM3Com.Cr & "繰返し計算回数" & Str(Kk)

            [As] = [As] & CompFEM3Com.Cr & CompFEM3Com.CalcRes
            tima = "計算確認"
        End If
        Me.BringToFront()

        '   バッチ処理でない時（ＫBatch = 0)はメッセージを出す
        If CompFEM3Com.KindBatch = 0 Then
            MsgBox([As], , tima)
        Else
            CompFEM3Com.Kfinish = 1
        End If
        '
        g.Dispose()
        Me.Close()
    End Sub
End Class
