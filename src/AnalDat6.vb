Public Class AnalDat6

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '設定

        Dim ss As String = ""
        Dim sbuf As String
        Dim kh As Integer
        Dim err As Integer

        sbuf = TextBox1.Text
        If InOut = 0 Then
            ' The header is checked before DfileInpCU, which gives no flag for a wrong header. A
            ' refused or unopenable file leaves Fm and the model as they were.
            err = 0
            Try
                Call DfileInfU(0, sbuf, kh)
                If kh = 0 Then Call DfileInpCU(sbuf)
            Catch ex As Exception
                err = -1
            End Try

            If err < 0 Then
                ss = "入力データファイルを読み込めません！"
                MsgBox(ss, MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End If
            ' DfileInfU shows no message for FEM3D and Bars3D files (kh 1 and 2).
            If kh > 0 Then MsgBox("データファイルが違います！", MsgBoxStyle.OkOnly, "データエラー")
            If kh <> 0 Then Exit Sub
        Else
            ' バックアップファイル作成: the old file is kept under the same name with .bak.
            ' A file that cannot be written leaves Fm and the recent list as they were.
            err = 0
            Try
                If Koption(1) > 0 And IO.File.Exists(sbuf) Then
                    Call FileName(sbuf, ss)
                    IO.File.Copy(sbuf, ss & ".bak", True)
                End If
                Call DfileOutCU(sbuf)
            Catch ex As Exception
                err = -1
            End Try

            If err < 0 Then
                ss = "出力データファイルに書き込めません！"
                MsgBox(ss, MsgBoxStyle.OkOnly, "ファイルエラー")
                Exit Sub
            End If
        End If

        Fm = sbuf
        KdataChange = 0
        Call FileName(Fm, ss)
        Fy = ss + ".rep"
        Call TmpFileOut()

        ' KnewUFileA makes the menu's Popup handler rebuild the recent-file items.
        UFileA(0) = Fm
        Call UFileAddA()
        KnewUFileA = 1

        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'データファイル指定

        Dim ss As String = "すべてのファイル(*.*)|*.*|" & _
                           "データファイル(*.dat)|*.dat"

        ' Only the text box takes the choice; Fm changes when 設定 succeeds.
        KfileOK = 0
        If InOut = 0 Then
            OpenFileDialog1.Filter = ss
            OpenFileDialog1.FilterIndex = 2
            OpenFileDialog1.FileName = TextBox1.Text
            OpenFileDialog1.ShowDialog()
            If KfileOK > 0 Then TextBox1.Text = OpenFileDialog1.FileName
        Else
            SaveFileDialog1.Filter = ss
            SaveFileDialog1.FilterIndex = 2
            SaveFileDialog1.FileName = TextBox1.Text
            SaveFileDialog1.OverwritePrompt = True
            SaveFileDialog1.ShowDialog()
            If KfileOK > 0 Then TextBox1.Text = SaveFileDialog1.FileName
        End If

    End Sub

    Private Sub AnalDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' InOut is set by the caller before the form is created: 0 reads, 1 saves.
        If InOut = 0 Then
            Label1.Text = "データファイル読み込み"
        Else
            Label1.Text = "データファイルへ保存"
        End If

        If Fm = "" Then
            Call TmpFileIn()
        End If

        TextBox1.Text = Fm

    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1

    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1

    End Sub

End Class
