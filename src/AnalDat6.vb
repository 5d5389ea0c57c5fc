''' <summary>
''' 解析データファイルの読み込み（InOut = 0）と保存（InOut = 1）。Fm を表示し、OK で DfileInputU
''' で読むか、DfileInputU が読む並びで書き出す。
''' </summary>
Public Class AnalDat6

    ''' <summary>
    ''' InOut 0 selects the load title and any other value the save title; the path box starts at
    ''' the current analysis file name Fm.
    ''' </summary>
    Private Sub AnalDat6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If InOut = 0 Then
            Label1.Text = "解析データファイルの読み込み"
        Else
            Label1.Text = "解析データファイルへ保存"
        End If
        Me.Text = Label1.Text
        TextBox1.Text = Fm
    End Sub

    ''' <summary>
    ''' Fm, KdataChange and UseFileBOut are touched only after the read or write succeeds; on
    ''' failure a message is shown and the form stays open with the path unchanged.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim a As String
        Dim fname As String = TextBox1.Text
        If InOut = 0 Then
            '読めなければ DfileInputU が前のデータに戻す
            If Not AnalVDat6a.FileRead(fname, AddressOf DfileInputU, "解析データファイル") Then Exit Sub
        Else
            Try
                ' With backups on and an existing file, the old file overwrites any earlier
                ' backup; ChangeExtension swaps the extension, so "case.dat" gives "case.bak". A
                ' failing copy also ends in the Catch and skips the write.
                If KdataBackup > 0 And File.Exists(fname) Then File.Copy(fname, Path.ChangeExtension(fname, ".bak"), True)
                Call DfileOutput(fname)
            Catch ex As Exception
                a = "解析データファイルへ保存できません！"
                MsgBox(a, , "ファイルエラー")
                Exit Sub
            End Try
        End If
        Fm = fname
        KdataChange = 0
        Call UseFileBOut(Fm)
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If InOut = 0 Then
            Call AnalVDat6a.FileAsk(OpenFileDialog1, TextBox1)
        Else
            Call AnalVDat6a.FileAsk(SaveFileDialog1, TextBox1)
        End If
    End Sub

    Private Sub FileDialog_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk, SaveFileDialog1.FileOk
        KfileOK = 1
    End Sub

    '数値は読み戻して同じ値になる形で書く（Str は７桁に丸める）
    Friend Shared Function Sv(ByVal x As Single) As String
        Return x.ToString("R")
    End Function

    '１行分（コンマ区切り）
    Private Function Row(ByVal ParamArray v() As Single) As String
        ' At least one value is needed, since v(0) is read unguarded; Row(1.5, 2) gives "1.5, 2",
        ' and an array argument such as v is taken as the whole list.
        Dim a As String = Sv(v(0))
        For k As Integer = 1 To v.Length - 1
            a = a & ", " & Sv(v(k))
        Next
        Return a
    End Function

    '解析データファイルへの書き込み（DfileInputU と同じ並び）
    Private Sub DfileOutput(ByVal fname As String)
        Dim i, k As Integer
        Dim v(NLvib - 1) As Single
        '質量・減衰を自由度数に合わせる（値が無い自由度は 0）
        ReDim Preserve RMmatrix(Norder), Cmatrix(Norder)
        Dim sw As New StreamWriter(fname)
        sw.WriteLine(Title)
        sw.WriteLine(Fstruct)
        ' Twelve header values are written, one per line in this fixed order; integer counts are
        ' widened to Single, and "R" writes whole numbers with no decimal point, so 100 stays
        ' "100".
        For Each x As Single In New Single() {KindVEqua, KindDamp, CoeffM, CoeffK, KindSLoad, KindDPL, TimeMax, DTime, NstepF, Nstep, KindLvib, NPvib}
            sw.WriteLine(Row(x))
        Next
        ' Each block follows its count line (NPvib in the header, then NvibTime, Ndamp and
        ' Norder), and the loops use the same counts, so the number of lines always matches the
        ' count written.
        For i = 1 To NPvib
            sw.WriteLine(Row(KPvib(i), JLoadVib(i, 1), JLoadVib(i, 2), JLoadVib(i, 3), JLoadVib(i, 4), JLoadVib(i, 5), JLoadVib(i, 6)))
        Next
        sw.WriteLine(Row(NvibTime))
        For i = 1 To NvibTime
            For k = 1 To NLvib
                v(k - 1) = FLvibTime(i, k)
            Next
            sw.WriteLine(Row(v))
        Next
        sw.WriteLine(Row(Ndamp))
        For i = 1 To Ndamp
            sw.WriteLine(Row(KPdamp(i, 1), KPdamp(i, 2), DataDamp(i, 1), DataDamp(i, 2), DataDamp(i, 3), DataDamp(i, 4)))
        Next
        sw.WriteLine(Row(Norder))
        For i = 1 To Norder
            sw.WriteLine(Row(RMmatrix(i), Cmatrix(i)))
        Next
        sw.Close()
    End Sub

End Class
