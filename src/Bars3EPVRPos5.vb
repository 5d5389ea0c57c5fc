''' <summary>
''' Lets the user choose a time-mesh step from a result file and turns that step's data into input
''' for a follow-on view. Load derives the largest step Kmax and presets the controls. Button1_Click
''' validates the step and reads that step's nodal displacements into Tdisp through CfileInput1U. It
''' then either opens the displacement view or, through CfileInput2U, writes one chosen stress value
''' per element line to a temporary file and opens the stress view. Button3_Click fills and caches
''' the maximum-value summary in Res, using ResMaxData1U or ResMaxData2U according to KindPost.
''' </summary>
Public Class Bars3EPVRPos5

    ''' <summary>
    ''' Cached maximum-value summary text; Button3_Click builds it only while it is empty, so the
    ''' file is read at most once per form.
    ''' </summary>
    Dim Res As String
    ''' <summary>
    ''' Largest step number, set in Load and used as the upper bound and time scale for Kstep.
    ''' </summary>
    Dim Kmax As Integer
    '----------------------------------------------------------------------
    Private Sub CfileInput1U(ByVal fxx As String)

        Dim Cline() As String
        Dim Cx As String

        ProgressBar1.Visible = True

        Dim Ssr As System.IO.StreamReader
        Ssr = New System.IO.StreamReader(fxx)

        Dim Ksteps As Integer
        Dim Ksc, Ksce As Integer

        Ksc = 0
        ' Ksce is the number of progress ticks expected up to and including the chosen step; Kstep
        ' 20 with Nstep 5 gives 5, so each tick adds 20 percent, and a last step 21 gives 6.
        Ksce = (Kstep + Nstep - 1) \ Nstep + 1

        Do
            Cx = Ssr.ReadLine()
            Cline = Cx.Split(",")
            If Cline(0) = "＜時間メッシュ番号、時間＞" Then
                Ksteps = CInt(Cline(1))
                TimeNew = CSng(Cline(2))
                If Ksteps = Kstep Then
                    Exit Do
                Else
                    ' ResFileScanU works on this same reader, so wherever it leaves the position
                    ' is where the search for the next step header resumes.
                    Call ResFileScanU(Ssr)
                    Ksc = Ksc + 1
                    ProgressBar1.Value = 100 * Ksc / Ksce
                    Application.DoEvents()
                End If
            End If
        Loop


        Dim I, J As Integer

        Do
            Cx = Ssr.ReadLine()
        Loop Until Cx = "＜変位データ＞"

        ' Skips the single line between the marker and the first node row.
        Cx = Ssr.ReadLine()

        For I = 1 To Npoint
            Cx = Ssr.ReadLine()
            Cline = Cx.Split(",")
            For J = 1 To 3
                ' Columns 2 to 4 of each node row hold the three displacement components; columns
                ' 0 and 1 are not read.
                Tdisp(I, J) = CSng(Cline(J + 1))
            Next
        Next

        Ksc = Ksc + 1
        ProgressBar1.Value = 100 * Ksc / Ksce
        Application.DoEvents()

        Ssr.Close()

    End Sub
    '============================================================
    Private Sub CfileInput2U(ByVal fxx As String, ByVal fyy As String)
        Dim Cx, Cline() As String
        Dim I, J, K, L, N0, N1 As Integer
        Dim Ksteps As Integer
        Dim fmx As Single

        Dim Rstress(14) As Single

        ProgressBar1.Visible = True

        ' N0 is the number of stress columns per row: 6 when Ntype is 1, otherwise 14; the Mises
        ' flag sits just after them.
        If Ntype = 1 Then
            N0 = 6
        Else
            N0 = 14
        End If

        Dim Ssr As System.IO.StreamReader
        Ssr = New System.IO.StreamReader(fxx)

        '-----が新規ファイル
        Dim Ssw As System.IO.StreamWriter
        Ssw = New System.IO.StreamWriter(fyy)
        Dim Ksc, Ksce As Integer

        Ksc = 0
        Cx = "対象の応力ファイル"
        ' The two header lines are written before any data, so the stress rows start on the third
        ' line of the output file.
        Ssw.WriteLine(Cx)
        Cx = "要素No.、節点No.、応力"
        Ssw.WriteLine(Cx)
        Ksce = (Kstep + Nstep - 1) \ Nstep + 1
        Do
            Cx = Ssr.ReadLine()
            Cline = Cx.Split(",")
            If Cline(0) = "＜時間メッシュ番号、時間＞" Then
                Ksteps = CInt(Cline(1))
                TimeNew = CSng(Cline(2))
                If Ksteps = Kstep Then
                    Exit Do
                Else
                    Call ResFileScanU(Ssr)
                    Ksc = Ksc + 1
                    ProgressBar1.Value = 100 * Ksc / Ksce
                    Application.DoEvents()
                End If
            End If
        Loop
        '----- 変位のスキャン
        Do
            Cx = Ssr.ReadLine()
        Loop Until Cx = "＜変位データ＞"
        Cx = Ssr.ReadLine()
        ' The displacement block has the same shape as in CfileInput1U, namely marker, one line,
        ' then Npoint rows, and it is skipped here only to reach the stress section.
        For I = 1 To Npoint
            Cx = Ssr.ReadLine()
        Next
        '----- 応力のスキャン
        Do
            Cx = Ssr.ReadLine()
        Loop Until Cx = "＊＊ 応力・軸力等の出力 ＊＊"
        Cx = Ssr.ReadLine()

        For K = 1 To Nelem
            L = 1
            ' Each element takes exactly two rows, L = 1 and L = 2, each giving element number,
            ' node number, N0 stresses and a flag.
            Do
                Cx = Ssr.ReadLine()
                Cline = Cx.Split(",")
                I = Cline(1)     '----要素No.
                J = Cline(2)     '----節点No.
                For N1 = 1 To N0
                    Rstress(N1) = CSng(Cline(N1 + 2))
                Next
                '------ 応力データの作成
                Select Case Kvalue
                    ' Kvalue picks one stress column; cases 3 to 6 and 8 read columns 8 to 14,
                    ' which are filled only when N0 is 14, and cases 7 and 9 use a different
                    ' column and the absolute value depending on Ntype.
                    Case 1, 2
                        fmx = Rstress(1)
                    Case 3
                        fmx = Rstress(8)
                    Case 4
                        fmx = Rstress(9)
                    Case 5
                        fmx = Rstress(10)
                    Case 6
                        fmx = Rstress(11)
                    Case 7
                        If Ntype = 1 Then
                            fmx = Math.Abs(Rstress(5))
                        Else
                            fmx = Math.Abs(Rstress(12))
                        End If

                    Case 8
                        fmx = Rstress(13)
                    Case 9
                        If Ntype = 1 Then
                            fmx = Math.Abs(Rstress(6))
                        Else
                            fmx = Math.Abs(Rstress(14))
                        End If
                End Select
                ' Str puts a leading space before non-negative numbers, so the fields carry that
                ' space as well as the two after each comma.
                Cx = Str(I) + ",  " + Str(J) + ",  " + Str(fmx)
                Ssw.WriteLine(Cx)
                '----- Mises distortion を行うかの手続き。
                N1 = Cline(N0 + 3)
                ' The first row always sets KindMises(K), and the second row overwrites it only
                ' with a positive flag; flags 0 then 2 give 2, while 1 then 0 keep 1.
                If L = 1 Or N1 > 0 Then
                    KindMises(K) = N1
                End If
                L = L + 1
            Loop Until L > 2

        Next
        '--------------
        Ksc = Ksc + 1
        ProgressBar1.Value = 100 * Ksc / Ksce
        Application.DoEvents()


        Ssr.Close()
        Ssw.Close()

    End Sub

    Private Sub ResMaxData1U()

        Dim Cx As String
        Dim naddMax, I As Integer

        If Ntype = 1 Then
            naddMax = 4
        Else
            naddMax = 7
        End If


        Dim Ssr As System.IO.StreamReader
        Ssr = New System.IO.StreamReader(Fy)

        Do
            Cx = Ssr.ReadLine()
        Loop Until Cx = "＜振動外力と変位の最大値データ＞"

        Cx = Ssr.ReadLine()

        Res = Cx

        Cx = Ssr.ReadLine()

        Res = Res + Cr + Cx

        ' Peek looks at the next character without consuming it, so the loop stops with the line
        ' that starts with that character still unread and ready for the loop below.
        Do Until Ssr.Peek() = AscW("全")
            Cx = Ssr.ReadLine()
        Loop

        ' These naddMax lines follow the vibration force lines: 4 for Ntype 1, 7 otherwise.
        For I = 1 To naddMax
            Cx = Ssr.ReadLine()
            Res = Res + Cr + Cx
        Next

        Ssr.Close()


    End Sub

    Private Sub ResMaxData2U()
        Dim Cx As String
        Dim I As Integer
        Dim Kfile As Integer

        Dim Ssr As System.IO.StreamReader
        Ssr = New System.IO.StreamReader(Fy)


        Do
            Cx = Ssr.ReadLine()
        Loop Until Cx = "＜応力・軸力等の最大・最小値データ＞"
        Cx = Ssr.ReadLine()
        Res = Cx


        Cx = Ssr.ReadLine()
        Res = Res + Cr + Cx

        ' Both branches take the same two title lines, then skip a fixed block and append the
        ' final rows: 6 skipped and 2 kept for Ntype 1, 12 skipped and 7 kept otherwise.
        If Ntype = 1 Then
            For I = 1 To 2
                Cx = Ssr.ReadLine()    'タイトル'
                Res = Res + vbCrLf + Cx
            Next
            For I = 1 To 6
                Cx = Ssr.ReadLine()
            Next
            For I = 1 To 2
                Cx = Ssr.ReadLine()    '3種の応力'
                Res = Res + Cr + Cx
            Next
        Else
            For I = 1 To 2
                Cx = Ssr.ReadLine()    'タイトル'
                Res = Res + Cr + Cx
            Next
            For I = 1 To 12
                Cx = Ssr.ReadLine()
            Next
            For I = 1 To 7
                Cx = Ssr.ReadLine()    '7種の応力'
                Res = Res + Cr + Cx
            Next
        End If

        Ssr.Close()
        FileClose(Kfile)

    End Sub

    '======================================================
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim kerror As Integer
        Kstep = Val(TextBox1.Text)

        kerror = 0
        ' Any step other than Kmax must be a multiple of Nstep when Nstep exceeds 1; with Kmax 103
        ' and Nstep 5, the steps 100 and 103 pass and 102 is rejected.
        If Kstep < 0 Or Kstep > Kmax Then
            kerror = 1
        ElseIf Kstep <> Kmax And Nstep > 1 Then
            If Kstep Mod Nstep <> 0 Then kerror = 1
        End If
        If kerror = 1 Then
            MsgBox("時間メッシュ番号の入力が間違っています！", 0, "データエラー")
            Exit Sub
        End If

        ' Displacements are read on both paths, so Tdisp and TimeNew hold the chosen step before
        ' either follow-on form opens.
        Call CfileInput1U(Fy)       'データの読みだし'

        If KindPost = 1 Then
            Dim frmPos6 As New Bars3EPVRPos6
            frmPos6.Show()
        Else

            Kvalue = 0
            If RadioButton1.Checked = True Then
                Kvalue = 1
            ElseIf RadioButton2.Checked = True Then
                Kvalue = 2
            ElseIf RadioButton7.Checked = True Then
                Kvalue = 7
            ElseIf RadioButton9.Checked = True Then
                Kvalue = 9
            ElseIf Ntype > 1 Then
                If RadioButton3.Checked = True Then
                    Kvalue = 3
                ElseIf RadioButton4.Checked = True Then
                    Kvalue = 4
                ElseIf RadioButton5.Checked = True Then
                    Kvalue = 5
                ElseIf RadioButton6.Checked = True Then
                    Kvalue = 6
                ElseIf RadioButton8.Checked = True Then
                    Kvalue = 8
                End If
            End If
            If Kvalue > 0 Then
                ' Fy2 is rewritten from scratch by CfileInput2U on every request and is then used
                ' by the stress view.
                Fy2 = DirOpen + "\Bars3EPVRPos3.tmp"
                Call CfileInput2U(Fy, Fy2)       'データの読みだし'

                Dim frmPos3 As New Bars3EPVRPos3
                frmPos3.Show()
            Else
                MsgBox("変数を選択してください。", 0, "変数選択エラー")
            End If
        End If

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    '====================================================================================================
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click


        ' Label8 acts as a busy notice, and DoEvents lets it paint before the file scan blocks the
        ' form.
        If Res = "" Then
            Label8.Visible = True
            Application.DoEvents()

            If KindPost = 1 Then
                Call ResMaxData1U()
            Else
                Call ResMaxData2U()
            End If
            Label8.Visible = False
        End If

        MsgBox(Res, 0, "最大値データ")


    End Sub


    Private Sub Bars3EPVRPos5_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ProgressBar1.Visible = False
        ' Each time the form is activated, it reshows the current Kstep and its time, so a change
        ' made elsewhere appears here too.
        TextBox1.Text = LTrim(Str(Kstep))

        Dim tstep As Single
        ' The step maps linearly onto time, so TimeMax 10, Kmax 1000 and Kstep 250 give 2.5.
        tstep = TimeMax * Kstep / Kmax
        Label6.Text = "左記指定時の時間は" + Str(tstep)
    End Sub
    '
    '
    '----------------------------------------------------------------------------------------
    Private Sub Bars3EPVRPos5_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cx As String
        ' The array is sized to Nelem so that CfileInput2U can index it from 1 to Nelem.
        ReDim KindMises(Nelem)
        Label8.Visible = False
        '----- 最大のステップ番号
        Kmax = Int(TimeMax / DTime + 0.001)
        cx = "時間メッシュ番号を指定してください。"
        Label4.Text = cx + "（計算打切り時間" + Str(TimeMax) + "）"
        Label5.Text = "時間メッシュ番号"
        cx = "(最大メッシュ番号" + Str(Kmax) + "    "
        Label7.Text = cx + Str(Nstep) + "飛び）"
        ' The initial step is the last one, which always passes the Nstep check in Button1_Click.
        Kstep = Kmax
        If KindPost = 1 Then
            Label1.Text = "変位図の指定"
            Label2.Visible = False
            Label3.Visible = False
            RadioButton1.Visible = False
            RadioButton2.Visible = False
            RadioButton3.Visible = False
            RadioButton4.Visible = False
            RadioButton5.Visible = False
            RadioButton6.Visible = False
            RadioButton7.Visible = False
            RadioButton8.Visible = False
            RadioButton9.Visible = False
        Else
            Label1.Text = "応力図の指定"
            If Ntype < 2 Then
                RadioButton3.Visible = False
                RadioButton4.Visible = False
                RadioButton5.Visible = False
                RadioButton6.Visible = False
                RadioButton8.Visible = False
            End If
            If Kvalue < 1 Then
                Kvalue = 1
            ElseIf Ntype = 1 And (Kvalue > 2 And Kvalue < 7 Or Kvalue = 8) Then
                Kvalue = 1
            End If
            Select Case Kvalue
                Case 1
                    RadioButton1.Checked = True
                Case 2
                    RadioButton2.Checked = True
                Case 3
                    RadioButton3.Checked = True
                Case 4
                    RadioButton4.Checked = True
                Case 5
                    RadioButton5.Checked = True
                Case 6
                    RadioButton6.Checked = True
                Case 7
                    RadioButton7.Checked = True
                Case 8
                    RadioButton8.Checked = True
                Case 9
                    RadioButton9.Checked = True

                Case Else
            End Select

        End If

    End Sub


    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Dim kerr As Integer
        Dim cx As String = ""
        Dim tstep As Single
        If e.KeyChar = vbCr Then
            kerr = 0
            ' Only the upper bound is checked here; Button1_Click reads the text again and applies
            ' the full range and Nstep checks before any data is read.
            Kstep = Val(TextBox1.Text)
            If Kstep > Kmax Then
                cx = "指定の時間メッシュ番号がオーバーです！"
                kerr = 1
            Else
                tstep = TimeMax * Kstep / Kmax
                Label6.Text = "左記指定時の時間は" + Str(tstep)
            End If

            If kerr > 0 Then
                MsgBox(cx, 0, "入力エラー")
                Exit Sub
            End If
        End If

    End Sub

End Class
