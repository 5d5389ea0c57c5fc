''' <summary>
''' One form serves the post-processing jobs chosen by KindPost: displacement and stress drawings
''' opened in Bars3EPVRPos5, a time-history CSV, an animation, a frequency-analysis CSV, rounding a
''' result file, and showing its maximum-value section. Every run first checks the result file
''' header with HeadIn, which loads the structure file named there and sets the time parameters.
''' Jobs needing every output step then read them with ResAllIn into TimeK and DispK, which GraphOut
''' and the animation timer use.
''' </summary>
Public Class Bars3EPVRPost

    '全出力ステップの時間と、節点ごとの変位（1～6）・振動外力（7～12）
    Dim Ntime As Integer
    ''' <summary>
    ''' Time of each output step, from index 1 to Ntime.
    ''' </summary>
    Dim TimeK() As Single
    ''' <summary>
    ''' Indexed by step, node and component.
    ''' </summary>
    Dim DispK(,,) As Single
    'アニメーションのステップと倍率
    Dim Kanime As Integer
    Dim ScaleA As Single

    ''' <summary>
    ''' Shows only the controls the chosen job uses: TextBox2 for jobs 3–6 (node number, interval or
    ''' digits), the component list for 3 and 5, the output file for 3, 5 and 6, the picture and
    ''' start button for 4, and the text area for 7. The form shrinks to the picture's top for the
    ''' other jobs.
    ''' </summary>
    Private Sub Bars3EPVRPost_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tt() As String = {"", "変位図の作画", "応力図の作画", "グラフデータの作成", "アニメーション",
                              "応答変位の周波数分析", "解析結果の端数処理", "解析結果の主要値表示"}
        If Fy = "" Then Call TmpFileIn()
        TextBox1.Text = Fy
        Label1.Text = tt(KindPost)
        Me.Text = tt(KindPost)
        Label3.Visible = (KindPost >= 3 And KindPost <= 6)
        TextBox2.Visible = Label3.Visible
        Label4.Visible = (KindPost = 3 Or KindPost = 5)
        ComboBox1.Visible = Label4.Visible
        Label5.Visible = (Label4.Visible Or KindPost = 6)
        TextBox3.Visible = Label5.Visible
        Button4.Visible = Label5.Visible
        Button5.Visible = (KindPost = 4)
        PictureBox1.Visible = (KindPost = 4)
        TextBox4.Visible = (KindPost = 7)
        If KindPost <> 4 And KindPost <> 7 Then Me.ClientSize = New Size(Me.ClientSize.Width, PictureBox1.Top)
        ComboBox1.SelectedIndex = 0
        Select Case KindPost
            Case 4
                Label3.Text = "間隔（ms）" : TextBox2.Text = "200"
            Case 6
                Label3.Text = "有効桁数" : TextBox2.Text = "4"
            Case Else
                ' The default of 1 is node number 1 for the graph and frequency jobs.
                TextBox2.Text = "1"
        End Select
        Call OutName()
    End Sub

    '出力ファイル名の既定値（結果ファイル名に .csv、周波数分析は F.csv、端数処理は R.rep）
    Private Sub OutName()
        Dim f As String = ""
        Call FileName(TextBox1.Text, f)
        Select Case KindPost
            Case 3 : TextBox3.Text = f & ".csv"
            Case 5 : TextBox3.Text = f & "F.csv"
            Case 6 : TextBox3.Text = f & "R.rep"
        End Select
    End Sub

    '結果ファイルの先頭（ResFile1U の出力）と、そこに書かれた構造ファイルを読み、Tdisp と KindMises を用意する
    Private Sub HeadIn(ByRef kh As Integer)
        Dim sr As StreamReader
        Dim s, fn(3) As String
        Dim pv(4) As Single
        Dim i As Integer
        kh = -1
        Try
            ' If opening fails, kh stays −1 and nothing else is read.
            sr = New StreamReader(Fy)
        Catch ex As Exception
            MsgBox(Fy & "が開けません！", , "オープンエラー")
            Exit Sub
        End Try
        Try
            s = sr.ReadLine()
            ' Each format check throws into the message below, and Finally closes the reader on
            ' both paths.
            If s Is Nothing OrElse Not s.EndsWith("解析結果＞＞") Then Throw New Exception()
            sr.ReadLine()
            For i = 1 To 3
                s = sr.ReadLine()
                If InStr(s, ",") = 0 Then Throw New Exception()
                fn(i) = Mid(s, InStr(s, ",") + 1)
            Next
            sr.ReadLine() : sr.ReadLine()
            If sr.ReadLine() <> "＜パラメーター条件＞" Then Throw New Exception()
            For i = 1 To 4
                s = sr.ReadLine()
                pv(i) = Val(Mid(s, InStr(s, ",") + 1))
            Next
            ' Zero or negative DTime and an Nstep below 1 are refused, since ResAllIn and GraphOut
            ' divide by them.
            If pv(2) <= 0 Or pv(4) < 1 Then Throw New Exception()
            kh = 0
        Catch ex As Exception
            MsgBox(Fy & "は結果ファイルではありません！", , "ファイルエラー")
        Finally
            sr.Close()
        End Try
        If kh < 0 Then Exit Sub
        Try
            ' Shared structure data changes only after the header has been accepted.
            Call Dfile2InputU(fn(2))
        Catch ex As Exception
            MsgBox(fn(2) & "を読み込めません！", , "ファイルエラー")
            kh = -1
            Exit Sub
        End Try
        Fstruct = fn(2)
        TimeMax = pv(1) : DTime = pv(2) : NstepF = pv(3) : Nstep = pv(4)
        ' Tdisp and KindMises are reallocated, and so zeroed, to the newly loaded structure's
        ' sizes.
        ReDim Tdisp(Npoint, 3), KindMises(Nelem)
        Call Elem3DPrep()
        Label6.Text = "［入力データ］" & fn(1) & Cr & "［材料データ］" & fn(3)
    End Sub

    '全出力ステップの振動外力と変位を読む（Pos5 の CfileInput1U と同じく、ステップの残りは ResFileScanU で飛ばす）
    Private Sub ResAllIn()
        Dim sr As New StreamReader(Fy)
        Dim s, a() As String
        Dim i, j As Integer
        ' Capacity is the number of output steps plus slack. For TimeMax 1, DTime 0.01 and Nstep
        ' 5, this gives 100 \ 5 + 2 = 22. The added 0.001 keeps a quotient such as 99.9999 from
        ' truncating to 99.
        i = Int(TimeMax / DTime + 0.001) \ Nstep + 2
        ReDim TimeK(i), DispK(i, Npoint, 12)
        Ntime = 0
        Do
            s = sr.ReadLine()
            If s Is Nothing Then Exit Do
            a = s.Split(",")
            ' A step block starts with this marker line, and its third field is the time.
            If a(0) = "＜時間メッシュ番号、時間＞" Then
                Ntime = Ntime + 1
                TimeK(Ntime) = Val(a(2))
                Do
                    s = sr.ReadLine()
                    a = s.Split(",")
                    For j = 2 To a.Length - 1
                        ' Load lines give the node in field 1 and their values from field 2 on,
                        ' stored as components 7 and above. The closing marker line has no comma,
                        ' so this inner loop does nothing for it.
                        DispK(Ntime, CInt(a(1)), j + 5) = Val(a(j))
                    Next
                Loop Until s = "＜変位データ＞"
                ' One heading line is skipped before the Npoint displacement lines, whose field 2
                ' onward goes to components 1 and up.
                sr.ReadLine()
                For i = 1 To Npoint
                    a = sr.ReadLine().Split(",")
                    For j = 2 To a.Length - 1
                        DispK(Ntime, i, j - 1) = Val(a(j))
                    Next
                Next
                Call ResFileScanU(sr)
            End If
        Loop
        sr.Close()
    End Sub

    '======================================================
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim kh As Integer
        ' Stopping the timer first keeps a running animation from drawing while the file and
        ' structure are reloaded.
        Timer1.Stop()
        Fy = TextBox1.Text
        Call HeadIn(kh)
        If kh < 0 Then Exit Sub
        Select Case KindPost
            Case 1, 2
                Dim frmPos5 As New Bars3EPVRPos5
                frmPos5.Show()
                Me.Close()
            Case 3, 5
                Call GraphOut()
            Case 4
                Call ResAllIn()
                ' The scale comes from the largest translation over all steps, so it stays the
                ' same from frame to frame.
                Dim i, k As Integer, dmax As Single = 0
                For k = 1 To Ntime
                    For i = 1 To Npoint
                        dmax = Math.Max(dmax, Math.Sqrt(DispK(k, i, 1) ^ 2 + DispK(k, i, 2) ^ 2 + DispK(k, i, 3) ^ 2))
                    Next
                Next
                ScaleA = Bars3EPVRPos6.DispScale(dmax)
                Kanime = 0
                Call AnimeDraw()
                ' The timer was stopped above, so this toggle starts the animation.
                Call Button5_Click(Button5, e)
            Case 6
                Call RoundOut()
            Case 7
                Dim sr As New StreamReader(Fy)
                Dim s, r As String
                r = ""
                Do
                    s = sr.ReadLine()
                    If s Is Nothing OrElse s.StartsWith("END") Then Exit Do
                    ' Collects from the marker line onward and stops before the first line
                    ' starting with END; earlier lines are ignored.
                    If s = "＜振動外力と変位の最大値データ＞" Or r <> "" Then r = r & s & Cr
                Loop
                sr.Close()
                TextBox4.Text = r
        End Select
    End Sub

    'グラフデータ（時間、値）または周波数分析（振動数、振幅）を CSV ファイルへ
    Private Sub GraphOut()
        Dim n, c, i, k, m As Integer
        Dim re, im, amp, apk, fpk, df As Double
        Dim hd As String
        n = Val(TextBox2.Text)
        c = ComboBox1.SelectedIndex + 1
        If n < 1 Or n > Npoint Then
            MsgBox("節点番号が範囲外です！", , "データエラー")
            Exit Sub
        End If
        ' The 12 list entries repeat in two groups of six, displacement then load, so the test
        ' applies to both groups. With Ndim 3, list positions 4–6 and 10–12 are refused.
        If (c - 1) Mod 6 >= Ndim Then
            MsgBox("この構造に" & ComboBox1.Text & "はありません！", , "データエラー")
            Exit Sub
        End If
        Call ResAllIn()
        hd = "節点" & LTrim(Str(n)) & " " & ComboBox1.Text
        Dim sw As New StreamWriter(TextBox3.Text)
        If KindPost = 3 Then
            sw.WriteLine("時間," & hd)
            For k = 1 To Ntime
                sw.WriteLine(LTrim(Str(TimeK(k))) & "," & LTrim(Str(DispK(k, n, c))))
            Next
            sw.Close()
            MsgBox(LTrim(Str(Ntime)) & "行のデータを" & TextBox3.Text & "へ書き込みました。", , "グラフデータ")
            Exit Sub
        End If
        '出力間隔 DTime × Nstep の格子上のステップで離散フーリエ変換
        m = Math.Min(Ntime, Int(TimeMax / DTime + 0.001) \ Nstep + 1)
        ' The frequency step is 1 over the sampled span. For m = 100, DTime 0.01 and Nstep 1, df =
        ' 1 Hz.
        df = 1 / (m * DTime * Nstep)
        sw.WriteLine("振動数（Hz）,振幅（" & hd & "）")
        ' Frequencies go up to half the sample count, the highest a record of m samples resolves.
        For k = 0 To m \ 2
            re = 0 : im = 0
            For i = 0 To m - 1
                re = re + DispK(i + 1, n, c) * Math.Cos(2 * Math.PI * k * i / m)
                im = im - DispK(i + 1, n, c) * Math.Sin(2 * Math.PI * k * i / m)
            Next
            ' One-sided amplitude 2|X|/m, halved at k = 0 so the first line is the mean. A
            ' constant 3 gives re = 3m, then 6, then 3.
            amp = 2 * Math.Sqrt(re * re + im * im) / m
            If k = 0 Then amp = amp / 2
            ' The peak search skips the mean term. apk starts at 0, so an all-zero record reports
            ' a peak at 0 Hz.
            If k > 0 And amp > apk Then apk = amp : fpk = k * df
            sw.WriteLine(LTrim(Str(CSng(k * df))) & "," & LTrim(Str(CSng(amp))))
        Next
        sw.Close()
        Label6.Text = hd & "：最大振幅の振動数" & Str(CSng(fpk)) & " Hz（振幅" & Str(CSng(apk)) & "、振動数の刻み" & Str(CSng(df)) & " Hz）"
        MsgBox(Label6.Text, , "周波数分析")
    End Sub

    '端数処理：数値で始まる行の小数・指数の数値（先頭の時間を除く）を有効桁数に丸め、他の行はそのまま写す
    Private Sub RoundOut()
        Dim nd, j As Integer
        Dim s, a() As String
        nd = Val(TextBox2.Text)
        ' The range 1 to 7 matches the digits a Single carries.
        If nd < 1 Or nd > 7 Then
            MsgBox("有効桁数は１～７で指定してください！", , "データエラー")
            Exit Sub
        End If
        Dim sr As New StreamReader(Fy)
        Dim sw As New StreamWriter(TextBox3.Text)
        Do
            s = sr.ReadLine()
            If s Is Nothing Then Exit Do
            a = s.Split(",")
            ' Only lines whose first field is numeric are changed, and that first field, the time,
            ' is kept as written.
            If a.Length > 1 AndAlso IsNumeric(a(0)) Then
                For j = 1 To a.Length - 1
                    ' Only fields containing a point or an exponent are rounded, so integer fields
                    ' such as node numbers stay untouched.
                    If InStr(a(j), ".") > 0 Or InStr(a(j), "E") > 0 Then
                        a(j) = "  " & Str(SigRound(Val(a(j)), nd))
                    End If
                Next
                s = String.Join(",", a)
            End If
            sw.WriteLine(s)
        Loop
        sr.Close()
        sw.Close()
        MsgBox(TextBox3.Text & "へ有効桁数" & Str(nd) & "で書き込みました。", , "端数処理")
    End Sub

    '有効桁数 nd に丸めた値（応力図の値の表示も使う）
    Public Shared Function SigRound(ByVal v As Double, ByVal nd As Integer) As Double
        ' Invariant formatting writes a point, which Val needs. For example, 12345.678 with nd = 4
        ' formats as 1.235E+04 and reads back as 12350.
        Return Val(v.ToString("G" & nd, Globalization.CultureInfo.InvariantCulture))
    End Function

    'アニメーション：次のステップの変位を Pos6 と同じ描き方で（最後の次は最初へ）
    Private Sub AnimeDraw()
        Dim i, j As Integer
        ' Steps cycle through 1 to Ntime: with Ntime 5, step 5 is followed by 1.
        Kanime = Kanime Mod Ntime + 1
        For i = 1 To Npoint
            For j = 1 To 3
                ' The frame is written into the shared Tdisp and TimeNew, so they hold the last
                ' shown step afterwards.
                Tdisp(i, j) = DispK(Kanime, i, j)
            Next
        Next
        TimeNew = TimeK(Kanime)
        Call Bars3EPVRPos6.DispDraw(PictureBox1, ScaleA)
        Label6.Text = "時間" & Str(TimeNew) & "（" & LTrim(Str(Kanime)) & "／" & LTrim(Str(Ntime)) & "）　変位の倍率" & Str(ScaleA)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Call AnimeDraw()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If Ntime < 1 Then Exit Sub
        ' The interval is in milliseconds, and at least 1.
        Timer1.Interval = Math.Max(1, Val(TextBox2.Text))
        ' Each click flips between running and stopped.
        Timer1.Enabled = Not Timer1.Enabled
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The timer is stopped before closing, so no tick draws on a closed form.
        Timer1.Stop()
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call AnalVDat6a.FileAsk(OpenFileDialog1, TextBox1, "計算結果ファイル(*.rep)|*.rep")
        ' KfileOK is set to 1 by the dialogs' FileOk handlers below.
        If KfileOK > 0 Then Call OutName()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' SaveFileDialog asks before it overwrites (OverwritePrompt is True by default)
        Call AnalVDat6a.FileAsk(SaveFileDialog1, TextBox3, If(KindPost = 6, "計算結果ファイル(*.rep)|*.rep", "CSVファイル(*.csv)|*.csv"))
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub

End Class
