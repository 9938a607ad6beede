' Reads two kinds of comma-separated text input files into the module's shared model arrays: one
' for 3D bar/frame models and one for 20-node solid models. Each routine checks the header row,
' then reads a fixed block of count lines, where the value is in the second field. It resizes the
' shared arrays from those counts and reads each section in a fixed order, skipping the comment
' lines in front of it. Every read depends on the one before, so adding or removing a ReadLine
' shifts all later sections. Arrays are used from index 1, and index 0 stays unused.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module CompFEM3Com

    ''' <summary>
    ''' Fills the shared node, element, restraint, material, load, spring and gravity arrays from a
    ''' bar-model file. The model code nn chooses the element line layout and can force the
    ''' component count. A header mismatch returns before any ReDim, so arrays from an earlier load
    ''' stay untouched.
    ''' </summary>
    Public Sub DfileBars3DInpU(fxx As String)
        ' トラスフレームデータ読み込み　H31.3追加
        Dim i, j, k, n, nn, ii, iC As Integer
        ' With no encoding argument, StreamReader decodes UTF-8 and detects a byte-order mark;
        ' Using disposes the reader on every exit path, including Exit Sub.
        Using A1 As StreamReader = New StreamReader(fxx)
            Dim inpstr1() As String
            ' Field 0 must be the fixed marker and field 1 the program tag; a header with no comma
            ' yields a one-element array, so the check of index 1 throws.
            inpstr1 = A1.ReadLine().Split(",")
            If inpstr1(0) <> "プログラム名" Then
                MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
                A1.Close()
                Exit Sub
            End If
            If inpstr1(1) <> "Bars3D" Then
                MsgBox("データファイルが違います！", , "データエラー")
                A1.Close()
                Exit Sub
            End If
            ' データの保存
            Title = A1.ReadLine
            ' Each count line is "label,value" and only field 1 is kept; the order is model code,
            ' nodes, elements, restraints, materials, forces, surfaces, springs, gravity flag,
            ' component count, axis.
            inpstr1 = A1.ReadLine.Split(",")
            nn = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NpointC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NelemC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NboundPC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NmatC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NforceC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NsurfC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NspringC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            KindGravC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            ' iC is the upper bound of the restraint and force component loops; the target arrays
            ' have columns up to 6, so a value above 6 overflows them.
            iC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            ' ii is reused as a scratch index in the restraint and spring loops, so this value
            ' does not survive the reading below.
            ii = CInt(inpstr1(1))   ' 第１軸方向
            NboundSC = 0
            NforceAC = 0

            ' For model code 1 only three components are read per restraint and force, whatever
            ' the file says.
            If nn = 1 Then iC = 3

            '   境界条件の種類
            NdimC = 6       'ＸＹＺ方向移動・回転
            MpropC = 14     '　材料データの成分数

            ' ReDim without Preserve clears the old contents and sizes each array as count+1;
            ' NNelemC keeps 20 node columns, but bar elements fill only columns 1 and 2.
            ReDim KindEC(NelemC)        ' 要素種類
            ReDim NNelemC(NelemC, 20)
            ReDim NumMatC(NelemC)       ' 要素の要素属性

            ReDim CosYBar(NelemC, 3)
            ReDim AngleYBarC(NelemC)
            ReDim Xdata(NpointC)        ' Ｘ座標
            ReDim Ydata(NpointC)        ' Ｙ座標
            ReDim Zdata(NpointC)        ' Ｚ座標

            ReDim NrestPC(NboundPC)
            ReDim JdirectPC(NboundPC, 6)
            ReDim VdirectPC(NboundPC, 6)

            ReDim DataMatC(NmatC, 14)   ' MAT定数
            ReDim KPforceC(NforceC)
            ReDim ForceC(NforceC, 6)

            ReDim KPsurfC(NsurfC, 2)
            ReDim PsurfC(NsurfC, 3)

            ReDim KPspringC(NspringC, 2)
            ReDim CspringC(NspringC, 3)
            ReDim FspringC(NspringC, 3)
            A1.ReadLine()    'コメント行

            'Elements 
            If nn >= 3 Then
                ' From model code 3 up, each element line carries its own kind: for example
                ' "1,2,1,5,6,30" gives kind 2, material 1, end nodes 5 and 6, and Y-axis angle 30.
                For n = 1 To NelemC
                    inpstr1 = A1.ReadLine.Split(",")
                    KindEC(n) = CInt(inpstr1(1))    '　要素種類
                    NumMatC(n) = CInt(inpstr1(2))   '　要素の要素属性
                    For k = 1 To 2
                        NNelemC(n, k) = CInt(inpstr1(k + 2))
                    Next
                    AngleYBarC(n) = CSng(inpstr1(5))
                Next
            Else
                ' Below code 3 the kind comes from nn (1 for code 1, otherwise 2), and the fields
                ' shift left by one: material in 1, nodes in 2–3, angle in 4.
                For n = 1 To NelemC
                    If nn = 1 Then
                        KindEC(n) = 1
                    Else
                        KindEC(n) = 2
                    End If
                    inpstr1 = A1.ReadLine.Split(",")
                    NumMatC(n) = CInt(inpstr1(1))
                    For k = 1 To 2
                        NNelemC(n, k) = CInt(inpstr1(k + 1))
                    Next
                    AngleYBarC(n) = CSng(inpstr1(4))
                Next
            End If
            ' Node lines ignore field 0 and take X, Y and Z from fields 1–3.
            A1.ReadLine()    'コメント行
            For j = 1 To NpointC                    '　節点座標 Node Coordinates
                inpstr1 = A1.ReadLine.Split(",")
                Xdata(j) = CSng(inpstr1(1))         'デバッグモード
                Ydata(j) = CSng(inpstr1(2))         '変数add watchで　Ctrlキー押して、inpstr1()を押すと観れる。
                Zdata(j) = CSng(inpstr1(3))
            Next
            ' The restraint section header is read even when no restraint lines follow; its length
            ' picks the layout, so it is consumed in either branch.
            If NboundPC > 0 Then

                ' A short header selects the multi-line layout. The node is in field 3 of the
                ' first line, and each component on the next line takes four fields: the flag at
                ' offset 1, the value at offset 3. So k=1,2,3 read fields 1/3, 5/7 and 9/11.
                If Len(A1.ReadLine) < 10 Then
                    For n = 1 To NboundPC
                        inpstr1 = A1.ReadLine.Split(",")
                        NrestPC(n) = CInt(inpstr1(3))
                        inpstr1 = A1.ReadLine.Split(",")
                        For k = 1 To 3  '　JdirectPC(n, k) =
                            ii = (k - 1) * 4
                            JdirectPC(n, k) = CInt(inpstr1(ii + 1))
                            VdirectPC(n, k) = CSng(inpstr1(ii + 3))
                        Next
                        ' Components 4 to iC come from a third line with the same four-field
                        ' grouping restarting at field 1; k=4 reads fields 1 and 3.
                        If iC > 3 Then
                            inpstr1 = A1.ReadLine.Split(",")
                            For k = 4 To iC
                                ii = (k - 4) * 4
                                JdirectPC(n, k) = CInt(inpstr1(ii + 1))
                                VdirectPC(n, k) = CSng(inpstr1(ii + 3))
                            Next
                        End If
                    Next
                Else
                    ' Single-line layout: the node is in field 1, then flag/value pairs start at
                    ' field 2, so k=1 reads fields 2,3 and k=2 reads fields 4,5.
                    For n = 1 To NboundPC
                        inpstr1 = A1.ReadLine.Split(",")
                        NrestPC(n) = CInt(inpstr1(1))
                        For k = 1 To iC
                            ii = k * 2
                            JdirectPC(n, k) = CInt(inpstr1(ii))
                            VdirectPC(n, k) = CSng(inpstr1(ii + 1))
                        Next
                    Next
                End If
            End If
            ' This comment line is read unconditionally, even with zero materials; each material
            ' line holds 14 constants in fields 1–14.
            A1.ReadLine()    'コメント行
            For j = 1 To NmatC          '　表3-6　材料定数表
                inpstr1 = A1.ReadLine.Split(",")
                For i = 1 To 14
                    DataMatC(j, i) = CSng(inpstr1(i))
                Next
            Next
            ' The force header is read only for a positive count, so a file with no forces must
            ' also omit that header; the node is in field 1 and components in fields 2 to iC+1.
            If NforceC > 0 Then         '　表3-7　荷重データ（集中荷重） Force Data
                A1.ReadLine()    'コメント行
                For j = 1 To NforceC
                    inpstr1 = A1.ReadLine.Split(",")
                    KPforceC(j) = CInt(inpstr1(1))  '　荷重を載荷する節点番号j
                    For k = 1 To iC
                        ForceC(j, k) = CSng(inpstr1(k + 1)) '　節点荷重値
                    Next
                Next
            End If

            '分布面　face load 
            If NsurfC > 0 Then
                A1.ReadLine()    'コメント行
                ' Only the first KPsurfC column is set here; the three load values come from
                ' fields 2–4.
                For j = 1 To NsurfC
                    inpstr1 = A1.ReadLine.Split(",")
                    KPsurfC(j, 1) = CInt(inpstr1(1))
                    For k = 1 To 3
                        PsurfC(j, k) = CSng(inpstr1(k + 1))
                    Next
                Next
            End If

            'Spring Support
            If NspringC > 0 Then                       '１つの節点にバネが付く場合
                A1.ReadLine()    'コメント行
                ' Two spring identifiers come from fields 1–2. Then pairs follow: k=1 reads 3,4,
                ' k=2 reads 5,6, k=3 reads 7,8, into stiffness and second value.
                For n = 1 To NspringC
                    inpstr1 = A1.ReadLine.Split(",")
                    For k = 1 To 2
                        KPspringC(n, k) = CInt(inpstr1(k))
                    Next
                    For k = 1 To 3
                        ii = k * 2
                        CspringC(n, k) = CSng(inpstr1(ii + 1))
                        FspringC(n, k) = CSng(inpstr1(ii + 2))
                    Next
                Next
            End If

            ' The gravity line has no label field, so values come from fields 0–2. GravMultiC is
            ' not resized here and must already hold index 3.
            If KindGravC > 0 Then
                A1.ReadLine()    'コメント行
                inpstr1 = A1.ReadLine.Split(",")
                For k = 1 To 3
                    GravMultiC(k) = CSng(inpstr1(k - 1))
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Fills the same shared arrays from a 20-node solid-model file. Its count block has a
    ''' different order and adds surface restraints and loads at arbitrary points. Most sections
    ''' have two comment lines instead of one.
    ''' </summary>
    Public Sub DfileFEM3DInpU(fxx As String)
        Dim i, j, k, n, ii, iC As Integer
        Using A1 As StreamReader = New StreamReader(fxx)
            Dim inpstr1() As String
            inpstr1 = A1.ReadLine().Split(",")
            If inpstr1(0) <> "プログラム名" Then
                MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
                A1.Close()
                Exit Sub
            End If
            If inpstr1(1) <> "FEM3D" Then
                MsgBox("データファイルが違います！", , "データエラー")
                A1.Close()
                Exit Sub
            End If
            inpstr1 = A1.ReadLine.Split(",")    ' 四面体要素対応
            ' A positive tetrahedral flag ends the whole application through End, not just this
            ' routine.
            If CInt(inpstr1(1)) > 0 Then
                MsgBox("四面体要素には対応していません！", , "データエラー")
                End
            End If
            ' データの保存
            Title = A1.ReadLine
            inpstr1 = A1.ReadLine.Split(",")
            NpointC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NelemC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NmatC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NboundPC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NboundSC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NforceC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NforceAC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NsurfC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            NspringC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            KindGravC = CInt(inpstr1(1))        'データの保存
            ' A positive flag on this line means two extra lines follow, and they are skipped.
            inpstr1 = A1.ReadLine.Split(",")
            If CInt(inpstr1(1)) > 0 Then
                A1.ReadLine()
                A1.ReadLine()
            End If
            inpstr1 = A1.ReadLine.Split(",")
            Ngaus = CInt(inpstr1(1)) '　ガウスNgaus
            ' Two count lines are read into iC; the second overwrites the first.
            inpstr1 = A1.ReadLine.Split(",")
            iC = CInt(inpstr1(1))
            inpstr1 = A1.ReadLine.Split(",")
            iC = CInt(inpstr1(1))

            '   境界条件の種類
            NdimC = 6       'ＸＹＺ方向移動・回転
            MpropC = 14     '　材料データの成分数

            ' Sizes match the bar reader, so later code sees the same array shapes for both model
            ' types.
            ReDim KindEC(NelemC)
            ReDim NNelemC(NelemC, 20)
            ReDim NumMatC(NelemC)

            ReDim CosYBar(NelemC, 3)
            ReDim AngleYBarC(NelemC)
            ReDim Xdata(NpointC)
            ReDim Ydata(NpointC)
            ReDim Zdata(NpointC)

            ReDim DataMatC(NmatC, 14)

            ReDim NrestPC(NboundPC)
            ReDim JdirectPC(NboundPC, 6)
            ReDim VdirectPC(NboundPC, 6)

            ReDim KBsurfC(NboundSC, 2)
            ReDim JdirectSC(NboundSC, 3)
            ReDim VdirectSC(NboundSC, 3)

            ReDim KPforceC(NforceC)
            ReDim ForceC(NforceC, 6)

            ReDim ForceAC(NforceAC, 3)
            ReDim XFA(NforceAC)
            ReDim YFA(NforceAC)
            ReDim ZFA(NforceAC)

            ReDim KPsurfC(NsurfC, 2)
            ReDim PsurfC(NsurfC, 3)

            ReDim KPspringC(NspringC, 2)
            ReDim CspringC(NspringC, 3)
            ReDim FspringC(NspringC, 3)
            A1.ReadLine()    'コメント行

            'Elements 
            A1.ReadLine()    'コメント行
            ' Each element spans two lines: material in field 1 and nodes 1–10 in fields 2–11,
            ' then nodes 11–20 in fields 0–9 of an unlabelled line; the kind is set to 0.
            For i = 1 To NelemC
                KindEC(i) = 0               ' 6面体要素の場合、要素タイプが０
                inpstr1 = A1.ReadLine.Split(",")
                NumMatC(i) = CInt(inpstr1(1))
                For k = 1 To 10
                    NNelemC(i, k) = CInt(inpstr1(k + 1))
                Next
                inpstr1 = A1.ReadLine.Split(",")
                For k = 11 To 20
                    NNelemC(i, k) = CInt(inpstr1(k - 11))
                Next
            Next
            A1.ReadLine()    'コメント行
            A1.ReadLine()    'コメント行

            For j = 1 To NpointC                    '　節点座標 Node Coordinates
                inpstr1 = A1.ReadLine.Split(",")
                Xdata(j) = CSng(inpstr1(1))         'デバッグモード
                Ydata(j) = CSng(inpstr1(2))         '変数add watchで　Ctrlキー押して、inpstr1()を押すと観れる。
                Zdata(j) = CSng(inpstr1(3))
            Next
            A1.ReadLine()    'コメント行
            A1.ReadLine()    'コメント行
            ' Only constants 1–3 are read per material; columns 4–14 stay zero from the ReDim.
            For j = 1 To NmatC          '　表3-6　材料定数表
                inpstr1 = A1.ReadLine.Split(",")
                For i = 1 To 3
                    DataMatC(j, i) = CSng(inpstr1(i))
                Next
            Next
            If NboundPC > 0 Then
                A1.ReadLine()    'コメント行
                A1.ReadLine()    'コメント行

                ' Point restraints use only the three translational components: the node is in
                ' field 1, pairs start at field 2.
                For j = 1 To NboundPC
                    inpstr1 = A1.ReadLine.Split(",")
                    NrestPC(j) = CInt(inpstr1(1))
                    For k = 1 To 3  '　JdirectPC(n, k) =
                        ii = k * 2
                        JdirectPC(j, k) = CInt(inpstr1(ii))
                        VdirectPC(j, k) = CSng(inpstr1(ii + 1))
                    Next
                Next
            End If
            If NboundSC > 0 Then
                A1.ReadLine()    'コメント行
                A1.ReadLine()    'コメント行
                ' Surface restraints hold two identifiers in fields 1–2, then flag/value pairs
                ' shifted by one: k=1 reads fields 3,4.
                For j = 1 To NboundSC
                    inpstr1 = A1.ReadLine.Split(",")
                    KBsurfC(j, 1) = CInt(inpstr1(1))
                    KBsurfC(j, 2) = CInt(inpstr1(2))
                    For k = 1 To 3  '　JdirectSC(n, k) =
                        ii = k * 2
                        JdirectSC(j, k) = CInt(inpstr1(ii + 1))
                        VdirectSC(j, k) = CSng(inpstr1(ii + 2))
                    Next
                Next
            End If

            If NforceC > 0 Then         '　表3-7　荷重データ（集中荷重） Force Data
                A1.ReadLine()    'コメント行
                A1.ReadLine()    'コメント行
                ' Only three force components are read, whatever the component count.
                For j = 1 To NforceC
                    inpstr1 = A1.ReadLine.Split(",")
                    KPforceC(j) = CInt(inpstr1(1))  '　荷重を載荷する節点番号j
                    For k = 1 To 3
                        ForceC(j, k) = CSng(inpstr1(k + 1)) '　節点荷重値
                    Next
                Next
            End If

            ' This section has one comment line, not two. Each line gives a load point's
            ' coordinates in fields 1–3 and its components in fields 4–6.
            If NforceAC > 0 Then    ' 中間節点荷重
                A1.ReadLine()
                For j = 1 To NforceAC
                    inpstr1 = A1.ReadLine.Split(",")
                    XFA(j) = CSng(inpstr1(1))
                    YFA(j) = CSng(inpstr1(2))
                    ZFA(j) = CSng(inpstr1(3))
                    For k = 1 To 3
                        ForceAC(j, k) = CSng(inpstr1(k + 3)) '　節点荷重値
                    Next
                Next
            End If

            '分布面　face load 
            If NsurfC > 0 Then
                A1.ReadLine()    'コメント行
                A1.ReadLine()    'コメント行
                ' A surface load stores two identifiers and a single value in field 3; PsurfC
                ' columns 2–3 stay zero.
                For j = 1 To NsurfC
                    inpstr1 = A1.ReadLine.Split(",")
                    KPsurfC(j, 1) = CInt(inpstr1(1))
                    KPsurfC(j, 2) = CInt(inpstr1(2))
                    PsurfC(j, 1) = CSng(inpstr1(3))
                Next
            End If

            'Spring Support
            If NspringC > 0 Then                       '１つの節点にバネが付く場合
                A1.ReadLine()    'コメント行
                A1.ReadLine()    'コメント行
                For n = 1 To NspringC
                    inpstr1 = A1.ReadLine.Split(",")
                    KPspringC(n, 1) = CInt(inpstr1(1))
                    KPspringC(n, 2) = CInt(inpstr1(2))
                    For k = 1 To 3
                        ii = k * 2
                        CspringC(n, k) = CSng(inpstr1(ii + 1))
                        FspringC(n, k) = CSng(inpstr1(ii + 2))
                    Next
                Next
            End If

            ' Gravity is read as in the bar reader but after two comment lines; values come from
            ' fields 0–2 into an array not resized here.
            If KindGravC > 0 Then
                A1.ReadLine()    'コメント行
                A1.ReadLine()    'コメント行
                inpstr1 = A1.ReadLine.Split(",")
                For k = 1 To 3
                    GravMultiC(k) = CSng(inpstr1(k - 1))
                Next
            End If
        End Using
    End Sub
End Module
