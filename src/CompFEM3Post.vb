''' <summary>
''' A dialog that takes an input data file and a result file, checks that both open, loads the
''' input, and then acts on the shared KindPost: kinds 1 to 3 open a plot form, kind 4 writes a
''' rounded copy of the result file, and kind 5 shows the key maximum values. Button1_Click drives
''' the run. ResDataTreat scans the result file for the largest magnitude in each of five value
''' groups and turns each into rounding settings through RoundPrep. ResFileMakeU then rewrites the
''' file, passing every number through RoundTreat with its group's settings. The two FileOk handlers
''' set the shared KfileOK, and each caller resets it to 0 before showing a dialog, so a cancelled
''' dialog leaves it at 0.
''' </summary>
Public Class CompFEM3Post

    ''' <summary>
    ''' Builds a text summary from fixed line counts after the displacement-maxima header: 5 lines
    ''' kept, 3 dropped, 13 and then 5 kept, 12 dropped, and 6 kept. The counts depend on the layout
    ''' the solver writes. Past the end of the file ReadLine returns Nothing, which &amp; appends as
    ''' empty text.
    ''' </summary>
    Private Sub ResDataKeyDisp()
        Dim aa As String = ""
        Dim i As Integer

        Dim f0 As New System.IO.StreamReader(Fy)
        ' The first line is discarded, and the second line becomes the title that starts the
        ' summary.
        aa = f0.ReadLine()
        Title = f0.ReadLine()
        CalcRes = Title

        Do
            aa = f0.ReadLine()
            ' A file without this section ends here, and the caller reports it.
            If aa Is Nothing Then Throw New IO.EndOfStreamException()
        Loop Until aa = "＜最大値データ（変位）＞"
        ' The header line is part of the summary.
        CalcRes = CalcRes & Cr & aa

        For i = 1 To 5
            aa = f0.ReadLine()
            CalcRes = CalcRes & Cr & aa
        Next

        For i = 1 To 3
            aa = f0.ReadLine()
        Next

        For i = 1 To 13
            aa = f0.ReadLine()
            CalcRes = CalcRes & Cr & aa
        Next

        For i = 1 To 5
            aa = f0.ReadLine()
            CalcRes = CalcRes & Cr & aa
        Next

        For i = 1 To 12
            aa = f0.ReadLine()
        Next

        For i = 1 To 6
            aa = f0.ReadLine()
            CalcRes = CalcRes & Cr & aa
        Next

        CalcRes = CalcRes & Cr

        f0.Close()

        aa = CalcRes & Cr & Cr & "クリップボードにコピーしますか？"

        ' On Yes only the summary is copied, without the question appended for the prompt.
        If MsgBox(aa, MsgBoxStyle.YesNo, "解析結果の主要値表示") = MsgBoxResult.Yes Then
            Clipboard.SetData(DataFormats.Text, CalcRes)
        End If

    End Sub

    ''' <summary>
    ''' tst(1..5) hold the largest magnitude per group, and the index is also the group index for
    ''' kind and nx in ResFileMakeU. Groups 1 and 2 are the first three and last three displacement
    ''' maxima. Group 3 is the solid stress maxima plus member entries 1-2 and 15-20. Group 4 is
    ''' reaction columns 1-3 plus member entries 3-8. Group 5 is reaction columns 4-6 plus member
    ''' entries 9-14.
    ''' </summary>
    Private Sub ResDataTreat()

        Dim ss, sbuf, file As String
        Dim id, j, n, nbound, kak As Integer
        Dim kind(5) As Integer
        Dim nx(5) As Integer
        Dim val, k, tot As Single
        Dim tst(5) As Single


        ' Each maximum is scaled by 1e-6 before it goes to RoundPrep; a maximum of 2500 gives tot
        ' = 0.0025.
        k = 0.000001
        ss = ""

        tst(1) = 0
        tst(2) = 0
        tst(3) = 0
        tst(4) = 0
        tst(5) = 0

        '------------------------------------------------
        Dim f0 As New System.IO.StreamReader(Fy)

        ' At the end of a file without a section ss is Nothing, and the Split after the loop throws
        ' to the caller, which reports it.
        Do
            ss = f0.ReadLine()
        Loop Until ss Is Nothing OrElse ss = "＊＊ 拘束境界の節点反力 ＊＊"

        ' The line right after the reaction header is skipped and not parsed.
        ss = f0.ReadLine()

        nbound = 0
        Dim s() As String
        Do
            ss = f0.ReadLine()
            s = ss.Split(",")
            ' Reaction rows end at the first line whose leading field is longer than 10
            ' characters. nbound then holds the row count that ResFileMakeU rewrites.
            If Len(s(0)) > 10 Then Exit Do
            ' In a row "12, -3.5, 0.2, 8, 1, -9, 0", columns 1-3 raise tst(4) to 8 and columns 4-6
            ' raise tst(5) to 9. Column 0 is the row label and is not read.
            For id = 1 To 6
                val = Math.Abs(CSng(s(id)))
                If id < 4 Then
                    If val > tst(4) Then
                        tst(4) = val
                    End If
                Else
                    If val > tst(5) Then
                        tst(5) = val
                    End If
                End If
            Next
            nbound = nbound + 1
        Loop

        Do
            ss = f0.ReadLine()
        Loop Until ss Is Nothing OrElse ss = "＜最大値データ（変位）＞"

        ' Two lines after each maxima header are skipped. Each following row holds its value in
        ' field 1.
        ss = f0.ReadLine()
        ss = f0.ReadLine()

        For id = 1 To 6
            ss = f0.ReadLine()
            s = ss.Split(",")

            val = Math.Abs(CSng(s(1)))
            If id <= 3 Then
                If val > tst(1) Then
                    tst(1) = val
                End If
            Else
                If val > tst(2) Then
                    tst(2) = val
                End If
            End If
        Next

        ' A group whose maximum is 0 holds only zeros and keeps kind = nx = 0; RoundPrep would never
        ' end on it.
        tot = tst(1) * k
        If tot > 0 Then Call RoundPrep(kind(1), nx(1), tot)

        tot = tst(2) * k
        If tot > 0 Then Call RoundPrep(kind(2), nx(2), tot)


        Do
            ss = f0.ReadLine()
        Loop Until ss Is Nothing OrElse ss = "＜最大値データ（立体要素の応力）＞"
        ss = f0.ReadLine()
        ss = f0.ReadLine()

        For id = 1 To 10
            ss = f0.ReadLine()
            s = ss.Split(",")

            val = Math.Abs(CSng(s(1)))
            If val > tst(3) Then
                tst(3) = val
            End If
        Next

        Do
            ss = f0.ReadLine()
        Loop Until ss Is Nothing OrElse ss = "＜最大値データ（部材要素の応力・軸力等）＞"

        ss = f0.ReadLine()
        ss = f0.ReadLine()

        For id = 1 To 20
            ss = f0.ReadLine()
            s = ss.Split(",")

            val = Math.Abs(CSng(s(1)))
            ' This split must match the one ResFileMakeU uses for the same 20 rows, or values
            ' would be rounded with the wrong group's settings.
            If id <= 2 Or id >= 15 Then
                If val > tst(3) Then
                    tst(3) = val
                End If
            ElseIf id >= 3 And id <= 8 Then
                If val > tst(4) Then
                    tst(4) = val
                End If
            Else
                If val > tst(5) Then
                    tst(5) = val
                End If
            End If
        Next

        f0.Close()

        ' Groups 3 to 5 take values from more than one section, so they are rounded only after
        ' every section has been read.
        For id = 3 To 5
            tot = tst(id) * k
            If tot > 0 Then Call RoundPrep(kind(id), nx(id), tot)
        Next

        ' SaveFileDialog1_FileOk sets KfileOK to 1; on Cancel it stays 0 and nothing is written.
        KfileOK = 0
        ss = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = ss & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fy
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()

        If KfileOK > 0 Then

            sbuf = SaveFileDialog1.FileName
            ' The rounded output is built in a buffer file first. The target defaults to Fy, which
            ' ResFileMakeU is still reading, so writing straight to it would collide.
            file = DirOpen & "\ResFileBuf.dat"

            ' Row counts of the sections: n nodes with six unknowns (rotations), j = 2 rows per
            ' member, kak nodes of solid elements (nodal stresses).
            Call NvarPDSet()
            n = 0
            For id = 1 To NpointC
                If NvarP(id) = 6 Then n = n + 1
            Next
            j = 0
            For id = 1 To NelemC
                If KindEC(id) > 0 Then j = j + 2
            Next
            ' kbuf has indexes 0..NpointC and is filled by NodeCount together with kak.
            Dim kbuf(NpointC) As Integer
            Call NodeCount(kak, kbuf)

            Call ResFileMakeU(Fy, file, n, j, nbound, kak, kind, nx)

            ' IO.File.Copy without the overwrite flag throws when the destination exists, hence
            ' the delete first.
            If IO.File.Exists(sbuf) Then
                IO.File.Delete(sbuf)
            End If

            IO.File.Copy(file, sbuf)
            IO.File.Delete(file)

            ss = "端数処理した解析結果のファイル出力が終了しました。"
            MsgBox(ss, MsgBoxStyle.OkOnly, "ファイル出力理完了")
        End If

    End Sub


    ''' <summary>
    ''' Copies lines unchanged up to each section header and the line after it, then rewrites a
    ''' fixed number of data rows: NpointC, np2, nps, nebar and npb rows, then 6, 10 and 20 maxima
    ''' rows. The headers must appear in this order. Each number is converted from text, rounded by
    ''' RoundTreat with its group's kind and nx, and written back with Str.
    ''' </summary>
    Private Sub ResFileMakeU(ByVal fyy As String, ByVal fxx As String, _
                       ByVal np2 As Integer, ByVal nebar As Integer, ByVal npb As Integer, ByVal nps As Integer, _
                        ByVal kind() As Integer, ByVal nx() As Integer)

        Dim spc As String = ""
        Dim sbuf0 As String = ""
        Dim sbuf As String = ""
        Dim id, nx2, jd, i, k As Integer
        Dim val As Single

        Dim f0 As New System.IO.StreamReader(fyy)
        Dim s() As String
        Dim f1 As New System.IO.StreamWriter(fxx)

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＊＊ 変位の出力１ ＊＊"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)


        For i = 1 To NpointC

            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            ' In this section the first field is replaced by the running index i rather than kept.
            ' Str gives positive numbers a leading space for the sign.
            sbuf = Str(i)

            For jd = 1 To 3
                ' Assigning the text field to a Single relies on VB's implicit string-to-number
                ' conversion, so a non-numeric field throws.
                val = s(jd)
                Call RoundTreat(kind(1), nx(1), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＊＊ 変位の出力２ ＊＊"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For i = 1 To np2
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            sbuf = s(0)

            For jd = 1 To 3
                val = s(jd)
                Call RoundTreat(kind(2), nx(2), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＊＊ 立体要素の節点応力の出力 ＊＊"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For i = 1 To nps
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            sbuf = s(0)

            For jd = 1 To 10
                val = s(jd)
                Call RoundTreat(kind(3), nx(3), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＊＊ 部材要素の応力・軸力等の出力 ＊＊"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For id = 1 To nebar
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            ' A member row has 15 fields. Fields 0-1 are kept, field 2 and fields 9-14 use group
            ' 3, fields 3-5 use group 4, and fields 6-8 use group 5.
            sbuf = s(0) & ",  " & s(1)
            val = s(2)
            Call RoundTreat(kind(3), nx(3), val)
            sbuf = sbuf & ",  " & Str(val)

            For k = 1 To 3
                val = s(k + 2)
                Call RoundTreat(kind(4), nx(4), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            For k = 1 To 3
                val = s(k + 5)
                Call RoundTreat(kind(5), nx(5), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            For k = 1 To 6
                val = s(k + 8)
                Call RoundTreat(kind(3), nx(3), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＊＊ 拘束境界の節点反力 ＊＊"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For id = 1 To npb
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")

            sbuf = s(0)

            For k = 1 To 3
                val = s(k)
                Call RoundTreat(kind(4), nx(4), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            For k = 1 To 3
                val = s(k + 3)
                Call RoundTreat(kind(5), nx(5), val)
                sbuf = sbuf & ",  " & Str(val)
            Next

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＜最大値データ（変位）＞"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For id = 1 To 6
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            val = s(1)
            If id < 4 Then
                Call RoundTreat(kind(1), nx(1), val)
            Else
                Call RoundTreat(kind(2), nx(2), val)
            End If

            ' The layout is the label, 8 spaces, then the value padded to 16 characters before
            ' field 2. Str(val) = " 0.0025" (7 characters) gets 9 spaces of padding.
            sbuf = s(0) & "," & Space(8)
            spc = Str(val)
            nx2 = 16 - Len(spc)
            If nx2 < 0 Then nx2 = 0
            sbuf = sbuf & spc & "," & Space(nx2)
            sbuf = sbuf & s(2)

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＜最大値データ（立体要素の応力）＞"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For id = 1 To 10
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            val = s(1)
            Call RoundTreat(kind(3), nx(3), val)

            sbuf = s(0) & ",  "
            ' The value starts at column 10 and field 2 at column 30, counted from the start of
            ' the line.
            sbuf = sbuf & Space(10 - Len(sbuf)) & Str(val) & ",  "
            sbuf = sbuf & Space(30 - Len(sbuf)) & s(2)

            f1.WriteLine(sbuf)
        Next

        Do
            sbuf = f0.ReadLine()
            f1.WriteLine(sbuf)
        Loop Until sbuf = "＜最大値データ（部材要素の応力・軸力等）＞"

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        For id = 1 To 20
            sbuf = f0.ReadLine()
            s = sbuf.Split(",")
            val = s(1)
            ' This is the same 20-row grouping that ResDataTreat used to find the maxima.
            If id <= 2 Or id >= 15 Then
                Call RoundTreat(kind(3), nx(3), val)
            ElseIf id > 2 And id < 9 Then
                Call RoundTreat(kind(4), nx(4), val)
            Else
                Call RoundTreat(kind(5), nx(5), val)
            End If

            ' k is reused here as the gap width after the label: 5 for rows 1-2, 6 for rows 3-4, 2
            ' for rows 5-14 and 3 for rows 15-20.
            If id <= 2 Then
                k = 5
            ElseIf id <= 4 Then
                k = 6
            ElseIf id <= 14 Then
                k = 2
            Else
                k = 3
            End If

            sbuf = s(0) & "," & Space(k)
            spc = Str(val)
            sbuf0 = Space(16 - Len(spc))
            sbuf = sbuf & spc & "," & sbuf0
            spc = s(2)
            nx2 = 12 - Len(spc)
            If nx2 < 0 Then nx2 = 0
            sbuf0 = Space(nx2)
            sbuf = sbuf & spc & "," & sbuf0
            sbuf = sbuf & s(3)

            f1.WriteLine(sbuf)
        Next

        ' Only one more line is copied after the last block, and the output file ends there.
        sbuf = f0.ReadLine()
        f1.WriteLine(sbuf)

        f0.Close()
        f1.Close()

    End Sub

    ''' <summary>
    ''' Runs the chosen post-processing. The dialog closes only when every step succeeds, so after
    ''' an error the user can correct the paths and retry.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '設定

        Dim ss As String = ""
        Dim sbuf As String
        Dim jj As Integer
        Dim err As Integer



        Fm = TextBox1.Text
        Fy = TextBox2.Text
        ' Pass 1 tests Fm and pass 2 tests Fy; a file that cannot be opened stops the run with a
        ' message naming which one.
        For jj = 1 To 2
            If jj = 1 Then sbuf = Fm Else sbuf = Fy
            err = 0
            Try
                Dim f9 As New System.IO.StreamReader(sbuf)
                f9.Close()
            Catch
                err = -1
            End Try
            If err < 0 Then
                If jj = 1 Then ss = "入力" Else ss = "結果"
                ss = ss & "データファイルが開けません！"
                MsgBox(ss, MsgBoxStyle.OkOnly, "オープンエラー")
                Exit Sub
            End If
        Next

        err = 0
        Try
            ' Loads the input data into shared state. Any exception leaves KfileOK at 0 and stops
            ' the run.
            Call DfileInpCU(Fm)
        Catch ex As Exception
            err = -1
        End Try

        If err < 0 Then
            KfileOK = 0
            ss = "入力データファイルを読み込めません！"
            MsgBox(ss, MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If

        Call TmpFileOut()

        ' Kinds 1-3 need per-node arrays sized from NpointC before Elem3DPrep and CfileDispU fill
        ' them. Kinds 4 and 5 read only the result file. A result file without the sections read
        ' (such as that of a run stopped by a data error) is reported, and this dialog stays open.
        Try
            If KindPost < 4 Then
                ReDim Tdisp(NpointC, 3)
                ReDim Tu(NpointC)
                ReDim Xnew(NpointC)
                ReDim Ynew(NpointC)
                ReDim Znew(NpointC)

                Call Elem3DPrep()
                Call CfileDispU(Fy, Tdisp)
            End If

            Select Case KindPost
                Case 1
                    ' Kinds 1 and 3 both open CompFEM3Pos1.
                    Dim fp As New CompFEM3Pos1
                    fp.Show()
                Case 2
                    Dim fa As New CompFEM3Pos6
                    fa.Show()
                Case 3
                    Dim fd As New CompFEM3Pos1
                    fd.Show()
                Case 4
                    Call ResDataTreat()
                Case 5
                    Call ResDataKeyDisp()
            End Select
        Catch ex As Exception
            MsgBox("結果データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End Try

        ' This is reached only when no exception occurred above.
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()

    End Sub


    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '入力データファイル指定

        Dim ss As String = ""

        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & _
                                 "データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        ' The result path follows the input: the ss returned by FileName, with ".rep" appended,
        ' replaces both Fy and the text box.
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                Call FileName(Fm, ss)
                Fy = ss + ".rep"
                TextBox2.Text = Fy
            End If
        End If

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '結果用ファイル指定

        KfileOK = 0
        Dim ss As String = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        OpenFileDialog1.Filter = ss & "rep)|*.rep"
        OpenFileDialog1.FilterIndex = 2
        ' With an empty box the dialog keeps whatever FileName it already had.
        If TextBox2.Text = "" Then
        Else
            OpenFileDialog1.FileName = TextBox2.Text
        End If
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = OpenFileDialog1.FileName
            TextBox2.Text = Fy
        End If

    End Sub

    Private Sub CompFEM3Post_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ss As String = ""

        Select Case KindPost
            Case 1
                Label1.Text = "等高線図の作成"
            Case 2
                Label1.Text = "変位図の作成"
            Case 3
                Label1.Text = "応力図の作成"
            Case 4
                Label1.Text = "解析結果の端数処理"
            Case 5
                Label1.Text = "解析結果の主要値表示"
        End Select

        ' TmpFileIn is called only when no input path is set yet.
        If Fm = "" Then
            Call TmpFileIn()
        End If

        TextBox1.Text = Fm

        ' An existing Fy is kept; a result path is derived from Fm only when Fy is empty.
        If Fm <> "" And Fy = "" Then
            Call FileName(Fm, ss)
            Fy = ss + ".rep"
        End If

        TextBox2.Text = Fy

    End Sub

    ''' <summary>
    ''' FileOk fires only when the user confirms a file, so KfileOK = 1 marks a confirmed choice.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1

    End Sub

    ''' <summary>
    ''' SaveFileDialog1_FileOk sets the same KfileOK = 1 flag that ResDataTreat checks after
    ''' ShowDialog.
    ''' </summary>
    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1

    End Sub


End Class
