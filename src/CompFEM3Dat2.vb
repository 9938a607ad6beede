''' <summary>
''' Drives a sequence of data-entry screens for a three-dimensional finite-element model, one screen
''' per value of KStage: elements, node coordinates, materials, constrained nodes, constrained
''' faces, nodal loads, loads at coordinates, surface loads, springs and gravity factors. Each
''' screen has a pair of routines. The Disp routine copies shared arrays into a string DataTable,
''' makes it Dtx and binds it to DataGrid1. The Store routine parses Dtx back into the same arrays
''' with Val and, for list screens, drops rows marked for deletion and compacts the arrays. Button1
''' stores the screen if Kchange is set, then moves KStage forward past empty screens. Paste, cancel
''' and batch copy also store first and then redraw, with Inum and Jnum carrying the scroll and
''' selection position across the rebuild.
''' </summary>
Public Class CompFEM3Dat2
    'データ入力
    '  Inum, Jnum　現在表示している行と列
    '  KStage　現在表示しているデータの種類（0:要素、1:座標、2:材料、3:境界条件、4:集中荷重、25自重倍率）
    Dim DataBuf(,) As String   '1行のデータのためのバッファー
    ''' <summary>
    ''' Inum is the zero-based grid row and Jnum the zero-based column that each Disp scrolls to and
    ''' that paste and cancel select afterwards. Kchange becomes 1 on any key press, mouse-up, paste
    ''' or batch copy, and tells Button1 that the grid must be stored before the screen changes.
    ''' KStageP stays 0 until a paste sets it to KStage + 1. Because 0 - 1 is -1, which is never a
    ''' stage, a cancel before any paste is rejected.
    ''' </summary>
    Dim Inum, Jnum, Kchange, KStageP As Integer
    Dim Dtx As New System.Data.DataTable


    ''' <summary>
    ''' Builds the constrained-node grid. Column 0 is the 1-based row number and column 1 the node
    ''' number. Each direction J from 1 to 6 then gets a flag column at 2J and a
    ''' prescribed-displacement column at 2J + 1, so direction 3 (Z) uses columns 6 and 7 and the
    ''' last column is 13. BDatStore, CancelTreat and PasteTreat all rely on this layout.
    ''' </summary>
    Private Sub BDatDisp()
        '諸物性の入力
        Dim XS, YS As String
        Dim I, J, JS As Integer
        Dim TblX As New System.Data.DataTable

        '画面の説明

        XS = ""
        YS = ""
        Label1.Text = "拘束節点データの入力"
        Label2.Text = "［拘束区分］0：自由   1:固定（強制変位も可）"
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Text = ""
        ' Mode 2 shows the batch button as well as copy, paste and cancel. Its caption is set
        ' again here because the coordinate screen gives the same button a different caption.
        ButtonDisp(2)
        Button3.Text = "一括コピー"

        'フィールドの名前と値
        TblX.MinimumCapacity = NboundP
        TblX.Columns.Add("拘束番号", GetType(String))
        TblX.Columns.Add("節点番号", GetType(String))
        ' Adds the columns in pairs, flag column before value column, so the index arithmetic 2J
        ' and 2J + 1 used elsewhere lines up with these headers.
        For J = 1 To 6
            Select Case J
                Case 1
                    XS = "X拘束"
                    YS = "δX"
                Case 2
                    XS = "Y拘束"
                    YS = "δY"
                Case 3
                    XS = "Z拘束"
                    YS = "δZ"
                Case 4
                    XS = "θx拘束"
                    YS = "θx(ﾗｼﾞｱﾝ)"
                Case 5
                    XS = "θy拘束"
                    YS = "θy(ﾗｼﾞｱﾝ)"
                Case 6
                    XS = "θz拘束"
                    YS = "θz(ﾗｼﾞｱﾝ)"
            End Select
            TblX.Columns.Add(XS, GetType(String)) '拘束
            TblX.Columns.Add(YS, GetType(String)) '強制変位
        Next J

        '１行毎にデータを格納します。
        For I = 1 To NboundPC
            Dim workRow As System.Data.DataRow = TblX.NewRow()
            ' Str writes a leading space before non-negative numbers, for example " 5". The Store
            ' routines read cells back with Val, which skips that space.
            workRow(0) = Str(I)
            workRow(1) = Str(NrestPC(I))
            For J = 1 To 6
                JS = 2 * J
                workRow(JS) = Str(JdirectPC(I, J))
                workRow(JS + 1) = Str(VdirectPC(I, J))
            Next J
            TblX.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = TblX
        DataGrid1.DataSource = Dtx                       '要注意：１行目が項目名称が左詰めになる
        ' Inum must be a valid row index for the new table. Callers set it to 0, to the paste
        ' anchor, or to a clamped batch-copy start.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum 'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Parses each grid row back into NrestPC, JdirectPC and VdirectPC with Val, so blank or
    ''' non-numeric cells become 0. It counts the rows whose node number is not negative. If any row
    ''' is negative, only the kept rows are written back, in their original order. For example, node
    ''' numbers 4, -1, 7 give a count of 2; rows 1 and 2 then hold nodes 4 and 7, and NboundPC
    ''' becomes 2.
    ''' </summary>
    Private Sub BDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, JS, Itemp, NboundPP As Integer

        NboundPP = 0
        For I = 1 To NboundPC
            Itemp = I - 1
            NrestPC(I) = Val(Dtx.Rows(Itemp).Item(1))
            ' A blank node cell reads as 0 and is therefore kept. Only a negative value marks the
            ' row for removal.
            If NrestPC(I) >= 0 Then NboundPP = NboundPP + 1 '拘束節点数の復活分もカウント
            For J = 1 To 6
                JS = 2 * J
                JdirectPC(I, J) = Val(Dtx.Rows(Itemp).Item(JS))
                VdirectPC(I, J) = Val(Dtx.Rows(Itemp).Item(JS + 1))
            Next J
        Next I
        '負数の行を詰める
        If NboundPP < NboundPC Then
            ' The temporary arrays snapshot every row, so the compacting loop below reads
            ' unchanged values while it writes kept rows to lower indices in the shared arrays.
            Dim NrestP(NboundPC) As Integer, JdirectP(NboundPC, 6) As Integer, VdirectP(NboundPC, 6) As Single
            '現在のデータを一時配列に格納する
            For I = 1 To NboundPC
                NrestP(I) = NrestPC(I)
                For J = 1 To 6
                    JdirectP(I, J) = JdirectPC(I, J)
                    VdirectP(I, J) = VdirectPC(I, J)
                Next J
            Next I
            '負数を除いてデータを格納する
            NboundPP = 0
            ' The write index NboundPP never runs ahead of the read index I, so kept rows slide up
            ' while keeping their order.
            For I = 1 To NboundPC
                If NrestP(I) >= 0 Then
                    NboundPP = NboundPP + 1
                    NrestPC(NboundPP) = NrestP(I)
                    For J = 1 To 6
                        JdirectPC(NboundPP, J) = JdirectP(I, J)
                        VdirectPC(NboundPP, J) = VdirectP(I, J)
                    Next J
                End If
            Next I
            ' Entries beyond the new count stay in the arrays but lie past NboundPC, so no Disp or
            ' Store loop reads them. NboundPb is given the same compacted count.
            NboundPC = NboundPP
            NboundPb = NboundPP
        End If


    End Sub

    ''' <summary>
    ''' Builds the constrained-face grid. Column 0 is the row number, column 1 the element number
    ''' and column 2 the face number. Each direction J from 1 to 3 then has a flag at 2J + 1 and a
    ''' prescribed value at 2J + 2, so the Y pair sits in columns 5 and 6 and the last column is 8.
    ''' </summary>
    Private Sub BSDatDisp()
        '境界条件面データの入力
        Dim XS, YS As String
        Dim I, J, JS As Integer
        Dim TblX As New System.Data.DataTable

        '画面の説明

        XS = ""
        YS = ""
        Label1.Text = "拘束面データの入力"
        Label2.Text = "［拘束区分］0：自由   1:固定（強制変位も可）"
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Text = ""
        ButtonDisp(2)
        Button3.Text = "一括コピー"

        'フィールドの名前と値
        TblX.MinimumCapacity = NboundSC
        TblX.Columns.Add("拘束番号", GetType(String))
        TblX.Columns.Add("要素番号", GetType(String))
        TblX.Columns.Add("面番号", GetType(String))
        For J = 1 To 3
            Select Case J
                Case 1
                    XS = "X拘束"
                    YS = "δX"
                Case 2
                    XS = "Y拘束"
                    YS = "δY"
                Case 3
                    XS = "Z拘束"
                    YS = "δZ"
            End Select
            TblX.Columns.Add(XS, GetType(String)) '拘束
            TblX.Columns.Add(YS, GetType(String)) '強制変位
        Next J

        '１行毎にデータを格納します。
        For I = 1 To NboundSC
            Dim workRow As System.Data.DataRow = TblX.NewRow()
            workRow(0) = Str(I)
            workRow(1) = Str(KBsurfC(I, 1))
            workRow(2) = Str(KBsurfC(I, 2))
            For J = 1 To 3
                ' Shifts the pair one column right of the node layout because of the extra face
                ' column. For J = 1 the flag goes to column 3 and the value to column 4.
                JS = 2 * J + 1
                workRow(JS) = Str(JdirectSC(I, J))
                workRow(JS + 1) = Str(VdirectSC(I, J))
            Next J
            TblX.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = TblX
        DataGrid1.DataSource = Dtx                       '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum 'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads the face grid back into KBsurfC, JdirectSC and VdirectSC and removes rows whose
    ''' element number is negative, using the same count, snapshot and compaction steps as
    ''' BDatStore. For example, element numbers 3, -1, -1, 9 leave two rows holding elements 3 and
    ''' 9, with NboundSC set to 2.
    ''' </summary>
    Private Sub BSDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, JS, Itemp, NboundSP As Integer

        NboundSP = 0
        For I = 1 To NboundSC
            Itemp = I - 1
            KBsurfC(I, 1) = Val(Dtx.Rows(Itemp).Item(1))
            KBsurfC(I, 2) = Val(Dtx.Rows(Itemp).Item(2))
            ' Only the element number in column 1 decides deletion. A negative face number alone
            ' keeps the row.
            If KBsurfC(I, 1) >= 0 Then NboundSP = NboundSP + 1 '拘束節点数の復活分もカウント
            For J = 1 To 3
                JS = 2 * J + 1
                JdirectSC(I, J) = Val(Dtx.Rows(Itemp).Item(JS))
                VdirectSC(I, J) = Val(Dtx.Rows(Itemp).Item(JS + 1))
            Next J
        Next I
        '負数の行を詰める
        If NboundSP < NboundSC Then
            Dim KBsurfP(NboundSC, 2) As Integer, JdirectP(NboundSC, 3) As Integer, VdirectP(NboundSC, 3) As Single
            '現在のデータを一時配列に格納する
            For I = 1 To NboundSC
                KBsurfP(I, 1) = KBsurfC(I, 1)
                KBsurfP(I, 2) = KBsurfC(I, 2)
                For J = 1 To 3
                    JdirectP(I, J) = JdirectSC(I, J)
                    VdirectP(I, J) = VdirectSC(I, J)
                Next J
            Next I
            '負数を除いてデータを格納する
            NboundSP = 0
            For I = 1 To NboundSC
                ' Kept rows carry both their element and face numbers together with all three flag
                ' and value pairs.
                If KBsurfP(I, 1) >= 0 Then
                    NboundSP = NboundSP + 1
                    KBsurfC(NboundSP, 1) = KBsurfP(I, 1)
                    KBsurfC(NboundSP, 2) = KBsurfP(I, 2)
                    For J = 1 To 3
                        JdirectSC(NboundSP, J) = JdirectP(I, J)
                        VdirectSC(NboundSP, J) = VdirectP(I, J)
                    Next J
                End If
            Next I
            ' NboundSb is given the same compacted count as NboundSC.
            NboundSC = NboundSP
            NboundSb = NboundSP
        End If


    End Sub

    ''' <summary>
    ''' Mode 0 hides Button3 through Button6, as on the gravity screen. Mode 1 shows Button4 to
    ''' Button6 (copy, paste, cancel) but hides Button3, as on the element and material screens.
    ''' Mode 2 shows all four buttons.
    ''' </summary>
    Private Sub ButtonDisp(ByVal kind As Integer)
        If kind < 2 Then
            Button3.Visible = False
            Button3.Enabled = False
        Else
            Button3.Visible = True
            Button3.Enabled = True
        End If

        If kind = 0 Then
            Button4.Visible = False
            Button4.Enabled = False
            Button5.Visible = False
            Button5.Enabled = False
            Button6.Visible = False
            Button6.Enabled = False
        Else
            Button4.Visible = True
            Button4.Enabled = True
            Button5.Visible = True
            Button5.Enabled = True
            Button6.Visible = True
            Button6.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Undoes the last paste by writing back the grid snapshot that PasteTreat saved in DataBuf
    ''' just before it applied the clipboard. For stages with arrays, the snapshot goes into the
    ''' arrays and the screen is redrawn. For the remaining stages it is written straight into the
    ''' grid cells.
    ''' </summary>
    Private Sub CancelTreat()
        'データのコピーをキャンセル
        Dim I, J, Itemp, JS As Integer
        Dim IendD As Integer ' 行の上限
        Dim JendD As Integer ' 列の上限

        ' PasteTreat stores KStage + 1 in KStageP, so the check passes only on the screen where
        ' the paste happened. For example, a paste on stage 5 sets KStageP to 6; on stage 5, 6 - 1
        ' equals 5 and the undo proceeds.
        If KStage <> KStageP - 1 Then
            MsgBox("貼り付けたデータ種類が異なります！", , "操作エラー")
            Exit Sub
        End If

        ' These bounds are used only by the Case Else branch below. Materials restore grid rows 0
        ' to NmatC - 1 and columns 1 to 14; springs restore columns 1 to 8.
        Select Case KStage
            Case 2
                IendD = NmatC - 1
                JendD = 14
            Case 8
                IendD = NspringC - 1
                JendD = 8
        End Select

        Select Case KStage
            Case 0
                'elemdata
                For I = 1 To NelemC
                    Itemp = I - 1
                    KindEC(I) = Val(DataBuf(1, Itemp))         '種別
                    NumMatC(I) = Val(DataBuf(2, Itemp))        '材料番号
                    For J = 1 To 20
                        NNelemC(I, J) = Val(DataBuf(J + 2, Itemp)) '節点番号
                    Next J
                    AngleYBarC(I) = Val(DataBuf(23, Itemp))      '部材断面Y軸の角度
                Next I
                EDatDisp()
            Case 1
                'pointdata
                For I = 1 To NpointC
                    Itemp = I - 1
                    Xdata(I) = Val(DataBuf(1, Itemp))         'X座標
                    Ydata(I) = Val(DataBuf(2, Itemp))         'Y座標
                    Zdata(I) = Val(DataBuf(3, Itemp))         'Z座標
                Next I
                PDatDisp()
            Case 3
                ' Reads flags from even columns and values from odd columns of the snapshot,
                ' matching the BDatDisp layout.
                For I = 1 To NboundPC
                    Itemp = I - 1
                    NrestPC(I) = Val(DataBuf(1, Itemp))  'NrestP
                    For J = 1 To 6
                        JS = 2 * J
                        JdirectPC(I, J) = Val(DataBuf(JS, Itemp))
                        VdirectPC(I, J) = Val(DataBuf(JS + 1, Itemp))
                    Next J
                Next I
                BDatDisp()
            Case 4
                ' Uses the face layout: element and face numbers in columns 1 and 2, then flag and
                ' value pairs starting at column 3.
                For I = 1 To NboundSC
                    Itemp = I - 1
                    KBsurfC(I, 1) = Val(DataBuf(1, Itemp))  '要素番号
                    KBsurfC(I, 2) = Val(DataBuf(2, Itemp))  '面番号
                    For J = 1 To 3
                        JS = 2 * J + 1
                        JdirectSC(I, J) = Val(DataBuf(JS, Itemp))
                        VdirectSC(I, J) = Val(DataBuf(JS + 1, Itemp))
                    Next J
                Next I
                BSDatDisp()
            Case 5
                For I = 1 To NforceC
                    Itemp = I - 1
                    KPforceC(I) = Val(DataBuf(1, Itemp))
                    For J = 1 To 6
                        ForceC(I, J) = Val(DataBuf(J + 1, Itemp))
                    Next J
                Next I
                FDatDisp()
            Case 6
                For I = 1 To NforceAC
                    Itemp = I - 1
                    XFA(I) = Val(DataBuf(1, Itemp))
                    YFA(I) = Val(DataBuf(2, Itemp))
                    ZFA(I) = Val(DataBuf(3, Itemp))
                    For J = 1 To 3
                        ForceAC(I, J) = Val(DataBuf(J + 3, Itemp))
                    Next J
                Next I
                FADatDisp()
            Case 7
                For I = 1 To NsurfC
                    Itemp = I - 1
                    KPsurfC(I, 1) = Val(DataBuf(1, Itemp))  '要素番号
                    KPsurfC(I, 2) = Val(DataBuf(2, Itemp))  '面番号
                    For J = 1 To 3
                        PsurfC(I, J) = Val(DataBuf(J + 2, Itemp)) 'PsurfC
                    Next J
                Next I
                HDatDisp()
            ' Materials and springs get their snapshot back into the grid cells only. The arrays
            ' change when the screen is next stored.
            Case Else
                For I = 0 To IendD
                    For J = 1 To JendD
                        DataGrid1(J, I).Value = DataBuf(J, I)
                    Next J
                Next I
        End Select
        ' Moves the selection back to the cell where the paste was anchored.
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)

    End Sub

    ''' <summary>
    ''' Builds the element grid. Column 0 is the row number, column 1 the kind, column 2 the
    ''' material, columns 3 to 22 the twenty node slots, and column 23 the angle. EDatStore and
    ''' PasteTreat use the same positions.
    ''' </summary>
    Private Sub EDatDisp()
        Dim KposX, KposY As String
        Dim I, J, Item As Integer
        Dim Tbl As New System.Data.DataTable
        KposX = ""
        KposY = ""
        Label1.Text = "要素データの入力"
        KposX = "注）最終項目φyBは、部材断面Y軸の角度で、"
        Label2.Text = KposX + "断面の最も上向き方向から左回りの角度（°）"
        Label3.Text = ""
        Label4.Text = "［種類番号］0:立体要素、1:トラス、2：ラーメン、3:左端回転、4:右端回転"
        ' Mode 1 hides the batch button, because Button3_Click has no element branch.
        ButtonDisp(1)

        'フィールドの名前と値
        Tbl.MinimumCapacity = NelemC
        Tbl.Columns.Add("要素番号", GetType(String))
        Tbl.Columns.Add("種類番号.", GetType(String))
        Tbl.Columns.Add("材料番号", GetType(String))
        For J = 1 To 20
            KposY = "節点順" & Str(J)
            Tbl.Columns.Add(KposY, GetType(String))
        Next J
        Tbl.Columns.Add("φyB", GetType(String))   '部材断面Y軸の角度

        For I = 1 To NelemC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            For J = 0 To 23
                Select Case J
                    Case 0
                        KposY = Str(I)          '要素番号
                    Case 1
                        KposY = Str(KindEC(I))  '種別
                    Case 2
                        Item = NumMatC(I)
                        ' A stored material number of 0 is displayed as 1. Because EDatStore reads
                        ' the grid, storing this screen writes 1 back into NumMatC.
                        If Item = 0 Then Item = 1
                        KposY = Str(Item) '材料番号
                    Case 23
                        ' The angle is assigned without Str, so it is converted to text without
                        ' the leading space the other columns get.
                        KposY = AngleYBarC(I) '部材断面Y軸の角度
                    Case Else
                        ' For J from 3 to 22, J - 2 gives node slots 1 to 20.
                        KposY = Str(NNelemC(I, J - 2)) '節点番号
                End Select
                workRow(J) = KposY
            Next J
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                           '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum     'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads the element grid into KindEC, NumMatC, NNelemC and AngleYBarC. There is no row
    ''' deletion on this screen, so NelemC never changes here.
    ''' </summary>
    Private Sub EDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, Itemp As Integer

        For I = 1 To NelemC
            Itemp = I - 1
            KindEC(I) = Val(Dtx.Rows(Itemp).Item(1))
            ' Out-of-range kinds fall back to 0. For example, an entered 7 or -2 is stored as 0.
            If KindEC(I) < 0 Or KindEC(I) > 4 Then KindEC(I) = 0
            NumMatC(I) = Val(Dtx.Rows(Itemp).Item(2))
            For J = 1 To 20
                NNelemC(I, J) = Val(Dtx.Rows(Itemp).Item(J + 2))
            Next J
            ' For any member kind from 1 to 4, only node slots 1 and 2 are kept. Slots 3 to 20 are
            ' zeroed, so a kind-2 row with 12 typed in slot 5 stores 0 there.
            If KindEC(I) > 0 Then
                For J = 3 To 20
                    NNelemC(I, J) = 0
                Next J
            End If
            AngleYBarC(I) = Val(Dtx.Rows(Itemp).Item(23))
        Next I

    End Sub

    ''' <summary>
    ''' Builds the coordinate-load grid. Column 0 is the row number, columns 1 to 3 are the X, Y and
    ''' Z position, and columns 4 to 6 are the three force components.
    ''' </summary>
    Private Sub FADatDisp()
        '座標位置荷重データの入力
        Dim KposY As String
        Dim I, J As Integer
        Dim Tbl As New System.Data.DataTable
        '画面の説明
        Label1.Text = "座標位置荷重ﾃﾞｰﾀの入力"
        Label2.Text = ""
        Label3.Text = "最初の座標に-999を入力すると、その行を削除・前詰めします。"
        Label4.Text = ""
        ButtonDisp(2)
        Button3.Text = "一括コピー"


        'フィールドの名前と値
        Tbl.MinimumCapacity = NforceC
        Tbl.Columns.Add("荷重番号", GetType(String))
        Tbl.Columns.Add("X座標", GetType(String))
        Tbl.Columns.Add("Y座標", GetType(String))
        Tbl.Columns.Add("Z座標", GetType(String))
        Tbl.Columns.Add("ＦX", GetType(String))
        Tbl.Columns.Add("ＦY", GetType(String))
        Tbl.Columns.Add("ＦZ", GetType(String))

        For I = 1 To NforceAC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            For J = 0 To 6
                Select Case J
                    Case 0
                        KposY = Str(I)         '荷重番号
                    Case 1
                        KposY = Str(XFA(I))    'X座標
                    Case 2
                        KposY = Str(YFA(I))    'Y座標
                    Case 3
                        KposY = Str(ZFA(I))    'Z座標
                    Case Else
                        ' Columns 4 to 6 map to ForceAC components 1 to 3 through J - 3.
                        KposY = Str(ForceAC(I, J - 3))  'Fx
                End Select
                workRow(J) = KposY
            Next J
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                        '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum  'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads positions and forces back from the grid. Rows whose X value is exactly -999 are
    ''' removed instead of rows with a negative key. Compaction works as in BDatStore, so X values
    ''' 0, -999, 2.5 leave two rows with NforceAC set to 2.
    ''' </summary>
    Private Sub FADatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, Itemp, NforceAP As Integer

        NforceAP = 0
        For I = 1 To NforceAC
            Itemp = I - 1
            XFA(I) = Val(Dtx.Rows(Itemp).Item(1))
            ' The test is exact equality. Val gives exactly -999 for the text -999, and that value
            ' is representable in Single, so the marker matches, but a value such as -999.5 or any
            ' other negative X keeps the row.
            If XFA(I) <> -999.0 Then NforceAP = NforceAP + 1 '負数でなければカウント
            YFA(I) = Val(Dtx.Rows(Itemp).Item(2))
            ZFA(I) = Val(Dtx.Rows(Itemp).Item(3))
            For J = 1 To 3
                ForceAC(I, J) = Val(Dtx.Rows(Itemp).Item(J + 3))
            Next J
        Next I
        '負数の行を詰める
        If NforceAP < NforceAC Then
            Dim XfaP(NforceAC) As Single, YfaP(NforceAC) As Single, ZfaP(NforceAC) As Single, ForceAP(NforceAC, 3) As Single
            '現在のデータを一時配列に格納する
            For I = 1 To NforceAC
                XfaP(I) = XFA(I)
                YfaP(I) = YFA(I)
                ZfaP(I) = ZFA(I)
                For J = 1 To 3
                    ForceAP(I, J) = ForceAC(I, J)
                Next J
            Next I
            '負数を除いてデータを格納する
            NforceAP = 0
            For I = 1 To NforceAC
                ' Snapshot values are compared, so rows are judged by what the grid held before
                ' compaction began.
                If XfaP(I) <> -999.0 Then
                    NforceAP = NforceAP + 1
                    XFA(NforceAP) = XfaP(I)
                    YFA(NforceAP) = YfaP(I)
                    ZFA(NforceAP) = ZfaP(I)
                    For J = 1 To 3
                        ForceAC(NforceAP, J) = ForceAP(I, J)
                    Next J
                End If
            Next I
            ' NforceAb is given the same compacted count as NforceAC.
            NforceAb = NforceAP
            NforceAC = NforceAP
        End If

    End Sub

    ''' <summary>
    ''' Builds the nodal-load grid. Column 0 is the row number, column 1 the loaded node, and
    ''' columns 2 to 7 the three forces and three moments, stored at ForceC index J.
    ''' </summary>
    Private Sub FDatDisp()
        '節点荷重データの入力
        Dim I, J As Integer
        Dim Tbl As New System.Data.DataTable
        '画面の説明
        Label1.Text = "荷重節点データの入力"
        Label2.Text = ""
        Label3.Text = "節点番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Text = ""
        ButtonDisp(2)
        Button3.Text = "一括コピー"

        'フィールドの名前と値
        Tbl.MinimumCapacity = NforceC
        Tbl.Columns.Add("荷重番号", GetType(String))
        Tbl.Columns.Add("節点番号", GetType(String))
        Tbl.Columns.Add("ＦX", GetType(String))
        Tbl.Columns.Add("ＦY", GetType(String))
        Tbl.Columns.Add("ＦZ", GetType(String))
        Tbl.Columns.Add("Ｍx", GetType(String))
        Tbl.Columns.Add("Ｍy", GetType(String))
        Tbl.Columns.Add("Ｍz", GetType(String))

        For I = 1 To NforceC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            workRow(0) = Str(I)
            workRow(1) = Str(KPforceC(I))
            For J = 1 To 6
                workRow(J + 1) = Str(ForceC(I, J))
            Next J
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                        '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum  'これで表示開始行を変えることが出来る。0は上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads node numbers and the six load components. Rows whose node number is negative are
    ''' removed, using the same snapshot and compaction steps as BDatStore, and NforceC and Nforceb
    ''' become the kept count.
    ''' </summary>
    Private Sub FDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, Itemp, NforceP As Integer

        NforceP = 0
        For I = 1 To NforceC
            Itemp = I - 1
            KPforceC(I) = Val(Dtx.Rows(Itemp).Item(1))
            ' A blank node cell reads as 0 and counts as kept.
            If KPforceC(I) >= 0 Then NforceP = NforceP + 1 '節点番号の負数でなければカウント
            For J = 1 To 6
                ForceC(I, J) = Val(Dtx.Rows(Itemp).Item(J + 1))
            Next J
        Next I
        '負数の行を詰める
        If NforceP < NforceC Then
            Dim KPforceP(NforceC) As Integer, ForceP(NforceC, 6) As Single
            '現在のデータを一時配列に格納する
            For I = 1 To NforceC
                KPforceP(I) = KPforceC(I)
                For J = 1 To 6
                    ForceP(I, J) = ForceC(I, J)
                Next J
            Next I
            '負数を除いてデータを格納する
            NforceP = 0
            For I = 1 To NforceC
                If KPforceP(I) >= 0 Then
                    NforceP = NforceP + 1
                    KPforceC(NforceP) = KPforceP(I)
                    For J = 1 To 6
                        ForceC(NforceP, J) = ForceP(I, J)
                    Next J
                End If
            Next I
            Nforceb = NforceP
            NforceC = NforceP
        End If


    End Sub

    ''' <summary>
    ''' Builds a single-row grid. Column 0 is a fixed label and columns 1 to 3 show GravMultiC
    ''' entries 1 to 3.
    ''' </summary>
    Private Sub GDatDisp()
        Dim I As Integer
        Dim Tbl As New System.Data.DataTable

        Label1.Text = "自重倍率データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Text = ""
        ' Mode 0 hides copy, paste, cancel and batch. Ctrl+V still reaches PasteTreat, but with no
        ' column bound set for this stage it writes nothing.
        ButtonDisp(0)

        'フィールドの名前と値
        Tbl.MinimumCapacity = 1
        Tbl.Columns.Add("座標軸", GetType(String))
        Tbl.Columns.Add("Ｘ方向", GetType(String))
        Tbl.Columns.Add("Ｙ方向", GetType(String))
        Tbl.Columns.Add("Ｚ方向", GetType(String))

        Dim workRow As System.Data.DataRow = Tbl.NewRow()
        workRow(0) = "自重倍率"

        For I = 1 To 3
            workRow(I) = Str(GravMultiC(I))  '倍率
        Next I
        Tbl.Rows.Add(workRow)

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        ' Unlike the other screens, no scroll position is applied, since there is only one row.
        DataGrid1.DataSource = Dtx                        '要注意：１行目が項目名称が左詰めになる
    End Sub

    ''' <summary>
    ''' Reads only row 0 of the grid. Columns 1 to 3 become GravMultiC entries 1 to 3.
    ''' </summary>
    Private Sub GDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim J As Integer


        For J = 1 To 3
            GravMultiC(J) = Val(Dtx.Rows(0).Item(J))     '自重倍率
        Next J

    End Sub

    ''' <summary>
    ''' Builds the surface-load grid. Column 0 is the row number, then element number, face number,
    ''' two normal load values and one tangential value in columns 3 to 5.
    ''' </summary>
    Private Sub HDatDisp()
        '表面分布荷重データの入力
        Dim KposY As String
        Dim I, J, Item, K As Integer
        Dim Tbl As New System.Data.DataTable
        '画面の説明
        KposY = "［面番号］立体要素のみ面番号1～6を指定、-1：部材要素"
        Label1.Text = "表面分布荷重データの入力"
        Label2.Text = KposY
        Label3.Text = "要素番号に-1を入力すると、その行を削除・前詰めします。"
        Label4.Text = ""
        ButtonDisp(2)
        Button3.Text = "一括コピー"


        'フィールドの名前と値
        Tbl.MinimumCapacity = NsurfC
        Tbl.Columns.Add("荷重番号", GetType(String))
        Tbl.Columns.Add("要素番号", GetType(String))
        Tbl.Columns.Add("面番号", GetType(String))
        Tbl.Columns.Add("垂直分布荷重1", GetType(String))
        Tbl.Columns.Add("垂直分布荷重2", GetType(String))
        Tbl.Columns.Add("接線分布荷重", GetType(String))

        For I = 1 To NsurfC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            workRow(0) = Str(I)
            Item = KPsurfC(I, 1)
            J = KPsurfC(I, 2)
            workRow(1) = Str(Item)
            ' For an element whose KindEC is above 0, the face column shows -1 whatever face is
            ' stored. Because HDatStore reads the grid, storing writes -1 back; for example,
            ' element 8 of kind 2 stored with face 3 becomes face -1.
            If KindEC(Item) > 0 Then J = -1
            workRow(2) = Str(J)
            For K = 1 To 3
                workRow(K + 2) = Str(PsurfC(I, K))
            Next K
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                          '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum    'これで表示開始行を変えることが出来る。0は上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads element, face and three load values from each row. Rows whose element number is
    ''' negative are removed with the same snapshot and compaction as BDatStore, and NsurfC and
    ''' Nsurfb become the kept count.
    ''' </summary>
    Private Sub HDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, Itemp, NsurfP As Integer

        NsurfP = 0
        For I = 1 To NsurfC
            Itemp = I - 1
            KPsurfC(I, 1) = Val(Dtx.Rows(Itemp).Item(1))  '要素番号
            KPsurfC(I, 2) = Val(Dtx.Rows(Itemp).Item(2))  '面番号
            For J = 1 To 3
                PsurfC(I, J) = Val(Dtx.Rows(Itemp).Item(J + 2))
            Next J
            ' Only the element number decides deletion. The face number, which may legitimately be
            ' -1, does not.
            If KPsurfC(I, 1) >= 0 Then NsurfP = NsurfP + 1 '拘束節点の要素番号の値が負数でなければカウント
        Next I
        '負数の行を詰める
        If NsurfP < NsurfC Then
            Dim KPsurfP(NsurfC, 2) As Integer, PsurfP(NsurfC, 3) As Single
            '現在のデータを一時配列に格納する
            For I = 1 To NsurfC
                For J = 1 To 2
                    KPsurfP(I, J) = KPsurfC(I, J)
                Next J
                For J = 1 To 3
                    PsurfP(I, J) = PsurfC(I, J)
                Next J
            Next I
            '負数を除いてデータを格納する
            NsurfP = 0
            For I = 1 To NsurfC
                If KPsurfP(I, 1) >= 0 Then
                    NsurfP = NsurfP + 1
                    For J = 1 To 2
                        KPsurfC(NsurfP, J) = KPsurfP(I, J)
                    Next J
                    For J = 1 To 3
                        PsurfC(NsurfP, J) = PsurfP(I, J)
                    Next J
                End If
            Next I
            Nsurfb = NsurfP
            NsurfC = NsurfP
        End If


    End Sub

    ''' <summary>
    ''' Builds the material grid. Column 0 is the material number and columns 1 to 14 show DataMatC
    ''' entries 1 to 14 in the order of the headers.
    ''' </summary>
    Private Sub MDatDisp()
        '材料データの入力 
        Dim I, J As Integer
        Dim Tbl As New System.Data.DataTable
        '画面の説明
        Label1.Text = "材料データの入力"
        Label2.Text = "立体要素は項目γまで"
        Label3.Text = ""
        Label4.Text = ""
        ' Mode 1 hides the batch button, because Button3_Click has no material branch.
        ButtonDisp(1)

        'フィールドの名前と値
        Tbl.MinimumCapacity = NmatC
        Tbl.Columns.Add("材料番号", GetType(String))  ' Enode
        Tbl.Columns.Add("Ｅ", GetType(String))   ' Xeleme1
        Tbl.Columns.Add("ν", GetType(String))   ' Xeleme2
        Tbl.Columns.Add("γ", GetType(String))   ' Xeleme3
        Tbl.Columns.Add("Ａ", GetType(String))   ' Aeleme
        Tbl.Columns.Add("ＩyB", GetType(String))  ' Ieleme
        Tbl.Columns.Add("ＩzB", GetType(String))  ' Jeleme
        Tbl.Columns.Add("Ｋ", GetType(String))   ' Keleme
        Tbl.Columns.Add("Ｚy1", GetType(String))  ' ZPYeleme1
        Tbl.Columns.Add("Ｚy2", GetType(String))  ' ZPYeleme2
        Tbl.Columns.Add("Ｚz1", GetType(String))  ' ZPZeleme1
        Tbl.Columns.Add("Ｚz2", GetType(String))  ' ZPZeleme2
        Tbl.Columns.Add("Ｃsy", GetType(String))  ' CsyBeleme
        Tbl.Columns.Add("Ｃsz", GetType(String))  ' CszBeleme
        Tbl.Columns.Add("Ｚp", GetType(String))   ' ZPeleme

        '１行毎にデータを格納します。
        For I = 1 To NmatC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            workRow(0) = Str(I)  '材料番号
            For J = 1 To 14
                workRow(J) = Str(DataMatC(I, J))
            Next J
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                           '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum     'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Copies columns 1 to 14 of every row into DataMatC. There is no deletion marker, so NmatC is
    ''' unchanged.
    ''' </summary>
    Private Sub MDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J, Itemp As Integer

        For I = 1 To NmatC
            Itemp = I - 1
            For J = 1 To 14
                DataMatC(I, J) = Val(Dtx.Rows(Itemp).Item(J))
            Next J
        Next I

    End Sub

    ''' <summary>
    ''' Pastes tab- or comma-separated clipboard text starting at the current cell. The routine
    ''' first stores the grid into the arrays, then saves a snapshot of the grid in DataBuf for
    ''' CancelTreat. It then writes each pasted value into the array entry behind its target cell
    ''' and redraws, or for materials and springs writes straight into the grid. Rows past the last
    ''' data row and columns outside the data columns are skipped.
    ''' </summary>
    Private Sub PasteTreat()
        'データのペースト
        'DataGrid上に貼り付ける

        Dim I, J, K, L, Itemp, Ipos, Jpos, JS, Item As Integer
        Dim split1() As Char = {ControlChars.Cr}    '行での分割
        Dim split2() As Char = {ControlChars.Tab, ","c}      '列での分割（タブおよび",")
        Dim row_data() As String           '1行の文字列
        Dim Ylast As Integer               'データ行の上限
        Dim Jdata As Integer               'データ行の上限
        Dim JendD As Integer               '貼り付け列の上限
        Dim Xkey As Single                 '行削除の印

        ' Anything other than text on the clipboard stops the paste before the grid is stored or
        ' the snapshot is replaced.
        If Not Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Then
            MsgBox("クリップボードのデータ形式が違います！", MsgBoxStyle.OkOnly, "データエラー")
            Exit Sub
        End If

        'コピーされているデータを取得する
        '前後のEnter除去、文字列の取得
        Dim line_datas() As String = Clipboard.GetText().Replace(vbLf, "").Split(split1)
        'System.Windows.Forms.Clipboard.GetText()は、一行の文字列
        'Replaceは、文字列置き換え
        'Splitは、区切りで分解

        Ylast = line_datas.Length              ' ＝配列の長さ
        ' Removing LF and splitting on CR turns CRLF lines into entries, and a trailing line break
        ' leaves one empty entry that is dropped here. For example, "1<TAB>2" CRLF "3<TAB>4" CRLF
        ' gives entries "1<TAB>2", "3<TAB>4" and "", so Ylast is 2. Empty clipboard text gives one
        ' empty entry, Ylast 0, and nothing is pasted.
        If line_datas(Ylast - 1) = "" Then Ylast = Ylast - 1  '戻り値は要素数
        ' Ipos holds the column index and Jpos the row index of the selected cell.
        Ipos = DataGrid1.CurrentCell.ColumnIndex
        Jpos = DataGrid1.CurrentCell.RowIndex
        ' Rows marked for removal above the paste row go in the store below, so the row that was
        ' picked moves up by their number. Stage 6 marks with -999 in X, the others with a negative
        ' key.
        If KStage >= 3 And KStage <= 8 Then
            For I = 0 To DataGrid1.CurrentCell.RowIndex - 1
                Xkey = Val(Dtx.Rows(I).Item(1))
                ' If the paste starts at grid row 4 and rows 0 and 2 hold a negative key, Jpos
                ' becomes 2, the row the picked row will occupy after the store compacts the
                ' arrays. CInt rounds, so a key of -0.4 does not count as marked.
                If (KStage = 6 And Xkey = -999.0) Or (KStage <> 6 And CInt(Xkey) < 0) Then Jpos = Jpos - 1
            Next I
        End If

        ' Saves the adjusted anchor so every Disp call below scrolls to it and the final line
        ' selects it.
        Inum = Jpos
        Jnum = Ipos

        ' Records which screen the snapshot belongs to, for the check in CancelTreat.
        KStageP = KStage + 1
        ' The grid is stored into the arrays first, so pasted cells overwrite current values and
        ' the later Disp call rebuilds the grid from the arrays. For stages that remove rows with
        ' a negative key, that removal happens in this store, so they show the grid again before
        ' its size and snapshot are taken.
        Select Case KStage
            Case 0
                EDatStore()
                Jdata = NelemC - 1
                ' Column 23 is the last element column, the angle, so pasted cells may land in
                ' columns 1 to 23.
                JendD = 23
            Case 1
                PDatStore()
                Jdata = NpointC - 1
                JendD = 3
            Case 2
                Jdata = NmatC - 1
                JendD = 14
                MDatStore()
            Case 3
                ' The constrained-node layout ends at column 13: one node column plus six flag and
                ' value pairs (1 + 2 × 6).
                JendD = 13
                BDatStore()
                BDatDisp()
                Jdata = NboundPC - 1
            Case 4
                ' The face layout ends at column 8: element and face columns plus three pairs (2 +
                ' 2 × 3).
                JendD = 8
                BSDatStore()
                BSDatDisp()
                Jdata = NboundSC - 1
            Case 5
                JendD = 7
                FDatStore()
                FDatDisp()
                Jdata = NforceC - 1
            Case 6
                JendD = 6
                FADatStore()
                FADatDisp()
                Jdata = NforceAC - 1
            Case 7
                JendD = 5
                HDatStore()
                HDatDisp()
                Jdata = NsurfC - 1
            Case 8
                JendD = 8
                SDatStore()
                SDatDisp()
                Jdata = NspringC - 1
        End Select

        ' The snapshot array is sized to the data after storing and compaction, with the column as
        ' the first index and the zero-based row as the second.
        ReDim DataBuf(JendD, Jdata)
        For I = 0 To Jdata
            For J = 1 To JendD
                ' For stages 0 to 2 the grid was not redrawn, so the snapshot is the text as the
                ' user typed it. For stages 3 to 8 it is the redrawn text after deleted rows were
                ' removed.
                DataBuf(J, I) = DataGrid1(J, I).Value
            Next J
        Next I
        Select Case KStage
            Case 0
                'elemdata
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    ' Clipboard lines that would fall below the last data row are dropped. The
                    ' paste never adds rows.
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    ' The K-th cell of a line goes to column Ipos + K. For example, on the element
                    ' screen, pasting "5,6" at column 2 sets material 5 and node slot 1 to 6.
                    ' Column 0, the row number, is never written.
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            Select Case L
                                Case 1
                                    KindEC(Itemp) = Val(row_data(K))         '種別
                                Case 2
                                    NumMatC(Itemp) = Val(row_data(K))        '材料番号
                                Case 23
                                    AngleYBarC(Itemp) = Val(row_data(K))      '部材断面Y軸の角度
                                Case Else
                                    ' Columns 3 to 22 map to node slots 1 to 20.
                                    NNelemC(Itemp, L - 2) = Val(row_data(K))    '節点番号
                            End Select
                        End If
                    Next K
                Next
                EDatDisp()
            Case 1
                'pointdata
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            Select Case L
                                Case 1
                                    Xdata(Itemp) = Val(row_data(K))         'X座標
                                Case 2
                                    Ydata(Itemp) = Val(row_data(K))         'Y座標
                                Case 3
                                    Zdata(Itemp) = Val(row_data(K))         'Z座標
                            End Select
                        End If
                    Next K
                Next
                PDatDisp()
            Case 3
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            If L = 1 Then
                                NrestPC(Itemp) = Val(row_data(K))  'NrestPC
                            Else
                                ' Even columns set the flag and odd columns the value for
                                ' direction Int(L / 2). L = 2 sets the X flag, and L = 7 gives
                                ' Int(3.5) = 3 and sets the Z value.
                                JS = Int(L / 2)
                                If ((L Mod 2) = 0) Then
                                    JdirectPC(Itemp, JS) = Val(row_data(K))
                                Else
                                    VdirectPC(Itemp, JS) = Val(row_data(K))
                                End If
                            End If
                        End If
                    Next K
                Next
                BDatDisp()
            Case 4
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            Select Case L
                                Case 1
                                    KBsurfC(Itemp, 1) = Val(row_data(K))   '要素番号
                                Case 2
                                    KBsurfC(Itemp, 2) = Val(row_data(K))   '面番号
                                Case Else
                                    ' Shifting L down by one reuses the node rule. L = 3 gives
                                    ' Item 2, which sets the X flag, and L = 4 gives Item 3,
                                    ' Int(1.5) = 1, which sets the X value.
                                    Item = L - 1
                                    JS = Int(Item / 2)
                                    If ((Item Mod 2) = 0) Then
                                        JdirectSC(Itemp, JS) = Val(row_data(K))
                                    Else
                                        VdirectSC(Itemp, JS) = Val(row_data(K))
                                    End If
                            End Select
                        End If
                    Next K
                Next
                BSDatDisp()
            Case 5
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            If L = 1 Then
                                KPforceC(Itemp) = Val(row_data(K))
                            Else
                                ' Columns 2 to 7 map to ForceC components 1 to 6.
                                ForceC(Itemp, L - 1) = Val(row_data(K))
                            End If
                        End If
                    Next K
                Next
                FDatDisp()
            Case 6
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            Select Case L
                                Case 1
                                    XFA(Itemp) = Val(row_data(K))
                                Case 2
                                    YFA(Itemp) = Val(row_data(K))
                                Case 3
                                    ZFA(Itemp) = Val(row_data(K))
                                Case Else
                                    ' Columns 4 to 6 map to ForceAC components 1 to 3.
                                    ForceAC(Itemp, L - 3) = Val(row_data(K))
                            End Select
                        End If
                    Next K
                Next
                FADatDisp()
            Case 7
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    Itemp = J + 1
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            Select Case L
                                Case 1
                                    KPsurfC(Itemp, 1) = Val(row_data(K))  '要素番号
                                Case 2
                                    KPsurfC(Itemp, 2) = Val(row_data(K))  '面番号
                                Case Else
                                    ' Columns 3 to 5 map to PsurfC entries 1 to 3.
                                    PsurfC(Itemp, L - 2) = Val(row_data(K)) 'PsurfC
                            End Select
                        End If
                    Next K
                Next
                HDatDisp()
            ' Materials, springs and gravity receive the pasted text directly in the grid cells,
            ' using zero-based row J. The arrays are updated only when the screen is next stored.
            Case Else
                For I = 0 To Ylast - 1
                    J = Jpos + I
                    If J > Jdata Then Exit For
                    row_data = line_datas(I).Split(split2)
                    For K = 0 To row_data.Length - 1
                        L = Ipos + K '列方向の位置
                        If L <= JendD And L > 0 Then
                            DataGrid1(L, J).Value = row_data(K)
                        End If
                    Next
                Next
        End Select
        ' Selects the anchor cell again after the redraw replaced the bound table.
        DataGrid1.CurrentCell = DataGrid1(Jnum, Inum)
    End Sub

    ''' <summary>
    ''' Builds the node-coordinate grid. Column 0 is the node number and columns 1 to 3 are X, Y and
    ''' Z.
    ''' </summary>
    Private Sub PDatDisp()
        '節点データの入力
        Dim I As Integer
        Dim Tbl As New System.Data.DataTable
        '画面の説明
        Label1.Text = "節点データの入力"
        Label2.Text = ""
        Label3.Text = ""
        Label4.Text = ""
        ButtonDisp(2)
        ' On this screen Button3 scales all coordinates instead of copying rows. Button3_Click
        ' branches on KStage = 1 to do this.
        Button3.Text = "一括定数掛算"

        'フィールドの名前と値
        Tbl.MinimumCapacity = NpointC
        Tbl.Columns.Add("節点番号", GetType(String)) '節点番号
        Tbl.Columns.Add("Ｘ座標", GetType(String))  ' Xnode
        Tbl.Columns.Add("Ｙ座標", GetType(String))  ' Ynode
        Tbl.Columns.Add("Ｚ座標", GetType(String))  ' Znode

        For I = 1 To NpointC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            workRow(0) = Str(I)  '節点番号
            workRow(1) = Str(Xdata(I))  'X座標
            workRow(2) = Str(Ydata(I))  'Y座標
            workRow(3) = Str(Zdata(I))  'Z座標
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                        '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum 'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Copies columns 1 to 3 of each grid row into Xdata, Ydata and Zdata. There is no deletion, so
    ''' NpointC is unchanged.
    ''' </summary>
    Private Sub PDatStore()
        'データの取り込み、新たな入力データを取り込む
        Dim I, J As Integer
        Dim Xstr As String


        For I = 1 To NpointC
            For J = 1 To 3
                Xstr = Dtx.Rows(I - 1).Item(J)            '座標値
                Select Case J
                    Case 1
                        Xdata(I) = Val(Xstr)     'X座標
                    Case 2
                        Ydata(I) = Val(Xstr)     'Y座標
                    Case 3
                        Zdata(I) = Val(Xstr)     'Z座標
                End Select
            Next J
        Next I

    End Sub

    ''' <summary>
    ''' Builds the spring grid. Columns 1 and 2 hold the two node numbers, and each axis J then has
    ''' a spring constant at 2J + 1 and an initial force at 2J + 2, so the Z pair is in columns 7
    ''' and 8.
    ''' </summary>
    Private Sub SDatDisp()
        'ばね支持データの入力　節点間ばねの場合は、入力順を統一するため、節点番号1に節点番号を大きくして入力すること。
        Dim KposX, KposY As String
        Dim I, J, JS As Integer
        Dim Tbl As New System.Data.DataTable

        '画面の説明

        KposX = "節点間バネの場合、節点番号1と節点番号2を入力し、"
        KposY = "［Ｋx等］バネ定数（正方向単位変位当たりの力で負数）"
        Label1.Text = "バネ支持データの入力"
        Label2.Text = KposY + "   ［Ｆsx等］初期バネ力（正方向の力）"
        Label3.Text = "節点番号1に-1を入力すると、その行を削除・前詰めします。"

        Label4.Text = KposX + "バネ物性はＫxとＦsxに入力（節点番号1基準）。"
        ButtonDisp(2)
        Button3.Text = "一括コピー"

        'ﾌｨｰﾙﾄﾞの名前と値
        Tbl.MinimumCapacity = NspringC
        Tbl.Columns.Add("No.", GetType(String))
        Tbl.Columns.Add("節点番号1", GetType(String))
        Tbl.Columns.Add("節点番号2", GetType(String))
        Tbl.Columns.Add("Ｋx", GetType(String))
        Tbl.Columns.Add("Ｆsx", GetType(String))
        Tbl.Columns.Add("Ｋy", GetType(String))
        Tbl.Columns.Add("Ｆsy", GetType(String))
        Tbl.Columns.Add("Ｋz", GetType(String))
        Tbl.Columns.Add("Ｆsz", GetType(String))

        'データを格納します。
        For I = 1 To NspringC
            Dim workRow As System.Data.DataRow = Tbl.NewRow()
            workRow(0) = Str(I)
            For J = 1 To 2
                workRow(J) = Str(KPspringC(I, J))
            Next J
            For J = 1 To 3
                ' For J = 2 the Y constant goes to column 5 and the Y force to column 6.
                JS = 2 * J + 1
                workRow(JS) = Str(CspringC(I, J))
                workRow(JS + 1) = Str(FspringC(I, J))
            Next J
            Tbl.Rows.Add(workRow)
        Next I

        '表の表示と１列目左詰め指定
        Dtx.Columns.Clear()
        Dtx = Tbl
        DataGrid1.DataSource = Dtx                       '要注意：１行目が項目名称が左詰めになる
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum 'これで表示開始行を変えることが出来る。0は一番上
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Reads node numbers, constants and initial forces. Rows whose first node number is negative
    ''' are removed, using the same snapshot and compaction steps as BDatStore, and NspringC and
    ''' Nspringb become the kept count.
    ''' </summary>
    Private Sub SDatStore()
        'データの取り込み、新たな入力データを取り込む
        '文字列を取り込んでから、数値に変換し格納する
        Dim I, J, JS, NspringP As Integer

        NspringP = 0
        For I = 1 To NspringC
            Dim Itemp As Integer = I - 1
            For J = 1 To 2
                KPspringC(I, J) = Val(Dtx.Rows(Itemp).Item(J))       '節点番号
            Next J
            ' Only node number 1 decides deletion. A negative second node number keeps the row.
            If KPspringC(I, 1) >= 0 Then NspringP = NspringP + 1 '節点番号の負数でなければカウント
            For J = 1 To 3
                JS = 2 * J + 1
                CspringC(I, J) = Val(Dtx.Rows(Itemp).Item(JS))
                FspringC(I, J) = Val(Dtx.Rows(Itemp).Item(JS + 1))
            Next J
        Next I
        '負数の行を詰める
        If NspringP < NspringC Then
            Dim KPspringP(NspringC, 2) As Integer, CspringP(NspringC, 3) As Single, FspringP(NspringC, 3) As Single
            '現在のデータを一時配列に格納する
            For I = 1 To NspringC
                For J = 1 To 2
                    KPspringP(I, J) = KPspringC(I, J)
                Next J
                For J = 1 To 3
                    CspringP(I, J) = CspringC(I, J)
                    FspringP(I, J) = FspringC(I, J)
                Next J
            Next I
            '負数を除いてデータを格納する
            NspringP = 0
            For I = 1 To NspringC
                If KPspringP(I, 1) >= 0 Then
                    NspringP = NspringP + 1
                    For J = 1 To 2
                        KPspringC(NspringP, J) = KPspringP(I, J)
                    Next J
                    For J = 1 To 3
                        CspringC(NspringP, J) = CspringP(I, J)
                        FspringC(NspringP, J) = FspringP(I, J)
                    Next J
                End If
            Next I
            Nspringb = NspringP
            NspringC = NspringP
        End If
        ' Runs after every store, including when no row was removed, so the compacted spring
        ' arrays are always passed on.
        SpringCheck2()                        '作成した境界条件の節点間バネの入力順を統一する
    End Sub

    ''' <summary>
    ''' Advances to the next screen. It stores the current grid first if Kchange shows an edit,
    ''' increments KStage, skips screens with nothing to enter, resets the scroll and change flag,
    ''' and draws the new screen. After stage 9 it opens CompFEM3Dat1 and closes this form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        'データ設定
        Dim Kfound As Integer

        ' Without an edit the grid is not parsed, so the arrays keep exactly what the last Disp
        ' showed.
        If Kchange > 0 Then
            Select Case KStage
                Case 0
                    EDatStore()
                Case 1
                    PDatStore()
                Case 2
                    MDatStore()
                Case 3
                    BDatStore()
                Case 4
                    BSDatStore()
                Case 5
                    FDatStore()
                Case 6
                    FADatStore()
                Case 7
                    HDatStore()
                Case 8
                    SDatStore()
                Case 9
                    GDatStore()
            End Select
        End If

        ' Coming from stage 9, KStage becomes 10 and the skip loop is bypassed.
        KStage = KStage + 1
        'データへの入力を省略できる場合はスキップする
        If KStage < 10 Then
            Kfound = 0
            ' Each empty list screen advances KStage by one. For example, from materials with
            ' NboundPC = 0, NboundSC = 0 and NforceC = 3, the stage goes 3, then 4, then 5, and
            ' the nodal-load screen is shown. Stage 9 always sets Kfound, so the loop ends there
            ' at the latest.
            Do
                Select Case KStage
                    Case 1     '節点データ
                        If Koption(3) = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 2    '材料データ
                        Kfound = 1
                    Case 3    '拘束節点
                        If NboundPC = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 4    '拘束面
                        If NboundSC = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 5    '荷重節点
                        If NforceC = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 6    '座標位置荷重
                        If NforceAC = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 7    '表面分布荷重
                        If NsurfC = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 8    'バネ支持
                        If NspringC = 0 Then
                            KStage = KStage + 1
                        Else
                            Kfound = 1
                        End If
                    Case 9    '自重
                        ' When KindGravC is 0, KStage becomes 10 and the form is handed back,
                        ' instead of showing the gravity screen.
                        If KindGravC = 0 Then KStage = KStage + 1
                        Kfound = 1
                End Select
            Loop While Kfound = 0
        End If

        ' The new screen starts at the top-left cell, and Kchange is cleared so an unedited screen
        ' is not stored.
        Inum = 0
        Jnum = 0
        Kchange = 0
        Select Case KStage
            Case 1
                PDatDisp()
            Case 2
                MDatDisp()
            Case 3
                BDatDisp()
            Case 4
                BSDatDisp()
            Case 5
                FDatDisp()
            Case 6
                FADatDisp()
            Case 7
                HDatDisp()
            Case 8
                SDatDisp()
            Case 9
                GDatDisp()
            Case 10
                ' Reached when the stage after the last shown screen is 10.
                Dim newForm As New CompFEM3Dat1
                newForm.Show()   '呼ぶ
                Me.Close()
        End Select

    End Sub

    ''' <summary>
    ''' Returns to CompFEM3Dat1 without storing the current grid, so unsaved edits on this screen
    ''' are not written to the arrays.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        '戻る
        Dim newForm As New CompFEM3Dat1()
        newForm.Show()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Runs the batch action for the current screen. On the coordinate screen it multiplies all
    ''' coordinates by a factor. On list screens it repeatedly asks for a source row and a target
    ''' range and copies the source's non-key values into every target row. Both paths store the
    ''' grid first and redraw at the end, marking the data as changed.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '一括コピー
        '座標値を一括して、定数で掛ける
        Dim I, J, K, NbeginC, NendC, Icopy As Integer
        Dim grid1Max As Integer ' グリッド１の最大行数
        Dim LabelX As String = ""
        Dim PromptX, CopiedX As String
        Dim Msg As String
        Dim ErrorX As String = "データ入力が間違っています！"
        Dim KaigyouX As String = vbCrLf
        Dim StrX As String
        Dim Xrate As Single

        ' Storing first applies pending edits and deletions, so the row numbers the user enters
        ' refer to compacted rows. grid1Max is the valid upper bound for those numbers.
        Select Case KStage
            Case 1    '座標データの入力
                PDatStore()
            Case 3    '拘束節点
                BDatStore()
                LabelX = "拘束番号"
                grid1Max = NboundPC
            Case 4
                BSDatStore()
                LabelX = "拘束番号"
                grid1Max = NboundSC
            Case 5
                FDatStore()
                LabelX = "荷重番号"
                grid1Max = NforceC
            Case 6    '座標位置荷重
                FADatStore()
                LabelX = "荷重番号"
                grid1Max = NforceAC
            Case 7    '要素分布荷重の場合の要素番号
                HDatStore()
                LabelX = "荷重番号"
                grid1Max = NsurfC
            Case 8    'バネ支持
                SDatStore()
                LabelX = "荷重番号"
                grid1Max = NspringC
        End Select

        If KStage = 1 Then
            '座標点の一括掛算
            Msg = "座標値に一括掛算する定数値を入力してください。"
            Try
                StrX = InputBox(Msg, "一括定数掛算")
                If StrX = "" Then Exit Sub
                Xrate = Val(StrX)
            Catch
                Exit Sub
            End Try
            ' A cancelled prompt, or a factor of 0 from empty or non-numeric text, leaves the
            ' coordinates untouched and skips the redraw. Negative factors are accepted.
            If Xrate = 0 Then Exit Sub
            For I = 1 To NpointC
                Xdata(I) = Xrate * Xdata(I)
                Ydata(I) = Xrate * Ydata(I)
                Zdata(I) = Xrate * Zdata(I)
            Next I
            NbeginC = 1
            GoTo endX
        End If

        ' The prompt lists the three numbers to enter and that -1 ends the dialog.
        PromptX = "次の３項目を入力します。"                             'コメントの設定
        PromptX = PromptX + KaigyouX + "  1)コピー元の" + LabelX        'コメントの設定
        PromptX = PromptX + KaigyouX + "  2)コピー先の開始" + LabelX     'コメントの設定
        PromptX = PromptX + KaigyouX + "  3)コピー先の終了" + LabelX     'コメントの設定
        PromptX = PromptX + KaigyouX + "先ず、コピー元の" + LabelX + "を入力してください。"
        PromptX = PromptX + KaigyouX + "終了させる場合は、-1を入れてください。"
        PromptX = PromptX + KaigyouX

        CopiedX = "データをコピーしました。"
        CopiedX = CopiedX + KaigyouX

        J = 0
        ' J serves as the round flag. At 0 it shows the plain prompt, and after a completed copy
        ' it prepends the copied message.
        Do
            If J = 0 Then
                Msg = PromptX + KaigyouX
            Else
                Msg = CopiedX + PromptX
            End If
            Msg = Msg + KaigyouX

            Try
                StrX = InputBox(Msg, "一括コピー")

                ' Cancel ends the loop like -1, so copies made in earlier rounds are shown at endX.
                If StrX = "" Then Exit Do
                ' Val then CInt turns text such as 2.6 into 3. Any negative source number ends the
                ' loop.
                Icopy = CInt(Val(StrX))
                If Icopy < 0 Then Exit Do

                Msg = "次に、コピー先の開始" + LabelX + "を入力してください。"
                StrX = InputBox(Msg, "一括コピー")
                If StrX = "" Then Exit Do
                NbeginC = CInt(Val(StrX))

                Msg = "最後に、コピー先の終了" + LabelX + "を入力してください。"
                StrX = InputBox(Msg, "一括コピー")
                If StrX = "" Then Exit Do
                NendC = CInt(Val(StrX))
            Catch
                Exit Do
            End Try


            For I = 1 To 3
                Select Case I
                    Case 1
                        K = Icopy
                    Case 2
                        K = NbeginC
                    Case 3
                        K = NendC
                End Select
                ' All three numbers must lie in 1 to grid1Max. Otherwise an error is shown and
                ' control jumps to the redraw, keeping copies from earlier rounds.
                If K < 1 Or K > grid1Max Then
                    '添え字エラー
                    MsgBox(ErrorX, , "データエラー")
                    GoTo endX
                End If
            Next I
            If NendC < NbeginC Then
                '要素エラー
                MsgBox(ErrorX, , "データエラー")
                Exit Do
            End If

            ' Key columns are not copied: node numbers for nodes, loads and springs, and element
            ' numbers for faces and surface loads. For example, source 2 with range 5 to 7 copies
            ' row 2's flags and values into rows 5, 6 and 7, while each keeps its own node.
            Select Case KStage
                Case 3
                    For I = NbeginC To NendC
                        For J = 1 To 6
                            JdirectPC(I, J) = JdirectPC(Icopy, J)
                            VdirectPC(I, J) = VdirectPC(Icopy, J)
                        Next J
                    Next I
                Case 4
                    For I = NbeginC To NendC
                        KBsurfC(I, 2) = KBsurfC(Icopy, 2)
                        For J = 1 To 3
                            JdirectSC(I, J) = JdirectSC(Icopy, J)
                            VdirectSC(I, J) = VdirectSC(Icopy, J)
                        Next J
                    Next I
                Case 5
                    For I = NbeginC To NendC
                        For J = 1 To 6
                            ForceC(I, J) = ForceC(Icopy, J)
                        Next J
                    Next I
                Case 6
                    For I = NbeginC To NendC
                        For J = 1 To 3
                            ForceAC(I, J) = ForceAC(Icopy, J)
                        Next J
                    Next I
                Case 7
                    For I = NbeginC To NendC
                        KPsurfC(I, 2) = KPsurfC(Icopy, 2)
                        For J = 1 To 3
                            PsurfC(I, J) = PsurfC(Icopy, J)
                        Next J
                    Next I
                Case 8
                    For I = NbeginC To NendC
                        For J = 1 To 3
                            CspringC(I, J) = CspringC(Icopy, J)
                            FspringC(I, J) = FspringC(Icopy, J)
                        Next J
                    Next I
            End Select
            ' The inner copy loops overwrite J, so it is set back to 1 to mark that at least one
            ' copy was made.
            J = 1
        Loop

' Every exit path, including a cancel on the first prompt, marks the data as changed and redraws
' the screen.
endX:
        KdataChange = 1
        Kchange = 1

        ' Scrolls to the first target row. For example, a start of 5 gives grid row 4. A start of
        ' 0, which happens when the first round was cancelled, clamps to row 0, and so does stage
        ' 1, where grid1Max stays 0.
        Inum = NbeginC - 1
        If Inum < 0 Or Inum >= grid1Max Then Inum = 0
        Jnum = DataGrid1.FirstDisplayedScrollingColumnIndex

        Select Case KStage
            Case 1    '座標データの入力
                PDatDisp()
            Case 3    '拘束節点         
                BDatDisp()
            Case 4
                BSDatDisp()
            Case 5    '節点荷重データの入力   
                FDatDisp()
            Case 6    '座標位置荷重
                FADatDisp()
            Case 7    '要素分布荷重の場合の要素番号
                HDatDisp()
            Case 8    'バネ支持
                SDatDisp()
        End Select

    End Sub

    ''' <summary>
    ''' Picks the first screen from Koption. Elements come first if Koption(2) is positive,
    ''' otherwise coordinates if Koption(3) is positive, otherwise materials.
    ''' </summary>
    Private Sub CompFEM3Dat2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '呼ばれた時の、データ入力ステージ
        If Koption(2) > 0 Then
            KStage = 0 '要素情報
            EDatDisp()
        ElseIf Koption(3) > 0 Then
            KStage = 1  '座標情報
            PDatDisp()
        Else
            KStage = 2
            MDatDisp()
        End If

    End Sub

    ''' <summary>
    ''' Ctrl+V runs PasteTreat. Any key also sets the change flags, so typing in a cell makes
    ''' Button1 store the grid.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        'Ctrl+Vで貼り付け
        If (e.KeyCode = Keys.V) Then
            If ((e.Modifiers And Keys.Control) = Keys.Control) Then
                PasteTreat()
            End If
        End If
        ' KdataChange is set for the rest of the program, while Kchange only affects storing on
        ' this form.
        KdataChange = 1
        Kchange = 1
    End Sub

    ''' <summary>
    ''' Clicking in the grid also counts as an edit, so Button1 stores the grid even if only a
    ''' selection changed.
    ''' </summary>
    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        'データ変更フラグを立てる
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Copies the selected cells in the grid's own clipboard format. Its tab-separated text
        ' fits the tab splitting in PasteTreat.
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent())
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        PasteTreat()
        ' As for Ctrl+V in DataGrid1_KeyDown, so 次へ stores the pasted grid.
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Kchange is already 1 from the paste that CancelTreat requires, so the next Button1
        ' stores the restored values.
        CancelTreat()
    End Sub
End Class
