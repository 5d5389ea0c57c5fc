' Form that collects the paths of a Bars3D input file, a report file and a material file, and
' validates them before handing off to the next calculation form. The browse buttons reset the
' shared flag KfileOK to 0, and the dialogs' FileOk handlers set it to 1, so a cancelled dialog
' changes nothing. Button1_Click loads the input, structure and material data into shared state.
' It then checks the data with MatErrorCheck and DampErrorCheck, calls TmpFileOut and VCosCalc,
' and opens Bars3EPVRCal3. Load fills the text boxes from Fm, Fy and Fmat, calling TmpFileIn first
' when Fm is empty.
Imports System.IO
Imports System.IO.File
Imports System.Math

Public Class Bars3EPVRCalc
    ''' <summary>
    ''' Sets kh to 1 when a damper's node number is out of range, or to 2 when DataDamp(i, 4) is not
    ''' positive, and stops at the first failure. The first node must lie in 1..Npoint. The second
    ''' node is skipped when it is 0 or negative, but must not exceed Npoint when positive. With
    ''' Npoint = 10, nodes (3, 0) pass, while (3, 11) and (0, 5) give kh = 1.
    ''' </summary>
    Private Sub DampErrorCheck(ByRef kh As Integer)
        kh = 0
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        For i = 1 To Ndamp
            For j = 1 To 2
                n = KPdamp(i, j)
                If (j = 1 Or 0 < n) AndAlso (n <= 0 Or n > Npoint) Then kh = 1 : Exit Sub
            Next j
            If 0 >= DataDamp(i, 4) Then
                kh = 2 : Exit Sub
            End If
        Next i
    End Sub
    ''' <summary>
    ''' The loop counters i and j are passed ByRef, so on failure they hold the material and
    ''' property index that the caller reports.
    ''' </summary>
    Private Sub MatErrorCheck(ByRef i As Integer, ByRef j As Integer, ByRef kh As Integer)
        kh = 0
        Dim flg As Integer
        Dim x As Single
        For i = 1 To Nmat
            For j = 1 To Mprop
                x = DataMat(i, j)
                flg = 0
                ' For Ntype 1, only properties 1, 2, 4, 12 and 13 must be positive. For any other
                ' type, every property except 3 must be positive. Properties 12 and 13 are only
                ' examined when Mprop is at least 13.
                If Ntype = 1 Then
                    If j < 5 And j <> 3 Then
                        flg = 1
                    ElseIf j = 12 Or j = 13 Then
                        flg = 1
                    End If
                Else
                    If j <> 3 Then
                        flg = 1
                    End If
                End If
                If 0 < flg AndAlso 0 >= x Then
                    kh = -1
                    Exit Sub
                End If
            Next j
        Next i
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The text boxes are copied into the shared path variables, so paths typed by hand take
        ' effect as well as those chosen in the dialogs.
        Fm = TextBox1.Text
        Fy = TextBox2.Text
        Fmat = TextBox3.Text
        Dim a As String
        ' Each file is first opened and closed only to confirm it can be opened, so an unreadable
        ' path shows a message instead of failing mid-load.
        Try
            Dim sr As StreamReader
            sr = New StreamReader(Fm)
            sr.Close()
        Catch ex As Exception
            a = "入力データファイルが開けません！"
            MsgBox(a, , "オープンエラー")
            Exit Sub
        End Try
        Try
            Dim sr As StreamReader
            sr = New StreamReader(Fmat)
            sr.Close()
        Catch ex As Exception
            a = "材料データファイルが開けません！"
            MsgBox(a, , "オープンエラー")
            Exit Sub
        End Try

        Dim i, j, kh As Integer
        kh = 0
        Dim nmat0 As Integer
        Try
            DfileInputU(Fm)
        Catch ex As Exception
            kh = -1
        End Try
        If kh < 0 Then
            a = "入力データファイルを読み込めません！"
            MsgBox(a, , "ファイルエラー")
            Exit Sub
        End If
        ' Title from the input file is held in a and restored after the structure file is read, so
        ' the structure read cannot replace it.
        a = Title
        kh = 0
        Try
            Dfile2InputU(Fstruct)
        Catch ex As Exception
            kh = -1
        End Try
        If kh < 0 Then
            a = "構造データファイルを読み込めません！"
            MsgBox(a, , "ファイルエラー")
            Exit Sub
        End If
        Title = a
        ' Nmat as it stands after the input and structure reads is kept, so it can be compared
        ' with the count the material file gives.
        nmat0 = Nmat
        kh = 0
        Try
            MatFileInputU(Fmat)
        Catch ex As Exception
            kh = -1
        End Try
        Try
            MatFileInputU(Fmat)
        Catch ex As Exception
            kh = -1
        End Try
        If kh < 0 Then
            a = "材料データファイルを読み込めません！"
            MsgBox(a, , "ファイルエラー")
            Exit Sub
        End If
        If Nmat <> nmat0 Then
            a = "Bars3Dファイルと材料ファイルで材料データ数が違います！"
            MsgBox(a, , "入力エラー")
            Exit Sub
        End If

        MatErrorCheck(i, j, kh)
        If kh < 0 Then
            a = "材料番号" & LTrim(Str(i)) & "の" & Str(j) & "番目の物性値が入力されていません！"
            MsgBox(a, , "入力データエラー")
            Exit Sub
        End If
        ' Damper data is only checked when KindVEqua is 1 and at least one damper exists.
        If KindVEqua = 1 And Ndamp > 0 Then
            DampErrorCheck(kh)
            If kh = 1 Then
                a = "ダンパーの節点番号が要素節点範囲外です！"
                MsgBox(a, , "データエラー")
                Exit Sub
            End If
            If kh = 2 Then
                a = "減衰係数が0以下です!"
                MsgBox(a, , "データエラー")
                Exit Sub
            End If
        End If

        ' Reached only after every check passes. This form then closes and Bars3EPVRCal3 takes
        ' over.
        TmpFileOut()
        VCosCalc(kh)
        Dim frm2 As New Bars3EPVRCal3
        frm2.Show()
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim a As String
        Dim fm6 As String = ""

        ' KfileOK is set to 1 only by the FileOk handler, so it stays 0 if the dialog is
        ' cancelled.
        KfileOK = 0
        a = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.Filter = a
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fm
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fm = OpenFileDialog1.FileName
            TextBox1.Text = Fm
            If Fm <> "" Then
                ' The report name is the base name returned by FileName with ".rep" appended, so
                ' choosing an input file also proposes a report file.
                FileName(Fm, fm6)
                Fy = fm6 & ".rep"
                TextBox2.Text = Fy
            End If
            Try
                Dim sr As StreamReader
                sr = New StreamReader(Fm)
                sr.Close()
            Catch ex As Exception
                KfileOK = 0
                a = "入力データファイルが開けません！"
                MsgBox(a, , "オープンエラー")
                Exit Sub
            End Try

            Dim kh As Integer = 0
            ' The input file is read right away so the Fstruct it refers to can be shown in
            ' Label2.
            Try
                DfileInputU(Fm)
            Catch ex As Exception
                kh = -1
            End Try
            If kh < 0 Then
                KfileOK = 0
                a = "入力データファイルを読み込めません！"
                MsgBox(a, , "ファイルエラー")
                Exit Sub
            End If

            Label2.Text = "［Bars3Dファイル］" & Fstruct
        End If
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim a As String

        Dim fm6 As String = ""
        ' The proposed report name is rebuilt from the current input file before the save dialog
        ' opens.
        If Fm <> "" Then
            FileName(Fm, fm6)
            Fy = fm6 & ".rep"
        End If

        KfileOK = 0
        a = "すべてのファイル(*.*)|*.*|計算結果ファイル(*."
        SaveFileDialog1.Filter = a & "rep)|*.rep"
        SaveFileDialog1.FilterIndex = 2
        SaveFileDialog1.FileName = Fy
        SaveFileDialog1.CreatePrompt = True
        SaveFileDialog1.OverwritePrompt = True
        SaveFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fy = SaveFileDialog1.FileName
            TextBox2.Text = Fy
        End If
    End Sub

    Private Sub Bars3EPVRCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fm6 As String = ""

        ' With no input file chosen yet, TmpFileIn is called. The boxes below then show whatever
        ' Fm, Fy and Fmat hold afterwards.
        If Fm = "" Then
            TmpFileIn()
        End If

        TextBox1.Text = Fm
        If Fm <> "" Then
            FileName(Fm, fm6)
            Fy = fm6 & ".rep"
            TextBox2.Text = Fy

            Label2.Text = "［Bars3Dファイル］" & Fstruct
        Else
            TextBox2.Text = ""
        End If

        TextBox3.Text = Fmat

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim a As String

        KfileOK = 0
        a = "すべてのファイル(*.*)|*.*|データファイル(*.dat)|*.dat"
        OpenFileDialog1.Filter = a
        OpenFileDialog1.FilterIndex = 2
        OpenFileDialog1.FileName = Fmat
        OpenFileDialog1.ShowDialog()
        If KfileOK > 0 Then
            Fmat = OpenFileDialog1.FileName
            TextBox3.Text = Fmat
        End If
    End Sub

    ''' <summary>
    ''' This runs only when the user confirms a file, and is how the browse handlers tell a choice
    ''' from a cancel.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

    Private Sub SaveFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub


End Class
