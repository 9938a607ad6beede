''' <summary>
''' Opening the menu reads CompFEM3UFileA.tmp from the startup folder into the recent-file items,
''' enabling one item per listed name. With unsaved changes, answering No keeps Fm and opens no
''' AnalDat6 window.
''' </summary>
Public Class MenuTests
    <Fact>
    Public Sub MainWindowFillsRecentFilesFromList()
        File.WriteAllLines(Path.Combine(Application.StartupPath, "CompFEM3UFileA.tmp"), {"a1.dat", "b2.dat"})
        Using f As New CompFEM3Menu
            f.Show()
            Assert.Equal("1: a1.dat", f.UseFileA1.Text)
            Assert.True(f.UseFileA2.Enabled)
            Assert.False(f.UseFileA3.Enabled)
            ' Unsaved data: answering No to the warning keeps the model and opens no read window.
            Fm = "m.dat" : KdataChange = 1
            Boxes.Clear()
            AnswerBoxes(Sub() f.UseFileA1.PerformClick(), DialogResult.No)
            Assert.Contains(Boxes, Function(b) b.StartsWith("データ変更の警告"))
            Assert.Equal("m.dat", Fm)
            Assert.Empty(Application.OpenForms.OfType(Of AnalDat6)())
        End Using
    End Sub
End Class
