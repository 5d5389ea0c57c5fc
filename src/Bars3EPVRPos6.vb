''' <summary>
''' Draws the structure deformed by Tdisp over its undeformed gray shape. The scale can be typed in
''' and is kept across redraws. DispScale and DispDraw are shared so the animation can draw each
''' frame the same way.
''' </summary>
Public Class Bars3EPVRPos6

    ''' <summary>
    ''' ScaleD is 0 until loading sets it, which keeps early resizes from drawing.
    ''' </summary>
    Dim ScaleD As Single

    '最大変位 dmax を構造の大きさ（X、Y、Z 方向の幅の最大）の 1/10 に描く倍率
    Public Shared Function DispScale(ByVal dmax As Single) As Single
        Dim b As Single = 0
        For k As Integer = 1 To 3
            b = Math.Max(b, AxisMax(k) - AxisMin(k))
        Next
        ' The widest extent of AxisMin–AxisMax over the three axes sets the size. With an extent
        ' of 10 and dmax = 0.02, the scale is 50, so the largest move draws as 1. A zero or
        ' negative dmax gives 1.
        If dmax > 0 Then Return 0.1 * b / dmax
        Return 1
    End Function

    '変位図：変形前を灰色で、変位 Tdisp × sc を加えた形を部材の色で（アニメーションも使う）
    Public Shared Sub DispDraw(ByVal pb As PictureBox, ByVal sc As Single)
        Dim px(0), py(0) As Single
        Dim g As Graphics = Bars3VRDraw.PictureNew(pb)
        Call Bars3VRDraw.StructDraw(g, 0, Color.Gray, 1, px, py)
        ' Color.Empty lets StructDraw pick material or single colors. With sc at or below 0 the
        ' second pass redraws the undeformed shape, since displacement is added only for du > 0.
        Call Bars3VRDraw.StructDraw(g, sc, Color.Empty, 0, px, py)
        g.Dispose()
    End Sub

    Private Sub Bars3EPVRPos6_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, n As Integer, d, dmax As Single
        n = 0 : dmax = 0
        For i = 1 To Npoint
            ' Only the three translations count toward the largest displacement.
            d = Math.Sqrt(Tdisp(i, 1) ^ 2 + Tdisp(i, 2) ^ 2 + Tdisp(i, 3) ^ 2)
            If d > dmax Then dmax = d : n = i
        Next
        ScaleD = DispScale(dmax)
        Label1.Text = "時間" & Str(TimeNew) & "（ステップ" & Str(Kstep) & "）　最大変位" & Str(dmax) & "（節点" & Str(n) & "）"
        TextBox1.Text = LTrim(Str(ScaleD))
        Call DispDraw(PictureBox1, ScaleD)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ScaleD = Val(TextBox1.Text)
        Call DispDraw(PictureBox1, ScaleD)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize
        ' A typed scale of 0 or below also stops redrawing on resize.
        If ScaleD > 0 Then Call DispDraw(PictureBox1, ScaleD)
    End Sub

End Class
