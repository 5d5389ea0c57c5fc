''' <summary>
''' Reads or writes a material data file depending on the shared InOut flag, using the path in
''' TextBox1, which starts as Fmat. Reading goes through the shared FileRead with MatFileInputU and
''' then shows the material count. Writing needs RouMat to exist, may back up the old file, and then
''' writes the layout given below. After either succeeds, Fmat takes the path and UseFileCOut is
''' called, and the form stays open with a status line.
''' </summary>
Public Class Bars3EPMDat6

    'InOut = 0 は読み込み、1 は保存
    Private Sub Bars3EPMDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = Fmat
        Label2.Text = ""
        If InOut = 1 Then
            Label1.Text = "材料ファイルへの保存"
            Button1.Text = "保存"
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim f As String = TextBox1.Text
        If InOut = 0 Then
            If Not AnalVDat6a.FileRead(f, AddressOf MatFileInputU, "材料データファイル") Then Exit Sub
            Fmat = f
            Call UseFileCOut(Fmat)
            Label2.Text = "材料数：" & Str(Nmat)
            Exit Sub
        End If
        If RouMat Is Nothing Then
            MsgBox("材料データがありません！", , "データエラー")
            Exit Sub
        End If
        Dim i, k, n As Integer
        Dim a, fb As String
        fb = ""
        If KdataBackup > 0 And File.Exists(f) Then
            Call FileName(f, fb)
            File.Copy(f, fb & ".bak", True)
        End If
        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(f)
        Catch ex As Exception
            MsgBox("材料データファイルが開けません！", , "オープンエラー")
            Exit Sub
        End Try
        '材料数、材料ごとに物性値 14 個、密度と折れ点数、応力・ひずみ
        n = UBound(RouMat)
        ' The count is taken from RouMat's upper bound rather than Nmat, so it always matches the
        ' arrays written. Str puts a space before non-negative numbers and LTrim removes it, so 3
        ' is written as "3".
        sw.WriteLine(LTrim(Str(n)))
        For i = 1 To n
            a = LTrim(Str(DataMat(i, 1)))
            For k = 2 To 14
                a = a & ", " & LTrim(Str(DataMat(i, k)))
            Next
            sw.WriteLine(a)
            sw.WriteLine(LTrim(Str(RouMat(i))) & ", " & LTrim(Str(NMdiv(i))))
            ' Only NMdiv(i) points are written for each material, even when the arrays have more
            ' columns.
            For k = 1 To NMdiv(i)
                sw.WriteLine(LTrim(Str(SigmaMat(i, k))) & ", " & LTrim(Str(EpsMat(i, k))))
            Next
        Next
        sw.Close()
        ' The change flag is cleared only once the whole file has been written and closed.
        KdataChange = 0
        Fmat = f
        Call UseFileCOut(Fmat)
        Label2.Text = "材料数：" & Str(n) & " を保存しました"
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    'ファイルの指定（読み込みは OpenFileDialog、保存は SaveFileDialog）
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If InOut = 1 Then
            SaveFileDialog1.OverwritePrompt = True
            Call AnalVDat6a.FileAsk(SaveFileDialog1, TextBox1)
        Else
            Call AnalVDat6a.FileAsk(OpenFileDialog1, TextBox1)
        End If
    End Sub

    Private Sub FileDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub

End Class
