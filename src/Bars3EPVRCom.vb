''' <summary>
''' 共有データと共通ルーチン：メニューと各フォームが使う変数（配列は 1 から、読み込む側が ReDim）、
''' データファイルの読み込み、オプション・最近使用したファイル・前回計算ファイルの保存、方向余弦の計算。
''' </summary>
Public Module Bars3EPVRCom

    'ファイル名・文字列
    Public Fm, Fy, Fy2, Fmat, Fstruct, DirOpen, Title, Cr, CalcRes As String
    ''' <summary>
    ''' Recent-file lists for structure (A), analysis data (B) and material (C) files. Only slots 1
    ''' to 6 are used, with slot 1 the newest, as kept by UseFileSet; index 0 is never read or
    ''' written.
    ''' </summary>
    Public UFileA(6), UFileB(6), UFileC(6) As String
    'メニュー・フォームの状態
    Public InOut, KindPost, Kvalue, Kstep, KfileOK, KdataBackup, MultiColor, KdataChange As Integer
    ''' <summary>
    ''' UseFileAOut, UseFileBOut and UseFileCOut each set the matching KnewUFile flag to 1 after
    ''' saving their list; nothing in this module resets them.
    ''' </summary>
    Public KnewUFileA, KnewUFileB, KnewUFileC, Mprop As Integer
    '構造データ
    Public Ntype, Ndim, Nvar, Npoint, Nelem, Nmat As Integer
    ''' <summary>
    ''' AngleYBar(i) is scaled by 0.017453294 (π/180) in VCosCalc, so it is read as degrees.
    ''' VCosCalc fills CosYBar(i, 1..3).
    ''' </summary>
    Public Xdata(), Ydata(), Zdata(), AngleYBar(), CosYBar(,) As Single
    ''' <summary>
    ''' NNelem(i, 1..2) holds the two end-node numbers of element i. A KindElem value above 1 gives
    ''' both end nodes six freedoms in NvarPDSet.
    ''' </summary>
    Public NNelem(,), NumMat(), KindElem() As Integer
    ''' <summary>
    ''' Nrest(i) is the node of boundary entry i. A Jdirect(i, k) above 0 marks freedom k as
    ''' restrained, and each such flag lowers Norder by one. Vdirect holds the six values read after
    ''' the flags.
    ''' </summary>
    Public Nbound, Nrest(), Jdirect(,) As Integer
    Public Vdirect(,) As Single
    Public Nspring, KPspring(,) As Integer
    Public Cspring(,), Fspring(,) As Single
    Public Nforce, KPforce() As Integer
    Public Force(,) As Single
    Public Nsurf, KEsurf() As Integer
    Public PnormYB(), PnormZB(), Ptang() As Single
    Public KindGrav As Integer
    Public GravMulti(3), RateSigma, RateTau As Single
    '材料データ
    Public DataMat(,), RouMat(), SigmaMat(,), EpsMat(,) As Single
    Public NMdiv() As Integer
    '解析データ
    Public KindVEqua, KindDamp, KindSLoad, KindDPL, KindLvib, NstepF, Nstep As Integer
    Public CoeffM, CoeffK, TimeMax, DTime As Single
    ''' <summary>
    ''' NLvib is the count of positive JLoadVib flags over all loaded points, and it sets the column
    ''' count of FLvibTime. Norder is derived by Dfile2Read but read directly by DfileRead, so
    ''' whichever file is read last sets it.
    ''' </summary>
    Public NPvib, KPvib(), JLoadVib(,), NLvib, NvibTime, Ndamp, KPdamp(,), Norder As Integer
    Public FLvibTime(,), DataDamp(,), RMmatrix(), Cmatrix() As Single
    '計算用作業配列
    Public Nall, Kcomp(), KRcomp(), NPrefer(), LrD(), NvarPD(), Nodemb(), Kdispmb(), KdrawElem() As Integer
    ''' <summary>
    ''' TransMat is rebuilt by TMatrixCos, and AxisMin and AxisMax are rebuilt by AxisCheck.
    ''' </summary>
    Public AxisMax(3), AxisMin(3), TransMat(4, 4), TimeNew As Single
    '後処理
    Public Tdisp(,) As Single
    Public KindMises() As Integer

    ''' <summary>
    ''' TimCal(0) sets this, and TimCal(1) measures from it. Being private, it is not among the
    ''' fields that ReadKeep snapshots.
    ''' </summary>
    Dim TimeStart As Date

    'ファイル名から拡張子を除く
    Public Sub FileName(ByVal fpath As String, ByRef fname As String)
        ' The extension is cut only when the last dot lies after the last "\" or "/". "C:\d\x.dat"
        ' gives "C:\d\x", while "C:\a.b\data" and a name with no dot stay unchanged.
        Dim k As Integer = InStrRev(fpath, ".")
        If k > InStrRev(fpath.Replace("\", "/"), "/") Then
            fname = Left(fpath, k - 1)
        Else
            fname = fpath
        End If
    End Sub

    '時刻（k=1 のときは開始からの経過時間も）
    Public Sub TimCal(ByVal k As Integer, ByRef s As String)
        Dim t As Date = Now
        ' Only k = 0 restarts the clock. Any k other than 0 or 1 just returns the current time.
        If k = 0 Then TimeStart = t
        s = t.ToString("HH:mm:ss")
        ' The elapsed time is truncated to whole seconds. Str puts a leading space before a
        ' non-negative number.
        If k = 1 Then s = s & "（経過" & Str(Int((t - TimeStart).TotalSeconds)) & "秒）"
    End Sub

    '保存されていない変更があれば続けるかを問う（いいえは 7）
    Public Sub DataStoreCheck(ByRef Chk As Integer)
        ' Chk stays 0 when nothing has changed. Otherwise it holds the MsgBox result: 6 for Yes or
        ' 7 for No.
        Chk = 0
        If KdataChange > 0 Then
            Chk = MsgBox("データが変更されていますが、保存なしでよいですか？", MsgBoxStyle.YesNo, "データ変更の警告")
        End If
    End Sub

    'オプションファイル
    Public Sub OptFileIn()
        ' With no option file, the current KdataBackup and MultiColor values are kept. The file
        ' holds one value per line, in the order OptFileOut writes them.
        If Not File.Exists(DirOpen & "\Bars3EPVROpt.dat") Then Exit Sub
        Dim sr As New StreamReader(DirOpen & "\Bars3EPVROpt.dat")
        KdataBackup = Val(sr.ReadLine())
        MultiColor = Val(sr.ReadLine())
        sr.Close()
    End Sub

    Public Sub OptFileOut()
        Dim sw As New StreamWriter(DirOpen & "\Bars3EPVROpt.dat")
        sw.WriteLine(Str(KdataBackup))
        sw.WriteLine(Str(MultiColor))
        sw.Close()
    End Sub

    '最近使用したファイル（A:構造、B:解析データ、C:材料）
    Public Sub UseFileAIn()
        ' Each list has its own fixed file name under DirOpen.
        Call UseFileGet(UFileA, "\Bars3EPVRUseA.dat")
    End Sub

    Public Sub UseFileBIn()
        Call UseFileGet(UFileB, "\Bars3EPVRUseB.dat")
    End Sub

    Public Sub UseFileCIn()
        Call UseFileGet(UFileC, "\Bars3EPVRUseC.dat")
    End Sub

    Public Sub UseFileAOut(ByVal f As String)
        Call UseFileSet(UFileA, f, "\Bars3EPVRUseA.dat")
        KnewUFileA = 1
    End Sub

    Public Sub UseFileBOut(ByVal f As String)
        Call UseFileSet(UFileB, f, "\Bars3EPVRUseB.dat")
        KnewUFileB = 1
    End Sub

    Public Sub UseFileCOut(ByVal f As String)
        Call UseFileSet(UFileC, f, "\Bars3EPVRUseC.dat")
        KnewUFileC = 1
    End Sub

    ''' <summary>
    ''' The array is passed ByVal, but as a reference type it is the caller's list that gets filled.
    ''' Lines missing at the end of the file become "", so all six slots always end up set once the
    ''' file exists.
    ''' </summary>
    Private Sub UseFileGet(ByVal u() As String, ByVal fn As String)
        If Not File.Exists(DirOpen & fn) Then Exit Sub
        Dim sr As New StreamReader(DirOpen & fn)
        For i As Integer = 1 To 6
            u(i) = sr.ReadLine()
            If u(i) Is Nothing Then u(i) = ""
        Next
        sr.Close()
    End Sub

    '新しい名前を先頭に、前の位置は除いて６個まで
    Private Sub UseFileSet(ByVal u() As String, ByVal f As String, ByVal fn As String)
        ' j finds the slot already holding f. If f is absent, j stays 6 and the oldest entry falls
        ' off.
        Dim i, j As Integer
        j = 6
        For i = 1 To 6
            If u(i) = f Then j = i : Exit For
        Next
        ' This shifts slots 1 to j-1 down by one, overwriting f's old slot, so no name appears
        ' twice. For example, [a,b,c,d,e,g] with f = c gives j = 3 and then [c,a,b,d,e,g].
        For i = j To 2 Step -1
            u(i) = u(i - 1)
        Next
        u(1) = f
        ' All six lines are written, empty ones included, so UseFileGet reads back the same six
        ' positions.
        Dim sw As New StreamWriter(DirOpen & fn)
        For i = 1 To 6
            sw.WriteLine(u(i))
        Next
        sw.Close()
    End Sub

    '前回計算のファイル名
    Public Sub TmpFileOut()
        ' The line order Fm, Fy, Fmat, Fstruct must match TmpFileIn. Fy2 is not stored.
        Dim sw As New StreamWriter(DirOpen & "\Bars3EPVRTmp.dat")
        sw.WriteLine(Fm)
        sw.WriteLine(Fy)
        sw.WriteLine(Fmat)
        sw.WriteLine(Fstruct)
        sw.Close()
    End Sub

    Public Sub TmpFileIn()
        If Not File.Exists(DirOpen & "\Bars3EPVRTmp.dat") Then Exit Sub
        ' Lines missing from a short file leave the later names as Nothing.
        Dim sr As New StreamReader(DirOpen & "\Bars3EPVRTmp.dat")
        Fm = sr.ReadLine()
        Fy = sr.ReadLine()
        Fmat = sr.ReadLine()
        Fstruct = sr.ReadLine()
        sr.Close()
    End Sub

    '空行を飛ばして１行読み、コンマで区切る
    Private Function Rd(ByVal sr As StreamReader) As String()
        Dim s As String
        ' Blank lines are skipped anywhere in the numeric data. End of file throws
        ' EndOfStreamException, which makes ReadKeep roll back the read.
        Do
            s = sr.ReadLine()
            If s Is Nothing Then Throw New EndOfStreamException()
        Loop While s.Trim() = ""
        ' Each field is trimmed, so "1, 2 ,3" gives {"1","2","3"}. A caller indexing past the
        ' fields present gets an exception, which also triggers the rollback.
        Dim a() As String = s.Split(",")
        For i As Integer = 0 To a.Length - 1
            a(i) = a(i).Trim()
        Next
        Return a
    End Function

    'ファイルを開いて body で読む。読めなければ全共有変数を読む前の値へ戻し、例外をそのまま返す
    Private Sub ReadKeep(ByVal fname As String, ByVal body As Action(Of StreamReader))
        ' The file is opened before the snapshot, so if it cannot be opened, no shared value has
        ' changed yet.
        Dim sr As New StreamReader(fname)
        ' GetFields returns the module's public shared fields. The snapshot holds the old array
        ' references, and the readers give arrays new storage with ReDim rather than writing into
        ' the old arrays, so the snapshotted arrays keep their old contents.
        Dim f() As Reflection.FieldInfo = GetType(Bars3EPVRCom).GetFields()
        Dim v(f.Length - 1) As Object
        Dim i As Integer
        For i = 0 To f.Length - 1
            v(i) = f(i).GetValue(Nothing)
        Next
        Try
            body(sr)
        Catch ex As Exception
            ' On any failure, every public field gets back its old value or array. The original
            ' exception is then rethrown, and Finally closes the reader on both paths.
            For i = 0 To f.Length - 1
                f(i).SetValue(Nothing, v(i))
            Next
            Throw
        Finally
            sr.Close()
        End Try
    End Sub

    '構造（Bars3D）ファイルの読み込み
    Public Sub Dfile2InputU(ByVal fname As String)
        Call ReadKeep(fname, AddressOf Dfile2Read)
    End Sub

    Private Sub Dfile2Read(ByVal sr As StreamReader)
        Dim a() As String
        Dim i, k As Integer
        ' The title line is read raw, so it may be blank and may contain commas.
        Title = sr.ReadLine()
        Ntype = CInt(Rd(sr)(0))
        ' Ntype 1 gives three freedoms per node and any other value gives six. For Ntype 3, NvarPD
        ' replaces Ndim further down.
        If Ntype = 1 Then Ndim = 3 Else Ndim = 6
        Npoint = CInt(Rd(sr)(0))
        ReDim Xdata(Npoint), Ydata(Npoint), Zdata(Npoint)
        For i = 1 To Npoint
            a = Rd(sr) : Xdata(i) = CSng(a(0)) : Ydata(i) = CSng(a(1)) : Zdata(i) = CSng(a(2))
        Next
        Nelem = CInt(Rd(sr)(0))
        ' KdrawElem is reallocated here as well, so it is all zeros until Elem3DPrep runs.
        ReDim NNelem(Nelem, 2), NumMat(Nelem), KindElem(Nelem), AngleYBar(Nelem), CosYBar(Nelem, 3), KdrawElem(Nelem)
        For i = 1 To Nelem
            a = Rd(sr) : NNelem(i, 1) = CInt(a(0)) : NNelem(i, 2) = CInt(a(1))
            NumMat(i) = CInt(a(2)) : KindElem(i) = CInt(a(3)) : AngleYBar(i) = CSng(a(4))
        Next
        Nmat = CInt(Rd(sr)(0))
        Nbound = CInt(Rd(sr)(0))
        ReDim Nrest(Nbound), Jdirect(Nbound, 6), Vdirect(Nbound, 6)
        For i = 1 To Nbound
            ' A boundary line has 13 fields: the node, six restraint flags, then six values.
            a = Rd(sr) : Nrest(i) = CInt(a(0))
            For k = 1 To 6
                Jdirect(i, k) = CInt(a(k)) : Vdirect(i, k) = CSng(a(k + 6))
            Next
        Next
        Nspring = CInt(Rd(sr)(0))
        ReDim KPspring(Nspring, 2), Cspring(Nspring, 3), Fspring(Nspring, 3)
        For i = 1 To Nspring
            ' A spring line has 8 fields: two integers, then three values for Cspring and three
            ' for Fspring.
            a = Rd(sr) : KPspring(i, 1) = CInt(a(0)) : KPspring(i, 2) = CInt(a(1))
            For k = 1 To 3
                Cspring(i, k) = CSng(a(k + 1)) : Fspring(i, k) = CSng(a(k + 4))
            Next
        Next
        Nforce = CInt(Rd(sr)(0))
        ReDim KPforce(Nforce), Force(Nforce, 6)
        For i = 1 To Nforce
            a = Rd(sr) : KPforce(i) = CInt(a(0))
            For k = 1 To 6
                Force(i, k) = CSng(a(k))
            Next
        Next
        Nsurf = CInt(Rd(sr)(0))
        ReDim KEsurf(Nsurf), PnormYB(Nsurf), PnormZB(Nsurf), Ptang(Nsurf)
        For i = 1 To Nsurf
            a = Rd(sr) : KEsurf(i) = CInt(a(0)) : PnormYB(i) = CSng(a(1)) : PnormZB(i) = CSng(a(2)) : Ptang(i) = CSng(a(3))
        Next
        ' KindGrav and the three gravity multipliers share one line.
        a = Rd(sr) : KindGrav = CInt(a(0))
        ReDim GravMulti(3)
        For k = 1 To 3
            GravMulti(k) = CSng(a(k))
        Next
        '応力の割増し率（無ければ 1）
        RateSigma = 1 : RateTau = 1
        ' The trailing line is read raw, so a missing or blank line keeps both rates at 1. If
        ' present, it must hold two fields.
        Dim s As String = sr.ReadLine()
        If s IsNot Nothing AndAlso s.Trim() <> "" Then
            a = s.Split(",") : RateSigma = CSng(a(0)) : RateTau = CSng(a(1))
        End If
        '非拘束の自由度数
        If Ntype = 3 Then
            ReDim LrD(Npoint), NvarPD(Npoint)
            Call NvarPDSet()
            Norder = LrD(Npoint) - 1 + NvarPD(Npoint)
        Else
            Norder = Ndim * Npoint
        End If
        For i = 1 To Nbound
            ' Only the node's own freedom count of flags is checked, so flags 4 to 6 are ignored
            ' at a 3-freedom node. For Ntype 1 with 4 nodes, one boundary flagged 1,1,1 gives 12 -
            ' 3 = 9.
            For k = 1 To If(Ntype = 3, NvarPD(Nrest(i)), Ndim)
                If Jdirect(i, k) > 0 Then Norder = Norder - 1
            Next
        Next
    End Sub

    '解析データファイル（…VR.dat）の読み込み
    Public Sub DfileInputU(ByVal fname As String)
        ' This runs only when the read succeeded, since ReadKeep rethrows.
        Call ReadKeep(fname, AddressOf DfileRead)
        '構造ファイル名にフォルダが無ければこのファイルと同じフォルダ
        If Fstruct <> "" AndAlso Not Path.IsPathRooted(Fstruct) Then Fstruct = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(fname)), Fstruct)
    End Sub

    Private Sub DfileRead(ByVal sr As StreamReader)
        Dim a() As String
        Dim i, k As Integer
        Title = sr.ReadLine()
        ' If the file ends here, Trim on Nothing throws, and ReadKeep restores all fields.
        Fstruct = sr.ReadLine().Trim()
        KindVEqua = CInt(Rd(sr)(0))
        KindDamp = CInt(Rd(sr)(0))
        CoeffM = CSng(Rd(sr)(0))
        CoeffK = CSng(Rd(sr)(0))
        KindSLoad = CInt(Rd(sr)(0))
        KindDPL = CInt(Rd(sr)(0))
        TimeMax = CSng(Rd(sr)(0))
        DTime = CSng(Rd(sr)(0))
        NstepF = CInt(Rd(sr)(0))
        Nstep = CInt(Rd(sr)(0))
        KindLvib = CInt(Rd(sr)(0))
        NPvib = CInt(Rd(sr)(0))
        ' For example, points flagged (1,0,0,0,0,0) and (1,1,0,0,0,0) give NLvib = 3, so each time
        ' row must supply at least 3 values.
        ReDim KPvib(NPvib), JLoadVib(NPvib, 6)
        NLvib = 0
        For i = 1 To NPvib
            a = Rd(sr) : KPvib(i) = CInt(a(0))
            For k = 1 To 6
                JLoadVib(i, k) = CInt(a(k))
                If JLoadVib(i, k) > 0 Then NLvib = NLvib + 1
            Next
        Next
        NvibTime = CInt(Rd(sr)(0))
        ReDim FLvibTime(NvibTime, NLvib)
        For i = 1 To NvibTime
            a = Rd(sr)
            For k = 1 To NLvib
                FLvibTime(i, k) = CSng(a(k - 1))
            Next
        Next
        Ndamp = CInt(Rd(sr)(0))
        ReDim KPdamp(Ndamp, 2), DataDamp(Ndamp, 4)
        For i = 1 To Ndamp
            ' A damper line has 6 fields: two integers, then four values.
            a = Rd(sr) : KPdamp(i, 1) = CInt(a(0)) : KPdamp(i, 2) = CInt(a(1))
            For k = 1 To 4
                DataDamp(i, k) = CSng(a(k + 1))
            Next
        Next
        ' Each of the Norder lines supplies one RMmatrix value and one Cmatrix value.
        Norder = CInt(Rd(sr)(0))
        ReDim RMmatrix(Norder), Cmatrix(Norder)
        For i = 1 To Norder
            a = Rd(sr) : RMmatrix(i) = CSng(a(0)) : Cmatrix(i) = CSng(a(1))
        Next
    End Sub

    '材料データファイルの読み込み
    Public Sub MatFileInputU(ByVal fname As String)
        Call ReadKeep(fname, AddressOf MatFileRead)
    End Sub

    Private Sub MatFileRead(ByVal sr As StreamReader)
        Dim a() As String
        Dim i, k As Integer
        Nmat = CInt(Rd(sr)(0))
        ReDim DataMat(Nmat, 14), RouMat(Nmat), NMdiv(Nmat), SigmaMat(Nmat, 0), EpsMat(Nmat, 0)
        For i = 1 To Nmat
            ' Each material uses 14 values on one line, then a line with RouMat and the point
            ' count NMdiv, then NMdiv lines of SigmaMat and EpsMat pairs.
            a = Rd(sr)
            For k = 1 To 14
                DataMat(i, k) = CSng(a(k - 1))
            Next
            a = Rd(sr) : RouMat(i) = CSng(a(0)) : NMdiv(i) = CInt(a(1))
            ' ReDim Preserve may widen only the last dimension, which keeps earlier rows. Counts
            ' of 3 and then 5 widen it from 3 to 5, and a smaller later count leaves the width
            ' unchanged.
            If NMdiv(i) > UBound(SigmaMat, 2) Then ReDim Preserve SigmaMat(Nmat, NMdiv(i)), EpsMat(Nmat, NMdiv(i))
            For k = 1 To NMdiv(i)
                a = Rd(sr) : SigmaMat(i, k) = CSng(a(0)) : EpsMat(i, k) = CSng(a(1))
            Next
        Next
    End Sub

    '部材の局所 y 軸の方向余弦（変形前）
    Public Sub VCosCalc(ByRef kh As Integer)
        Dim ie, i As Integer, d(3), alpha, beta, gamma As Single
        ' kh ends as 1 if any element has coincident end nodes. Such elements are skipped, and
        ' their CosYBar rows keep their previous values.
        kh = 0
        For ie = 1 To Nelem
            For i = 1 To 3
                ' d is the vector from end node 1 to end node 2.
                d(i) = AxisOf(i, NNelem(ie, 2)) - AxisOf(i, NNelem(ie, 1))
            Next
            If d(1) = 0 And d(2) = 0 And d(3) = 0 Then kh = 1 : Continue For
            gamma = -AngleYBar(ie) * 0.017453294!
            ' The direction is turned so that d(3) is not negative, and the sign of gamma flips
            ' with it.
            If d(3) < 0 Then
                gamma = -gamma
                For i = 1 To 3 : d(i) = -d(i) : Next
            End If
            If d(1) = 0 And d(2) = 0 Then
                ' A member along Z gets fixed angles: beta = 1.570796 and alpha = 0.
                beta = 1.570796! : alpha = 0
            Else
                ' beta is minus the member's elevation above the XY plane and alpha is its
                ' azimuth. For d = (1,0,1), beta = -π/4 and alpha = 0.
                beta = -Math.Atan2(d(3), Math.Sqrt(d(1) * d(1) + d(2) * d(2)))
                alpha = Math.Atan2(d(2), d(1))
            End If
            Call TMatrixCos(gamma, beta, alpha)
            For i = 1 To 3
                ' TransMat(1..3, 4) is zero after TMatrixCos, so this stores the rotation's third
                ' column.
                CosYBar(ie, i) = TransMat(i, 3) + TransMat(i, 4)
            Next
        Next
    End Sub

    ''' <summary>
    ''' k = 1 selects X and k = 2 selects Y; any other k selects Z.
    ''' </summary>
    Private Function AxisOf(ByVal k As Integer, ByVal n As Integer) As Single
        Select Case k
            Case 1 : Return Xdata(n)
            Case 2 : Return Ydata(n)
            Case Else : Return Zdata(n)
        End Select
    End Function

    '部材軸の回転マトリックス Rz(alpha)・Ry(beta)・Rx(gamma)（第４列は移動量 0）
    Public Sub TMatrixCos(ByVal gamma As Single, ByVal beta As Single, ByVal alpha As Single)
        Dim ca As Single = Math.Cos(alpha), sa As Single = Math.Sin(alpha)
        Dim cb As Single = Math.Cos(beta), sb As Single = Math.Sin(beta)
        Dim cg As Single = Math.Cos(gamma), sg As Single = Math.Sin(gamma)
        ' ReDim clears the matrix, so row and column 4 are zero except (4,4) = 1.
        ReDim TransMat(4, 4)
        ' The entries are the product Rz(alpha)·Ry(beta)·Rx(gamma). Column k is the image of unit
        ' axis k.
        TransMat(1, 1) = ca * cb : TransMat(1, 2) = -sa * cg + ca * sb * sg : TransMat(1, 3) = sa * sg + ca * sb * cg
        TransMat(2, 1) = sa * cb : TransMat(2, 2) = ca * cg + sa * sb * sg : TransMat(2, 3) = -ca * sg + sa * sb * cg
        TransMat(3, 1) = -sb : TransMat(3, 2) = cb * sg : TransMat(3, 3) = cb * cg
        TransMat(4, 4) = 1
    End Sub

    '混合構造の節点自由度数と節点ごとの最初の方程式番号
    Public Sub NvarPDSet()
        Dim i As Integer
        ' Every node starts with 3 freedoms. Any node on an element with KindElem above 1 is
        ' raised to 6, even if other elements at that node are of kind 1.
        For i = 1 To Npoint
            NvarPD(i) = 3
        Next
        For i = 1 To Nelem
            If KindElem(i) > 1 Then NvarPD(NNelem(i, 1)) = 6 : NvarPD(NNelem(i, 2)) = 6
        Next
        ' LrD is a running sum of the freedoms of earlier nodes. It needs Npoint ≥ 1, and LrD and
        ' NvarPD dimensioned to Npoint.
        LrD(1) = 1
        For i = 2 To Npoint
            LrD(i) = LrD(i - 1) + NvarPD(i - 1)
        Next
    End Sub

    Public Sub AxisValueTreat(ByVal ax() As Single, ByVal ay() As Single, ByVal az() As Single)
        ' The caller's arrays must have upper bounds of at least Npoint.
        For i As Integer = 1 To Npoint
            ax(i) = Xdata(i) : ay(i) = Ydata(i) : az(i) = Zdata(i)
        Next
    End Sub

    '部材 i1～i2 の節点の X、Y、Z 方向の範囲（bmin は 0 でない最小の幅）
    Public Sub AxisCheck(ByVal i1 As Integer, ByVal i2 As Integer, ByRef bmin As Single,
                         ByVal x() As Single, ByVal y() As Single, ByVal z() As Single)
        Dim ie, j, k, n As Integer, v(3), b As Single
        For k = 1 To 3
            AxisMin(k) = 0 : AxisMax(k) = 0
        Next
        ' Only nodes used by elements i1 to i2 count. The first node seeds both the minimum and
        ' the maximum, so the reset zeros do not leak into the range. If i1 > i2, every range
        ' stays 0.
        For ie = i1 To i2
            For j = 1 To 2
                n = NNelem(ie, j)
                v(1) = x(n) : v(2) = y(n) : v(3) = z(n)
                For k = 1 To 3
                    If (ie = i1 And j = 1) Or v(k) < AxisMin(k) Then AxisMin(k) = v(k)
                    If (ie = i1 And j = 1) Or v(k) > AxisMax(k) Then AxisMax(k) = v(k)
                Next
            Next
        Next
        bmin = 0
        ' bmin is the smallest positive extent. Extents 10, 0 and 4 give 4, and all-zero extents
        ' leave bmin at 0.
        For k = 1 To 3
            b = AxisMax(k) - AxisMin(k)
            If b > 0 And (bmin = 0 Or b < bmin) Then bmin = b
        Next
    End Sub

    '時間の端数処理（kind=1：小数 nb 桁、kind=0：10^(nb-1) の倍数）
    Public Sub RoundTreat(ByVal kind As Integer, ByVal nb As Integer, ByRef t As Single)
        If kind = 1 Then
            ' Math.Round rounds a midpoint to the even digit by default.
            t = Math.Round(t, nb)
        Else
            ' nb = 1 rounds to a whole number, and nb = 3 rounds to hundreds, so 1234 becomes
            ' 1200.
            t = Math.Round(t / 10 ^ (nb - 1)) * 10 ^ (nb - 1)
        End If
    End Sub

    '結果ファイルで目的外のステップを読み飛ばす（最後のブロックは拘束節点の反力）
    Public Sub ResFileScanU(ByVal sr As StreamReader)
        Dim s As String
        Do
            s = sr.ReadLine()
            If s Is Nothing Then Throw New EndOfStreamException()
        Loop Until s = "＊＊ 拘束節点の反力 ＊＊"
        sr.ReadLine()
        For i As Integer = 1 To Nbound
            sr.ReadLine()
        Next
    End Sub

    '構造の作画の準備
    Public Sub Elem3DPrep()
        Dim bmin As Single
        ReDim KdrawElem(Nelem)
        For i As Integer = 1 To Nelem
            KdrawElem(i) = 1
        Next
        ' This marks all elements drawable, then sets AxisMin and AxisMax from the undeformed
        ' coordinates. bmin is not used.
        Call AxisCheck(1, Nelem, bmin, Xdata, Ydata, Zdata)
    End Sub

End Module
