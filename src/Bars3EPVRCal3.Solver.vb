' Assembles, constrains, factors and solves a symmetric stiffness system stored column by column
' in the shared array Tk, with each column's diagonal position held in Idiag or Idiag0 and the
' right-hand side in TfD. It also derives material moduli from multilinear stress–strain tables
' and writes peak-result tables. Store and SpringSet add element and spring terms to Tk and TfD,
' and RestCond forces a prescribed value onto one equation. Solver1 then overwrites Tk with its
' Uᵀ·D·U factor, and Solver2 needs that factor to turn TfD into the solution, so the steps must
' run in that order. StateCalc and StateCalc2 read the SigmaMat/EpsMat curves, ShellSort2 ranks
' nodes by one coordinate, and ResFile3 writes the maxima to SwK and a shorter copy to CalcRes.
Option Strict Off
Option Explicit On

Imports System.IO

Imports VB = Microsoft.VisualBasic

Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    '
    Private Sub ResFile3(ByVal iconv As Integer)

        ' Writes the peak-response report to SwK and builds the shorter on-screen summary in
        ' CalcRes from a subset of the same lines. Each row is a label, a value, the element
        ' and/or node number and the time, read from parallel arrays filled elsewhere.
        Dim S As String, MsgS As String = "", Sb As String
        Dim h As String = "-------------------------------------------------------"
        '
        Dim I As Integer, Ie As Integer, J As Integer, Kn As Integer
        '
        S = "注）絶対値の最大。" : SwK.WriteLine(h) : SwK.WriteLine("＜振動外力と変位の最大値データ＞") : SwK.WriteLine(S)
        ' Only the displacement heading goes to CalcRes; the force rows below are written to SwK
        ' alone.
        CalcRes = "＜変位の最大値データ＞" & Cr & S
        S = "変数項目、  最大値、          節点番号、   時間" : SwK.WriteLine(S)
        CalcRes = CalcRes & Cr & S
        '
        For I = 1 To Ndim
            ' A force component whose peak is exactly zero gets no row at all.
            If FLvibMax(I) = 0 Then GoTo Sjump1
            Select Case I
                Case 1
                    S = "Ｆvx" : Case 2 : S = "Ｆvy" : Case 3 : S = "Ｆvz"
                Case 4 : S = "Ｍvx" : Case 5 : S = "Ｍvy" : Case 6 : S = "Ｍvz"
            End Select
            S = S & ",  "
            ' The Space calls pad each line to fixed columns 10, 30 and 42 before each value. For
            ' "Ｆvx" the label plus ",  " is 6 characters, so 4 spaces follow; Len counts the
            ' full-width letter as one character. Str puts a leading space before non-negative
            ' numbers.
            Sb = Str(FLvibMax(I)) : S = S & VB.Space(10 - Len(S)) & Sb & ",  "
            Sb = Str(KFLvibMax(I)) : S = S & VB.Space(30 - Len(S)) & Sb & ",  "
            Sb = Str(TFLvibMax(I)) : S = S & VB.Space(42 - Len(S)) & Sb
            SwK.WriteLine(S)
Sjump1:
        Next
        '
        For I = 0 To Ndim
            Select Case I
                ' Index 0 holds the total displacement, so this loop has one row more than the
                ' force loop and never skips zero rows.
                Case 0 : S = "全δ" : Case 1 : S = "δX" : Case 2 : S = "δY" : Case 3 : S = "δZ"
                Case 4 : S = "θx" : Case 5 : S = "θy" : Case 6 : S = "θz"
            End Select
            S = S & ",  "
            Sb = Str(DispMax(I)) : S = S & VB.Space(10 - Len(S)) & Sb & ",  "
            Sb = Str(KDispMax(I)) : S = S & VB.Space(30 - Len(S)) & Sb & ",  "
            Sb = Str(TDispMax(I)) : S = S & VB.Space(42 - Len(S)) & Sb
            SwK.WriteLine(S)
            ' Only the total and the three translations reach CalcRes; rotations stay in the file.
            If I < 4 Then CalcRes = CalcRes & Cr & S
        Next
        '
        S = "注）正負の最大、最小。" : SwK.WriteLine(h) : SwK.WriteLine("＜応力・軸力等の最大・最小値データ＞") : SwK.WriteLine(S)
        CalcRes = CalcRes & Cr & "＜応力の最大・最小値データ＞"
        S = "変数項目、    変数値、          要素番号、  節点番号、   時間" : SwK.WriteLine(S)
        CalcRes = CalcRes & Cr & S
        '
        If Ntype = 1 Then
            ' With Ntype 1 only six result kinds exist, indices 0 to 5 of the Z/KE/KP/T arrays.
            ' Here 4 and 5 are τA and Mises, which the general list below puts at 9 and 11.
            For I = 0 To 5
                Select Case I
                    Case 0
                        ' J is the gap after "max,"/"min," that evens out the label lengths so the
                        ' value columns line up.
                        MsgS = "軸σf " : J = 5
                    Case 1
                        MsgS = "軸力 " : J = 6
                    Case 2
                        MsgS = "剪断ＦyB " : J = 2
                    Case 3
                        MsgS = "剪断ＦzB " : J = 2
                    Case 4
                        MsgS = "剪断τA " : J = 3
                    Case 5
                        MsgS = "σmises " : J = 3
                End Select
                For Ie = 1 To 2
                    Select Case Ie
                        Case 1
                            S = MsgS & "max," & VB.Space(J)
                            ' Each value is followed by spaces that fill a 16- or 12-character
                            ' field. For example, Str(12.5) is " 12.5", 5 characters, so 11 spaces
                            ' follow in the 16-character field.
                            Sb = Str(Zfmax(I)) : Kn = (16 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                            Sb = Str(KEfmax(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                            Sb = Str(KPfmax(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                            S = S & Str(Tfmax(I))
                            SwK.WriteLine(S)
                            ' CalcRes gets the axial-stress max line and the τA and Mises max
                            ' lines.
                            If I = 0 Or I > 3 Then CalcRes = CalcRes & Cr & S
                        Case Else
                            ' The τA and Mises entries (I >= 4) get only a max line.
                            If I < 4 Then
                                S = MsgS & "min," & VB.Space(J)
                                Sb = Str(Zfmin(I)) : Kn = (16 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                                Sb = Str(KEfmin(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                                Sb = Str(KPfmin(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                                S = S & Str(Tfmin(I))
                                SwK.WriteLine(S)
                                ' Of the min lines, only axial stress goes to CalcRes.
                                If I = 0 Then CalcRes = CalcRes & Cr & S
                            End If
                    End Select
                Next
            Next
            ' Returning here means the twelve-kind listing below is used only for other Ntype
            ' values.
            Exit Sub
        End If
        '
        For I = 0 To 11
            ' Other types report twelve kinds: axial stress and force, two shears, torsion, two
            ' bending moments, then bending, combined, shear, torsion and Mises stresses. The
            ' Z/KE/KP/T arrays must therefore hold indices 0 to 11.
            Select Case I
                Case 0
                    MsgS = "軸σf " : J = 5
                Case 1
                    MsgS = "軸力 " : J = 6
                Case 2
                    MsgS = "剪断ＦyB " : J = 2
                Case 3
                    MsgS = "剪断ＦzB " : J = 2
                Case 4
                    MsgS = "捩りＭxB " : J = 2
                Case 5
                    MsgS = "曲げＭyB " : J = 2
                Case 6
                    MsgS = "曲げＭzB " : J = 2
                Case 7
                    MsgS = "曲げσb " : J = 3
                Case 8
                    MsgS = "合計σA " : J = 3
                Case 9
                    MsgS = "剪断τA " : J = 3
                Case 10
                    MsgS = "捩りτp " : J = 3
                Case 11
                    MsgS = "σmises " : J = 3
            End Select
            For Ie = 1 To 2
                Select Case Ie
                    Case 1
                        S = MsgS & "max," & VB.Space(J)
                        Sb = Str(Zfmax(I)) : Kn = (16 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                        Sb = Str(KEfmax(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                        Sb = Str(KPfmax(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                        S = S & Str(Tfmax(I))
                        SwK.WriteLine(S)
                        ' CalcRes keeps axial stress and kinds 7 and above; forces and moments 1
                        ' to 6 appear only in the file.
                        If I = 0 Or I > 6 Then CalcRes = CalcRes & Cr & S
                    Case Else
                        ' Only kinds 0 to 8 get a min line, and of those only 0, 7 and 8 reach
                        ' CalcRes.
                        If I < 9 Then
                            S = MsgS & "min," & VB.Space(J)
                            Sb = Str(Zfmin(I)) : Kn = (16 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                            Sb = Str(KEfmin(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                            Sb = Str(KPfmin(I)) : Kn = (12 - Len(Sb)) : S = S & Sb & "," & VB.Space(Kn)
                            S = S & Str(Tfmin(I))
                            SwK.WriteLine(S)
                            If I = 0 Or I > 6 Then CalcRes = CalcRes & Cr & S
                        End If
                End Select
            Next
        Next
        '
    End Sub
    '
    Private Sub RestCond(ByVal K As Integer, ByVal Mb As Integer, ByVal Nx As Integer, ByVal Ub As Single)
        '
        Dim I As Integer, J As Integer, Kk As Integer, Mr As Integer, Mrf As Integer
        '
        If K > 1 Then
            ' Imposes u_K = Ub on Tk·u = TfD while keeping the matrix symmetric. Each stored
            ' coefficient in column K above the diagonal and in row K to its right is moved to the
            ' right-hand side as −coefficient×Ub and then zeroed. Column c occupies
            ' Tk(Idiag(c−1)+1 … Idiag(c)) with its diagonal last, so row r of column c sits at
            ' Idiag(c) − (c − r).
            Mr = K - Mb + 1
            If Mr < 1 Then Mr = 1
            For I = Mr To K - 1
                J = K - I
                Kk = Idiag(K) - J
                ' Rows above column K's stored top are absent, and this test keeps Kk out of the
                ' previous column. For example, K=5 and Mb=3 check rows 3 and 4 of column 5.
                If Kk > Idiag(K - 1) Then
                    ' A zero Ub would add nothing to the right-hand side, so only the zeroing is
                    ' done.
                    If Ub <> 0 Then TfD(I) = TfD(I) - Tk(Kk) * Ub
                    Tk(Kk) = 0.0#
                End If
            Next
        End If
        '
        If K < Nx Then
            Mrf = Mb
            ' Mrf keeps the scanned columns within Nx; for example, K=Nx−1 and Mb=4 give Mrf=2, so
            ' only column Nx is checked.
            If K + Mb - 1 > Nx Then Mrf = Nx - K + 1
            For J = 2 To Mrf
                ' Kk is row K of column K+J−1, which lies J−1 places above that column's diagonal.
                Kk = Idiag(K + J - 1) - J + 1
                If Kk > Idiag(K + J - 2) Then
                    If Ub <> 0 Then
                        I = K + J - 1
                        TfD(I) = TfD(I) - Tk(Kk) * Ub
                    End If
                    Tk(Kk) = 0.0#
                End If
            Next
        End If
        ' Neither loop touches the diagonal, so setting it here makes equation K read 1·u_K = Ub.
        Tk(Idiag(K)) = 1.0#
        TfD(K) = Ub
        '
    End Sub
    '
    Private Sub RoundPrep2(ByRef kind As Integer, ByRef Nb As Integer, ByVal Zb As Single)
        '
        Dim S As String, Kl As Integer, Kn As Integer
        ' Describes Zb's decimal form from its Str text. With a point, kind=1 and Nb counts the
        ' digits after it: "2.25" gives Kl=4, Kn=2 and Nb=2. Without a point, kind=0 and Nb is one
        ' more than the number of trailing zeros: "1200" gives 3 and "5" gives 1.
        S = LTrim(Str(Zb))
        Kl = Len(S)
        Kn = InStr(S, ".")
        If Kn > 0 Then
            kind = 1 : Nb = Kl - Kn
        Else
            kind = 0 : Nb = 0
            ' Reads characters from the right and also stops at Nb=Kl, so "0" ends with Nb=1.
            Do
                Nb = Nb + 1
            Loop Until Nb = Kl OrElse S.Substring(Kl - Nb, 1) <> "0"
        End If
        '
    End Sub
    '
    Private Sub ShellSort2(ByVal kbuf() As Integer, ByRef kcbuf() As Integer, _
                         ByVal xbuf() As Single, ByVal ybuf() As Single, ByVal zbuf() As Single)
        '
        Dim I As Integer
        ' Ranks nodes 1..Npoint by the coordinate that kbuf(1) selects: 1 for X, 2 for Y, 3 for Z.
        ' kbufs starts as node numbers and worksort as their coordinates, and ShellSortStd sorts
        ' both together. MiniSort2 then receives them with kbuf and the coordinate buffers. The
        ' final loop inverts kbufs as it stands, so kcbuf(node) is that node's position.
        Dim kbufs(Npoint) As Integer
        Dim worksort(Npoint) As Single
        Select Case kbuf(1)
            Case 1
                For I = 1 To Npoint
                    kbufs(I) = I
                    worksort(I) = Xdata(I)
                Next
            Case 2
                For I = 1 To Npoint
                    kbufs(I) = I
                    worksort(I) = Ydata(I)
                Next
            Case 3
                For I = 1 To Npoint
                    kbufs(I) = I
                    worksort(I) = Zdata(I)
                Next
        End Select
        ShellSortStd(Npoint, kbufs, worksort)
        MiniSort2(kbuf, kbufs, worksort, xbuf, ybuf, zbuf)
        '
        For I = 1 To Npoint
            kcbuf(kbufs(I)) = I
        Next
        '
    End Sub
    '
    Private Sub ShellSortStd(ByVal nx As Integer, ByRef nsort() As Integer, ByRef work() As Single)
        '
        Dim I As Integer, J As Integer, K As Integer, M As Integer
        ' Shell sort of work(1..nx) into ascending order that moves nsort in step, so each key
        ' keeps its partner; index 0 is never read. Gaps halve from nx\2 down to 1 (nx=10 uses 5,
        ' 2, 1), and the last pass is a plain insertion sort. An nx of 0 or 1 changes nothing, and
        ' the order among equal keys is not kept.
        Dim Sword As Single
        M = nx
        Do Until M <= 1
            M = M \ 2
            For I = M + 1 To nx
                Sword = work(I) : J = nsort(I) : K = I - M
                Do
                    ' The walk back stops at the first strictly smaller key or once it passes
                    ' index 1.
                    If work(K) < Sword Then Exit Do
                    work(K + M) = work(K) : nsort(K + M) = nsort(K) : K = K - M
                    If K <= 0 Then Exit Do
                Loop
                work(K + M) = Sword : nsort(K + M) = J
            Next
            '
        Loop
        '
    End Sub
    '
    Private Sub Solver1(ByVal Nx As Integer)
        '
        Dim S1 As String, S2 As String
        '
        Dim Ie As Integer, Ij As Integer, Ik As Integer, Im As Integer, Imp As Integer
        ' Factors the symmetric matrix in Tk in place into Uᵀ·D·U, column by column from 2 to Nx.
        ' Off-diagonal entries become U, already divided by the pivot, and diagonals become D.
        ' Column 1 needs no work because its only entry is its own pivot.
        Dim Inn As Integer, Mr As Integer, Is2 As Integer
        Dim Icm As Integer, Ist As Integer
        Dim Kd As Integer, K As Integer, M As Integer
        '
        Dim X As Double, Icp As Integer, Icounter As Integer
        ' The status text with TimCal's output is drawn once before the loop; these drawing
        ' objects are created for each call and disposed at the end.
        Dim gr As System.Drawing.Graphics = PictureBox2.CreateGraphics()
        Dim Fnt As New Font("ＭＳ ゴシック", 9) : Dim myBrush As Brush = New SolidBrush(Color.Black)
        S2 = ""
        '
        S1 = "ｿﾙﾊﾞｰ1 計算中   " : TimCal(1, S2) : S1 = S1 & S2
        '
        '描画領域をクリア
        gr.Clear(System.Drawing.Color.White)
        gr.DrawString(S1, Fnt, myBrush, 1, 1)
        System.Windows.Forms.Application.DoEvents()

        Icounter = 0
        For Ie = 2 To Nx
            ' Ist+r addresses row r of column Ie, and Imp is the column's first stored row, found
            ' from where column Ie−1 ends.
            Ist = Idiag(Ie) - Ie : Icm = Idiag(Ie - 1)
            Imp = Icm - Ist + 1
            For Im = Imp To Ie
                X = 0.0# : Ij = Idiag(Im) - Im
                Is2 = 1
                If Im > 1 Then Is2 = Idiag(Im - 1) - Ij + 1
                ' Only rows stored in both columns contribute, so the sum starts at the later of
                ' the two first rows; first rows 3 and 5 give M=5.
                M = Imp : If Is2 > Imp Then M = Is2
                K = Ist + Im : Inn = Im - 1
                For Ik = M To Inn
                    If (M <= Inn) Then
                        Kd = Ist + Ik : Icp = Idiag(Ik) : Mr = Ij + Ik
                        ' X = Σ U(k,Ie)·D(k)·U(k,Im) over shared rows k < Im; the U(k,Ie) terms
                        ' were already set earlier in this column's pass.
                        X = X + Tk(Kd) * Tk(Icp) * Tk(Mr)
                    End If
                Next
                ' The diagonal is reached last because it needs the whole column: D(Ie) = a − X.
                ' Off-diagonal entries get U(Im,Ie) = (a − X)/D(Im).
                If (Im = Ie) Then
                    Ik = Ist + Ie : Tk(Ik) = Tk(Ik) - X
                Else
                    Ik = Idiag(Im)
                    Tk(K) = (Tk(K) - X) / Tk(Ik)
                End If
            Next
            ' Lets Windows process messages once every 1000 columns so the window keeps responding
            ' during long factorizations.
            If Icounter < 999 Then
                Icounter = Icounter + 1
            Else
                System.Windows.Forms.Application.DoEvents()
                Icounter = 0
            End If
        Next Ie
        '
        gr.Dispose() : Fnt.Dispose() : myBrush.Dispose()
        '
    End Sub
    '
    Private Sub Solver2(ByVal Mh As Integer, ByVal Nx As Integer)
        '
        Dim S1 As String, S2 As String
        '
        Dim Ie As Integer, Ij As Integer, Ik As Integer, Im As Integer, Imp As Integer
        ' Solves with the Uᵀ·D·U factor that Solver1 leaves in Tk, overwriting TfD with the
        ' solution in three passes: forward substitution with Uᵀ, division by each pivot, then
        ' back substitution with U. Mh limits how many columns to the right each back-substitution
        ' row scans.
        Dim K As Integer, M As Integer
        '
        Dim X As Double
        Dim gr As System.Drawing.Graphics = PictureBox2.CreateGraphics()
        Dim Fnt As New Font("ＭＳ ゴシック", 9) : Dim myBrush As Brush = New SolidBrush(Color.Black)

        S2 = ""
        '
        S1 = "ｿﾙﾊﾞｰ2 計算中   " : TimCal(1, S2) : S1 = S1 & S2
        '
        '描画領域をクリア
        gr.Clear(System.Drawing.Color.White)
        gr.DrawString(S1, Fnt, myBrush, 1, 1)
        System.Windows.Forms.Application.DoEvents()

        For Ie = 2 To Nx
            ' Imp is the first stored row of column Ie; when it equals Ie the column holds only
            ' its pivot and nothing is subtracted.
            X = 0.0# : Ij = Idiag(Ie) - Ie : Imp = Idiag(Ie - 1) - Ij + 1
            Im = Ie - 1
            If Imp <> Ie Then
                For Ik = Imp To Im
                    K = Ij + Ik : X = X + Tk(K) * TfD(Ik)
                Next
            End If
            TfD(Ie) = TfD(Ie) - X
        Next
        '
        For Ie = 1 To Nx
            ' A pivot of zero or below stops the run: the message is shown and End terminates the
            ' whole application, so the caller never regains control.
            Im = Idiag(Ie) : If Tk(Im) <= 0.0# Then
                S1 = "ｿﾙﾊﾞｰ2でﾋﾟﾎﾞｯﾄが0以下になりました！"
                MsgBox(S1, MsgBoxStyle.OkOnly, "計算エラー")
                End
            End If
            TfD(Ie) = TfD(Ie) / Tk(Im)
        Next
        '
        For Ie = Nx - 1 To 1 Step -1
            Imp = Ie + 1
            '2006 '03/09
            Im = Imp + Mh - 1
            ' Im = min(Ie+Mh−1, Nx); for example, Ie=4 and Mh=3 scan columns 5 and 6.
            If Im > Nx Then Im = Nx
            X = 0.0# : For Ik = Imp To Im
                ' The left side is column Ik's first stored row; if that row is below row Ie, the
                ' column has no entry in row Ie and is skipped.
                If Idiag(Ik - 1) - Idiag(Ik) + Ik + 1 > Ie Then GoTo skip
                ' M addresses row Ie of column Ik, that is U(Ie,Ik).
                M = Idiag(Ik) - Ik + Ie
                X = X + Tk(M) * TfD(Ik)
skip:        Next
            TfD(Ie) = TfD(Ie) - X
        Next
        '
        gr.Dispose() : Fnt.Dispose() : myBrush.Dispose()
        '
    End Sub
    '
    Private Sub SpringSet(ByVal iredu As Integer)
        '
        ' 各バネ要素の剛性マトリックスを求め全体剛性マトリックスへ加算する
        '  バネ剛性は単位長さあたり(m)の剛性であるから要素長L(m)をかけて(EA/l)L とする
        '
        ' ローカルベクトル(y軸方向をやや傾ける)
        ' 直方向は単位長さ当たりに直している
        ' iredu = 0: 縮小前の方程式番号（静解析）、1: 縮小後の番号 Lcomp（動解析、拘束成分は 0 で飛ばす）
        Dim Ie As Integer, Ik As Integer, I As Integer, Im As Integer, K As Integer, M As Integer
        ' Lq holds the equation numbers of the three translations of the first node (slots 1–3)
        ' and the second node (slots 4–6); a slot is 0 for an absent second node or a component
        ' that Lcomp maps to 0. With iredu 0 the numbers are built from Kcomp (Ntype below 3) or
        ' Lr; with iredu 1 the same positions are looked up in Lcomp.
        Dim Cosv(3) As Single, Xp(3) As Single, Yp(3) As Single, Bm(6) As Single
        Dim Lq(6) As Integer
        '
        For Ie = 1 To Nspring
            ' 両端（第２節点が 0 なら地盤）の並進３成分の方程式番号
            For I = 1 To 6
                ' (I+2)\3 picks node column 1 for I=1–3 and 2 for I=4–6, and (I−1) Mod 3 + 1 gives
                ' component 1–3; for example, I=5 is the second node's component 2.
                Im = KPspring(Ie, (I + 2) \ 3) : Lq(I) = 0
                If Im > 0 Then
                    If Ntype < 3 And iredu = 0 Then
                        Lq(I) = Ndim * (Kcomp(Im) - 1) + (I - 1) Mod 3 + 1
                    ElseIf iredu = 0 Then
                        Lq(I) = Lr(Im) - 1 + (I - 1) Mod 3 + 1
                    ElseIf Ntype < 3 Then
                        Lq(I) = Lcomp(Ndim * (Im - 1) + (I - 1) Mod 3 + 1)
                    Else
                        Lq(I) = Lcomp(LrD(Im) - 1 + (I - 1) Mod 3 + 1)
                    End If
                End If
            Next
            ' A grounded spring adds Cspring(Ie,I) straight onto each translation's diagonal, with
            ' no coupling between components.
            If KPspring(Ie, 2) = 0 Then
                ' 1～3(並進自由度3成分）の変位のみに対してスプリングの作用がある
                For I = 1 To 3
                    Im = Lq(I)
                    If Im > 0 Then
                        Ik = Idiag(Im) : Tk(Ik) = Tk(Ik) + Cspring(Ie, I)
                        ' Spring loads from Fspring are added only when iredu is 0; the reduced
                        ' numbering assembles stiffness alone.
                        If iredu = 0 Then TfD(Im) = TfD(Im) + Fspring(Ie, I)
                    End If
                Next
            Else
                Im = KPspring(Ie, 1) : K = KPspring(Ie, 2)
                Xp(1) = Xdata(Im) : Xp(2) = Ydata(Im) : Xp(3) = Zdata(Im)
                Yp(1) = Xdata(K) : Yp(2) = Ydata(K) : Yp(3) = Zdata(K)
                ' Cosv(3)=(Cosv(1),Cosv(2),Cosv(3))　ねじりバネの場合は不要
                CosCalc2(Xp, Yp, Cosv)
                ' 第１節点は +、第２節点は − の向き。剛性は [B, −B; −B, B]、B = C·cos·cosT
                For I = 1 To 6
                    ' Bm is the direction vector for node 1 followed by its negative for node 2.
                    ' The element matrix is therefore Cspring(Ie,1)·Bm·Bmᵀ, and Fspring(Ie,1) acts
                    ' as equal and opposite nodal forces along the axis.
                    Bm(I) = Cosv((I - 1) Mod 3 + 1) * IIf(I > 3, -1.0!, 1.0!)
                Next I
                For I = 1 To 6
                    Im = Lq(I)
                    If Im > 0 Then
                        If iredu = 0 Then TfD(Im) = TfD(Im) + Fspring(Ie, 1) * Bm(I)
                        ' 対称マトリックスの上三角（Im <= K）のみ格納されている
                        For M = 1 To 6
                            K = Lq(M)
                            ' Only pairs with row ≤ column are added, so looping over every (I, M)
                            ' stores each symmetric term once. A slot with Lq = 0 gives K = 0 and
                            ' fails this test, so absent or restrained ends drop out.
                            If Im <= K Then
                                ' Row Im of column K lies at Idiag(K) − K + Im; Im=10 and K=12
                                ' give Idiag(12)−2. Column K's stored height must reach row Im.
                                Ik = Idiag(K) - K + Im : Tk(Ik) = Tk(Ik) + Cspring(Ie, 1) * Bm(I) * Bm(M)
                            End If
                        Next M
                    End If
                Next I
            End If
        Next Ie
        '
    End Sub
    '
    Private Sub StateCalc(ByVal Kb As Integer, ByRef Kdiv As Integer, ByRef Ej As Single, ByVal Smb As Single)
        '  Smbは新規材料点の計算上のσ
        Dim I As Integer, Ea As Single, Sb As Single, Ec As Single, As0 As Single
        ' Returns in Ej a secant modulus for stress Smb on material Kb's multilinear curve, where
        ' index 0 of SigmaMat/EpsMat is the start of segment 1, and returns the segment used in
        ' Kdiv. Eps1, a thousandth of the first point's strain, is the smallest strain for which
        ' Smb/strain is used.
        Dim Eps1 As Single = EpsMat(Kb, 1) * 0.001 : As0 = 0.0#
        If Smb = 0.0# Then
            Ej = SigmaMat(Kb, 1) / EpsMat(Kb, 1)
        Else
            For I = 1 To NMdiv(Kb)
                ' Takes the first segment whose end stress reaches Smb, and extends the last
                ' segment beyond the final point. For stresses 0, 200, 300, strains 0, 0.001,
                ' 0.011 and Smb=250: Kdiv=2, strain 0.001+50×0.01/100=0.006 and Ej≈41667.
                If Smb <= SigmaMat(Kb, I) Or I = NMdiv(Kb) Then
                    Kdiv = I
                    Sb = SigmaMat(Kb, I) - SigmaMat(Kb, I - 1)
                    ' A flat segment has no single strain for a stress, so its start strain is
                    ' used.
                    If Sb = 0.0# Then
                        As0 = EpsMat(Kb, I - 1)
                    Else
                        Ea = EpsMat(Kb, I) - EpsMat(Kb, I - 1) : Ec = (Smb - SigmaMat(Kb, I - 1)) * Ea / Sb : As0 = EpsMat(Kb, I - 1) + Ec
                    End If
                    Exit For
                End If
            Next
        End If
        ' A strain that is not above Eps1, including zero or a negative value, gives Ej =
        ' DataMat(Kb,1) instead of a division.
        If As0 > Eps1 Then Ej = Smb / As0 : Exit Sub
        Ej = DataMat(Kb, 1)
    End Sub
    '
    Private Sub StateCalc2(ByVal Ie As Integer, ByVal Knew As Integer)
        '
        Dim I As Integer, Ib As Integer, Im As Integer, Kb As Integer
        ' Sets Eyb for element Ie's two directions from the move between SigmaOld and SigmaNew
        ' along its material curve, measured from a shifting origin SigmaBase/EpsBase. Within one
        ' segment the segment slope is used; otherwise Eyb is the stress change over the strain
        ' summed segment by segment. History (origin, SigmaOld, KindMises) changes only when Knew
        ' > 0, so Knew = 0 gives a trial modulus.
        Dim Koff(1) As Integer
        Dim Nmx As Integer
        Dim Aja As Single, Epb As Single, Sgb As Single, Smb As Single, Smz As Single, EpsOld As Single
        Dim Ssa(NMdiv(NumMat(Ie))) As Single
        Dim Zba(NMdiv(NumMat(Ie))) As Single
        Dim Zbai(NMdiv(NumMat(Ie))) As Single
        Dim Sba As Single, Sbi As Single
        '
        Kb = NumMat(Ie) : Nmx = NMdiv(Kb)
        ' Per segment: Ssa is the stress rise, Zbai the strain rise and Zba the slope.
        For I = 1 To Nmx
            Ssa(I) = SigmaMat(Kb, I) - SigmaMat(Kb, I - 1)
            Zbai(I) = EpsMat(Kb, I) - EpsMat(Kb, I - 1)
            Zba(I) = Ssa(I) / Zbai(I)
        Next
        ' 1 2ループは各方向
        For Im = 1 To 2
            Ib = 0 : Sba = SigmaOld(Ie, Im) - SigmaBase(Ie, Im)
            ' Koff(0) and Koff(1) place the old and new stress, measured from the origin, as
            ' signed segment numbers. Values of 1 or more are handled as tension, and the
            ' compression side is indexed by their negation.
            MatDivSet(Kb, Koff(0), Nmx, Sba) : Sbi = SigmaNew(Ie, Im) - SigmaBase(Ie, Im)
            MatDivSet(Kb, Koff(1), Nmx, Sbi)
            If Koff(0) >= 1 Then ' 前回計算時の応力値が材料データの原点より 引張り側にある場合
                If Koff(1) >= Koff(0) Then ' 今回の応力住が前回より引張り側にある場合
                    If Koff(1) = Koff(0) Then
                        ' 今回の応力値が前回と同一の降伏ブロック内にある場合
                        Eyb(Ie, Im) = Zba(Koff(0)) : Ib = 1
                    Else
                        ' Epb starts with the strain from the old stress to the end of its
                        ' segment, and Smb is the stress still to go. With points (0,0),
                        ' (100,0.001), (150,0.006), old 80 and new 120 give
                        ' Epb=0.0002+20/10000=0.0022, Smz=40 and Eyb≈18182.
                        Epb = (SigmaMat(Kb, Koff(0)) - Sba) / Zba(Koff(0)) : Smb = Sbi - SigmaMat(Kb, Koff(0))
                        For I = Koff(0) + 1 To Koff(1)
                            If I = Nmx Then
                                Epb = Epb + (Smb / Zba(Nmx))
                            Else
                                ' A whole intermediate segment adds its full strain; the segment
                                ' where the remaining stress ends adds a part and stops, and the
                                ' last segment takes any remainder without limit.
                                If Smb <= Ssa(I) Then Epb = Epb + (Smb / Zba(I)) : Exit For Else Epb = Epb + Zbai(I) : Smb = Smb - Ssa(I)
                            End If
                        Next
                        Smz = SigmaNew(Ie, Im) - SigmaOld(Ie, Im)
                    End If
                    ' 前回の応力が引張り側、今回の応力値が圧縮側にある場合
                ElseIf Koff(0) = 1 And Koff(1) = -1 Then ' 応力の方向は逆でも降伏区域としては同じ
                    Eyb(Ie, Im) = Zba(1) : Ib = 1
                Else
                    ' Load reversal: EpsOld is the strain from the curve origin up to the old
                    ' stress. The new origin (Aja, Sgb) is set one first-segment step (Zbai(1),
                    ' Ssa(1)) back from the old state.
                    Smb = Sba - SigmaMat(Kb, Koff(0) - 1) : EpsOld = Smb / Zba(Koff(0))
                    ' EpsOld adds the full strain of every segment below the old one.
                    If Koff(0) > 1 Then
                        For I = 1 To Koff(0) - 1
                            EpsOld = EpsOld + Zbai(I)
                        Next
                    End If
                    Aja = EpsBase(Ie, Im) + EpsOld - Zbai(1) : Sgb = SigmaOld(Ie, Im) - Ssa(1)
                    If Knew > 0 Then EpsBase(Ie, Im) = Aja : SigmaBase(Ie, Im) = Sgb
                    Sbi = SigmaNew(Ie, Im) - Sgb : MatDivSet(Kb, Koff(1), Nmx, Sbi)
                    ' Measured from the new origin, a stress on the tension side or in the first
                    ' compression segment keeps the slope Zba(1).
                    If Koff(1) > -2 Then
                        Eyb(Ie, Im) = Zba(1) : Ib = 1
                    Else
                        ' Strain starts at 2×Zbai(1), the span from the old point through the new
                        ' origin to the end of the first compression segment. Smb is the
                        ' compressive stress beyond SigmaMat(Kb,1).
                        Epb = 2.0 * Zbai(1) : Smb = -Sbi - SigmaMat(Kb, 1)
                        For I = 2 To -Koff(1)
                            If I = Nmx Then
                                Epb = Epb + (Smb / Zba(Nmx))
                            Else
                                If Smb <= Ssa(I) Then Epb = Epb + (Smb / Zba(I)) : Exit For Else Epb = Epb + Zbai(I) : Smb = Smb - Ssa(I)
                            End If
                        Next
                        ' Negated so that a compressive change divided by the positive Epb gives a
                        ' positive Eyb.
                        Smz = -(SigmaNew(Ie, Im) - SigmaOld(Ie, Im))
                    End If
                End If
                ' 前回の応力が圧縮側にある場合
            Else
                If Koff(1) <= Koff(0) Then
                    If Koff(1) = Koff(0) Then
                        Eyb(Ie, Im) = Zba(-Koff(0)) : Ib = 1
                    Else
                        ' Compression mirror of the tension step: strain to the end of the old
                        ' segment, then the compressive stress left beyond it.
                        Epb = (SigmaMat(Kb, -Koff(0)) + Sba) / Zba(-Koff(0)) : Smb = -Sbi - SigmaMat(Kb, -Koff(0))
                        For I = -Koff(0) + 1 To -Koff(1)
                            If I = Nmx Then
                                Epb = Epb + (Smb / Zba(Nmx))
                            Else
                                If Smb <= Ssa(I) Then Epb = Epb + (Smb / Zba(I)) : Exit For Else Epb = Epb + Zbai(I) : Smb = Smb - Ssa(I)
                            End If
                        Next : Smz = -(SigmaNew(Ie, Im) - SigmaOld(Ie, Im))
                    End If
                    ' 前回、今回ともに異なる方向の降伏ブロックにある場合
                ElseIf Koff(1) = 1 And Koff(0) = -1 Then
                    Eyb(Ie, Im) = Zba(1) : Ib = 1
                Else
                    ' This is the compression mirror of the reversal above, with the signs of the
                    ' old stress and of the origin shift flipped; Sbi is measured as above.
                    Smb = -Sba - SigmaMat(Kb, -Koff(0) - 1)
                    EpsOld = Smb / Zba(-Koff(0))
                    If -Koff(0) > 1 Then
                        For I = 1 To -Koff(0) - 1
                            EpsOld = EpsOld + Zbai(I)
                        Next
                    End If
                    ' 原点との符号が異なっているので加算になる
                    Aja = EpsBase(Ie, Im) + EpsOld + Zbai(1) : Sgb = SigmaOld(Ie, Im) + Ssa(1)
                    If Knew > 0 Then EpsBase(Ie, Im) = Aja : SigmaBase(Ie, Im) = Sgb
                    Sbi = SigmaNew(Ie, Im) - Sgb : MatDivSet(Kb, Koff(1), Nmx, Sbi)
                    ' Mirror of the reversal test above: a new stress short of the second tension
                    ' segment keeps Zba(1).
                    If Koff(1) < 2 Then
                        Eyb(Ie, Im) = Zba(1) : Ib = 1
                    Else
                        Epb = 2.0 * Zbai(1) : Smb = Sbi - SigmaMat(Kb, 1)
                        For I = 2 To Koff(1)
                            If I = Nmx Then
                                Epb = Epb + (Smb / Zba(Nmx))
                            Else
                                If Smb <= Ssa(I) Then Epb = Epb + (Smb / Zba(I)) : Exit For Else Epb = Epb + Zbai(I) : Smb = Smb - Ssa(I)
                            End If
                        Next
                        Smz = SigmaNew(Ie, Im) - SigmaOld(Ie, Im)
                    End If
                End If
            End If
            ' Ib marks the cases that already have a slope; the rest divide the accumulated stress
            ' change by the accumulated strain.
            If Ib = 0 Then Eyb(Ie, Im) = Smz / Epb
            If Knew > 0 Then
                SigmaOld(Ie, Im) = SigmaNew(Ie, Im)
                If KindMises(Ie, Im) = 0 Then
                    ' KindMises is set once |SigmaNew| exceeds the first segment's stress rise and
                    ' is never cleared here.
                    If Math.Abs(SigmaNew(Ie, Im)) > Ssa(1) Then KindMises(Ie, Im) = 1
                End If
            End If
        Next
        '
    End Sub
    '
    Private Sub Store()
        '
        Dim I As Integer, Id As Integer, Im As Integer, Ik As Integer, K As Integer, M As Integer, Ir As Integer
        ' Adds the element matrix Ek(1..Nvar, 1..Nvar) into Tk, laid out by Idiag0. NPrefer maps
        ' each local index to a global equation, and 0 means that index is not assembled. Only
        ' Ek's upper triangle (Ik ≥ I) is read, and each term goes to the upper-triangle slot
        ' whatever the global order, so Ek is taken as symmetric.
        For I = 1 To Nvar
            Id = NPrefer(I)
            If Id > 0 Then
                For Ik = I To Nvar : K = NPrefer(Ik)
                    If K > 0 Then
                        ' Example: NPrefer(I)=7 and NPrefer(Ik)=4 give row 4 of column 7, so Ir =
                        ' Idiag0(7) − 3.
                        If Id <= K Then Im = Id : M = K Else Im = K : M = Id
                        Ir = Idiag0(M) - M + Im : Tk(Ir) = Tk(Ir) + Ek(I, Ik)
                    End If
                Next
            End If
        Next
        '
    End Sub
End Class
