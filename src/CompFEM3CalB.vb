''' <summary>
''' Runs the analysis over a list of data files in turn. Run applies the shared options once through
''' CalcSet, then for each file sets Fm and its .rep result name Fy, starts CalcRun and waits, and
''' finally reports how many finished and which were skipped.
''' </summary>
Public Class CompFEM3CalB

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '実行

        Dim ss As String = ""
        Dim skip As String = ""
        Dim ndone As Integer = 0
        Dim fs As Form

        Call CalcSet(RadioButton2.Checked, CheckBox1.Checked, TextBox3.Text, TextBox4.Text)
        For Each fx As String In ListBox1.Items
            Fm = fx
            Call FileName(Fm, ss)
            Fy = ss + ".rep"
            ' Cleared for each file, so a 1 left by the previous run is not counted again.
            Kfinish = 0
            fs = CalcRun()
            ' In batch mode (KindBatch = 1) the solver sets Kfinish = 1 at its end instead of a
            ' message box.
            If fs IsNot Nothing Then
                ' The wait also ends when the solver form is hidden; without Kfinish = 1 that
                ' file, like one whose CalcRun returned Nothing, goes to the skip list.
                Do While Kfinish = 0 And fs.Visible
                    Application.DoEvents()
                Loop
            End If
            If Kfinish = 1 Then
                ndone = ndone + 1
            Else
                skip = skip + Cr + fx
            End If
        Next

        ss = Str(ndone) + " 個のファイルの解析計算が終了しました。"
        If skip <> "" Then ss = ss + Cr + "解析しなかったファイル：" + skip
        MsgBox(ss, MsgBoxStyle.OkOnly, "バッチ処理完了")
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'データファイル追加

        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & _
                                 "データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            ' Reached only after FileOk; every picked file is added and duplicates are not
            ' filtered, so a file listed twice runs twice.
            ListBox1.Items.AddRange(OpenFileDialog1.FileNames)
        End If

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'データファイル削除
        If ListBox1.SelectedIndex >= 0 Then ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)

    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1

    End Sub

End Class
