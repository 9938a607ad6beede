Public Class MenuTests
    <Fact>
    Public Sub MainWindowFillsRecentFilesFromList()
        File.WriteAllLines(Path.Combine(Application.StartupPath, "CompFEM3UFileA.tmp"), {"a1.dat", "b2.dat"})
        Using f As New CompFEM3Menu
            f.Show()
            Assert.Equal("1: a1.dat", f.UseFileA1.Text)
            Assert.True(f.UseFileA2.Enabled)
            Assert.False(f.UseFileA3.Enabled)
        End Using
    End Sub
End Class
