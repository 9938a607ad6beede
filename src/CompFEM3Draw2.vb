''' <summary>
''' Edits finite-element model data for the item picked with the mouse, all through one DataGrid:
''' element material, node constraints, surface constraints, node loads, surface loads and springs,
''' chosen by KmouseDset 1 to 6. When KDrawDatMod is 0 (single mode), a setCheck routine first
''' gathers the indices of existing records that touch the picked element or surface into Ndata and
''' KDset. The matching Disp routine then lists those records plus one blank add row. Otherwise
''' (bulk mode), a DispS routine shows one row of values to apply to every marked point or side.
''' Button1 writes the grid back through the matching Store or StoreS routine, Button3 runs the bulk
''' delete, and Button2 closes without reading the grid. Each model array this form grows or shrinks
''' is rebuilt by copying to temporaries, redimensioning, copying back, and then compacting out rows
''' marked for removal.
''' </summary>
Public Class CompFEM3Draw2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ndata counts the existing records shown in single mode, and it is also the row index of the
    ''' blank add row in Dtx, because rows 0 to Ndata-1 hold the existing records. KDset(1..Ndata)
    ''' maps each of those rows to its record index in the model arrays; element 0 is never used.
    ''' The setCheck routines fill both, and the Disp and Store routines of the same kind read them.
    ''' </summary>
    Dim Ndata As Integer, KDset() As Integer
    ''' <summary>
    ''' Table bound to DataGrid1. Every display routine replaces it, and every store routine reads
    ''' the user's edits back by row and column position, so each Disp and Store pair must agree on
    ''' column layout.
    ''' </summary>
    Dim Dtx As New DataTable

    ''' <summary>
    ''' Builds the single-mode node-constraint table in 14 columns: column 0 is the record index and
    ''' column 1 the node number. Each of the six directions then has a flag column at 2*Kdir and a
    ''' value column at 2*Kdir+1, so Kdir 1 uses columns 2 and 3 and Kdir 6 uses columns 12 and 13.
    ''' BsetCheck must run first so Ndata and KDset are current.
    ''' </summary>
    Private Sub BDatDisp() '節点拘束データ一括表示
        Dim Kdir As Integer, name As String, name2 As String
        Dim Nd As Integer, id As Integer, ix As Integer
        '
        Dim Ddt As New DataTable
        '
        name = "" : name2 = ""
        Label1.Text = "拘束節点データの入力"
        Label2.Text = "［拘束区分］0:自由   1:固定（強制変位も可）"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        '
        Ddt.MinimumCapacity = Ndata + 1
        Ddt.Columns.Add("拘束番号", GetType(String))
        Ddt.Columns.Add("節点番号", GetType(String))
        ' Each direction adds its flag column and then its value column. BDatDispS uses the same
        ' names in the same order but starts at column 0, because it has no index or node column.
        For Kdir = 1 To 6
            Select Case Kdir
                Case 1
                    name = "X拘束" : name2 = "δX"
                Case 2
                    name = "Y拘束" : name2 = "δY"
                Case 3
                    name = "Z拘束" : name2 = "δZ"
                Case 4
                    name = "θx拘束" : name2 = "θx(ﾗｼﾞｱﾝ)"
                Case 5
                    name = "θy拘束" : name2 = "θy(ﾗｼﾞｱﾝ)"
                Case 6
                    name = "θz拘束" : name2 = "θz(ﾗｼﾞｱﾝ)"
            End Select
            Ddt.Columns.Add(name, GetType(String))
            Ddt.Columns.Add(name2, GetType(String))
        Next Kdir
        If Ndata > 0 Then
            For ix = 1 To Ndata
                Dim dtr As DataRow = Ddt.NewRow
                ' Row ix-1 shows record KDset(ix), and BDatStore uses the same mapping to write
                ' back. Str puts a leading space before non-negative numbers; Val on the store
                ' side skips it.
                Nd = KDset(ix)
                dtr(0) = Str(Nd)
                dtr(1) = Str(NrestPC(Nd))
                For Kdir = 1 To 6
                    ' id = 2*Kdir puts the flags in the even columns 2 to 12, each followed by its
                    ' value.
                    id = 2 * Kdir : dtr(id) = Str(JdirectPC(Nd, Kdir))
                    dtr(id + 1) = Str(VdirectPC(Nd, Kdir))
                Next Kdir
                Ddt.Rows.Add(dtr)
            Next ix
        End If
        ''追加設定節点行になる
        '追加設定行
        Dim dtrx As DataRow = Ddt.NewRow
        ' The add row is labelled with the next record index, NboundPC+1. Its node column starts
        ' at 0, and BDatStore appends a record only if the user types a positive node there.
        Nd = NboundPC + 1
        dtrx(0) = Str(Nd)
        dtrx(1) = Str(0)
        ' Columns 2 to 13 cover all six flag and value pairs of the add row.
        For Kdir = 2 To 13
            dtrx(Kdir) = Str(0)
        Next

        Ddt.Rows.Add(dtrx)

        Dtx = Ddt
        DataGrid1.DataSource = Dtx

    End Sub
    ''' <summary>
    ''' Builds the bulk constraint table: one row of zeros holding six flag/value pairs at columns
    ''' 2*(Kdir-1) and 2*(Kdir-1)+1, 12 columns in all. BDatStoreS reads all six pairs. BSDatStoreS,
    ''' which Load also pairs with this table, reads only the first three pairs, in columns 0 to 5.
    ''' </summary>
    Private Sub BDatDispS() '節点拘束状態の表示
        Dim Kdir As Integer, name As String, name2 As String
        '
        Dim Ddt As New DataTable
        '
        name = "" : name2 = ""
        Label2.Text = "［拘束区分］0:自由   1:固定（強制変位も可）"
        ' No delete hint is shown here, because bulk deletion goes through Button3.
        Label3.Text = "" : Label4.Visible = False

        Ddt.MinimumCapacity = 1
        For Kdir = 1 To 6
            Select Case Kdir
                Case 1
                    name = "X拘束" : name2 = "δX"
                Case 2
                    name = "Y拘束" : name2 = "δY"
                Case 3
                    name = "Z拘束" : name2 = "δZ"
                Case 4
                    name = "θx拘束" : name2 = "θx(ﾗｼﾞｱﾝ)"
                Case 5
                    name = "θy拘束" : name2 = "θy(ﾗｼﾞｱﾝ)"
                Case 6
                    name = "θz拘束" : name2 = "θz(ﾗｼﾞｱﾝ)"
            End Select
            Ddt.Columns.Add(name, GetType(String))
            Ddt.Columns.Add(name2, GetType(String))
        Next Kdir
        Dim dtr As DataRow = Ddt.NewRow
        For Kdir = 1 To 12
            dtr(Kdir - 1) = Str(0)
        Next
        Ddt.Rows.Add(dtr)
        Dtx = Ddt
        DataGrid1.DataSource = Dtx
    End Sub
    ''' <summary>
    ''' Writes the single-mode constraint table back in three steps. It edits records
    ''' KDset(1..Ndata) in place from rows 0..Ndata-1, then appends the add row (row Ndata) as a new
    ''' record if its node is positive. Finally it removes every record whose node number is
    ''' negative, which is how a -1 typed in a node cell deletes that record. The flag and value for
    ''' direction kd come from columns 2*kd and 2*kd+1.
    ''' </summary>
    Private Sub BDatStore() '節点拘束データ一括格納
        Dim ib As Integer, in2 As Integer, kx As Integer, kcase As Integer
        Dim ix As Integer, kd As Integer
        Dim Nd As Integer
        Dim nrX() As Integer, jdX(,) As Integer, vdX(,) As Single
        '
        If Ndata > 0 Then '拘束節点データの修正
            For ix = 1 To Ndata
                ib = ix - 1 : Nd = KDset(ix)
                ' Val turns text it cannot read as a number into 0, so a cleared node cell stores
                ' node 0. Such a record is kept here, because only negative nodes are removed
                ' below.
                NrestPC(Nd) = Val(Dtx.Rows(ib)(1))
                For kd = 1 To 6
                    kx = 2 * kd
                    JdirectPC(Nd, kd) = Val(Dtx.Rows(ib)(kx))
                    VdirectPC(Nd, kd) = Val(Dtx.Rows(ib)(kx + 1))
                Next kd
            Next ix
        End If

        ''追加設定節点行になる
        Nd = Val(Dtx.Rows(Ndata)(1))
        ' Nd is column 1 of the add row at index Ndata. A value of 0 or a negative value leaves
        ' the record count unchanged.
        If Nd > 0 Then
            ' ReDim without Preserve clears the arrays, so the old records are copied into nrX,
            ' jdX and vdX and restored after the resize. Example: with NboundPC=5 and node 12
            ' typed in the add row, in2 is 6, records 1 to 5 are copied back, and record 6 gets
            ' node 12 with the pairs from columns 2 to 13.
            ReDim nrX(NboundPC), jdX(NboundPC, 6), vdX(NboundPC, 6)
            For ix = 1 To NboundPC
                nrX(ix) = NrestPC(ix)
                For kd = 1 To 6
                    jdX(ix, kd) = JdirectPC(ix, kd) : vdX(ix, kd) = VdirectPC(ix, kd)
                Next kd
            Next ix
            in2 = NboundPC + 1 '追加モード
            ReDim NrestPC(in2), JdirectPC(in2, 6), VdirectPC(in2, 6)

            For ix = 1 To NboundPC
                NrestPC(ix) = nrX(ix)
                For kd = 1 To 6
                    JdirectPC(ix, kd) = jdX(ix, kd) : VdirectPC(ix, kd) = vdX(ix, kd)
                Next kd
            Next ix
            '追加データ
            NrestPC(in2) = Nd
            For kd = 1 To 6
                kx = 2 * kd
                JdirectPC(in2, kd) = Val(Dtx.Rows(Ndata)(kx))
                VdirectPC(in2, kd) = Val(Dtx.Rows(Ndata)(kx + 1))
            Next kd
            ' NboundPb is set to the same value as NboundPC after every change this form makes to
            ' the constraint count.
            NboundPC = in2 : NboundPb = in2
        End If

        ' Counts records whose node is not negative. A count smaller than NboundPC means at least
        ' one row was marked with -1.
        kcase = 0
        For ix = 1 To NboundPC
            If NrestPC(ix) >= 0 Then kcase += 1
        Next
        If kcase < NboundPC Then
            Dim nrx2(), jd2(,) As Integer, vd2(,) As Single
            ' Copies to temporaries, then writes the surviving records back from index 1 in their
            ' original order. The arrays keep their size and only NboundPC shrinks. Example: nodes
            ' 4, -1, 7, 9 give kcase=3 and records 4, 7, 9.
            ReDim nrx2(NboundPC) : ReDim jd2(NboundPC, 6) : ReDim vd2(NboundPC, 6)
            For ix = 1 To NboundPC
                nrx2(ix) = NrestPC(ix)
                For kd = 1 To 6
                    jd2(ix, kd) = JdirectPC(ix, kd) : vd2(ix, kd) = VdirectPC(ix, kd)
                Next
            Next ix
            kcase = 0
            For ix = 1 To NboundPC
                If nrx2(ix) >= 0 Then
                    kcase += 1 : NrestPC(kcase) = nrx2(ix)
                    For kd = 1 To 6
                        JdirectPC(kcase, kd) = jd2(ix, kd) : VdirectPC(kcase, kd) = vd2(ix, kd)
                    Next
                End If
            Next
            NboundPC = kcase : NboundPb = kcase
        End If

    End Sub
    ''' <summary>
    ''' Bulk mode for node constraints. Kind 0 appends one record per point with KAppPoint &gt; 0,
    ''' all sharing the six flag/value pairs read from row 0, and then calls BDatDupCheck. Any other
    ''' kind removes every record whose node has KAppPoint &gt; 0.
    ''' </summary>
    Private Sub BDatStoreS(ByVal kind As Integer) '節点拘束データの一括格納/削除
        Dim ix As Integer, i2 As Integer, kx As Integer, kd As Integer
        Dim kset As Integer
        Dim Kdir As Integer, nkd(6) As Integer, valueN(6) As Single
        Dim nrX() As Integer, jdX(,) As Integer, vdX(,) As Single
        '
        If kind = 0 Then '登録
            For Kdir = 1 To 6
                kx = 2 * (Kdir - 1)
                nkd(Kdir) = Val(Dtx.Rows(0)(kx))
                valueN(Kdir) = Val(Dtx.Rows(0)(kx + 1))
            Next Kdir
            '
            kd = NboundPC
            ' This first pass only sizes the arrays: kd ends as NboundPC plus the number of marked
            ' points. Example: 4 records and 3 marked points give kd=7.
            For ix = 1 To NpointC
                If KAppPoint(ix) > 0 Then kd += 1
            Next
            ' The records are copied out and back because the ReDim to the new size kd clears the
            ' arrays.
            ReDim nrX(NboundPC), jdX(NboundPC, 6), vdX(NboundPC, 6)
            '
            For ix = 1 To NboundPC
                nrX(ix) = NrestPC(ix)
                For Kdir = 1 To 6
                    jdX(ix, Kdir) = JdirectPC(ix, Kdir) : vdX(ix, Kdir) = VdirectPC(ix, Kdir)
                Next Kdir
            Next
            ReDim NrestPC(kd), JdirectPC(kd, 6), VdirectPC(kd, 6)
            For ix = 1 To NboundPC
                NrestPC(ix) = nrX(ix)
                For Kdir = 1 To 6
                    JdirectPC(ix, Kdir) = jdX(ix, Kdir) : VdirectPC(ix, Kdir) = vdX(ix, Kdir)
                Next Kdir
            Next
            ' The second pass appends in point order, so the new records take indices NboundPC+1
            ' through kd.
            kd = NboundPC
            For ix = 1 To NpointC
                If KAppPoint(ix) > 0 Then
                    kd += 1
                    NrestPC(kd) = ix
                    For Kdir = 1 To 6
                        JdirectPC(kd, Kdir) = nkd(Kdir)
                        VdirectPC(kd, Kdir) = valueN(Kdir)
                    Next Kdir
                End If
            Next
            ' The counts include the appended records before BDatDupCheck is called. The kset it
            ' receives is not read afterwards.
            NboundPC = kd : NboundPb = kd
            '重複消去のチェック
            Call BDatDupCheck(kset)
            ' Exit Sub keeps registration from falling through into the delete code below.
            Exit Sub
        End If
        '
        ''消去
        For ix = 1 To NpointC
            ' Deletion marks a record by setting its node to 0. Every record on a marked node is
            ' cleared, not just the first one.
            If KAppPoint(ix) > 0 Then
                For i2 = 1 To NboundPC
                    If ix = NrestPC(i2) Then NrestPC(i2) = 0
                Next
            End If
        Next
        ' Compacts in place, keeping nodes above 0. Because kd never passes ix, each forward copy
        ' reads a row before that row can be overwritten. Records already holding 0 or a negative
        ' node are dropped as well. Example: nodes 7, 9, 7 with point 7 marked become 0, 9, 0 and
        ' then a single record, 9.
        kd = 0
        For ix = 1 To NboundPC
            If NrestPC(ix) > 0 Then
                kd += 1 : NrestPC(kd) = NrestPC(ix)
                For Kdir = 1 To 6
                    JdirectPC(kd, Kdir) = JdirectPC(ix, Kdir) : VdirectPC(kd, Kdir) = VdirectPC(ix, Kdir)
                Next
            End If
        Next
        NboundPC = kd : NboundPb = kd
        '

    End Sub
    ''' <summary>
    ''' Finds the constraint records whose node belongs to the picked item, in two passes. The first
    ''' pass counts them into Ndata; the second fills KDset(1..Ndata) with their record indices in
    ''' record order. When KindEC is 0, the candidates are KsurfPoint(1..8) after SurfaceSet is
    ''' called for KmouseElem and KmouseSurf. Otherwise, the candidates are the two nodes
    ''' NNelemC(KmouseElem, 1..2).
    ''' </summary>
    Private Sub BsetCheck() '節点拘束の既設定状態を設定
        Dim ix As Integer, j As Integer, Ndset As Integer

        If KindEC(KmouseElem) = 0 Then
            Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)
            '既設定数のカウント
            Ndset = 0
            If NboundPC > 0 Then
                For ix = 1 To NboundPC
                    For j = 1 To 8
                        ' Exit For stops at the first matching node. A record is therefore counted
                        ' once even if its node appears in more than one candidate slot, which
                        ' keeps the two passes in step.
                        If KsurfPoint(j) = NrestPC(ix) Then
                            Ndset += 1 : Exit For
                        End If
                    Next j
                Next ix
            End If
        Else
            Ndset = 0
            If NboundPC > 0 Then
                For ix = 1 To NboundPC
                    For j = 1 To 2
                        If NNelemC(KmouseElem, j) = NrestPC(ix) Then
                            Ndset += 1 : Exit For
                        End If
                    Next j
                Next ix
            End If
        End If
        '
        Ndata = Ndset
        ' With no match, Ndata is 0 and KDset is left as it was. BDatDisp then loops over nothing
        ' and shows only the add row.
        If Ndata <= 0 Then Exit Sub

        ReDim KDset(Ndata)
        ' The second pass repeats the tests of the first, reusing KsurfPoint from that pass, so it
        ' finds the same Ndata records and fills KDset with no gaps.
        If KindEC(KmouseElem) = 0 Then
            Ndset = 0
            For ix = 1 To NboundPC
                For j = 1 To 8
                    If KsurfPoint(j) = NrestPC(ix) Then
                        Ndset += 1 : KDset(Ndset) = ix : Exit For
                    End If
                Next j
            Next ix
        Else
            Ndset = 0
            If NboundPC > 0 Then
                For ix = 1 To NboundPC
                    For j = 1 To 2
                        If NNelemC(KmouseElem, j) = NrestPC(ix) Then
                            Ndset += 1 : KDset(Ndset) = ix : Exit For
                        End If
                    Next j
                Next ix
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the single-mode surface-constraint table: column 0 is the record index, column 1 the
    ''' element and column 2 the surface. The X, Y and Z flag/value pairs then sit at 2*Kdir+1 and
    ''' 2*Kdir+2, that is, columns 3-4, 5-6 and 7-8. Rows follow KDset from BSsetCheck, which holds
    ''' at most one record.
    ''' </summary>
    Private Sub BSDatDisp() '面拘束データ一括表示
        Dim Kdir As Integer, name As String, name2 As String
        Dim Nd As Integer
        Dim ix As Integer, id As Integer
        '
        Dim Ddt As New DataTable
        '
        name = "" : name2 = ""
        Label1.Text = "拘束面データの入力"
        Label2.Text = "［拘束区分］0：自由   1:固定（強制変位も可）"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True
        '
        Ddt.MinimumCapacity = Ndata + 1
        Ddt.Columns.Add("拘束番号", GetType(String))
        Ddt.Columns.Add("要素番号", GetType(String))
        Ddt.Columns.Add("面番号", GetType(String))
        For Kdir = 1 To 3
            Select Case Kdir
                Case 1
                    name = "X拘束" : name2 = "δX"
                Case 2
                    name = "Y拘束" : name2 = "δY"
                Case 3
                    name = "Z拘束" : name2 = "δZ"
            End Select
            Ddt.Columns.Add(name, GetType(String))
            Ddt.Columns.Add(name2, GetType(String))
        Next Kdir
        If Ndata > 0 Then
            For ix = 1 To Ndata
                Dim dtr As DataRow = Ddt.NewRow
                Nd = KDset(ix)
                dtr(0) = Str(Nd)
                dtr(1) = Str(KBsurfC(Nd, 1))
                dtr(2) = Str(KBsurfC(Nd, 2))

                For Kdir = 1 To 3
                    ' id = 2*Kdir+1 shifts each pair one column right of the node-constraint
                    ' layout to make room for the surface column.
                    id = 2 * Kdir + 1 : dtr(id) = Str(JdirectSC(Nd, Kdir))
                    dtr(id + 1) = Str(VdirectSC(Nd, Kdir))
                Next Kdir
                Ddt.Rows.Add(dtr)
            Next ix
        End If
        ''追加設定行
        Dim dtrx As DataRow = Ddt.NewRow
        Nd = NboundSC + 1  '追加モード

        ' The add row gets 0 in columns 1 to 8. BSDatStore appends it only if the element cell is
        ' changed to a positive number.
        For Kdir = 1 To 8
            dtrx(Kdir) = Str(0)
        Next
        Ddt.Rows.Add(dtrx)

        Dtx = Ddt
        DataGrid1.DataSource = Dtx

    End Sub
    ''' <summary>
    ''' Follows the same three steps as BDatStore for surface constraints. It edits the KDset
    ''' records from rows 0..Ndata-1, appends the add row at index Ndata if its element is positive,
    ''' and drops every record whose element KBsurfC(.,1) is negative. Each record keeps its element
    ''' and surface in KBsurfC(.,1) and KBsurfC(.,2), and its three flag/value pairs come from
    ''' columns 3 to 8.
    ''' </summary>
    Private Sub BSDatStore() '面拘束データ一括格納
        Dim ib As Integer, in2 As Integer, kx As Integer, kcase As Integer
        Dim ix As Integer, kd As Integer, Nd As Integer
        Dim nrX(,) As Integer, jdX(,) As Integer, vdX(,) As Single
        '
        If Ndata > 0 Then
            For ix = 1 To Ndata '拘束面データの修正
                ib = ix - 1 : Nd = KDset(ix)
                KBsurfC(Nd, 1) = Val(Dtx.Rows(ib)(1))
                KBsurfC(Nd, 2) = Val(Dtx.Rows(ib)(2))

                For kd = 1 To 3
                    kx = 2 * kd + 1 : JdirectSC(Nd, kd) = Val(Dtx.Rows(ib)(kx))
                    VdirectSC(Nd, kd) = Val(Dtx.Rows(ib)(kx + 1))
                Next kd
            Next ix
        End If


        ''追加設定行
        Nd = Val(Dtx.Rows(Ndata)(1))
        If Nd > 0 Then
            ' The records are copied out, the arrays are redimensioned one larger, and the records
            ' are copied back, since ReDim clears the arrays. Example: NboundSC=2 with element 15
            ' and surface 3 entered gives record 3 = (15, 3).
            ReDim nrX(NboundSC, 2), jdX(NboundSC, 3), vdX(NboundSC, 3)
            For ix = 1 To NboundSC
                nrX(ix, 1) = KBsurfC(ix, 1) : nrX(ix, 2) = KBsurfC(ix, 2)
                For kd = 1 To 3
                    jdX(ix, kd) = JdirectSC(ix, kd) : vdX(ix, kd) = VdirectSC(ix, kd)
                Next kd
            Next ix
            in2 = NboundSC + 1 '追加モード
            ReDim KBsurfC(in2, 2), JdirectSC(in2, 3), VdirectSC(in2, 3)
            For ix = 1 To NboundSC
                KBsurfC(ix, 1) = nrX(ix, 1) : KBsurfC(ix, 2) = nrX(ix, 2)
                For kd = 1 To 3
                    JdirectSC(ix, kd) = jdX(ix, kd) : VdirectSC(ix, kd) = vdX(ix, kd)
                Next kd
            Next ix
            ''追加データ
            KBsurfC(in2, 1) = Nd : KBsurfC(in2, 2) = Val(Dtx.Rows(Ndata)(2))
            For kd = 1 To 3
                kx = 2 * kd + 1
                JdirectSC(in2, kd) = Val(Dtx.Rows(Ndata)(kx))
                VdirectSC(in2, kd) = Val(Dtx.Rows(Ndata)(kx + 1))
            Next kd
            NboundSC = in2 : NboundSb = in2
        End If

        ' Records with a negative element are the ones the user marked with -1. The surviving
        ' records move to the front in their original order, and the arrays keep their size.
        kcase = 0
        For ix = 1 To NboundSC
            If KBsurfC(ix, 1) >= 0 Then kcase += 1
        Next
        If kcase < NboundSC Then
            Dim Kbs2(,), jd2(,) As Integer, vd2(,) As Single
            ReDim Kbs2(NboundSC, 2) : ReDim jd2(NboundSC, 3) : ReDim vd2(NboundSC, 3)
            For ix = 1 To NboundSC
                Kbs2(ix, 1) = KBsurfC(ix, 1) : Kbs2(ix, 2) = KBsurfC(ix, 2)
                For kd = 1 To 3
                    jd2(ix, kd) = JdirectSC(ix, kd) : vd2(ix, kd) = VdirectSC(ix, kd)
                Next
            Next ix
            kcase = 0
            For ix = 1 To NboundSC
                If Kbs2(ix, 1) >= 0 Then
                    kcase += 1 : KBsurfC(kcase, 1) = Kbs2(ix, 1) : KBsurfC(kcase, 2) = Kbs2(ix, 2)
                    For kd = 1 To 3
                        JdirectSC(kcase, kd) = jd2(ix, kd) : VdirectSC(kcase, kd) = vd2(ix, kd)
                    Next
                End If
            Next
            NboundSC = kcase : NboundSb = kcase
        End If

    End Sub
    ''' <summary>
    ''' Bulk mode for surface constraints. Kind 0 appends one (element, side) record for each
    ''' KAppSide &gt; 0 over sides 1 to 6, using the flag/value pairs from row 0, and then calls
    ''' BSDatDupCheck. Any other kind zeroes the element of every record whose element and side pair
    ''' is marked, then compacts the rest.
    ''' </summary>
    Private Sub BSDatStoreS(ByVal kind As Integer) '面拘束データの一括登録/削除
        Dim ix As Integer, kx As Integer, ie As Integer, kd As Integer, kb As Integer, ib As Integer
        Dim Ke As Integer, Ks As Integer, Ksx As Integer, kset As Integer
        Dim Kdir As Integer, nkd(3) As Integer, value(3) As Single
        Dim kbs2(,), jd2(,) As Integer, vd2(,) As Single
        '
        If kind = 0 Then '登録
            For Kdir = 1 To 3 '拘束データの取り込み
                ' kx = 2*(Kdir-1) reads the X, Y and Z pairs from columns 0-1, 2-3 and 4-5. Load
                ' shows BDatDispS for this mode, and the first three pairs of that table are X, Y
                ' and Z.
                kx = 2 * (Kdir - 1) : nkd(Kdir) = Val(Dtx.Rows(0)(kx))
                value(Kdir) = Val(Dtx.Rows(0)(kx + 1))
            Next Kdir
            '
            kb = NboundSC
            ' This counting pass sizes the arrays. It checks all six sides of every element,
            ' whatever the element's KindEC.
            For ix = 1 To NelemC
                For kd = 1 To 6
                    If KAppSide(ix, kd) > 0 Then kb += 1
                Next kd
            Next

            ReDim kbs2(NboundSC, 2), jd2(NboundSC, 3), vd2(NboundSC, 3)
            For ix = 1 To NboundSC
                kbs2(ix, 1) = KBsurfC(ix, 1)
                kbs2(ix, 2) = KBsurfC(ix, 2)
                For kd = 1 To 3
                    jd2(ix, kd) = JdirectSC(ix, kd)
                    vd2(ix, kd) = VdirectSC(ix, kd)
                Next kd
            Next
            ReDim KBsurfC(kb, 2), JdirectSC(kb, 3), VdirectSC(kb, 3)
            For ix = 1 To NboundSC
                KBsurfC(ix, 1) = kbs2(ix, 1)
                KBsurfC(ix, 2) = kbs2(ix, 2)
                For kd = 1 To 3
                    JdirectSC(ix, kd) = jd2(ix, kd)
                    VdirectSC(ix, kd) = vd2(ix, kd)
                Next kd
            Next
            kb = NboundSC
            ' Appends in element-then-side order, so records NboundSC+1 through kb are sorted that
            ' way.
            For ie = 1 To NelemC
                For Ks = 1 To 6
                    If KAppSide(ie, Ks) > 0 Then
                        kb += 1
                        KBsurfC(kb, 1) = ie : KBsurfC(kb, 2) = Ks
                        For kd = 1 To 3
                            JdirectSC(kb, kd) = nkd(kd) : VdirectSC(kb, kd) = value(kd)
                        Next kd
                    End If
                Next Ks
            Next ie
            NboundSC = kb : NboundSb = kb
            '重複消去のチェック
            Call BSDatDupCheck(kset)
            Exit Sub
        End If
        ''消去
        For ie = 1 To NelemC
            For Ks = 1 To 6
                If KAppSide(ie, Ks) > 0 Then
                    ' A record is cleared only when both its element and its side match a marked
                    ' side.
                    For ib = 1 To NboundSC
                        Ke = KBsurfC(ib, 1) : Ksx = KBsurfC(ib, 2)
                        If Ke = ie And Ksx = Ks Then KBsurfC(ib, 1) = 0 '消去用のフラグを立てる
                    Next
                End If
            Next Ks
        Next
        ' Compacts in place, keeping elements above 0, which also drops records whose element was
        ' already 0 or negative. Because kx never passes ib, the forward copies are safe to do in
        ' the same arrays.
        kx = 0
        For ib = 1 To NboundSC
            If KBsurfC(ib, 1) > 0 Then
                kx += 1 : KBsurfC(kx, 1) = KBsurfC(ib, 1) : KBsurfC(kx, 2) = KBsurfC(ib, 2)
                For kd = 1 To 3
                    JdirectSC(kx, kd) = JdirectSC(ib, kd) : VdirectSC(kx, kd) = VdirectSC(ib, kd)
                Next kd
            End If
        Next ib
        NboundSC = kx : NboundSb = kx
    End Sub
    ''' <summary>
    ''' Takes the first surface-constraint record whose element and surface equal KmouseElem and
    ''' KmouseSurf. If found, Ndata becomes 1 and KDset(1) holds its index. Otherwise Ndata is 0 and
    ''' KDset is untouched. A second record for the same pair is never shown.
    ''' </summary>
    Private Sub BSsetCheck() '面拘束既設の設定状況
        Dim ib As Integer, Ndset As Integer, indx As Integer

        Ndset = 0
        If NboundSC > 0 Then
            For ib = 1 To NboundSC
                If KBsurfC(ib, 1) = KmouseElem And KBsurfC(ib, 2) = KmouseSurf Then
                    Ndset = 1 : indx = ib : Exit For
                End If
            Next ib
        End If
        Ndata = Ndset
        If Ndata <= 0 Then Exit Sub
        ReDim KDset(1)
        KDset(1) = indx
    End Sub
    ''' <summary>
    ''' Shows one row for the picked element: column 0 is the element number, column 1 KindEC and
    ''' column 2 NumMatC. A stored material of 0 is shown as 1. EDatStore reads columns 1 and 2
    ''' back, so a 0 material saved unchanged becomes 1.
    ''' </summary>
    Private Sub EDatDisp() '要素既設データの表示
        Dim i As Integer
        Dim strn As String
        Dim Kset As Integer
        Dim KZ As Integer
        '
        Dim Ddt As New DataTable
        strn = ""
        Label1.Text = "要素の材料番号の入力"
        Label2.Text = "" : Label3.Text = "" : Label4.Visible = False

        Ddt.MinimumCapacity = 1
        Ddt.Columns.Add("要素番号", GetType(String))
        Ddt.Columns.Add("種類番号.", GetType(String))
        Ddt.Columns.Add("材料番号", GetType(String))
        Dim dtr As DataRow = Ddt.NewRow
        Kset = KmouseElem
        For i = 0 To 2
            Select Case i
                Case 0
                    strn = Str(Kset)
                Case 1
                    strn = Str(KindEC(Kset))
                Case 2
                    KZ = NumMatC(Kset)
                    If KZ = 0 Then KZ = 1
                    strn = Str(KZ)
            End Select
            dtr(i) = strn
        Next i
        Ddt.Rows.Add(dtr)
        Dtx = Ddt
        DataGrid1.DataSource = Dtx
    End Sub
    ''' <summary>
    ''' Bulk element mode shows a single material column starting at 0. EDatStoreS refuses 0, so the
    ''' user must type a number before saving.
    ''' </summary>
    Private Sub EDatDispS() '要素既設データの表示(一括変更のため表示なし）
        '
        Dim Ddt As New DataTable

        Label1.Text = "要素の材料番号の入力"
        Label2.Text = "" : Label3.Text = "" : Label4.Visible = False

        Ddt.MinimumCapacity = 1

        Ddt.Columns.Add("材料番号", GetType(String))
        Dim dtr As DataRow = Ddt.NewRow
        dtr(0) = Str(0)
        Ddt.Rows.Add(dtr)
        Dtx = Ddt
        DataGrid1.DataSource = Dtx
    End Sub
    ''' <summary>
    ''' Stores kind and material for KmouseElem only, reading columns 1 and 2 of the single row
    ''' EDatDisp builds.
    ''' </summary>
    Private Sub EDatStore() '要素既設データの格納
        Dim ix As Integer

        ix = KmouseElem

        KindEC(ix) = Val(Dtx.Rows(0)(1))
        ' Kinds outside 0 to 4 fall back to 0; for example, 7 and -2 both store 0.
        If KindEC(ix) < 0 Or KindEC(ix) > 4 Then KindEC(ix) = 0
        NumMatC(ix) = Val(Dtx.Rows(0)(2))
        ' A material number above NmatC calls MDatSet2 with the old count and the new number, and
        ' NmatC then takes whatever nmc holds after the call. Example: NmatC=3 and material 5
        ' entered lead to MDatSet2(3, 5), after which NmatC is set from nmc.
        If NumMatC(ix) > NmatC Then 'データを追加する場合
            Dim nmc As Integer
            nmc = NumMatC(ix) : Call MDatSet2(NmatC, nmc) : NmatC = nmc
        End If

    End Sub
    ''' <summary>
    ''' Applies one material number to every element with KdrawElem &gt; 0, then resets KdrawElem
    ''' from KdrawElemOld for all elements. kh returns -1 to Button1_Click when the number is 0, so
    ''' the form stays open.
    ''' </summary>
    Private Sub EDatStoreS(ByRef kh As Integer) '要素既設データの一括格納
        Dim ip As Integer, i As Integer
        Dim NM As Integer
        kh = 0 : ip = 0
        ' EDatDispS builds the one column 材料番号, so the material is read from column 0.
        NM = Val(Dtx.Rows(0)(0))
        ' A 0, which is also what Val gives for text that is not a number, exits before any
        ' NumMatC or KdrawElem entry is changed.
        If NM = 0 Then
            MsgBox("材料番号が間違っています！", , "入力エラー")
            kh = -1 : Exit Sub
        End If
        '
        For i = 1 To NelemC
            If KdrawElem(i) > 0 Then '　一括処理要素
                NumMatC(i) = NM
            End If
            ' The reset runs for every element, marked or not, so the bulk marks are cleared after
            ' one save.
            KdrawElem(i) = KdrawElemOld(i) '　一括処理要素に戻す
        Next i
        ' Grows the materials the same way EDatStore does, once after the loop, using the single
        ' number applied to all elements.
        If NM > NmatC Then 'データを追加する場合
            Dim nmc As Integer
            nmc = NM : Call MDatSet2(NmatC, nmc) : NmatC = nmc
        End If
    End Sub
    ''' <summary>
    ''' Builds the single-mode node-load table: column 0 is the record index, column 1 the node, and
    ''' columns 2 to 7 the six components from ForceC(.,1..6), placed at column Kdir+1. FsetCheck
    ''' fills KDset first.
    ''' </summary>
    Private Sub FDatDisp() '節点荷重データ一括表示
        Dim Kdir As Integer
        Dim Nd As Integer
        Dim ix As Integer

        Dim Ddt As New DataTable
        Label1.Text = "節点荷重ﾃﾞｰﾀの入力"
        Label2.Text = "" : Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。" : Label4.Visible = True

        Ddt.MinimumCapacity = Ndata + 1
        Ddt.Columns.Add("荷重番号", GetType(String))
        Ddt.Columns.Add("節点番号", GetType(String))
        Ddt.Columns.Add("ＦX", GetType(String))
        Ddt.Columns.Add("ＦY", GetType(String))
        Ddt.Columns.Add("ＦZ", GetType(String))
        Ddt.Columns.Add("Ｍx", GetType(String))
        Ddt.Columns.Add("Ｍy", GetType(String))
        Ddt.Columns.Add("Ｍz", GetType(String))
        If Ndata > 0 Then
            For ix = 1 To Ndata
                Dim dtr As DataRow = Ddt.NewRow
                Nd = KDset(ix)
                dtr(0) = Str(Nd)
                dtr(1) = Str(KPforceC(Nd))
                For Kdir = 1 To 6
                    dtr(Kdir + 1) = Str(ForceC(Nd, Kdir))
                Next Kdir
                Ddt.Rows.Add(dtr)
            Next ix
        End If
        ''追加設定行になる
        Dim dtrx As DataRow = Ddt.NewRow
        ' The add row is labelled NforceC+1 and has columns 1 to 7 set to 0. FDatStore appends it
        ' only if its node becomes positive.
        Nd = NforceC + 1
        dtrx(0) = Str(Nd)
        For Kdir = 1 To 7
            dtrx(Kdir) = Str(0)
        Next Kdir
        Ddt.Rows.Add(dtrx)

        Dtx = Ddt
        DataGrid1.DataSource = Dtx

    End Sub
    ''' <summary>
    ''' Bulk node-load table: six force/moment columns 0 to 5 in one row of zeros. FDatStoreS reads
    ''' them at column kdir-1.
    ''' </summary>
    Private Sub FDatDispS() '節点荷重なし
        Dim Kdir As Integer


        Dim Ddt As New DataTable
        Label1.Text = "節点荷重ﾃﾞｰﾀの入力"
        Label2.Text = "" : Label3.Text = "" : Label4.Visible = False

        Ddt.MinimumCapacity = 1
        Ddt.Columns.Add("ＦX", GetType(String))
        Ddt.Columns.Add("ＦY", GetType(String))
        Ddt.Columns.Add("ＦZ", GetType(String))
        Ddt.Columns.Add("Ｍx", GetType(String))
        Ddt.Columns.Add("Ｍy", GetType(String))
        Ddt.Columns.Add("Ｍz", GetType(String))
        Dim dtr As DataRow = Ddt.NewRow
        For Kdir = 1 To 6
            dtr(Kdir - 1) = Str(0)
        Next Kdir
        Ddt.Rows.Add(dtr)
        Dtx = Ddt
        DataGrid1.DataSource = Dtx

    End Sub
    ''' <summary>
    ''' Writes node loads back. Records KDset(1..Ndata) are updated from rows 0..Ndata-1, with the
    ''' node in column 1 and the components in columns 2 to 7. Row Ndata is appended if its node is
    ''' positive, and records whose node KPforceC is negative are removed. Nforceb is always set to
    ''' the same value as NforceC.
    ''' </summary>
    Private Sub FDatStore() '節点荷重のセットを取り込む
        Dim ib As Integer, in2 As Integer, kx As Integer
        Dim ix As Integer, kdir As Integer
        Dim Nd As Integer
        Dim nrX() As Integer, forceX(,) As Single
        '
        If Ndata > 0 Then
            For ix = 1 To Ndata '節点荷重データの修正
                ib = ix - 1 : Nd = KDset(ix)
                KPforceC(Nd) = Val(Dtx.Rows(ib)(1))
                For kdir = 1 To 6
                    ForceC(Nd, kdir) = Val(Dtx.Rows(ib)(kdir + 1))
                Next kdir
            Next ix
        End If

        ''追加設定節点行になる
        Nd = Val(Dtx.Rows(Ndata)(1))
        If Nd > 0 Then
            ' The records are copied out, the arrays are redimensioned to NforceC+1, and the
            ' records are copied back, because ReDim clears them. The new last record then takes
            ' the add row's values.
            ReDim nrX(NforceC), forceX(NforceC, 6)
            For ix = 1 To NforceC
                nrX(ix) = KPforceC(ix)
                For kdir = 1 To 6
                    forceX(ix, kdir) = ForceC(ix, kdir)
                Next
            Next
            in2 = NforceC + 1
            '追加モード
            ReDim KPforceC(in2), ForceC(in2, 6)

            For ix = 1 To NforceC
                KPforceC(ix) = nrX(ix)
                For kdir = 1 To 6
                    ForceC(ix, kdir) = forceX(ix, kdir)
                Next
            Next
            '追加データ
            KPforceC(in2) = Nd
            For kdir = 1 To 6
                ForceC(in2, kdir) = Val(Dtx.Rows(Ndata)(kdir + 1))
            Next
            Nforceb = in2 : NforceC = in2
        End If


        ' Counts the records to keep. Fewer than NforceC means some node was set to -1.
        kx = 0
        For ix = 1 To NforceC
            If KPforceC(ix) >= 0 Then kx += 1
        Next
        If kx < NforceC Then
            Dim lpX() As Integer, frcX(,) As Single

            ' The surviving records are written back from index 1 in order. Example: nodes 3, -1,
            ' 8 become 3, 8 with NforceC=2.
            ReDim lpX(NforceC) : ReDim frcX(NforceC, 6)
            For ix = 1 To NforceC
                lpX(ix) = KPforceC(ix)
                For kdir = 1 To 6
                    frcX(ix, kdir) = ForceC(ix, kdir)
                Next
            Next
            kx = 0
            For ix = 1 To NforceC
                If lpX(ix) >= 0 Then
                    kx += 1 : KPforceC(kx) = lpX(ix)
                    For kdir = 1 To 6
                        ForceC(kx, kdir) = frcX(ix, kdir)
                    Next
                End If
            Next ix
            Nforceb = kx : NforceC = kx
        End If
    End Sub
    ''' <summary>
    ''' Kind 0 appends one record per point with KAppPoint &gt; 0, all with the six components from
    ''' row 0, and then calls FDatDupCheck. Any other kind zeroes the node of every load record on a
    ''' marked point, then compacts out all records whose node is 0 or less.
    ''' </summary>
    Private Sub FDatStoreS(ByVal kind As Integer) '節点荷重のセットの変更
        Dim ix As Integer, i2 As Integer, kx As Integer, ie As Integer, kdir As Integer, ib As Integer
        Dim Kset As Integer
        Dim force(6) As Single
        '
        If kind = 0 Then
            For kdir = 1 To 6
                force(kdir) = Val(Dtx.Rows(0)(kdir - 1))
            Next kdir
            ' This sizing pass sets kx to NforceC plus the number of marked points, which is the
            ' new array size.
            kx = NforceC
            For ix = 1 To NpointC
                If KAppPoint(ix) > 0 Then kx += 1
            Next ix
            Dim nrX() As Integer, frcX(,) As Single
            ReDim nrX(NforceC), frcX(NforceC, 6)
            For ix = 1 To NforceC
                nrX(ix) = KPforceC(ix)
                For i2 = 1 To 6
                    frcX(ix, i2) = ForceC(ix, i2)
                Next i2
            Next ix
            ReDim KPforceC(kx), ForceC(kx, 6)
            For ix = 1 To NforceC
                KPforceC(ix) = nrX(ix)
                For i2 = 1 To 6
                    ForceC(ix, i2) = frcX(ix, i2)
                Next i2
            Next ix
            kx = NforceC
            For ie = 1 To NpointC
                If KAppPoint(ie) > 0 Then
                    kx += 1 : KPforceC(kx) = ie
                    For kdir = 1 To 6
                        ForceC(kx, kdir) = force(kdir)
                    Next kdir
                End If
            Next
            ' The counts are set before FDatDupCheck, so it is called with the appended records
            ' already counted.
            Nforceb = kx : NforceC = kx
            Call FDatDupCheck(Kset)
            Exit Sub
        End If
        ''消去
        For ie = 1 To NpointC
            If KAppPoint(ie) > 0 Then
                For ib = 1 To NforceC
                    If ie = KPforceC(ib) Then KPforceC(ib) = 0
                Next ib
            End If
        Next ie

        ' Compacts in place; kx never passes ix, so each row is read before it can be overwritten.
        kx = 0
        For ix = 1 To NforceC
            If KPforceC(ix) > 0 Then
                kx += 1 : KPforceC(kx) = KPforceC(ix)
                For kdir = 1 To 6
                    ForceC(kx, kdir) = ForceC(ix, kdir)
                Next
            End If
        Next
        Nforceb = kx : NforceC = kx
    End Sub
    ''' <summary>
    ''' Runs the same two-pass search as BsetCheck over the load records. kpt is 8 candidate nodes
    ''' from KsurfPoint when KindEC is 0 (after SurfaceSet), and otherwise the element's 2 nodes
    ''' from NNelemC. The first pass sets Ndata, and the second fills KDset with the matching record
    ''' indices in record order.
    ''' </summary>
    Private Sub FsetCheck() '節点荷重の既設定状態を設定
        Dim ix As Integer, j As Integer, Ndset As Integer, indx As Integer, kpt As Integer

        If KindEC(KmouseElem) = 0 Then
            Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)

            kpt = 8
        Else
            kpt = 2
        End If
        Ndset = 0
        If NforceC > 0 Then
            For ix = 1 To NforceC
                For j = 1 To kpt
                    If KindEC(KmouseElem) = 0 Then
                        indx = KsurfPoint(j)
                    Else
                        indx = NNelemC(KmouseElem, j)
                    End If
                    ' Exit For keeps a record from being counted twice when its node fills more
                    ' than one candidate slot.
                    If indx = KPforceC(ix) Then
                        Ndset += 1 : Exit For
                    End If
                Next j
            Next ix
        End If
        Ndata = Ndset
        If Ndata <= 0 Then Exit Sub

        ' KDset is redimensioned only when at least one record matched, so Ndata and KDset stay
        ' the same size.
        ReDim KDset(Ndata)
        Ndset = 0
        For ix = 1 To NforceC
            For j = 1 To kpt
                If KindEC(KmouseElem) = 0 Then
                    indx = KsurfPoint(j)
                Else
                    indx = NNelemC(KmouseElem, j)
                End If
                If indx = KPforceC(ix) Then
                    Ndset += 1 : KDset(Ndset) = ix : Exit For
                End If
            Next j
        Next ix

    End Sub
    ''' <summary>
    ''' Builds the single-mode surface-load table: column 0 is the record index, column 1 the
    ''' element and column 2 the surface. Columns 3 to 5 hold the two normal loads and the
    ''' tangential load from PsurfC(.,1..3).
    ''' </summary>
    Private Sub HDatDisp() '面荷重データ一括表示
        Dim Nf As Integer, Ne As Integer, Kf As Integer, ix As Integer
        Dim Kdir As Integer

        Dim Ddt As New DataTable
        Label1.Text = "表面分布荷重データの入力"
        Label2.Text = "［面番号］立体要素のみ面番号1～6を指定、-1：部材要素"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Visible = True

        Ddt.MinimumCapacity = Ndata + 1
        Ddt.Columns.Add("荷重番号", GetType(String))
        Ddt.Columns.Add("要素番号", GetType(String))
        Ddt.Columns.Add("面番号", GetType(String))
        Ddt.Columns.Add("垂直分布荷重1", GetType(String))
        Ddt.Columns.Add("垂直分布荷重2", GetType(String))
        Ddt.Columns.Add("接線分布荷重", GetType(String))

        If Ndata > 0 Then
            For ix = 1 To Ndata
                Nf = KDset(ix)
                Dim dtr As DataRow = Ddt.NewRow
                dtr(0) = Str(Nf)
                Ne = KPsurfC(Nf, 1) : Kf = KPsurfC(Nf, 2)
                dtr(1) = Str(Ne)  '要素番号
                ' For elements with KindEC > 0, the surface column shows -1 whatever KPsurfC(.,2)
                ' holds, as Label2 explains. HDatStore writes this column back, so saving stores
                ' the shown value.
                If KindEC(Ne) > 0 Then Kf = -1 '部材要素
                dtr(2) = Str(Kf)  '面番号
                For Kdir = 1 To 3
                    dtr(Kdir + 2) = Str(PsurfC(Nf, Kdir))
                Next Kdir
                Ddt.Rows.Add(dtr)
            Next ix
        End If
        ''追加設定行
        Dim dtrx As DataRow = Ddt.NewRow
        ' The add row is labelled NsurfC+1 and has columns 1 to 5 set to 0.
        Nf = NsurfC + 1
        dtrx(0) = Str(Nf)
        For Kdir = 1 To 5
            dtrx(Kdir) = Str(0)
        Next Kdir
        Ddt.Rows.Add(dtrx)

        Dtx = Ddt
        DataGrid1.DataSource = Dtx
    End Sub
    ''' <summary>
    ''' Bulk surface-load table: the three load columns 0 to 2 in one row of zeros. HDatStoreS reads
    ''' them at Kdir-1.
    ''' </summary>
    Private Sub HDatDispS() '面荷重データ一括（一括）復示無し
        Dim Kdir As Integer

        Dim Ddt As New DataTable
        Label1.Text = "表面分布荷重データの入力"
        Label2.Text = "" : Label3.Text = "" : Label4.Visible = False

        Ddt.MinimumCapacity = 1
        Ddt.Columns.Add("垂直分布荷重1", GetType(String))
        Ddt.Columns.Add("垂直分布荷重2", GetType(String))
        Ddt.Columns.Add("接線分布荷重", GetType(String))
        Dim dtr As DataRow = Ddt.NewRow
        For Kdir = 0 To 2
            dtr(Kdir) = Str(0)
        Next Kdir
        Ddt.Rows.Add(dtr)

        Dtx = Ddt
        DataGrid1.DataSource = Dtx
    End Sub
    ''' <summary>
    ''' Writes surface loads back. Rows 0..Ndata-1 update records KDset(1..Ndata), with the element
    ''' in column 1, the surface in column 2 and the loads in columns 3 to 5. Row Ndata becomes a
    ''' new record if its element is positive, and records with a negative element are removed.
    ''' </summary>
    Private Sub HDatStore() '表面分布荷重データ一括格納
        Dim ib As Integer, in2 As Integer, kcase As Integer
        Dim ix As Integer, kd As Integer
        Dim indx As Integer
        Dim Kfs2(,) As Integer, p2(,) As Single
        '        
        If Ndata > 0 Then '面荷重データの修正
            For ix = 1 To Ndata
                ib = ix - 1 : indx = KDset(ix)
                KPsurfC(indx, 1) = Val(Dtx.Rows(ib)(1))
                KPsurfC(indx, 2) = Val(Dtx.Rows(ib)(2))

                For kd = 1 To 3
                    PsurfC(indx, kd) = Val(Dtx.Rows(ib)(kd + 2))
                Next kd
            Next ix
        End If
        ''追加設定面荷重行になる
        indx = Val(Dtx.Rows(Ndata)(1))
        If indx > 0 Then
            '既設データの一時保存
            ReDim Kfs2(NsurfC, 2), p2(NsurfC, 3)
            ' ReDim clears KPsurfC and PsurfC, so each old record's two ids and three loads go to
            ' Kfs2 and p2 first.
            For ix = 1 To NsurfC
                For kd = 1 To 2
                    Kfs2(ix, kd) = KPsurfC(ix, kd)
                Next kd
                For kd = 1 To 3
                    p2(ix, kd) = PsurfC(ix, kd)
                Next kd
            Next

            in2 = NsurfC + 1
            ReDim KPsurfC(in2, 2), PsurfC(in2, 3)

            ' After this loop ends, ix equals NsurfC+1, the same as in2, and the next lines use ix
            ' as the index of the new record. With NsurfC=0 the loop body is skipped and ix is 1.
            For ix = 1 To NsurfC
                For kd = 1 To 2
                    KPsurfC(ix, kd) = Kfs2(ix, kd)
                Next kd
                For kd = 1 To 3
                    PsurfC(ix, kd) = p2(ix, kd)
                Next kd
            Next ix
            ''追加データ
            KPsurfC(ix, 1) = indx
            KPsurfC(ix, 2) = Val(Dtx.Rows(Ndata)(2))
            For kd = 1 To 3
                PsurfC(ix, kd) = Val(Dtx.Rows(Ndata)(kd + 2))
            Next kd
            NsurfC = in2 : Nsurfb = in2
        End If

        ' The keep test is element >= 0, so a -1 typed in the element column deletes that record.
        kcase = 0
        For ix = 1 To NsurfC
            If KPsurfC(ix, 1) >= 0 Then kcase += 1
        Next
        If kcase < NsurfC Then
            ReDim Kfs2(NsurfC, 2), p2(NsurfC, 3)
            For ix = 1 To NsurfC
                For kd = 1 To 2
                    Kfs2(ix, kd) = KPsurfC(ix, kd)
                Next kd
                For kd = 1 To 3
                    p2(ix, kd) = PsurfC(ix, kd)
                Next
            Next ix
            kcase = 0
            For ix = 1 To NsurfC
                If Kfs2(ix, 1) >= 0 Then
                    kcase += 1
                    For kd = 1 To 2
                        KPsurfC(kcase, kd) = Kfs2(ix, kd)
                    Next kd
                    For kd = 1 To 3
                        PsurfC(kcase, kd) = p2(ix, kd)
                    Next kd
                End If
            Next ix
            NsurfC = kcase : Nsurfb = kcase
        End If
    End Sub
    ''' <summary>
    ''' Kind 0 appends an (element, side) record with the three loads from row 0 for each marked
    ''' side, and then calls HDatDupCheck. Any other kind zeroes the element of matching records and
    ''' compacts the rest. Elements with KindEC 0 are checked on sides 1 to 6; all others only on
    ''' side 1.
    ''' </summary>
    Private Sub HDatStoreS(ByVal kind As Integer) '表面分布荷重データの一括格納
        Dim ix As Integer, i2 As Integer, kx As Integer, ie As Integer, kdir As Integer
        Dim Kset As Integer, Ke As Integer, Ksx As Integer
        Dim kknd As Integer, idir As Integer
        Dim pdata(3) As Single
        Dim Kfs2(,) As Integer, p2(,) As Single

        '
        If kind = 0 Then '登録
            For Kdir = 1 To 3
                pdata(Kdir) = Val(Dtx.Rows(0)(Kdir - 1))
            Next Kdir
            kx = NsurfC
            ' kknd is 6 when KindEC is 0 and 1 otherwise. The counting pass and the fill pass use
            ' the same rule, so kx matches the number of records appended.
            For ie = 1 To NelemC
                If KindEC(ie) = 0 Then
                    kknd = 6 : Else : kknd = 1
                End If
                For Kdir = 1 To kknd
                    If KAppSide(ie, Kdir) > 0 Then kx += 1
                Next
            Next
            ReDim Kfs2(NsurfC, 2), p2(NsurfC, 3)
            For ix = 1 To NsurfC
                For idir = 1 To 2
                    Kfs2(ix, idir) = KPsurfC(ix, idir)
                Next
                For idir = 1 To 3
                    p2(ix, idir) = PsurfC(ix, idir)
                Next
            Next
            ReDim KPsurfC(kx, 2), PsurfC(kx, 3)
            For ix = 1 To NsurfC
                For idir = 1 To 2
                    KPsurfC(ix, idir) = Kfs2(ix, idir)
                Next
                For idir = 1 To 3
                    PsurfC(ix, idir) = p2(ix, idir)
                Next
            Next
            '
            kx = NsurfC
            For ie = 1 To NelemC
                If KindEC(ie) = 0 Then
                    kknd = 6 : Else : kknd = 1
                End If
                For Kdir = 1 To kknd
                    If KAppSide(ie, Kdir) > 0 Then
                        kx += 1 : KPsurfC(kx, 1) = ie : KPsurfC(kx, 2) = Kdir
                        For i2 = 1 To 3
                            PsurfC(kx, i2) = pdata(i2)
                        Next i2
                    End If
                Next
            Next ie
            NsurfC = kx : Nsurfb = kx
            '重複消去のチェック
            Call HDatDupCheck(Kset)
            Exit Sub
        End If

        ''消去
        For ie = 1 To NelemC
            If KindEC(ie) = 0 Then
                kknd = 6 : Else : kknd = 1
            End If
            For Kdir = 1 To kknd
                If KAppSide(ie, Kdir) > 0 Then
                    For i2 = 1 To NsurfC
                        Ke = KPsurfC(i2, 1) : Ksx = KPsurfC(i2, 2)
                        ' The cleared element is the deletion mark for the compaction below. The
                        ' record must match both the element and the side number.
                        If Ke = ie And Ksx = Kdir Then KPsurfC(i2, 1) = 0
                    Next
                End If
            Next
        Next

        ' Keeps records whose element is above 0, in their original order, and copies forward in
        ' place.
        kx = 0
        For ix = 1 To NsurfC
            If KPsurfC(ix, 1) > 0 Then
                kx += 1 : KPsurfC(kx, 1) = KPsurfC(ix, 1) : KPsurfC(kx, 2) = KPsurfC(ix, 2)
                For idir = 1 To 3
                    PsurfC(kx, idir) = PsurfC(ix, idir)
                Next
            End If
        Next
        NsurfC = kx : Nsurfb = kx
    End Sub
    ''' <summary>
    ''' Finds the first surface-load record whose element and surface equal KmouseElem and
    ''' KmouseSurf. Ndata becomes 1 or 0, and when a record is found KDset(1) holds its index.
    ''' </summary>
    Private Sub HsetCheck() '面荷重の既設定状態を設定
        Dim ix As Integer, Ndset As Integer, indx As Integer

        Ndset = 0 : indx = 0
        If NsurfC > 0 Then
            For ix = 1 To NsurfC
                If KPsurfC(ix, 1) = KmouseElem And KPsurfC(ix, 2) = KmouseSurf Then
                    Ndset = 1 : indx = ix : Exit For
                End If
            Next ix
        End If

        Ndata = Ndset
        If Ndata <= 0 Then Exit Sub

        ReDim KDset(1) : KDset(1) = indx

    End Sub
    ''' <summary>
    ''' Builds the single-mode spring table: column 0 is the record index, and columns 1 and 2 hold
    ''' the two node numbers from KPspringC. The Kx/Fsx, Ky/Fsy and Kz/Fsz pairs from CspringC and
    ''' FspringC follow at 2i+1 and 2i+2, that is, columns 3 to 8.
    ''' </summary>
    Private Sub SDatDisp() 'バネ節点データ一括表示
        Dim i As Integer
        Dim strn As String
        Dim Nsp As Integer
        Dim Kdir As Integer, kkd As Integer
        Dim ix As Integer

        Dim Ddt As New DataTable
        Label1.Text = "バネ支持データの入力"
        strn = "節点間バネの場合、節点番号1と節点番号2を入力し、" : Label5.Text = strn + "バネ物性はＫxとＦsxに入力（節点番号1基準）。"
        strn = "［Ｋx等］バネ定数（正方向単位変位当たりの力で負数）" : Label2.Text = strn + "   ［Ｆsx等］初期バネ力（正方向の力）"
        Label3.Text = "節点番号1に-1を入力すると、その行を削除・前詰めします。" : Label4.Visible = True

        Ddt.MinimumCapacity = Ndata + 1
        Ddt.Columns.Add("No.", GetType(String))
        Ddt.Columns.Add("節点番号1", GetType(String))
        Ddt.Columns.Add("節点番号2", GetType(String))
        Ddt.Columns.Add("Ｋx", GetType(String))
        Ddt.Columns.Add("Ｆsx", GetType(String))
        Ddt.Columns.Add("Ｋy", GetType(String))
        Ddt.Columns.Add("Ｆsy", GetType(String))
        Ddt.Columns.Add("Ｋz", GetType(String))
        Ddt.Columns.Add("Ｆsz", GetType(String))
        If Ndata > 0 Then
            For ix = 1 To Ndata
                Dim dtr As DataRow = Ddt.NewRow
                Nsp = KDset(ix)
                dtr(0) = Str(Nsp)
                For i = 1 To 2
                    dtr(i) = Str(KPspringC(Nsp, i))
                Next i
                For i = 1 To 3
                    kkd = 2 * i + 1 : dtr(kkd) = Str(CspringC(Nsp, i))
                    dtr(kkd + 1) = Str(FspringC(Nsp, i))
                Next i
                Ddt.Rows.Add(dtr)
            Next ix
        End If
        ''追加設定行
        Dim dtrx As DataRow = Ddt.NewRow
        ' The add row is labelled NspringC+1 and has columns 1 to 8 set to 0.
        Nsp = NspringC + 1  '追加モード
        dtrx(0) = Str(Nsp)
        For Kdir = 1 To 8
            dtrx(Kdir) = Str(0)
        Next
        Ddt.Rows.Add(dtrx)
        Dtx = Ddt
        DataGrid1.DataSource = Dtx

    End Sub
    ''' <summary>
    ''' Bulk spring table: three constant/initial-force pairs in columns 0 to 5. SDatStoreS reads
    ''' them at 2*(Kdir-1) and 2*(Kdir-1)+1.
    ''' </summary>
    Private Sub SDatDispS() 'バネ節点データ一括表示
        Dim strn As String
        Dim Kdir As Integer

        Dim Ddt As New DataTable
        Label1.Text = "バネ支持データの入力"
        Label5.Text = "節点間バネは一括入力できません。"
        strn = "［Ｋx等］バネ定数（正方向単位変位当たりの力で負数）" : Label2.Text = strn + "   ［Ｆsx等］初期バネ力（正方向の力）"
        Label3.Text = "" : Label4.Visible = False

        Ddt.MinimumCapacity = 1
        Ddt.Columns.Add("Ｋx", GetType(String))
        Ddt.Columns.Add("Ｆsx", GetType(String))
        Ddt.Columns.Add("Ｋy", GetType(String))
        Ddt.Columns.Add("Ｆsy", GetType(String))
        Ddt.Columns.Add("Ｋz", GetType(String))
        Ddt.Columns.Add("Ｆsz", GetType(String))
        Dim dtr As DataRow = Ddt.NewRow
        For Kdir = 1 To 6
            dtr(Kdir - 1) = Str(0)
        Next Kdir
        Ddt.Rows.Add(dtr)
        Dtx = Ddt
        DataGrid1.DataSource = Dtx

    End Sub
    ''' <summary>
    ''' Writes springs back. It edits the KDset records from rows 0..Ndata-1 (nodes in columns 1-2,
    ''' pairs in columns 3-8) and appends row Ndata when its first node is positive. It then removes
    ''' records whose first node is negative and always calls SpringCheck2 at the end.
    ''' </summary>
    Private Sub SDatStore() 'バネ支持データの一括格納
        Dim ib As Integer, in2 As Integer, kx As Integer, kcase As Integer
        Dim ix As Integer, kd As Integer
        Dim Nsp As Integer
        Dim KPSX(,) As Integer, CSX(,) As Single, FSX(,) As Single
        '
        If Ndata > 0 Then 'バネデータの修正
            For ix = 1 To Ndata
                ib = ix - 1 : Nsp = KDset(ix)
                For kd = 1 To 2
                    KPspringC(Nsp, kd) = Val(Dtx.Rows(ib)(kd))
                Next kd
                For kd = 1 To 3
                    kx = 2 * kd + 1
                    CspringC(Nsp, kd) = Val(Dtx.Rows(ib)(kx))
                    FspringC(Nsp, kd) = Val(Dtx.Rows(ib)(kx + 1))
                Next kd
            Next ix
        End If
        ''追加設定節点行になる
        Nsp = Val(Dtx.Rows(Ndata)(1))
        If Nsp > 0 Then
            ' ReDim clears the arrays, so the records are copied out and back. Example: with
            ' NspringC=2 and add-row nodes 5 and 9, record 3 becomes (5, 9) with the pairs from
            ' columns 3 to 8.
            ReDim KPSX(NspringC, 2), CSX(NspringC, 3), FSX(NspringC, 3)
            For ix = 1 To NspringC
                For kd = 1 To 2
                    KPSX(ix, kd) = KPspringC(ix, kd)
                Next kd
                For kd = 1 To 3
                    CSX(ix, kd) = CspringC(ix, kd) : FSX(ix, kd) = FspringC(ix, kd)
                Next kd
            Next ix
            in2 = NspringC + 1  '追加モード
            ReDim KPspringC(in2, 2), CspringC(in2, 3), FspringC(in2, 3)
            For ix = 1 To NspringC
                For kd = 1 To 2
                    KPspringC(ix, kd) = KPSX(ix, kd)
                Next kd
                For kd = 1 To 3
                    CspringC(ix, kd) = CSX(ix, kd) : FspringC(ix, kd) = FSX(ix, kd)
                Next kd
            Next ix
            ''追加データ
            KPspringC(in2, 1) = Nsp : KPspringC(in2, 2) = Val(Dtx.Rows(Ndata)(2))
            For kd = 1 To 3
                kx = 2 * kd + 1
                CspringC(in2, kd) = Val(Dtx.Rows(Ndata)(kx))
                FspringC(in2, kd) = Val(Dtx.Rows(Ndata)(kx + 1))
            Next kd
            Nspringb = in2 : NspringC = in2
        End If

        ' Only the first node decides deletion. The second node may be 0 or any other value.
        kcase = 0
        For ix = 1 To NspringC
            If KPspringC(ix, 1) >= 0 Then kcase += 1
        Next
        If kcase < NspringC Then
            Dim kpsx2(,) As Integer, csxx(,) As Single, fsxx(,) As Single
            ReDim kpsx2(NspringC, 2) : ReDim csxx(NspringC, 3) : ReDim fsxx(NspringC, 3)

            For ix = 1 To NspringC
                For kd = 1 To 2
                    kpsx2(ix, kd) = KPspringC(ix, kd)
                Next kd
                For kd = 1 To 3
                    csxx(ix, kd) = CspringC(ix, kd) : fsxx(ix, kd) = FspringC(ix, kd)
                Next kd
            Next

            kcase = 0
            For ix = 1 To NspringC
                If kpsx2(ix, 1) >= 0 Then
                    kcase += 1
                    For kd = 1 To 2
                        KPspringC(kcase, kd) = kpsx2(ix, kd)
                    Next kd
                    For kd = 1 To 3
                        CspringC(kcase, kd) = csxx(ix, kd) : FspringC(kcase, kd) = fsxx(ix, kd)
                    Next kd
                End If
            Next
            Nspringb = kcase : NspringC = kcase
        End If

        ' SpringCheck2 runs after every single-mode save, whether or not anything was added or
        ' removed.
        Call SpringCheck2()
    End Sub
    ''' <summary>
    ''' Kind 0 appends one spring per marked point with second node 0 and the three pairs from row
    ''' 0, then calls SDatDupCheck and SpringCheck2. Any other kind clears the records whose first
    ''' node is marked and compacts them without calling SpringCheck2.
    ''' </summary>
    Private Sub SDatStoreS(ByVal kind As Integer) 'バネ支持データの一括格納
        Dim ix As Integer, i2 As Integer, kx As Integer, ie As Integer, kd As Integer
        Dim Kset As Integer
        Dim Kdir As Integer, kkd As Integer, valueC(3) As Single, valueF(3) As Single
        Dim KPSX(,) As Integer, CSX(,) As Single, FSX(,) As Single

        '
        If kind = 0 Then '登録
            For Kdir = 1 To 3
                kkd = 2 * (Kdir - 1)
                valueC(Kdir) = Val(Dtx.Rows(0)(kkd))
                valueF(Kdir) = Val(Dtx.Rows(0)(kkd + 1))
            Next Kdir
            kx = NspringC
            For ix = 1 To NpointC
                If KAppPoint(ix) > 0 Then kx += 1
            Next ix
            ReDim KPSX(NspringC, 2), CSX(NspringC, 3), FSX(NspringC, 3)
            For ix = 1 To NspringC
                For kd = 1 To 2
                    KPSX(ix, kd) = KPspringC(ix, kd)
                Next kd
                For kd = 1 To 3
                    CSX(ix, kd) = CspringC(ix, kd) : FSX(ix, kd) = FspringC(ix, kd)
                Next kd
            Next

            ReDim KPspringC(kx, 2), CspringC(kx, 3), FspringC(kx, 3)
            For ix = 1 To NspringC
                For kd = 1 To 2
                    KPspringC(ix, kd) = KPSX(ix, kd)
                Next kd
                For kd = 1 To 3
                    CspringC(ix, kd) = CSX(ix, kd) : FspringC(ix, kd) = FSX(ix, kd)
                Next kd
            Next

            kx = NspringC
            For ie = 1 To NpointC
                If KAppPoint(ie) > 0 Then
                    ' A second node of 0 means bulk entry creates only single-node springs, as
                    ' Label5 tells the user.
                    kx += 1 : KPspringC(kx, 1) = ie : KPspringC(kx, 2) = 0
                    For i2 = 1 To 3
                        CspringC(kx, i2) = valueC(i2)
                        FspringC(kx, i2) = valueF(i2)
                    Next
                End If
            Next ie
            Nspringb = kx : NspringC = kx
            '重複消去のチェック
            Call SDatDupCheck(Kset)

            Call SpringCheck2()

            Exit Sub
        End If

        '
        ''消去
        For ie = 1 To NpointC
            If KAppPoint(ie) > 0 Then
                For ix = 1 To NspringC
                    ' Only the first node is compared, so a spring whose second node is the marked
                    ' point is kept.
                    If ie = KPspringC(ix, 1) Then KPspringC(ix, 1) = 0
                Next
            End If
        Next
        kx = 0
        For ix = 1 To NspringC
            If KPspringC(ix, 1) > 0 Then
                kx += 1
                For kd = 1 To 2
                    KPspringC(kx, kd) = KPspringC(ix, kd)
                Next kd
                For kd = 1 To 3
                    CspringC(kx, kd) = CspringC(ix, kd) : FspringC(kx, kd) = FspringC(ix, kd)
                Next kd
            End If
        Next
        Nspringb = kx : NspringC = kx

    End Sub
    ''' <summary>
    ''' Runs a two-pass search like FsetCheck over the springs. Each record's first node,
    ''' KPspringC(.,1), is matched against the 8 KsurfPoint entries when KindEC is 0, or against the
    ''' element's 2 nodes otherwise. A spring tied to the item only through its second node is not
    ''' listed.
    ''' </summary>
    Private Sub SsetCheck() 'バネ既設データの設定状況チェック
        Dim ix As Integer, j As Integer, Ndset As Integer, indx As Integer, kpt As Integer

        If KindEC(KmouseElem) = 0 Then
            kpt = 8
            Call SurfaceSet(KmouseElem, KmouseSurf, KsurfPoint)
        Else
            kpt = 2
        End If

        Ndset = 0
        If NspringC > 0 Then
            For ix = 1 To NspringC
                For j = 1 To kpt
                    If KindEC(KmouseElem) = 0 Then
                        indx = KsurfPoint(j)
                    Else
                        indx = NNelemC(KmouseElem, j)
                    End If
                    If indx = KPspringC(ix, 1) Then
                        Ndset += 1 : Exit For
                    End If
                Next j
            Next ix
        End If
        Ndata = Ndset
        If Ndata <= 0 Then Exit Sub
        '
        ReDim KDset(Ndata)
        Ndset = 0
        For ix = 1 To NspringC
            For j = 1 To kpt
                If KindEC(KmouseElem) = 0 Then
                    indx = KsurfPoint(j)
                Else
                    indx = NNelemC(KmouseElem, j)
                End If
                If indx = KPspringC(ix, 1) Then
                    Ndset += 1 : KDset(Ndset) = ix : Exit For
                End If
            Next j
        Next ix
    End Sub


    ''' <summary>
    ''' The OK button stores the grid through the routine chosen by KmouseDset: the single routines
    ''' when KDrawDatMod is 0, and bulk kind 0 otherwise. It then shows a message, sets
    ''' KmouseDchange to 1 and closes. Only bulk element mode can stop early, when EDatStoreS
    ''' returns a negative Kerror; the form then stays open with nothing stored.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Kerror As Integer
        If KDrawDatMod = 0 Then '一つずつの変更
            Select Case KmouseDset
                Case 1 '要素関連入力
                    Call EDatStore()
                Case 2 '節点拘束 OK
                    Call BDatStore()
                Case 3 '面拘束
                    Call BSDatStore()
                Case 4 '節点荷重
                    Call FDatStore()
                Case 5 ' 面荷重
                    Call HDatStore()
                Case 6 ' バネ
                    Call SDatStore()
            End Select
        Else '一括変更
            Select Case KmouseDset
                Case 1 '要素関連入力
                    Call EDatStoreS(Kerror)
                    If Kerror < 0 Then Exit Sub
                Case 2 '節点拘束
                    Call BDatStoreS(0)
                Case 3 '面拘束
                    Call BSDatStoreS(0)
                Case 4 '節点荷重
                    Call FDatStoreS(0)
                Case 5 '面荷重
                    Call HDatStoreS(0)
                Case 6 'ばね
                    Call SDatStoreS(0)
            End Select

        End If
        MsgBox("データ変更を終了しました。", , "処理終了")
        KmouseDchange = 1
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel closes without reading the grid and without setting KmouseDchange. In bulk element
    ''' mode it first copies KdrawElemOld back into KdrawElem, the same reset EDatStoreS does on
    ''' save.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim ix As Integer
        If KDrawDatMod > 0 Then '一括変更（表示要素のクリア
            Select Case KmouseDset
                Case 1
                    For ix = 1 To NelemC : KdrawElem(ix) = KdrawElemOld(ix) : Next
            End Select
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets up the grid for KmouseDset. In single mode, each setCheck routine must run before its
    ''' Disp routine, because the Disp routine reads Ndata and KDset; element mode needs neither.
    ''' Button3 is hidden in single mode and in bulk element mode, and stays available for bulk
    ''' cases 2 to 6.
    ''' </summary>
    Private Sub CompFEM3Draw2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Cleared before the display routines, so the spring hints SDatDisp and SDatDispS set
        ' in Label5 stay.
        Label5.Text = ""
        If KDrawDatMod = 0 Then '一つずつの変更
            Select Case KmouseDset
                Case 1 '要素関連入力
                    Call EDatDisp()
                Case 2 '節点拘束 OK
                    Call BsetCheck()
                    Call BDatDisp()
                Case 3 '面拘束
                    Call BSsetCheck()
                    Call BSDatDisp()
                Case 4 '節点荷重
                    Call FsetCheck()
                    Call FDatDisp()
                Case 5 ' 面荷重
                    Call HsetCheck()
                    Call HDatDisp()
                Case 6 ' バネ
                    Call SsetCheck()
                    Call SDatDisp()
            End Select
            Button3.Enabled = False : Button3.Visible = False
        Else 'データ準処理
            Select Case KmouseDset
                Case 1 '要素関連入力
                    Call EDatDispS() : Button3.Enabled = False : Button3.Visible = False
                Case 2 '節点拘束 OK
                    ' Label1 is set here because BDatDispS does not set it.
                    Label1.Text = "拘束節点データの入力"
                    Call BDatDispS()
                Case 3 '面拘束
                    ' Surface constraints reuse the six-pair BDatDispS table. BSDatStoreS reads
                    ' only its first three pairs, so the θ columns shown here are not stored.
                    Label1.Text = "拘束面データの入力" : Call BDatDispS()
                Case 4 '節点荷重
                    Call FDatDispS()
                Case 5 ' 面荷重
                    Call HDatDispS()
                Case 6 ' バネ
                    Call SDatDispS()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Any mouse-up on the grid sets KdataChange to 1, whether or not a cell value changed.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1 'データの変更

    End Sub

    ''' <summary>
    ''' Bulk delete calls the kind-1 branch of the store routine for KmouseDset, which removes the
    ''' records on marked points or sides, then closes like Button1 with KmouseDchange set to 1.
    ''' KmouseDset 1 has no branch here, and Load hides this button in that case.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As System.EventArgs) Handles Button3.Click
        '一括変更（一括削除）
        Select Case KmouseDset
            Case 2 '節点拘束 OK
                Call BDatStoreS(1)
            Case 3 '面拘束
                Call BSDatStoreS(1)
            Case 4 '節点荷重
                Call FDatStoreS(1)
            Case 5 '面荷重
                Call HDatStoreS(1)
            Case 6 ' バネ
                Call SDatStoreS(1)
        End Select
        MsgBox("データ変更を終了しました。", , "処理終了")
        KmouseDchange = 1
        Me.Close()
    End Sub

End Class
