' Runs a time-stepping vibration response calculation on a small progress form, keeping the
' structure's arrays in class fields that all routines share. Stiffness, mass and damping are
' stored as symmetric skyline (profile) arrays reached through Idiag, and CoeffMatrix supplies
' each element's stiffness and mass for assembly. CmatSet builds the damping array, AccelInit
' solves for the starting acceleration, and AccelCalc forms each step's Newmark right-hand side,
' imposes prescribed accelerations and solves for the new acceleration. BandWidth2 and BandWidth3
' give the half-bandwidth that a node numbering produces.
Imports System.IO

Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    Dim SwK As StreamWriter
    Dim KindTime, KVibOff, Mband, NbTime, NKmaxS, NumEff, NumEff0 As Integer
    ''' <summary>
    ''' Beta is the Newmark parameter used in the displacement predictor of AccelCalc.
    ''' </summary>
    Dim Beta, Cmax, Crate, DeltaMax, DeltaMaxb, EpsCalcS As Single
    Dim RKmax, RMmax As Single

    ''' <summary>
    ''' Idiag(i) is the position of column i's diagonal in the packed skyline arrays. Column i
    ''' occupies Idiag(i-1)+1 .. Idiag(i), so Idiag(0) is read for the first column.
    ''' </summary>
    Dim Idiag(), Idiag0(), KAccSet(), KcheckP(), KCLvib(), KDispMax(6), KDispSet(), KEfmax(11), KEfmin(11), KFLvibMax(6) As Integer
    Dim KindMises(,), KPfmax(11), KPfmin(11), Lcomp(), Lr(), NvarP() As Integer

    Dim Accel0(), Accel1(), Accel2(), BarForce(,), BarYShear(,), BarZShear(,), BarYMoment(,), BarZMoment(,) As Single
    ''' <summary>
    ''' Cmatb, RKmatb and RMmatb share the Idiag layout, with NumEff entries starting at index 1,
    ''' which lets CmatSet combine them entry by entry.
    ''' </summary>
    Dim Cmatb() As Single
    Dim CosXBar(,), CosZBar(,) As Single
    Dim Disp0(), Disp1(), Disp2(), DispMax(6) As Single
    Dim EForce(), Efb() As Single
    Dim EForceNew(,), EForceOld(,) As Single
    Dim Ek(,), Ekb(,), Em(,), Emb(,), EpsBase(,), Eyb(,) As Single
    Dim Fdirect(,), FdirOut(,), FLoadVib(,), FLoadVibI(,), FLoadVibX(,), FLvibMax(6) As Single
    Dim RKmatb() As Single
    Dim RlenBar() As Double
    Dim RMmatb() As Single
    Dim SigmaBase(,), SigmaNew(,), SigmaOld(,) As Single
    Dim TDispMax(6) As Single
    Dim TFLvibMax(6) As Single
    Dim Tfmax(11), Tfmin(11) As Single
    Dim TfxAll(), TfD() As Double
    Dim TfOld() As Single
    Dim TfS() As Single
    Dim Tfx(), Tk() As Double
    Dim Trans(,) As Single
    Dim Vel0(), Vel1(), Vel2(), Zfmax(11), Zfmin(11) As Single

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(152, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "振動応答計算の実行"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(256, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox2.Location = New System.Drawing.Point(112, 200)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(190, 24)
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Location = New System.Drawing.Point(112, 144)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(260, 24)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(48, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(176, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Label3"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(56, 256)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(384, 24)
        Me.ProgressBar1.TabIndex = 6
        '
        'Bars3EPVRCal3
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(496, 302)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Bars3EPVRCal3"
        Me.Text = "Bars3EPVRCal3"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#Region "加速度の計算"

    ''' <summary>
    ''' TfD is only decremented here, so whatever it holds on entry is the starting load. Damping
    ''' and stiffness terms at predicted states are subtracted from it, and the system is then
    ''' solved for Accel2. mh bounds how far the upper-triangle walk looks to the right.
    ''' </summary>
    Private Sub AccelCalc(ByVal mh As Integer)
        Dim i, N1, j, j1, N2, N3 As Integer
        Dim a, Ao, dt As Double

        '・・・・・・速度ベクトルの貢献・・・・・・

        If KindVEqua = 1 Then
            ' With KindVEqua = 1 the velocity is predicted as Vel1 + (DTime/2)·Accel1, the Newmark
            ' form with gamma of one half.
            dt = 0.5 * DTime
            ' When damping is nodal with no dashpots, CmatSet fills only diagonal entries, so one
            ' product per row is enough.
            If KindDamp = 1 And Ndamp = 0 Then
                For i = 1 To Norder
                    a = Cmatb(Idiag(i)) * (Vel1(i) + dt * Accel1(i))
                    TfD(i) = TfD(i) - a
                Next
            Else
                For i = 1 To Norder
                    a = 0
                    ' Skyline walk of column i runs from the top of the column down to the
                    ' diagonal. For example, Idiag(2)=3 and Idiag(3)=6 give N1 = 4, 5, 6 for rows
                    ' 1, 2, 3.
                    For N1 = Idiag(i - 1) + 1 To Idiag(i)
                        j1 = i - (Idiag(i) - N1)
                        a = a + Cmatb(N1) * (Vel1(j1) + dt * Accel1(j1))
                    Next N1
                    ' Symmetric upper part: row i of column N1 sits at Idiag(N1)-(N1-i) and exists
                    ' only if that index lies past the end of column N1-1. With the same Idiag,
                    ' i=1 and N1=3 give N3=4 > 3, so the entry is used.
                    If i < Norder Then
                        N2 = i + mh - 1
                        If N2 > Norder Then N2 = Norder
                        For N1 = i + 1 To N2
                            N3 = Idiag(N1) - N1 + i
                            If N3 > Idiag(N1 - 1) Then a = a + Cmatb(N3) * (Vel1(N1) + dt * Accel1(N1))
                        Next N1
                    End If
                    TfD(i) = TfD(i) - a
                Next
            End If
        End If

        '・・・・・・変位ベクトルの貢献・・・・・・

        dt = (0.5 - Beta) * DTime * DTime
        ' The stiffness term uses the Newmark displacement predictor d + DTime·v + (1/2 −
        ' Beta)·DTime²·a, with the same skyline walk as the damping product.
        For i = 1 To Norder
            a = 0
            For N1 = Idiag(i - 1) + 1 To Idiag(i)
                j1 = i - (Idiag(i) - N1)
                Ao = Disp1(j1) + DTime * Vel1(j1) + dt * Accel1(j1)
                a = a + RKmatb(N1) * Ao
            Next N1
            If i < Norder Then
                N2 = i + mh - 1
                If N2 > Norder Then N2 = Norder
                For N1 = i + 1 To N2
                    N3 = Idiag(N1) - N1 + i
                    If N3 > Idiag(N1 - 1) Then
                        Ao = Disp1(N1) + DTime * Vel1(N1) + dt * Accel1(N1)
                        a = a + RKmatb(N3) * Ao
                    End If
                Next N1
            End If
            TfD(i) = TfD(i) - a
        Next

        '・・・・・・連立方程式による方法・・・・・・

        TKmatSet()
        ' RestCond runs after TKmatSet and imposes each prescribed Accel2(j) on equation
        ' KCLvib(i). This happens only when KindLvib = 1 and KVibOff is 0.
        If KindLvib = 1 And KVibOff = 0 Then
            For i = 1 To NLvib
                j = KCLvib(i)
                RestCond(j, Mband, Norder, Accel2(j))
            Next
        End If
        ' Solver1 and then Solver2 work on the shared Tk and TfD arrays, and the solution is read
        ' back from TfD.
        Solver1(Norder)
        Solver2(Mband, Norder)
        ' Equations flagged in KAccSet keep their prescribed Accel2 value instead of the solved
        ' one.
        For i = 1 To Norder
            If KAccSet(i) = 0 Then Accel2(i) = TfD(i)
        Next

    End Sub

    ''' <summary>
    ''' Copies the mass skyline into Tk and solves against TfD, so the starting acceleration
    ''' satisfies M·a = TfD.
    ''' </summary>
    Private Sub AccelInit(ByVal mh As Integer)
        Dim i As Integer
        For i = 1 To NumEff
            Tk(i) = RMmatb(i)
        Next
        Solver1(Norder)
        Solver2(mh, Norder)
        For i = 1 To Norder
            Accel2(i) = TfD(i)
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Half-bandwidth for a fixed count of unknowns per node. It takes the largest renumbered-node
    ''' gap in kcbuf across elements, springs and dashpots, skipping springs and dashpots whose
    ''' second node is 0 or less. With Ndim = 3 and a largest gap of 2, the result is 3·(2+1) = 9.
    ''' </summary>
    Private Sub BandWidth2(ByRef mb As Integer, ByVal kcbuf() As Integer)
        Dim i, N1, N2, Nd, K1, K2 As Integer
        Dim Ndmax As Integer = 0
        For i = 1 To Nelem
            N1 = NNelem(i, 1)
            N2 = NNelem(i, 2)
            Nd = Math.Abs(kcbuf(N1) - kcbuf(N2))
            If Nd > Ndmax Then Ndmax = Nd
        Next
        If Nspring > 0 Then
            For i = 1 To Nspring
                K1 = KPspring(i, 1)
                K2 = KPspring(i, 2)
                If K2 > 0 Then
                    Nd = Math.Abs(kcbuf(K1) - kcbuf(K2))
                    If Nd > Ndmax Then Ndmax = Nd
                End If
            Next
        End If
        If Ndamp > 0 Then
            For i = 1 To Ndamp
                K2 = KPdamp(i, 2)
                If K2 > 0 Then
                    K2 = kcbuf(K2)
                    K1 = kcbuf(KPdamp(i, 1))
                    Nd = Math.Abs(K1 - K2)
                    If Nd > Ndmax Then Ndmax = Nd
                End If
            Next
        End If
        mb = Ndim * (Ndmax + 1)
    End Sub

    ''' <summary>
    ''' Variant for a varying count of unknowns per node. For each connection it sums nvarb over
    ''' every renumbered position between the two ends inclusive, and returns the largest sum. Ends
    ''' at positions 2 and 4 with nvarb values 3, 6, 3 give 12.
    ''' </summary>
    Private Sub BandWidth3(ByRef mb As Integer, ByVal kcbuf() As Integer, ByVal nvarb() As Integer)
        Dim i, j, N1, N2, K1, K2, Kt, Nsum As Integer
        Dim Nmax As Integer = 0
        For i = 1 To Nelem
            N1 = NNelem(i, 1)
            N2 = NNelem(i, 2)
            K1 = kcbuf(N1)
            K2 = kcbuf(N2)
            If K1 > K2 Then
                Kt = K1
                K1 = K2
                K2 = Kt
            End If
            Nsum = 0
            For j = K1 To K2
                Nsum = Nsum + nvarb(j)
            Next j
            If Nsum > Nmax Then Nmax = Nsum
        Next
        If Nspring > 0 Then
            For i = 1 To Nspring
                N1 = KPspring(i, 1)
                N2 = KPspring(i, 2)
                If N2 > 0 Then
                    K1 = kcbuf(N1)
                    K2 = kcbuf(N2)
                    If K1 > K2 Then
                        Kt = K1
                        K1 = K2
                        K2 = Kt
                    End If
                    Nsum = 0
                    For j = K1 To K2
                        Nsum = Nsum + nvarb(j)
                    Next j
                    If Nsum > Nmax Then Nmax = Nsum
                End If
            Next
        End If
        If Ndamp > 0 Then
            For i = 1 To Ndamp
                K2 = KPdamp(i, 2)
                If K2 > 0 Then
                    K2 = kcbuf(K2)
                    K1 = kcbuf(KPdamp(i, 1))
                    If K1 > K2 Then
                        Kt = K1
                        K1 = K2
                        K2 = Kt
                    End If
                    Nsum = 0
                    For j = K1 To K2
                        Nsum = Nsum + nvarb(j)
                    Next j
                    If Nsum > Nmax Then Nmax = Nsum
                End If
            Next
        End If
        mb = Nmax
    End Sub

    Private Sub CmatSet()
        ' ReDim clears Cmatb before filling. With KindDamp = 0, C = CoeffM·M + CoeffK·K is formed
        ' entry by entry over the shared skyline layout.
        ReDim Cmatb(NumEff)
        If KindDamp = 0 Then
            For i As Integer = 1 To NumEff
                Cmatb(i) = CoeffM * RMmatb(i) + CoeffK * RKmatb(i)
            Next
        Else
            ' Otherwise each node with Nodemb > 0 takes the next Cmatrix value in node order,
            ' placed only on the diagonal of equation Lcomp(N1). DampSet then adds dashpots when
            ' Ndamp > 0.
            Dim N2 As Integer = 0
            For N1 As Integer = 1 To Nall
                If Nodemb(N1) > 0 Then
                    N2 = N2 + 1
                    Dim N3 As Integer = Lcomp(N1)
                    Cmatb(Idiag(N3)) = Cmatrix(N2)
                End If
            Next
        End If
        If Ndamp > 0 Then DampSet()
    End Sub

    ''' <summary>
    ''' Forms element ie's stiffness Ek and mass Em, with Young's modulus taken as the mean of the
    ''' two end values in Eyb. Ntype 1 is an axial bar with 3 unknowns per end. Ntype 2 is a
    ''' 12-unknown frame: H2 drives the bending block of unknowns 2, 6, 8, 12, and H1 the block of
    ''' 3, 5, 9, 11. Only nonzero entries are written, so other entries keep their previous
    ''' contents.
    ''' </summary>
    Private Sub CoeffMatrix(ByVal istage As Integer, ByVal ie As Integer)
        Dim k As Integer = NumMat(ie)
        Dim Ey As Single = 0.5 * (Eyb(ie, 1) + Eyb(ie, 2))
        Dim Nu As Single = DataMat(k, 2)
        Dim Area As Single = DataMat(k, 4)
        Dim H1 As Single = DataMat(k, 5)
        Dim H2 As Single = DataMat(k, 6)
        Dim Jt As Single = DataMat(k, 7)
        ' Isotropic relation. For example, Nu=0.3 gives G = Ey/2.6.
        Dim G As Single = Ey / (2 * (1 + Nu))
        Dim Ro As Single = RouMat(k)
        Dim L As Single = RlenBar(ie), L2 As Single = L * L, L3 As Single = L * L2
        Dim EoL As Single = Ey * Area / L
        Dim T1, T2, T3, T4, T5, T6, T7 As Single
        Select Case Ntype
            Case 1
                Ek(1, 1) = EoL : Ek(1, 4) = -EoL : Ek(4, 1) = -EoL : Ek(4, 4) = EoL
            Case 2
                T1 = 12 * Ey * H2 / L3 : T2 = 6 * Ey * H2 / L2
                T3 = 12 * Ey * H1 / L3 : T4 = 6 * Ey * H1 / L2
                T5 = G * Jt / L : T6 = 4 * Ey * H1 / L
                T7 = 4 * Ey * H2 / L
                Ek(1, 1) = EoL : Ek(1, 7) = -EoL : Ek(7, 1) = -EoL
                Ek(2, 2) = T1 : Ek(2, 6) = T2 : Ek(6, 2) = T2 : Ek(2, 8) = -T1
                Ek(8, 2) = -T1 : Ek(2, 12) = T2 : Ek(12, 2) = T2
                Ek(3, 3) = T3 : Ek(3, 5) = -T4 : Ek(5, 3) = -T4 : Ek(3, 9) = -T3
                Ek(9, 3) = -T3 : Ek(3, 11) = -T4 : Ek(11, 3) = -T4
                Ek(4, 4) = T5 : Ek(4, 10) = -T5 : Ek(10, 4) = -T5
                Ek(5, 5) = T6 : Ek(5, 9) = T4 : Ek(9, 5) = T4 : Ek(5, 11) = 0.5 * T6 : Ek(11, 5) = 0.5 * T6
                Ek(6, 6) = T7 : Ek(6, 8) = -T2 : Ek(8, 6) = -T2 : Ek(6, 12) = 0.5 * T7 : Ek(12, 6) = 0.5 * T7
                Ek(7, 7) = EoL : Ek(8, 8) = T1 : Ek(8, 12) = -T2 : Ek(12, 8) = -T2
                Ek(9, 9) = T3 : Ek(9, 11) = T4 : Ek(11, 9) = T4 : Ek(10, 10) = T5 : Ek(11, 11) = T6 : Ek(12, 12) = T7
        End Select

        Dim i, j, N1 As Integer
        Dim s As Single
        ' Ekb = Ek·Trans. For istage = 0, Ek is replaced by Trans transposed times Ekb, giving
        ' global axes. Otherwise Ek stays local and Ekb keeps the half-transformed product.
        For i = 1 To Nvar
            For j = 1 To Nvar
                s = 0
                For N1 = 1 To Nvar
                    s = s + (Ek(i, N1) * Trans(N1, j))
                Next N1
                Ekb(i, j) = s
            Next
        Next
        If istage = 0 Then
            For i = 1 To Nvar
                For j = 1 To Nvar
                    s = 0
                    For N1 = 1 To Nvar
                        s = s + (Trans(N1, i) * Ekb(N1, j))
                    Next N1
                    Ek(i, j) = s
                Next
            Next
        End If
        ' Am is density·area·length, and EoL is reused as Am/3. For example, Ro = 2, Area = 0.5
        ' and L = 3 give Am = 3, so the bar diagonal terms are 1 and the end couplings 0.5.
        Dim Am As Single = Ro * Area * L
        EoL = Am / 3
        Select Case Ntype
            Case 1
                Em(1, 1) = EoL : Em(1, 4) = 0.5 * EoL : Em(2, 2) = EoL : Em(2, 5) = 0.5 * EoL
                Em(3, 3) = EoL : Em(3, 6) = 0.5 * EoL : Em(4, 1) = 0.5 * EoL : Em(4, 4) = EoL
                Em(5, 2) = 0.5 * EoL : Em(5, 5) = EoL : Em(6, 3) = 0.5 * EoL : Em(6, 6) = EoL
            Case 2
                T1 = 13 * Am / 35
                T2 = 11 * Am * L / 210
                T3 = 9 * Am / 70
                T4 = 13 * Am * L / 420
                ' The torsional mass per end, T8 = Am·(H1+H2)/(3·Area), scales with H1+H2 in the
                ' way a polar moment does.
                Dim T12 As Single = (H1 + H2) / Area
                Dim T8 As Single = Am * T12 / 3
                Dim T9 As Single = Am * L2 / 105, T10 As Single = Am * L2 / 140
                Em(1, 1) = EoL : Em(1, 7) = 0.5 * EoL : Em(7, 1) = 0.5 * EoL
                Em(2, 2) = T1 : Em(2, 6) = T2 : Em(6, 2) = T2 : Em(2, 8) = T3 : Em(8, 2) = T3
                Em(2, 12) = -T4 : Em(12, 2) = -T4 : Em(3, 3) = T1 : Em(3, 5) = -T2 : Em(5, 3) = -T2
                Em(3, 9) = T3 : Em(9, 3) = T3 : Em(3, 11) = T4 : Em(11, 3) = T4 : Em(4, 4) = T8 : Em(4, 10) = 0.5 * T8
                Em(10, 4) = 0.5 * T8 : Em(5, 5) = T9 : Em(5, 9) = -T4 : Em(9, 5) = -T4 : Em(5, 11) = -T10
                Em(11, 5) = -T10 : Em(6, 6) = T9 : Em(6, 8) = T4 : Em(8, 6) = T4 : Em(6, 12) = -T10
                Em(12, 6) = -T10 : Em(7, 7) = EoL : Em(8, 8) = T1 : Em(8, 12) = -T2 : Em(12, 8) = -T2
                Em(9, 9) = T1 : Em(9, 11) = T2 : Em(11, 9) = T2 : Em(10, 10) = T8 : Em(11, 11) = T9 : Em(12, 12) = T9
        End Select
        ' The mass is always rotated to global axes as Trans transposed times Em times Trans,
        ' whatever istage is.
        For i = 1 To Nvar
            For j = 1 To Nvar
                s = 0
                For N1 = 1 To Nvar
                    s = s + (Em(i, N1) * Trans(N1, j))
                Next N1
                Emb(i, j) = s
            Next
        Next
        For i = 1 To Nvar
            For j = 1 To Nvar
                s = 0
                For N1 = 1 To Nvar
                    s = s + (Trans(N1, i) * Emb(N1, j))
                Next N1
                Em(i, j) = s
            Next
        Next
    End Sub

End Class
