''' <summary>
''' Edits the title, the item counts (points, elements, materials, two kinds of boundary data, two
''' kinds of loads, surfaces, springs) and a gravity switch of a 3D finite element model held in the
''' shared CompFEM3Com module. On load the form shows the current values and records each count as
''' the previous count. SpecSet reads the boxes back and sets KdataChange to 1 when anything
''' differs. For every count that grew, it calls a matching DatSet routine that enlarges the shared
''' arrays while keeping the existing entries. It then stores the new counts as the previous ones.
''' The buttons either go on to CompFEM3Dat2, go on to AnalDat6 for saving, or close without
''' applying anything.
''' </summary>
Public Class CompFEM3Dat1
    ''' <summary>
    ''' Previous counts of points, elements, materials and NforceA, kept on this form. The other
    ''' previous counts live in CompFEM3Com. All are set in Load and again at the end of SpecSet.
    ''' </summary>
    Dim Npointb, Nelemb, Nmatb, NforceAb As Integer

    ''' <summary>
    ''' Grows NrestPC, JdirectPC and VdirectPC from NboundPb to NboundPC rows. Rows 1..NboundPb are
    ''' copied out first because a ReDim without Preserve clears the arrays, then copied back with
    ''' all 6 columns. New rows start at zero. This must run before SpecSet overwrites NboundPb.
    ''' </summary>
    Private Sub BDatSet()
        'モジュールＣ－２，Ｄをとばす場合に初期入力時と新たな入力時にデータをそれぞれ退避し新たな入力時にはその間に新規追加データを挿入する
        Dim i, j As Integer
        Dim NrestPa(CompFEM3Com.NboundPb) As Integer
        Dim JdirectPa(CompFEM3Com.NboundPb, 6) As Integer
        Dim VdirectPa(CompFEM3Com.NboundPb, 6) As Single
        'データ退避１
        For i = 1 To CompFEM3Com.NboundPb
            NrestPa(i) = CompFEM3Com.NrestPC(i)
            For j = 1 To 6
                JdirectPa(i, j) = CompFEM3Com.JdirectPC(i, j)
                VdirectPa(i, j) = CompFEM3Com.VdirectPC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.NrestPC(CompFEM3Com.NboundPC)
        ReDim CompFEM3Com.JdirectPC(CompFEM3Com.NboundPC, 6)
        ReDim CompFEM3Com.VdirectPC(CompFEM3Com.NboundPC, 6)
        'データ移し変え
        For i = 1 To CompFEM3Com.NboundPb
            CompFEM3Com.NrestPC(i) = NrestPa(i)
            For j = 1 To 6
                CompFEM3Com.JdirectPC(i, j) = JdirectPa(i, j)
                CompFEM3Com.VdirectPC(i, j) = VdirectPa(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Same growth pattern for KBsurfC (2 columns) and JdirectSC/VdirectSC. Only columns 1..3 are
    ''' saved and restored, matching the 3-column arrays created here.
    ''' </summary>
    Private Sub BSDatSet()
        Dim i, j As Integer
        Dim kbsrfa(CompFEM3Com.NboundSb, 2) As Integer
        Dim JdirectSa(CompFEM3Com.NboundSb, 6) As Integer
        Dim VdirectSa(CompFEM3Com.NboundSb, 6) As Single
        'データ退避１
        For i = 1 To CompFEM3Com.NboundSb
            kbsrfa(i, 1) = CompFEM3Com.KBsurfC(i, 1)
            kbsrfa(i, 2) = CompFEM3Com.KBsurfC(i, 2)
            For j = 1 To 3
                JdirectSa(i, j) = CompFEM3Com.JdirectSC(i, j)
                VdirectSa(i, j) = CompFEM3Com.VdirectSC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.KBsurfC(CompFEM3Com.NboundSC, 2)
        ReDim CompFEM3Com.JdirectSC(CompFEM3Com.NboundSC, 3)
        ReDim CompFEM3Com.VdirectSC(CompFEM3Com.NboundSC, 3)
        'データ移し変え
        For i = 1 To CompFEM3Com.NboundSb
            CompFEM3Com.KBsurfC(i, 1) = kbsrfa(i, 1)
            CompFEM3Com.KBsurfC(i, 2) = kbsrfa(i, 2)
            For j = 1 To 3
                CompFEM3Com.JdirectSC(i, j) = JdirectSa(i, j)
                CompFEM3Com.VdirectSC(i, j) = VdirectSa(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Saves NumMatC and the 20 columns of NNelemC for the old Nelemb elements, then reallocates
    ''' them for NelemC elements.
    ''' </summary>
    Private Sub EDatSet()
        'モジュールＣ－２，Ｄをとばす場合に初期入力時と新たな入力時にデータをそれぞれ退避し新たな入力時にはその間に新規追加データを挿入する
        Dim i, j As Integer
        Dim Numa(Nelemb) As Single
        Dim NNela(Nelemb, 20) As Single
        For i = 1 To Nelemb
            Numa(i) = CompFEM3Com.NumMatC(i)
            For j = 1 To 20
                NNela(i, j) = CompFEM3Com.NNelemC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.NNelemC(CompFEM3Com.NelemC, 20)
        ReDim CompFEM3Com.NumMatC(CompFEM3Com.NelemC)
        ' KindEC and AngleYBarC use Preserve, so all their old values survive without a temporary
        ' copy.
        ReDim Preserve CompFEM3Com.KindEC(CompFEM3Com.NelemC)
        ReDim Preserve CompFEM3Com.AngleYBarC(CompFEM3Com.NelemC)
        ' CosYBar is reallocated without Preserve and no copy is made, so its values are zero for
        ' every element afterwards.
        ReDim CompFEM3Com.CosYBar(CompFEM3Com.NelemC, 3)
        'データ移し変え
        For i = 1 To Nelemb
            CompFEM3Com.NumMatC(i) = Numa(i)
            For j = 1 To 20
                CompFEM3Com.NNelemC(i, j) = NNela(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Grows XFA, YFA, ZFA and the 3 columns of ForceAC from NforceAb to NforceAC entries, keeping
    ''' the old entries and leaving the new ones at zero.
    ''' </summary>
    Private Sub FADatSet()
        'モジュールＣ－２，Ｄをとばす場合に初期入力時と新たな入力時にデータをそれぞれ退避し新たな入力時にはその間に新規追加データを挿入する
        Dim i, j As Integer
        Dim Xa(NforceAb) As Single
        Dim Ya(NforceAb) As Single
        Dim Za(NforceAb) As Single
        Dim Fa(NforceAb, 3) As Single
        'データ退避１
        For i = 1 To NforceAb
            Xa(i) = CompFEM3Com.XFA(i)
            Ya(i) = CompFEM3Com.YFA(i)
            Za(i) = CompFEM3Com.ZFA(i)
            For j = 1 To 3
                Fa(i, j) = CompFEM3Com.ForceAC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.XFA(CompFEM3Com.NforceAC)
        ReDim CompFEM3Com.YFA(CompFEM3Com.NforceAC)
        ReDim CompFEM3Com.ZFA(CompFEM3Com.NforceAC)
        ReDim CompFEM3Com.ForceAC(CompFEM3Com.NforceAC, 3)
        'データ移し変え
        For i = 1 To NforceAb
            CompFEM3Com.XFA(i) = Xa(i)
            CompFEM3Com.YFA(i) = Ya(i)
            CompFEM3Com.ZFA(i) = Za(i)
            For j = 1 To 3
                CompFEM3Com.ForceAC(i, j) = Fa(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Grows KPforceC and the 6 columns of ForceC from Nforceb to NforceC entries. The old entries
    ''' are restored after the clearing ReDim.
    ''' </summary>
    Private Sub FDatSet()
        Dim i, j As Integer
        Dim Kpforcea(CompFEM3Com.Nforceb) As Integer
        Dim Forceca(CompFEM3Com.Nforceb, 6) As Single
        For i = 1 To CompFEM3Com.Nforceb
            Kpforcea(i) = CompFEM3Com.KPforceC(i)
            For j = 1 To 6
                Forceca(i, j) = CompFEM3Com.ForceC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.KPforceC(CompFEM3Com.NforceC)
        ReDim CompFEM3Com.ForceC(CompFEM3Com.NforceC, 6)
        'データ移し変え
        For i = 1 To CompFEM3Com.Nforceb
            CompFEM3Com.KPforceC(i) = Kpforcea(i)
            For j = 1 To 6
                CompFEM3Com.ForceC(i, j) = Forceca(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Grows KPsurfC (2 columns) and PsurfC (3 columns) from Nsurfb to NsurfC rows, keeping the old
    ''' rows.
    ''' </summary>
    Private Sub HDatSet()
        'モジュールＣ－２，Ｄをとばす場合に初期入力時と新たな入力時にデータをそれぞれ退避し新たな入力時にはその間に新規追加データを挿入する
        Dim i, j As Integer
        Dim Kpsurfa(CompFEM3Com.Nsurfb, 2) As Integer
        Dim Psurfa(CompFEM3Com.Nsurfb, 3) As Single
        'データ退避１
        For i = 1 To CompFEM3Com.Nsurfb
            For j = 1 To 2
                Kpsurfa(i, j) = CompFEM3Com.KPsurfC(i, j)
            Next j
            For j = 1 To 3
                Psurfa(i, j) = CompFEM3Com.PsurfC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.KPsurfC(CompFEM3Com.NsurfC, 2)
        ReDim CompFEM3Com.PsurfC(CompFEM3Com.NsurfC, 3)
        'データ移し変え
        For i = 1 To CompFEM3Com.Nsurfb
            For j = 1 To 2
                CompFEM3Com.KPsurfC(i, j) = Kpsurfa(i, j)
            Next j
            For j = 1 To 3
                CompFEM3Com.PsurfC(i, j) = Psurfa(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Example: going from 10 to 12 points saves Xdata..Zdata(1..10), reallocates all three arrays
    ''' to index 12, and copies the 10 points back, so points 11 and 12 start at 0.
    ''' </summary>
    Private Sub PDatSet()
        'モジュールＣ－２，Ｄをとばす場合に初期入力時と新たな入力時にデータをそれぞれ退避しデータの移し変えを行い
        Dim i As Integer
        Dim Xa(Npointb) As Single
        Dim Ya(Npointb) As Single
        Dim Za(Npointb) As Single
        'データ退避１
        For i = 1 To Npointb
            Xa(i) = CompFEM3Com.Xdata(i)
            Ya(i) = CompFEM3Com.Ydata(i)
            Za(i) = CompFEM3Com.Zdata(i)
        Next i
        'データ取り込み
        ReDim CompFEM3Com.Xdata(CompFEM3Com.NpointC)
        ReDim CompFEM3Com.Ydata(CompFEM3Com.NpointC)
        ReDim CompFEM3Com.Zdata(CompFEM3Com.NpointC)
        For i = 1 To Npointb
            CompFEM3Com.Xdata(i) = Xa(i)
            CompFEM3Com.Ydata(i) = Ya(i)
            CompFEM3Com.Zdata(i) = Za(i)
        Next i

    End Sub

    ''' <summary>
    ''' Grows KPspringC (2 columns) and CspringC/FspringC (3 columns) from Nspringb to NspringC
    ''' rows, keeping the old rows.
    ''' </summary>
    Private Sub SDatSet()
        Dim i, j As Integer
        Dim Kpspringa(CompFEM3Com.Nspringb, 2) As Integer
        Dim Cspringa(CompFEM3Com.Nspringb, 3) As Single
        Dim Fspringa(CompFEM3Com.Nspringb, 3) As Single
        'データ退避１
        For i = 1 To CompFEM3Com.Nspringb
            For j = 1 To 2
                Kpspringa(i, j) = CompFEM3Com.KPspringC(i, j)
            Next j
            For j = 1 To 3
                Cspringa(i, j) = CompFEM3Com.CspringC(i, j)
                Fspringa(i, j) = CompFEM3Com.FspringC(i, j)
            Next j
        Next i
        'データ取り込み
        ReDim CompFEM3Com.KPspringC(CompFEM3Com.NspringC, 2)
        ReDim CompFEM3Com.CspringC(CompFEM3Com.NspringC, 3)
        ReDim CompFEM3Com.FspringC(CompFEM3Com.NspringC, 3)
        'データ移し変え
        For i = 1 To CompFEM3Com.Nspringb
            For j = 1 To 2
                CompFEM3Com.KPspringC(i, j) = Kpspringa(i, j)
            Next j
            For j = 1 To 3
                CompFEM3Com.CspringC(i, j) = Cspringa(i, j)
                CompFEM3Com.FspringC(i, j) = Fspringa(i, j)
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Copies the form into CompFEM3Com. Any change in the title, a count or the gravity kind sets
    ''' KdataChange to 1, and nothing here resets it to 0.
    ''' </summary>
    Private Sub SpecSet()
        Dim q As String
        q = CompFEM3Com.Title
        CompFEM3Com.Title = TextBox1.Text
        If q <> CompFEM3Com.Title Then
            CompFEM3Com.KdataChange = 1
        End If
        ' Val gives 0 for text that does not start with a number, and the result is rounded into
        ' the count. Only the element and material counts are then raised to at least 1.
        CompFEM3Com.NpointC = Val(TextBox2.Text)
        CompFEM3Com.NelemC = Val(TextBox3.Text)
        If CompFEM3Com.NelemC < 1 Then CompFEM3Com.NelemC = 1
        If Npointb <> CompFEM3Com.NpointC Or Nelemb <> CompFEM3Com.NelemC Then
            CompFEM3Com.KdataChange = 1
        End If
        CompFEM3Com.NmatC = Val(TextBox4.Text)
        If CompFEM3Com.NmatC < 1 Then CompFEM3Com.NmatC = 1
        If Nmatb <> CompFEM3Com.NmatC Then
            CompFEM3Com.KdataChange = 1
        End If
        CompFEM3Com.NboundPC = Val(TextBox5.Text)
        CompFEM3Com.NboundSC = Val(TextBox6.Text)
        If CompFEM3Com.NboundPb <> CompFEM3Com.NboundPC Or CompFEM3Com.NboundSb <> CompFEM3Com.NboundSC Then
            CompFEM3Com.KdataChange = 1
        End If
        CompFEM3Com.NforceC = Val(TextBox7.Text)
        CompFEM3Com.NforceAC = Val(TextBox13.Text)
        If CompFEM3Com.Nforceb <> CompFEM3Com.NforceC Or NforceAb <> CompFEM3Com.NforceAC Then
            CompFEM3Com.KdataChange = 1
        End If
        CompFEM3Com.NsurfC = Val(TextBox8.Text)
        CompFEM3Com.NspringC = Val(TextBox9.Text)
        If CompFEM3Com.Nsurfb <> CompFEM3Com.NsurfC Or CompFEM3Com.Nspringb <> CompFEM3Com.NspringC Then
            CompFEM3Com.KdataChange = 1
        End If
        Dim j As Integer
        j = CompFEM3Com.KindGravC
        ' RadioButton1 means KindGravC 0; any other state means 1.
        If RadioButton1.Checked = True Then
            CompFEM3Com.KindGravC = 0
        Else
            CompFEM3Com.KindGravC = 1
        End If
        If j <> CompFEM3Com.KindGravC Then
            CompFEM3Com.KdataChange = 1
        End If
        'ngaus は固定
        CompFEM3Com.Ngaus = 3
        ' Arrays are only enlarged. When a count shrinks, no routine runs and the arrays keep
        ' their old size and trailing entries.
        If CompFEM3Com.NpointC > Npointb Then
            PDatSet()
        End If
        If CompFEM3Com.NelemC > Nelemb Then
            EDatSet()
        End If
        If CompFEM3Com.NboundPC > CompFEM3Com.NboundPb Then
            BDatSet()
        End If
        If CompFEM3Com.NboundSC > CompFEM3Com.NboundSb Then
            BSDatSet()
        End If
        ' Materials are enlarged by CompFEM3Com.MDatSet2, which is given the old and new counts.
        ' This runs before the loop below so the new rows exist when they are written.
        If CompFEM3Com.NmatC > Nmatb Then CompFEM3Com.MDatSet2(Nmatb, CompFEM3Com.NmatC)
        If CompFEM3Com.NforceC > CompFEM3Com.Nforceb Then FDatSet()
        If CompFEM3Com.NforceAC > NforceAb Then FADatSet()
        If CompFEM3Com.NsurfC > CompFEM3Com.Nsurfb Then HDatSet()
        If CompFEM3Com.NspringC > CompFEM3Com.Nspringb Then SDatSet()

        ' With gravity kind 0, column 3 of DataMatC is zeroed for every material 1..NmatC,
        ' including rows just added.
        If CompFEM3Com.KindGravC = 0 Then
            For j = 1 To CompFEM3Com.NmatC
                CompFEM3Com.DataMatC(j, 3) = 0
            Next j
        End If

        ' The previous counts are updated only after all DatSet calls, because those routines size
        ' and copy using the old values.
        Npointb = CompFEM3Com.NpointC
        Nelemb = CompFEM3Com.NelemC
        Nmatb = CompFEM3Com.NmatC
        CompFEM3Com.NboundPb = CompFEM3Com.NboundPC
        CompFEM3Com.NboundSb = CompFEM3Com.NboundSC
        CompFEM3Com.Nforceb = CompFEM3Com.NforceC
        NforceAb = CompFEM3Com.NforceAC
        CompFEM3Com.Nsurfb = CompFEM3Com.NsurfC
        CompFEM3Com.Nspringb = CompFEM3Com.NspringC

    End Sub

    ''' <summary>
    ''' Applies the form, then moves on to CompFEM3Dat2 and closes this form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        SpecSet()

        Dim f2 As New CompFEM3Dat2
        f2.Show()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes without calling SpecSet, so edits in the boxes are discarded.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Applies the form first, so the counts are stored even if the user answers No.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click

        SpecSet()

        ' On Yes, sets InOut to 1 and opens AnalDat6 in place of this form. On No, the form stays
        ' open.
        If MsgBox("ファイルへ保存しますか？", MsgBoxStyle.YesNo, "ファイル保存") = MsgBoxResult.Yes Then
            CompFEM3Com.InOut = 1

            Dim f6 As New AnalDat6
            f6.Show()
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Fills the controls from CompFEM3Com.
    ''' </summary>
    Private Sub CompFEM3Dat1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If CompFEM3Com.KindGravC = 0 Then
            RadioButton1.Checked = True
        Else
            RadioButton2.Checked = True
        End If

        TextBox1.Text = CompFEM3Com.Title
        ' Str puts a leading space before non-negative numbers, and LTrim removes it.
        TextBox2.Text = LTrim(Str(CompFEM3Com.NpointC))
        TextBox3.Text = LTrim(Str(CompFEM3Com.NelemC))
        TextBox4.Text = LTrim(Str(CompFEM3Com.NmatC))
        TextBox5.Text = LTrim(Str(CompFEM3Com.NboundPC))
        TextBox6.Text = LTrim(Str(CompFEM3Com.NboundSC))
        TextBox7.Text = LTrim(Str(CompFEM3Com.NforceC))
        TextBox13.Text = LTrim(Str(CompFEM3Com.NforceAC))
        TextBox8.Text = LTrim(Str(CompFEM3Com.NsurfC))
        TextBox9.Text = LTrim(Str(CompFEM3Com.NspringC))

        ' Records the loaded counts as the baseline that SpecSet compares against and grows from.
        Npointb = CompFEM3Com.NpointC
        Nelemb = CompFEM3Com.NelemC
        Nmatb = CompFEM3Com.NmatC
        CompFEM3Com.NboundPb = CompFEM3Com.NboundPC
        CompFEM3Com.NboundSb = CompFEM3Com.NboundSC
        CompFEM3Com.Nforceb = CompFEM3Com.NforceC
        NforceAb = CompFEM3Com.NforceAC
        CompFEM3Com.Nsurfb = CompFEM3Com.NsurfC
        CompFEM3Com.Nspringb = CompFEM3Com.NspringC

    End Sub
End Class
