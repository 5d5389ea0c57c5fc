''' <summary>
''' Loads a structure data file and shows a summary of what was read, and it supplies two shared
''' helpers that the other data forms use. FileRead first opens and closes the file to tell an open
''' failure from a read failure, then hands the path to the given reader; either failure shows a
''' message and returns False. FileAsk sets up a file dialog with an all-files filter plus the given
''' one, selects the second, and copies the chosen name back only when a FileOk handler has set the
''' shared KfileOK flag. The summary shows shared counts filled by Dfile2InputU.
''' </summary>
Public Class AnalVDat6a

    Private Sub AnalVDat6a_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = Fstruct
        Label2.Text = ""
    End Sub

    '開けるかを確かめてから読む（失敗はメッセージを出して False、共有データは読み込み側が元に戻す）
    Friend Shared Function FileRead(ByVal f As String, ByVal rd As Action(Of String), ByVal kind As String) As Boolean
        Try
            Dim sr As New StreamReader(f)
            sr.Close()
        Catch ex As Exception
            MsgBox(kind & "が開けません！", , "オープンエラー")
            Return False
        End Try
        Try
            rd(f)
        Catch ex As Exception
            MsgBox(kind & "を読み込めません！", , "ファイルエラー")
            Return False
        End Try
        Return True
    End Function

    '読み込み
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim f As String = TextBox1.Text
        If Not FileRead(f, AddressOf Dfile2InputU, "構造データファイル") Then Exit Sub
        Fstruct = f
        Call UseFileAOut(Fstruct)
        Dim a As String = "トラス"
        If Ntype = 2 Then a = "ラーメン"
        If Ntype = 3 Then a = "混合"
        a = "タイトル：" & Title & Cr & "構造種別：" & a & Cr & "節点数：" & Str(Npoint) & Cr & "部材数：" & Str(Nelem)
        a = a & Cr & "材料数：" & Str(Nmat) & Cr & "支点数：" & Str(Nbound)
        Label2.Text = a & Cr & "節点荷重数：" & Str(Nforce) & Cr & "部材荷重数：" & Str(Nsurf)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    'ファイルの指定
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call FileAsk(OpenFileDialog1, TextBox1)
    End Sub

    '（FileOk で KfileOK = 1、選ばれたときだけ名前を t へ）
    Friend Shared Sub FileAsk(ByVal dlg As FileDialog, ByVal t As TextBox, Optional ByVal kind As String = "データファイル(*.dat)|*.dat")
        ' Clearing KfileOK first means a cancelled dialog leaves t unchanged, because only a
        ' FileOk handler sets it back to 1.
        KfileOK = 0
        dlg.Filter = "すべてのファイル(*.*)|*.*|" & kind
        dlg.FilterIndex = 2
        dlg.FileName = t.Text
        dlg.ShowDialog()
        If KfileOK > 0 Then
            t.Text = dlg.FileName
        End If
    End Sub

    Private Sub OpenFileDialog1_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        KfileOK = 1
    End Sub

End Class
