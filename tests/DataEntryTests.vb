''' <summary>
''' Drives the data-entry forms and checking routines on sample files and checks the shared model
''' arrays they leave behind. Most tests first load a model with DfileInpCU, because the forms and
''' DataCheck work on that global state. Grid edits are made in the DataTable behind DataGrid1 and
''' take effect once a button stores them. Modal prompts are answered by AnswerBoxes, or by
''' AnswerInputs for InputBox windows; both use timers that act while the modal loop runs.
''' </summary>
Public Class DataEntryTests
    <Fact>
    Public Sub RaisedElementCountReachesDat2Grid()
        DfileInpCU(DataFile("model1.dat"))
        Koption(2) = 1
        Dim f1 As New CompFEM3Dat1
        f1.Show()
        f1.TextBox3.Text = "4"
        f1.Button1.PerformClick()
        ' Button1 opens CompFEM3Dat2 itself, so the test finds that form among the open forms. It
        ' is not in a Using block, which is why the Finally closes it.
        Dim f2 = Application.OpenForms.OfType(Of CompFEM3Dat2)().Single()
        Try
            ' With the element count raised to 4, row index 3 holds the added element, numbered "
            ' 4" with the grid's leading space, while row 2 keeps the loaded model's data.
            Assert.Equal(" 4", f2.DataGrid1(0, 3).Value)
            Assert.Equal(" 1", f2.DataGrid1(1, 2).Value)
        Finally
            f2.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SampleFilesCombineIntoCheckedModel()
        Using f As New CompFEM3Dat9
            f.Show()
            f.TextBox1.Text = DataFile("base_fem3d.dat")
            f.TextBox2.Text = DataFile("add_bars3d.dat")
            Boxes.Clear()
            ' No answers any question box; the combined model must end with 5 elements and 21
            ' nodes.
            AnswerBoxes(Sub() f.Button1.PerformClick(), DialogResult.No)
        End Using
        Assert.Equal(5, NelemC)
        Assert.Equal(21, NpointC)
        Dim kh, num As Integer
        ' VCosCalc and DataCheck report through ByRef counts, and both must come back 0 for the
        ' combined files. DataCheck in mode 1 also shows a box starting データＯＫ.
        VCosCalc(kh)
        Assert.Equal(0, kh)
        Boxes.Clear()
        AnswerBoxes(Sub() DataCheck(1, num))
        Assert.Equal(0, num)
        Assert.Contains(Boxes, Function(b) b.StartsWith("データＯＫ"))
    End Sub

    <Fact>
    Public Sub Bars3DFileDropsFaceRestraintsAndCoordinateLoadsOfEarlierModel()
        DfileInpCU(DataFile("model1.dat"))
        DfileBars3DInpU(DataFile("add_bars3d.dat"))
        ' Reading the Bars3D file after model1 leaves both counts at 0, so model1's face
        ' restraints and coordinate loads do not carry over.
        Assert.Equal(0, NboundSC)
        Assert.Equal(0, NforceAC)
    End Sub

    <Fact>
    Public Sub DataCheckListsWrongNodeNumber()
        DfileInpCU(DataFile("model1.dat"))
        ' Three entries are spoiled: node 99 in element 1, and element 9 in the first face
        ' restraint and the first face load. DataCheck counts one error for each, giving num 3.
        NNelemC(1, 1) = 99
        KBsurfC(1, 1) = 9
        KPsurfC(1, 1) = 9
        Boxes.Clear()
        Dim num As Integer
        AnswerBoxes(Sub() DataCheck(1, num))
        Assert.Equal(3, num)
        Assert.Contains(Boxes, Function(b) b.Contains("節点番号 99は定義されていません"))
    End Sub

    <Fact>
    Public Sub BulkFixedBoundaryAddsRestraints()
        DfileInpCU(DataFile("model1.dat"))
        Using f As New CompFEM3Dat3
            f.Show()
            ' RadioButton1, the three direction boxes and the range 0..0 set through CheckBox6,
            ' TextBox5 and TextBox6 add restraints in bulk. Afterwards there are 10 records, and
            ' record 10 holds 33 with direction 3 set.
            f.RadioButton1.Checked = True
            f.CheckBox1.Checked = True
            f.CheckBox2.Checked = True
            f.CheckBox3.Checked = True
            f.CheckBox6.Checked = True
            f.TextBox5.Text = "0"
            f.TextBox6.Text = "0"
            AnswerBoxes(Sub() f.Button1.PerformClick(), DialogResult.No)
        End Using
        Assert.Equal(10, NboundPC)
        Assert.Equal(1, NrestPC(2))
        Assert.Equal(33, NrestPC(10))
        Assert.Equal(1, JdirectPC(10, 3))
    End Sub

    ''' <summary>Answers the next InputBox prompts in turn; Nothing presses Cancel.</summary>
    Private Shared Sub AnswerInputs(ParamArray texts() As String)
        Dim q As New Queue(Of String)(texts)
        ' Polling every 50 ms lets the answers arrive while InputBox runs its modal loop. Prompts
        ' are matched by their exact type Form, so the test's own derived forms are passed over.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType() Is GetType(Form) And x.Visible).ToList()
                                   Dim s = q.Dequeue()
                                   ' Each tick answers every visible prompt with the next text in
                                   ' order; the timer stops once the last text has been taken.
                                   If q.Count = 0 Then t.Stop()
                                   If s IsNot Nothing Then f.Controls.OfType(Of TextBox)().Single().Text = s
                                   ' The click is posted with BeginInvoke so it runs from the
                                   ' prompt's message loop after this tick returns. Nothing
                                   ' presses the Cancel button instead of the accept button.
                                   f.BeginInvoke(Sub() If s Is Nothing Then f.CancelButton.PerformClick() Else f.AcceptButton.PerformClick())
                               Next
                           End Sub
        t.Start()
    End Sub

    <Fact>
    Public Sub PasteUndoAndBulkCopyKeepShownRecords()
        DfileInpCU(DataFile("closed.dat"))
        Koption(2) = 0 : Koption(3) = 0
        Dim f As New CompFEM3Dat2
        f.Show()
        ' KStage 4 selects the load table that Button1 brings up.
        KStage = 4
        f.Button1.PerformClick()
        Try
            ' Load 2 is marked for removal, FX of load 5 (node 14) is pasted.
            CType(f.DataGrid1.DataSource, System.Data.DataTable).Rows(1)(1) = "-1"
            ' Column 2 of row 4 is FX of load 5. Storing the grid drops load 2, so that load
            ' becomes record 4 on node 14 and 9 loads remain.
            f.DataGrid1.CurrentCell = f.DataGrid1(2, 4)
            Clipboard.SetText("99")
            f.Button5.PerformClick()
            Assert.Equal({9, 14, 99}, {NforceC, KPforceC(4), CInt(ForceC(4, 1))})
            ' Button6 takes back the paste: record 4's FX returns to 0 while the removal of load 2
            ' stays, so the count is still 9.
            f.Button6.PerformClick()
            Assert.Equal({9, 0, 25, 1000}, {NforceC, CInt(ForceC(4, 1)), KPforceC(9), CInt(ForceC(9, 1))})
            ' Cancel on the second round must still show the first copy, which the next store reads.
            AnswerInputs("1", "8", "9", Nothing, Nothing)
            f.Button3.PerformClick()
            f.Button3.PerformClick()
            ' Record 8 now holds record 1's Z value, and record 9's FX has gone from 1000 to 0,
            ' which shows the first round copied record 1 over records 8 and 9.
            Assert.Equal({ForceC(1, 3), 0}, {ForceC(8, 3), ForceC(9, 1)})
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PasteButtonValuesAreStoredOnNext()
        DfileInpCU(DataFile("model1.dat"))
        Koption(2) = 0 : Koption(3) = 0
        Dim f1 As New CompFEM3Dat1
        f1.Show()
        f1.TextBox9.Text = "3"
        f1.RadioButton2.Checked = True
        f1.Button1.PerformClick()
        Dim f2 = Application.OpenForms.OfType(Of CompFEM3Dat2)().Single()
        Try
            ' KdataChange is cleared so the assertion below shows that pasting and storing marked
            ' the data as changed.
            KdataChange = 0
            ' The pasted value reaches DataMatC(1, 1) when Button1 stores the grid and moves on.
            f2.DataGrid1.CurrentCell = f2.DataGrid1(1, 0)
            Clipboard.SetText("123")
            f2.Button5.PerformClick()
            f2.Button1.PerformClick()
            Assert.Equal({123, 1}, {CInt(DataMatC(1, 1)), KdataChange})
            ' Springs: the first is marked for removal, Kx is pasted into the row below it.
            KStage = 7
            f2.Button1.PerformClick()
            Dim t = CType(f2.DataGrid1.DataSource, System.Data.DataTable)
            ' Row 0 is marked -1 for removal, row 2 gets 5 in column 1, and 7 is pasted into
            ' column 3 of row 1. Storing drops row 0, so row 1 becomes spring 1 (column 1 of 0, Kx
            ' 7) and row 2 becomes spring 2 with 5, leaving 2 springs.
            t.Rows(0)(1) = "-1"
            t.Rows(2)(1) = "5"
            f2.DataGrid1.CurrentCell = f2.DataGrid1(3, 1)
            Clipboard.SetText("7")
            f2.Button5.PerformClick()
            f2.Button1.PerformClick()
            Assert.Equal({2, 0, 7, 5}, {NspringC, KPspringC(1, 1), CInt(CspringC(1, 1)), KPspringC(2, 1)})
        Finally
            f2.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PreviewOfModelFarFromOriginIsUnchanged()
        Dim shots As New List(Of Single())
        ' The same two files are previewed as given and moved 1000 in X and Y. Equal screen
        ' coordinates and no message boxes show the shift leaves the picture unchanged.
        For Each d In {0, 1000}
            Using f As New CompFEM3Dat9
                f.Show()
                f.TextBox1.Text = Shifted("base_fem3d.dat", d)
                f.TextBox2.Text = Shifted("add_bars3d.dat", d)
                Boxes.Clear()
                AnswerBoxes(Sub() f.Button5.PerformClick())
            End Using
            Assert.Empty(Boxes)
            shots.Add(Xscreen.Concat(Yscreen).ToArray())
        Next
        Assert.Equal(shots(0), shots(1))
    End Sub

    ''' <summary>A copy of a tests/data file with every node moved by d in X and Y.</summary>
    Private Shared Function Shifted(name As String, d As Integer) As String
        Dim nodes = False
        Dim p = Path.Combine(Path.GetTempPath(), name)
        ' nodes holds whether the previous line began with 節点データ. A line is shifted when that
        ' holds and it has four comma fields; the first and last fields are kept as written, and
        ' Str puts a leading space before non-negative values.
        File.WriteAllLines(p, File.ReadAllLines(DataFile(name)).Select(Function(l)
                                                                          Dim s = l.Split(","c)
                                                                          If nodes And s.Length = 4 Then Return s(0) & "," & Str(Val(s(1)) + d) & "," & Str(Val(s(2)) + d) & "," & s(3)
                                                                          nodes = l.StartsWith("節点データ")
                                                                          Return l
                                                                      End Function))
        Return p
    End Function
End Class
