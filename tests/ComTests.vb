' The shared module Bars3EPVRCom as the program calls it.
Public Class ComTests
    <Fact>
    Public Sub ReadersTakeTheSampleFiles()
        Dim d As String = NewDir()
        Dfile2InputU(Path.Combine(d, "mixed.dat"))
        Assert.Equal({3, 6, 5, 5, 2, 3, 2, 1}, {Ntype, Ndim, Npoint, Nelem, Nmat, Nbound, Nspring, Nforce})
        Assert.Equal(4.0!, Xdata(3))
        Assert.Equal(2, KindElem(1))
        Assert.Equal(-50.0!, Force(1, 3))
        Assert.Equal(1.0!, RateSigma)
        ' nodes 1 to 4 carry 6, node 5 (truss only) 3; 1 and 4 fixed, 5 free in X only
        Assert.Equal(13, Norder)
        DfileInputU(Path.Combine(d, "frameVR.dat"))
        Assert.Equal(Path.Combine(d, "frame.dat"), Fstruct)
        Assert.Equal({1, 0, 1, 0, 1, 1, 10}, {KindVEqua, KindDamp, KindSLoad, KindDPL, NPvib, NLvib, Nstep})
        Assert.Equal(100, NvibTime)
        Assert.Equal(12, Norder)
        Assert.Equal(0.001!, DTime)
        MatFileInputU(Path.Combine(d, "steel.dat"))
        Assert.Equal(2, Nmat)
        Assert.Equal(0.002!, DataMat(2, 4))
        Assert.Equal(3, NMdiv(1))
        Assert.Equal(300000.0!, SigmaMat(1, 2))
        ' a file that cannot be read throws and leaves the data held before
        File.WriteAllText(Path.Combine(d, "bad.dat"), "2" & vbLf & "1, 2" & vbLf)
        Assert.ThrowsAny(Of Exception)(Sub() MatFileInputU(Path.Combine(d, "bad.dat")))
        Assert.Equal(300000.0!, SigmaMat(1, 2))
    End Sub

    <Fact>
    Public Sub RecentListPutsTheNewNameFirstMovesARepeatUpAndKeepsSix()
        NewDir()
        For i As Integer = 1 To 6
            UFileB(i) = ""
        Next
        For Each f As String In {"a", "b", "c", "d", "e", "f", "g", "d"}
            UseFileBOut(f)
        Next
        Assert.Equal({"d", "g", "f", "e", "c", "b"}, UFileB.Skip(1))
        Assert.Equal(1, KnewUFileB)
        UFileB(1) = "x"
        UseFileBIn()
        Assert.Equal("d", UFileB(1))
    End Sub

    <Fact>
    Public Sub FileNameDropsOnlyTheExtension()
        Dim f As String = ""
        FileName("/a/b.c/frame.dat", f)
        Assert.Equal("/a/b.c/frame", f)
        FileName("/a/b.c/frame", f)
        Assert.Equal("/a/b.c/frame", f)
    End Sub

    <Fact>
    Public Sub VCosCalcGivesAUnitLocalYAtRightAnglesToEachMember()
        ' members 1-2 vertical, 1-3 sloping with a roll of 30 degrees, 2-3 sloping down
        Npoint = 3 : Nelem = 3
        NNelem = New Integer(3, 2) {}
        NNelem(1, 1) = 1 : NNelem(1, 2) = 2 : NNelem(2, 1) = 1 : NNelem(2, 2) = 3 : NNelem(3, 1) = 2 : NNelem(3, 2) = 3
        Xdata = {0, 0, 0, 3} : Ydata = {0, 0, 0, 4} : Zdata = {0, 0, 3, 1}
        AngleYBar = {0, 0, 30, 0}
        ReDim CosYBar(3, 3)
        Dim kh As Integer
        VCosCalc(kh)
        Assert.Equal(0, kh)
        For ie As Integer = 1 To 3
            Dim n1 As Integer = NNelem(ie, 1), n2 As Integer = NNelem(ie, 2)
            Dim dx() As Single = {Xdata(n2) - Xdata(n1), Ydata(n2) - Ydata(n1), Zdata(n2) - Zdata(n1)}
            Dim dot As Single = 0, len As Single = 0
            For k As Integer = 1 To 3
                dot += CosYBar(ie, k) * dx(k - 1) : len += CosYBar(ie, k) ^ 2
            Next
            Assert.Equal(1.0, len, 5)
            Assert.Equal(0.0, dot, 5)
        Next
        ' the vertical member 1-2 without roll: local y along global X
        Assert.Equal(1.0!, CosYBar(1, 1), 5)
        Xdata(2) = 0 : Ydata(2) = 0 : Zdata(2) = 0
        VCosCalc(kh)
        Assert.Equal(1, kh)
    End Sub

    <Fact>
    Public Sub NvarPDSetGivesBeamNodesSixAndFirstEquations()
        Npoint = 4 : Nelem = 2
        NNelem = New Integer(2, 2) {}
        NNelem(1, 1) = 1 : NNelem(1, 2) = 2 : NNelem(2, 1) = 3 : NNelem(2, 2) = 4
        KindElem = {0, 2, 1}
        ReDim LrD(4), NvarPD(4)
        NvarPDSet()
        Assert.Equal({6, 6, 3, 3}, NvarPD.Skip(1))
        Assert.Equal({1, 7, 13, 16}, LrD.Skip(1))
    End Sub

    <Fact>
    Public Sub RoundTreatRoundsToDecimalsOrToTens()
        Dim t As Single = 0.30000001!
        RoundTreat(1, 3, t)
        Assert.Equal(0.3!, t)
        t = 1234.4
        RoundTreat(0, 3, t)
        Assert.Equal(1200.0!, t)
    End Sub

    <Fact>
    Public Sub ResFileScanUReadsPastOneStep()
        Nbound = 1
        Dim s As String = "＜時間メッシュ番号、時間＞, 0, 0|＜振動外力データ＞|  なし|＜変位データ＞|h| 0, 1, 0|-|＊＊ 応力・軸力等の出力 ＊＊|h| 0, 1, 1, 0|" &
            "-|＊＊ 全節点の荷重出力 ＊＊|h| 0, 1, 0|-|＊＊ 拘束節点の反力 ＊＊|h| 0, 1, 0|-----|＜時間メッシュ番号、時間＞, 1, .1"
        Dim sr As New StreamReader(New MemoryStream(Text.Encoding.UTF8.GetBytes(s.Replace("|", vbLf))))
        sr.ReadLine()
        ResFileScanU(sr)
        Assert.Equal("-----", sr.ReadLine())
        Assert.Equal("＜時間メッシュ番号、時間＞, 1, .1", sr.ReadLine())
    End Sub
End Class
