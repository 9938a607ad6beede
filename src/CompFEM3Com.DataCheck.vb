' Checks the finite-element model held in module-level arrays and counters (node coordinates,
' element connectivity, materials, restraints, loads, springs and gravity) before it is used, and
' also runs two file-level checks. DataCheck walks the data in a fixed order and adds numbered
' messages to a ten-slot list. When the tenth error is stored, the list is shown through ErrorDisp
' with mode 1 and the routine stops at once; a shorter list is shown with mode 0 at the end.
' DataStoreCheck asks whether unsaved changes may be dropped. DfileInfU reads the header lines of
' a data file to decide whether it is a file this module accepts, and it is the only user of
' StreamReader from System.IO.
Imports System.IO

Partial Module CompFEM3Com
    'Common variables for "CompFEM3D"

#Region "データチェック"

    ''' <summary>
    ''' kdisp = 1 makes a clean run show a confirmation box; any other value stays silent when no
    ''' error is found. num returns the number of errors recorded, at most 10, because the routine
    ''' exits as soon as the tenth is stored.
    ''' </summary>
    Sub DataCheck(ByVal kdisp As Integer, ByRef num As Integer)
        Dim herr() As String
        Dim herr1, herr2, hmsg As String
        Dim j, k, l, m, klast As Integer
        Dim kdir() As Integer
        Dim kindel() As Integer
        Dim ns2, matno, nodeno1, nodeno2, kind As Integer
        Dim dd, dx, dy, dz As Single
        Dim sv As String

        ' Slots 1 to 10 are used and slot 0 stays empty. The first four checks can add at most
        ' four messages, and every later store exits when num reaches 10, so the index stays
        ' within the array.
        ReDim herr(10)
        herr2 = "になっています！"
        hmsg = ""
        num = 0

        ' At least 20 nodes are required, which matches the node count used below for a single
        ' kind 0 element.
        If NpointC < 20 Then
            num = num + 1
            ' Str puts a leading space before a non-negative number, so LTrim gives "Error1"
            ' rather than "Error 1"; the numbers inside the message text keep Str's space.
            herr1 = "Error" + LTrim(Str(num))
            herr(num) = herr1 + "  節点数が不足です！"
        End If
        If NelemC < 1 Then
            num = num + 1
            herr1 = "Error" + LTrim(Str(num))
            herr(num) = herr1 + "  要素数が" + Str(NelemC) + herr2
        End If
        If NmatC < 1 Then
            num = num + 1
            herr1 = "Error" + LTrim(Str(num))
            herr(num) = herr1 + "  材料データ数が" + Str(NmatC) + herr2
        End If

        '境界条件のが1つ以上あるかを確認する。
        If NboundPC < 1 And NboundSC < 1 Then
            num = num + 1
            herr1 = "Error" + LTrim(Str(num))
            herr(num) = herr1 + "  節点や面が拘束されていません！"
        End If

        '材料データのチェック
        For j = 1 To NelemC
            ' Element kind 0 is the 20-node second-order hexahedron and uses 20 connectivity
            ' entries; any other kind is checked as a two-node element. klast becomes 6 once any
            ' kind 0 element is seen, and it is later the upper bound for face numbers in surface
            ' restraints and surface loads.
            If KindEC(j) = 0 Then
                klast = 6
                ns2 = 20
            Else
                ns2 = 2
            End If
            matno = NumMatC(j)
            ' Material numbers index DataMatC, so they must lie in 1..NmatC.
            If matno < 1 Or matno > NmatC Then
                num = num + 1
                herr1 = "Error" + LTrim(Str(num))
                herr1 = herr1 + "  要素番号" + Str(j) + "で"
                herr(num) = herr1 + " 材料番号が" + Str(matno) + herr2
                If num = 10 Then
                    ErrorDisp(1, num, herr)
                    Exit Sub
                End If
            End If
            For k = 1 To ns2
                nodeno1 = NNelemC(j, k)
                If nodeno1 < 1 Or nodeno1 > NpointC Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  要素番号" + Str(j) + "の"
                    herr(num) = herr1 + " 節点番号" + Str(nodeno1) + "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If

                ' Each node is compared with every later node of the same element, so one error is
                ' reported per matching pair. For example, a node that appears three times in one
                ' element gives three errors, for the pairs (1st,2nd), (1st,3rd) and (2nd,3rd).
                If k < ns2 Then
                    For l = k + 1 To ns2
                        nodeno2 = NNelemC(j, l)
                        If nodeno1 = nodeno2 Then
                            num = num + 1
                            herr1 = "Error" + LTrim(Str(num))
                            herr1 = herr1 + "  要素番号" + Str(j) + "で"
                            herr(num) = herr1 + " ２つの節点番号が" + Str(nodeno1) + herr2
                            If num = 10 Then
                                ErrorDisp(1, num, herr)
                                Exit Sub
                            End If

                        End If
                    Next l
                End If
            Next k
        Next j

        '節点同士が重なっていないかを確認
        For j = 1 To NpointC - 1
            ' Every pair of nodes is compared, about NpointC²/2 comparisons. Coordinates must
            ' match exactly as Single values, so nodes that are merely very close are not
            ' reported.
            For k = j + 1 To NpointC
                dx = Xdata(j) - Xdata(k)
                dy = Ydata(j) - Ydata(k)
                dz = Zdata(j) - Zdata(k)
                If dx = 0 And dy = 0 And dz = 0 Then
                    num = num + 1
                    herr1 = "Error" & LTrim(Str(num))
                    herr1 = herr1 + "  節点番号" & Str(j) & "、" & Str(k) & "が"
                    herr(num) = herr1 + " 同じ座標位置" & herr2
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
            Next k
        Next j

        '未使用節点をチェック
        ReDim kindel(NpointC)
        ' kindel(n) becomes 1 for every node that some element references. Out-of-range numbers,
        ' already reported above, are skipped so they cannot index past the array.
        For j = 1 To NelemC
            If KindEC(j) = 0 Then
                ns2 = 20
            Else
                ns2 = 2
            End If
            For k = 1 To ns2
                nodeno1 = NNelemC(j, k)
                If nodeno1 >= 1 And nodeno1 <= NpointC Then kindel(nodeno1) = 1
            Next k
        Next j
        ' Each node number that was never marked is reported on its own, so a large block of
        ' unused nodes quickly fills the ten slots.
        For j = 1 To NpointC
            If kindel(j) = 0 Then
                num = num + 1
                herr1 = "Error" + LTrim(Str(num))
                herr(num) = herr1 + "  節点番号" + Str(j) + "が使われていません！"
                If num = 10 Then
                    ErrorDisp(1, num, herr)
                    Exit Sub
                End If

            End If
        Next j

        '6面体２次要素の頂点が頂点か中間節点のみに使われているかチェック
        ReDim kindel(NpointC)
        ' The flags are cleared and refilled with corner use only: in kind 0 elements, positions
        ' 1, 3, 5, 7 and 13, 15, 17, 19 are treated as corners.
        For j = 1 To NelemC
            If KindEC(j) = 0 Then
                For k = 1 To 7 Step 2
                    nodeno1 = NNelemC(j, k)
                    If nodeno1 >= 1 AndAlso nodeno1 <= NpointC AndAlso kindel(nodeno1) = 0 Then
                        kindel(nodeno1) = 1
                    End If
                Next k
                For k = 13 To 19 Step 2
                    nodeno1 = NNelemC(j, k)
                    If nodeno1 >= 1 AndAlso nodeno1 <= NpointC AndAlso kindel(nodeno1) = 0 Then
                        kindel(nodeno1) = 1
                    End If
                Next k
            End If
        Next j
        ' All corners are marked before this pass starts, so a mid-side node is caught even when
        ' the element that uses it as a corner comes later in the list. Mid-side positions here
        ' are 2, 4, 6, 8, 9 to 12, and 14, 16, 18, 20. A node used at several mid-side positions
        ' is reported once per use.
        For j = 1 To NelemC
            If KindEC(j) = 0 Then
                For k = 2 To 8 Step 2
                    nodeno1 = NNelemC(j, k)
                    If nodeno1 >= 1 AndAlso nodeno1 <= NpointC AndAlso kindel(nodeno1) > 0 Then
                        num = num + 1
                        herr1 = "Error" + LTrim(Str(num))
                        herr(num) = herr1 + "  節点番号" + Str(nodeno1) + "が頂点と中間節点に使われています！"
                        If num = 10 Then
                            ErrorDisp(1, num, herr)
                            Exit Sub
                        End If
                    End If
                Next k
                For k = 9 To 12
                    nodeno1 = NNelemC(j, k)
                    If nodeno1 >= 1 AndAlso nodeno1 <= NpointC AndAlso kindel(nodeno1) > 0 Then
                        num = num + 1
                        herr1 = "Error" + LTrim(Str(num))
                        herr(num) = herr1 + "  節点番号" + Str(nodeno1) + "が頂点と中間節点に使われています！"
                        If num = 10 Then
                            ErrorDisp(1, num, herr)
                            Exit Sub
                        End If
                    End If
                Next k
                For k = 14 To 20 Step 2
                    nodeno1 = NNelemC(j, k)
                    If nodeno1 >= 1 AndAlso nodeno1 <= NpointC AndAlso kindel(nodeno1) > 0 Then
                        num = num + 1
                        herr1 = "Error" + LTrim(Str(num))
                        herr(num) = herr1 + "  節点番号" + Str(nodeno1) + "が頂点と中間節点に使われています！"
                        If num = 10 Then
                            ErrorDisp(1, num, herr)
                            Exit Sub
                        End If
                    End If
                Next k
            End If
        Next j

        '材料データエラー
        For j = 1 To NmatC
            ' Column 1 (Young's modulus) must be positive, and column 2 is never tested. Column 3
            ' (specific weight) must be positive only when gravity is switched on by KindGravC >
            ' 0; otherwise kind = 1 skips the report.
            For k = 1 To 3
                dd = DataMatC(j, k)
                If dd <= 0 And k <> 2 Then
                    kind = 0
                    Select Case k
                        Case 1
                            sv = " ヤング率が"
                        Case 3
                            If KindGravC > 0 Then
                                sv = " 比重量が"
                            Else
                                kind = 1
                            End If
                    End Select
                    If kind = 0 Then
                        num = num + 1
                        herr1 = "Error" + LTrim(Str(num))
                        herr1 = herr1 + "  材料番号" + Str(j) + "で"
                        herr(num) = herr1 + sv + Str(dd) + herr2
                        If num = 10 Then
                            ErrorDisp(1, num, herr)
                            Exit Sub
                        End If
                    End If
                End If

            Next k
        Next j

        ' kdir(1..3) records, across all node and surface restraints, whether X, Y and Z are each
        ' restrained at least once. The combined result is checked after both loops.
        ReDim kdir(3)

        '節点拘束のチェック
        If NboundPC > 0 Then
            ' Each node restraint must name an existing node and restrain at least one of its
            ' three directions.
            For j = 1 To NboundPC
                nodeno1 = NrestPC(j)
                If nodeno1 < 1 Or nodeno1 > NpointC Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  節点拘束番号" + Str(j) + "の"
                    herr(num) = herr1 + " 節点番号" + Str(nodeno1) + "は定義されていません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
                kind = 0
                For k = 1 To 3
                    If JdirectPC(j, k) <> 0 Then
                        kind = 1
                        kdir(k) = 1
                    End If
                Next k
                If kind = 0 Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  節点拘束番号" + Str(j) + "で"
                    herr(num) = herr1 + " 拘束がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
            Next j

        End If

        ' Lets pending window messages be processed between the long loops above and the element
        ' preparation below.
        Application.DoEvents()


        ' These run before the surface checks, which read KSelem; a positive KSelem(element, face)
        ' is reported there as an internal face.
        Elem3DPrep()

        InnerCheck2(1, NelemC)

        Application.DoEvents()


        If NboundSC > 0 Then
            '面拘束のチェック
            For j = 1 To NboundSC
                nodeno1 = KBsurfC(j, 1)
                ' nodeno1 holds an element number here, not a node number.
                If nodeno1 < 1 Or nodeno1 > NelemC Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  面拘束番号" + Str(j) + "で"
                    herr(num) = herr1 + " 要素番号が" + Str(nodeno1) + herr2
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
                m = KBsurfC(j, 2)
                ' Face numbers must be in 1..klast. The internal-face test runs only when the face
                ' number is valid.
                If m < 1 Or m > klast Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  面拘束番号" + Str(j) + "で"
                    herr(num) = herr1 + " 面番号が" + Str(m) + herr2
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If

                Else
                    ' The element range is tested again because an out-of-range element was only
                    ' reported above, not skipped.
                    If nodeno1 >= 1 AndAlso nodeno1 <= NelemC AndAlso KSelem(nodeno1, m) > 0 Then
                        num = num + 1
                        herr1 = "Error" + LTrim(Str(num))
                        herr1 = herr1 + "  面拘束番号" + Str(j) + "で"
                        herr(num) = herr1 + " 内部面が指定されています！"
                        If num = 10 Then
                            ErrorDisp(1, num, herr)
                            Exit Sub
                        End If
                    End If
                End If
                kind = 0
                For k = 1 To 3
                    If JdirectSC(j, k) <> 0 Then
                        kind = 1
                        kdir(k) = 1
                    End If
                Next k
                If kind = 0 Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  面拘束番号" + Str(j) + "で"
                    herr(num) = herr1 + " 拘束がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If

            Next j
        End If

        ' m counts the unrestrained directions. With one missing, the first zero flag names it.
        ' With two missing, the single set flag is found and the other two are named; for example,
        ' kdir = (0, 1, 0) gives "X,Z". With three missing, all are named. Only one error is
        ' added, whatever m is.
        kind = 1
        m = 0
        For k = 1 To 3
            If kdir(k) = 0 Then
                kind = 0
                m = m + 1
            End If
        Next k
        If kind = 0 Then
            Select Case m
                Case 1
                    For k = 1 To 3
                        If kdir(k) = 0 Then
                            Select Case k
                                Case 1
                                    hmsg = "X方向が拘束されていません！"
                                Case 2
                                    hmsg = "Y方向が拘束されていません！"
                                Case 3
                                    hmsg = "Z方向の拘束がありません！"
                            End Select
                            Exit For
                        End If
                    Next k

                Case 2
                    For k = 1 To 3
                        If kdir(k) > 0 Then
                            Select Case k
                                Case 1
                                    hmsg = "Y,Z方向が拘束されていません！"
                                Case 2
                                    hmsg = "X,Z方向が拘束されていません！"
                                Case 3
                                    hmsg = "X,Y方向が拘束されていません！"
                            End Select
                            Exit For
                        End If
                    Next k

                Case 3
                    hmsg = "X,Y,Zの全方向が拘束されていません！"
            End Select

            num = num + 1
            herr1 = "Error" + LTrim(Str(num))
            herr(num) = herr1 + "  " + hmsg
            If num = 10 Then
                ErrorDisp(1, num, herr)
                Exit Sub
            End If
        End If


        '節点荷重のチェック
        If NforceC > 0 Then
            For j = 1 To NforceC
                nodeno1 = KPforceC(j)
                ' Node loads must name an existing node and have at least one nonzero X, Y or Z
                ' component; the component loop stops at the first nonzero value.
                If nodeno1 < 1 Or nodeno1 > NpointC Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  荷重節点の番号" + Str(j) + "で"
                    herr(num) = herr1 + " 節点番号が" + Str(nodeno1) + herr2
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
                kind = 0
                For k = 1 To 3
                    dd = ForceC(j, k)
                    If dd <> 0 Then
                        kind = 1
                        Exit For
                    End If
                Next k
                If kind = 0 Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  荷重節点の番号" + Str(j) + "で"
                    herr(num) = herr1 + " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
            Next j
        End If

        '座標位置荷重のチェック
        If NforceAC > 0 Then
            ' Loads given by coordinates have no node number to check, only the nonzero component
            ' test.
            For j = 1 To NforceAC
                kind = 0
                For k = 1 To 3
                    dd = ForceAC(j, k)
                    If dd <> 0 Then
                        kind = 1
                        Exit For
                    End If
                Next k
                If kind = 0 Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  座標位置荷重の荷重番号" + Str(j) + "で"
                    herr(num) = herr1 + " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
            Next j
        End If

        '表面分布荷重のチェック
        If NsurfC > 0 Then
            For j = 1 To NsurfC
                nodeno1 = KPsurfC(j, 1)
                ' nodeno1 again holds an element number, and the face number is read from column
                ' 2.
                If nodeno1 < 1 Or nodeno1 > NelemC Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  表面分布荷重番号" + Str(j) + "で"
                    herr(num) = herr1 + " 要素番号が" + Str(nodeno1) + herr2
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
                m = KPsurfC(j, 2)

                ' The face range and internal-face tests apply only to loads on an existing kind 0
                ' element; loads on other element kinds skip both tests.
                If nodeno1 >= 1 AndAlso nodeno1 <= NelemC AndAlso KindEC(nodeno1) = 0 Then
                    If m < 1 Or m > klast Then
                        num = num + 1
                        herr1 = "Error" + LTrim(Str(num))
                        herr1 = herr1 + "  表面分布荷重番号" + Str(j) + "で"
                        herr(num) = herr1 + " 面番号が" + Str(m) + herr2
                        If num = 10 Then
                            ErrorDisp(1, num, herr)
                            Exit Sub
                        End If
                    Else
                        If KSelem(nodeno1, m) > 0 Then
                            num = num + 1
                            herr1 = "Error" + LTrim(Str(num))
                            herr1 = herr1 + "  表面分布荷重番号" + Str(j) + "で"
                            herr(num) = herr1 + " 内部面が指定されています！"
                            If num = 10 Then
                                ErrorDisp(1, num, herr)
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                ' kdir(1) is reused here as a scratch flag, after the direction summary above has
                ' already read kdir.
                kdir(1) = 0
                For k = 1 To 3
                    dd = PsurfC(j, k)
                    If dd <> 0 Then
                        kdir(1) = kdir(1) + 1
                        Exit For
                    End If
                Next k
                If kdir(1) = 0 Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  表面分布荷重番号" + Str(j) + "で"

                    herr(num) = herr1 + " 荷重がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If
            Next j

        End If

        'バネ支持条件のチェック
        If NspringC > 0 Then
            For j = 1 To NspringC
                ' Position 1 is the supported node and must exist. Position 2 is optional: zero or
                ' a negative value means no second node, while a positive value must be an
                ' existing node different from node 1.
                For k = 1 To 2
                    nodeno1 = KPspringC(j, k)
                    If k = 1 Then
                        'バネを入れる節点
                        If nodeno1 < 1 Or nodeno1 > NpointC Then
                            num = num + 1
                            herr1 = "Error" + LTrim(Str(num))
                            herr1 = herr1 + "  バネ支持No." + Str(j) + "で"
                            herr(num) = herr1 + " 節点番号が" + Str(nodeno1) + herr2
                            If num = 10 Then
                                ErrorDisp(1, num, herr)
                                Exit Sub
                            End If
                        End If
                    Else
                        'バネの2つめの節点
                        If nodeno1 > 0 Then
                            If nodeno1 < 1 Or nodeno1 > NpointC Then
                                num = num + 1
                                herr1 = "Error" + LTrim(Str(num))
                                herr1 = herr1 + "  バネ支持No." + Str(j) + "で"
                                herr(num) = herr1 + " 節点番号2が" + Str(nodeno1) + herr2
                                If num = 10 Then
                                    ErrorDisp(1, num, herr)
                                    Exit Sub
                                End If

                            ElseIf nodeno1 = KPspringC(j, 1) Then
                                num = num + 1
                                herr1 = "Error" + LTrim(Str(num))
                                herr1 = herr1 + "  バネ支持No." + Str(j) + "で"
                                herr(num) = herr1 + " 節点番号1、2共" + Str(nodeno1) + herr2
                                If num = 10 Then
                                    ErrorDisp(1, num, herr)
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next k
                ' At least one of the three spring constants must be nonzero.
                kind = 0
                For k = 1 To 3
                    dd = CspringC(j, k)
                    If dd <> 0 Then
                        kind = 1
                        Exit For
                    End If
                Next k
                If kind = 0 Then
                    num = num + 1
                    herr1 = "Error" + LTrim(Str(num))
                    herr1 = herr1 + "  バネ支持No." + Str(j) + "で"
                    herr(num) = herr1 + " バネ定数がありません！"
                    If num = 10 Then
                        ErrorDisp(1, num, herr)
                        Exit Sub
                    End If
                End If

            Next j
        End If

        '自重データのチェック
        If KindGravC > 0 Then

            ' With gravity switched on, at least one of the X, Y and Z multipliers must be
            ' nonzero.
            kind = 0
            For j = 1 To 3
                dd = GravMultiC(j)
                If dd <> 0 Then
                    kind = 1
                    Exit For
                End If
            Next j
            If kind = 0 Then
                num = num + 1
                herr1 = "Error" + LTrim(Str(num))
                herr(num) = herr1 + "  自重のX,Y,Z軸方向の倍率が設定されていません！"
                If num = 10 Then
                    ErrorDisp(1, num, herr)
                    Exit Sub
                End If
            End If
        End If

        ' Any errors shown here number fewer than ten, because reaching ten already displayed them
        ' with mode 1 and exited. With no errors and kdisp other than 1, nothing is displayed, and
        ' num = 0 is the only result.
        If num = 0 Then
            If kdisp = 1 Then


                hmsg = "データのエラーチェックが終了しました！"

                MsgBox(hmsg, , "データＯＫ")
                Exit Sub
            End If
        Else
            ErrorDisp(0, num, herr)
        End If

    End Sub
    ''' <summary>
    ''' ix returns 0 when KdataChange shows no unsaved changes; otherwise it returns the MsgBox
    ''' answer, vbYes or vbNo. Answering Yes clears KdataChange, so a following call does not ask
    ''' again. Fm is placed in front of the message text.
    ''' </summary>
    Sub DataStoreCheck(ByRef ix As Integer)
        Dim msg As String
        ix = 0
        If KdataChange > 0 Then

            msg = Fm + "ファイルが変更されていますが、保存なしでよいですか？"
            ix = MsgBox(msg, vbYesNo, "データ変更の警告")
            If ix = vbYes Then
                KdataChange = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' kh returns 0, 1 or 2 when the first line names CompFEM3D, FEM3D or Bars3D, and -1 for
    ''' anything else. kind only chooses between the words "base" and "additional" in the error box.
    ''' </summary>
    Sub DfileInfU(ByVal kind As Integer, ByVal fxx As String, ByRef kh As Integer)
        Dim hstr, msg As String
        Dim s() As String
        Dim etype As Integer

        kh = 0
        ' Using closes the reader when the routine ends, also when a read or conversion throws.
        Using fs As New StreamReader(fxx)
            hstr = fs.ReadLine
            ' Fields are comma separated: s(0) is the label and s(1) the value. A comma is
            ' added, so an empty file or a first line without one still has an s(1) and gets kh -1.
            s = (hstr & ",").Split(","c)
            If s(0) = "プログラム名" Then
                If s(1) = "CompFEM3D" Then
                    kh = 0
                ElseIf s(1) = "FEM3D" Then
                    kh = 1
                ElseIf s(1) = "Bars3D" Then
                    kh = 2
                Else
                    kh = -1
                End If

            Else
                kh = -1

            End If

            ' FEM3D files carry an element-type line second. Its label text gives 0 for hexahedra
            ' and 1 for tetrahedra, and any type above 0 rejects the file. If the second line has
            ' another label, the type defaults to 0 and the file is accepted.
            If kh = 1 Then
                hstr = fs.ReadLine
                s = hstr.Split(","c)
                If s(0) = "要素種類（0:六面体、1:四面体）" Then
                    etype = CInt(s(1))
                Else
                    etype = 0
                End If
                If etype > 0 Then
                    kh = -1
                End If

            End If

            ' Only rejected files produce a message box; accepted files return silently with kh
            ' set.
            If kh < 0 Then
                If kind = 0 Then
                    hstr = "ベース"
                Else
                    hstr = "追加"
                End If
                msg = hstr + "データファイルが違います！"
                MsgBox(msg, , "データエラー")
            End If
        End Using
    End Sub
#End Region


End Module
