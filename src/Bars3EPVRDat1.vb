''' <summary>
''' 解析データの入力・修正：保持している解析データを表示し、OK で共有変数へ戻す（KdataChange = 1）。
''' 表は行の数がそのまま個数になる。
''' </summary>
Public Class Bars3EPVRDat1

    ''' <summary>
    ''' Copies each shared analysis value into its control, then builds the four tables. Grid 1 gets
    ''' one row per excited node, grid 2 one row per time step with one column per loaded component,
    ''' grid 3 one row per damper, and grid 4 one mass and damping row per degree of freedom.
    ''' </summary>
    Private Sub Bars3EPVRDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, k As Integer
        TextBox1.Text = Title
        TextBox2.Text = Fstruct
        ' The kind values are used directly as list positions, so each must lie within its combo
        ' box's items; setting SelectedIndex outside that range throws.
        ComboBox1.SelectedIndex = KindVEqua
        ComboBox2.SelectedIndex = KindDamp
        TextBox3.Text = AnalDat6.Sv(CoeffM)
        TextBox4.Text = AnalDat6.Sv(CoeffK)
        ' Any positive KindSLoad shows as checked, and OK writes it back as 1, so a stored 2
        ' returns as 1.
        CheckBox1.Checked = KindSLoad > 0
        ComboBox3.SelectedIndex = KindDPL
        TextBox5.Text = AnalDat6.Sv(TimeMax)
        TextBox6.Text = AnalDat6.Sv(DTime)
        ' Str puts a space before a non-negative number, and LTrim removes it.
        TextBox7.Text = LTrim(Str(NstepF))
        TextBox8.Text = LTrim(Str(Nstep))
        ComboBox4.SelectedIndex = KindLvib

        Call AddCols(DataGridView1, "節点,X,Y,Z,θx,θy,θz")
        For i = 1 To NPvib
            Call AddRow(DataGridView1, KPvib(i), JLoadVib(i, 1), JLoadVib(i, 2), JLoadVib(i, 3), JLoadVib(i, 4), JLoadVib(i, 5), JLoadVib(i, 6))
        Next
        ' Grid 2's columns are rebuilt from the components marked in grid 1 before the time rows
        ' are added, so each row below finds NLvib columns to fill.
        Call VibColumns()
        ' This array has NLvib elements, numbered 0 to NLvib−1; with NLvib = 0 it is empty and the
        ' added rows stay blank.
        Dim v(NLvib - 1) As Single
        For i = 1 To NvibTime
            For k = 1 To NLvib
                v(k - 1) = FLvibTime(i, k)
            Next
            Call AddRow(DataGridView2, v)
        Next
        Call AddCols(DataGridView3, "節点1,節点2,X,Y,Z,減衰係数")
        For i = 1 To Ndamp
            Call AddRow(DataGridView3, KPdamp(i, 1), KPdamp(i, 2), DataDamp(i, 1), DataDamp(i, 2), DataDamp(i, 3), DataDamp(i, 4))
        Next
        Call AddCols(DataGridView4, "質量,減衰")
        For i = 1 To Norder
            ' Av gives 0 when RMmatrix or Cmatrix is Nothing or shorter than Norder, so a
            ' structure read without mass data still shows Norder rows.
            Call AddRow(DataGridView4, Av(RMmatrix, i), Av(Cmatrix, i))
        Next
    End Sub

    'OK：入力された値を共有変数へ
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Each count is taken from its grid's filled rows, and each array is reallocated 1-based
        ' with index 0 unused. Blank or non-numeric cells and boxes read as 0 through Val.
        Dim i, k As Integer
        '編集中のセルの値を確定する
        For Each g As DataGridView In New DataGridView() {DataGridView1, DataGridView2, DataGridView3, DataGridView4}
            g.EndEdit()
        Next
        Title = TextBox1.Text
        Fstruct = TextBox2.Text
        KindVEqua = ComboBox1.SelectedIndex
        KindDamp = ComboBox2.SelectedIndex
        CoeffM = Val(TextBox3.Text)
        CoeffK = Val(TextBox4.Text)
        KindSLoad = If(CheckBox1.Checked, 1, 0)
        KindDPL = ComboBox3.SelectedIndex
        TimeMax = Val(TextBox5.Text)
        DTime = Val(TextBox6.Text)
        NstepF = Val(TextBox7.Text)
        Nstep = Val(TextBox8.Text)
        KindLvib = ComboBox4.SelectedIndex

        ' The trailing new-row placeholder is not counted, so NPvib equals the rows the user
        ' actually filled.
        NPvib = NRow(DataGridView1)
        ReDim KPvib(NPvib), JLoadVib(NPvib, 6)
        NLvib = 0
        For i = 1 To NPvib
            KPvib(i) = Cv(DataGridView1, i, 0)
            For k = 1 To 6
                JLoadVib(i, k) = Cv(DataGridView1, i, k)
                ' NLvib counts every component cell above 0 across all rows, using the same test
                ' VibColumns uses for its columns. Example: node 3 with Y = 1 and node 5 with X =
                ' 1 and Z = 1 give NLvib = 3, and the columns follow node 3 Y, node 5 X, node 5 Z.
                If JLoadVib(i, k) > 0 Then NLvib = NLvib + 1
            Next
        Next
        NvibTime = 0
        ' With no loaded component, any rows left in grid 2 are ignored and no time history is
        ' kept.
        If NLvib > 0 Then NvibTime = NRow(DataGridView2)
        ReDim FLvibTime(NvibTime, NLvib)
        For i = 1 To NvibTime
            For k = 1 To NLvib
                ' Column k−1 of grid 2 is read as the k-th loaded component, in the order
                ' VibColumns set up.
                FLvibTime(i, k) = Cv(DataGridView2, i, k - 1)
            Next
        Next
        Ndamp = NRow(DataGridView3)
        ReDim KPdamp(Ndamp, 2), DataDamp(Ndamp, 4)
        For i = 1 To Ndamp
            KPdamp(i, 1) = Cv(DataGridView3, i, 0)
            KPdamp(i, 2) = Cv(DataGridView3, i, 1)
            For k = 1 To 4
                ' Grid columns 2 to 5 (X, Y, Z and damping coefficient) go to DataDamp 1 to 4,
                ' after the two node numbers.
                DataDamp(i, k) = Cv(DataGridView3, i, k + 1)
            Next
        Next
        Norder = NRow(DataGridView4)
        ReDim RMmatrix(Norder), Cmatrix(Norder)
        For i = 1 To Norder
            RMmatrix(i) = Cv(DataGridView4, i, 0)
            Cmatrix(i) = Cv(DataGridView4, i, 1)
        Next
        ' Marks unsaved edits. Cancel closes without touching this or any shared value.
        KdataChange = 1
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    '加振節点の表が変わったら時刻歴の列を載荷成分（1 の付いた成分）に合わせる
    Private Sub DataGridView1_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGridView1.CellValueChanged, DataGridView1.RowsRemoved
        Call VibColumns()
    End Sub

    ''' <summary>
    ''' Walks grid 1 row by row and component by component, making one grid 2 column per value above
    ''' 0 and titling it with the node number and component heading. Surplus columns are then
    ''' removed. Columns are matched by position, not by component, so cell values stay in their
    ''' column when the headings shift.
    ''' </summary>
    Private Sub VibColumns()
        Dim i, k, n As Integer
        n = 0
        For i = 1 To NRow(DataGridView1)
            For k = 1 To 6
                If Cv(DataGridView1, i, k) > 0 Then
                    n = n + 1
                    ' Splitting an empty heading string yields one empty element, so exactly one
                    ' untitled column is added.
                    If n > DataGridView2.Columns.Count Then Call AddCols(DataGridView2, "")
                    DataGridView2.Columns(n - 1).HeaderText = "節点" & DataGridView1(0, i - 1).Value & " " & DataGridView1.Columns(k).HeaderText
                End If
            Next
        Next
        ' When no component is loaded, n is 0 and every column is removed.
        Do While DataGridView2.Columns.Count > n
            DataGridView2.Columns.RemoveAt(n)
        Loop
    End Sub

    '見出しをコンマで区切って列を加える（並べ替えなし）
    Private Sub AddCols(ByVal g As DataGridView, ByVal h As String)
        ' Columns are made unsortable so the row order, which is the index order read back on OK,
        ' cannot be changed by clicking a header.
        For Each s As String In h.Split(",")
            Dim c As DataGridViewColumn = g.Columns(g.Columns.Add("", s))
            c.SortMode = DataGridViewColumnSortMode.NotSortable
            c.Width = 72
        Next
    End Sub

    ''' <summary>
    ''' Writes the values into consecutive cells starting at column 0, formatted by AnalDat6.Sv. The
    ''' grid needs at least as many columns as values.
    ''' </summary>
    Private Sub AddRow(ByVal g As DataGridView, ByVal ParamArray v() As Single)
        Dim i As Integer = g.Rows.Add()
        For k As Integer = 0 To v.Length - 1
            g(k, i).Value = AnalDat6.Sv(v(k))
        Next
    End Sub

    '入力された行の数（最後の新しい行は除く）
    Private Function NRow(ByVal g As DataGridView) As Integer
        NRow = 0
        For Each r As DataGridViewRow In g.Rows
            ' The placeholder row shown for user additions is skipped.
            If Not r.IsNewRow Then NRow = NRow + 1
        Next
    End Function

    '構造だけ読んで質量・減衰がまだ無いときは 0
    Private Function Av(ByVal a() As Single, ByVal i As Integer) As Single
        ' The UBound test also covers an array shorter than the requested index, not only a
        ' missing one.
        If a Is Nothing OrElse i > UBound(a) Then Return 0
        Return a(i)
    End Function

    'i 行目（1 から）、k 列目（0 から）の値
    Private Function Cv(ByVal g As DataGridView, ByVal i As Integer, ByVal k As Integer) As Single
        ' Grid rows are 0-based, so 1-based row i is row i−1. Concatenating with "" turns a
        ' Nothing cell into a string for Val, so a blank cell reads as 0 instead of throwing.
        Return Val("" & g(k, i - 1).Value)
    End Function

End Class
