Public Class MaterialTests
    Private Function MatFile(ByVal io As Integer, ByVal f As String) As Bars3EPMDat6
        Fmat = f : InOut = io
        Dim m As New Bars3EPMDat6
        m.Show()
        WithMsgBox(Sub() m.Button1.PerformClick())
        Return m
    End Function

    ' Read the sample, save it over itself (backup kept), read it back: the same materials and curves
    <Fact>
    Public Sub SaveThenReadBack()
        Dim d As String = NewDir()
        Dim f As String = Path.Combine(d, "steel.dat")
        Dim org As String = File.ReadAllText(f)
        Assert.Contains("2", MatFile(0, f).Label2.Text)
        Assert.Equal(f, UFileC(1))
        Dim dm(,) As Single = DataMat, ro() As Single = RouMat, nd() As Integer = NMdiv, sg(,) As Single = SigmaMat, ep(,) As Single = EpsMat
        KdataBackup = 1 : KdataChange = 1
        MatFile(1, f).Close()
        Assert.Equal(0, KdataChange)
        Assert.Equal(org, File.ReadAllText(Path.Combine(d, "steel.bak")))
        DataMat = Nothing
        MatFile(0, f).Close()
        Assert.Equal(dm, DataMat) : Assert.Equal(ro, RouMat) : Assert.Equal(nd, NMdiv)
        Assert.Equal(sg, SigmaMat) : Assert.Equal(ep, EpsMat)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub BadFileKeepsMaterials()
        Dim d As String = NewDir()
        MatFile(0, Path.Combine(d, "steel.dat")).Close()
        Dim dm(,) As Single = DataMat
        File.WriteAllText(Path.Combine(d, "bad.dat"), "2" & vbLf & "1, 2" & vbLf)
        MatFile(0, Path.Combine(d, "bad.dat")).Close()
        Assert.Equal("ファイルエラー:材料データファイルを読み込めません！", Messages(0))
        Assert.Same(dm, DataMat) : Assert.Equal(2, Nmat)
    End Sub

    ' Edit material 1 and add a point, add material 3 with two points: OK stores all; Cancel stores nothing
    <Fact>
    Public Sub EditAddAndCancel()
        Dim d As String = NewDir()
        MatFileInputU(Path.Combine(d, "steel.dat"))
        Dim m As New Bars3EPMDat1
        m.Show()
        m.DataGridView1.Rows(0).Cells(1).Value = "2.1E+08"
        m.DataGridView2.Rows.Add("500000", "0.5")
        m.Button3.PerformClick()
        m.DataGridView1.Rows(3).Cells(1).Value = "0.005"
        m.DataGridView1.Rows(14).Cells(1).Value = "2.7"
        m.DataGridView2.Rows.Add("100000", "0.001")
        m.DataGridView2.Rows.Add("150000", "0.05")
        m.Button1.PerformClick()
        Assert.Equal(3, Nmat) : Assert.Equal(1, KdataChange)
        Assert.Equal(210000000.0!, DataMat(1, 1)) : Assert.Equal(0.3!, DataMat(1, 2))
        Assert.Equal({0, 4, 3, 2}, NMdiv) : Assert.Equal(500000.0!, SigmaMat(1, 4)) : Assert.Equal(0.5!, EpsMat(1, 4))
        Assert.Equal(0.005!, DataMat(3, 4)) : Assert.Equal(2.7!, RouMat(3)) : Assert.Equal(0.05!, EpsMat(3, 2))
        KdataChange = 0
        Dim dm(,) As Single = DataMat
        m = New Bars3EPMDat1
        m.Show()
        m.DataGridView1.Rows(0).Cells(1).Value = "1"
        m.Button3.PerformClick()
        m.Button2.PerformClick()
        Assert.Same(dm, DataMat) : Assert.Equal(210000000.0!, DataMat(1, 1)) : Assert.Equal(3, Nmat) : Assert.Equal(0, KdataChange)
    End Sub
End Class
