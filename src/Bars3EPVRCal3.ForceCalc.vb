' Derives element end forces, stresses and support reactions from the Disp1/Disp2 arrays and the
' element matrices, writes them as comma-separated lines to SwK, and tracks their extremes.
' ForceCalc first gathers nodal values into TfD, either totals (TfS plus Disp2) or increments
' (Disp2 - Disp1). It then multiplies Ekb by Efb from ElemMatrix2 for each element, adds
' EForceOld, derives axial, bending, shear and Mises-type values per end, and stores SigmaNew and
' EForceNew. When output is on, each end is printed through ForceOut and folded into the running
' extremes by FMaxMin, whose ByRef flag makes the first call seed the Zf/KE/KP/Tf arrays.
' ForceCalc2 multiplies TfD by the skyline-stored Tk, adds TfOld, derives reactions into FdirOut
' and prints nodes and reactions through ForceOut2.
Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keeps running extremes of one element end's results in the Zf/KE/KP/Tf arrays, as FMaxMin
    ''' does but without the smb slot. With ic = 0 every tracked slot is seeded from this call, with
    ''' the element recorded as 1 and the time as 0. It then sets ic to 1 so the caller's next call
    ''' compares instead. Later calls replace a minimum when c is below it, or a maximum when c is
    ''' above it, recording ie, ii and the time c1.
    ''' </summary>
    Private Sub FMaxMinx(ByRef ic As Integer, ByVal ie As Integer, ByVal ii As Integer, ByVal jj As Integer, ByVal c1 As Single, ByVal zbuf() As Single)

        '*** Max.-Min. Wert
        '    ic = 0 (最初) の時に初期値の付与

        Dim c As Single

        If ic = 0 Then
            ' Ntype 1 reads five values: zbuf(0), EForce(jj+1) to EForce(jj+3), and zbuf(1). The
            ' first four get both a maximum and a minimum slot, while zbuf(1) gets only a maximum,
            ' in slot 4.
            If Ntype = 1 Then
                For kk As Integer = 0 To 4
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 4
                            c = zbuf(1)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 4 Then
                        KEfmax(kk) = 1
                        KEfmin(kk) = 1
                        KPfmax(kk) = ii
                        KPfmin(kk) = ii
                        Zfmax(kk) = c
                        Zfmin(kk) = c
                        Tfmax(kk) = 0.0!
                        Tfmin(kk) = 0.0!
                    Else
                        KEfmax(4) = 1
                        KPfmax(4) = ii
                        Zfmax(4) = c
                        Tfmax(4) = 0.0!
                    End If
                Next kk
            Else
                ' Other types read thirteen values: zbuf(0), EForce(jj+1..jj+6) and zbuf(1..6).
                ' Slots 0-6 keep a maximum and a minimum. zbuf(1) and zbuf(3) feed the maxima of
                ' slots 7 and 8, and zbuf(2) and zbuf(4) feed their minima. zbuf(5) and zbuf(6)
                ' feed the maxima of slots 9 and 10 through kk - 2.
                For kk As Integer = 0 To 12
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 7 To 12
                            c = zbuf(kk - 6)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 7 Then
                        KEfmax(kk) = 1
                        KEfmin(kk) = 1
                        KPfmax(kk) = ii
                        KPfmin(kk) = ii
                        Zfmax(kk) = c
                        Zfmin(kk) = c
                        Tfmax(kk) = 0.0!
                        Tfmin(kk) = 0.0!
                    ElseIf kk < 11 Then
                        Select Case kk
                            Case 7
                                KEfmax(7) = 1
                                KPfmax(7) = ii
                                Zfmax(7) = c
                                Tfmax(7) = 0.0!
                            Case 8
                                KEfmin(7) = 1
                                KPfmin(7) = ii
                                Zfmin(7) = c
                                Tfmin(7) = 0.0!
                            Case 9
                                KEfmax(8) = 1
                                KPfmax(8) = ii
                                Zfmax(8) = c
                                Tfmax(8) = 0.0!
                            Case 10
                                KEfmin(8) = 1
                                KPfmin(8) = ii
                                Zfmin(8) = c
                                Tfmin(8) = 0.0!
                        End Select
                    Else
                        KEfmax(kk - 2) = 1
                        KPfmax(kk - 2) = ii
                        Zfmax(kk - 2) = c
                        Tfmax(kk - 2) = 0.0!
                    End If
                Next kk
            End If

            ' Set only here, so seeding happens once per zero flag; the caller's ByRef variable
            ' carries the change to its next call.
            ic = 1
        Else
            If Ntype = 1 Then
                For kk As Integer = 0 To 4
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 4
                            c = zbuf(1)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 4 Then
                        ' The ElseIf loses nothing: after seeding, min is never above max, so a
                        ' value below the minimum cannot also exceed the maximum.
                        If c < Zfmin(kk) Then
                            KEfmin(kk) = ie
                            KPfmin(kk) = ii
                            Zfmin(kk) = c
                            Tfmin(kk) = c1
                        ElseIf c > Zfmax(kk) Then
                            KEfmax(kk) = ie
                            KPfmax(kk) = ii
                            Zfmax(kk) = c
                            Tfmax(kk) = c1
                        End If
                    Else
                        ' Slot 4 has only a maximum, so a smaller zbuf(1) is simply ignored.
                        If c > Zfmax(4) Then
                            KEfmax(4) = ie
                            KPfmax(4) = ii
                            Zfmax(4) = c
                            Tfmax(4) = c1
                        End If
                    End If
                Next kk
            Else
                For kk As Integer = 0 To 12
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 7 To 12
                            c = zbuf(kk - 6)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 7 Then
                        If c < Zfmin(kk) Then
                            KEfmin(kk) = ie
                            KPfmin(kk) = ii
                            Zfmin(kk) = c
                            Tfmin(kk) = c1
                        ElseIf c > Zfmax(kk) Then
                            KEfmax(kk) = ie
                            KPfmax(kk) = ii
                            Zfmax(kk) = c
                            Tfmax(kk) = c1
                        End If
                    ElseIf kk < 11 Then
                        ' kk 7 and 9 only raise maxima and kk 8 and 10 only lower minima. Slot 7
                        ' therefore pairs the maximum of zbuf(1) with the minimum of zbuf(2), and
                        ' slot 8 does the same for zbuf(3) and zbuf(4).
                        Select Case kk
                            Case 7
                                If c > Zfmax(7) Then
                                    KEfmax(7) = ie
                                    KPfmax(7) = ii
                                    Zfmax(7) = c
                                    Tfmax(7) = c1
                                End If
                            Case 8
                                If c < Zfmin(7) Then
                                    KEfmin(7) = ie
                                    KPfmin(7) = ii
                                    Zfmin(7) = c
                                    Tfmin(7) = c1
                                End If
                            Case 9
                                If c > Zfmax(8) Then
                                    KEfmax(8) = ie
                                    KPfmax(8) = ii
                                    Zfmax(8) = c
                                    Tfmax(8) = c1
                                End If
                            Case 10
                                If c < Zfmin(8) Then
                                    KEfmin(8) = ie
                                    KPfmin(8) = ii
                                    Zfmin(8) = c
                                    Tfmin(8) = c1
                                End If
                        End Select
                    Else
                        ' kk 11 and 12 land in slots 9 and 10; for example kk = 11 reads zbuf(5)
                        ' and can update Zfmax(9).
                        If c > Zfmax(kk - 2) Then
                            KEfmax(kk - 2) = ie
                            KPfmax(kk - 2) = ii
                            Zfmax(kk - 2) = c
                            Tfmax(kk - 2) = c1
                        End If
                    End If
                Next kk
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same extreme tracking as FMaxMinx, plus the magnitude of smb in a maximum-only slot: 5 for
    ''' Ntype 1, 11 otherwise, each the first index past the slots the loop fills. ForceCalc calls
    ''' it once per element end, with ie as the element, ii as the node, jj as the end's offset into
    ''' EForce and c1 as the current time.
    ''' </summary>
    Private Sub FMaxMin(ByRef ic As Integer, ByVal ie As Integer, ByVal ii As Integer, ByVal jj As Integer, ByVal c1 As Single, ByVal smb As Single, ByVal zbuf() As Single)

        '*** Max.-Min. Wert
        '    ic = 0 (最初) の時に初期値の付与

        Dim c As Single

        If ic = 0 Then
            If Ntype = 1 Then
                For kk As Integer = 0 To 4
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 4
                            c = zbuf(1)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 4 Then
                        KEfmax(kk) = 1
                        KEfmin(kk) = 1
                        KPfmax(kk) = ii
                        KPfmin(kk) = ii
                        Zfmax(kk) = c
                        Zfmin(kk) = c
                        Tfmax(kk) = 0.0!
                        Tfmin(kk) = 0.0!
                    Else
                        KEfmax(4) = 1
                        KPfmax(4) = ii
                        Zfmax(4) = c
                        Tfmax(4) = 0.0!
                    End If
                Next kk
                KEfmax(5) = 1
                KPfmax(5) = ii
                ' Seeded with the absolute value, so an smb of -120 is stored as 120.
                Zfmax(5) = System.Math.Abs(smb)
                Tfmax(5) = 0.0!
            Else
                For kk As Integer = 0 To 12
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 7 To 12
                            c = zbuf(kk - 6)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 7 Then
                        KEfmax(kk) = 1
                        KEfmin(kk) = 1
                        KPfmax(kk) = ii
                        KPfmin(kk) = ii
                        Zfmax(kk) = c
                        Zfmin(kk) = c
                        Tfmax(kk) = 0.0!
                        Tfmin(kk) = 0.0!
                    ElseIf kk < 11 Then
                        Select Case kk
                            Case 7
                                KEfmax(7) = 1
                                KPfmax(7) = ii
                                Zfmax(7) = c
                                Tfmax(7) = 0.0!
                            Case 8
                                KEfmin(7) = 1
                                KPfmin(7) = ii
                                Zfmin(7) = c
                                Tfmin(7) = 0.0!
                            Case 9
                                KEfmax(8) = 1
                                KPfmax(8) = ii
                                Zfmax(8) = c
                                Tfmax(8) = 0.0!
                            Case 10
                                KEfmin(8) = 1
                                KPfmin(8) = ii
                                Zfmin(8) = c
                                Tfmin(8) = 0.0!
                        End Select
                    Else
                        KEfmax(kk - 2) = 1
                        KPfmax(kk - 2) = ii
                        Zfmax(kk - 2) = c
                        Tfmax(kk - 2) = 0.0!
                    End If
                Next kk
                KEfmax(11) = 1
                KPfmax(11) = ii
                Zfmax(11) = System.Math.Abs(smb)
                Tfmax(11) = 0.0!
            End If

            ic = 1
        Else
            If Ntype = 1 Then
                For kk As Integer = 0 To 4
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 4
                            c = zbuf(1)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 4 Then
                        If c < Zfmin(kk) Then
                            KEfmin(kk) = ie
                            KPfmin(kk) = ii
                            Zfmin(kk) = c
                            Tfmin(kk) = c1
                        ElseIf c > Zfmax(kk) Then
                            KEfmax(kk) = ie
                            KPfmax(kk) = ii
                            Zfmax(kk) = c
                            Tfmax(kk) = c1
                        End If
                    Else
                        If c > Zfmax(4) Then
                            KEfmax(4) = ie
                            KPfmax(4) = ii
                            Zfmax(4) = c
                            Tfmax(4) = c1
                        End If
                    End If
                Next kk
                ' Compared by magnitude too, so the slot records the largest |smb| whatever its
                ' sign.
                If System.Math.Abs(smb) > Zfmax(5) Then
                    KEfmax(5) = ie
                    KPfmax(5) = ii
                    Zfmax(5) = System.Math.Abs(smb)
                    Tfmax(5) = c1
                End If
            Else
                For kk As Integer = 0 To 12
                    Select Case kk
                        Case 0
                            c = zbuf(0)
                        Case 7 To 12
                            c = zbuf(kk - 6)
                        Case Else
                            c = EForce(jj + kk)
                    End Select
                    If kk < 7 Then
                        If c < Zfmin(kk) Then
                            KEfmin(kk) = ie
                            KPfmin(kk) = ii
                            Zfmin(kk) = c
                            Tfmin(kk) = c1
                        ElseIf c > Zfmax(kk) Then
                            KEfmax(kk) = ie
                            KPfmax(kk) = ii
                            Zfmax(kk) = c
                            Tfmax(kk) = c1
                        End If
                    ElseIf kk < 11 Then
                        Select Case kk
                            Case 7
                                If c > Zfmax(7) Then
                                    KEfmax(7) = ie
                                    KPfmax(7) = ii
                                    Zfmax(7) = c
                                    Tfmax(7) = c1
                                End If
                            Case 8
                                If c < Zfmin(7) Then
                                    KEfmin(7) = ie
                                    KPfmin(7) = ii
                                    Zfmin(7) = c
                                    Tfmin(7) = c1
                                End If
                            Case 9
                                If c > Zfmax(8) Then
                                    KEfmax(8) = ie
                                    KPfmax(8) = ii
                                    Zfmax(8) = c
                                    Tfmax(8) = c1
                                End If
                            Case 10
                                If c < Zfmin(8) Then
                                    KEfmin(8) = ie
                                    KPfmin(8) = ii
                                    Zfmin(8) = c
                                    Tfmin(8) = c1
                                End If
                        End Select
                    Else
                        If c > Zfmax(kk - 2) Then
                            KEfmax(kk - 2) = ie
                            KPfmax(kk - 2) = ii
                            Zfmax(kk - 2) = c
                            Tfmax(kk - 2) = c1
                        End If
                    End If
                Next kk
                If System.Math.Abs(smb) > Zfmax(11) Then
                    KEfmax(11) = ie
                    KPfmax(11) = ii
                    Zfmax(11) = System.Math.Abs(smb)
                    Tfmax(11) = c1
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Recomputes every element's end forces and stresses for the current step and, when kind &gt;
    ''' 0, prints them and updates the running extremes. The order is fixed: TfD is gathered first,
    ''' then each element is processed end by end. EForce holds the element's current forces until
    ''' they are copied to EForceNew.
    ''' </summary>
    Private Sub ForceCalc(ByVal istep As Integer, ByVal kind As Integer)

        '*** 軸力・応力の計算

        '     istep = 0,  total
        '             1,  increment

        '     kind  = 0,  荷重の出力なし
        '             1,  荷重の出力あり
        '               (但し、Tecplot用の出力なし)

        Dim s1, s2 As String
        Dim ne, ie, ii, inc, ic0, jj, kk, ll, nmat, ib, ibb, ibb2, ibb3 As Integer
        Dim Area, y1, y2, yc, sy, s, temp, sum As Double
        Dim smb, sxU, sxL, sx, ty, tz As Single
        Dim smize As Single
        Dim smbx(4), sm(6), smax(2), smin(2), tauy(2), tauz(2) As Single
        Dim sxB1, syB1, sxB2, syB2 As Double
        Dim bf(6) As Double

        s1 = ""

        'Disp1() & Disp2() --> TfD()

        For ii = 1 To Nall
            ' TfD is cleared over all Nall entries, so components not written by the gather below
            ' stay zero.
            TfD(ii) = 0.0#
        Next ii

        ' The header columns follow the order in which ForceOut writes its values for the same
        ' Ntype.
        If kind > 0 Then
            s2 = "時間、"

            If Ntype = 1 Then
                s1 = s2 + "要素No.、節点No.、σf、軸力、ＦyB、ＦzB、τA、σmises、降伏点超過"
            Else
                s1 = s2 + "要素No.、節点No.、σf、軸力、ＦyB、ＦzB、ＭxB、ＭyB、ＭzB"
                s1 = s1 + "、     σbU、σbL、σAU、σAL、τA、τp、σmises、降伏点超過"
            End If

            SwK.WriteLine("----------------------------------------------")
            SwK.WriteLine("＊＊ 応力・軸力等の出力 ＊＊")
            SwK.WriteLine(s1)
        End If

        For ie = 1 To Npoint

            'KcompIdのStress(軸力等)出力 ( Ntype=1 & 2 & 3(平面問題) )
            '                   <--- Elem.IdのStress計算結果

            If Ntype < 3 Then
                ' For Ntype 1 and 2 each point has Ndim components: ll indexes Lcomp in point
                ' order, while jj places the values at the Kcomp node position. For Ntype 3 both
                ' offsets and the count come from LrD, Lr and NvarPD for that point.
                ll = Ndim * (ie - 1)              'Elem.Id
                jj = Ndim * (Kcomp(ie) - 1)       'Node.Id
                ibb = Ndim
            Else
                ll = LrD(ie) - 1                  'Elem.Id
                jj = Lr(ie) - 1                   'Node.Id
                ibb = NvarPD(ie)
            End If

            For ib = 1 To ibb
                ibb2 = ll + ib
                ibb3 = jj + ib
                If istep = 0 Then
                    ' Total mode adds TfS to the Disp2 entry selected through Lcomp; increment
                    ' mode takes Disp2 - Disp1 at the same Lcomp index.
                    TfD(ibb3) = TfS(ibb2) + Disp2(Lcomp(ibb2))
                Else
                    ' ibb is reused as a temporary here. The For bound was evaluated at loop
                    ' entry, so the iteration count is unaffected, but ibb no longer holds the
                    ' count afterwards.
                    ibb = Lcomp(ibb2)
                    TfD(ibb3) = Disp2(ibb) - Disp1(ibb)
                End If
            Next ib
        Next ie

        '** 時間の設定

        inc = 1
        ' ic0 is 0 only at time zero, so the first FMaxMin call of that step seeds the extremes
        ' and flips ic0 to 1 for all later ends. At any other time every call just compares.
        If TimeNew = 0.0! Then ic0 = 0 Else ic0 = 1

        '***********************
        '*** 応力の計算ルーチン
        '***********************

        ' Number of end components copied into bf
        ibb = Ndim

        ' ElemMatrix2 with inc = 1 fills Ekb and Efb, and their product gives EForce over Nvar
        ' components. The two halves of EForce, offset by Ndim, belong to end 1 and end 2.
        For ne = 1 To Nelem

            '** 各要素毎<ローカル座標系>の剛性マトリックス [KB] and 荷重ベクトル {EfB}の作成

            ElemMatrix2(ne, inc)

            '** 各要素の節点力成分 {EForce}    <---- [kb]*{EfB}

            For jj = 1 To Nvar         '  for {EForce}
                sum = 0.0
                For kk = 1 To Nvar     '  for {disp}
                    ' Accumulated in Double and narrowed to Single only when stored.
                    sum = sum + Ekb(jj, kk) * Efb(kk)
                Next kk
                EForce(jj) = CSng(sum)
            Next jj

            nmat = NumMat(ne)            '  for {DataMat}
            ' Column 4 of DataMat serves as the cross-section area; every stress division below
            ' needs it to be non-zero.
            Area = DataMat(nmat, 4)     '  for {DataMat}

            '** {EForce} to {EForceNew}

            For ii = 1 To 2
                ' From here ie is the end's node number, used for output and extreme tracking, no
                ' longer the point index of the gather loop.
                ie = NNelem(ne, ii)
                ll = Ndim * (ii - 1)

                For kk = 1 To ibb
                    ' bf takes the end's first Ndim components; only the first three, or all six
                    ' for beams, are accumulated below.
                    bf(kk) = EForce(ll + kk)
                Next kk

                '> 要素荷重 change the direction(local coord.) of y' & z'
                If ii = 1 Then bf(1) = -bf(1)   '◆180505ミス

                '> 要素内力(前ステップ)+要素内力(増分)
                For kk = 1 To 3
                    jj = ll + kk
                    ' Adds this step's contribution to the previous force at the same index, so
                    ' EForce now holds totals and EForceOld must hold the prior step's values.
                    EForce(jj) = CSng(bf(kk) + EForceOld(ne, jj))
                Next kk

                ' Axial force over area; for example 2000 / 50 gives sm(0) = 40.
                sm(0) = CSng(EForce(ll + 1) / Area)

                '** Check whether 'Beam type'

                ib = 0
                ' Ntype 1 never counts as a beam, Ntype 2 always does, and Ntype 3 does only when
                ' KindElem exceeds 1.
                Select Case Ntype
                    Case 2      ' 3D-Frame Elem.
                        ib = 1
                    Case 3      ' 2D or 3D-Axisymmetric Elem.
                        If KindElem(ne) > 1 Then ib = 1
                End Select

                If ib = 0 Then

                    'Not beam element

                    If Ntype = 3 Then   ' Axisymmetric solid Elem.

                        For kk = 1 To 6
                            sm(kk) = 0.0!
                        Next kk
                        ' Without bending, both combined values equal the axial stress and the
                        ' extremes collapse to sm(0).
                        sm(3) = sm(0)
                        sm(4) = sm(0)
                        smax(ii) = sm(0) : smin(ii) = sm(0) : smize = 0.0!
                    End If

                Else

                    'Beam element

                    For kk = 4 To 6
                        jj = ll + kk
                        EForce(jj) = CSng(bf(kk) + EForceOld(ne, jj))
                    Next kk

                    ' Section-edge bending terms: component 5 is divided by DataMat columns 8 and
                    ' 9, and component 6 by columns 10 and 11. The sign is flipped on the first
                    ' term of each pair.
                    sxB1 = -EForce(ll + 5) / DataMat(nmat, 8)
                    sxB2 = EForce(ll + 5) / DataMat(nmat, 9)
                    syB1 = -EForce(ll + 6) / DataMat(nmat, 10)
                    syB2 = EForce(ll + 6) / DataMat(nmat, 11)

                    '>> σb,  σx = (Fx) + (My+Mz)

                    smbx(1) = CSng(sm(0) + RateSigma * (sxB1 + syB1))
                    smbx(2) = CSng(sm(0) + RateSigma * (sxB1 + syB2))
                    smbx(3) = CSng(sm(0) + RateSigma * (sxB2 + syB1))
                    smbx(4) = CSng(sm(0) + RateSigma * (sxB2 + syB2))

                    ' Seeds both extremes from the first corner combination, then widens them. For
                    ' example, sm(0) = 40, RateSigma = 1, sxB = ±10 and syB = ±5 give 25, 35, 45
                    ' and 55, so smax = 55 and smin = 25.
                    For kk = 1 To 4
                        If kk = 1 Then
                            smax(ii) = smbx(kk)
                            smin(ii) = smbx(kk)
                        Else
                            If smbx(kk) > smax(ii) Then
                                smax(ii) = smbx(kk)
                            ElseIf smbx(kk) < smin(ii) Then
                                smin(ii) = smbx(kk)
                            End If
                        End If
                    Next kk

                    ' Torsion term: the magnitude of component 4 over DataMat column 14. It feeds
                    ' both shear values below and is reported again as sm(6).
                    smize = Math.Abs(EForce(ll + 4)) / DataMat(nmat, 14)

                    ' Repeats the four combinations without RateSigma or axial stress. The loop
                    ' leaves the largest in sm(1) and the smallest in sm(2), so sm(3..5) serve
                    ' only as staging here.
                    sm(1) = CSng(sxB1 + syB1)
                    sm(2) = sm(1)
                    sm(3) = CSng(sxB1 + syB2)
                    sm(4) = CSng(sxB2 + syB1)
                    sm(5) = CSng(sxB2 + syB2)

                    For kk = 3 To 5
                        If sm(kk) > sm(1) Then
                            sm(1) = sm(kk)
                        ElseIf sm(kk) < sm(2) Then
                            sm(2) = sm(kk)
                        End If
                    Next kk

                    ' Adds the axial stress back to the bending extremes; sm(5) is replaced later
                    ' by the shear value.
                    sm(3) = sm(1) + sm(0)
                    sm(4) = sm(2) + sm(0)
                    sm(6) = Math.Abs(EForce(ll + 4)) / DataMat(nmat, 14)
                End If

                '> 新しい相当応力計算法
                '> τyz，τzx
                y1 = Math.Abs(EForce(ll + 2)) * DataMat(nmat, 12) / Area
                ' Each transverse force magnitude is scaled by its DataMat factor (columns 12 and
                ' 13) and divided by the area. The torsion term is added and the sum is scaled by
                ' RateTau.
                y2 = Math.Abs(EForce(ll + 3)) * DataMat(nmat, 13) / Area
                tauy(ii) = CSng(RateTau * (y1 + smize))
                tauz(ii) = CSng(RateTau * (y2 + smize))

                '> Mises応力の計算
                '  {(σ+τp)^2} + 3*{τyz^2+τzx^2}
                sy = 3.0# * (Math.Pow(tauy(ii), 2.0) + Math.Pow(tauz(ii), 2.0))    '*** 2010.01.18 欠陥の修正
                ' The Mises-type value is evaluated at both extremes and the larger is kept. For
                ' example, smax = 100, smin = -50 and tauy = tauz = 10 give sy = 600 and roots
                ' 102.96 and 55.68, so smb is about 102.96.
                y1 = Math.Sqrt(Math.Pow(smax(ii), 2.0) + sy)
                y2 = Math.Sqrt(Math.Pow(smin(ii), 2.0) + sy)
                If y1 > y2 Then
                    smb = CSng(y1)
                Else
                    smb = CSng(y2)
                End If

                ' s is the resultant of the two transverse forces, and yc is their column 12/13
                ' factors weighted by each force's magnitude. The zero test avoids 0/0 when both
                ' forces vanish. For example, forces 3 and 4 with factors 1.5 and 2 give s = 5 and
                ' yc = 12.5 / 7, about 1.786.
                y1 = Math.Abs(EForce(ll + 2))
                y2 = Math.Abs(EForce(ll + 3))
                s = Math.Sqrt(y1 * y1 + y2 * y2)             '◆ σA max
                temp = y1 + y2                               '◆ Ｍx + Ｍy  (Hアリ試験片でMisesが異なる現象)
                If temp = 0.0# Then
                    yc = 0.0#
                Else
                    yc = (y1 * DataMat(nmat, 12) + y2 * DataMat(nmat, 13)) / temp
                End If

                ' Ntype 1 puts this shear value in sm(1) and replaces smb with the plain axial
                ' stress magnitude. Other types store it in sm(5), overwriting the bending
                ' combination held there.
                If Ntype = 1 Then
                    sm(1) = CSng(yc * s / Area)
                    smb = Math.Abs(sm(0))
                Else
                    sm(5) = CSng(yc * s / Area)       '◆ σA max
                End If

                '> ステップ毎の<応力成分>出力

                If kind > 0 Then
                    ' ForceOut receives element, node, end index and EForce offset, while FMaxMin
                    ' receives element, node and offset, both with the current time. ic0 goes
                    ' ByRef, so a seeding call updates it for the next end.
                    ForceOut(ne, ie, ii, ll, TimeNew, smb, sm)
                    FMaxMin(ic0, ne, ie, ll, TimeNew, smb, sm)
                End If

                '** Von Mises stress for stress extrapolation

                If Ntype = 1 Then
                    SigmaNew(ne, ii) = smb
                Else
                    ' Other types take the bending extreme of larger magnitude (smin on a tie) and
                    ' give the result its sign. For example, smax = 40, smin = -60 and no shear
                    ' give sx = -60 and SigmaNew = -60.
                    sxU = smax(ii)
                    sxL = smin(ii)
                    If Math.Abs(sxU) > Math.Abs(sxL) Then
                        sx = sxU
                    Else
                        sx = sxL
                    End If
                    ty = tauy(ii)
                    tz = tauz(ii)
                    SigmaNew(ne, ii) = CSng(Math.Sqrt(sx * sx + 3.0! * (ty * ty + tz * tz)))
                    If sx < 0.0! Then SigmaNew(ne, ii) = -SigmaNew(ne, ii)
                End If
            Next ii

            '** {EForce}jj --> {EForceNew}ij 更新

            For jj = 1 To Nvar
                ' Copied only after both ends are done, so EForceNew receives the totals of both
                ' ends.
                EForceNew(ne, jj) = EForce(jj)
            Next jj

        Next ne

    End Sub

    ''' <summary>
    ''' Multiplies TfD by the banded matrix in Tk and adds TfOld to get nodal forces, then derives
    ''' reactions at restrained components. When kind &gt; 0 it prints every node and then each
    ''' restraint. TfD is overwritten with forces here, so ForceCalc's gather must run before this
    ''' call for the product to use current values.
    ''' </summary>
    Private Sub ForceCalc2(ByVal istep As Integer, ByVal kind As Integer, ByVal mb As Integer)

        '** Total供試体の反力を計算する
        '
        '>節点ベクトルの全節点出力
        '>反力の計算・出力

        '     istep = 0,  total
        '             1,  increment
        '     kind  = 0,  Stress・反力等の出力なし
        '             1,  Stress・反力等の出力あり (但し、Tecplot用の出力なし)
        '     mb          ３項対角化の帰線幅

        Dim s2 As String
        Dim ie, ii, inc, jj, kk, ll, nn As Integer
        Dim fx, c1 As Single
        Dim buf(Nall) As Single

        '** Initialization

        s2 = "時間、"
        c1 = TimeNew

        For ii = 1 To NumEff0
            ' Tk is cleared over NumEff0 entries before the ElemMatrix2/Store pass over all
            ' elements; the product below reads Tk.
            Tk(ii) = 0.0#
        Next ii

        inc = 0

        For ie = 1 To Nelem
            ElemMatrix2(ie, inc)
            Store()
        Next ie

        '***********
        '*** TfD(ii) --->  Tf(i)  <-- STf(jj, ii)*TfD(ii)
        '*** Product of Td() & KBtri().

        For jj = 1 To Nall
            fx = 0.0!
            ' Upper part of row jj covers columns jj to jj + nn - 1, clipped at Nall. Idiag0(ie)
            ' indexes column ie's diagonal, and entry (jj, ie) sits ie - jj places before it. That
            ' entry exists only if its index lies after Idiag0(ie - 1).
            nn = mb
            If jj + mb - 1 > Nall Then
                nn = Nall - jj + 1
            End If

            '     ２項対角の計算

            For ii = 1 To nn
                ie = jj + ii - 1
                ll = Idiag0(ie) - ie
                kk = ll + jj
                ' For example, Idiag0(4) = 10 and Idiag0(3) = 7: row 2 gives kk = 10 - 4 + 2 = 8 >
                ' 7, so Tk(8) is used, while row 1 gives 7 and is skipped.
                If kk > Idiag0(ie - 1) Then
                    fx = CSng(fx + Tk(kk) * TfD(ie))
                End If
            Next ii

            ' The lower part uses symmetry: entries (ie, jj) for up to mb - 1 rows above jj are
            ' read from column jj, with the same skyline test against Idiag0(jj - 1).
            nn = jj - 1
            If nn > mb - 1 Then nn = mb - 1
            If nn > 0 Then
                ll = Idiag0(jj) - jj
                For ii = 1 To nn
                    ie = jj - ii
                    kk = ll + ie
                    If kk > Idiag0(jj - 1) Then
                        fx = CSng(fx + Tk(kk) * TfD(ie))
                    End If
                Next ii
            End If

            buf(jj) = fx  '--> TfD

        Next jj

        For jj = 1 To Nall
            ' Adding TfOld makes TfD the force vector; buf keeps a Single copy for printing.
            TfD(jj) = buf(jj) + TfOld(jj)
            buf(jj) = CSng(TfD(jj))
        Next jj

        '**** 反力・支点力の出力 ****

        For ii = 1 To Nbound
            If Ntype < 3 Then
                ' Same node offsets as ForceCalc's gather: Ndim components at the Kcomp position
                ' for Ntype 1 and 2, and Lr with NvarP for Ntype 3.
                ll = Ndim * (Kcomp(Nrest(ii)) - 1)
                nn = Ndim
            Else
                jj = Nrest(ii)
                ll = Lr(jj) - 1
                nn = NvarP(Kcomp(jj))
            End If
            For kk = 1 To nn
                ' Only components with positive Jdirect count as restrained. The reaction is the
                ' computed force minus Fdirect, and buf at that position becomes Fdirect, so the
                ' all-node listing shows Fdirect there. Components without positive Jdirect leave
                ' FdirOut as it was.
                If Jdirect(ii, kk) > 0 Then
                    jj = ll + kk
                    fx = CSng(TfD(jj))

                    buf(jj) = Fdirect(ii, kk)
                    FdirOut(ii, kk) = fx - buf(jj)
                End If
            Next kk
        Next ii

        If kind > 0 Then
            If Ntype = 1 Then
                s2 = "＜" + s2 + "節点番号，Ｆx、Ｆy、Ｆz＞"
            Else
                s2 = "＜" + s2 + "節点番号，Ｆx、Ｆy、Ｆz、Ｍx、Ｍy、Ｍz＞"
            End If
            SwK.WriteLine("----------------------------------------------")
            SwK.WriteLine("＊＊ 全節点の荷重出力 ＊＊")
            SwK.WriteLine(s2)

            ' The all-node listing must come before the reaction loop below, which overwrites buf
            ' at restrained nodes with FdirOut.
            For ie = 1 To Npoint
                If Ntype < 3 Then
                    jj = Ndim * (Kcomp(ie) - 1)
                    nn = Ndim
                Else
                    jj = Lr(ie) - 1
                    nn = NvarP(Kcomp(ie))
                End If
                ForceOut2(ie, jj, nn, c1, buf)          '◆◆◆◆ Output for the entire nodes.
            Next ie

            SwK.WriteLine("----------------------------------------------")
            SwK.WriteLine("＊＊ 拘束節点の反力 ＊＊")
            SwK.WriteLine(s2)

            For ii = 1 To Nbound
                ie = Nrest(ii)
                If Ntype < 3 Then
                    jj = Ndim * (Kcomp(ie) - 1)
                    nn = Ndim
                Else
                    jj = Lr(ie) - 1
                    nn = NvarP(Kcomp(ie))
                End If
                For kk = 1 To nn
                    ll = jj + kk
                    ' Copies all nn components of the restrained node, including those not
                    ' restrained in this call.
                    buf(ll) = FdirOut(ii, kk)
                Next kk
                ForceOut2(ie, jj, nn, c1, buf)
            Next ii
        End If

    End Sub

    ''' <summary>
    ''' Writes one comma-separated line for an element end: time, element, node, zbuf(0) and
    ''' EForce(jj+1..jj+3). Ntype 1 then adds zbuf(1); other types add EForce(jj+4..jj+6) and
    ''' zbuf(1..6). The line ends with smb and KindMises(ie, jb), matching the header ForceCalc
    ''' writes. Str puts a leading space before non-negative numbers.
    ''' </summary>
    Private Sub ForceOut(ByVal ie As Integer, ByVal ii As Integer, ByVal jb As Integer, ByVal jj As Integer, ByVal c1 As Single, ByVal smb As Single, ByVal zbuf() As Single)

        Dim s As String
        Dim kk As Integer
        Dim c As Single

        '** c1 = 時間

        s = Str(c1) + ",  " + Str(ie) + ",  " + Str(ii)
        s = s + ",  " + Str(zbuf(0))
        For kk = 1 To 3
            c = EForce(jj + kk)
            s = s + ",  " + Str(c)
        Next kk

        Select Case Ntype
            Case 1
                s = s + ",  " + Str(zbuf(1))
            Case Else
                For kk = 4 To 6
                    c = EForce(jj + kk)
                    s = s + ",  " + Str(c)
                Next kk
                For kk = 1 To 6
                    If kk = 1 Then
                        ' The first stress column gets a wider separator, matching the spacing in
                        ' the header.
                        s = s + ",     " + Str(zbuf(kk))
                    Else
                        s = s + ",  " + Str(zbuf(kk))
                    End If
                Next kk
        End Select

        s = s + ",  " + Str(smb)
        ' jb is the end index, 1 or 2, as ForceCalc passes it.
        s = s + ",  " + Str(KindMises(ie, jb))

        SwK.WriteLine(s)

    End Sub

    ''' <summary>
    ''' Writes one line: time, node ip, then buf(jj+1) to buf(jj+nb); callers pass the node's offset
    ''' as jj, so the values are that node's components.
    ''' </summary>
    Private Sub ForceOut2(ByVal ip As Integer, ByVal jj As Integer, ByVal nb As Integer, ByVal c1 As Single, ByVal buf() As Single)

        Dim s As String
        Dim kk As Integer
        Dim c As Single

        '** c1 = 時間

        s = Str(c1) + ",  " + Str(ip)
        For kk = 1 To nb
            c = buf(jj + kk)
            s = s + ",  " + Str(c)
        Next kk
        SwK.WriteLine(s)

    End Sub
End Class
