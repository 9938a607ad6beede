''' <summary>
''' Displacement view: the model deformed by DispRatio times the displacements Tdisp.
''' </summary>
Public Class CompFEM3Pos6

    Private Sub CompFEM3Pos6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' DispRateSet never ends when every displacement is 0, so the model is then drawn as it
        ' is.
        If DispMax(KE1, KE2, Tdisp) > 0 Then Call DispRateSet(DispRatio, Tdisp)
        TextBox1.Text = CStr(DispRatio)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Dim bmp As New Bitmap(PictureBox1.Width, PictureBox1.Height)
        Dim gr As Graphics = Graphics.FromImage(bmp)
        Dim SfontC As New Font("ＭＳ ゴシック", 9)

        DispRatio = Val(TextBox1.Text)
        Call AxisSet(Tdisp)
        gr.Clear(Color.White)
        Call ViewSet(gr, PictureBox1.Width, PictureBox1.Height, Xnew, Ynew, Znew)
        Call SurfaceDrawC1(gr, KE1, KE2, 1, 0)
        gr.DrawString(Title, SfontC, Brushes.Black, 4, 4)
        gr.DrawString("変位の倍率 =" & Str(DispRatio), SfontC, Brushes.Black, 4, 20)
        gr.Dispose()
        PictureBox1.Image = bmp
    End Sub
End Class
