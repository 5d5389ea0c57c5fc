' Holds the matrix-side steps of a step-by-step dynamic analysis run on this form. DampSet adds
' dashpot terms into Cmatb. ElemMatrix and ElemMatrix2 map an element's end degrees of freedom to
' global indices before its transformation and coefficient routines run. DispCalc advances
' displacements and velocities by the Newmark rule, and DispCheck keeps the peak displacement.
' ElemProp turns element end values into end stresses and a von Mises value, and FLoadSet and
' FLoadSet2 scatter nodal loads into Tfd. Global matrices use skyline addressing through Idiag,
' where column c spans Idiag(c-1)+1 up to its diagonal at Idiag(c), and the Debug routines dump
' arrays to files in DirOpen before halting at Stop.
Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the unit vector from aval1 to aval2 into elements 1 to 3 of acos; e.g. aval1=(0,0,0)
    ''' and aval2=(3,4,0) give length 5 and acos=(0.6,0.8,0). Coincident points give a zero length,
    ''' and the Single divisions then yield NaN.
    ''' </summary>
    Private Sub CosCalc2(ByVal aval1() As Single, ByVal aval2() As Single, ByRef acos() As Single)
        'aval1()とaval2()を結ぶ方向余弦を求める　2020/07/09
        Dim i As Integer
        Dim S1 As Single
        Dim a(3) As Single
        For i = 1 To 3
            a(i) = aval2(i) - aval1(i)
        Next i
        S1 = 0.0#
        For i = 1 To 3
            S1 = S1 + a(i) * a(i)
        Next i
        S1 = Math.Sqrt(S1)
        For i = 1 To 3
            acos(i) = a(i) / S1
        Next i
    End Sub
    ''' <summary>
    ''' For every damper, adds the coefficient times the outer product of its direction cosines into
    ''' Cmatb at the first node's three translational equations. When the far end is a node, it also
    ''' adds that block at the second node and subtracts it as the coupling between the two nodes.
    ''' Only equations with a positive Lcomp number are touched, so constrained directions drop out.
    ''' </summary>
    Private Sub DampSet()
        'ダンパー要素のパラメータ設定    2020/07/14継承　2023/03/26
        Dim ib As Integer, jb As Integer, jd As Integer, i As Integer, j As Integer
        Dim k As Integer, ii As Integer, kd As Integer, IE As Integer
        Dim val As Single, val1 As Single, val2 As Single
        Dim tcos(3) As Single, vcosa(3) As Single, vcosb(3) As Single
        Dim fval1(3) As Single, fval2(3) As Single
        '
        For ib = 1 To Ndamp
            jd = KPdamp(ib, 1)
            vcosb(1) = Xdata(jd)
            vcosb(2) = Ydata(jd)
            vcosb(3) = Zdata(jd)
            ' A positive KPdamp(ib,2) names the second node; otherwise the far end is a fixed
            ' point taken from DataDamp(ib,1..3), and only the first node's block is added.
            j = KPdamp(ib, 2)
            If j > 0 Then   '節点の指定あり
                vcosa(1) = Xdata(j)
                vcosa(2) = Ydata(j)
                vcosa(3) = Zdata(j)
            Else    '座標値の指定あり
                vcosa(1) = DataDamp(ib, 1)
                vcosa(2) = DataDamp(ib, 2)
                vcosa(3) = DataDamp(ib, 3)
            End If
            '２節点間の方向余弦を求める　2020/07/09
            CosCalc2(vcosb, vcosa, tcos)
            val = DataDamp(ib, 4)   '減衰係数を代入
            ' jb is the Lcomp offset just before the node's first degree of freedom: Ndim per node
            ' for non-beam types, LrD for beams.
            If Ntype < 3 Then
                'はり要素でない場合
                jb = Ndim * (jd - 1)
            Else
                'はり要素の場合
                jb = LrD(jd) - 1
            End If
            For ii = 1 To 3
                fval1(ii) = Lcomp(jb + ii)
            Next ii
            For i = 1 To 3
                ' fval1 is Single, so the equation number converts back to Integer here; zero or
                ' less means the direction is constrained.
                k = fval1(i)
                If k > 0 Then
                    'ｉ方向の座標が拘束されていない場合
                    val1 = tcos(i) * val   '方向余弦を代入
                    ' Starting ii at i stores each pair once, as the upper triangle of the
                    ' symmetric 3 by 3 block.
                    For ii = i To 3
                        kd = fval1(ii)
                        If kd > 0 Then
                            '剛性マトリックスの対角項者のアドレスを求める
                            IE = Idiag(kd) - kd + k
                            Cmatb(IE) = Cmatb(IE) + val1 * tcos(ii)
                        End If
                    Next ii
                End If
            Next i
            '
            If j > 0 Then   '節点の指定あり
                If Ntype < 3 Then
                    'はり要素でない場合
                    jb = Ndim * (j - 1)
                Else
                    'はり要素の場合
                    jb = LrD(j) - 1
                End If
                For ii = 1 To 3
                    fval2(ii) = Lcomp(jb + ii)
                Next ii
                For i = 1 To 3
                    k = fval2(i)
                    If k > 0 Then
                        'ｉ方向の座標が拘束されていない場合
                        '剛性マトリックスの対角項者のアドレスを求める
                        val1 = tcos(i) * val   '方向余弦を代入
                        For ii = i To 3
                            kd = fval2(ii)
                            If kd > 0 Then
                                IE = Idiag(kd) - kd + k
                                Cmatb(IE) = Cmatb(IE) + val1 * tcos(ii)
                            End If
                        Next ii
                        ' Every first-node direction pairs with each second-node direction, and
                        ' c·tcos(i)·tcos(ii) is subtracted, giving the whole dashpot matrix the
                        ' pattern [B, -B; -B, B].
                        For ii = 1 To 3
                            kd = fval1(ii)
                            If kd > 0 Then
                                '剛性マトリックスの非対角項者のアドレスを求める
                                val2 = val1 * tcos(ii)
                                ' The coupling term goes into the column of the larger equation
                                ' number, since only the upper triangle is kept.
                                If kd > k Then
                                    'Kcompの対称性を仮定
                                    IE = Idiag(kd) - kd + k
                                Else
                                    IE = Idiag(k) - k + kd
                                End If
                                Cmatb(IE) = Cmatb(IE) - val2
                            End If
                        Next ii
                    End If
                Next i
            End If
        Next ib
    End Sub
    ''' <summary>
    ''' Writes the nonzero Tk entries of each row within mh columns of the diagonal, as column and
    ''' value pairs, five pairs per line.
    ''' </summary>
    Private Sub Debug1(ByVal mh As Integer, ByVal nx As Integer)
        'デバッグ用のファイル出力
        Dim a As String
        Dim ix As Integer, iy As Integer
        Dim ih As Integer
        Dim FNum As Integer, kadr As Integer
        Dim ievery As Integer
        Dim val As Single

        FNum = FreeFile() '１つのぁイルオープン時
        a = DirOpen & "\BarsEPVRCal3debug1.dat"
        'ファイルをアウトプット用にオープン
        FileOpen(FNum, a, OpenMode.Output)
        '
        a = "＜＜剛性マトリックスデータ＞＞"
        ' WriteLine writes headings as quoted strings, while PrintLine writes the data lines as
        ' plain text.
        WriteLine(FNum, a)
        For ix = 1 To nx
            '変数番号をプリント
            a = "行" & Str(ix)
            WriteLine(FNum, a)
            '
            kadr = 0
            ' The scan ends at column ix+mh-1 or nx; e.g. ix=3, mh=4 and nx=5 give 6, which is
            ' capped to 5.
            ievery = ix + mh - 1
            If ievery > nx Then
                ievery = nx
            End If
            For iy = ix To ievery
                'アドレスを求める
                ih = Idiag(iy) - (iy - ix)
                If ih > Idiag(iy - 1) Then
                    'バンド幅より右にある
                    val = Tk(ih)
                    If val <> 0.0 Then
                        If kadr = 0 Then
                            a = Str(iy) & ",  " & Str(val)
                        Else
                            a = a & ",    " & Str(iy) & ",  " & Str(val)
                        End If
                        ' kadr counts the pairs on the current line; the fifth pair flushes the
                        ' line, and a partial line is flushed after the row.
                        If kadr = 4 Then
                            'ラインに書く（５個のデータ毎に
                            PrintLine(FNum, a)
                            kadr = 0
                        Else
                            kadr = kadr + 1
                        End If
                    End If
                End If
            Next iy
            If kadr > 0 Then
                'ラインに書く（５個のデータ毎に
                PrintLine(FNum, a)
            End If
        Next ix
        'ファイルをクロース
        FileClose(FNum)
        '----------------------------------------------------------
        Stop    'デバッグ用一時停止
    End Sub
    ''' <summary>
    ''' Same dump as Debug1, but of RKmatb, into its own file.
    ''' </summary>
    Private Sub Debug1a(ByVal mh As Integer, ByVal nx As Integer)
        'デバッグ用のファイル出力
        Dim a As String
        Dim ix As Integer, iy As Integer
        Dim ih As Integer
        Dim FNum As Integer, kadr As Integer
        Dim ievery As Integer
        Dim val As Single

        FNum = FreeFile() '１つのぁイルオープン時
        a = DirOpen & "\BarsEPVRCal3debug1a.dat"
        'ファイルをアウトプット用にオープン
        FileOpen(FNum, a, OpenMode.Output)
        '
        a = "＜＜RkMatb()マトリックスデータ＞＞"
        WriteLine(FNum, a)
        For ix = 1 To nx
            '変数番号をプリント
            a = "行" & Str(ix)
            WriteLine(FNum, a)
            '
            kadr = 0
            ievery = ix + mh - 1
            If ievery > nx Then
                ievery = nx
            End If
            For iy = ix To ievery
                'アドレスを求める
                ih = Idiag(iy) - (iy - ix)
                If ih > Idiag(iy - 1) Then
                    'バンド幅より右にある
                    val = RKmatb(ih)
                    If val <> 0.0 Then
                        If kadr = 0 Then
                            a = Str(iy) & ",  " & Str(val)
                        Else
                            a = a & ",    " & Str(iy) & ",  " & Str(val)
                        End If
                        If kadr = 4 Then
                            'ラインに書く（５個のデータ毎に
                            PrintLine(FNum, a)
                            kadr = 0
                        Else
                            kadr = kadr + 1
                        End If
                    End If
                End If
            Next iy
            If kadr > 0 Then
                'ラインに書く（５個のデータ毎に
                PrintLine(FNum, a)
            End If
        Next ix
        'ファイルをクロース
        FileClose(FNum)
        '----------------------------------------------------------
        Stop    'デバッグ用一時停止
    End Sub
    ''' <summary>
    ''' Dumps RMmatb by address for each ix up to Nall-1, since Idiag(ix+1) is read. Each line holds
    ''' Idiag(ix) and its value, followed by every address strictly between Idiag(ix) and
    ''' Idiag(ix+1) with its value.
    ''' </summary>
    Private Sub Debug2()
        'デバッグ用のファイル出力
        Dim a As String
        Dim ix As Integer, iy As Integer
        Dim FNum As Integer

        FNum = FreeFile() '１つのぁイルオープン時
        a = DirOpen & "\BarsEPVRCal3debug2.dat"
        'ファイルをアウトプット用にオープン
        FileOpen(FNum, a, OpenMode.Output)
        '

        a = "＜＜質量ﾏﾄﾘｯｸｽ＞＞"
        WriteLine(FNum, a)
        For ix = 1 To Nall - 1
            '変数番号をプリント
            a = "変数番号" & Str(ix)
            PrintLine(FNum, a)
            '
            a = Str(Idiag(ix)) & ",  " & Str(RMmatb(Idiag(ix)))
            For iy = Idiag(ix) + 1 To Idiag(ix + 1) - 1
                a = a & ",  " & Str(iy) & ",  " & Str(RMmatb(iy))
            Next iy
            'ラインに書く（５個のデータ毎に
            PrintLine(FNum, a)
        Next ix
        'ファイルをクロース
        FileClose(FNum)
        '----------------------------------------------------------
        Stop    'デバッグ用一時停止
    End Sub
    ''' <summary>
    ''' Writes one line per node at TimeNew with Ndim displacements, velocities and accelerations.
    ''' Each value is fetched through Lcomp from the node's original index Ndim*(ix-1)+iy.
    ''' </summary>
    Private Sub Debug3()
        'デバッグ用のファイル出力
        Dim a As String
        Dim ix As Integer, iy As Integer
        Dim jp As Integer, jv As Integer
        Dim FNum As Integer

        FNum = FreeFile() '１つのぁイルオープン時
        a = DirOpen & "\BarsEPVRCal3debug3.dat"
        'ファイルをアウトプット用にオープン
        FileOpen(FNum, a, OpenMode.Output)
        '
        a = "＜＜動的な変位、速度、加速度のデータ＞＞"
        WriteLine(FNum, a)
        a = "時間、節点番号、各変位、各速度、各加速度"
        WriteLine(FNum, a)
        For ix = 1 To Npoint
            'すべての節点に対して
            a = Str(TimeNew) & ",  " & Str(ix)
            jp = Ndim * (ix - 1)
            '
            For iy = 1 To Ndim
                jv = jp + iy '変位の配列要素
                a = a & ",  " & Str(Disp2(Lcomp(jv)))
            Next iy
            For iy = 1 To Ndim
                jv = jp + iy '速度の配列要素
                a = a & ",  " & Str(Vel2(Lcomp(jv)))
            Next iy
            For iy = 1 To Ndim
                jv = jp + iy '加速度の配列要素
                a = a & ",  " & Str(Accel2(Lcomp(jv)))
            Next iy
            'ラインに書く（データ毎に
            PrintLine(FNum, a)
        Next ix
        'ファイルをクロース
        FileClose(FNum)
        '----------------------------------------------------------
        Stop    'デバッグ用一時停止
    End Sub
    ''' <summary>
    ''' Lists the Kcomp value of each node, one node per line.
    ''' </summary>
    Private Sub Debug4()
        'デバッグ用のファイル出力
        Dim a As String
        Dim ix As Integer
        Dim FNum As Integer

        FNum = FreeFile() '１つのぁイルオープン時
        a = DirOpen & "\BarsEPVRCal3debug4.dat"
        'ファイルをアウトプット用にオープン
        FileOpen(FNum, a, OpenMode.Output)
        '
        a = "＜＜Kcomp()のデータ＞＞"
        WriteLine(FNum, a)
        a = "元の変数番号、Kcomp()の値"
        WriteLine(FNum, a)
        For ix = 1 To Npoint
            a = Str(ix) & ",  " & Str(Kcomp(ix))
            PrintLine(FNum, a)
        Next ix
        'ファイルをクロース
        FileClose(FNum)
        '----------------------------------------------------------
        Stop    'デバッグ用一時停止
    End Sub
    ''' <summary>
    ''' Newmark step from state 1 to state 2: the velocity uses the trapezoid rule on both
    ''' accelerations, and the displacement puts weight Beta on the new acceleration, so Accel2 must
    ''' already be set. E.g. DTime=0.01 and Beta=0.25 make ave1 and ave2 both 2.5E-5.
    ''' </summary>
    Private Sub DispCalc()
        'ニューマーク法による動的変位と変位速度の計算　2020/07/11
        Dim ix As Integer
        Dim ave1 As Double, ave2 As Double, val As Double
        ave1 = 0.5 * DTime
        For ix = 1 To Norder 'すべての変数に対して
            Vel2(ix) = Vel1(ix) + ave1 * (Accel1(ix) + Accel2(ix))
        Next ix
        ave1 = (0.5 - Beta) * DTime * DTime '2020/07/13
        ave2 = Beta * DTime * DTime
        For ix = 1 To Norder 'すべての変数に対して
            ' Variables with a nonzero KDispSet keep the Disp2 set elsewhere, although their
            ' velocity above is still updated.
            If KDispSet(ix) = 0 Then
                '外部で指定された変位でない場合　2020/07/13
                val = Disp1(ix) + DTime * Vel1(ix)
                Disp2(ix) = val + ave1 * Accel1(ix) + ave2 * Accel2(ix)
            End If
        Next ix
    End Sub
    ''' <summary>
    ''' Raises DeltaMax to the largest |Disp2| among variables whose KcheckP is zero; it never
    ''' lowers DeltaMax, so DeltaMax holds a running peak over all calls.
    ''' </summary>
    Private Sub DispCheck()
        Dim ix As Integer
        Dim val As Single
        Dim valm As Single = 0.0 '２００４／０２／１７
        For ix = 1 To Norder '非拘束の全変数に対して
            If KcheckP(ix) = 0 Then
                val = Math.Abs(Disp2(ix))
                If val > valm Then
                    valm = val
                End If
            End If
        Next ix
        If valm > DeltaMax Then
            DeltaMax = valm
        End If
    End Sub
    ''' <summary>
    ''' For element ie, fills NPrefer with the global index of each end degree of freedom and, when
    ''' istage&gt;0, fills Efb with the matching Tfd values. It then clears Ek, Em and Trans and
    ''' runs TransMatrix, followed by CoeffMatrix or CoeffMatrixSK. iredu=0 uses the unreduced
    ''' layout; any other value goes through Lcomp to reduced equation numbers.
    ''' </summary>
    Private Sub ElemMatrix(ByVal ie As Integer, ByVal iredu As Integer, ByVal istage As Integer)
        'Kcomp()等を用いて全要素に対する剛性ﾏﾄﾘｯｸｽを結合形式で求める
        Dim ix As Integer, iy As Integer, jc As Integer
        Dim ja As Integer, jb As Integer, jd As Integer
        Dim ni As Integer
        ni = 0
        For jc = 1 To 2
            ix = NNelem(ie, jc)  '全体座標系の節点番号を代入
            If Ntype < 3 Then
                'はり要素でない場合
                If iredu = 0 Then
                    ' The unreduced non-beam index is Ndim*(Kcomp(ix)-1)+jb; e.g. Ndim=3 and
                    ' Kcomp(ix)=4 give 10, 11 and 12.
                    ja = Ndim * (Kcomp(ix) - 1)
                Else
                    ja = Ndim * (ix - 1)
                End If
                For jb = 1 To Ndim
                    ni = ni + 1
                    ja = ja + 1
                    If iredu = 0 Then
                        jd = ja
                    Else
                        jd = Lcomp(ja)
                    End If
                    NPrefer(ni) = jd
                    If istage > 0 Then
                        Efb(ni) = Tfd(jd)
                    End If
                Next jb
            Else
                'はり要素の場合
                If iredu = 0 Then
                    'もとの縮小されていないマトリックスの場合
                    ja = Lr(ix) - 1
                    '節点の未知数の数を代入
                    jb = NvarP(Kcomp(ix))
                Else
                    '縮小されたマトリックスの場合
                    ja = LrD(ix) - 1
                    '節点の未知数の数を代入
                    jb = NvarPD(ix)
                End If
                ' Beams always take six slots per node, so ni reaches 12. Slots past the node's
                ' count jb get NPrefer 0 and Efb 0, and the stale jd left there when iredu is
                ' nonzero is not used.
                For iy = 1 To 6
                    ni = ni + 1
                    ja = ja + 1
                    If iredu = 0 Then
                        jd = ja
                    ElseIf iy <= jb Then
                        jd = Lcomp(ja)
                    End If
                    If iy > jb Then
                        NPrefer(ni) = 0
                    Else
                        NPrefer(ni) = jd
                    End If
                    If istage > 0 Then
                        If iy > jb Then
                            Efb(ni) = 0.0
                        Else
                            Efb(ni) = Tfd(jd)
                        End If
                    End If
                Next iy
            End If
        Next jc
        'ｽﾄｱの初期化
        For jc = 1 To Nvar
            ' Ek, Em and Trans are cleared over Nvar by Nvar before TransMatrix runs.
            For ni = 1 To Nvar
                Ek(jc, ni) = 0.0
                Em(jc, ni) = 0.0
                Trans(jc, ni) = 0.0
            Next ni
        Next jc
        TransMatrix(ie)
        'マトリックスデータの書き換え
        If Ntype < 3 Then
            CoeffMatrix(istage, ie)
        Else
            CoeffMatrixSK(istage, ie)
        End If
    End Sub
    ''' <summary>
    ''' Works like ElemMatrix with iredu=0, except that Em is not cleared and CoeffMatrix2 or
    ''' CoeffMatrix2SK is called.
    ''' </summary>
    Private Sub ElemMatrix2(ByVal ie As Integer, ByVal istage As Integer)
        'Kcomp()等を用いて全要素に対する剛性ﾏﾄﾘｯｸｽを結合形式で求める
        Dim ix As Integer, iy As Integer, jc As Integer
        Dim ja As Integer, jb As Integer, jd As Integer
        Dim ni As Integer
        ni = 0
        For jc = 1 To 2
            ix = NNelem(ie, jc)  '全体座標系の節点番号を代入
            If Ntype < 3 Then
                'はり要素でない場合

                ja = Ndim * (Kcomp(ix) - 1)
                For iy = 1 To Ndim
                    ni = ni + 1
                    ja = ja + 1
                    jd = ja
                    NPrefer(ni) = jd
                    If istage > 0 Then
                        Efb(ni) = Tfd(jd)
                    End If
                Next iy
            Else
                'はり要素の場合
                ja = Lr(ix) - 1
                '節点の未知数の数を代入
                jb = NvarP(Kcomp(ix))
                For iy = 1 To 6
                    ni = ni + 1
                    ja = ja + 1
                    jd = ja
                    If iy > jb Then
                        NPrefer(ni) = 0
                    Else
                        NPrefer(ni) = jd
                    End If
                    If istage > 0 Then
                        If iy > jb Then
                            Efb(ni) = 0.0
                        Else
                            Efb(ni) = Tfd(jd)
                        End If
                    End If
                Next iy
            End If
        Next jc
        'ｽﾄｱの初期化
        For jc = 1 To Nvar
            For ni = 1 To Nvar
                Ek(jc, ni) = 0.0
                Trans(jc, ni) = 0.0
            Next ni
        Next jc
        TransMatrix(ie)
        'マトリックスデータの書き換え
        If Ntype < 3 Then
            CoeffMatrix2(istage, ie)
        Else
            CoeffMatrix2SK(istage, ie)
        End If
    End Sub
    ''' <summary>
    ''' For each element, gathers the unreduced Tfd values with ElemMatrix(ie,0,1) and multiplies
    ''' them by Ekb to get EForce. It then adds the stored end forces and, at each end, derives the
    ''' extreme normal stress, two shear stresses and a signed von Mises value kept in SigmaOld.
    ''' That value goes to StateCalc, whose results fill Eyb and KindMises.
    ''' </summary>
    Private Sub ElemProp()
        '要素の応力成分の算定
        'EForce:要素の変位から求めた荷重  2020/11/13書き始め
        Dim i As Integer, ie As Integer, jj As Integer, ja As Integer, istage As Integer
        Dim j0 As Integer, ll As Integer, j1 As Integer, j2 As Integer, j3 As Integer
        Dim k0 As Integer, kpos As Integer  '2019/10/23
        Dim val As Single, valy As Single, valz As Single, yssb1 As Single
        Dim valmax As Single, valmin As Single, sigmam As Single
        Dim sigmay As Single, sigmaz As Single
        Dim Area As Double, dval As Double
        Dim vy1 As Double, vy2 As Double, vz1 As Double, vz2 As Double
        Dim fval(4) As Single
        Dim smax(2) As Single, smin(2) As Single, tauy(2) As Single, tauz(2) As Single
        Dim af(6) As Double

        System.Windows.Forms.Application.DoEvents()
        istage = 1
        'Efb()の作成、及びＫのデータの作成
        If Ntype = 1 Then
            ' Six end values for a truss (three per node), twelve otherwise; j3 is the number per node.
            k0 = 6 '２次元で座標軸を作っている場合
            j3 = 3  ' 2020/11/19
        Else
            k0 = 12 '３次元の場合
            j3 = 6  '2020/11/19
        End If
        For ie = 1 To Nelem '全要素に対して
            'ｽﾄｱの初期化
            ElemMatrix(ie, 0, istage)
            '要素力の算出
            For i = 1 To k0 '全自由度に対して
                dval = 0.0
                For ll = 1 To k0
                    ' EForce is the product Ekb·Efb over k0 rows and columns.
                    dval = dval + Ekb(i, ll) * Efb(ll)
                Next ll
                EForce(i) = dval
            Next i
            jj = NumMat(ie)
            Area = DataMat(jj, 4)
            '要素力の算出
            For i = 1 To k0 '全自由度に対して
                dval = 0.0
                For ll = 1 To k0
                    dval = dval + Ekb(i, ll) * Efb(ll)
                Next ll
                EForce(i) = dval
            Next i
            jj = NumMat(ie)
            Area = DataMat(jj, 4)
            '応力の算定/////////////////////////////////////////////////////////////////////////////
            For j0 = 1 To 2
                ' j1 is the EForce offset of end j0, stepping by Ndim.
                j1 = Ndim * (j0 - 1)
                For j2 = 1 To j3
                    af(j2) = EForce(j1 + j2)
                Next j2
                If j0 = 1 Then
                    ' Only the axial value at end 1 changes sign before BarForce is added.
                    af(1) = -af(1)
                End If
                EForce(j1 + 1) = af(1) + BarForce(ie, j0)
                EForce(j1 + 2) = af(2) + BarYShear(ie, j0)
                EForce(j1 + 3) = af(3) + BarZShear(ie, j0)
                sigmaz = EForce(j1 + 1) / Area
                ja = 0
                ' Bending counts for Ntype 2, and for Ntype 3 only when KindElem(ie)>1; otherwise
                ' only the axial stress is used, and sigmay is 0.
                Select Case Ntype
                    Case 2
                        ja = 1
                    Case 3
                        If KindElem(ie) > 1 Then
                            ja = 1
                        End If
                End Select
                If ja = 0 Then
                    '曲げの影響なしの場合
                    smax(j0) = sigmaz
                    smin(j0) = sigmaz
                    sigmay = 0.0
                Else
                    EForce(j1 + 4) = af(4)
                    EForce(j1 + 5) = af(5) + BarYMoment(ie, j0)
                    EForce(j1 + 6) = af(6) + BarZMoment(ie, j0)
                    '２軸曲げ応力の算出 2009/03/20
                    vy1 = -EForce(j1 + 5) / DataMat(jj, 8)
                    vy2 = EForce(j1 + 5) / DataMat(jj, 9)
                    vz1 = -EForce(j1 + 6) / DataMat(jj, 10)
                    vz2 = EForce(j1 + 6) / DataMat(jj, 11)
                    ' The four sign combinations of the two bending terms, scaled by RateSigma,
                    ' give candidate stresses; smax and smin keep their extremes.
                    fval(1) = sigmaz + RateSigma * (vy1 + vz1)
                    fval(2) = sigmaz + RateSigma * (vy1 + vz2)
                    fval(3) = sigmaz + RateSigma * (vy2 + vz1)
                    fval(4) = sigmaz + RateSigma * (vy2 + vz2)
                    For j2 = 1 To 4
                        If j2 = 1 Then
                            smax(j0) = fval(j2)
                            smin(j0) = fval(j2)
                        Else
                            If fval(j2) > smax(j0) Then
                                smax(j0) = fval(j2)
                            Else
                                If fval(j2) < smin(j0) Then
                                    smin(j0) = fval(j2)
                                End If
                            End If
                        End If
                    Next j2
                    '純曲げせん断応力の算出  2009/03/20
                    sigmay = Math.Abs(EForce(j1 + 4)) / DataMat(jj, 14)
                End If
                '２軸せん断応力の算出  2009/03/20
                vy1 = Math.Abs(EForce(j1 + 2)) * DataMat(jj, 12) / Area
                vz1 = Math.Abs(EForce(j1 + 3)) * DataMat(jj, 13) / Area
                ' Each shear stress adds sigmay, derived from EForce(j1+4), and is scaled by
                ' RateTau.
                tauy(j0) = RateTau * (vy1 + sigmay)
                tauz(j0) = RateTau * (vz1 + sigmay)
                '////////////////降伏確認(2009/02/13)////////////////////////////////////////

                valmax = smax(j0) '応力の最大値
                valmin = smin(j0) '応力の最小値
                ' sigmam takes whichever extreme has the larger magnitude; on a tie, smin is used.
                If Math.Abs(valmax) > Math.Abs(valmin) Then
                    sigmam = valmax   '応力の絶対値が大き方を採用
                Else
                    sigmam = valmin '応力の絶対値が大き方を採用
                End If
                'ミゼス応力の算定//////////////////////////////////////////////////////
                '２軸として計算
                valy = tauy(j0)
                valz = tauz(j0)
                ' Von Mises value; e.g. sigmam=-120, tauy=30 and tauz=40 give sqrt(14400+7500),
                ' about 148.0, which is stored as -148.0 because sigmam is negative.
                val = Math.Sqrt(sigmam * sigmam + 3.0F * (valy * valy + valz * valz))
                SigmaOld(ie, j0) = val
                If sigmam < 0 Then
                    SigmaOld(ie, j0) = -SigmaOld(ie, j0)
                End If
                '塑性確認
                StateCalc(jj, kpos, yssb1, val)
                Eyb(ie, j0) = yssb1
                ' KindMises becomes 1 when kpos is above 1 after StateCalc, and 0 otherwise.
                If kpos > 1 Then
                    KindMises(ie, j0) = 1
                Else
                    KindMises(ie, j0) = 0
                End If
            Next j0
        Next ie

    End Sub
    ''' <summary>
    ''' Copies the Ndim components of each load into Tfd at Ndim*(Kcomp(node)-1)+j, the same layout
    ''' ElemMatrix uses with iredu=0 for non-beam types. Values are overwritten, so a later load on
    ''' the same node replaces an earlier one.
    ''' </summary>
    Private Sub FLoadSet()
        '荷重条件の強制的変位への代入
        Dim i As Integer, j As Integer, k As Integer
        For i = 1 To Nforce
            k = Ndim * (Kcomp(KPforce(i)) - 1)
            For j = 1 To Ndim
                k = k + 1
                Tfd(k) = Force(i, j)
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Beam counterpart: each load's values start at Lr(node) and cover NvarP(Kcomp(node)) entries,
    ''' matching the beam layout in ElemMatrix; here too, the last load on a node wins.
    ''' </summary>
    Private Sub FLoadSet2()
        '荷重条件の強制的変位への代入
        Dim i As Integer, j As Integer, k As Integer
        For i = 1 To Nforce
            k = Lr(KPforce(i)) - 1
            For j = 1 To NvarP(Kcomp(KPforce(i)))
                k = k + 1
                Tfd(k) = Force(i, j)
            Next j
        Next i
    End Sub '　以上　2009/07/30
End Class
