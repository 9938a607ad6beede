' Holds shared routines that all work on module-level arrays and scalars, so results pass between
' routines through that shared state rather than through arguments. The routines cover a fixed
' coefficient table for a transform matrix, a six-slot list of recent data files in UFileA saved
' to a temp file under DirOpen, and the direction cosines of each element's local y axis for the
' undeformed and the displaced shape. They also cover a model preview that is projected, scaled
' and drawn, the start of an analysis, and range filters for points. ViewSet must run before
' SurfaceDrawC1, because it fills the screen coordinates, the margins that XYCalc reads and the
' KEorder, KSorder and NSdraw lists the drawing walks. CalcSet must run before CalcRun, whose
' choice of solver form depends on KindSolver, and UFileAddA expects the new file name to be in
' UFileA(0) already.
Partial Module CompFEM3Com
    '一般共通モジュール

    Sub TrSet(ByRef tr(,) As Single)              '座標変換マトリックスの内容を定義する
        ' Writes fixed coefficients into tr. The loops over i and j only step through the Case
        ' labels, so each Case body runs exactly once, and j values without a Case, such as 6 or
        ' 8, write nothing. Entries that no case names keep whatever they held before the call. tr
        ' must allow indexes up to 20 in the first dimension and 27 in the second.
        Dim i, j As Integer
        ' c is Single, so each Double literal below is rounded to single precision when it is
        ' stored in c.
        Dim c As Single
        ' i = 1 fills rows 1, 3, 5, 7, 13, 15, 17 and 19; the Case Else branch for i = 2 fills
        ' rows 2, 4, 6, 8 to 12, 14, 16, 18 and 20.
        For i = 1 To 2
            For j = 1 To 27
                Select Case i
                    Case 1
                        Select Case j
                            Case 1
                                ' Each constant goes to a fixed set of positions, here three in
                                ' each of the eight rows. For row 1, the ten cases together give
                                ' exactly one value to each of columns 1 to 27.
                                c = -0.1255884
                                tr(1, 1) = c : tr(1, 9) = c : tr(1, 21) = c
                                tr(3, 3) = c : tr(3, 19) = c : tr(3, 27) = c
                                tr(5, 9) = c : tr(5, 21) = c : tr(5, 25) = c
                                tr(7, 3) = c : tr(7, 7) = c : tr(7, 27) = c
                                tr(13, 3) = c : tr(13, 7) = c : tr(13, 19) = c
                                tr(15, 1) = c : tr(15, 21) = c : tr(15, 25) = c
                                tr(17, 7) = c : tr(17, 19) = c : tr(17, 27) = c
                                tr(19, 1) = c : tr(19, 9) = c : tr(19, 25) = c
                            Case 2
                                c = -0.3124648
                                tr(1, 2) = c : tr(1, 6) = c : tr(1, 12) = c
                                tr(3, 12) = c : tr(3, 20) = c : tr(3, 24) = c
                                tr(5, 18) = c : tr(5, 24) = c : tr(5, 26) = c
                                tr(7, 6) = c : tr(7, 8) = c : tr(7, 18) = c
                                tr(13, 2) = c : tr(13, 4) = c : tr(13, 10) = c
                                tr(15, 10) = c : tr(15, 20) = c : tr(15, 22) = c
                                tr(17, 16) = c : tr(17, 22) = c : tr(17, 26) = c
                                tr(19, 4) = c : tr(19, 8) = c : tr(19, 16) = c
                            Case 3
                                c = 2.374992
                                tr(1, 3) = c
                                tr(3, 21) = c
                                tr(5, 27) = c
                                tr(7, 9) = c
                                tr(13, 1) = c
                                tr(15, 19) = c
                                tr(17, 25) = c
                                tr(19, 7) = c
                            Case 4
                                c = 0.3148157
                                tr(1, 4) = c : tr(1, 8) = c : tr(1, 10) = c
                                tr(1, 18) = c : tr(1, 20) = c : tr(1, 24) = c
                                tr(3, 2) = c : tr(3, 6) = c : tr(3, 10) = c
                                tr(3, 18) = c : tr(3, 22) = c : tr(3, 26) = c
                                tr(5, 6) = c : tr(5, 8) = c : tr(5, 12) = c
                                tr(5, 16) = c : tr(5, 20) = c : tr(5, 22) = c
                                tr(7, 2) = c : tr(7, 4) = c : tr(7, 12) = c
                                tr(7, 16) = c : tr(7, 24) = c : tr(7, 26) = c
                                tr(13, 6) = c : tr(13, 8) = c : tr(13, 12) = c
                                tr(13, 16) = c : tr(13, 20) = c : tr(13, 22) = c
                                tr(15, 2) = c : tr(15, 4) = c : tr(15, 12) = c
                                tr(15, 16) = c : tr(15, 24) = c : tr(15, 26) = c
                                tr(17, 4) = c : tr(17, 8) = c : tr(17, 10) = c
                                tr(17, 18) = c : tr(17, 20) = c : tr(17, 24) = c
                                tr(19, 2) = c : tr(19, 6) = c : tr(19, 10) = c
                                tr(19, 18) = c : tr(19, 22) = c : tr(19, 26) = c
                            Case 5
                                c = -0.4882397
                                tr(1, 5) = c : tr(1, 11) = c : tr(1, 15) = c
                                tr(3, 11) = c : tr(3, 15) = c : tr(3, 23) = c
                                tr(5, 15) = c : tr(5, 17) = c : tr(5, 23) = c
                                tr(7, 5) = c : tr(7, 15) = c : tr(7, 17) = c
                                tr(13, 5) = c : tr(13, 11) = c : tr(13, 13) = c
                                tr(15, 11) = c : tr(15, 13) = c : tr(15, 23) = c
                                tr(17, 13) = c : tr(17, 17) = c : tr(17, 23) = c
                                tr(19, 5) = c : tr(19, 13) = c : tr(19, 17) = c
                            Case 7
                                c = -0.1614496
                                tr(1, 7) = c : tr(1, 19) = c : tr(1, 27) = c
                                tr(3, 1) = c : tr(3, 9) = c : tr(3, 25) = c
                                tr(5, 3) = c : tr(5, 7) = c : tr(5, 19) = c
                                tr(7, 1) = c : tr(7, 21) = c : tr(7, 25) = c
                                tr(13, 9) = c : tr(13, 21) = c : tr(13, 25) = c
                                tr(15, 3) = c : tr(15, 7) = c : tr(15, 27) = c
                                tr(17, 1) = c : tr(17, 9) = c : tr(17, 21) = c
                                tr(19, 3) = c : tr(19, 19) = c : tr(19, 27) = c
                            Case 13
                                c = 0.2289803
                                tr(1, 13) = c : tr(1, 17) = c : tr(1, 23) = c
                                tr(3, 5) = c : tr(3, 13) = c : tr(3, 17) = c
                                tr(5, 5) = c : tr(5, 11) = c : tr(5, 13) = c
                                tr(7, 11) = c : tr(7, 13) = c : tr(7, 23) = c
                                tr(13, 15) = c : tr(13, 17) = c : tr(13, 23) = c
                                tr(15, 5) = c : tr(15, 15) = c : tr(15, 17) = c
                                tr(17, 5) = c : tr(17, 11) = c : tr(17, 15) = c
                                tr(19, 11) = c : tr(19, 15) = c : tr(19, 23) = c
                            Case 14
                                c = -0.2962959
                                tr(1, 14) = c
                                tr(3, 14) = c
                                tr(5, 14) = c
                                tr(7, 14) = c
                                tr(13, 14) = c
                                tr(15, 14) = c
                                tr(17, 14) = c
                                tr(19, 14) = c
                            Case 16
                                c = -0.16902
                                tr(1, 16) = c : tr(1, 22) = c : tr(1, 26) = c
                                tr(3, 4) = c : tr(3, 8) = c : tr(3, 16) = c
                                tr(5, 2) = c : tr(5, 4) = c : tr(5, 10) = c
                                tr(7, 10) = c : tr(7, 20) = c : tr(7, 22) = c
                                tr(13, 18) = c : tr(13, 24) = c : tr(13, 26) = c
                                tr(15, 6) = c : tr(15, 8) = c : tr(15, 18) = c
                                tr(17, 2) = c : tr(17, 6) = c : tr(17, 12) = c
                                tr(19, 12) = c : tr(19, 20) = c : tr(19, 24) = c
                            Case 25
                                c = 0.1157502
                                tr(1, 25) = c
                                tr(3, 7) = c
                                tr(5, 1) = c
                                tr(7, 19) = c
                                tr(13, 27) = c
                                tr(15, 9) = c
                                tr(17, 3) = c
                                tr(19, 21) = c
                        End Select
                    ' Branch for i = 2. In row 2 the twelve cases below again cover columns 1 to
                    ' 27 once each, for example four columns take 0.1111112 and only column 12
                    ' takes 1.284386.
                    Case Else
                        Select Case j
                            Case 1
                                c = 0.1111112
                                tr(2, 1) = c : tr(2, 9) = c : tr(2, 19) = c : tr(2, 27) = c
                                tr(4, 3) = c : tr(4, 9) = c : tr(4, 19) = c : tr(4, 25) = c
                                tr(6, 3) = c : tr(6, 21) = c : tr(6, 7) = c : tr(6, 25) = c
                                tr(8, 1) = c : tr(8, 7) = c : tr(8, 21) = c : tr(8, 27) = c
                                tr(9, 7) = c : tr(9, 9) = c : tr(9, 19) = c : tr(9, 21) = c
                                tr(10, 1) = c : tr(10, 3) = c : tr(10, 25) = c : tr(10, 27) = c
                                tr(11, 7) = c : tr(11, 9) = c : tr(11, 19) = c : tr(11, 21) = c
                                tr(12, 1) = c : tr(12, 3) = c : tr(12, 25) = c : tr(12, 27) = c
                                tr(14, 3) = c : tr(14, 21) = c : tr(14, 7) = c : tr(14, 25) = c
                                tr(16, 1) = c : tr(16, 7) = c : tr(16, 21) = c : tr(16, 27) = c
                                tr(18, 1) = c : tr(18, 19) = c : tr(18, 9) = c : tr(18, 27) = c
                                tr(20, 3) = c : tr(20, 9) = c : tr(20, 19) = c : tr(20, 25) = c
                            Case 2
                                c = -0.2707217
                                tr(2, 2) = c : tr(2, 20) = c : tr(2, 6) = c : tr(2, 24) = c
                                tr(4, 12) = c : tr(4, 18) = c : tr(4, 20) = c : tr(4, 26) = c
                                tr(6, 6) = c : tr(6, 24) = c : tr(6, 8) = c : tr(6, 26) = c
                                tr(8, 2) = c : tr(8, 8) = c : tr(8, 12) = c : tr(8, 18) = c
                                tr(9, 4) = c : tr(9, 6) = c : tr(9, 10) = c : tr(9, 12) = c
                                tr(10, 10) = c : tr(10, 12) = c : tr(10, 22) = c : tr(10, 24) = c
                                tr(11, 16) = c : tr(11, 18) = c : tr(11, 22) = c : tr(11, 24) = c
                                tr(12, 4) = c : tr(12, 6) = c : tr(12, 16) = c : tr(12, 18) = c
                                tr(14, 2) = c : tr(14, 20) = c : tr(14, 4) = c : tr(14, 22) = c
                                tr(16, 10) = c : tr(16, 16) = c : tr(16, 20) = c : tr(16, 26) = c
                                tr(18, 4) = c : tr(18, 22) = c : tr(18, 8) = c : tr(18, 26) = c
                                tr(20, 2) = c : tr(20, 8) = c : tr(20, 10) = c : tr(20, 16) = c
                            Case 3
                                c = 0.3262776
                                tr(2, 3) = c : tr(2, 21) = c
                                tr(4, 21) = c : tr(4, 27) = c
                                tr(6, 9) = c : tr(6, 27) = c
                                tr(8, 3) = c : tr(8, 9) = c
                                tr(9, 1) = c : tr(9, 3) = c
                                tr(10, 19) = c : tr(10, 21) = c
                                tr(11, 25) = c : tr(11, 27) = c
                                tr(12, 7) = c : tr(12, 9) = c
                                tr(14, 1) = c : tr(14, 19) = c
                                tr(16, 19) = c : tr(16, 25) = c
                                tr(18, 7) = c : tr(18, 25) = c
                                tr(20, 1) = c : tr(20, 7) = c
                            Case 4
                                c = 0.1596107
                                tr(2, 4) = c : tr(2, 22) = c : tr(2, 8) = c : tr(2, 26) = c
                                tr(4, 2) = c : tr(4, 8) = c : tr(4, 10) = c : tr(4, 16) = c
                                tr(6, 2) = c : tr(6, 20) = c : tr(6, 4) = c : tr(6, 22) = c
                                tr(8, 10) = c : tr(8, 16) = c : tr(8, 20) = c : tr(8, 26) = c
                                tr(9, 16) = c : tr(9, 18) = c : tr(9, 22) = c : tr(9, 24) = c
                                tr(10, 4) = c : tr(10, 6) = c : tr(10, 16) = c : tr(10, 18) = c
                                tr(11, 4) = c : tr(11, 6) = c : tr(11, 10) = c : tr(11, 12) = c
                                tr(12, 10) = c : tr(12, 12) = c : tr(12, 22) = c : tr(12, 24) = c
                                tr(14, 6) = c : tr(14, 24) = c : tr(14, 8) = c : tr(14, 26) = c
                                tr(16, 2) = c : tr(16, 8) = c : tr(16, 12) = c : tr(16, 18) = c
                                tr(18, 2) = c : tr(18, 20) = c : tr(18, 6) = c : tr(18, 24) = c
                                tr(20, 12) = c : tr(20, 18) = c : tr(20, 20) = c : tr(20, 26) = c
                            Case 5
                                c = -0.2222226
                                tr(2, 5) = c : tr(2, 23) = c
                                tr(4, 11) = c : tr(4, 17) = c
                                tr(6, 5) = c : tr(6, 23) = c
                                tr(8, 11) = c : tr(8, 17) = c
                                tr(9, 13) = c : tr(9, 15) = c
                                tr(10, 13) = c : tr(10, 15) = c
                                tr(11, 13) = c : tr(11, 15) = c
                                tr(12, 13) = c : tr(12, 15) = c
                                tr(14, 5) = c : tr(14, 23) = c
                                tr(16, 11) = c : tr(16, 17) = c
                                tr(18, 5) = c : tr(18, 23) = c
                                tr(20, 11) = c : tr(20, 17) = c
                            Case 7
                                c = -0.1040551
                                tr(2, 7) = c : tr(2, 25) = c
                                tr(4, 1) = c : tr(4, 7) = c
                                tr(6, 1) = c : tr(6, 19) = c
                                tr(8, 19) = c : tr(8, 25) = c
                                tr(9, 25) = c : tr(9, 27) = c
                                tr(10, 7) = c : tr(10, 9) = c
                                tr(11, 1) = c : tr(11, 3) = c
                                tr(12, 19) = c : tr(12, 21) = c
                                tr(14, 9) = c : tr(14, 27) = c
                                tr(16, 3) = c : tr(16, 9) = c
                                tr(18, 3) = c : tr(18, 21) = c
                                tr(20, 21) = c : tr(20, 27) = c
                            Case 10
                                c = -0.194445
                                tr(2, 10) = c : tr(2, 18) = c
                                tr(4, 6) = c : tr(4, 22) = c
                                tr(6, 12) = c : tr(6, 16) = c
                                tr(8, 4) = c : tr(8, 24) = c
                                tr(9, 8) = c : tr(9, 20) = c
                                tr(10, 2) = c : tr(10, 26) = c
                                tr(11, 8) = c : tr(11, 20) = c
                                tr(12, 2) = c : tr(12, 26) = c
                                tr(14, 12) = c : tr(14, 16) = c
                                tr(16, 4) = c : tr(16, 24) = c
                                tr(18, 10) = c : tr(18, 18) = c
                                tr(20, 6) = c : tr(20, 22) = c
                            Case 11
                                c = 0.05555563
                                tr(2, 11) = c : tr(2, 15) = c
                                tr(4, 15) = c : tr(4, 23) = c
                                tr(6, 15) = c : tr(6, 17) = c
                                tr(8, 5) = c : tr(8, 15) = c
                                tr(9, 5) = c : tr(9, 11) = c
                                tr(10, 11) = c : tr(10, 23) = c
                                tr(11, 17) = c : tr(11, 23) = c
                                tr(12, 5) = c : tr(12, 17) = c
                                tr(14, 11) = c : tr(14, 13) = c
                                tr(16, 13) = c : tr(16, 23) = c
                                tr(18, 13) = c : tr(18, 17) = c
                                tr(20, 5) = c : tr(20, 13) = c
                            Case 12
                                c = 1.284386
                                tr(2, 12) = c
                                tr(4, 24) = c
                                tr(6, 18) = c
                                tr(8, 6) = c
                                tr(9, 2) = c
                                tr(10, 20) = c
                                tr(11, 26) = c
                                tr(12, 8) = c
                                tr(14, 10) = c
                                tr(16, 22) = c
                                tr(18, 16) = c
                                tr(20, 4) = c
                            Case 13
                                c = 0.05555541
                                tr(2, 13) = c : tr(2, 17) = c
                                tr(4, 5) = c : tr(4, 13) = c
                                tr(6, 11) = c : tr(6, 13) = c
                                tr(8, 13) = c : tr(8, 23) = c
                                tr(9, 17) = c : tr(9, 23) = c
                                tr(10, 5) = c : tr(10, 17) = c
                                tr(11, 5) = c : tr(11, 11) = c
                                tr(12, 11) = c : tr(12, 23) = c
                                tr(14, 15) = c : tr(14, 17) = c
                                tr(16, 5) = c : tr(16, 15) = c
                                tr(18, 11) = c : tr(18, 15) = c
                                tr(20, 15) = c : tr(20, 23) = c
                            Case 14
                                c = -0.111111
                                tr(2, 14) = c
                                tr(4, 14) = c
                                tr(6, 14) = c
                                tr(8, 14) = c
                                tr(9, 14) = c
                                tr(10, 14) = c
                                tr(11, 14) = c
                                tr(12, 14) = c
                                tr(14, 14) = c
                                tr(16, 14) = c
                                tr(18, 14) = c
                                tr(20, 14) = c
                            Case 16
                                c = -0.006608076
                                tr(2, 16) = c
                                tr(4, 4) = c
                                tr(6, 10) = c
                                tr(8, 22) = c
                                tr(9, 26) = c
                                tr(10, 8) = c
                                tr(11, 2) = c
                                tr(12, 20) = c
                                tr(14, 18) = c
                                tr(16, 6) = c
                                tr(18, 12) = c
                                tr(20, 24) = c
                        End Select
                End Select
            Next
        Next
    End Sub
    ''' <summary>
    ''' Moves the name in UFileA(0) to the front of the six-slot list and saves it; UFileA(0) keeps
    ''' its value because the shifts only copy from it. Example: with the name already in slot 3,
    ''' slots 0, 1 and 2 move to 1, 2 and 3 and slots 4 to 6 stay. With the name absent, slots 0 to
    ''' 5 move to 1 to 6 and the old slot 6 is lost.
    ''' </summary>
    Sub UFileAddA() 'データファイルの新規追加に伴う管理
        Dim i, j, k As Integer
        ' j records whether a matching slot was found, so the full shift below runs only for a
        ' name not yet in the list.
        j = 0
        For i = 1 To 6
            ' UFileA(0) holds the name being added. If it already appears in slots 1 to 6, entries
            ' 0 to i-1 shift down one place, which overwrites the duplicate and puts the new name
            ' in slot 1.
            If UFileA(i) = UFileA(0) Then
                ' Copying from the highest index downwards moves each value before its own slot is
                ' overwritten.
                For k = i - 1 To 0 Step -1
                    UFileA(k + 1) = UFileA(k)
                Next
                j = 1
                Exit For
            End If
        Next
        If j = 0 Then
            ' Going down from slot 5 keeps every value intact until it has been copied one place
            ' up; the old slot 6 is overwritten first and drops off the list.
            For i = 5 To 0 Step -1
                UFileA(i + 1) = UFileA(i)
            Next
        End If
        ' The list is written on every call, so an I/O error while writing surfaces from this
        ' routine.
        UseFileAOut()
    End Sub
    ''' <summary>
    ''' Loads the recent-file list from the temp file into UFileA, one line per slot from slot 1
    ''' upwards. Any exception, such as a missing file on a first run, is swallowed, and slots not
    ''' reached keep their earlier values.
    ''' </summary>
    Sub UseFileAIn() 'ファイル管理データの吸い上げ
        Dim i As Integer
        Dim fn As String
        fn = DirOpen & "\CompFEM3UFileA.tmp"
        Try
            Dim sr As New System.IO.StreamReader(fn)
            i = 0
            ' Peek returns -1 at the end of the stream, so reading stops after the last line and
            ' an empty file fills no slot.
            While sr.Peek() <> -1
                i = i + 1
                ' UseFileAOut writes at most six lines, so a file it produced fills at most slots
                ' 1 to 6, in the order they were saved.
                UFileA(i) = sr.ReadLine()
            End While
            sr.Close()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites the temp file from scratch with the names in slots 1 to 6, one per line. There is
    ''' no Try here, so a failure to open or write the file propagates to the caller.
    ''' </summary>
    Sub UseFileAOut() 'データの書き出し
        Dim i As Integer
        Dim fn As String
        fn = DirOpen & "\CompFEM3UFileA.tmp"
        Dim sw As New System.IO.StreamWriter(fn)
        For i = 1 To 6
            ' The first empty slot ends the output, so names after a gap are not saved, and
            ' UseFileAIn will read back only the names before it.
            If UFileA(i) = "" Then Exit For
            sw.WriteLine(UFileA(i))
        Next
        sw.Close()
    End Sub
    ''' <summary>
    ''' For each element with KindEC above 0, finds the elevation and azimuth of the vector from its
    ''' first node to its second. It passes them with the element's y rotation to TMatrixCos and
    ''' stores the first three components of TransMat times (0, 0, 1, 1) in CosYBar. kh starts at 0
    ''' and becomes 1, with a message box and an immediate exit, when an element's two nodes share
    ''' all coordinates. CosYBar rows of later elements are then not updated.
    ''' </summary>
    Sub VCosCalc(ByRef kh As Integer)
        '要素のy軸回転角をラジアンで与えて、transマトリックスを決定する。
        '要素座標の原点(x1,y1,z1)を始点にして終点(x2,y2,z2)
        '第3軸となるy'軸を原点まわりにyT軸と考える
        'x'軸はy’とxT,yTの各軸とは垂直で正の部分は終点とする
        '要素座標のz'軸の方向は全体座標のXYZ各軸と垂直でxT軸の正の方向から
        'yT軸の正の方向に回転する場合が、時計回りとなればz'軸は上向きに
        'そうでない場合は下向きになる
        Dim i, j, l1, f1 As Integer
        Dim h1, s, a1, a2, es, ang, pe5 As Single
        Dim nel As Integer
        Dim xv(3), xvyz(4) As Single
        ' pe5 is a right angle in radians and s converts degrees to radians; for example an
        ' AngleYBarC of 30 gives ang = -30 * Pai / 180.
        pe5 = Pai / 2
        s = Pai / 180
        kh = 0
        For l1 = 1 To NelemC
            ' Elements with KindEC of 0 or below are skipped, and their CosYBar rows keep their
            ' previous values.
            If KindEC(l1) <= 0 Then GoTo 100
            j = NNelemC(l1, 1) : f1 = NNelemC(l1, 2)
            xv(1) = Xdata(f1) - Xdata(j)
            xv(2) = Ydata(f1) - Ydata(j)
            xv(3) = Zdata(f1) - Zdata(j)
            If xv(1) = 0 And xv(2) = 0 And xv(3) = 0 Then
                kh = 1
                MsgBox("要素" & Str(l1) & "の両端節点が重なっています！", _
                    MsgBoxStyle.OkOnly, "データエラー")
                Exit Sub
            End If
            ang = -AngleYBarC(l1) * s 'y軸回転角をラジアンに戻す
            ' Vectors that point down are reversed so that the z component is never negative
            ' below, and the rotation angle changes sign with them; for example (1, 2, -2) becomes
            ' (-1, -2, 2).
            If xv(3) < 0 Then
                ang = -ang
                For i = 1 To 3
                    xv(i) = -xv(i)
                Next
            End If
            nel = 0
            ' es is the elevation passed to TMatrixCos: 0 for a horizontal element and a right
            ' angle for a vertical one, where nel = 1 also skips the azimuth and fixes it at 0.
            ' Otherwise es is minus the arctangent of z over the horizontal length. Example: (3,
            ' 4, 5) has horizontal length 5, so es = -Atan(1) = -Pai/4.
            If xv(3) = 0 Then
                es = 0
            ElseIf xv(1) = 0 And xv(2) = 0 Then
                es = pe5
                nel = 1
                a1 = 0
            Else
                a1 = 0
                For i = 1 To 3
                    a1 = a1 + xv(i) * xv(i)
                Next
                h1 = Math.Sqrt(a1) 'x1,y1,z1,x2,y2,z2の始点終点間距離
                a1 = 0
                For i = 1 To 2
                    a1 = a1 + xv(i) * xv(i)
                Next
                a2 = Math.Sqrt(a1)
                es = -Math.Atan(xv(3) / a2)
            End If
            ' The azimuth a1 is found by quadrant because Atan alone returns only angles between
            ' -Pai/2 and Pai/2. Example: (-1, 1, z) gives Atan(-1) = -Pai/4, and adding Pai for
            ' the negative x yields 3*Pai/4; (0, -2, z) gives -Pai/2 directly.
            If nel = 0 Then
                If xv(1) = 0 Then
                    If xv(2) > 0 Then
                        a1 = pe5
                    Else
                        a1 = -pe5
                    End If
                Else
                    If xv(2) = 0 Then
                        If xv(1) > 0 Then
                            a1 = 0
                        Else
                            a1 = Pai
                        End If
                    Else
                        a1 = Math.Atan(xv(2) / xv(1))
                        If xv(1) < 0 Then a1 = a1 + Pai
                    End If
                End If
            End If
            ' TMatrixCos leaves its result in TransMat, which the loop below reads.
            TMatrixCos(ang, es, a1)
            ' With the homogeneous vector (0, 0, 1, 1), each CosYBar component comes out as
            ' TransMat(i, 3) + TransMat(i, 4).
            xvyz(1) = 0 : xvyz(2) = 0 : xvyz(3) = 1 : xvyz(4) = 1
            For i = 1 To 3
                h1 = 0
                For j = 1 To 4
                    h1 = h1 + TransMat(i, j) * xvyz(j)
                Next
                CosYBar(l1, i) = h1
            Next
100:    Next
    End Sub

    ''' <summary>
    ''' Same computation as VCosCalc, but the element vector includes the Tfx values at both end
    ''' nodes, so the cosines follow the displaced shape. It returns no kh and has no check for
    ''' coincident nodes.
    ''' </summary>
    Sub VCosCalc2()
        '要素のy軸回転角をラジアンで与えて、transマトリックスを決定する。
        '要素座標の原点(x1,y1,z1)を始点にして終点(x2,y2,z2)
        '第3軸となるy'軸を原点まわりにyT軸と考える
        'x'軸はy’とxT,yTの各軸とは垂直で正の部分は終点とする
        '要素座標のz'軸の方向は全体座標のXYZ各軸と垂直でxT軸の正の方向から
        'yT軸の正の方向に回転する場合が、時計回りとなればz'軸は上向きに
        'そうでない場合は下向きになる
        Dim i, j, l1, f1 As Integer
        Dim h1, s, a1, a2, es, ang, pe5 As Single
        Dim nel As Integer
        Dim xv(3), xv2(3), xvyz(4) As Single
        pe5 = Pai / 2
        s = Pai / 180
        For l1 = 1 To NelemC
            If KindEC(l1) <= 0 Then GoTo 100
            j = NNelemC(l1, 1) : f1 = NNelemC(l1, 2)
            xv(1) = Xdata(f1) - Xdata(j) 'x1,y1,z1,x2,y2,z2の差
            xv(2) = Ydata(f1) - Ydata(j)
            xv(3) = Zdata(f1) - Zdata(j)
            ' xv2 keeps the undeformed difference, which alone decides the horizontal and vertical
            ' cases further down.
            For i = 1 To 3
                xv2(i) = xv(i)
            Next
            ' j and f1 are reused from here on and no longer hold node numbers. Each becomes an
            ' offset into Lcomp, taken from NvarPSum at the node's Kcomp value minus 1. The three
            ' entries after each offset give the Tfx indexes added to x, y and z.
            j = NvarPSum(Kcomp(j) - 1) : f1 = NvarPSum(Kcomp(f1) - 1)
            xv(1) = xv(1) + Tfx(Lcomp(f1 + 1)) - Tfx(Lcomp(j + 1))
            xv(2) = xv(2) + Tfx(Lcomp(f1 + 2)) - Tfx(Lcomp(j + 2))
            xv(3) = xv(3) + Tfx(Lcomp(f1 + 3)) - Tfx(Lcomp(j + 3))
            ang = -AngleYBarC(l1) * s 'y軸回転角をラジアンに戻す
            If xv(3) < 0 Then
                ang = -ang
                For i = 1 To 3
                    xv(i) = -xv(i)
                Next
            End If
            nel = 0
            ' The case is chosen from xv2 while the else branch measures xv, so an element that is
            ' horizontal before displacement keeps es = 0 even when its displaced ends differ in
            ' height.
            If xv2(3) = 0 Then
                es = 0
            ElseIf xv2(1) = 0 And xv2(2) = 0 Then
                es = pe5
                nel = 1
                a1 = 0
            Else
                a1 = 0
                For i = 1 To 3
                    a1 = a1 + xv(i) * xv(i)
                Next
                h1 = Math.Sqrt(a1) 'x1,y1,z1,x2,y2,z2の始点終点間距離
                a1 = 0
                For i = 1 To 2
                    a1 = a1 + xv(i) * xv(i)
                Next
                a2 = Math.Sqrt(a1)
                es = -Math.Atan(xv(3) / a2)
            End If
            If nel = 0 Then
                If xv(1) = 0 Then
                    If xv(2) > 0 Then
                        a1 = pe5
                    Else
                        a1 = -pe5
                    End If
                Else
                    If xv(2) = 0 Then
                        If xv(1) > 0 Then
                            a1 = 0
                        Else
                            a1 = Pai
                        End If
                    Else
                        a1 = Math.Atan(xv(2) / xv(1))
                        If xv(1) < 0 Then a1 = Pai + a1
                    End If
                End If
            End If
            TMatrixCos(ang, es, a1)
            xvyz(1) = 0 : xvyz(2) = 0 : xvyz(3) = 1 : xvyz(4) = 1
            For i = 1 To 3
                h1 = 0
                For j = 1 To 4
                    h1 = h1 + TransMat(i, j) * xvyz(j)
                Next
                CosYBar(l1, i) = h1
            Next
100:    Next
    End Sub
    ''' <summary>
    ''' Maps a point from graph units to picture pixels in place. The offset from XaxisMin and
    ''' YaxisMin is scaled by XYscale, with x counted right from Xlower and y subtracted from Yupper
    ''' so that larger values sit higher. Cfix shrinks the y scale when it is below 1 and the x
    ''' scale otherwise. Example with XYscale 10 and offsets (2, 4): Cfix 0.5 gives Xlower + 20 and
    ''' Yupper - 20, and Cfix 2 gives Xlower + 10 and Yupper - 40.
    ''' </summary>
    Sub XYCalc(ByRef xb As Single, ByRef yb As Single) 'グラフ軸の変換
        Dim x1, y1 As Single
        x1 = xb - XaxisMin
        y1 = yb - YaxisMin
        If Cfix < 1 Then
            xb = x1 * XYscale + Xlower
            yb = Yupper - y1 * XYscale * Cfix
        Else
            xb = x1 * XYscale / Cfix + Xlower
            yb = Yupper - y1 * XYscale
        End If
    End Sub
    ''' <summary>
    ''' Projects the points xb, yb, zb of the elements in view (KdrawElem) with the view angles
    ''' XRotate, YRotate, ZRotate, scales them into a picture of w x h pixels with 20-pixel margins
    ''' and sorts the visible faces into KEorder and KSorder, as CompFEM3Dat9 does for its previews.
    ''' </summary>
    Public Sub ViewSet(ByRef gr As Graphics, ByVal w As Integer, ByVal h As Integer, _
                       ByRef xb() As Single, ByRef yb() As Single, ByRef zb() As Single)
        Dim i As Integer
        Dim xmax, ymax As Single
        ' AxisCheck finds the coordinate bounds of elements KE1 to KE2 and Rlenmax, which then
        ' sets the eye distance and height.
        Call AxisCheck(KE1, KE2, Rlenmax, AxisMax, AxisMin, xb, yb, zb)
        ' Centring on the bounding box puts the model's middle at the origin before rotation; for
        ' example bounds 0 and 10 give a centre of 5, so x = 2 becomes -3.
        For i = 1 To 3
            CenterPos(i) = 0.5 * (AxisMin(i) + AxisMax(i))
        Next i
        ' All NpointC points are shifted, including points of elements outside KE1 to KE2.
        For i = 1 To NpointC
            Xmodel(i) = xb(i) - CenterPos(1)
            Ymodel(i) = yb(i) - CenterPos(2)
            Zmodel(i) = zb(i) - CenterPos(3)
        Next i
        ' The eye distance is three times Rlenmax and the eye height twice it; with Rlenmax 10,
        ' Rlenmodel is 30 and Eyeh is 20.
        DistFactor = 3
        HFactor = 2
        Eyeh = Rlenmax * HFactor
        Rlenmodel = Rlenmax * DistFactor
        ' The order matters. TransMat is built from the three view angles and applied to the
        ' centred model coordinates. The result then passes through CoordiChange with Rlenmodel,
        ' and only after that is it projected to Xscreen and Yscreen.
        Call TmatrixCalD(XRotate, YRotate, ZRotate, TransMat)
        Call ModelTrans(NpointC, Xmodel, Ymodel, Zmodel)
        Call CoordiChange(NpointC, Rlenmodel)
        Call PerspecCalc(KE1, KE2, 0.8 * Rlenmax, Xview, Yview, Zview, Xscreen, Yscreen)
        ' There is a 20-pixel margin on each side, so a 400 by 300 picture gives x from 20 to 380
        ' and y from 20 to 280, the bounds XYCalc uses.
        Xlower = 20
        Xupper = w - 20
        Ylower = 20
        Yupper = h - 20
        ' The screen extents found here go to DrawScale together with the picture's dpi and its
        ' drawable width and height.
        Call AxisCheckS(KE1, KE2, XaxisMin, xmax, YaxisMin, ymax, Xscreen, Yscreen)
        Call DrawScale(gr.DpiX, gr.DpiY, Xupper - Xlower, Yupper - Ylower, XaxisMin, xmax, YaxisMin, ymax)
        ' SurfaceDrawC1 later walks KEorder, KSorder and NSdraw, so these checks and the sort must
        ' finish before any drawing.
        Call InnerCheck2(KE1, KE2)
        Call EyeCheck(KE1, KE2, Xmodel, Ymodel, Zmodel)
        Call SurfSort(KE1, KE2)
        Call OutSideCheck()
    End Sub
    ''' <summary>
    ''' Draws the entries that ViewSet ordered: a filled eight-point face when KSorder is above 0,
    ''' otherwise a line between the element's two nodes. A red circle of radius 4 pixels then marks
    ''' node n1 when n1 is above 0. Entries are drawn in list order, so later ones paint over
    ''' earlier ones where they overlap. kind is passed on unchanged to PaintExe.
    ''' </summary>
    Public Sub SurfaceDrawC1( _
    ByRef gr As Graphics, _
    ByVal k1 As Integer, ByVal k2 As Integer, _
    ByVal kind As Integer, _
    ByVal n1 As Integer)
        '
        Dim ii, KEnew As Integer
        Dim jj, L, KS, Ncolor As Integer
        Dim Rny, Rnx, X1, Y1 As Single
        Dim xx(2), yy(2) As Single
        Dim PColor As Color
        ' The 4-pixel pen serves all line elements and is disposed at the end; it stays black
        ' unless MultiColor is above 0.
        Dim SolidPen As New Pen(Color.Black, 4)

        For ii = 1 To CompFEM3Com.NSdraw
            KEnew = CompFEM3Com.KEorder(ii)
            KS = CompFEM3Com.KSorder(ii)
            If KS > 0 Then
                '
                ' 表面積の作画
                '
                Call CompFEM3Com.SurfaceSet(KEnew, KS, CompFEM3Com.KsurfPoint)
                ' The eight node numbers read from KsurfPoint after SurfaceSet are each converted
                ' to pixels into Xdraw and Ydraw, which PaintExe receives with the count 8.
                For jj = 1 To 8
                    L = CompFEM3Com.KsurfPoint(jj)
                    X1 = CompFEM3Com.Xscreen(L)
                    Y1 = CompFEM3Com.Yscreen(L)
                    Call CompFEM3Com.XYCalc(X1, Y1)
                    CompFEM3Com.Xdraw(jj) = X1
                    CompFEM3Com.Ydraw(jj) = Y1
                Next jj
                ' Material numbers cycle through seven fill colours: material 1 gives 0 (White), 8
                ' gives 0 again and 9 gives 1 (LightBlue). A material number of 0 gives -1, which
                ' no case matches, so that face is not painted.
                Ncolor = (CompFEM3Com.NumMatC(KEnew) - 1) Mod 7
                Select Case Ncolor
                    Case Is = 0
                        Call CompFEM3Com.PaintExe(gr, 8, Color.White, kind)
                    Case Is = 1
                        Call CompFEM3Com.PaintExe(gr, 8, Color.LightBlue, kind)
                    Case Is = 2
                        Call CompFEM3Com.PaintExe(gr, 8, Color.LightGreen, kind)
                    Case Is = 3
                        Call CompFEM3Com.PaintExe(gr, 8, Color.LightCyan, kind)
                    Case Is = 4
                        Call CompFEM3Com.PaintExe(gr, 8, Color.LightPink, kind)
                    Case Is = 5
                        Call CompFEM3Com.PaintExe(gr, 8, Color.LightYellow, kind)
                    Case Is = 6
                        Call CompFEM3Com.PaintExe(gr, 8, Color.LightGray, kind)
                End Select
            Else
                '
                '   線要素作図
                '
                For jj = 1 To 2
                    ' Line elements take their two end nodes directly from NNelemC.
                    L = CompFEM3Com.NNelemC(KEnew, jj)
                    X1 = CompFEM3Com.Xscreen(L)
                    Y1 = CompFEM3Com.Yscreen(L)
                    Call CompFEM3Com.XYCalc(X1, Y1)
                    xx(jj) = X1
                    yy(jj) = Y1
                Next jj

                ' With MultiColor above 0, ColorSet picks the pen colour from the element's
                ' material, and the pen is recoloured for every line.
                If CompFEM3Com.MultiColor > 0 Then
                    Call CompFEM3Com.ColorSet(CompFEM3Com.NumMatC(KEnew), PColor)
                    SolidPen.Color = PColor
                End If
                gr.DrawLine(SolidPen, xx(1), yy(1), xx(2), yy(2))
                ' 半径入り断面・矩形断面の場合
                Select Case CompFEM3Com.KindEC(KEnew)
                    Case Is = 3
                        ' KindEC 3 places a cyan circle of radius 4 pixels 5% of the way from the
                        ' first end, and KindEC 4 places it 5% from the second end. Example: ends
                        ' at x 100 and 200 give a centre at 105 or 195.
                        X1 = 0.95 * xx(1) + 0.05 * xx(2)
                        Y1 = 0.95 * yy(1) + 0.05 * yy(2)
                        Rny = 4
                        Rnx = 2 * Rny
                        gr.DrawEllipse(Pens.Cyan, X1 - Rny, Y1 - Rny, Rnx, Rnx)
                    Case Is = 4
                        X1 = 0.05 * xx(1) + 0.95 * xx(2)
                        Y1 = 0.05 * yy(1) + 0.95 * yy(2)
                        Rny = 4
                        Rnx = 2 * Rny
                        gr.DrawEllipse(Pens.Cyan, X1 - Rny, Y1 - Rny, Rnx, Rnx)
                End Select
            End If
        Next ii
        '
        If n1 > 0 Then
            ' n1 is a node number; its marker is drawn after all elements, so it stays on top.
            X1 = CompFEM3Com.Xscreen(n1)
            Y1 = CompFEM3Com.Yscreen(n1)
            Call CompFEM3Com.XYCalc(X1, Y1)
            Rny = 4
            Rnx = 2 * Rny
            gr.DrawEllipse(Pens.Red, X1 - Rny, Y1 - Rny, Rnx, Rnx)
        End If
        SolidPen.Dispose()
        '
    End Sub

    ''' <summary>
    ''' Sets the calculation globals from the settings of CompFEM3Calc and CompFEM3CalB: the band
    ''' solver CompFEM3Cal4 (KindSolver 1) or else the skyline solver CompFEM3Cal5 (0); for large
    ''' deformation up to nk passes until the change ratio falls below eps, else one pass.
    ''' </summary>
    Public Sub CalcSet(ByVal band As Boolean, ByVal large As Boolean, ByVal nk As String, ByVal eps As String)
        ' CalcRun reads KindSolver to choose the solver form.
        If band Then KindSolver = 1 Else KindSolver = 0
        If large Then
            ' Val reads the leading number of each text and gives 0 for text that does not start
            ' with one, so for example "abc" sets NKmax to 0.
            KindDPL = 1 : NKmax = Val(nk) : EpsCalc = Val(eps)
        Else
            ' Tfx exists only for KindDPL > 0, and the solvers read it whenever NKmax > 1.
            KindDPL = 0 : NKmax = 1
        End If
    End Sub

    ''' <summary>
    ''' Reads the data file Fm, keeps Fm and Fy in the temp file, and shows the solver form
    ''' KindSolver chooses; its Load runs the whole analysis into Fy and closes it. The form is
    ''' returned, or Nothing, with nothing run, when Fm is not a CompFEM3D data file or cannot be read.
    ''' </summary>
    Public Function CalcRun() As Form
        ' DfileInfU sets kh, and a nonzero value stops the run before the full read.
        Dim kh As Integer
        Dim fs As Form
        Try
            Call DfileInfU(0, Fm, kh)
            If kh <> 0 Then Return Nothing
            Call DfileInpCU(Fm)
        Catch
            ' Any exception while reading returns Nothing before the temp file is written or a
            ' form is created.
            Return Nothing
        End Try
        ' The temp file is written only after a successful read.
        Call TmpFileOut()
        ' KindSolver comes from CalcSet, so CalcSet has to run first; 1 selects CompFEM3Cal4 and
        ' any other value selects CompFEM3Cal5.
        If KindSolver = 1 Then fs = New CompFEM3Cal4 Else fs = New CompFEM3Cal5
        ' Show is modeless, and the form's Load handler runs inside this call before the form is
        ' returned.
        fs.Show()
        Return fs
    End Function

    ''' <summary>
    ''' Filter settings that CondCheck and CondCheck2 read. KAxis flags which coordinate ranges
    ''' apply, and index 1 of each range is the lower bound and index 2 the upper. KindCylinder
    ''' chooses the plane of a radial range about (Ac, Bc): 1 for x and y, 2 for y and z, 3 for z
    ''' and x.
    ''' </summary>
    Public KindCylinder As Integer
    Public Ac As Single
    Public Bc As Single
    Public KAxis(3) As Integer
    Public Rrange(2) As Single
    Public Xrange(2) As Single
    Public Yrange(2) As Single
    Public Zrange(2) As Single
    ''' <summary>
    ''' Checks the filter settings: ic becomes 1 when at least one filter is active and -1 at the
    ''' first active range whose lower bound exceeds its upper; equal bounds pass. With no active
    ''' filter, ic becomes -2 only if it came in as 0, so callers pass 0. Example: KAxis(1) = 1 with
    ''' Xrange (5, 2) returns -1 at once.
    ''' </summary>
    Public Sub CondCheck(ByRef ic As Integer)
        If KAxis(1) > 0 Then
            ic = 1
            If Xrange(1) > Xrange(2) Then
                ic = -1
                Exit Sub
            End If
        End If
        If KAxis(2) > 0 Then
            ic = 1
            If Yrange(1) > Yrange(2) Then
                ic = -1
                Exit Sub
            End If
        End If
        If KAxis(3) > 0 Then
            ic = 1
            If Zrange(1) > Zrange(2) Then
                ic = -1
                Exit Sub
            End If
        End If
        If KindCylinder > 0 Then
            ic = 1
            If Rrange(1) > Rrange(2) Then
                ic = -1
                Exit Sub
            End If
        End If
        If ic = 0 Then ic = -2
    End Sub
    ''' <summary>
    ''' Sets ic to 1 when the point lies outside any active filter and otherwise leaves ic as it
    ''' came in, so the caller presets it. Bounds are inclusive, and the first failing test returns
    ''' at once.
    ''' </summary>
    Public Sub CondCheck2(ByRef ic As Integer, ByVal xb As Single, ByVal yb As Single, ByVal zb As Single)
        Dim xc, yc As Single
        '------------------------------------------
        If KAxis(1) > 0 Then
            If xb < Xrange(1) Or xb > Xrange(2) Then
                ic = 1
                Exit Sub
            End If
        End If
        If KAxis(2) > 0 Then
            If yb < Yrange(1) Or yb > Yrange(2) Then
                ic = 1
                Exit Sub
            End If
        End If
        If KAxis(3) > 0 Then
            If zb < Zrange(1) Or zb > Zrange(2) Then
                ic = 1
                Exit Sub
            End If
        End If
        ' The radial test uses the distance from (Ac, Bc) in the plane chosen by KindCylinder; a
        ' value above 3 leaves xc and yc at 0, so the distance is 0. Example: KindCylinder 1,
        ' centre (0, 0) and point (3, 4, z) give sc = 5, which lies outside a range of 1 to 4, so
        ' ic becomes 1.
        If KindCylinder > 0 Then
            Select Case KindCylinder
                Case 1
                    xc = xb - Ac
                    yc = yb - Bc
                Case 2
                    xc = yb - Ac
                    yc = zb - Bc
                Case 3
                    xc = zb - Ac
                    yc = xb - Bc
            End Select
            Dim sc As Single = Math.Sqrt(xc * xc + yc * yc)
            If sc < Rrange(1) Or sc > Rrange(2) Then ic = 1
        End If
    End Sub

End Module
