''' <summary>
''' Edits material data on working copies of the shared material arrays. Each material has fourteen
''' property values, a density and a list of stress–strain points. Choosing an entry in the combo
''' box first stores the grids of the previous material through MatStore, then fills the grids from
''' the work arrays. WorkSize rebuilds the work arrays at a new material count or point count and
''' copies whatever fits. Adding a material stores the current one and grows the arrays by one;
''' setting shrinks the point dimension to the largest count in use and hands the arrays to the
''' shared names.
''' </summary>
Public Class Bars3EPMDat1

    '作業用の写し（設定で共有配列へ移す。中止では共有データは変わらない）
    Dim wDat(,), wRou(), wSig(,), wEps(,) As Single
    Dim wNdiv() As Integer
    ''' <summary>
    ''' nm is the material count held in the work arrays; cur is the 1-based material shown in the
    ''' grids, and it is 0 until the first selection.
    ''' </summary>
    Dim nm, cur As Integer

    Private Sub Bars3EPMDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s() As String = {"1 ヤング係数", "2 ポアソン比", "3 単位体積重量", "4 断面積", "5 断面２次モーメント Iy",
            "6 断面２次モーメント Iz", "7 ねじり定数", "8 断面係数（y軸まわり 端側1）", "9 断面係数（y軸まわり 端側2）",
            "10 断面係数（z軸まわり 端側1）", "11 断面係数（z軸まわり 端側2）", "12 せん断係数（y方向）",
            "13 せん断係数（z方向）", "14 ねじり断面係数", "密度（質量／体積）"}
        For Each a As String In s
            DataGridView1.Rows.Add(a, "")
        Next
        nm = 0
        If RouMat IsNot Nothing Then
            wDat = DataMat : wRou = RouMat : wNdiv = NMdiv : wSig = SigmaMat : wEps = EpsMat
            nm = UBound(RouMat)
        End If
        ' WorkSize allocates fresh arrays even at unchanged sizes, which ends the sharing made by
        ' the assignments above, so MatStore never writes into DataMat. With no shared materials,
        ' one blank material with no points is made, so the combo always gets item "1" and
        ' SelectedIndex 0 is valid.
        If nm > 0 Then WorkSize(nm, UBound(wSig, 2)) Else WorkSize(1, 0)
        For i As Integer = 1 To nm
            ComboBox1.Items.Add(LTrim(Str(i)))
        Next
        ComboBox1.SelectedIndex = 0
    End Sub

    '作業配列を材料数 n、折れ点数 nd の新しい配列へ写す
    Private Sub WorkSize(ByVal n As Integer, ByVal nd As Integer)
        Dim i, k As Integer
        Dim d(n, 14), r(n), sg(n, nd), ep(n, nd) As Single
        Dim v(n) As Integer
        For i = 1 To Math.Min(n, nm)
            For k = 1 To 14
                d(i, k) = wDat(i, k)
            Next
            r(i) = wRou(i) : v(i) = wNdiv(i)
            For k = 1 To v(i)
                sg(i, k) = wSig(i, k) : ep(i, k) = wEps(i, k)
            Next
        Next
        wDat = d : wRou = r : wNdiv = v : wSig = sg : wEps = ep : nm = n
    End Sub

    '表示中の材料を作業配列へ
    Private Sub MatStore()
        Dim k, n As Integer
        ' cur is 0 only on the first selection during Load, when the grids hold nothing to store.
        If cur = 0 Then Exit Sub
        DataGridView1.EndEdit()
        DataGridView2.EndEdit()
        For k = 1 To 14
            wDat(cur, k) = Val(DataGridView1.Rows(k - 1).Cells(1).Value)
        Next
        wRou(cur) = Val(DataGridView1.Rows(14).Cells(1).Value)
        n = DataGridView2.Rows.Count
        If DataGridView2.AllowUserToAddRows Then n = n - 1
        ' If the arrays hold 5 points per material and the grid has 7 rows, every material's point
        ' arrays grow to 7 and keep their values.
        If n > UBound(wSig, 2) Then WorkSize(nm, n)
        wNdiv(cur) = n
        For k = 1 To n
            wSig(cur, k) = Val(DataGridView2.Rows(k - 1).Cells(0).Value)
            wEps(cur, k) = Val(DataGridView2.Rows(k - 1).Cells(1).Value)
        Next
    End Sub

    '材料番号の選択
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim k As Integer
        Call MatStore()
        cur = ComboBox1.SelectedIndex + 1
        For k = 1 To 14
            DataGridView1.Rows(k - 1).Cells(1).Value = LTrim(Str(wDat(cur, k)))
        Next
        DataGridView1.Rows(14).Cells(1).Value = LTrim(Str(wRou(cur)))
        DataGridView2.Rows.Clear()
        For k = 1 To wNdiv(cur)
            DataGridView2.Rows.Add(LTrim(Str(wSig(cur, k))), LTrim(Str(wEps(cur, k))))
        Next
    End Sub

    '材料の追加
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call MatStore()
        ' WorkSize raises nm, so the new item is labelled nm at index nm - 1; selecting it shows
        ' the blank material.
        Call WorkSize(nm + 1, UBound(wSig, 2))
        ComboBox1.Items.Add(LTrim(Str(nm)))
        ComboBox1.SelectedIndex = nm - 1
    End Sub

    '設定：共有配列へ（入力された材料数・折れ点数の大きさで）
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, nd As Integer
        Call MatStore()
        For i = 1 To nm
            ' nd starts at 0; point counts of 3 and 5 give 5, so unused point columns are dropped
            ' before handing over.
            nd = Math.Max(nd, wNdiv(i))
        Next
        Call WorkSize(nm, nd)
        DataMat = wDat : RouMat = wRou : NMdiv = wNdiv : SigmaMat = wSig : EpsMat = wEps
        Nmat = nm
        KdataChange = 1
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
