' Runs a complete static and then dynamic structural analysis as soon as the form loads, showing
' each phase as a timestamped line drawn on PictureBox1. Node renumbering first yields a band
' width t, which is passed on to the initial set-up, the constraint routine and the solvers. A
' static stage either iterates solve-and-compare until the relative change drops below EpsCalcS,
' or only assembles stiffness and copies prescribed displacements into TfS. The dynamic stage then
' builds the mass matrices and steps time by DTime with up to ten equilibrium iterations per step,
' writing results at output steps and at TimeMax.
Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    Private Sub Bars3EPVRCal3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim s, sTime As String
        Dim i, j, Jrest, Ke, Kend As Integer
        Dim n, Nadr, pdisp, Nend As Integer
        Dim k, k1, Le, ie As Integer
        Dim ID, Ndis, ISTEP, Jstep, Nrem As Integer
        Dim t As Integer    'Band Width corresponding to NODE
        Dim Nst As Integer  '要素数ベクトル
        Dim ErrD, ErrE, Ywork, Ywork2, Vdisp, Ttol, Tally, Thour As Single
        Dim T1, T2 As Date
        ' One Graphics, font and brush serve every status line. Each update clears the box so only
        ' the latest phase shows, and all three are disposed just before the form closes.
        Dim g As Graphics = PictureBox1.CreateGraphics   'グラフィック オブジェクトを作成
        Dim myfont As New Font("ＭＳ ゴシック", 9)       'フォント オブジェクトを作成
        Dim mybrush As Brush = New SolidBrush(Color.Black)       'ブラシ オブジェクトを作成

        ' The whole computation runs inside Load, so the form is shown explicitly here. Together
        ' with the scattered DoEvents calls, this lets the window paint and update while the work
        ' goes on.
        Me.Show()
        Crate = 0.001  'Step計算用ダンピング定数
        sTime = ""
        ' Mode 0 is passed only in this first call; every later timestamp uses mode 1.
        Call TimCal(0, sTime)
        s = "計算開始   " & sTime
        g.Clear(Color.White)
        g.DrawString(s, myfont, mybrush, 1, 1)

        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""

        ' These coordinate arrays exist only so PnumImproveNew can compute the band width t. They
        ' are erased right after to free memory before the large matrices are built.
        Dim axV(Npoint) As Single
        Dim ayV(Npoint) As Single
        Dim azV(Npoint) As Single
        Call AxisValueTreat(axV, ayV, azV)

        Call PnumImproveNew(t, axV, ayV, azV)

        Erase axV, ayV, azV

        Application.DoEvents()

        Call InitBase()  'Base番号定義
        Mband = t

        s = "初期設定  "
        Call TimCal(1, sTime) : s = s & sTime
        g.Clear(Color.White)
        g.DrawString(s, myfont, mybrush, 1, 1)

        Call InitialSet2S(t)  '初期設定（Initial Set for Iteration）

        ' The same limit and relative tolerance also govern convergence in the dynamic iteration
        ' further down.
        NKmaxS = 20
        EpsCalcS = 0.005

        '挙動計算
        If KindSLoad > 0 Then
            s = "静解析計算中   "
            Call TimCal(1, sTime) : s = s & sTime
            g.Clear(Color.White)
            g.DrawString(s, myfont, mybrush, 1, 1)
            For i = 1 To NKmaxS  '近似計算用Ｉnternal Loop
                Call CosCalc()  '方向余弦（単位ベクトル）の計算
                For j = 1 To NumEff
                    RMmatb(j) = 0.0#
                Next j

                Call InitialSet1S()  '初期設定（Initial Set for Iteration）
                If KindGrav > 0 Then    '*## EXTERNAL LOADING ##
                    If Ntype < 3 Then
                        Call WeightLoad()   'Ｗｅｉｇｈｔ（重量）による荷重ベクトルの計算
                    Else
                        Call WeightLoad2()   'Ｗｅｉｇｈｔ（重量）による荷重ベクトルの計算
                    End If
                End If
                Application.DoEvents()

                ' RMmatb is zeroed again after the weight-load routines, so element assembly
                ' starts from zero.
                For j = 1 To NumEff
                    RMmatb(j) = 0.0#
                Next j

                n = 0 : Nst = 0
                For Ke = 1 To Nelem  '要素数だけカウント
                    Call ElemMatrix(Ke, 0, Nst)
                    Call StoreS()
                    ' Yields to the UI once per 100 elements: n runs from 0 to 99, then resets.
                    ' With Nelem = 250, DoEvents runs after elements 100 and 200.
                    If n < 99 Then
                        n += 1
                    Else
                        Application.DoEvents() : n = 0
                    End If
                Next Ke

                If Nspring > 0 Then Call SpringSet(0)

                ' RKmatb keeps a copy of the assembled stiffness taken before RestCond applies the
                ' constraints in the loop below.
                For j = 1 To NumEff
                    RKmatb(j) = Tk(j)
                Next j

                '強制変位の作成
                For Jrest = 1 To Nbound
                    ' For Ntype below 3 every node has Ndim unknowns, so the block starts at
                    ' Ndim*(node-1); for example, Ndim = 6 and node 4 give unknowns 19 to 24.
                    ' Otherwise the start comes from Lr and the count from NvarP.
                    If Ntype < 3 Then
                        Nadr = Ndim * (Kcomp(Nrest(Jrest)) - 1)
                        n = Ndim
                    Else
                        Le = Nrest(Jrest) : Nadr = Lr(Le) - 1 : n = NvarP(Kcomp(Le))
                    End If
                    For k = 1 To n
                        If Jdirect(Jrest, k) > 0 Then
                            Vdisp = Vdirect(Jrest, k)
                            Nend = Nadr + k
                            ' Fdirect records the TfD value at the constrained unknown before
                            ' RestCond imposes Vdisp there.
                            Fdirect(Jrest, k) = TfD(Nend)
                            Call RestCond(Nend, t, Nall, Vdisp)  '*拘束条件の付加
                        End If
                    Next k
                Next Jrest

                '方程式の解法
                Call Solver1(Nall)
                Call Solver2(t, Nall)

                Application.DoEvents()

                Call ElemProp()  'Internal Force now calculation, '*## STRESS ##

                ' NKmaxS is set to 20 above, so the Else branch is reached only if that limit is
                ' lowered to 1.
                If NKmaxS > 1 Then
                    '誤差の計算とベクトルTfDのTfxへの更新
                    ErrD = 0.0# : Ywork = 0.0#
                    For n = 1 To Nall
                        Ywork2 = Math.Abs(TfD(n) - Tfx(n))
                        If Ywork2 > ErrD Then ErrD = Ywork2
                        Ywork2 = Math.Abs(Tfx(n))
                        If Ywork2 > Ywork Then Ywork = Ywork2
                        Tfx(n) = TfD(n)
                    Next n

                    If i > 1 AndAlso (ErrD / Ywork) < EpsCalcS Then
                        Kend = 1
                        Exit For
                    End If

                    ' On the last allowed pass the loop exits before the clearing below, so TfD
                    ' still holds the final solution for the copy into TfS.
                    If i = NKmaxS Then Exit For
                    '摩擦要素における垂直力の逆計算
                    If KindDPL > 0 Then
                        Call VCosCalc2() '摩擦要素における垂直力の逆計算
                    End If

                    ' TfD, Tk, the bar end forces and Fdirect are cleared so that the next pass
                    ' accumulates from zero.
                    For n = 1 To Nall  ' Ｆｏｒｃｅ
                        TfD(n) = 0.0#
                    Next n

                    For n = 1 To NumEff
                        Tk(n) = 0.0#
                    Next n

                    For k = 1 To Nelem
                        For ie = 1 To 2
                            BarForce(k, ie) = 0.0#
                            BarYShear(k, ie) = 0.0#
                            BarZShear(k, ie) = 0.0#
                            BarYMoment(k, ie) = 0.0#
                            BarZMoment(k, ie) = 0.0#
                        Next ie
                    Next k

                    For Jrest = 1 To Nbound
                        For Ke = 1 To 6
                            Fdirect(Jrest, Ke) = 0.0#
                        Next Ke
                    Next Jrest
                Else
                    Kend = 1
                    Exit For
                End If

            Next i

            ' Copies the solution from TfD, addressed through Kcomp or Lr, into TfS, addressed by
            ' node through LrD or NvarPD. For example, with Ndim = 3 and Kcomp(2) = 5, node 2 gets
            ' TfS(4..6) = TfD(13..15).
            For k = 1 To Npoint
                If Ntype < 3 Then
                    Nadr = Ndim * (k - 1) : n = Ndim * (Kcomp(k) - 1) : k1 = Ndim
                Else
                    Nadr = LrD(k) - 1 : n = Lr(k) - 1 : k1 = NvarPD(k)
                End If
                For ie = 1 To k1
                    Nend = Nadr + ie : Ke = n + ie
                    TfS(Nend) = TfD(Ke)
                Next ie
            Next k

        Else
            '静的な挙動を計算しない場合（解析要素計算）
            s = "解析要素計算  "
            ' Without a static solve, TfS receives only the prescribed displacements.
            Call TimCal(1, sTime) : s = s & sTime
            g.Clear(Color.White)
            g.DrawString(s, myfont, mybrush, 1, 1)

            Call CosCalc()  '方向余弦（単位ベクトル）の計算
            Nst = 0  '要素数ベクトル

            Application.DoEvents()

            n = 0
            For Ke = 1 To Nelem  '要素数だけカウント
                Call ElemMatrix(Ke, 0, Nst)
                Call StoreS()
                If n < 99 Then
                    n += 1
                Else
                    Application.DoEvents() : n = 0
                End If
            Next Ke

            If Nspring > 0 Then Call SpringSet(0)

            For j = 1 To NumEff
                RKmatb(j) = Tk(j)
            Next j

            '強制変位の作成
            For Jrest = 1 To Nbound
                If Ntype < 3 Then
                    Nadr = Ndim * (Nrest(Jrest) - 1) : n = Ndim
                Else
                    Nadr = LrD(Nrest(Jrest)) - 1 : n = NvarPD(Nrest(Jrest))
                End If

                For k = 1 To n
                    If Jdirect(Jrest, k) > 0 Then
                        Vdisp = Vdirect(Jrest, k) : Nend = Nadr + k
                        TfS(Nend) = Vdisp
                    End If
                Next k
            Next Jrest
        End If

        Application.DoEvents()

        '以下動的関連の事前準備（Dynamic Analysis）
        s = "動解析初期設定  "
        Call TimCal(1, sTime) : s = s & sTime
        g.Clear(Color.White)
        g.DrawString(s, myfont, mybrush, 1, 1)

        ' Each constrained unknown is marked 0 in Nodemb. This must happen before MatrixReduct,
        ' which follows.
        For k = 1 To Nbound
            If Ntype < 3 Then
                Nadr = Ndim * (Nrest(k) - 1) : n = Ndim
            Else
                Nadr = LrD(Nrest(k)) - 1 : n = NvarPD(Nrest(k))
            End If

            For ie = 1 To n
                If Jdirect(k, ie) > 0 Then
                    Nend = Nadr + ie : Nodemb(Nend) = 0
                End If
            Next ie
        Next k

        Call MatrixReduct()
        Call MmatSet()
        ' The damping matrix is built only when KindVEqua is 1; the reduce, mass and maximum steps
        ' always run in this order.
        If KindVEqua = 1 Then Call CmatSet()
        Call MatMaxCalc()
        Call ResFile1U()

        ' Tfx is cleared so that values from the static iteration do not carry into the time
        ' stepping, where it holds the previous displacement increment.
        For n = 1 To Nall
            Tfx(n) = 0.0#
        Next n

        '副次的に用いる変数の割当
        ReDim FLoadVib(NPvib, 6)
        ReDim FLoadVibI(NPvib, 6)
        ReDim FLoadVibX(NPvib, 6)

        ' A Newmark beta of 1/4.
        Beta = 1.0# / 4.0#

        'Ｎｅｗｍａｒｋの計算
        pdisp = Norder
        ReDim Accel1(pdisp) : ReDim Accel2(pdisp)
        ReDim Disp1(pdisp) : ReDim Disp2(pdisp)
        ReDim Vel1(pdisp) : ReDim Vel2(pdisp)

        ' TfW holds the external load of the current step. The iteration below restores TfD from
        ' it on each pass, because assembly and solving overwrite TfD.
        Dim TfW(Nall) As Single

        Application.DoEvents()

        s = "動解析開始  "
        Call TimCal(1, sTime) : s = s & sTime
        g.Clear(Color.White)
        g.DrawString(s, myfont, mybrush, 1, 1)

        Kend = 0
        KVibOff = 0
        If KindLvib = 1 Then Call AccelPointSet()

        'Ｂｅｔａ法（直接法）  t -> t+DTime
        Ttol = 0.01 * DTime
        TimeNew = 0.0#  'Total Time
        ISTEP = 0
        ID = 0
        Ndis = 0
        Do
            T1 = Now

            For j = 1 To Nall
                TfD(j) = 0.0#
            Next j
            ' At step 0 LoadVibNew runs here and again below. After that it runs whenever ISTEP is
            ' a multiple of NstepF while Ndis is 0, after FLoadVib is saved into FLoadVibI. With
            ' NstepF = 50 this happens at steps 0, 50, 100 and so on.
            If ISTEP = 0 Then Call LoadVibNew(Ndis, ID)
            Jstep = ISTEP Mod NstepF
            If Jstep = 0 And Ndis = 0 Then
                For j = 1 To NPvib
                    For k = 1 To Ndim
                        FLoadVibI(j, k) = FLoadVib(j, k)
                    Next k
                Next j
                Call LoadVibNew(Ndis, ID)
            End If

            If ISTEP = 0 AndAlso KindLvib = 0 Then Call AccelInit(t)

            For j = 1 To Nall
                TfD(j) = 0.0#
            Next j

            ' When Ndis is -2 or lower, the step carries no external load.
            If Ndis > -2 Then
                Call LoadVibSet(Ndis, KindLvib, ISTEP, NstepF)
                For j = 1 To Nall
                    TfW(j) = TfD(j)
                Next j
            Else
                For j = 1 To Nall
                    TfW(j) = 0.0#
                Next j
            End If

            ' Step 0 skips the equilibrium iteration and only evaluates element states below.
            If ISTEP > 0 Then  '## EXTERNAL LOADING ##
                For j = 1 To Nall
                    Tfx(j) = 0.0#
                Next j
                ' Each iteration reassembles stiffness in mode 1, then calls AccelCalc and
                ' DispCalc in that order.
                For Jstep = 1 To 10
                    If KindDPL > 0 Then
                        Call CosCalcD()
                    End If

                    For j = 1 To Nall  ' Ｆｏｒｃｅ
                        TfD(j) = TfW(j)
                    Next j

                    s = "動解析マトリックス計算中   "
                    Call TimCal(1, sTime) : s = s & sTime
                    g.Clear(Color.White)
                    g.DrawString(s, myfont, mybrush, 1, 1)

                    Nst = 0
                    For j = 1 To NumEff
                        Tk(j) = 0.0#
                    Next j

                    n = 0
                    For Ke = 1 To Nelem
                        Call ElemMatrix(Ke, 1, Nst)
                        Call StoreD()
                        If n < 99 Then
                            n += 1
                        Else
                            Application.DoEvents() : n = 0
                        End If
                    Next Ke

                    If Nspring > 0 Then Call SpringSet(1)
                    For j = 1 To NumEff
                        RKmatb(j) = Tk(j)
                    Next j

                    Call AccelCalc(t)
                    Call DispCalc()

                    ' Compares this iteration's increment Disp2 - Disp1 with the previous one
                    ' stored in Tfx, using the same relative test as the static stage. The first
                    ' iteration is never tested because Tfx was just cleared to zero.
                    ErrE = 0.0# : Ywork = 0.0#
                    For j = 1 To Norder
                        Ywork2 = Math.Abs(Disp2(j) - Disp1(j) - Tfx(j))
                        If Ywork2 > ErrE Then ErrE = Ywork2
                        Ywork2 = Math.Abs(Tfx(j))
                        If Ywork2 > Ywork Then Ywork = Ywork2
                        Tfx(j) = Disp2(j) - Disp1(j)
                    Next j
                    '全体方程式の収束
                    If Jstep > 1 AndAlso (ErrE / Ywork) < EpsCalcS Then
                        Kend = 1
                        Exit For
                    End If

                    ' Internal forces are recomputed only when the iteration has not yet
                    ' converged.
                    Call ForceCalc(ISTEP, 0)  '方程式の収束が不十分な場合，内力ベクトルを計算
                    Call ForceCalc2(ISTEP, 0, t) '方程式の収束が不十分な場合，内力ベクトルを計算

                    For Ke = 1 To Nelem
                        Call StateCalc2(Ke, 0)  '応力，内力の計算
                        '摩擦要素における垂直力の計算
                        If KindDPL > 0 Then
                            Call VCosCalc2D()
                        End If
                    Next Ke
                Next Jstep
            End If

            For Ke = 1 To Nelem
                Call StateCalc2(Ke, 1)  '応力，内力の計算
            Next Ke

            '計算結果表示（初期時刻とインクリメントごと）
            Nrem = ISTEP Mod Nstep
            If ISTEP = 0 Or Nrem = 0 Then
                Call RoundTreat(KindTime, NbTime, TimeNew)
                Call ResFile2(Ndis, ISTEP)
                Call ForceCalc(ISTEP, 1)
                Call ForceCalc2(ISTEP, 1, t)
                Nrem = -1
            End If
            If TimeNew >= TimeMax Then
                If Nrem < 0 Then
                    Exit Do
                End If
                Call RoundTreat(KindTime, NbTime, TimeNew)
                Call ResFile2(Ndis, ISTEP)
                Call ForceCalc(ISTEP, 1)
                Call ForceCalc2(ISTEP, 1, t)
                Exit Do
            End If

            s = "ｽﾃｯﾌﾟ" & Str(ISTEP) & " 終了  "
            Call TimCal(1, sTime) : s = s & sTime
            g.Clear(Color.White)
            g.DrawString(s, myfont, mybrush, 1, 1)

            ' Because TimeNew is clamped to TimeMax, this value never goes above 100.
            ProgressBar1.Value = CInt(100.0! * TimeNew / TimeMax)

            If ISTEP > 1 Then
                ' Tally is the number of steps left, for example 100/0.01 - 40 = 60. It is passed
                ' to ReqTime together with the elapsed time of this step.
                Tally = (TimeMax / DTime) - ISTEP
                T2 = Now : Thour = TimeLap(T1, T2)
                Call ReqTime(1.0!, Tally, Thour)
            End If

            '=== 次のＳＴＥＰの修正 ======================================
            For Ke = 1 To Nelem
                For k = 1 To Nvar
                    EForceOld(Ke, k) = EForceNew(Ke, k)
                Next k
            Next Ke
            For j = 1 To Nall
                TfOld(j) = TfD(j)
            Next j

            ISTEP = ISTEP + 1
            ' TimeNew is computed from ISTEP rather than by adding DTime each step, so rounding
            ' error does not accumulate.
            TimeNew = ISTEP * DTime
            If TimeNew + Ttol > TimeMax Then TimeNew = TimeMax
            Call NewStep(pdisp)

            Application.DoEvents()
        Loop

        s = "ｽﾃｯﾌﾟ計算終了   "
        Call TimCal(1, sTime) : s = s & sTime
        g.Clear(Color.White)
        g.DrawString(s, myfont, mybrush, 1, 1)

        If Kend < 3 Then Call ResFile3(Kend)

        ProgressBar1.Value = 100

        Call TimCal(1, sTime)
        ' SwK is closed here, so nothing may write to it after this line.
        s = "END   " & sTime : SwK.WriteLine(s) : SwK.Close()

        Label1.Text = "計算終了！"
        Label2.Text = "計算結果をファイルへ出力しました。"
        s = "計算が終了しました。"
        s = s & vbCrLf & CalcRes

        Label3.Text = "計算終了   " & sTime
        Me.BringToFront()
        Call MsgBox(s, MsgBoxStyle.OkOnly, "計算確認")
        ' Disposal comes after the message box, so the status box stays usable until the user
        ' confirms.
        g.Dispose() : myfont.Dispose() : mybrush.Dispose()
        Me.Close()
    End Sub
End Class
