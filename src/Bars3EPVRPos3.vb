''' <summary>
''' Shows one stress-like value at both ends of every element, read from the Fy2 work file, as lines
''' drawn off the members on a gray picture of the structure. Loading reads the values into Vend,
''' keeps the signed value with the largest magnitude for the scale and the caption, and then draws.
''' StressDraw is repeated on every resize, and it needs Vend filled first.
''' </summary>
Public Class Bars3EPVRPos3

    '部材両端の値（Pos5 の作業ファイル Fy2 から）
    Dim Vend(,) As Single
    ''' <summary>
    ''' Signed value of largest magnitude among all element ends; it sets the drawing scale.
    ''' </summary>
    Dim Vmax As Single

    Private Sub Bars3EPVRPos3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim vname() As String = {"", "σf max", "σf min", "σb max", "σb min", "σA max", "σA min", "τA max", "τp max", "σmises max"}
        ' The file has two heading lines, then 2·Nelem lines of element number, node number and
        ' value.
        Dim sr As New StreamReader(Fy2)
        Dim a() As String
        Dim i, ie, j, emax, nmax As Integer
        ReDim Vend(Nelem, 2)
        sr.ReadLine() : sr.ReadLine()
        Vmax = 0
        For i = 1 To 2 * Nelem
            a = sr.ReadLine().Split(",")
            ie = Val(a(0))
            j = 1
            ' The end index is 1 when the node is the element's first node, otherwise 2.
            If Val(a(1)) <> NNelem(ie, 1) Then j = 2
            Vend(ie, j) = Val(a(2))
            ' The first line seeds Vmax, emax and nmax, so the caption names an element even when
            ' every value is 0.
            If i = 1 Or Math.Abs(Vend(ie, j)) > Math.Abs(Vmax) Then
                Vmax = Vend(ie, j) : emax = ie : nmax = Val(a(1))
            End If
        Next
        sr.Close()
        Label1.Text = vname(Kvalue) & "　時間" & Str(TimeNew) & "（ステップ" & Str(Kstep) & "）"
        Label2.Text = "絶対値最大" & Str(Vmax) & "（要素" & Str(emax) & "、節点" & Str(nmax) & "）　●：降伏した部材"
        Call StressDraw()
    End Sub

    '部材を灰色で描き、両端の値に比例して部材から離した線（正は赤、負は青）と値、降伏した部材の端に●
    Private Sub StressDraw()
        Dim px(0), py(0) As Single
        Dim ie, j, n As Integer, dx, dy, d, f, qx(2), qy(2) As Single
        ' A resize can arrive before loading has filled Vend.
        If Vend Is Nothing Then Exit Sub
        Dim g As Graphics = Bars3VRDraw.PictureNew(PictureBox1)
        Call Bars3VRDraw.StructDraw(g, 0, Color.Gray, 1, px, py)
        f = 0
        If Vmax <> 0 Then f = 0.08 * Math.Min(PictureBox1.Width, PictureBox1.Height) / Math.Abs(Vmax)
        For ie = 1 To Nelem
            dx = px(NNelem(ie, 2)) - px(NNelem(ie, 1)) : dy = py(NNelem(ie, 2)) - py(NNelem(ie, 1))
            d = Math.Sqrt(dx * dx + dy * dy)
            ' An element whose two ends project onto the same point has no on-screen direction, so
            ' it is skipped.
            If d = 0 Then Continue For
            For j = 1 To 2
                n = NNelem(ie, j)
                ' (−dy, dx)/d is the unit normal of the drawn member, so positive and negative
                ' values stand off on opposite sides.
                qx(j) = px(n) - dy / d * f * Vend(ie, j) : qy(j) = py(n) + dx / d * f * Vend(ie, j)
                Dim pn As Pen = If(Vend(ie, j) < 0, Pens.Blue, Pens.Red)
                g.DrawLine(pn, px(n), py(n), qx(j), qy(j))
                g.DrawString(LTrim(Str(Bars3EPVRPost.SigRound(Vend(ie, j), 4))), SystemFonts.DefaultFont, Brushes.Black, qx(j), qy(j))
                If KindMises(ie) > 0 Then
                    ' 3 − 2j is +1 at the first end and −1 at the second, placing a 10-pixel dot
                    ' 15% of the drawn length in from each end.
                    g.FillEllipse(Brushes.DarkOrange, px(n) + 0.15! * (3 - 2 * j) * dx - 5, py(n) + 0.15! * (3 - 2 * j) * dy - 5, 10, 10)
                End If
            Next
            ' The tips are joined, colored by the sign of the two ends' sum.
            g.DrawLine(If(Vend(ie, 1) + Vend(ie, 2) < 0, Pens.Blue, Pens.Red), qx(1), qy(1), qx(2), qy(2))
        Next
        g.Dispose()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize
        Call StressDraw()
    End Sub

End Class
