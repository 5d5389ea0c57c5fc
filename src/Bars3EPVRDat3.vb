''' <summary>
''' Builds the lumped mass of every unconstrained degree of freedom from the structure and material
''' data in the shared variables, and stores it as RMmatrix with its count Norder, listing each
''' value by number, node and component. Loading the form only shows the file names. The click
''' handler checks the data, sums each element's contributions per node and component, drops the
''' restrained components and numbers the rest node by node.
''' </summary>
Public Class Bars3EPVRDat3

    Private Sub Bars3EPVRDat3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Text = "［Bars3Dファイル］" & Fstruct & Cr & "［材料ファイル］" & Fmat
    End Sub

    '非拘束自由度ごとの質量（集中質量と、剛節点の回転には部材両端の回転慣性の対角項）
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i, k, m, n, g As Integer
        ' Nothing shared is changed until both checks pass.
        If Fstruct = "" Or Npoint = 0 Or Nelem = 0 Then
            MsgBox("構造ファイルが読み込まれていません！", , "データエラー")
            Exit Sub
        End If
        For m = 1 To Nelem
            ' Each element's material number must index into RouMat, or the calculation stops with
            ' a message.
            If RouMat Is Nothing OrElse NumMat(m) > UBound(RouMat) Then
                MsgBox("材料データが読み込まれていません！", , "データエラー")
                Exit Sub
            End If
        Next
        If Ntype = 3 Then
            ' For Ntype 3, the number of components per node comes from NvarPD, reallocated here
            ' and passed through NvarPDSet before the numbering below.
            ReDim LrD(Npoint), NvarPD(Npoint)
            Call NvarPDSet()
        End If
        Dim am(Npoint, 6), d(3), L, w, tb, tt As Single
        For m = 1 To Nelem
            k = NumMat(m)
            d(1) = Xdata(NNelem(m, 2)) - Xdata(NNelem(m, 1))
            d(2) = Ydata(NNelem(m, 2)) - Ydata(NNelem(m, 1))
            d(3) = Zdata(NNelem(m, 2)) - Zdata(NNelem(m, 1))
            L = Math.Sqrt(d(1) * d(1) + d(2) * d(2) + d(3) * d(3))
            ' w is the element total RouMat·DataMat(k,4)·L, and half of it goes to the X, Y and Z
            ' of each end node.
            w = RouMat(k) * DataMat(k, 4) * L
            '曲げ L²・Am/105（部材軸に直交する２軸）、ねじり Am・(H1+H2)/A/3（部材軸）
            tb = L * L * w / 105
            tt = w * (DataMat(k, 5) + DataMat(k, 6)) / DataMat(k, 4) / 3
            For i = 1 To 2
                n = NNelem(m, i)
                For g = 1 To 3
                    am(n, g) = am(n, g) + 0.5 * w
                    ' Rotational terms are added only for Ntype 2, or for Ntype 3 elements whose
                    ' KindElem is above 1; other elements add translations only.
                    If Ntype = 2 Or (Ntype = 3 And KindElem(m) > 1) Then
                        ' The squared direction cosine c = d(g)/L splits each rotation between
                        ' torsion and bending. A member along X adds tt to θX and tb to θY and θZ;
                        ' one at 45° in the XY plane adds tb/2 + tt/2 to θX and θY and tb to θZ.
                        am(n, g + 3) = am(n, g + 3) + tb * (1 - (d(g) / L) ^ 2) + tt * (d(g) / L) ^ 2
                    End If
                Next
            Next
        Next
        '拘束成分を除き、節点順・成分順に並べる
        Dim jr(Npoint, 6) As Integer
        ' A nonzero jr entry marks a restrained component; nodes absent from Nrest stay 0 and are
        ' fully free.
        For i = 1 To Nbound
            For g = 1 To 6
                jr(Nrest(i), g) = Jdirect(i, g)
            Next
        Next
        Dim s() As String = {"", "X", "Y", "Z", "θX", "θY", "θZ"}
        Dim rm(6 * Npoint) As Single
        k = 0
        ListBox1.Items.Clear()
        ListBox1.Items.Add("番号  節点  成分  質量")
        For n = 1 To Npoint
            ' Each node has 3 components for Ntype 1, 6 for Ntype 2, and NvarPD(n) for any other
            ' type.
            For g = 1 To If(Ntype = 1, 3, If(Ntype = 2, 6, NvarPD(n)))
                If jr(n, g) = 0 Then
                    k = k + 1
                    rm(k) = am(n, g)
                    ListBox1.Items.Add(Str(k).PadLeft(4) & Str(n).PadLeft(6) & "  " & s(g).PadRight(4) & Str(rm(k)))
                End If
            Next
        Next
        ' Trimmed so UBound(RMmatrix) equals Norder with index 0 unused, the layout the
        ' analysis-data form reads row by row.
        ReDim Preserve rm(k)
        RMmatrix = rm
        ' Cmatrix is reallocated, and so emptied, only when the count changes; with an unchanged
        ' count the existing damping values stay.
        If Cmatrix Is Nothing OrElse UBound(Cmatrix) <> k Then ReDim Cmatrix(k)
        Norder = k
        Label2.Text = "［Bars3Dファイル］" & Fstruct & Cr & "非拘束自由度数 Norder =" & Str(Norder)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
