''' <summary>
''' Analysis data menu and the save as analysis file: AnalDat6 reads and
''' saves, Bars3EPVRDat1 edits, the options and the unsaved-edit guard of the menu.
''' </summary>
Public Class AnalysisDataTests
    ''' <summary>
    ''' Every shared analysis field compared by Snap, read by reflection from Bars3EPVRCom; a field
    ''' missing here is not checked by the round-trip tests.
    ''' </summary>
    Const Names As String = "Title,Fstruct,KindVEqua,KindDamp,CoeffM,CoeffK,KindSLoad,KindDPL,TimeMax,DTime,NstepF,Nstep,KindLvib," &
        "NPvib,KPvib,JLoadVib,NLvib,NvibTime,FLvibTime,Ndamp,KPdamp,DataDamp,Norder,RMmatrix,Cmatrix"

    ' Every analysis value, tables flattened
    Private Function Snap() As List(Of Object)
        Dim s As New List(Of Object)
        For Each n As String In Names.Split(",")
            Dim v As Object = GetType(Bars3EPVRCom).GetField(n).GetValue(Nothing)
            s.Add(n)
            If TypeOf v Is Array Then s.AddRange(CType(v, Array).Cast(Of Object)) Else s.Add(v)
        Next
        Return s
    End Function

    ' AnalDat6 as the menu opens it, OK clicked with file name fn
    Private Sub RunAnalDat6(ByVal io As Integer, ByVal fn As String)
        InOut = io
        Dim f As New AnalDat6
        f.Show()
        f.TextBox1.Text = fn
        WithMsgBox(Sub() f.Button1.PerformClick())
        f.Close()
    End Sub

    <Fact>
    Public Sub SaveThenReadGivesSameData()
        Dim d As String = NewDir()
        Fm = Path.Combine(d, "mixedVR.dat")
        RunAnalDat6(0, Fm)
        Assert.Equal(2, Ndamp + NLvib)
        Assert.Equal(Fm, UFileB(1))
        Dim before As List(Of Object) = Snap()
        Dim f2 As String = Path.Combine(d, "copyVR.dat")
        KdataChange = 1
        RunAnalDat6(1, f2)
        Assert.Equal(0, KdataChange)
        Assert.Equal(f2, UFileB(1))
        ' Loading other data in between means a read that changed nothing cannot pass the final
        ' comparison.
        DfileInputU(Path.Combine(d, "frameVR.dat"))
        RunAnalDat6(0, f2)
        Assert.Equal(before, Snap())
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub BackupOnlyWithOption()
        Dim d As String = NewDir()
        Dim fn As String = Path.Combine(d, "trussVR.dat")
        Dim old As String = File.ReadAllText(fn)
        DfileInputU(Path.Combine(d, "frameVR.dat"))
        KdataBackup = 0
        RunAnalDat6(1, fn)
        Assert.False(File.Exists(Path.Combine(d, "trussVR.bak")))
        KdataBackup = 1
        RunAnalDat6(1, fn)
        Assert.NotEqual(old, File.ReadAllText(fn))
        ' The .bak equals the new content because the first save had already written the same
        ' frameVR data into trussVR.
        Assert.Equal(File.ReadAllText(fn), File.ReadAllText(Path.Combine(d, "trussVR.bak")))
        RunAnalDat6(1, Path.Combine(d, "newVR.dat"))
        Assert.False(File.Exists(Path.Combine(d, "newVR.bak")))
    End Sub

    <Fact>
    Public Sub StructureSavedAsAnalysisFile()
        Dim d As String = NewDir()
        Dim fName As String = ""
        Fstruct = Path.Combine(d, "frame.dat")
        Dfile2InputU(Fstruct)
        ' Non-round masses i/3 show the Single values come back unchanged.
        ReDim RMmatrix(Norder)
        For i As Integer = 1 To Norder
            RMmatrix(i) = i / 3
        Next
        Dim rm() As Single = RMmatrix, fs As String = Fstruct, n As Integer = Norder
        ' as MenuFileA2 does
        Call FileName(Fstruct, fName)
        ' The name rule builds frameVR.dat in the same folder, the file read back below.
        Fm = fName & "VR.dat"
        KindVEqua = 0 : KdataBackup = 0
        RunAnalDat6(1, Fm)
        ' Clearing these first shows the values come from the saved file.
        RMmatrix = Nothing : Norder = 0 : Fstruct = ""
        DfileInputU(Path.Combine(d, "frameVR.dat"))
        Assert.Equal(fs, Fstruct)
        Assert.Equal(n, Norder)
        Assert.Equal(rm, RMmatrix)
    End Sub

    <Fact>
    Public Sub EditSetsChangeAndSaveClearsIt()
        Dim d As String = NewDir()
        DfileInputU(Path.Combine(d, "frameVR.dat"))
        Dim before As List(Of Object) = Snap()
        Dim f As New Bars3EPVRDat1
        f.Show()
        f.TextBox5.Text = "0.5"
        f.Button2.PerformClick()
        Assert.Equal(before, Snap())
        Assert.Equal(0, KdataChange)

        f = New Bars3EPVRDat1
        f.Show()
        ' frameVR loads one marked component, so grid 2 starts with one column.
        Assert.Equal(1, f.DataGridView2.Columns.Count)
        f.TextBox5.Text = "0.5"
        ' typed into the cell, as a user does
        f.DataGridView1.CurrentCell = f.DataGridView1(2, 0)
        f.DataGridView1.BeginEdit(True)
        ' Marking Y on the first row adds a second loaded component, so grid 2 gains a second
        ' column.
        f.DataGridView1.EditingControl.Text = "1"
        f.DataGridView1.EndEdit()
        ' Grid column 1 and row 3 are 0-based, so this becomes FLvibTime(4, 2).
        f.DataGridView2(1, 3).Value = "7.5"
        f.DataGridView3.Rows.Add("2", "0", "0", "0", "-1", "20")
        f.Button1.PerformClick()
        Assert.Equal(1, KdataChange)
        Assert.Equal(0.5!, TimeMax)
        Assert.Equal(2, NLvib)
        ' The 100 time rows come from the file, since the edit added a column, not rows.
        Assert.Equal(100, NvibTime)
        Assert.Equal(7.5!, FLvibTime(4, 2))
        Assert.Equal(1, Ndamp)
        ' Grid column 4 maps to DataDamp component 3, after the two node numbers.
        Assert.Equal(-1.0!, DataDamp(1, 3))
        Dim edited As List(Of Object) = Snap()
        Fm = Path.Combine(d, "editVR.dat")
        RunAnalDat6(1, Fm)
        Assert.Equal(0, KdataChange)
        RunAnalDat6(0, Fm)
        Assert.Equal(edited, Snap())
    End Sub

    <Fact>
    Public Sub UnreadableFileKeepsData()
        Dim d As String = NewDir()
        Fm = Path.Combine(d, "frameVR.dat")
        DfileInputU(Fm)
        Dim before As List(Of Object) = Snap()
        Dim bad As String = Path.Combine(d, "badVR.dat")
        File.WriteAllLines(bad, File.ReadAllLines(Path.Combine(d, "mixedVR.dat")).Take(30))
        RunAnalDat6(0, bad)
        RunAnalDat6(0, Path.Combine(d, "noneVR.dat"))
        ' Each message is recorded as its title and text joined by a colon.
        Assert.Equal({"ファイルエラー:解析データファイルを読み込めません！", "オープンエラー:解析データファイルが開けません！"}, Messages)
        Assert.Equal(before, Snap())
        Assert.Equal(Path.Combine(d, "frameVR.dat"), Fm)
    End Sub

    <Fact>
    Public Sub OptionsKeptAndUnsavedEditAsks()
        NewDir()
        Dim m As New Bars3EPVRMenu
        m.Show()
        Dim opt As String = DirOpen & "\Bars3EPVROpt.dat"
        Dim had As Boolean = File.Exists(opt)
        Dim kept As String = If(had, File.ReadAllText(opt), "")
        Try
            m.MenuItem2.Checked = True : m.MenuItem3.Checked = True
            m.MenuItem2.PerformClick()
            m.MenuItem3.PerformClick()
            Assert.Equal(0, KdataBackup + MultiColor)
            m.Close()
            ' a restart reads them back (the defaults before OptFileIn are 1)
            m = New Bars3EPVRMenu
            m.Show()
            Assert.False(m.MenuItem2.Checked Or m.MenuItem3.Checked)
            Assert.Equal(0, KdataBackup + MultiColor)
        Finally
            If had Then File.WriteAllText(opt, kept) Else File.Delete(opt)
        End Try

        ' Answer is the reply the message box gives; the Finally restores its default OK for the
        ' other tests.
        KdataChange = 1 : Answer = DialogResult.No
        Try
            WithMsgBox(Sub() m.MenuFile0.PerformClick())
            WithMsgBox(Sub() m.MenuEnd.PerformClick())
        Finally
            Answer = DialogResult.OK
        End Try
        Assert.Equal(2, Messages.Count)
        Assert.StartsWith("データ変更の警告:", Messages(0))
        Assert.EndsWith("ファイルが変更されていますが、保存なしでよいですか？", Messages(1))
        ' No analysis-data form opened after the warnings were answered No.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(x) TypeOf x Is AnalDat6)
        KdataChange = 0
        ' With nothing unsaved, the menu opens the form without any message.
        m.MenuFile0.PerformClick()
        Assert.Contains(Application.OpenForms.Cast(Of Form), Function(x) TypeOf x Is AnalDat6)
        Assert.Equal(2, Messages.Count)
        For Each x As Form In Application.OpenForms.Cast(Of Form).ToList()
            x.Close()
        Next
    End Sub
End Class
