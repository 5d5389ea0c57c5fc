''' <summary>
''' Draws the structure in an oblique projection into a fresh bitmap on a PictureBox, and through
''' its shared members serves the displacement, stress and animation drawings of the other forms.
''' PictureNew replaces the box's image and returns a Graphics the caller disposes. StructDraw then
''' fits the AxisMin–AxisMax box to the picture, optionally adds scaled Tdisp, draws each element
''' flagged in KdrawElem and returns the node positions. As its own form it draws the undeformed
''' structure with node numbers on load and on every resize.
''' </summary>
Public Class Bars3VRDraw

    '材料別色分け（MultiColor > 0）の色と、一色のときの色
    Public Shared ReadOnly MatColor() As Color = {Color.Red, Color.Green, Color.Magenta, Color.DarkOrange, Color.DarkCyan, Color.Brown}
    Public Shared ReadOnly OneColor As Color = Color.Blue

    'PictureBox の大きさの白い図を作り、その Graphics を返す
    Public Shared Function PictureNew(ByVal pb As PictureBox) As Graphics
        ' At least 1×1, since a Bitmap cannot be zero-sized when the box has no area.
        Dim bmp As New Bitmap(Math.Max(pb.Width, 1), Math.Max(pb.Height, 1))
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(Color.White)
        ' The previous image is released before it is replaced.
        If pb.Image IsNot Nothing Then pb.Image.Dispose()
        pb.Image = bmp
        Return g
    End Function

    '構造の作画（変位図・応力図・アニメーションも使う）。斜投影（Y 軸は 30 度の向きに 1/2 の長さ）で
    'AxisMin～AxisMax の範囲を図の 8 割に合わせる。du > 0 なら変位 Tdisp × du を加えた形を描く。
    '部材の色は cl、cl が空なら MultiColor > 0 で材料別、それ以外は一色。knum > 0 で節点番号も描く。
    '節点の図上の座標を px、py に返す
    Public Shared Sub StructDraw(ByVal g As Graphics, ByVal du As Single, ByVal cl As Color, ByVal knum As Integer,
                                 ByRef px() As Single, ByRef py() As Single)
        Dim i, n1, n2 As Integer
        Dim c, s, x, y, z, xmin, xmax, ymin, ymax, f, w, h As Single
        w = g.VisibleClipBounds.Width : h = g.VisibleClipBounds.Height
        ' c ≈ 0.433 and s = 0.25: Y shifts the point right and up at half length along 30°.
        c = 0.5 * Math.Cos(Math.PI / 6) : s = 0.5 * Math.Sin(Math.PI / 6)
        ' c and s are positive, so the bounding box's low and high corners give the exact range of
        ' the projected coordinates.
        xmin = AxisMin(1) + c * AxisMin(2) : xmax = AxisMax(1) + c * AxisMax(2)
        ymin = AxisMin(3) + s * AxisMin(2) : ymax = AxisMax(3) + s * AxisMax(2)
        f = 0
        If xmax > xmin Then f = 0.8 * w / (xmax - xmin)
        ' The smaller fitting factor wins. A 500×400 picture with projected spans of 10 and 4
        ' gives 40 and 80, so f = 40. If both spans are 0, f is 1.
        If ymax > ymin AndAlso (f = 0 Or 0.8 * h / (ymax - ymin) < f) Then f = 0.8 * h / (ymax - ymin)
        If f = 0 Then f = 1
        ReDim px(Npoint), py(Npoint)
        For i = 1 To Npoint
            x = Xdata(i) : y = Ydata(i) : z = Zdata(i)
            If du > 0 Then
                x = x + du * Tdisp(i, 1) : y = y + du * Tdisp(i, 2) : z = z + du * Tdisp(i, 3)
            End If
            px(i) = w / 2 + f * (x + c * y - (xmin + xmax) / 2)
            ' The sign flips because screen y grows downward, so Z points up.
            py(i) = h / 2 - f * (z + s * y - (ymin + ymax) / 2)
        Next
        ' A non-empty cl is kept for every element; an empty one is replaced per element below.
        Dim pn As New Pen(cl, 2)
        For i = 1 To Nelem
            If KdrawElem(i) > 0 Then
                If cl.IsEmpty And MultiColor > 0 Then
                    ' Colors cycle every six materials: material 1 and material 7 are both red.
                    pn.Color = MatColor((NumMat(i) - 1) Mod MatColor.Length)
                ElseIf cl.IsEmpty Then
                    pn.Color = OneColor
                End If
                n1 = NNelem(i, 1) : n2 = NNelem(i, 2)
                g.DrawLine(pn, px(n1), py(n1), px(n2), py(n2))
            End If
        Next
        pn.Dispose()
        If knum > 0 Then
            For i = 1 To Npoint
                g.DrawString(LTrim(Str(i)), SystemFonts.DefaultFont, Brushes.Black, px(i) + 2, py(i) + 2)
            Next
        End If
    End Sub

    Private Sub StructPicture()
        Dim px(0), py(0) As Single
        ' A resize can arrive before loading has checked for elements.
        If Nelem < 1 Then Exit Sub
        Dim g As Graphics = PictureNew(PictureBox1)
        Call StructDraw(g, 0, Color.Empty, 1, px, py)
        g.Dispose()
    End Sub

    Private Sub Bars3VRDraw_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Nelem < 1 Then
            MsgBox("構造データが読み込まれていません！", , "構造の作画")
            Me.Close()
            Exit Sub
        End If
        Me.Text = "構造の作画　" & Title
        Call StructPicture()
    End Sub

    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize
        Call StructPicture()
    End Sub

End Class
