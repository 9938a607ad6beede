''' <summary>
''' Runs one analysis from an input data file to a result file. On load the input name comes from
''' Fm, restored by TmpFileIn when empty, and the result name Fy is the input's base name plus .rep;
''' the two browse buttons change these names and keep the text boxes in step. Run copies both boxes
''' into Fm and Fy, applies the options through CalcSet and starts CalcRun, and the form stays open
''' with an error message when CalcRun returns Nothing.
''' </summary>
Public Class CompFEM3Calc

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '計算実行

        Fm = TextBox1.Text
        ' Typed edits in either box take effect here and override names chosen with the browse
        ' buttons.
        Fy = TextBox2.Text
        Call CalcSet(RadioButton2.Checked, CheckBox1.Checked, TextBox3.Text, TextBox4.Text)
        ' The solver form runs the whole analysis in its Load and closes itself.
        If CalcRun() Is Nothing Then
            MsgBox("入力データファイルを読み込めません！", MsgBoxStyle.OkOnly, "ファイルエラー")
            Exit Sub
        End If

        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '中止
        Me.Close()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '入力データファイル指定

        Dim ss As String = ""

        ' Reset so that only a FileOk from this dialog counts; cancelling leaves Fm and both boxes
        ' unchanged.
        KfileOK = 0
        OpenFileDialog1.Filter = "すべてのファイル(*.*)|*.*|" & _
                                 "データファイル(*.dat)|*.dat"
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                ' The result name follows the input name, as in CompFEM3Post.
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
        SaveFileDialog1.Filter = ss & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = TextBox2.Text
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            ' Only Fy changes; Fm and the input box keep their values.
            Fy = SaveFileDialog1.FileName
            TextBox2.Text = Fy
        End If

    End Sub

    Private Sub CompFEM3Calc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ss As String = ""

        If Fm = "" Then
            Call TmpFileIn()
        End If

        TextBox1.Text = Fm

        ' The result file follows the input file, so a run never writes over another model's results.
        If Fm <> "" Then
            Call FileName(Fm, ss)
            Fy = ss + ".rep"
        End If

        ' Shown even when Fm is empty, in which case Fy keeps its earlier value.
        TextBox2.Text = Fy

    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1

    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1

    End Sub

End Class
