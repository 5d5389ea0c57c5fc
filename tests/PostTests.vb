''' <summary>
''' 後処理（Bars3EPVRPost の七つの表示、Pos5 から開く Pos6・Pos3）と構造の作画（Bars3VRDraw）。
''' 結果ファイルは CalcTests と同じく計算で作る。
''' </summary>
Public Class PostTests

    '計算を実行して結果ファイル（name & "VR.rep"）を作る
    Private Function Calc(ByVal d As String, ByVal name As String) As String
        Fm = Path.Combine(d, name & "VR.dat") : Fmat = Path.Combine(d, "steel.dat")
        Dim f As New Bars3EPVRCalc
        f.Show()
        WithMsgBox(Sub() f.Button1.PerformClick())
        Return Path.Combine(d, name & "VR.rep")
    End Function

    'メニューと同じく KindPost と Fy を設定して開き、設定を押す
    Private Function Post(ByVal kind As Integer, ByVal rep As String, Optional ByVal box2 As String = "1") As Bars3EPVRPost
        KindPost = kind : Fy = rep
        Dim f As New Bars3EPVRPost
        f.Show()
        f.TextBox2.Text = box2
        WithMsgBox(Sub() f.Button1.PerformClick())
        Return f
    End Function

    '結果ファイルの各出力ステップの、節点 n の変位成分 c
    Private Function RepDisp(ByVal rep As String, ByVal n As Integer, ByVal c As Integer) As List(Of Single)
        Dim l() As String = File.ReadAllLines(rep)
        Dim r As New List(Of Single)
        For i As Integer = 0 To l.Length - 1
            If l(i) = "＜変位データ＞" Then r.Add(Val(l(i + 1 + n).Split(","c)(c + 1)))
        Next
        Return r
    End Function

    Private Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    Private Function HasColor(ByVal pb As PictureBox, ByVal c As Color) As Boolean
        Dim b As Bitmap = pb.Image
        For x As Integer = 0 To b.Width - 1
            For y As Integer = 0 To b.Height - 1
                If b.GetPixel(x, y).ToArgb() = c.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub DisplacementAtStep()
        Dim rep As String = Calc(NewDir(), "frame")
        MultiColor = 0
        Post(1, rep)
        Assert.Equal({0.2!, 0.001!, 10}, {TimeMax, DTime, CSng(Nstep)})
        Dim p5 As Bars3EPVRPos5 = OpenForm(Of Bars3EPVRPos5)()
        p5.TextBox1.Text = "120"
        p5.Button1.PerformClick()
        For c As Integer = 1 To 3
            Assert.Equal(RepDisp(rep, 2, c)(12), Tdisp(2, c))
        Next
        Assert.True(HasColor(OpenForm(Of Bars3EPVRPos6)().PictureBox1, Bars3VRDraw.OneColor))
        WithMsgBox(Sub() p5.Button3.PerformClick())
        Assert.StartsWith("最大値データ:", Messages.Last())
        Assert.Contains("全δ", Messages.Last())
    End Sub

    <Fact>
    Public Sub StressWorkFile()
        ' TimeMax 0.0505 makes the last step 101, one past the last tenth
        Dim d As String = NewDir(), l() As String = File.ReadAllLines(Path.Combine(d, "trussVR.dat"))
        l(8) = "0.0505" : File.WriteAllLines(Path.Combine(d, "trussVR.dat"), l)
        Post(2, Calc(d, "truss"))
        Dim p5 As Bars3EPVRPos5 = OpenForm(Of Bars3EPVRPos5)()
        p5.TextBox1.Text = "101"
        p5.Button1.PerformClick()
        Assert.Equal(0.0505!, TimeNew)
        Assert.Equal(2 + 2 * Nelem, File.ReadAllLines(Fy2).Length)
        Assert.StartsWith("σf max", OpenForm(Of Bars3EPVRPos3)().Label1.Text)
        WithMsgBox(Sub() p5.Button3.PerformClick())
        Assert.Contains("σmises max", Messages.Last())
    End Sub

    <Fact>
    Public Sub GraphDataRows()
        Dim rep As String = Calc(NewDir(), "frame")
        Dim f As Bars3EPVRPost = Post(3, rep, "3")
        Dim l() As String = File.ReadAllLines(f.TextBox3.Text)
        Dim d As List(Of Single) = RepDisp(rep, 3, 1)
        Assert.Equal(d.Count + 1, l.Length)
        For k As Integer = 0 To d.Count - 1
            Assert.Equal(d(k), CSng(Val(l(k + 1).Split(","c)(1))))
        Next
    End Sub

    <Fact>
    Public Sub ErrorPaths()
        Dim d As String = NewDir()
        Dim rep As String = Calc(d, "truss")
        File.Delete(Path.Combine(d, "trussVR.csv"))
        Post(3, rep, "5")
        Assert.Equal("データエラー:節点番号が範囲外です！", Messages.Last())
        Assert.False(File.Exists(Path.Combine(d, "trussVR.csv")))
        TimeMax = 9
        Dim n As Integer = Application.OpenForms.OfType(Of Bars3EPVRPos5)().Count()
        Post(1, Path.Combine(d, "truss.dat"))
        Assert.Equal("ファイルエラー:" & Fy & "は結果ファイルではありません！", Messages.Last())
        Assert.Equal(9, TimeMax)
        Assert.Equal(n, Application.OpenForms.OfType(Of Bars3EPVRPos5)().Count())
    End Sub

    <Fact>
    Public Sub SpectrumPeakOfOneBar()
        Dim d As String = NewDir()
        File.WriteAllText(Path.Combine(d, "bar.dat"), "一本棒" & vbLf & "1" & vbLf & "2" & vbLf & "0, 0, 0" & vbLf & "10, 0, 0" & vbLf &
            "1" & vbLf & "1, 2, 1, 1, 0" & vbLf & "2" & vbLf & "2" & vbLf & "1, 1, 1, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0" & vbLf &
            "2, 0, 1, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0" & vbLf & "0" & vbLf & "0" & vbLf & "0" & vbLf & "0, 0, 0, 0" & vbLf)
        Dim m As Single = 7.85 * 0.01 * 10 / 2, k As Single = 205000000.0 * 0.01 / 10
        File.WriteAllText(Path.Combine(d, "barVR.dat"), "ステップ荷重" & vbLf & "bar.dat" & vbLf &
            "0" & vbLf & "0" & vbLf & "0" & vbLf & "0" & vbLf & "0" & vbLf & "0" & vbLf & "0.2" & vbLf & "0.0005" & vbLf &
            "2" & vbLf & "1" & vbLf & "0" & vbLf & "1" & vbLf & "2, 1, 0, 0, 0, 0, 0" & vbLf & "200" & vbLf &
            String.Join(vbLf, Enumerable.Repeat("100", 200)) & vbLf & "0" & vbLf & "1" & vbLf & Str(m) & ", 0" & vbLf)
        Dim f As Bars3EPVRPost = Post(5, Calc(d, "bar"), "2")
        Dim l() As String = File.ReadAllLines(f.TextBox3.Text)
        Dim pk As String() = l.Skip(2).OrderBy(Function(s) -Val(s.Split(","c)(1))).First().Split(","c)
        Dim df As Double = Val(l(2).Split(","c)(0))
        Assert.InRange(Val(pk(0)), Math.Sqrt(k / m) / (2 * Math.PI) - df, Math.Sqrt(k / m) / (2 * Math.PI) + df)
    End Sub

    <Fact>
    Public Sub RoundedCopy()
        Dim rep As String = Calc(NewDir(), "truss")
        Dim f As Bars3EPVRPost = Post(6, rep, "3")
        Dim a() As String = File.ReadAllLines(rep), b() As String = File.ReadAllLines(f.TextBox3.Text)
        Assert.Equal(a.Length, b.Length)
        For i As Integer = 0 To a.Length - 1
            Dim x() As String = a(i).Split(","c), y() As String = b(i).Split(","c)
            Assert.Equal(x.Length, y.Length)
            For j As Integer = 0 To x.Length - 1
                If j = 0 Or Not IsNumeric(x(0)) Or Not (x(j).Contains(".") Or x(j).Contains("E")) Then
                    Assert.Equal(x(j), y(j))
                Else
                    Assert.Equal(Val(y(j)), Val(Val(y(j)).ToString("G3", Globalization.CultureInfo.InvariantCulture)))
                    Assert.InRange(Val(y(j)), Val(x(j)) - Math.Abs(Val(x(j))) * 0.005, Val(x(j)) + Math.Abs(Val(x(j))) * 0.005)
                End If
            Next
        Next
        Post(3, f.TextBox3.Text, "4")
        Assert.Equal(RepDisp(rep, 4, 1).Count + 1, File.ReadAllLines(Path.ChangeExtension(f.TextBox3.Text, ".csv")).Length)
    End Sub

    <Fact>
    Public Sub AnimationStepsThroughAll()
        Dim rep As String = Calc(NewDir(), "truss")
        Dim f As Bars3EPVRPost = Post(4, rep, "50")
        Dim seen As New List(Of Single)
        Dim t0 As Date = Now
        Do While (Now - t0).TotalSeconds < 20 And (seen.Count < 2 OrElse seen.Last() <> 0)
            Application.DoEvents()
            Threading.Thread.Sleep(5)
            If seen.Count = 0 OrElse seen.Last() <> TimeNew Then seen.Add(TimeNew)
        Loop
        f.Button5.PerformClick()
        Dim times As List(Of String) = File.ReadAllLines(rep).Where(Function(s) s.StartsWith("＜時間メッシュ")).ToList()
        Assert.Equal(times.Select(Function(s) CSng(Val(s.Split(","c)(2)))).Concat({0!}), seen)
    End Sub

    <Fact>
    Public Sub MainValuesShown()
        Dim rep As String = Calc(NewDir(), "frame")
        Dim f As Bars3EPVRPost = Post(7, rep)
        Dim l() As String = File.ReadAllLines(rep)
        Dim i As Integer = Array.IndexOf(l, "＜振動外力と変位の最大値データ＞")
        Assert.Equal(String.Join(vbCrLf, l.Skip(i).Take(l.Length - 1 - i)) & vbCrLf, f.TextBox4.Text)
    End Sub

    <Fact>
    Public Sub StructureDrawingColours()
        NewDir()
        Dfile2InputU(Path.Combine(DirOpen, "mixed.dat"))
        Elem3DPrep()
        For Each mc As Integer In {1, 0}
            MultiColor = mc
            Dim f As New Bars3VRDraw
            f.Show()
            Assert.Equal(mc > 0, HasColor(f.PictureBox1, Bars3VRDraw.MatColor(1)))
            Assert.Equal(mc = 0, HasColor(f.PictureBox1, Bars3VRDraw.OneColor))
            f.Close()
        Next
    End Sub

End Class
