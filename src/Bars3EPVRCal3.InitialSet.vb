' Prepares the data and constants for an elastic and elastoplastic dynamic response analysis of a
' 3D bar frame, and feeds time-varying excitation into it. InitBase must run first: it sizes the
' shared arrays (ReDim leaves them zeroed), sets each element's starting modulus and zero stress
' state, and for Ntype 3 or above builds the variable-length node blocks (LrD, NvarPD, Lr) that
' later routines index through. InitialSet1S then adds concentrated and distributed member loads
' into the nodal load vector TfD, using the fixed-block routines for Ntype below 3 and the
' variable-block ones otherwise. InitialSet2S scans node connectivity twice to size the
' profile-stored matrices and record diagonal positions in Idiag. During stepping, AccelPointSet,
' LoadVibNew and LoadVibSet walk the vibration points and their loaded components in the same
' order, InitAdjust blends the starting state, and MatDivSet picks a stress range for a material.
Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form
    'Bar3D弾性・弾塑性応答解析(Vib)のためのデータ入力および定数計算
    '（なるべくサブルーチン型として作る）（Ver.1.0(11/05/2023)
    '
    '

    Private Sub HLoadSet()
        '分布荷重設定（弾性）
        'HLoadの設定
        'End Sub: TfD
        Dim i, j, k, m As Integer
        ' Single precision is used on this elastic path, while HLoadSet2 works in Double.
        Dim fA, fB, fC, f2, fL As Single
        Dim ic(2) As Integer
        ' Each surface load i belongs to element KEsurf(i) and is treated as uniform along the
        ' member, so each end receives half of the total w*L; for example, PnormYB = 2 and RlenBar
        ' = 3 give fL = 3 at each end.
        For i = 1 To Nsurf '# of Surface Load
            j = KEsurf(i) 'Element number
            For k = 1 To 2 'k-th End of Member
                ' NNelem gives the end's node, and Kcomp turns it into that node's position in the
                ' ordering, which fixes where its block sits in TfD.
                m = NNelem(j, k)
                ' Each node owns slots ic+1 to ic+Ndim, with translations first and then rotations.
                ' For Ntype=2 a node block therefore needs at least six entries.
                ic(k) = Ndim * (Kcomp(m) - 1)
            Next k
            '
            '--- 2点間に作用する床荷重等価変換
            '
            fL = 0.5# * PnormYB(i) * RlenBar(j)
            ' The local-Y load is projected onto global X, Y and Z through the member's direction
            ' cosines. Values are added, so several loads meeting at one node accumulate in TfD,
            ' which starts at zero after InitBase.
            fA = fL * CosYBar(j, 1)
            fB = fL * CosYBar(j, 2)
            fC = fL * CosYBar(j, 3)
            For k = 1 To 2 'k-th End of Member
                m = ic(k)
                TfD(m + 1) = TfD(m + 1) + fA
                TfD(m + 2) = TfD(m + 2) + fB
                TfD(m + 3) = TfD(m + 3) + fC
            Next k
            '  ***Shear Force
            BarYShear(j, 1) = -fL
            BarYShear(j, 2) = -fL
            '
            If Ntype = 2 Then
                '
                '--- 2点間に作用する面荷重の回転モーメント設定
                '
                f2 = fL * RlenBar(j) / 6.0#
                fA = f2 * CosZBar(j, 1)
                fB = f2 * CosZBar(j, 2)
                fC = f2 * CosZBar(j, 3)
                For k = 1 To 2 'k-th End of Member
                    m = ic(k)
                    ' The two end moments are equal and opposite. The sign is flipped in place,
                    ' which works only because k = 2 is the last pass of the loop.
                    If k = 2 Then
                        fA = -fA
                        fB = -fB
                        fC = -fC
                    End If
                    TfD(m + 4) = TfD(m + 4) + fA
                    TfD(m + 5) = TfD(m + 5) + fB
                    TfD(m + 6) = TfD(m + 6) + fC
                Next k
                'Nodal Force(+)
                BarZMoment(j, 1) = -f2
                BarZMoment(j, 2) = f2
                'Nodal Force(-)
            End If
            '
            'Z-axis direction
            '
            fL = 0.5# * PnormZB(i) * RlenBar(j)
            fA = fL * CosZBar(j, 1)
            fB = fL * CosZBar(j, 2)
            fC = fL * CosZBar(j, 3)
            For k = 1 To 2 'k-th End of Member
                m = ic(k)
                TfD(m + 1) = TfD(m + 1) + fA
                TfD(m + 2) = TfD(m + 2) + fB
                TfD(m + 3) = TfD(m + 3) + fC
            Next k
            '  ***Shear Force
            BarZShear(j, 1) = -fL
            BarZShear(j, 2) = -fL
            '
            If Ntype = 2 Then
                '
                '--- 2点間に作用する面荷重の回転モーメント設定
                '
                f2 = -fL * RlenBar(j) / 6.0#
                fA = f2 * CosYBar(j, 1)
                fB = f2 * CosYBar(j, 2)
                fC = f2 * CosYBar(j, 3)
                For k = 1 To 2 'k-th End of Member
                    m = ic(k)
                    If k = 2 Then
                        fA = -fA
                        fB = -fB
                        fC = -fC
                    End If
                    TfD(m + 4) = TfD(m + 4) + fA
                    TfD(m + 5) = TfD(m + 5) + fB
                    TfD(m + 6) = TfD(m + 6) + fC
                Next k
                'Nodal Force(+)
                BarYMoment(j, 1) = -f2
                BarYMoment(j, 2) = f2
                'Nodal Force(-)
            End If

            'X-axis direction
            '
            fL = 0.5# * Ptang(i) * RlenBar(j)
            fA = fL * CosXBar(j, 1)
            fB = fL * CosXBar(j, 2)
            fC = fL * CosXBar(j, 3)
            For k = 1 To 2 'k-th End of Member
                m = ic(k)
                TfD(m + 1) = TfD(m + 1) + fA
                TfD(m + 2) = TfD(m + 2) + fB
                TfD(m + 3) = TfD(m + 3) + fC
            Next k
            '  ***Shear Force
            BarForce(j, 1) = fL
            BarForce(j, 2) = -fL
            '
        Next i
        '
    End Sub 'HLoadSet
    '
    Private Sub HLoadSet2()
        '分布荷重設定　（弾塑性）
        'Derived from HLoadSet
        'End Sub: TfD
        Dim i, j, k, m As Integer
        ' Double precision here, unlike HLoadSet.
        Dim fA, fB, fC, f2, fL As Double
        Dim ic(2) As Integer
        Dim Fr(2) As Double
        '
        For i = 1 To Nsurf '# of Surface Load
            j = KEsurf(i) 'Element number
            For k = 1 To 2 'k-th End of Member
                m = NNelem(j, k)
                ' Lr(m) is the first slot of the node's variable-length block built in InitBase,
                ' so ic(k) is that block's offset and m+1 to m+6 address its first six entries.
                ic(k) = Lr(m) - 1
            Next k
            ' KindElem selects the end fixity. Kinds 3 and 4 split the load 3/8 and 5/8 and carry
            ' a single end moment w*L^2/8 at the heavier end. For example, w = 8 and L = 2 give Fr
            ' = 6 and 10 (sum 16 = w*L) and f2 = 4. Any other kind splits the load equally, with
            ' f2 = w*L^2/12.
            Select Case KindElem(j)
                Case 3 'Triangular
                    Fr(1) = 3.0F * PnormYB(i) * RlenBar(j) / 8.0#
                    Fr(2) = 5.0F * PnormYB(i) * RlenBar(j) / 8.0#
                    f2 = PnormYB(i) * RlenBar(j) * RlenBar(j) / 8.0#
                Case 4 'Triangular
                    Fr(1) = 5.0F * PnormYB(i) * RlenBar(j) / 8.0#
                    Fr(2) = 3.0F * PnormYB(i) * RlenBar(j) / 8.0#
                    f2 = PnormYB(i) * RlenBar(j) * RlenBar(j) / 8.0#
                Case Else
                    'KindElem(j)=1 or 2
                    Fr(1) = 0.5# * PnormYB(i) * RlenBar(j)
                    Fr(2) = Fr(1)
                    f2 = Fr(1) * RlenBar(j) / 6.0#
            End Select
            '
            'Y-axis
            '
            For k = 1 To 2 'k-th End of Member
                m = ic(k)
                TfD(m + 1) = TfD(m + 1) + Fr(k) * CosYBar(j, 1)
                TfD(m + 2) = TfD(m + 2) + Fr(k) * CosYBar(j, 2)
                TfD(m + 3) = TfD(m + 3) + Fr(k) * CosYBar(j, 3)
                ' End 1 receives a moment only for kinds 2 and 4, and end 2 only for kinds 2 and
                ' 3, so kind 1 contributes forces alone. Kind 2 therefore gets the two opposite
                ' fixed-end moments.
                If KindElem(j) = 2 Or KindElem(j) = 4 Then
                    If k = 1 Then
                        TfD(m + 4) = TfD(m + 4) + f2 * CosZBar(j, 1)
                        TfD(m + 5) = TfD(m + 5) + f2 * CosZBar(j, 2)
                        TfD(m + 6) = TfD(m + 6) + f2 * CosZBar(j, 3)
                    End If
                End If
                If KindElem(j) = 2 Or KindElem(j) = 3 Then
                    If k = 2 Then
                        TfD(m + 4) = TfD(m + 4) - f2 * CosZBar(j, 1)
                        TfD(m + 5) = TfD(m + 5) - f2 * CosZBar(j, 2)
                        TfD(m + 6) = TfD(m + 6) - f2 * CosZBar(j, 3)
                    End If
                End If
            Next k
            '  ***Shear Force
            BarYShear(j, 1) = -Fr(1)
            BarYShear(j, 2) = -Fr(2)
            If KindElem(j) = 2 Or KindElem(j) = 4 Then
                BarZMoment(j, 1) = -f2
            End If
            If KindElem(j) = 2 Or KindElem(j) = 3 Then
                BarZMoment(j, 2) = f2
            End If
            '
            'Z-axis
            Select Case KindElem(j)
                Case 3 'Triangular
                    Fr(1) = 3.0F * PnormZB(i) * RlenBar(j) / 8.0#
                    Fr(2) = 5.0F * PnormZB(i) * RlenBar(j) / 8.0#
                    ' As in HLoadSet, the Z-direction moment is negated and projected onto local Y
                    ' through CosYBar.
                    f2 = -PnormZB(i) * RlenBar(j) * RlenBar(j) / 8.0#
                Case 4 'Triangular
                    Fr(1) = 5.0F * PnormZB(i) * RlenBar(j) / 8.0#
                    Fr(2) = 3.0F * PnormZB(i) * RlenBar(j) / 8.0#
                    f2 = -PnormZB(i) * RlenBar(j) * RlenBar(j) / 8.0#
                Case Else
                    'KindElem(j)=1 or 2
                    Fr(1) = 0.5# * PnormZB(i) * RlenBar(j)
                    Fr(2) = Fr(1)
                    f2 = -Fr(1) * RlenBar(j) / 6.0#
            End Select
            For k = 1 To 2 'k-th End of Member
                m = ic(k)
                TfD(m + 1) = TfD(m + 1) + Fr(k) * CosZBar(j, 1)
                TfD(m + 2) = TfD(m + 2) + Fr(k) * CosZBar(j, 2)
                TfD(m + 3) = TfD(m + 3) + Fr(k) * CosZBar(j, 3)
                If KindElem(j) = 2 Or KindElem(j) = 4 Then
                    If k = 1 Then
                        TfD(m + 4) = TfD(m + 4) + f2 * CosYBar(j, 1)
                        TfD(m + 5) = TfD(m + 5) + f2 * CosYBar(j, 2)
                        TfD(m + 6) = TfD(m + 6) + f2 * CosYBar(j, 3)
                    End If
                End If
                If KindElem(j) = 2 Or KindElem(j) = 3 Then
                    If k = 2 Then
                        TfD(m + 4) = TfD(m + 4) - f2 * CosYBar(j, 1)
                        TfD(m + 5) = TfD(m + 5) - f2 * CosYBar(j, 2)
                        TfD(m + 6) = TfD(m + 6) - f2 * CosYBar(j, 3)
                    End If
                End If
            Next k
            '  ***Shear Force
            BarZShear(j, 1) = -Fr(1)
            BarZShear(j, 2) = -Fr(2)
            If KindElem(j) = 2 Or KindElem(j) = 4 Then
                BarYMoment(j, 1) = -f2
            End If
            If KindElem(j) = 2 Or KindElem(j) = 3 Then
                BarYMoment(j, 2) = f2
            End If
            '
            'X-axis
            '
            fL = 0.5# * Ptang(i) * RlenBar(j)
            fA = fL * CosXBar(j, 1)
            fB = fL * CosXBar(j, 2)
            fC = fL * CosXBar(j, 3)
            For k = 1 To 2 'k-th End of Member
                m = ic(k)
                TfD(m + 1) = TfD(m + 1) + fA
                TfD(m + 2) = TfD(m + 2) + fB
                TfD(m + 3) = TfD(m + 3) + fC
            Next k
            '  ***Shear Force
            BarForce(j, 1) = fL
            BarForce(j, 2) = -fL
            '
        Next i
    End Sub 'HLoadSet2
    ''' <summary>
    ''' Builds KCLvib, the list of equation numbers of every loaded component at the vibration
    ''' points. Each component with JLoadVib &gt; 0 is mapped through Lcomp, and components whose
    ''' Lcomp value is not positive are skipped without taking a slot. nn counts the entries filled.
    ''' </summary>
    Private Sub AccelPointSet()
        '制振装置設置位置節点への加速度荷重の設定 --> 節点Num.は節点方程式の番号
        'End Sub: ----> KCLvib
        Dim ncom, k, i, nn, nd As Integer
        Dim kr As Integer
        Dim n As Integer
        '
        ReDim KCLvib(NLvib)
        nn = 0
        For i = 1 To NPvib
            ' Below Ntype 3 each point owns a fixed block of Ndim slots starting after
            ' Ndim*(KPvib-1); otherwise the block start and length come from LrD and NvarPD.
            If (Ntype < 3) Then
                k = Ndim * (KPvib(i) - 1)
                nd = Ndim
            Else : n = KPvib(i)
                k = LrD(n) - 1
                nd = NvarPD(n)
            End If
            For ncom = 1 To nd
                If (JLoadVib(i, ncom) > 0) Then
                    kr = Lcomp(k + ncom)
                    If (kr > 0) Then
                        nn += 1
                        KCLvib(nn) = kr
                    End If
                End If
            Next ncom
        Next i
        '
    End Sub 'AccelPointSet
    ''' <summary>
    ''' For each component whose KAccSet is 0, the current accelerations, displacements and
    ''' velocities are replaced by 0.65 of the stored initial value plus 0.35 of the current one.
    ''' For example, Accel0 = 1 and Accel2 = 2 give 1.35. Components with KAccSet set keep their
    ''' current values.
    ''' </summary>
    Private Sub InitAdjust(ByVal nx As Integer)
        ' 初期条件の修正（ギヤー法初期調整）
        'cf. 「地盤と建物の動的相互作用」
        '          大崎順彦ーBetae=0.1075,
        'cf.「建物と地盤の動的相互作用を考慮した応答解析と耐震設計」
        '          大崎順彦ーBetae=0.1668
        'End Sub: #Accel2 To Disp2
        Dim i As Integer
        Dim dbeta As Single
        Dim BetaG As Single
        BetaG = 0.65
        dbeta = 1.0F - BetaG
        For i = 1 To nx
            If (KAccSet(i) = 0) Then
                Accel2(i) = BetaG * Accel0(i) + dbeta * Accel2(i)
                Disp2(i) = BetaG * Disp0(i) + dbeta * Disp2(i)
                Vel2(i) = BetaG * Vel0(i) + dbeta * Vel2(i)
            End If
            ' Every component, blended or not, then becomes the new baseline for the next call.
            Accel0(i) = Accel2(i)
            Disp0(i) = Disp2(i)
            Vel0(i) = Vel2(i)
        Next i
    End Sub 'InitAdjust
    ''' <summary>
    ''' Nvar, the element matrix order, is 6 for Ntype 1 and 12 otherwise. The element work arrays
    ''' below are sized from it.
    ''' </summary>
    Private Sub InitBase()
        '初期設定
        '
        If (Ntype = 1) Then
            Nvar = 6
        Else
            Nvar = 12
        End If
        '
        Nall = Ndim * Npoint
        ' ReDim leaves these arrays zeroed, which the load routines rely on because they add into
        ' TfD; InitBase therefore has to run before InitialSet1S. They are sized from the
        ' Ndim*Npoint value of Nall.
        ReDim TfD(Nall)         'Nall + failsafe
        ReDim TfOld(Nall)
        ReDim TfS(Nall)
        ReDim Tfx(Nall)
        ReDim TfxAll(Nall)
        ReDim Kdispmb(Nall)     'Nall +の配列
        ReDim Nodemb(Nall)
        '
        'Local Definition
        'Nvar + 1....failsafe
        ReDim Ek(Nvar, Nvar)
        ReDim Ekb(Nvar, Nvar)
        ReDim Trans(Nvar, Nvar)
        ReDim Em(Nvar, Nvar)
        ReDim Emb(Nvar, Nvar)
        ReDim EForce(Nvar)
        ReDim Efb(Nvar)
        ReDim NPrefer(Nvar)
        ReDim BarForce(Nelem, 2)
        ReDim BarYShear(Nelem, 2)
        ReDim BarZShear(Nelem, 2)
        ReDim BarYMoment(Nelem, 2)
        ReDim BarZMoment(Nelem, 2)
        ReDim Fdirect(Nbound, 6)
        ReDim FdirOut(Nbound, 6)
        ReDim CosXBar(Nelem, 3)
        ReDim CosZBar(Nelem, 3)
        ReDim RlenBar(Nelem)
        ReDim Eyb(Nelem, 2)
        ReDim KindMises(Nelem, 2)
        ReDim EpsBase(Nelem, 2)
        ReDim SigmaBase(Nelem, 2)
        ReDim SigmaNew(Nelem, 2)
        ReDim SigmaOld(Nelem, 2)
        ReDim EForceNew(Nelem, 12)
        ReDim EForceOld(Nelem, 12)
        '
        Dim ip, i, j, m, n As Integer
        Dim ems As Single
        '
        For i = 1 To Nelem
            ' Each element starts elastic: both ends take the first DataMat entry of the element's
            ' material as their modulus, with zero base strain and zero old stress.
            n = NumMat(i) '# of Material
            ems = DataMat(n, 1)
            Eyb(i, 1) = ems
            Eyb(i, 2) = ems
            EpsBase(i, 1) = 0.0#
            EpsBase(i, 2) = 0.0#
            SigmaBase(i, 2) = 0.0#
            SigmaBase(i, 2) = 0.0#
            SigmaOld(i, 1) = 0.0#
            SigmaOld(i, 2) = 0.0#
        Next i
        '
        If (Ntype < 3) Then
            ' Nodemb maps each global slot back to its node; with Ndim = 6, slots 1 to 6 belong to
            ' node 1 and slots 7 to 12 to node 2.
            For ip = 1 To Npoint
                j = Ndim * (ip - 1)
                For i = 1 To Ndim
                    j += 1
                    Nodemb(j) = ip
                Next i
            Next ip
        Else 'Ntype >= 3
            ' Nodes may carry different numbers of variables here, so NvarPDSet fills the start
            ' slot LrD and the count NvarPD for each node. Nall becomes the last slot of the last
            ' node; for example, LrD = 25 and NvarPD = 6 give Nall = 30.
            ReDim LrD(Npoint)
            ReDim NvarPD(Npoint)
            NvarPDSet()
            'Nall Re-definition
            Nall = LrD(Npoint) - 1 + NvarPD(Npoint)
            For ip = 1 To Npoint
                For j = LrD(ip) To LrD(ip) + NvarPD(ip) - 1
                    Nodemb(j) = ip
                Next j
            Next ip
            '
            ReDim Lr(Npoint)
            m = 0
            For i = 1 To Npoint
                For j = 1 To Npoint
                    If (Kcomp(j) = i) Then
                        Lr(j) = m + 1
                        m += NvarP(i)
                        Exit For
                    End If
                Next j
            Next i
        End If
        Call RoundPrep2(KindTime, NbTime, DTime)
    End Sub 'InitBase
    ''' <summary>
    ''' Concentrated loads are added first and distributed loads second. Both write into TfD, and
    ''' the Ntype 3+ versions index through the Lr/LrD blocks from InitBase.
    ''' </summary>
    Private Sub InitialSet1S()
        ''初期設定
        '主としてLoad(HLoad,FLoad)の計算
        '
        If (Nforce > 0) Then
            If (Ntype < 3) Then
                Call FLoadSet()
            Else
                Call FLoadSet2()
            End If
        End If
        'HLoad
        If (Nsurf > 0) Then
            If (Ntype < 3) Then
                Call HLoadSet()
            Else
                Call HLoadSet2()
            End If
        End If
    End Sub 'InitialSet1S
    ''' <summary>
    ''' Two passes run the same connectivity scan. The first counts the total entries of the lower
    ''' profile, one column per equation from its earliest coupled row down to the diagonal, to size
    ''' Tk, RKmatb and RMmatb. The second recounts and stores in Idiag the running position of each
    ''' diagonal entry.
    ''' </summary>
    Private Sub InitialSet2S(ByVal mb As Integer) 'blockbandwidth
        '--- 初期設定（地盤応答解析用）
        Dim i As Integer
        Dim nd, nelm, n, j, nns, ilast, nlast As Integer
        Dim mbb, isb As Integer
        Dim Match As Integer
        Dim m, kR, kA, kB, kt As Integer
        Dim neff As Integer
        ' isp flags, by position in the ordering, which earlier nodes couple to node i.
        Dim isp(Npoint) As Integer
        neff = 0
        ' With full Ndim blocks, the diagonal block's part above the diagonal is not stored. For
        ' Ndim = 6, mbb = 15, and a column span of 2 nodes gives 2*36 - 15 = 57 entries (36 + 21).
        mbb = Ndim * (Ndim - 1) / 2
        For i = 1 To Npoint
            ' Only nodes within mb - 1 positions before node i are searched for connections. A
            ' connection further back is not counted, so mb must cover the widest node spread of
            ' any element, spring or damper.
            isb = i - mb + 1
            If (isb < 0) Then isb = 1
            For m = isb To i
                isp(m) = 0
            Next m
            ' KRcomp(i) is the node at position i. Elements, springs and dampers are matched by
            ' node number, and their other ends are turned back into positions through Kcomp, with
            ' only positions up to i flagged.
            kR = KRcomp(i) 'Line #
            For nelm = 1 To Nelem
                Match = 0
                For n = 1 To 2 'Member Joint Comp. Num.
                    If (NNelem(nelm, n) = kR) Then
                        Match = 1
                        Exit For
                    End If
                Next n
                If (Match = 0) Then Continue For
                'j<i
                For n = 1 To 2 'Member Joint Comp. Num.
                    j = Kcomp(NNelem(nelm, n))
                    If (j <= i) Then
                        isp(j) = 1
                    End If
                Next n
            Next nelm
            ' A spring or damper whose second node is 0 adds no coupling. Otherwise the node
            ' opposite the matching end is flagged.
            If (Nspring > 0) Then
                For nns = 1 To Nspring
                    kA = KPspring(nns, 1)
                    kB = KPspring(nns, 2)
                    If (kA = kR) Then
                        If (kB > 0) Then
                            j = Kcomp(kB) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    Else
                        If (kB = kR) Then
                            j = Kcomp(kA) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    End If
                Next nns
            End If
            If (Ndamp > 0) Then
                For nns = 1 To Ndamp
                    kA = KPdamp(nns, 1)
                    kB = KPdamp(nns, 2)
                    If (kA = kR) Then
                        If (kB > 0) Then
                            j = Kcomp(kB) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    Else
                        If (kB = kR) Then
                            j = Kcomp(kA) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    End If
                Next nns
            End If
            ' The first flagged position in the window is the top of node i's columns, so the
            ' profile spans positions ilast to i.
            ilast = 0
            For m = isb To i
                If (isp(m) > 0) Then
                    ilast = m
                    Exit For
                End If
            Next m
            ' Node i is flagged only when some element, spring or damper touches it, so an
            ' unconnected node ends the program here with a message.
            If (ilast = 0) Then
                MsgBox("対象列が見当たらないエラーが発生しました！", , "計算エラー")
                End
            End If
            ' For variable blocks, column n of node i holds the variables of the earlier nodes in
            ' the span plus n entries of node i itself. For example, a 6-variable node above a
            ' 3-variable node gives columns of 7, 8 and 9, 24 entries in all.
            If (Ntype < 3) Then
                nlast = i - ilast + 1
                neff += nlast * Ndim * Ndim - mbb
            Else
                nlast = 0
                For n = 1 To NvarP(i)
                    mbb += 1
                    For m = ilast To i
                        If (m < i) Then
                            nlast += NvarP(m)
                        Else
                            nlast += n
                        End If
                    Next m
                Next n
                neff += nlast
            End If
        Next i

        ' Both totals hold the same count.
        NumEff = neff
        NumEff0 = neff

        ReDim Tk(NumEff)
        ReDim RKmatb(NumEff)
        ReDim RMmatb(NumEff)
        ReDim Idiag(Nall)
        ReDim Idiag0(Nall)
        ' In the second pass mbb counts global equations, so Idiag(mbb) is indexed by equation.
        neff = 0
        mbb = 0
        For i = 1 To Npoint
            isb = i - mb + 1
            If (isb < 0) Then isb = 1
            For m = isb To i
                isp(m) = 0
            Next m
            kR = KRcomp(i) 'Line #
            For nelm = 1 To Nelem
                Match = 0
                For n = 1 To 2 'Member Joint Comp. Num.
                    If (NNelem(nelm, n) = kR) Then
                        Match = 1
                        Exit For
                    End If
                Next n
                If (Match = 0) Then Continue For
                'j<i
                For n = 1 To 2 'Member Joint Comp. Num.
                    j = Kcomp(NNelem(nelm, n))
                    If (j <= i) Then
                        isp(j) = 1
                    End If
                Next n
            Next nelm
            If (Nspring > 0) Then
                For nns = 1 To Nspring
                    kA = KPspring(nns, 1)
                    kB = KPspring(nns, 2)
                    If (kA = kR) Then
                        If (kB > 0) Then
                            j = Kcomp(kB) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    Else
                        If (kB = kR) Then
                            j = Kcomp(kA) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    End If
                Next nns
            End If
            If (Ndamp > 0) Then
                For nns = 1 To Ndamp
                    kA = KPdamp(nns, 1)
                    kB = KPdamp(nns, 2)
                    If (kA = kR) Then
                        If (kB > 0) Then
                            j = Kcomp(kB) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    Else
                        If (kB = kR) Then
                            j = Kcomp(kA) 'substituent j
                            If (j <= i) Then
                                isp(j) = 1
                            End If
                        End If
                    End If
                Next nns
            End If
            ilast = 0
            For m = isb To i
                If (isp(m) > 0) Then
                    ilast = m
                    Exit For
                End If
            Next m
            If (Ntype < 3) Then
                ' The last entry counted for column kt is its diagonal (m = i, kA = kt), so Idiag
                ' records that entry's position. With Ndim = 6 and one node above, the first
                ' column adds 6 + 1 = 7.
                For kt = 1 To Ndim
                    mbb += 1
                    For m = ilast To i
                        If (m = i) Then
                            kB = kt
                        Else
                            kB = Ndim
                        End If
                        For kA = 1 To kB
                            neff += 1
                        Next kA
                    Next m
                    Idiag(mbb) = neff
                Next kt
            Else
                For nd = 1 To NvarP(i)  'Ntype >= 3
                    '
                    mbb += 1
                    For j = ilast To i
                        If (j < i) Then
                            neff += NvarP(j)
                        Else
                            neff += nd
                        End If
                    Next j
                    Idiag(mbb) = neff
                Next nd
            End If
        Next i
        ' Idiag0 keeps an untouched copy of the diagonal positions.
        For i = 1 To Nall
            Idiag0(i) = Idiag(i)
        Next i
    End Sub 'InitialSet2S
    ''' <summary>
    ''' Reads one time row of recorded loads. Loaded components are numbered 1, 2, ... in
    ''' vibration-point and component order, and column ntnum of FLvibTime row itime goes to that
    ''' component of FLoadVib before itime advances. Once itime passes NvibTime, kh = 1 and FLoadVib
    ''' keeps its last values.
    ''' </summary>
    Private Sub LoadVibNew(ByRef kh As Integer, ByRef itime As Integer)
        '外力の取り込み
        'End Sub:FLoadVib(Loop body) To itime
        Dim j, nco, k, ntnum As Integer
        kh = 0  'current Loading
        If (itime <= NvibTime) Then
            ntnum = 0
            For j = 1 To NPvib
                If (Ntype < 3) Then
                    nco = Ndim
                Else
                    k = KPvib(j)
                    nco = NvarPD(k)
                End If
                ' The For limit is evaluated once on entry, so the count held in nco still bounds
                ' the loop even though nco is reused as the counter.
                For nco = 1 To nco
                    If (JLoadVib(j, nco) > 0) Then
                        ntnum += 1
                        FLoadVib(j, nco) = FLvibTime(itime, ntnum)
                    End If
                Next nco
            Next j
            itime += 1
        Else
            kh = 1
        End If   '--- itime
    End Sub 'LoadVibNew
    ''' <summary>
    ''' kh works as a small state: 0 interpolates within a load segment, 1 applies FLoadVib directly
    ''' and then becomes -1, and any negative value switches the excitation off by setting KVibOff
    ''' and kh = -2.
    ''' </summary>
    Private Sub LoadVibSet(ByRef kh As Integer, ByVal kind As Integer, ByVal istep As Integer, ByVal nstepb As Integer)
        ' nstepb = Tbn / DT
        Dim i, k, nd, kbase, nc, ieq As Integer
        Dim cb As Single = 0.0
        Dim rt As Single = 0.0
        Dim Fload As Single
        If (kh >= 0) Then
            If (kh = 0) Then
                ' Within each segment of nstepb steps the load moves linearly from FLoadVibI to
                ' FLoadVib. For example, nstepb = 10 and istep = 23 give rt = 0.3 and cb = 0.7,
                ' and rt returns to 0 at each multiple of nstepb.
                cb = istep Mod nstepb
                rt = cb / nstepb
                cb = 1.0F - rt
                'Steps in NvibTime
            End If
            '
            For i = 1 To NPvib
                If (Ntype < 3) Then
                    kbase = Ndim * (KPvib(i) - 1)
                    nd = Ndim
                Else
                    k = KPvib(i)
                    kbase = LrD(k) - 1
                    nd = NvarPD(k)
                End If
                For nc = 1 To nd
                    If (JLoadVib(i, nc) > 0) Then
                        ieq = Lcomp(kbase + nc)
                        If (ieq > 0) Then
                            If (kh = 0) Then
                                Fload = cb * FLoadVibI(i, nc) + rt * FLoadVib(i, nc)
                            Else
                                Fload = FLoadVib(i, nc)
                            End If
                            FLoadVibX(i, nc) = Fload
                            ' Kind 0 overwrites the equation's entry in TfD with a force; kind 1
                            ' prescribes it as an acceleration in Accel2.
                            If (kind = 0) Then
                                TfD(ieq) = Fload
                            Else
                                Accel2(ieq) = Fload
                            End If
                        End If
                    End If
                Next nc
            Next i
            If (kh = 1) Then kh = -1   '--- NvibTime Loop Exit
        Else '### kh =-1
            ' When acceleration input ends, every KAccSet flag up to Norder is cleared, so
            ' InitAdjust blends all components from then on.
            If (kind = 1) Then
                For i = 1 To Norder
                    KAccSet(i) = 0
                Next i
            End If
            kh = -2
            KVibOff = 1
        End If
    End Sub 'LoadVibSet
    ''' <summary>
    ''' Returns the first range i whose bound SigmaMat(kb, i) is at least |bs|, signed by bs;
    ''' stresses beyond every bound get ±nm. For example, bounds 100, 200, 300 give -2 for bs =
    ''' -150, 3 for bs = 350, and 1 for bs = 0.
    ''' </summary>
    Private Sub MatDivSet(ByVal kb As Integer, ByRef kdiv As Integer, ByVal nm As Integer, ByVal bs As Single)
        '応力度範囲を設定する
        Dim i As Integer
        kdiv = 0
        If (bs >= 0) Then
            For i = 1 To nm
                If (bs <= SigmaMat(kb, i)) Then
                    kdiv = i
                    Exit For
                End If
            Next i
            If (kdiv = 0) Then kdiv = nm
        Else
            For i = 1 To nm
                If (-bs <= SigmaMat(kb, i)) Then
                    kdiv = -i
                    Exit For
                End If
            Next i
            If (kdiv = 0) Then kdiv = -nm
        End If
    End Sub 'MatDivSet
End Class 'Bars3EPVRCal3
