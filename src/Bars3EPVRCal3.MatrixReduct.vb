' Sets up and reports the banded equation system of a bar-frame vibration analysis. PnumImproveNew
' renumbers the nodes by sorting their coordinates to shrink the bandwidth. MiniSort2 orders nodes
' that share a primary coordinate by the other two axes. MatrixReduct uses the new numbering to
' build Lcomp, which maps each original degree of freedom to its reduced equation, and deletes
' restrained equations from the column-stored arrays RKmatb and RMmatb indexed through Idiag.
' MmatSet writes through that reduced Lcomp and Idiag, so it depends on the reduction having run.
' ResFile1U opens the shared writer SwK and writes a header, ResFile2 appends one block per call,
' and NewStep moves each step's end values to its start values.
Imports System.Math
Imports System.IO
Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans the diagonal entry of each of the Norder equations and raises RMmax, RKmax and, when
    ''' KindVEqua is positive, Cmax to the largest value seen. The maxima are not reset here, so
    ''' they keep any larger value held before the call, and values are compared signed, not by
    ''' magnitude.
    ''' </summary>
    Private Sub MatMaxCalc()
        '
        '**************************************************
        '*    ＭＣＫ行列の１定点当りの最大要素数を計算     *
        '*                サブルーチンＭMATRIX　　          *
        '**************************************************
        Dim j As Integer     '汎用カウンタ（整数）
        Dim ld As Integer     'カウンタ（整数）

        '
        'C行列の１定点当りの最大要素数を計算
        'RM行列の１定点当りの最大要素数を計算
        'RK行列の１定点当りの最大要素数を計算
        '
        For j = 1 To Norder
            ' Idiag(j) is the storage position of the diagonal of equation j, the last entry of
            ' its column.
            ld = Idiag(j)
            'RM行列の１定点当りの最大要素数を計算
            If RMmatb(ld) > RMmax Then RMmax = RMmatb(ld)

            'RK行列の１定点当りの最大要素数を計算
            If RKmatb(ld) > RKmax Then RKmax = RKmatb(ld)

            'C行列の１定点当りの最大要素数を計算
            If KindVEqua > 0 Then
                If Cmatb(ld) > Cmax Then Cmax = Cmatb(ld)
            End If
        Next j
        Return
    End Sub
    ''' <summary>
    ''' Builds Lcomp, removes each restrained degree of freedom (Nodemb = 0) from the skyline K and
    ''' M arrays, then flags acceleration-loaded equations in KAccSet. A column j holds its entries
    ''' contiguously from Idiag(j-1)+1 to Idiag(j) with the diagonal last, so the term coupling rows
    ''' i and j (i &lt; j) sits at Idiag(j) - (j - i) when that lies above Idiag(j-1).
    ''' </summary>
    Private Sub MatrixReduct()
        '
        '*********************************************
        '*    節点拘束条件によるＭ、Ｃ、Ｋ行列の縮小     *
        '*             サブルーチンＭMATRED          *
        '*********************************************

        Dim id As Integer     '計算上の節点自由度Noを格納する変数
        Dim ids As Integer     'id - ie相当
        Dim ie As Integer     '要素番号のカウンタ（整数）
        Dim iep As Integer     '節点番号のカウンタ（整数）
        Dim ip As Integer     '汎用カウンタ（整数）
        Dim i As Integer     '汎用カウンタ（整数）
        Dim k As Integer     '汎用カウンタ（整数）
        Dim jloop As Integer     '汎用カウンタ（整数）
        Dim kprev As Integer     '1つ前の要素でのlDoF
        Dim ivar As Integer     '節点自由度のカウンタ（整数）
        Dim idl As Integer     '節点自由度番号のオフセット
        Dim ldof As Integer     '着目する節点自由度番号
        Dim NvarC As Integer     '評価点の節点自由度
        Dim NN As Integer    '全体剛性方程式の次数計算に用いる作業変数
        Dim IeD As Integer     '節点自由度番号の作業変数
        Dim ie1 As Integer     '汎用作業変数（整数）

        '
        'Lcompの作成
        '
        ReDim Lcomp(Nall)
        ' Each original DOF IeD is mapped to its slot in the renumbered order. For Ntype below 3
        ' every node has Ndim DOFs and Kcomp gives its new position, e.g. Ndim 3 with Kcomp(2) = 5
        ' maps DOFs 4..6 to 13..15. Otherwise LrD and Lr give the node's first DOF in the old and
        ' new numbering, and NvarPD gives its count.
        For ie = 1 To Npoint
            If Ntype < 3 Then
                IeD = Ndim * (ie - 1)
                ie1 = Ndim * (Kcomp(ie) - 1)
                NvarC = Ndim
            Else
                IeD = LrD(ie) - 1
                ie1 = Lr(ie) - 1
                NvarC = NvarPD(ie)
            End If

            For ip = 1 To NvarC
                IeD += 1
                ie1 += 1
                Lcomp(IeD) = ie1
            Next

        Next

        '
        'M,K行列の縮小
        '
        NN = Nall
        kprev = 0
        For iep = 1 To Nall
            ' Restrained DOFs are visited in original order, and ldof is the DOF's equation number
            ' after earlier removals, because each removal renumbers Lcomp.
            If Nodemb(iep) = 0 Then
                'ledofの作成
                ldof = Lcomp(iep)
                ' Every equation above ldof moves down one and the removed DOF's own entry becomes
                ' 0, e.g. Lcomp 1..6 with DOF 2 restrained becomes 1,0,2,3,4,5. Entries already at
                ' 0 are never above ldof, so they stay 0.
                For ids = 1 To Nall
                    If Lcomp(ids) > ldof Then Lcomp(ids) -= 1
                Next

                Lcomp(iep) = 0
                ' Only columns up to ldof + Mband - 1 can reach row ldof, capped at the current
                ' size NN.
                jloop = ldof + Mband - 1
                If jloop > NN Then jloop = NN
                'LDOFに対する前進消去のための準備処理

                For ids = jloop To ldof + 1 Step -1
                    ie = ids - ldof
                    ' id is where the (ldof, ids) term sits. For example, with Idiag(1) = 1,
                    ' Idiag(2) = 3, Idiag(3) = 6 and ldof = 2, column 3 gives id = 6 - 1 = 5 > 3,
                    ' so position 5 is removed and Idiag(3) becomes 5.
                    id = Idiag(ids) - ie

                    If id > Idiag(ids - 1) Then
                        '後退を行う。
                        For ie1 = id + 1 To NumEff
                            RKmatb(ie1 - 1) = RKmatb(ie1)
                            RMmatb(ie1 - 1) = RMmatb(ie1)
                        Next ie1

                        ' The vacated last slot is zeroed so the arrays beyond NumEff stay clear.
                        RKmatb(NumEff) = 0.0#
                        RMmatb(NumEff) = 0.0#
                        NumEff -= 1
                        ' Idiag of this column and every later one drops by one to follow the
                        ' shift.
                        For jloop = ids To NN
                            Idiag(jloop) -= 1
                        Next jloop
                    End If
                Next ids

                ' ivar is the height of column ldof, meaning the entries it still holds after its
                ' row was cut from later columns.
                ivar = Idiag(ldof) - Idiag(ldof - 1)
                'ivar  = 着目する節点自由度のバンド幅
                '
                'K,M行列の圧縮
                '
                If ldof < NN Then
                    For ie1 = Idiag(ldof) + 1 To NumEff
                        RKmatb(ie1 - ivar) = RKmatb(ie1)
                        RMmatb(ie1 - ivar) = RMmatb(ie1)
                    Next ie1

                    For ie1 = ldof + 1 To NN
                        Idiag(ie1 - 1) = Idiag(ie1) - ivar
                    Next
                End If

                ' Clears the ivar slots freed at the end before NumEff is reduced.
                For ie1 = 1 To ivar
                    RKmatb(NumEff - ie1 + 1) = 0.0#
                    RMmatb(NumEff - ie1 + 1) = 0.0#
                Next

                NN -= 1
                NumEff -= ivar

            End If

        Next

        '
        'KAccSetの作成、KDispSetのクリア
        '
        ReDim KAccSet(Norder), KDispSet(Norder)

        ' For acceleration excitation (KindLvib = 1), each direction k of vibration node KPvib(i)
        ' with JLoadVib(i, k) > 0 is flagged at its reduced equation through Lcomp. A restrained
        ' DOF maps to 0 and so lands in KAccSet(0).
        If KindLvib = 1 Then

            For i = 1 To NPvib
                ivar = KPvib(i)
                If Ntype < 3 Then
                    idl = Ndim * (ivar - 1)
                    NvarC = Ndim
                Else
                    idl = LrD(ivar) - 1
                    NvarC = NvarPD(ivar)
                End If

                For k = 1 To NvarC
                    If JLoadVib(i, k) > 0 Then
                        KAccSet(Lcomp(idl + k)) = 1
                    End If
                Next
            Next

        End If
    End Sub
    ''' <summary>
    ''' Refines a node order already sorted on one axis. Within each run of equal primary values in
    ''' work, which is aligned with nsort, it sorts nodes by axis kbuf(2) and, among equal values of
    ''' that, by kbuf(3), then writes the reordered node numbers back into the same slots of nsort.
    ''' Equal primary values must already be adjacent in work, and coordinates are compared exactly
    ''' as Single values.
    ''' </summary>
    Private Sub MiniSort2(ByVal kbuf() As Integer, ByRef nsort() As Integer,
                         ByVal work() As Single, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        '************************************************************
        '*    共通の節点座標値を有する複数節点番号の３軸データの並べ替え    *
        '*            サブルーチンＭINISORT2               *
        '************************************************************
        '
        Dim ix0 As Integer     '参照座標値が一致した節点の始まりを表す位置
        Dim ix1 As Integer     '参照座標値が一致した節点の始まりを表す包含番号
        Dim ix2 As Integer     '参照座標値が一致した節点の終わりを表す包含番号
        Dim ix As Integer     '汎用位置カウンタ（整数）
        Dim ip As Integer     '汎用カウンタ（整数）
        Dim i As Integer     '汎用カウンタ（整数）
        Dim idp As Integer     '汎用位置カウンタ（整数）
        Dim id As Integer     '汎用位置カウンタ（整数）
        Dim ids As Integer     '汎用カウンタ（整数）
        Dim l As Integer     '参照座標値が一致した節点数
        Dim nt As Integer    '参照座標値が一致した節点のMini-sort用作業配列
        Dim xvalue As Single     '参照座標値の格納変数
        Dim nsmini_buf() As Integer    'nsortの一部を転記する１次元dim.配列
        Dim nsorts() As Integer    'nsort_bufの転記をするMini-sort用１次元dim.作業配列
        Dim nbuf() As Integer    'Mini-sort用作業整数型１次元dim.配列
        Dim sbuf() As Single     'Mini-sort用作業配列
        Dim smini_buf() As Single   'work_bufの転記をするMini-sort用１次元dim.作業配列

        '３軸データの並べ替え
        ReDim nbuf(10), nsmini_buf(10), nsorts(10),
              sbuf(10), smini_buf(10)
        '
        ix1 = 1
        ' A run is recognised only where two neighbours match, and the loop stops once ix1 reaches
        ' Npoint because the last position has no neighbour.
        Do
            'nsortがワーク１次元dim.配列workで同一の値である場合
            '一致している座標(x, y, z) に対する要素番号の始まりをix1, 終わりをix2として
            'ix1に１を加算する。

            If work(ix1) = work(ix1 + 1) Then
                xvalue = work(ix1)    '参照座標値の格納
                ix0 = ix1

                ' ix2 ends at the run's last position and is at least ix1 + 1, since the first
                ' comparison already matched.
                For ip = ix1 + 1 To Npoint
                    '参照座標値が異なる場合は、ループを抜ける
                    If xvalue <> work(ip) Then Exit For
                    ix2 = ip
                Next

                'ワーク１次元dim.配列workの中で同一の座標値(x,y,z) を指す値の個数
                l = ix2 - ix0 + 1
                '一致している座標値が配列nsortのどの部分に当たるのかを示す
                ReDim nsmini_buf(l)

                ReDim sbuf(l)
                ix = 0
                '座標値が一致する場合のk軸データをsbufに转記
                For ip = ix0 To ix2
                    ' nsmini_buf starts as local positions 1..l inside the run, and sbuf gets the
                    ' second-axis coordinates of nodes nsort(ip).
                    ix += 1
                    nsmini_buf(ix) = ix
                    i = nsort(ip)
                    Select Case kbuf(2)
                        Case 1
                            sbuf(ix) = xbuf(i)
                        Case 2
                            sbuf(ix) = ybuf(i)
                        Case 3
                            sbuf(ix) = zbuf(i)
                    End Select
                Next
                'ワーク１次元dim.配列SBUFの整列をするサブルーチン
                ShellSortStd(l, nsmini_buf, sbuf)

                ip = 1
                ' Scans the sorted second-axis values for groups of equal ones. The body runs at
                ' least once, which is valid because a run has at least two members, and a group's
                ' end id sets where scanning resumes.
                Do
                    If sbuf(ip) = sbuf(ip + 1) Then

                        xvalue = sbuf(ip)    '座標値の格納
                        idp = ip
                        '２軸目で値が同じ節点を調べる
                        For ids = ip + 1 To l
                            If xvalue <> sbuf(ids) Then Exit For
                            id = ids
                        Next
                        'ｋ軸データをsminibufに转記
                        nt = id - idp + 1
                        ' nbuf keeps the group's local positions and nsorts numbers them 1..nt for
                        ' the sort. smini_buf gets their third-axis coordinates, looked up through
                        ' nsort from offset ix0.
                        ReDim nsorts(nt), smini_buf(nt), nbuf(nt)
                        ix = 0
                        For ids = idp To id
                            ix += 1
                            nbuf(ix) = nsmini_buf(ids)
                            nsorts(ix) = ix
                            i = nsort(ix0 + nsmini_buf(ids) - 1)
                            Select Case kbuf(3)
                                Case 1
                                    smini_buf(ix) = xbuf(i)
                                Case 2
                                    smini_buf(ix) = ybuf(i)
                                Case 3
                                    smini_buf(ix) = zbuf(i)
                            End Select
                        Next
                        'ｋ軸方向で値の等しい部分の整列をする
                        ShellSortStd(nt, nsorts, smini_buf)
                        ' The group's slots idp..id in nsmini_buf are overwritten with its local
                        ' positions in third-axis order.
                        For ids = 1 To nt
                            ix = idp + ids - 1
                            nsmini_buf(ix) = nbuf(nsorts(ids))
                        Next
                        ip = id + 1
                    Else
                        ip += 1
                    End If
                Loop While ip < l

                'この座標場所を示す配列の整列をする
                For ids = 1 To l
                    ix = ix0 + nsmini_buf(ids) - 1
                    nsmini_buf(ids) = nsort(ix)
                Next
                'この座標場所を示す配列の移行をする
                For ids = 1 To l
                    ix = ix0 + ids - 1
                    nsort(ix) = nsmini_buf(ids)
                Next

                ' Scanning resumes after the run, since all its members are placed.
                ix1 = ix2 + 1
            Else
                ix1 += 1
            End If
        Loop While ix1 < Npoint
        Return
    End Sub
    ''' <summary>
    ''' Copies RMmatrix values onto the diagonals of the reduced equations of free DOFs (Nodemb &gt;
    ''' 0), leaving off-diagonal M entries unchanged. It needs Lcomp and Idiag as MatrixReduct
    ''' leaves them.
    ''' </summary>
    Private Sub MmatSet()
        '
        '*************************************************
        '*    Ｍ行列の対角要素を設定                     *
        '*             サブルーチンＭMATSET           *
        '*************************************************
        Dim i As Integer     'ループカウンタ
        Dim idl As Integer    '着目する定点の添え字
        Dim ildof As Integer     '着目する定点の添え字

        idl = 0

        For i = 1 To Nall
            If Nodemb(i) > 0 Then
                ' idl counts only unrestrained DOFs, so RMmatrix is read in that order, while
                ' Lcomp gives the reduced equation and Idiag its diagonal.
                idl = idl + 1
                ildof = Lcomp(i)
                RMmatb(Idiag(ildof)) = RMmatrix(idl)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Advances the first nx per-DOF entries by one step. The increment Tfx is added into the
    ''' running total TfxAll, the end values in the 2 arrays become the start values in the 1
    ''' arrays, and the 2 arrays are zeroed. ResFile2 reads Disp2, so a step's output has to be
    ''' written before this call.
    ''' </summary>
    Private Sub NewStep(ByVal nx As Integer)
        '
        '***************************************
        '*    現在時刻でのデータを前進時刻へ更新     *
        '*             サブルーチンＭNEWSTEP          *
        '***************************************
        Dim l As Integer     '汎用カウンタ（整数）

        '
        'このサブルーチンではデータの更新を行う
        '
        For l = 1 To nx
            TfxAll(l) += Tfx(l)
            Accel1(l) = Accel2(l)
            Disp1(l) = Disp2(l)
            Vel1(l) = Vel2(l)
            Accel2(l) = 0.0#
            Disp2(l) = 0.0#
            Vel2(l) = 0.0#
        Next l
        Return
    End Sub
    ''' <summary>
    ''' Gives every node 3 DOFs, then raises both end nodes of each element with KindElem above 1 to
    ''' 6. The second loop must follow the first so that 6 overrides 3. NvarP is indexed by the
    ''' position Kcomp assigns, and each element contributes only its nodes NNelem(ie, 1) and
    ''' NNelem(ie, 2).
    ''' </summary>
    Private Sub NvarPSet()
        '
        '***********************************************
        '*    各節点の節点自由度を設定する             *
        '***********************************************

        Dim ip As Integer
        Dim ie As Integer
        Dim k As Integer
        Dim kk As Integer

        For ip = 1 To Npoint
            NvarP(Kcomp(ip)) = 3
        Next

        For ie = 1 To Nelem
            If KindElem(ie) > 1 Then

                For k = 1 To 2
                    kk = NNelem(ie, k)
                    NvarP(Kcomp(kk)) = 6

                Next
            End If
        Next
        Return
    End Sub
    ''' <summary>
    ''' Applies the same rule as NvarPSet, but the caller supplies the order kcbuf and the result
    ''' array nvarb, so a trial order can be measured without touching Kcomp or NvarP.
    ''' </summary>
    Private Sub NvarPSet2(ByVal kcbuf() As Integer, ByRef nvarb() As Integer)
        '
        '***********************************************
        '*    各節点の節点自由度を設定する             *
        '***********************************************

        Dim ip As Integer
        Dim ie As Integer
        Dim k As Integer
        Dim kk As Integer

        For ip = 1 To Npoint
            nvarb(kcbuf(ip)) = 3
        Next

        For ie = 1 To Nelem
            If KindElem(ie) > 1 Then

                For k = 1 To 2
                    kk = NNelem(ie, k)
                    nvarb(kcbuf(kk)) = 6
                Next
            End If
        Next
        Return
    End Sub
    ''' <summary>
    ''' Chooses a node numbering that lowers the bandwidth returned in mb. It measures the identity
    ''' order as l0, then tries each axis as primary sort key with the other two as tie-breakers,
    ''' larger extent first, and keeps the trial with the smallest bandwidth. The winner replaces
    ''' the identity in Kcomp, and in NvarP for Ntype 3, only if it is strictly below l0; otherwise
    ''' mb = l0. KRcomp is always rebuilt as the inverse of Kcomp.
    ''' </summary>
    Private Sub PnumImproveNew(ByRef mb As Integer, ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        '
        '***************************************************
        '*    節点番号の最適化 New Version END            *
        '*             サブルーチンＭPNUMIMPROVENORY          *
        '***************************************************
        '
        Dim j As Integer     '汎用カウンタ
        Dim ix1 As Integer     '残りの２方向のインデックスの１つ
        Dim ix2 As Integer     '残りの２方向のインデックスの内の他の１つ
        Dim l As Integer     '汎用カウンタ
        Dim l0 As Integer     '作業変数
        Dim icen As Integer     '汎用カウンタ
        Dim il As Integer     '格納代表カウンタ
        Dim ip As Integer
        Dim ihc As Integer
        Dim bmin As Single     'AxisCheckの作業変数
        Dim srt2(3) As Integer     'Improveされた結果の配列をKcomp作成に至る前に保持するための場所
        Dim lsNew(3) As Integer     'Improveでの一時的作業場所
        '
        Dim iw(Npoint) As Integer     '並べ替えた節点番号の作業配列
        Dim ls(Npoint) As Integer     '節点自由度の作業配列
        Dim band(3) As Single

        'Kcomp,Krcomp及び 返り値として用いるNvarPが定義されていないので、ここで定義する
        ReDim Kcomp(Npoint), KRcomp(Npoint)

        ReDim NvarP(Npoint)
        For j = 1 To Npoint
            Kcomp(j) = j
        Next

        ' For Ntype 3 a node's DOF count depends on its elements, so BandWidth3 needs NvarP
        ' alongside the order.
        If Ntype = 3 Then NvarPSet2(Kcomp, NvarP)

        If Ntype < 3 Then
            Call BandWidth2(l0, Kcomp)
        Else
            Call BandWidth3(l0, Kcomp, NvarP)
        End If

        '描画チェックのオール。
        For ip = 1 To Nelem
            KdrawElem(ip) = 1
        Next

        '座標値の取得
        Call AxisCheck(1, Nelem, bmin, xbuf, ybuf, zbuf)

        ihc = 0
        For ip = 1 To 3
            lsNew(1) = ip

            'ix1,ix2を代入する
            Select Case ip
                Case 1
                    ix1 = 2
                    ix2 = 3
                Case 2
                    ix1 = 3
                    ix2 = 1
                Case 3
                    ix1 = 1
                    ix2 = 2
            End Select

            'bandの設定
            band(ix1) = AxisMax(ix1) - AxisMin(ix1)
            band(ix2) = AxisMax(ix2) - AxisMin(ix2)
            'bandの値を規準にしてMini-sortの方向を決める
            If band(ix1) > band(ix2) Then
                lsNew(2) = ix1
                lsNew(3) = ix2
            Else
                lsNew(2) = ix2
                lsNew(3) = ix1
            End If

            ShellSort2(lsNew, iw, xbuf, ybuf, zbuf)
            If Ntype = 3 Then NvarPSet2(iw, ls)

            If Ntype < 3 Then
                Call BandWidth2(mb, iw)
            Else
                Call BandWidth3(mb, iw, ls)
            End If

            l = 0
            ' The first trial is always kept, and later ones replace it only with a strictly
            ' smaller bandwidth, so on a tie the earlier axis wins.
            If ip = 1 Or mb < ihc Then
                l = 1
            End If

            '
            'l がゼロでない場合、並べ替えの方向を格納する
            '
            If l > 0 Then
                For il = 1 To 3
                    srt2(il) = lsNew(il)
                Next
                ihc = mb
            End If
        Next

        'このルーチンの始めに間違って求めたバンド幅を代入、もしくは（１、２、３）順に
        'ソートした場合のバンド幅のうちの小さい方をとる。
        If (ihc < l0) Then
            For ip = 1 To 3
                lsNew(ip) = srt2(ip)
            Next
            ShellSort2(lsNew, iw, xbuf, ybuf, zbuf)
            If Ntype = 3 Then NvarPSet2(iw, ls)
            If Ntype < 3 Then
                Call BandWidth2(mb, iw)
            Else
                Call BandWidth3(mb, iw, ls)
            End If
            For icen = 1 To Npoint
                Kcomp(icen) = iw(icen)
            Next
            If Ntype = 3 Then
                For j = 1 To Npoint
                    NvarP(j) = ls(j)
                Next
            End If
        Else
            mb = l0
        End If


        ' Builds the inverse map: Kcomp(j) = ip gives KRcomp(ip) = j, so Kcomp = (2, 3, 1) yields
        ' KRcomp = (3, 1, 2).
        For j = 1 To Npoint
            ip = Kcomp(j)
            KRcomp(ip) = j
        Next

    End Sub
    ''' <summary>
    ''' Estimates remaining time as b1 * rmesh / crate, formats it with TimConv and draws it at the
    ''' top left of PictureBox2 over a white background. For example, b1 = 120, rmesh = 50 and crate
    ''' = 10 give 600.
    ''' </summary>
    Private Sub ReqTime(ByVal crate As Single, ByVal rmesh As Single, _
                        ByVal b1 As Single)
        '***************************************
        '*       残り計算時間を表示する        *
        '*      サブルーチンＭREQTIME   *
        '***************************************
        Dim gr As Graphics = PictureBox2.CreateGraphics
        Dim pstr As String     ' 文字列を定義
        Dim tstr As String = ""

        ' 描画する文字列
        If b1 < 0 Then
            ' Treating b1 as seconds, a negative value is raised by one day (86400 seconds).
            b1 = b1 + 86400
        End If

        Dim trem As Single = b1 * rmesh / crate     '残り時間
        Call TimConv(tstr, trem)
        pstr = "残り " + tstr

        ' ----- 白下地作成
        gr.Clear(Color.White)

        ' --- 文字列表示
        Dim fnt As New System.Drawing.Font("ＭＳ ゴシック", 9.0!)
        gr.DrawString( _
            pstr, _
            fnt, _
            Brushes.Black, _
            1.0!, _
            1.0! _
        )

        ' ----- 破棄
        gr.Dispose() : fnt.Dispose()


    End Sub
    ''' <summary>
    ''' Creates SwK on file Fy, replacing any existing file, and writes the header. The header gives
    ''' the analysis type (MK when KindVEqua is 0, else MCK), the title, input file names, load and
    ''' deformation options, time parameters and the maximum M, C and K values. SwK is not closed
    ''' here because ResFile2 appends to it.
    ''' </summary>
    Private Sub ResFile1U()
        '
        '***********************************************************
        '*                     結果ファイルｕへの出力データ                       *
        '***********************************************************
        Dim str1 As String
        Dim str2 As String

        SwK = New StreamWriter(Fy)

        If KindVEqua = 0 Then
            str1 = "ＭＫ型"
        Else
            str1 = "ＭＣＫ型"
        End If

        str2 = "＜＜" + str1 + "部材３Ｄ弾塑性振動応答の解析結果＞＞"
        SwK.WriteLine(str2)
        SwK.WriteLine(Title)

        str2 = "［入力ﾃﾞｰﾀﾌｧｲﾙ］" + "," + Fm
        SwK.WriteLine(str2)

        str2 = "［Bars3Dデータファイル］" + "," + Fstruct
        SwK.WriteLine(str2)

        str2 = "［材料データファイル］" + "," + Fmat
        SwK.WriteLine(str2)

        If KindSLoad = 0 Then
            SwK.WriteLine("静荷重なし")
        Else
            SwK.WriteLine("静荷重有り")
        End If

        If KindDPL = 0 Then
            SwK.WriteLine("小変形計算を適用")
        Else
            SwK.WriteLine("大変形計算を適用")
        End If

        str2 = "＜パラメーター条件＞"
        SwK.WriteLine(str2)

        ' Str puts a leading space before non-negative numbers, so these comma-separated fields
        ' carry that space.
        str2 = "計算打切り時間" + "," + Str(TimeMax)
        SwK.WriteLine(str2)

        str2 = "計算時間間隔" + "," + Str(DTime)
        SwK.WriteLine(str2)

        str2 = "振動外力時間間隔の倍率" + "," + Str(NstepF)
        SwK.WriteLine(str2)

        str2 = "出力時間間隔の倍率" + "," + Str(Nstep)
        SwK.WriteLine(str2)

        str1 = "-------------------------------------------------------"
        SwK.WriteLine(str1)

        SwK.WriteLine("＊＊＊ 計算結果 ＊＊＊")

        str2 = "Ｍ行列要素の最大値" + "," + Str(RMmax)
        SwK.WriteLine(str2)

        If KindVEqua = 1 Then
            str2 = "Ｃ行列要素の最大値" + "," + Str(Cmax)
            SwK.WriteLine(str2)
        End If

        str2 = "Ｋ行列要素の最大値" + "," + Str(RKmax)
        SwK.WriteLine(str2)

    End Sub
    ''' <summary>
    ''' Appends one block for step istep at time TimeNew. The block holds the vibration load rows
    ''' for each node in KPvib, or "なし" when kh is -2 or below, and the displacements of every node.
    ''' It also updates the running maxima of loads and displacements with their node and time.
    ''' </summary>
    Private Sub ResFile2(ByVal kh As Integer, ByVal istep As Integer)
        '
        '*********************************************************
        '*                       出力結果ファイル２への出力データ                *
        '*           Subroutine  RESFILE2 (KH)                    *
        '*           KH      :フェーズに対する制御量ｋｈ      *
        '*                    （ ＝－１：内部処理１のフェーズ）*
        '*********************************************************

        Dim str0 As String
        Dim str1 As String
        Dim str2 As String
        Dim i As Integer     '汎用カウンタ
        Dim n As Integer     'ndi
        Dim ldof As Integer     'lDoF
        Dim idl As Integer     'IDl
        Dim ik As Integer     'ig
        Dim nk As Integer     '汎用カウンター
        Dim ngi As Integer     'ngi = NgiB
        Dim NvarC As Integer     'NvarC , NgiB  は節点自由度１個を表す。
        Dim fload As Single     '振動外力
        Dim td As Single     '時間
        Dim dd As Single     '変位
        Dim drd() As Single     '合成変位
        ReDim drd(6)

        '
        'Time Meshのセット
        '
        str0 = "-------------------------------------------------------"
        str1 = "＜時間メッシュ番号、時間＞"
        SwK.WriteLine(str0)
        str2 = str1 + "," + Str(istep) + "," + Str(TimeNew)
        SwK.WriteLine(str2)
        SwK.WriteLine("＜振動外力データ＞")

        '
        'ForcePrintの出力データ
        '
        str1 = "時間、"
        td = TimeNew

        ' The header names forces or accelerations according to KindLvib and three or six
        ' components according to Ntype, while each row writes Ndim values.
        If kh > -2 Then
            If KindLvib = 0 Then
                If Ntype = 1 Then
                    str2 = str1 + "節点番号、各方向外力（X、Y、Z）"
                Else
                    str2 = str1 + "節点番号、各方向外力（X、Y、Z、θx、θy、θz）"
                End If
            Else
                If Ntype = 1 Then
                    str2 = str1 + "節点番号、各方向加速度（X、Y、Z）"
                Else
                    str2 = str1 + "節点番号、各方向加速度（X、Y、Z、θx、θy、θz）"
                End If
            End If

            SwK.WriteLine(str2)

            For i = 1 To NPvib
                str2 = Str(td) + ",  " + Str(KPvib(i))

                For n = 1 To Ndim
                    fload = FLoadVibX(i, n)
                    str2 = str2 + ",  " + Str(fload)

                    ' Maxima compare magnitudes but store the signed value, so -5 replaces 3 and
                    ' is kept as -5.
                    If Abs(fload) > Abs(FLvibMax(n)) Then
                        FLvibMax(n) = fload
                        KFLvibMax(n) = KPvib(i)
                        TFLvibMax(n) = td
                    End If

                Next

                SwK.WriteLine(str2)
            Next
        Else
            SwK.WriteLine("  なし")
        End If

        '
        'Disp1, Disp2 Printoutの出力データ
        '
        If Ntype = 1 Then
            str2 = str1 + "節点番号、δX、δY、δZ"
        Else
            str2 = str1 + "節点番号、δX、δY、δZ、θx、θy、θz"
        End If
        SwK.WriteLine("＜変位データ＞")

        SwK.WriteLine(str2)

        For i = 1 To Npoint
            str2 = Str(td) + ",  " + Str(i)

            ' ldof is the node's first original DOF minus one, found as in MatrixReduct. Lcomp
            ' turns each DOF into its reduced equation ik, and a restrained DOF gives ik = 0.
            If Ntype < 3 Then
                ldof = Ndim * (i - 1)
                NvarC = Ndim
            Else
                ldof = LrD(i) - 1
                NvarC = NvarPD(i)
            End If
            dd = 0.0#

            For nk = 1 To NvarC
                idl = ldof + nk
                ik = Lcomp(idl)
                ' The value is TfS plus the step displacement Disp2 for small deformation (KindDPL
                ' = 0), or TfS plus the accumulated total TfxAll otherwise.
                If KindDPL = 0 Then
                    fload = TfS(idl) + Disp2(ik)
                Else
                    fload = TfS(idl) + TfxAll(ik)
                End If
                str2 = str2 + ",  " + Str(fload)
                drd(nk) = fload
                ' Only the first three components, the translations, enter the resultant, so 3, 4
                ' and 0 give drd(0) = 5.
                If nk < 4 Then dd += fload * fload
            Next

            SwK.WriteLine(str2)
            '合成変位の算定と代入
            drd(0) = Sqrt(dd)

            '各方向データの記録と書き込み
            For ngi = 0 To NvarC
                If Abs(drd(ngi)) > Abs(DispMax(ngi)) Then
                    DispMax(ngi) = drd(ngi)
                    KDispMax(ngi) = i
                    TDispMax(ngi) = td
                End If
            Next

        Next

        Return
    End Sub

End Class
