' Test helpers: the program's message boxes are modal, so a WinForms timer answers them
' while they are open and keeps their texts for the test to check.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module TestUtil
    Public Boxes As New List(Of String)

    ''' <summary>Runs act; every message box it opens is answered with answer and its text kept.</summary>
    Public Sub AnswerBoxes(act As Action, Optional answer As DialogResult = DialogResult.OK)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name.Contains("MessageBox") Then
                                       Boxes.Add(f.Text & ": " & String.Join(" ", f.GetType().GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                                           .Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) x.GetValue(f))))
                                       f.DialogResult = answer
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            act()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    ''' <summary>The path of a file copied from tests/data into the output folder.</summary>
    Public Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function
End Module
