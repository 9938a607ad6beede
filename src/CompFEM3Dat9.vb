' Merges two finite-element model files, a base structure and an added structure, into one
' combined model held in the shared CompFEM3Com state, and previews both side by side.
' Button1_Click reads each file through the shared readers and keeps the base copy in the fields
' ending in 1 (DataStore1) and the added copy in the fields ending in 2 (DataStore2). It can then
' shift the added model so two chosen nodes coincide, merges nearby nodes with ReNumPoint, joins
' elements and materials with Assemble, and restores the base file's boundary and load data with
' DfilePrep. Button5_Click reads both files twice to find one common length and one screen range.
' Picture1Draw and Picture2Draw then reread each file and render it through DrawExecute at that
' shared scale. CompFEM3Com only ever holds the file read last, so the order of these calls
' matters.
Imports System.IO
Public Class CompFEM3Dat9
    Dim Title1 As String
    ''' <summary>
    ''' Counts for the two models: names ending in 1 are filled from the base file by DataStore1,
    ''' names ending in 2 from the added file by DataStore2. KindAssem3 is 0 for plain merging and 1
    ''' when the join nodes KP3base and KP3add are used, and only the radio buttons change it.
    ''' </summary>
    Dim KindAssem3, KindGrav1, KP3add, KP3base, NboundP1, NboundS1, _
        Nelem1, Nelem2, Nforce1, NforceA1, Nmat1, Nmat2, Npoint1, _
        Npoint2, Nspring1, Nsurf1 As Integer
    ''' <summary>
    ''' Largest model span found by Button5_Click over both files. DrawExecute puts it back into
    ''' CompFEM3Com.Rlenmax after AxisCheck has recomputed that value for one model, so both
    ''' pictures share one eye height, distance and perspective.
    ''' </summary>
    Dim Rlenmaxb As Single
    ''' <summary>
    ''' Integer copies of the base (1) and added (2) model, all used from index 1 with index 0 left
    ''' unused. NumPoint2 maps each added node number to its number in the combined model and is
    ''' built by ReNumPoint.
    ''' </summary>
    Dim JdirectP1(,), JdirectS1(,), KBsurf1(,), KindE1(), KindE2(), _
        KPforce1(), KPspring1(,), KPsurf1(,), NNelem1(,), NNelem2(,), _
        NrestP1(), NumMat1(), NumMat2(), NumPoint2() As Integer
    ''' <summary>
    ''' Single-precision copies of coordinates, material properties and the base file's load and
    ''' support values. GravMulti1 is fixed at indices 0 to 3 and is only filled when the base model
    ''' has gravity (KindGravC &gt; 0).
    ''' </summary>
    Dim AngleYBar1(), AngleYBar2(), Cspring1(,), DataMat1(,), _
        DataMat2(,), Force1(,), ForceA1(,), Fspring1(,), GravMulti1(3), _
        Pnorm1(), Psurf1(,), VdirectP1(,), VdirectS1(,), Xdata1(), Ydata1(), _
        Zdata1(), Xdata2(), Ydata2(), Zdata2(), XFA1(), YFA1(), ZFA1() As Single

    ''' <summary>
    ''' Renders the model currently loaded in CompFEM3Com onto gr, using the CenterPos and Rlenmaxb
    ''' set by Button5_Click so the base and added pictures line up at one scale. The steps run in a
    ''' fixed order: element preparation, centering, Z rotation, projection distance, perspective,
    ''' inner and behind-eye checks, face sorting, and then drawing. n1 is the join node number, or
    ''' 0 when no join node is used, and goes straight to SurfaceDrawC1.
    ''' </summary>
    Private Sub DrawExecute( _
        ByVal n1 As Integer, _
        ByRef gr As Graphics)
        '
        ' *******************************
        '       画  面  作  成  （ベース構造用）
        '        1画面分詳細データ
        ' *******************************
        Dim AngleS As Single
        Dim SfontC As New Font("ＭＳ ゴシック", 8)
        Dim SbrushC As Brush = New SolidBrush(Color.Black)
        Dim SxDpi, SyDpi, Rw, Rh As Single
        Dim Kview1 As Integer

        ' Reallocates the per-element table for the current model's element count, dropping
        ' anything left from a previously drawn model.
        ReDim CompFEM3Com.KSelem(CompFEM3Com.NelemC, 6)

        Rw = CompFEM3Com.Xupper - CompFEM3Com.Xlower
        Rh = CompFEM3Com.Yupper - CompFEM3Com.Ylower

        SxDpi = gr.DpiX
        SyDpi = gr.DpiY

        '立体データ傾向編集
        Kview1 = 1
        Call CompFEM3Com.Elem3DPrep()
        ' The model's own center, which CenterPos is measured from (see Button5_Click).
        Call CompFEM3Com.AxisCheck(CompFEM3Com.KE1, CompFEM3Com.KE2, CompFEM3Com.Rlenmax, _
             CompFEM3Com.AxisMax, CompFEM3Com.AxisMin, CompFEM3Com.Xdata, CompFEM3Com.Ydata, CompFEM3Com.Zdata)

        ' －立体図作成のための全体座標系の設定－
        '      投影距離　＝　全体座標系での最大長さの　DistFactor倍 
        '      視点の高さ＝　全体座標系での最大長さの　HFactor倍 
        CompFEM3Com.DistFactor = 3
        ' These factors, the 30 degree turn and the 0.8 perspective factor below are the same
        ' values Button5_Click uses when it measures the screen range, so the drawing fits the
        ' scale it set.
        CompFEM3Com.HFactor = 2
        CompFEM3Com.ZRotate = 30
        ' AxisCheck has just recomputed Rlenmax for this model alone; restoring the common value
        ' keeps both pictures at the same size.
        CompFEM3Com.Rlenmax = Rlenmaxb

        '      まず中心点を全体座標系の原点としてからZ軸回りにANGLEだけ回転
        Dim H1 As Integer
        ' Each node is shifted by its own model's middle and then by the common CenterPos, the
        ' same formula Button5_Click used in its second pass, so the projected points land inside
        ' the range passed to DrawScale.
        For H1 = 1 To CompFEM3Com.NpointC
            CompFEM3Com.Xmodel(H1) = _
            CompFEM3Com.Xdata(H1) - 0.5 * (CompFEM3Com.AxisMin(1) + CompFEM3Com.AxisMax(1)) - CompFEM3Com.CenterPos(1)
            CompFEM3Com.Ymodel(H1) = _
            CompFEM3Com.Ydata(H1) - 0.5 * (CompFEM3Com.AxisMin(2) + CompFEM3Com.AxisMax(2)) - CompFEM3Com.CenterPos(2)
            CompFEM3Com.Zmodel(H1) = _
            CompFEM3Com.Zdata(H1) - 0.5 * (CompFEM3Com.AxisMin(3) + CompFEM3Com.AxisMax(3)) - CompFEM3Com.CenterPos(3)
        Next H1

        ' 視点の Ｚ座標を変える
        CompFEM3Com.Eyeh = CompFEM3Com.Rlenmax * CompFEM3Com.HFactor

        'Zの回転に関するトランスマトリックスを求める
        Call CompFEM3Com.TmatrixCalD(0!, 0!, CompFEM3Com.ZRotate, CompFEM3Com.TransMat)

        'モデルデータのＸYZ座標に変換と線素情報作成
        Call CompFEM3Com.ModelTrans(CompFEM3Com.NpointC, CompFEM3Com.Xmodel, _
            CompFEM3Com.Ymodel, CompFEM3Com.Zmodel)
        ' Lets the form repaint and handle input between the transformation steps.
        Application.DoEvents()

        ' 投影距離の設定
        CompFEM3Com.Rlenmodel = CompFEM3Com.Rlenmax * CompFEM3Com.DistFactor
        ' Projection distance is DistFactor times the common length, for example 3 × 10 = 30 when
        ' Rlenmaxb is 10; eye height is 2 × 10 = 20.
        Call CompFEM3Com.CoordiChange(CompFEM3Com.NpointC, CompFEM3Com.Rlenmodel)
        Application.DoEvents()

        ' 透視変換データ作成
        AngleS = 0.8 * CompFEM3Com.Rlenmax
        ' The perspective step uses the view coordinates produced by CoordiChange, so it must
        ' follow it.
        Call CompFEM3Com.PerspecCalc(CompFEM3Com.KE1, CompFEM3Com.KE2, _
            AngleS, CompFEM3Com.Xview, CompFEM3Com.Yview, CompFEM3Com.Zview, _
            CompFEM3Com.Xscreen, CompFEM3Com.Yscreen)
        Application.DoEvents()

        ' 表示が内側かどうかのチェック
        Call CompFEM3Com.InnerCheck2(CompFEM3Com.KE1, CompFEM3Com.KE2)
        Application.DoEvents()

        ' 視点より後ろにある要素のチェック
        Call CompFEM3Com.EyeCheck(CompFEM3Com.KE1, CompFEM3Com.KE2, _
        CompFEM3Com.Xmodel, CompFEM3Com.Ymodel, CompFEM3Com.Zmodel)
        '
        ' ******************************
        ' 　　　　面積の大きな面のソ－ト
        ' ******************************
        Call CompFEM3Com.SurfSort(CompFEM3Com.KE1, CompFEM3Com.KE2)
        ' Faces are sorted before anything is drawn, so SurfaceDrawC1 receives them in sorted
        ' order.
        Application.DoEvents()

        gr.DrawString(CompFEM3Com.Title, SfontC, SbrushC, 4, 4) '文字列の表示
        ' The font and brush are released right after the title because the face drawing below is
        ' not given them.
        SfontC.Dispose()
        SbrushC.Dispose()


        '面の作画
        Call SurfaceDrawC1(gr, CompFEM3Com.KE1, CompFEM3Com.KE2, 1, n1)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Translates every added node by the vector from added node KP3add to base node KP3base, so
    ''' the two join nodes coincide. Example: a base node at (10, 0, 5) and an added node at (2, 1,
    ''' 0) give a shift of (8, -1, 5); the added node moves to (10, 0, 5), and ReNumPoint later
    ''' merges it with the base node because every difference is 0. Callers must have range-checked
    ''' both numbers first.
    ''' </summary>
    Private Sub NewData2()
        Dim i As Integer
        Dim X1, Y1, Z1 As Single

        X1 = Xdata1(KP3base) - Xdata2(KP3add)
        Y1 = Ydata1(KP3base) - Ydata2(KP3add)
        Z1 = Zdata1(KP3base) - Zdata2(KP3add)
        For i = 1 To Npoint2
            Xdata2(i) = Xdata2(i) + X1
            Ydata2(i) = Ydata2(i) + Y1
            Zdata2(i) = Zdata2(i) + Z1
        Next i
    End Sub
    ''' <summary>
    ''' Builds the combined element and material tables in CompFEM3Com from the stored copies. It
    ''' needs NumPoint2 from ReNumPoint, because added elements are renumbered through it. Base
    ''' elements keep numbers 1 to Nelem1, and added elements follow them in their own order.
    ''' </summary>
    Private Sub Assemble()
        '
        ' **************************
        '   合成データの計算
        ' **************************
        '
        Dim i, j, k, kth, m, N1, N2 As Integer
        Dim Dataw(CompFEM3Com.MpropC) As Single
        Dim NmatB(Nmat2) As Integer
        '
        CompFEM3Com.NelemC = Nelem1 + Nelem2
        CompFEM3Com.NmatC = Nmat1 + Nmat2
        ' Arrays are sized for the worst case, Nelem1 + Nelem2 elements and Nmat1 + Nmat2
        ' materials. NmatC is then reset to Nmat1 and grows only by materials that are really new.
        ReDim CompFEM3Com.KindEC(CompFEM3Com.NelemC), CompFEM3Com.NNelemC(CompFEM3Com.NelemC, 20), _
        CompFEM3Com.NumMatC(CompFEM3Com.NelemC), _
        CompFEM3Com.AngleYBarC(CompFEM3Com.NelemC), CompFEM3Com.DataMatC(CompFEM3Com.NmatC, CompFEM3Com.MpropC)
        ' Reallocated to the combined element count so its size matches KindEC and NNelemC.
        ReDim CompFEM3Com.CosYBar(CompFEM3Com.NelemC, 3)

        'ベースデータの作成
        For i = 1 To Nelem1
            CompFEM3Com.KindEC(i) = KindE1(i)
            CompFEM3Com.NumMatC(i) = NumMat1(i)
            ' All 20 node slots are copied whatever the element kind.
            For j = 1 To 20
                CompFEM3Com.NNelemC(i, j) = NNelem1(i, j)
            Next j
            CompFEM3Com.AngleYBarC(i) = AngleYBar1(i)
        Next i
        '
        For j = 1 To Nmat1
            For k = 1 To CompFEM3Com.MpropC
                CompFEM3Com.DataMatC(j, k) = DataMat1(j, k)
            Next k
        Next j
        CompFEM3Com.NmatC = Nmat1
        '
        ' 追加ファイル材料データの同一データ検索
        For i = 1 To Nmat2
            For k = 1 To CompFEM3Com.MpropC
                Dataw(k) = DataMat2(i, k)
            Next k
            N1 = 0
            For N2 = 1 To Nmat1
                kth = 0
                For k = 1 To CompFEM3Com.MpropC
                    If Dataw(k) <> CompFEM3Com.DataMatC(N2, k) Then
                        kth = 1
                        Exit For
                    End If
                Next k
                ' kth stays 0 only when no property differed, so the first fully equal base
                ' material is taken.
                If kth = 0 Then
                    m = N2
                    N1 = 1
                    Exit For
                End If
            Next N2
            If N1 = 0 Then
                CompFEM3Com.NmatC = CompFEM3Com.NmatC + 1
                For k = 1 To CompFEM3Com.MpropC
                    CompFEM3Com.DataMatC(CompFEM3Com.NmatC, k) = Dataw(k)
                Next k
                m = CompFEM3Com.NmatC
            End If
            ' NmatB maps each added material number to its number in the combined table.
            NmatB(i) = m
        Next i

        '追加データの作成
        CompFEM3Com.NelemC = Nelem1
        For i = 1 To Nelem2
            CompFEM3Com.NelemC = CompFEM3Com.NelemC + 1
            CompFEM3Com.KindEC(CompFEM3Com.NelemC) = KindE2(i)
            ' The added element's material number goes through NmatB so it points at the merged
            ' material.
            CompFEM3Com.NumMatC(CompFEM3Com.NelemC) = NmatB(NumMat2(i))
            For j = 1 To 20
                ' Node numbers go through NumPoint2, so merged nodes point at the base node. A
                ' zero entry maps to NumPoint2(0), which ReNumPoint never sets, and so stays 0.
                CompFEM3Com.NNelemC(CompFEM3Com.NelemC, j) = NumPoint2(NNelem2(i, j))
            Next j
            CompFEM3Com.AngleYBarC(CompFEM3Com.NelemC) = AngleYBar2(i)
        Next i
    End Sub
    ''' <summary>
    ''' Saves the whole model now loaded in CompFEM3Com, which Button1_Click has just filled from
    ''' the base file, into the fields ending in 1: elements, nodes, materials, the boundary and
    ''' load data, and their counts. It must run before the added file is read, because that read
    ''' replaces the shared arrays.
    ''' </summary>
    Private Sub DataStore1()
        Dim i, j As Integer
        ' Each array is sized from the current counts, so a count of 0 still leaves a one-entry
        ' array at index 0, and the copy loops below are skipped by their count checks.
        ReDim KindE1(CompFEM3Com.NelemC), NNelem1(CompFEM3Com.NelemC, 20), _
              NumMat1(CompFEM3Com.NelemC), _
        AngleYBar1(CompFEM3Com.NelemC), Xdata1(CompFEM3Com.NpointC), _
        Ydata1(CompFEM3Com.NpointC), Zdata1(CompFEM3Com.NpointC), _
              DataMat1(CompFEM3Com.NmatC, CompFEM3Com.MpropC), _
              NrestP1(CompFEM3Com.NboundPC), _
              JdirectP1(CompFEM3Com.NboundPC, 6), _
              VdirectP1(CompFEM3Com.NboundPC, 6), _
              KBsurf1(CompFEM3Com.NboundSC, 2), _
              JdirectS1(CompFEM3Com.NboundSC, 3), _
              VdirectS1(CompFEM3Com.NboundSC, 3), KPforce1(CompFEM3Com.NforceC), _
              Force1(CompFEM3Com.NforceC, 6), ForceA1(CompFEM3Com.NforceAC, 3), _
              XFA1(CompFEM3Com.NforceAC), YFA1(CompFEM3Com.NforceAC), ZFA1(CompFEM3Com.NforceAC), _
              KPsurf1(CompFEM3Com.NsurfC, 2), Psurf1(CompFEM3Com.NsurfC, 3), _
              KPspring1(CompFEM3Com.NspringC, 2), Cspring1(CompFEM3Com.NspringC, 3), _
              Fspring1(CompFEM3Com.NspringC, 3)

        ' The base title is kept so DfilePrep can put it back after the added file has replaced
        ' it.
        Title1 = CompFEM3Com.Title
        ' モデルデータ
        For i = 1 To CompFEM3Com.NelemC
            KindE1(i) = CompFEM3Com.KindEC(i)
            NumMat1(i) = CompFEM3Com.NumMatC(i)
            For j = 1 To 20
                NNelem1(i, j) = CompFEM3Com.NNelemC(i, j)
            Next j
            AngleYBar1(i) = CompFEM3Com.AngleYBarC(i)
        Next i
        For i = 1 To CompFEM3Com.NpointC
            Xdata1(i) = CompFEM3Com.Xdata(i)
            Ydata1(i) = CompFEM3Com.Ydata(i)
            Zdata1(i) = CompFEM3Com.Zdata(i)
        Next i
        For i = 1 To CompFEM3Com.NmatC
            For j = 1 To CompFEM3Com.MpropC
                DataMat1(i, j) = CompFEM3Com.DataMatC(i, j)
            Next j
        Next i

        ' 境界条件データ・荷重条件データ
        If CompFEM3Com.NboundPC > 0 Then
            For i = 1 To CompFEM3Com.NboundPC
                NrestP1(i) = CompFEM3Com.NrestPC(i)
                For j = 1 To 6
                    JdirectP1(i, j) = CompFEM3Com.JdirectPC(i, j)
                    VdirectP1(i, j) = CompFEM3Com.VdirectPC(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NboundSC > 0 Then
            For i = 1 To CompFEM3Com.NboundSC
                KBsurf1(i, 1) = CompFEM3Com.KBsurfC(i, 1)
                KBsurf1(i, 2) = CompFEM3Com.KBsurfC(i, 2)
                For j = 1 To 3
                    JdirectS1(i, j) = CompFEM3Com.JdirectSC(i, j)
                    VdirectS1(i, j) = CompFEM3Com.VdirectSC(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NforceC > 0 Then
            For i = 1 To CompFEM3Com.NforceC
                KPforce1(i) = CompFEM3Com.KPforceC(i)
                For j = 1 To 6
                    Force1(i, j) = CompFEM3Com.ForceC(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NforceAC > 0 Then
            For i = 1 To CompFEM3Com.NforceAC
                XFA1(i) = CompFEM3Com.XFA(i)
                YFA1(i) = CompFEM3Com.YFA(i)
                ZFA1(i) = CompFEM3Com.ZFA(i)
                For j = 1 To 3
                    ForceA1(i, j) = CompFEM3Com.ForceAC(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NsurfC > 0 Then
            For i = 1 To CompFEM3Com.NsurfC
                KPsurf1(i, 1) = CompFEM3Com.KPsurfC(i, 1)
                KPsurf1(i, 2) = CompFEM3Com.KPsurfC(i, 2)
                For j = 1 To 3
                    Psurf1(i, j) = CompFEM3Com.PsurfC(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NspringC > 0 Then
            For i = 1 To CompFEM3Com.NspringC
                For j = 1 To 2
                    KPspring1(i, j) = CompFEM3Com.KPspringC(i, j)
                Next j
                For j = 1 To 3
                    Cspring1(i, j) = CompFEM3Com.CspringC(i, j)
                    Fspring1(i, j) = CompFEM3Com.FspringC(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.KindGravC > 0 Then
            For i = 1 To 3
                GravMulti1(i) = CompFEM3Com.GravMultiC(i)
            Next i
        End If
        '
        Nelem1 = CompFEM3Com.NelemC
        Npoint1 = CompFEM3Com.NpointC
        Nmat1 = CompFEM3Com.NmatC
        NboundP1 = CompFEM3Com.NboundPC
        NboundS1 = CompFEM3Com.NboundSC
        Nforce1 = CompFEM3Com.NforceC
        NforceA1 = CompFEM3Com.NforceAC
        Nsurf1 = CompFEM3Com.NsurfC
        Nspring1 = CompFEM3Com.NspringC
        KindGrav1 = CompFEM3Com.KindGravC
    End Sub
    ''' <summary>
    ''' Saves only the elements, nodes and materials of the added file into the fields ending in 2.
    ''' Its boundary and load data are not kept, so the combined model carries only the base file's
    ''' conditions (see DfilePrep).
    ''' </summary>
    Private Sub DataStore2()
        Dim i, j As Integer
        ReDim KindE2(CompFEM3Com.NelemC), NNelem2(CompFEM3Com.NelemC, 20), _
              NumMat2(CompFEM3Com.NelemC), _
        AngleYBar2(CompFEM3Com.NelemC), Xdata2(CompFEM3Com.NpointC), _
        Ydata2(CompFEM3Com.NpointC), Zdata2(CompFEM3Com.NpointC), _
              DataMat2(CompFEM3Com.NmatC, CompFEM3Com.MpropC)
        ' モデルデータ
        For i = 1 To CompFEM3Com.NelemC
            KindE2(i) = CompFEM3Com.KindEC(i)
            NumMat2(i) = CompFEM3Com.NumMatC(i)
            For j = 1 To 20
                NNelem2(i, j) = CompFEM3Com.NNelemC(i, j)
            Next j
            AngleYBar2(i) = CompFEM3Com.AngleYBarC(i)
        Next i
        For i = 1 To CompFEM3Com.NpointC
            Xdata2(i) = CompFEM3Com.Xdata(i)
            Ydata2(i) = CompFEM3Com.Ydata(i)
            Zdata2(i) = CompFEM3Com.Zdata(i)
        Next i
        For i = 1 To CompFEM3Com.NmatC
            For j = 1 To CompFEM3Com.MpropC
                DataMat2(i, j) = CompFEM3Com.DataMatC(i, j)
            Next j
        Next i
        Nelem2 = CompFEM3Com.NelemC
        Npoint2 = CompFEM3Com.NpointC
        Nmat2 = CompFEM3Com.NmatC
    End Sub
    ''' <summary>
    ''' Writes the base file's title, counts and boundary and load data from the fields ending in 1
    ''' back into CompFEM3Com after the added file's read has replaced them. It runs after Assemble,
    ''' which has already set the combined elements, nodes and materials. Node numbers in these
    ''' arrays are copied unchanged and still match, because ReNumPoint keeps base nodes at numbers
    ''' 1 to Npoint1.
    ''' </summary>
    Private Sub DfilePrep()
        '
        Dim i, j As Integer
        ' 
        CompFEM3Com.Title = Title1
        ' The counts come from the base file alone; the ReDim below then sizes the shared arrays
        ' to them, dropping whatever the added file's read left there.
        CompFEM3Com.NboundPC = NboundP1
        CompFEM3Com.NboundSC = NboundS1
        CompFEM3Com.NforceC = Nforce1
        CompFEM3Com.NforceAC = NforceA1
        CompFEM3Com.NsurfC = Nsurf1
        CompFEM3Com.NspringC = Nspring1
        CompFEM3Com.KindGravC = KindGrav1
        ' Ngaus is set to 3 regardless of either file's own setting.
        CompFEM3Com.Ngaus = 3

        ' 境界条件データ・荷重条件データ
        ReDim CompFEM3Com.NrestPC(CompFEM3Com.NboundPC), CompFEM3Com.JdirectPC(CompFEM3Com.NboundPC, 6), _
                              CompFEM3Com.VdirectPC(CompFEM3Com.NboundPC, 6), CompFEM3Com.KBsurfC(CompFEM3Com.NboundSC, 2), _
                              CompFEM3Com.JdirectSC(CompFEM3Com.NboundSC, 3), CompFEM3Com.VdirectSC(CompFEM3Com.NboundSC, 3), _
                              CompFEM3Com.KPforceC(CompFEM3Com.NforceC), CompFEM3Com.ForceC(CompFEM3Com.NforceC, 6), _
                              CompFEM3Com.ForceAC(CompFEM3Com.NforceAC, 3), CompFEM3Com.XFA(CompFEM3Com.NforceAC), _
                              CompFEM3Com.YFA(CompFEM3Com.NforceAC), CompFEM3Com.ZFA(CompFEM3Com.NforceAC), _
                              CompFEM3Com.KPsurfC(CompFEM3Com.NsurfC, 2), CompFEM3Com.PsurfC(CompFEM3Com.NsurfC, 3), _
                              CompFEM3Com.KPspringC(CompFEM3Com.NspringC, 2), CompFEM3Com.CspringC(CompFEM3Com.NspringC, 3), _
                              CompFEM3Com.FspringC(CompFEM3Com.NspringC, 3)


        If CompFEM3Com.NboundPC > 0 Then
            For i = 1 To CompFEM3Com.NboundPC
                CompFEM3Com.NrestPC(i) = NrestP1(i)
                For j = 1 To 6
                    CompFEM3Com.JdirectPC(i, j) = JdirectP1(i, j)
                    CompFEM3Com.VdirectPC(i, j) = VdirectP1(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NboundSC > 0 Then
            For i = 1 To CompFEM3Com.NboundSC
                CompFEM3Com.KBsurfC(i, 1) = KBsurf1(i, 1)
                CompFEM3Com.KBsurfC(i, 2) = KBsurf1(i, 2)
                For j = 1 To 3
                    CompFEM3Com.JdirectSC(i, j) = JdirectS1(i, j)
                    CompFEM3Com.VdirectSC(i, j) = VdirectS1(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NforceC > 0 Then
            For i = 1 To CompFEM3Com.NforceC
                CompFEM3Com.KPforceC(i) = KPforce1(i)
                For j = 1 To 6
                    CompFEM3Com.ForceC(i, j) = Force1(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NforceAC > 0 Then
            For i = 1 To CompFEM3Com.NforceAC
                CompFEM3Com.XFA(i) = XFA1(i)
                CompFEM3Com.YFA(i) = YFA1(i)
                CompFEM3Com.ZFA(i) = ZFA1(i)
                For j = 1 To 3
                    CompFEM3Com.ForceAC(i, j) = ForceA1(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NsurfC > 0 Then
            For i = 1 To CompFEM3Com.NsurfC
                CompFEM3Com.KPsurfC(i, 1) = KPsurf1(i, 1)
                CompFEM3Com.KPsurfC(i, 2) = KPsurf1(i, 2)
                For j = 1 To 3
                    CompFEM3Com.PsurfC(i, j) = Psurf1(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.NspringC > 0 Then
            For i = 1 To CompFEM3Com.NspringC
                For j = 1 To 2
                    CompFEM3Com.KPspringC(i, j) = KPspring1(i, j)
                Next j
                For j = 1 To 3
                    CompFEM3Com.CspringC(i, j) = Cspring1(i, j)
                    CompFEM3Com.FspringC(i, j) = Fspring1(i, j)
                Next j
            Next i
        End If
        '
        If CompFEM3Com.KindGravC > 0 Then
            For i = 1 To 3
                CompFEM3Com.GravMultiC(i) = GravMulti1(i)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Runs the whole merge in a fixed order. It checks that both files open, reads the base,
    ''' measures its shortest edge and stores it, then reads the added file, carries the shortest
    ''' edge over it and stores it. It can move the added model onto the join node, then merges
    ''' nodes, assembles elements and materials, and restores the base conditions. Every early exit
    ''' happens before KdataChange is set.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '***************************************************************
        '    クリック時パラメーターの計算と解析実行
        '                      （補強データ）
        '***************************************************************
        Dim Fin As StreamReader
        Dim Nadout, KNP As Integer
        Dim Kinput1 As Integer
        Dim WorkF As Single
        '
        CompFEM3Com.Fm = TextBox1.Text
        CompFEM3Com.Fadd = TextBox2.Text
        ' オープンエラーチェック
        Try
            Fin = New _
                StreamReader(CompFEM3Com.Fm)
            Fin.Close() '読み込みファイルを閉じる
        Catch
            CompFEM3Com.KfileOK = 0
            MsgBox("ベース構造ファイルが開けません！", _
                   MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try
        '
        Try
            Fin = New _
                StreamReader(CompFEM3Com.Fadd)
            Fin.Close() '読み込みファイルを閉じる
        Catch
            CompFEM3Com.KfileOK = 0
            MsgBox("追加構造ファイルが開けません！", _
                   MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End Try
        '
        Call CompFEM3Com.DfileInfU(0, CompFEM3Com.Fm, Kinput1) '読み込みファイルの種類判定
        If Kinput1 < 0 Then Exit Sub
        Select Case Kinput1
            Case Is = 0
                Call CompFEM3Com.DfileInpCU(CompFEM3Com.Fm) '標準データ形式
            Case Is = 1
                Call CompFEM3Com.DfileFEM3DInpU(CompFEM3Com.Fm) 'FEM3D
            Case Is = 2
                Call CompFEM3Com.DfileBars3DInpU(CompFEM3Com.Fm) 'BARS3D
        End Select
        Application.DoEvents()
        '
        ' 最短距離の計算
        Nadout = 0
        Call SLengthCalc(Nadout, WorkF)
        ' ベース構造データの内部配列への保存
        Call DataStore1()

        '***************************************************************
        '    追加データセットアップ
        '***************************************************************
        ' 追加データの読み込み（追加は常にテキストファイルと仮定）
        Call CompFEM3Com.DfileInfU(1, CompFEM3Com.Fadd, Kinput1) '読み込みファイルの種類判定
        If Kinput1 < 0 Then Exit Sub
        Select Case Kinput1
            Case Is = 0
                Call CompFEM3Com.DfileInpCU(CompFEM3Com.Fadd) '標準データ形式
            Case Is = 1
                Call CompFEM3Com.DfileFEM3DInpU(CompFEM3Com.Fadd) 'FEM3D
            Case Is = 2
                Call CompFEM3Com.DfileBars3DInpU(CompFEM3Com.Fadd) 'BARS3D
        End Select
        Application.DoEvents()

        ' 最短距離の計算
        Call SLengthCalc(Nadout, WorkF)
        ' SLengthCalc works in squared lengths; the square root turns the minimum into a length
        ' for ReNumPoint's tolerance. Example: a smallest squared edge of 4 gives WorkF = 2 and a
        ' merge tolerance of 0.2 on each axis.
        WorkF = Math.Sqrt(WorkF)
        ' 追加データの内部配列への保存
        Call DataStore2()

        '***************************************************************
        '    追加構造調整
        '***************************************************************
        '   追加データの平行移動
        If KindAssem3 > 0 Then
            KP3base = Val(TextBox3.Text)
            KP3add = Val(TextBox4.Text)
            KNP = 0
            If KP3base < 1 Or KP3base > Npoint1 Then
                KNP = 1
            End If
            If KP3add < 1 Or KP3add > Npoint2 Then
                KNP = 1
            End If
            If KNP > 0 Then
                MsgBox("結合点の節点番号にエラーがあります！", _
                       MsgBoxStyle.OkOnly, "結合点設定エラー")
                Exit Sub
            End If
            Call NewData2()
        End If

        ' Must run after NewData2, because node merging compares the already shifted coordinates
        ' of the added model.
        Call ReNumPoint(WorkF)

        '***************************************************************
        '    データの合成とデータファイルの作成
        '***************************************************************
        ' データの合成
        Call Assemble()
        '
        Call DfilePrep()
        ' 
        CompFEM3Com.KdataChange = 1

        ' CompFEM3D 解析用の標準データファイル（直接画面作成用）出力
        If MsgBox("合成構造を解析用データファイルへ出力しますか？", _
                    MsgBoxStyle.YesNo, "計算終了確認") = MsgBoxResult.Yes Then
            CompFEM3Com.InOut = 1
            Dim AnalDat6Inst As New AnalDat6
            AnalDat6Inst.Show()
        End If
        ' The form closes whether or not the combined model is written out.
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets the user pick the base file. KfileOK is cleared first and set to 1 only by
    ''' OpenFileDialog1_FileOk, so cancelling the dialog leaves Fm and TextBox1 as they were. Filter
    ''' index 2 preselects the .dat filter.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '***************************************************************************
        '      データファイル名の設定
        '       （ベース構造）
        '***************************************************************************
        CompFEM3Com.KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = CompFEM3Com.Fm
        OpenFileDialog1.ShowDialog()
        ' 以下はＯＫ ボタン押下時のみ実行
        If CompFEM3Com.KfileOK > 0 Then
            CompFEM3Com.Fm = OpenFileDialog1.FileName
            TextBox1.Text = CompFEM3Com.Fm
        End If
    End Sub

    ''' <summary>
    ''' Same as Button3_Click for the added file, storing the choice in Fadd and TextBox2.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '***************************************************************************
        '      データファイル名の設定
        '       （追加構造）
        '***************************************************************************
        CompFEM3Com.KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = CompFEM3Com.Fadd
        OpenFileDialog1.ShowDialog()
        ' 以下はＯＫ ボタン押下時のみ実行
        If CompFEM3Com.KfileOK > 0 Then
            CompFEM3Com.Fadd = OpenFileDialog1.FileName
            TextBox2.Text = CompFEM3Com.Fadd
        End If
    End Sub

    ''' <summary>
    ''' Fills the two file boxes from the shared file names, loading them from the temporary file
    ''' first when no base name is set yet. It starts in plain merge mode with the join node inputs
    ''' hidden.
    ''' </summary>
    Private Sub CompFEM3Dat9_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '*****************************************************************
        '   フォームロード時の設定       (追加データ)
        '*****************************************************************
        ' テンポラリーファイルの読み込み
        If CompFEM3Com.Fm = "" Then
            CompFEM3Com.TmpFileIn()
        End If
        '
        ' タイトルの設定
        ' 
        TextBox1.Text = CompFEM3Com.Fm
        TextBox2.Text = CompFEM3Com.Fadd

        ' 追加様式の設定
        KindAssem3 = 0
        RadioButton1.Checked = True
        '
        Label5.Visible = False
        Label6.Visible = False
        TextBox3.Visible = False
        TextBox4.Visible = False

    End Sub

    ''' <summary>
    ''' Previews both files at one common scale. The first pass reads each file, centers it on its
    ''' own middle and measures it, keeping the union of both boxes in AxisMin1 and AxisMax1 and the
    ''' widest span in Rlenmax. The second pass reads each file again, projects it exactly as
    ''' DrawExecute will, and widens the screen range to cover both. DrawScale then fits that range
    ''' into the picture area, and Picture1Draw and Picture2Draw draw each file.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        '**********************************
        '***   作画処理
        '**********************************
        Dim Kinput1, n, H1, H2 As Integer
        Dim S1, S2 As String
        Dim WorkF, XMAXB, YMAXB, XMax1, XMin1, YMax1, YMin1, WW As Single
        Dim AxisMax1(3), AxisMin1(3), AxisMax2(3), AxisMin2(3) As Single
        '
        CompFEM3Com.Fm = TextBox1.Text
        CompFEM3Com.Fadd = TextBox2.Text

        ' Pass 1 handles the base file and pass 2 the added file; a missing or unreadable file
        ' stops the preview with a message.
        For n = 1 To 2
            If n = 1 Then
                S2 = CompFEM3Com.Fm
                S1 = "ベース構造ファイルが開けません！"
            Else
                S2 = CompFEM3Com.Fadd
                S1 = "追加構造ファイルが開けません！"
            End If
            '
            If System.IO.File.Exists(S2) = True Then
            Else
                MsgBox(S1, _
                       MsgBoxStyle.OkOnly, "オープンエラー")
                Exit Sub
            End If
            '
            Try
                Call CompFEM3Com.DfileInfU(0, S2, Kinput1) '読み込みファイルの種類判定
                If Kinput1 < 0 Then Exit Sub
                Select Case Kinput1
                    Case Is = 0
                        Call CompFEM3Com.DfileInpCU(S2) '標準データ形式
                    Case Is = 1
                        Call CompFEM3Com.DfileFEM3DInpU(S2) 'FEM3D
                    Case Is = 2
                        Call CompFEM3Com.DfileBars3DInpU(S2) 'BARS3D
                End Select
                Application.DoEvents()
            Catch ex As Exception
                MsgBox(S1, MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End Try
            Application.DoEvents()
            '
            '   レイアウト作成
            '
            Call CompFEM3Com.Elem3DPrep()

            ' －立体図作成のための全体座標系の設定－
            '      モデルの４隅と中心点を求める
            Call CompFEM3Com.AxisCheck(CompFEM3Com.KE1, CompFEM3Com.KE2, CompFEM3Com.Rlenmax, _
                 CompFEM3Com.AxisMax, CompFEM3Com.AxisMin, CompFEM3Com.Xdata, CompFEM3Com.Ydata, CompFEM3Com.Zdata)
            ' Model coordinate arrays are resized to the node count of the file just read.
            ReDim CompFEM3Com.Xmodel(CompFEM3Com.NpointC), CompFEM3Com.Ymodel(CompFEM3Com.NpointC), CompFEM3Com.Zmodel(CompFEM3Com.NpointC)
            ' CenterPos holds this model's own middle only for the loop below; after both passes
            ' it is replaced by the common center.
            For H1 = 1 To 3
                CompFEM3Com.CenterPos(H1) = 0.5 * (CompFEM3Com.AxisMin(H1) + CompFEM3Com.AxisMax(H1))
            Next H1
            '      まず中心点を全体座標系の原点としてからZ軸回りにANGLEだけ回転
            For H2 = 1 To CompFEM3Com.NpointC
                CompFEM3Com.Xmodel(H2) = CompFEM3Com.Xdata(H2) - CompFEM3Com.CenterPos(1)
                CompFEM3Com.Ymodel(H2) = CompFEM3Com.Ydata(H2) - CompFEM3Com.CenterPos(2)
                CompFEM3Com.Zmodel(H2) = CompFEM3Com.Zdata(H2) - CompFEM3Com.CenterPos(3)
            Next H2
            ' 最大長さを求める
            Call CompFEM3Com.AxisCheck(CompFEM3Com.KE1, CompFEM3Com.KE2, CompFEM3Com.Rlenmax, _
                 AxisMax1, AxisMin1, CompFEM3Com.Xmodel, CompFEM3Com.Ymodel, CompFEM3Com.Zmodel)

            ' After the base file, its min is parked in AxisMin2 and its max in AxisMax2.
            If n = 1 Then
                For H1 = 1 To 3
                    AxisMin2(H1) = AxisMin1(H1)
                    AxisMax2(H1) = AxisMax1(H1)
                Next H1
            Else
                ' Union of the two boxes: each minimum takes the smaller value and each maximum
                ' the larger.
                For H1 = 1 To 3
                    If (AxisMin2(H1) < AxisMin1(H1)) Then AxisMin1(H1) = AxisMin2(H1)
                    If (AxisMax2(H1) > AxisMax1(H1)) Then AxisMax1(H1) = AxisMax2(H1)
                Next H1
                ' Example: centered base extents x -5..5, y -2..2, z -1..1 and added extents x
                ' -2..2, y -4..4, z -3..3 give a union of x -5..5, y -4..4, z -3..3, so Rlenmax =
                ' 10, the widest of the spans 10, 8 and 6.
                CompFEM3Com.Rlenmax = AxisMax1(1) - AxisMin1(1)
                For H1 = 2 To 3
                    WW = AxisMax1(H1) - AxisMin1(H1)
                    If WW > CompFEM3Com.Rlenmax Then CompFEM3Com.Rlenmax = WW
                Next
            End If
        Next n
        ' Saved here because AxisCheck in the next pass and in DrawExecute overwrites Rlenmax.
        Rlenmaxb = CompFEM3Com.Rlenmax
        '
        '   画面レイアウトの設定（両画面共通）
        If KindAssem3 > 0 Then
            ' The join nodes are read here without a range check; Picture1Draw and Picture2Draw
            ' check them against each file.
            KP3base = Val(TextBox3.Text)
            KP3add = Val(TextBox4.Text)
        End If
        ' 
        ' －立体図作成のための全体座標系の設定－
        '      モデルの４隅と中心点を求める
        For H1 = 1 To 3
            ' The extents were measured about each model's own center, so pass 2 and DrawExecute
            ' subtract this center after that one.
            CompFEM3Com.CenterPos(H1) = 0.5 * (AxisMin1(H1) + AxisMax1(H1))
        Next H1

        ' Second pass: each file is read again because CompFEM3Com now holds only the added file.
        For n = 1 To 2
            If n = 1 Then
                S2 = CompFEM3Com.Fm
            Else
                S2 = CompFEM3Com.Fadd
            End If
            Call CompFEM3Com.DfileInfU(0, S2, Kinput1) '読み込みファイルの種類判定
            If Kinput1 < 0 Then Exit Sub
            Select Case Kinput1
                Case Is = 0
                    Call CompFEM3Com.DfileInpCU(S2) '標準データ形式
                Case Is = 1
                    Call CompFEM3Com.DfileFEM3DInpU(S2) 'FEM3D
                Case Is = 2
                    Call CompFEM3Com.DfileBars3DInpU(S2) 'BARS3D
            End Select
            '
            Application.DoEvents()
            '
            '   レイアウト作成
            '
            Call CompFEM3Com.Elem3DPrep()
            ' View and screen arrays are resized to this file's node count before the projection
            ' fills them.
            ReDim CompFEM3Com.Xmodel(CompFEM3Com.NpointC), CompFEM3Com.Ymodel(CompFEM3Com.NpointC), _
           CompFEM3Com.Zmodel(CompFEM3Com.NpointC), CompFEM3Com.Xview(CompFEM3Com.NpointC), _
           CompFEM3Com.Yview(CompFEM3Com.NpointC), CompFEM3Com.Zview(CompFEM3Com.NpointC), _
           CompFEM3Com.Xscreen(CompFEM3Com.NpointC), CompFEM3Com.Yscreen(CompFEM3Com.NpointC)
            Call CompFEM3Com.AxisCheck(CompFEM3Com.KE1, CompFEM3Com.KE2, CompFEM3Com.Rlenmax, _
                 CompFEM3Com.AxisMax, CompFEM3Com.AxisMin, CompFEM3Com.Xdata, CompFEM3Com.Ydata, CompFEM3Com.Zdata)
            '      まず中心点を全体座標系の原点としてからZ軸回りにANGLEだけ回転
            For H2 = 1 To CompFEM3Com.NpointC
                CompFEM3Com.Xmodel(H2) = CompFEM3Com.Xdata(H2) - 0.5 * (CompFEM3Com.AxisMin(1) + CompFEM3Com.AxisMax(1)) - CompFEM3Com.CenterPos(1)
                CompFEM3Com.Ymodel(H2) = CompFEM3Com.Ydata(H2) - 0.5 * (CompFEM3Com.AxisMin(2) + CompFEM3Com.AxisMax(2)) - CompFEM3Com.CenterPos(2)
                CompFEM3Com.Zmodel(H2) = CompFEM3Com.Zdata(H2) - 0.5 * (CompFEM3Com.AxisMin(3) + CompFEM3Com.AxisMax(3)) - CompFEM3Com.CenterPos(3)
            Next H2
            ' These view settings and the 0.8 factor below match DrawExecute, so the screen range
            ' measured here is the one the pictures will use.
            CompFEM3Com.DistFactor = 3.0F
            CompFEM3Com.HFactor = 2.0F
            CompFEM3Com.ZRotate = 30.0F
            CompFEM3Com.Rlenmax = Rlenmaxb
            ' 視点の Ｚ座標を変える
            CompFEM3Com.Eyeh = CompFEM3Com.Rlenmax * CompFEM3Com.HFactor
            ' 投影距離の設定
            CompFEM3Com.Rlenmodel = CompFEM3Com.Rlenmax * CompFEM3Com.DistFactor
            ' 透視変換データ作成
            WorkF = 0.8 * CompFEM3Com.Rlenmax

            'Zの回転に関するトランスマトリックスを求める
            Call CompFEM3Com.TmatrixCalD(0!, 0!, CompFEM3Com.ZRotate, CompFEM3Com.TransMat)

            'モデルデータのＸYZ座標に変換と線素情報作成
            Call CompFEM3Com.ModelTrans(CompFEM3Com.NpointC, CompFEM3Com.Xmodel, _
                CompFEM3Com.Ymodel, CompFEM3Com.Zmodel)
            Application.DoEvents()

            ' 投影距離の設定
            Call CompFEM3Com.CoordiChange(CompFEM3Com.NpointC, CompFEM3Com.Rlenmodel)
            Application.DoEvents()

            ' 透視変換データ作成
            Call CompFEM3Com.PerspecCalc(CompFEM3Com.KE1, CompFEM3Com.KE2, _
                WorkF, CompFEM3Com.Xview, CompFEM3Com.Yview, CompFEM3Com.Zview, _
                CompFEM3Com.Xscreen, CompFEM3Com.Yscreen)
            Application.DoEvents()

            ' AxisCheckS returns this model's screen box in XaxisMin, XMAXB, YaxisMin and YMAXB.
            Call CompFEM3Com.AxisCheckS(CompFEM3Com.KE1, CompFEM3Com.KE2, CompFEM3Com.XaxisMin, XMAXB, _
            CompFEM3Com.YaxisMin, YMAXB, CompFEM3Com.Xscreen, CompFEM3Com.Yscreen)

            ' The first file's box is kept in XMin1 to YMax1; after the second file the shared box
            ' is widened to cover both. Example: x ranges -3..4 and -5..2 give -5..4.
            If n = 1 Then
                XMin1 = CompFEM3Com.XaxisMin
                XMax1 = XMAXB
                YMin1 = CompFEM3Com.YaxisMin
                YMax1 = YMAXB
            Else
                If XMin1 < CompFEM3Com.XaxisMin Then CompFEM3Com.XaxisMin = XMin1
                If XMax1 > XMAXB Then XMAXB = XMax1
                If YMin1 < CompFEM3Com.YaxisMin Then CompFEM3Com.YaxisMin = YMin1
                If YMax1 > YMAXB Then YMAXB = YMax1
            End If
        Next n

        ' This Graphics only supplies the screen DPI; the pictures are drawn later by the Draw
        ' methods.
        Dim gr As Graphics = PictureBox1.CreateGraphics()
        Dim SxDpi, SyDpi, Rw, Rh As Single

        SxDpi = gr.DpiX
        SyDpi = gr.DpiY

        ' 倍率の計算とスケールの設定

        Rw = CompFEM3Com.Xupper - CompFEM3Com.Xlower
        Rh = CompFEM3Com.Yupper - CompFEM3Com.Ylower

        ' DrawScale fits the combined screen box into the area last set by a Paint handler, Xlower
        ' to Xupper and Ylower to Yupper.
        Call CompFEM3Com.DrawScale(SxDpi, SyDpi, Rw, Rh, CompFEM3Com.XaxisMin, XMAXB, CompFEM3Com.YaxisMin, YMAXB)
        gr.Dispose()
        ' ベース構造
        Try
            ' A failure in the base picture is reported but does not stop the added picture from
            ' being tried.
            Call Picture1Draw()
        Catch
            S1 = "ﾍﾞｰｽﾌｧｲﾙの構造図は作画できません！"
            MsgBox(S1, MsgBoxStyle.OkOnly, "作画エラー")
        End Try
        ' 追加構造
        Try
            Call Picture2Draw()
        Catch
            S1 = "追加ﾌｧｲﾙの構造図は作画できません！"
            MsgBox(S1, MsgBoxStyle.OkOnly, "作画エラー")
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Sets the shared drawing area to the box size less a 20-pixel margin on each side and clears
    ''' the box; for example a width of 400 gives Xlower 20 and Xupper 380. Both Paint handlers
    ''' write the same shared fields, so the box painted last decides the area. Only white is
    ''' painted here, so a repaint wipes any drawn model.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        '*****************************************
        '  構造図の作画
        '*****************************************
        Dim gr As Graphics = e.Graphics

        CompFEM3Com.Xlower = 20
        CompFEM3Com.Xupper = PictureBox1.Width - 20
        CompFEM3Com.Ylower = 20
        CompFEM3Com.Yupper = PictureBox1.Height - 20

        gr.Clear(Color.White)
    End Sub

    ' 作画準備
    Private Sub SLengthCalc(ByRef ik As Integer, ByRef rlenmin As Single)
        '
        Dim i, j, k, Nb, Ne, n1, n2 As Integer
        Dim X1, Y1, Z1, R1 As Single
        For i = 1 To CompFEM3Com.NelemC
            If CompFEM3Com.KindEC(i) = 0 Then
                For j = 1 To 2
                    Select Case j
                        Case 1
                            Nb = 1
                            Ne = 8
                        Case 2
                            Nb = 13
                            Ne = 20
                    End Select
                    For k = Nb To Ne Step 2
                        n1 = CompFEM3Com.NNelemC(i, k)
                        ' Wrap-around closes each face: on the first face k = 7 gives n2 = 9,
                        ' beyond Ne = 8, so the edge goes back to slot 1; on the second face k =
                        ' 19 goes back to slot 13.
                        n2 = k + 2
                        If (n2 > Ne) Then
                            Select Case j
                                Case 1
                                    n2 = 1
                                Case 2
                                    n2 = 13
                            End Select
                        End If
                        n2 = CompFEM3Com.NNelemC(i, n2)
                        X1 = CompFEM3Com.Xdata(n1) - CompFEM3Com.Xdata(n2)
                        Y1 = CompFEM3Com.Ydata(n1) - CompFEM3Com.Ydata(n2)
                        Z1 = CompFEM3Com.Zdata(n1) - CompFEM3Com.Zdata(n2)
                        ' Squared lengths are compared, so no square root is needed for each edge;
                        ' the caller takes one root at the end.
                        R1 = X1 * X1 + Y1 * Y1 + Z1 * Z1
                        If ik = 0 Then
                            ik = 1
                            rlenmin = R1
                        ElseIf R1 < rlenmin Then
                            rlenmin = R1
                        End If
                    Next k
                Next j
                ' 対面と対角線の長さのチェック
                For k = 1 To 7 Step 2
                    n1 = CompFEM3Com.NNelemC(i, k)
                    n2 = CompFEM3Com.NNelemC(i, k + 12)
                    X1 = CompFEM3Com.Xdata(n1) - CompFEM3Com.Xdata(n2)
                    Y1 = CompFEM3Com.Ydata(n1) - CompFEM3Com.Ydata(n2)
                    Z1 = CompFEM3Com.Zdata(n1) - CompFEM3Com.Zdata(n2)
                    R1 = X1 * X1 + Y1 * Y1 + Z1 * Z1
                    If R1 < rlenmin Then rlenmin = R1
                Next k
            Else
                n1 = CompFEM3Com.NNelemC(i, 1)
                n2 = CompFEM3Com.NNelemC(i, 2)
                X1 = CompFEM3Com.Xdata(n1) - CompFEM3Com.Xdata(n2)
                Y1 = CompFEM3Com.Ydata(n1) - CompFEM3Com.Ydata(n2)
                Z1 = CompFEM3Com.Zdata(n1) - CompFEM3Com.Zdata(n2)
                R1 = X1 * X1 + Y1 * Y1 + Z1 * Z1
                If ik = 0 Then
                    ik = 1
                    rlenmin = R1
                ElseIf R1 < rlenmin Then
                    rlenmin = R1
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Builds the combined node list. Base nodes keep numbers 1 to Npoint1, and each added node is
    ''' either matched to the first base node that lies within the tolerance on all three axes or
    ''' appended after the nodes so far. NumPoint2 records the result for Assemble. The tolerance is
    ''' one tenth of rlenb on each axis with a strict test, so rlenb = 0 merges nothing.
    ''' </summary>
    Private Sub ReNumPoint(ByVal rlenb As Single)
        '
        ' 節点番号の変更
        '
        Dim i, j, k, Nf1, Kmerge As Integer
        Dim X1, Y1, Z1, Sx, Sy, Sz, SSX, SSY, SSZ As Single
        SSX = rlenb * 0.1
        SSY = SSX
        SSZ = SSX
        ' Coordinate arrays are sized for the case where no node merges.
        k = Npoint1 + Npoint2
        ReDim NumPoint2(Npoint2), CompFEM3Com.Xdata(k), CompFEM3Com.Ydata(k), CompFEM3Com.Zdata(k)
        '
        For i = 1 To Npoint1
            CompFEM3Com.Xdata(i) = Xdata1(i)
            CompFEM3Com.Ydata(i) = Ydata1(i)
            CompFEM3Com.Zdata(i) = Zdata1(i)
        Next i
        CompFEM3Com.NpointC = Npoint1
        '
        For i = 1 To Npoint2
            X1 = Xdata2(i)
            Y1 = Ydata2(i)
            Z1 = Zdata2(i)
            Kmerge = 0
            ' Only base nodes are searched, so added nodes that coincide with each other but with
            ' no base node stay separate. Example: rlenb = 2 gives a tolerance of 0.2; an added
            ' node at (1.05, 0, 0) lies 0.05 from a base node at (1, 0, 0) on x and 0 on y and z,
            ' so it takes that base node's number.
            For j = 1 To Npoint1
                Sx = Math.Abs(X1 - CompFEM3Com.Xdata(j))
                Sy = Math.Abs(Y1 - CompFEM3Com.Ydata(j))
                Sz = Math.Abs(Z1 - CompFEM3Com.Zdata(j))
                If Sx < SSX And Sy < SSY And Sz < SSZ Then
                    Nf1 = j
                    Kmerge = 1
                    Exit For
                End If
            Next j
            If Kmerge = 0 Then
                CompFEM3Com.NpointC = CompFEM3Com.NpointC + 1
                CompFEM3Com.Xdata(CompFEM3Com.NpointC) = X1
                CompFEM3Com.Ydata(CompFEM3Com.NpointC) = Y1
                CompFEM3Com.Zdata(CompFEM3Com.NpointC) = Z1
                Nf1 = CompFEM3Com.NpointC
            End If
            NumPoint2(i) = Nf1
        Next i
    End Sub

    ''' <summary>
    ''' Switches back to plain merging and hides the join node inputs; nothing happens when that
    ''' mode is already on.
    ''' </summary>
    Private Sub RadioButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.Click
        If KindAssem3 > 0 Then
            KindAssem3 = 0
            Label5.Visible = False
            Label6.Visible = False
            TextBox3.Visible = False
            TextBox4.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Switches to join-node mode and shows the two inputs for KP3base and KP3add; nothing happens
    ''' when that mode is already on.
    ''' </summary>
    Private Sub RadioButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.Click
        If KindAssem3 = 0 Then
            KindAssem3 = 1
            Label5.Visible = True
            Label6.Visible = True
            TextBox3.Visible = True
            TextBox4.Visible = True
        End If
    End Sub

    Private Sub PictureBox2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint
        '*****************************************
        '  構造図の作画
        '*****************************************
        Dim gr As Graphics = e.Graphics

        CompFEM3Com.Xlower = 20
        CompFEM3Com.Xupper = PictureBox2.Width - 20
        CompFEM3Com.Ylower = 20
        CompFEM3Com.Yupper = PictureBox2.Height - 20

        gr.Clear(Color.White)
    End Sub

    ''' <summary>
    ''' Rereads the base file, because CompFEM3Com holds whichever file was read last, and then
    ''' draws it into PictureBox1 through DrawExecute. In join mode the base join node must exist in
    ''' this file; otherwise n1 stays 0.
    ''' </summary>
    Private Sub Picture1Draw()
        '**********************************
        '***   ベース構造の作画
        '**********************************
        Dim S1 As String
        Dim fs1, i, n1, Kinput1 As Integer
        '
        S1 = CompFEM3Com.Fm
        If System.IO.File.Exists(S1) = True Then
        Else
            MsgBox("ベースファイルが開けません！", _
                   MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End If
        Try
            Call CompFEM3Com.DfileInfU(0, S1, Kinput1) '読み込みファイルの種類判定
            ' A negative file type leaves without a message and without drawing.
            If Kinput1 < 0 Then Exit Sub
            Select Case Kinput1
                Case Is = 0
                    Call CompFEM3Com.DfileInpCU(S1) '標準データ形式
                Case Is = 1
                    Call CompFEM3Com.DfileFEM3DInpU(S1) 'FEM3D
                Case Is = 2
                    Call CompFEM3Com.DfileBars3DInpU(S1) 'BARS3D
            End Select
            Application.DoEvents()
        Catch ex As Exception
            FileClose(fs1)
            MsgBox("ベース構造ファイルを読み込めません！", _
                        MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try

        ' 作画開始
        If KindAssem3 > 0 Then
            i = KP3base
            If i < 1 Or i > CompFEM3Com.NpointC Then
                MsgBox("結合点の節点番号にエラーがあります！", _
                       MsgBoxStyle.OkOnly, "結合点設定エラー")
                Exit Sub
            End If
            n1 = i
        End If
        Application.DoEvents()
        ' Created only here, so the exits above leave no Graphics behind.
        Using gr As Graphics = PictureBox1.CreateGraphics()
            ' The box is cleared first because DrawExecute only draws on top of what is there.
            gr.Clear(Color.White)
            Call DrawExecute(n1, gr)
        End Using
    End Sub
    ''' <summary>
    ''' Same as Picture1Draw for the added file and PictureBox2, checking KP3add against this file's
    ''' node count.
    ''' </summary>
    Private Sub Picture2Draw()
        '**********************************
        '***   追加構造の作画
        '**********************************
        Dim S1 As String
        Dim fs1, i, n1, Kinput1 As Integer
        '
        S1 = CompFEM3Com.Fadd
        If System.IO.File.Exists(S1) = True Then
        Else
            MsgBox("追加ファイルが開けません！", _
                   MsgBoxStyle.OkOnly, "オープンエラー")
            Exit Sub
        End If
        Try
            Call CompFEM3Com.DfileInfU(0, S1, Kinput1) '読み込みファイルの種類判定
            If Kinput1 < 0 Then Exit Sub
            Select Case Kinput1
                Case Is = 0
                    Call CompFEM3Com.DfileInpCU(S1) '標準データ形式
                Case Is = 1
                    Call CompFEM3Com.DfileFEM3DInpU(S1) 'FEM3D
                Case Is = 2
                    Call CompFEM3Com.DfileBars3DInpU(S1) 'BARS3D
            End Select
            Application.DoEvents()
        Catch ex As Exception
            FileClose(fs1)
            MsgBox("追加構造ファイルを読み込めません！", _
                        MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try
        ' 作画開始
        If KindAssem3 > 0 Then
            i = KP3add
            If i < 1 Or i > CompFEM3Com.NpointC Then
                MsgBox("結合点の節点番号にエラーがあります！", _
                       MsgBoxStyle.OkOnly, "結合点設定エラー")
                Exit Sub
            End If
            n1 = i
        End If
        Application.DoEvents()
        ' As in Picture1Draw, the Graphics is created only after every check has passed and is
        ' released when drawing ends.
        Using gr As Graphics = PictureBox2.CreateGraphics()
            gr.Clear(Color.White)
            Call DrawExecute(n1, gr)
        End Using
    End Sub
    ''' <summary>
    ''' Runs only when the user confirms a file, and this is what lets Button3_Click and
    ''' Button4_Click take the chosen name.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        CompFEM3Com.KfileOK = 1
    End Sub

End Class
