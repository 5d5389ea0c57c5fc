' Prepares data for a structural analysis of frame and shell elements. It scatters element
' stiffness and mass matrices into profile-stored global arrays, forms the combined mass, damping
' and stiffness matrix used for time stepping, builds element rotation matrices, updates
' local-axis cosines from deformed node positions, and turns element self-weight into equivalent
' nodal forces. The routines read and write arrays shared across the partial class (Tk, RMmatb,
' Idiag, CosXBar/CosYBar/CosZBar, TfD, the bar end-action arrays) rather than taking arguments.
' StoreD, StoreS and both weight loaders add to what is already stored, so calling one of them
' twice adds its contribution twice. VCosCalc2 and VCosCalc2D read TransMat right after calling
' TMatrixCos, so they depend on that call leaving its result there.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Public Class Bars3EPVRCal3
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the upper triangle of the element stiffness Ek into the profile-stored global array Tk.
    ''' NPrefer maps each local DOF to a global equation number, and a non-positive number means the
    ''' DOF is not in the system, so it is skipped. Only i &gt;= j is visited, so Ek is taken as
    ''' symmetric.
    ''' </summary>
    Private Sub StoreD()
        Dim j2, n2, i, j, ii, jj, Ncheck As Integer
        'by Idiag look for address for symmetric storage
        For j = 1 To Nvar
            j2 = NPrefer(j)
            If j2 <= 0 Then Continue For
            For i = j To Nvar
                n2 = NPrefer(i)
                If n2 <= 0 Then Continue For

                ' Ordering the pair so jj is the smaller equation number always addresses the row
                ' of the larger one, whose stored part runs up to its diagonal.
                If j2 <= n2 Then
                    jj = j2 : ii = n2
                Else
                    jj = n2 : ii = j2
                End If

                ' Idiag(ii) is the position of row ii's diagonal, and column jj lies ii - jj
                ' places before it. Example: Idiag(5) = 12, ii = 5, jj = 3 gives 12 - 5 + 3 = 10.
                Ncheck = Idiag(ii) - ii + jj
                Tk(Ncheck) = Tk(Ncheck) + Ek(j, i)
            Next i
        Next j
    End Sub

    ''' <summary>
    ''' Performs the same scatter as StoreD and also adds the element mass Em into RMmatb at the
    ''' same profile positions, so Tk and RMmatb share one Idiag layout.
    ''' </summary>
    Private Sub StoreS()
        Dim j2, n2, i, j, ii, jj, Ncheck As Integer
        For j = 1 To Nvar
            j2 = NPrefer(j)
            If j2 <= 0 Then Continue For
            For i = j To Nvar
                n2 = NPrefer(i)
                If n2 <= 0 Then Continue For

                If j2 <= n2 Then
                    jj = j2 : ii = n2
                Else
                    jj = n2 : ii = j2
                End If

                Ncheck = Idiag(ii) - ii + jj
                Tk(Ncheck) = Tk(Ncheck) + Ek(j, i)
                RMmatb(Ncheck) = RMmatb(Ncheck) + Em(j, i)
            Next i
        Next j
    End Sub

    ''' <summary>
    ''' rsec is passed by value, so the caller's seconds are unchanged and the text comes back only
    ''' through tima.
    ''' </summary>
    Private Sub TimConv(ByRef tima As String, rsec As Single)
        Dim hr As Single, min2 As Single
        ' The remaining seconds are cut to whole seconds. Example: 3725.4 s gives hr = 1 with
        ' 125.4 left, then min2 = 2 and Int(5.4) = 5.
        hr = Int(rsec / 3600.0!) : rsec = rsec - hr * 3600.0! : min2 = Int(rsec / 60.0!) : rsec = Int(rsec - min2 * 60.0!)
        ' Str puts a leading space before each non-negative number, giving e.g. " 1h 2min 5s".
        tima = Str(hr) + "h" + Str(min2) + "min" + Str(rsec) + "s"
    End Sub
    ''' <summary>
    ''' Returns the seconds from date1 to date2 to millisecond resolution, built from time-of-day
    ''' fields. Any change of calendar date adds exactly one day, so the interval is taken to cross
    ''' at most one midnight. Example: 23:59:50 to 00:00:10 the next day gives 86410 - 86390 = 20.
    ''' </summary>
    Private Function TimeLap(date1 As Date, date2 As Date) As Single
        Dim secA As Single, secB As Single, rsec As Single
        rsec = 0.0#
        If date1.Date <> date2.Date Then rsec = 86400.0#
        secA = 3600 * date1.Hour + 60 * date1.Minute + date1.Second : secA = secA + 0.001 * date1.Millisecond
        secB = rsec + 3600 * date2.Hour + 60 * date2.Minute + date2.Second : secB = secB + 0.001 * date2.Millisecond
        rsec = secB - secA
        TimeLap = rsec
    End Function
    ''' <summary>
    ''' Builds Tk = RMmatb + Beta*DTime^2*RKmatb + 0.5*DTime*damping over the NumEff profile
    ''' entries. Which damping terms are added depends on KindVEqua, KindDamp and Ndamp. Example:
    ''' DTime = 0.01 and Beta = 0.25 give Delt2 = 2.5e-5 and stepb = 0.005.
    ''' </summary>
    Private Sub TKmatSet()
        Dim i, Ncheck As Integer, stepb, Delt2 As Single
        For i = 1 To NumEff
            Tk(i) = 0.0#
        Next i
        stepb = 0.5# * DTime : Delt2 = Beta * DTime * DTime
        For i = 1 To NumEff
            Tk(i) = RMmatb(i) + Delt2 * RKmatb(i)
            ' The whole damping profile is added when KindVEqua is 1 and either KindDamp is 0 or
            ' Ndamp is positive.
            If KindVEqua = 1 And (KindDamp = 0 Or Ndamp > 0) Then Tk(i) = Tk(i) + stepb * Cmatb(i)
        Next i
        ' Only KindVEqua = 1, KindDamp = 1, Ndamp = 0 reaches the loop below, which adds just the
        ' diagonal damping terms of the first Norder rows. Every other combination gets no damping
        ' term.
        If KindVEqua <> 1 Or KindDamp <> 1 Or Ndamp <> 0 Then Exit Sub
        For i = 1 To Norder
            Ncheck = Idiag(i)
            Tk(Ncheck) = Tk(Ncheck) + stepb * Cmatb(Ncheck)
        Next i
    End Sub

    ''' <summary>
    ''' Copies the element's three local-axis cosine rows into tcos and repeats them as diagonal 3x3
    ''' blocks of Trans. Blocks 1-3 and 4-6 are always set, and 7-9 and 10-12 are set too when Ntype
    ''' exceeds 1. Entries of Trans outside these blocks are not written here.
    ''' </summary>
    Private Sub TransMatrix(ie As Integer)
        'Calculate transformation matrix  for beam element "ie"
        Dim i, j As Integer, cosx As Single
        Dim tcos(,) As Single
        ReDim tcos(3, 3)

        For i = 1 To 3
            For j = 1 To 3
                Select Case i
                    Case 1 : cosx = CosXBar(ie, j)
                    Case 2 : cosx = CosYBar(ie, j)
                    Case 3 : cosx = CosZBar(ie, j)
                End Select
                tcos(i, j) = cosx
            Next j
        Next i

        'to order transformation matrix of between DOF directions
        For i = 1 To 3
            For j = 1 To 3
                cosx = tcos(i, j)
                Trans(i, j) = cosx
                Trans(i + 3, j + 3) = cosx
                If Ntype <= 1 Then Continue For
                Trans(i + 6, j + 6) = cosx
                Trans(i + 9, j + 9) = cosx
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' For each element, rebuilds the local frame from the deformed chord (node coordinates plus
    ''' the difference of node displacements in Tfx) and writes the result to CosYBar.
    ''' </summary>
    Private Sub VCosCalc2()
        'to generate x_bar and y_bar cosines for pipeline elements from given
        ' initial cosines of local x-axis of pipe "ie" - element number

        'i loop for elements

        Dim ie, jjj, i, j, Tx As Integer, Direct(3) As Single, dirold(3) As Single
        Dim factor, pi2, alpha, Beta2, gamma As Single, rx, Sx, mysx As Single
        Const pi As Single = 3.141593!
        Dim Tmat(4) As Single
        pi2 = 1.570796! : factor = 0.017453294!
        For ie = 1 To Nelem
            'calc of direct[] of local x_bar
            i = NNelem(ie, 1) : j = NNelem(ie, 2)
            Direct(1) = Xdata(j) - Xdata(i)
            Direct(2) = Ydata(j) - Ydata(i)
            Direct(3) = Zdata(j) - Zdata(i)
            For jjj = 1 To 3 : dirold(jjj) = Direct(jjj) : Next jjj

            'ie: original element number and i  node of element ie
            ' jjj : component direction of i node (global) XYZ_bar

            If Ntype < 3 Then
                ' i and j are reused as offsets to each node's first displacement slot in Tfx. For
                ' Ntype below 3 the offset is Ndim times the Kcomp node number less one; otherwise
                ' it comes from Lr.
                i = Ndim * (Kcomp(i) - 1)
                j = Ndim * (Kcomp(j) - 1)
            Else
                i = Lr(i) - 1
                j = Lr(j) - 1
            End If
            Direct(1) = Direct(1) + Tfx(j + 1) - Tfx(i + 1)
            Direct(2) = Direct(2) + Tfx(j + 2) - Tfx(i + 2)
            Direct(3) = Direct(3) + Tfx(j + 3) - Tfx(i + 3)

            'calculate alpha,beta abd gamma of pipe local x_bar axis
            gamma = -AngleYBar(ie) * factor 'Y rotationally ie
            ' The chord is flipped to point up in global Z, and gamma is negated with it so the
            ' roll stays tied to the flipped direction.
            If Direct(3) < 0.0# Then
                gamma = -gamma
                For jjj = 1 To 3 : Direct(jjj) = -Direct(jjj) : Next jjj
            End If
            Tx = 0

            ' The tilt test uses the undeformed chord dirold. An element that starts horizontal
            ' keeps Beta2 = 0 even if displacements tilt it. One that starts vertical gets Beta2 =
            ' pi/2 and alpha = 0 and skips the azimuth step.
            If dirold(3) = 0.0# Then
                Beta2 = 0.0#
            ElseIf dirold(1) = 0.0# And dirold(2) = 0.0# Then
                Beta2 = pi2 : Tx = 1 : alpha = 0
            Else
                rx = 0.0#
                For jjj = 1 To 3
                    rx = rx + Direct(jjj) * Direct(jjj)
                Next jjj
                mysx = Sqrt(rx)
                rx = 0.0#
                For jjj = 1 To 2
                    rx = rx + Direct(jjj) * Direct(jjj)
                Next jjj : Sx = Sqrt(rx)
                ' Beta2 is minus the elevation of the chord above the XY plane.
                Beta2 = -Atan(Direct(3) / Sx)
            End If

            If Tx = 1 Then GoTo Jump110
            ' alpha is the azimuth of the chord's XY projection; the on-axis cases avoid dividing
            ' by zero. Example: Direct = (-1, 1, z) gives Atan(-1) = -pi/4, and adding pi gives
            ' 3*pi/4.
            If Direct(1) = 0.0# Then
                If Direct(2) > 0.0# Then
                    alpha = pi2
                Else
                    alpha = -pi2
                End If
            ElseIf Direct(2) = 0.0# Then
                If Direct(1) > 0.0# Then
                    alpha = 0.0#
                Else
                    alpha = pi
                End If
            Else
                alpha = Atan(Direct(2) / Direct(1))
                If Direct(1) < 0.0# Then alpha = alpha + pi
            End If
Jump110:

            'transformation matrix of pipe axis
            TMatrixCos(gamma, Beta2, alpha)

Jump200:
            'calculate CosBarY[ie,j] and CosBarZ[ie,j] directions
            'of pipe ie by using transformation matrix of pipe axis "TransMat"
            'and given directions of original Y_bar and Z_bar axes "Cos0YBar...."
            'for 2-noded element
            Tmat(1) = 0.0# : Tmat(2) = 0.0# : Tmat(3) = 1.0# : Tmat(4) = 1.0#
            ' With Tmat = (0, 0, 1, 1), each CosYBar component is TransMat(i,3) + TransMat(i,4).
            ' Only CosYBar is written here; CosXBar and CosZBar keep their values.
            For i = 1 To 3
                rx = 0.0#
                For j = 1 To 4
                    rx = rx + TransMat(i, j) * Tmat(j)
                Next j : CosYBar(ie, i) = rx
            Next i
        Next ie
    End Sub

    ''' <summary>
    ''' Follows the same steps as VCosCalc2 with two differences. Node offsets are Ndim*(node - 1)
    ''' without Kcomp, or come from LrD when Ntype &gt;= 3. The chord also gets displacements from
    ''' both TfS and TfxAll.
    ''' </summary>
    Private Sub VCosCalc2D()
        'to generate x_bar and y_bar cosines for pipeline elements from given
        ' initial cosines of local x-axis of pipe "ie" - element number
        'For continuum model ( SBLOCK) of 2D shell element
        'Either Tfx or Tfs can be used

        'i loop for elements

        Dim ie, jjj, jj, i, j, m, mm, Tx As Integer, Direct(3) As Single, dirold(3) As Single
        Dim factor, pi2, alpha, Beta2, gamma As Single, rx, Sx, mysx As Single
        Const pi As Single = 3.141593!
        Dim Tmat(4) As Single
        pi2 = 1.570796! : factor = 0.017453294!
        For ie = 1 To Nelem
            'calc of direct[] of local x_bar
            i = NNelem(ie, 1) : j = NNelem(ie, 2)
            Direct(1) = Xdata(j) - Xdata(i)
            Direct(2) = Ydata(j) - Ydata(i)
            Direct(3) = Zdata(j) - Zdata(i)
            For jjj = 1 To 3 : dirold(jjj) = Direct(jjj) : Next jjj

            'ie: original element number and i  node of element ie
            ' jjj : component direction of i node (global) XYZ_bar

            If Ntype < 3 Then
                m = Ndim * (i - 1)
                mm = Ndim * (j - 1)
            Else
                m = LrD(i) - 1
                mm = LrD(j) - 1
            End If
            For jj = 1 To 3
                Direct(jj) = Direct(jj) + TfS(mm + jj) - TfS(m + jj)
                ' Both displacement sources are summed into the chord, and Lcomp maps each slot to
                ' its TfxAll index.
                Direct(jj) = Direct(jj) + TfxAll(Lcomp(mm + jj)) - TfxAll(Lcomp(m + jj))
            Next jj

            'calculate alpha,beta abd gamma of pipe local x_bar axis
            gamma = -AngleYBar(ie) * factor 'Y rotationally ie
            If Direct(3) < 0.0# Then
                gamma = -gamma
                For jjj = 1 To 3 : Direct(jjj) = -Direct(jjj) : Next jjj
            End If
            Tx = 0

            ' As in VCosCalc2, the horizontal and vertical tests use the undeformed chord, not the
            ' displaced one.
            If dirold(3) = 0.0# Then
                Beta2 = 0.0#
            ElseIf dirold(1) = 0.0# And dirold(2) = 0.0# Then
                Beta2 = pi2 : Tx = 1 : alpha = 0
            Else
                rx = 0.0#
                For jjj = 1 To 3
                    rx = rx + Direct(jjj) * Direct(jjj)
                Next jjj
                mysx = Sqrt(rx)
                rx = 0.0#
                For jjj = 1 To 2
                    rx = rx + Direct(jjj) * Direct(jjj)
                Next jjj : Sx = Sqrt(rx)
                Beta2 = -Atan(Direct(3) / Sx)
            End If

            If Tx = 1 Then GoTo Jump110
            If Direct(1) = 0.0# Then
                If Direct(2) > 0.0# Then
                    alpha = pi2
                Else
                    alpha = -pi2
                End If
            ElseIf Direct(2) = 0.0# Then
                If Direct(1) > 0.0# Then
                    alpha = 0.0#
                Else
                    alpha = pi
                End If
            Else
                alpha = Atan(Direct(2) / Direct(1))
                If Direct(1) < 0.0# Then alpha = alpha + pi
            End If
Jump110:

            'transformation matrix of pipe axis
            TMatrixCos(gamma, Beta2, alpha)

Jump200:
            'calculate CosBarY[ie,j] and CosBarZ[ie,j] directions
            'of pipe ie by using transformation matrix of pipe axis "TransMat"
            'and given directions of original Y_bar and Z_bar axes "Cos0YBar...."
            'for 2-noded element
            Tmat(1) = 0.0# : Tmat(2) = 0.0# : Tmat(3) = 1.0# : Tmat(4) = 1.0#
            For i = 1 To 3
                rx = 0.0#
                For j = 1 To 4
                    rx = rx + TransMat(i, j) * Tmat(j)
                Next j : CosYBar(ie, i) = rx
            Next i
        Next ie
    End Sub

    ''' <summary>
    ''' Adds each element's self-weight to TfD as nodal forces, and to the bar end-action arrays, in
    ''' single precision. The total weight is unit weight times area times length. For each global
    ''' direction with nonzero GravMulti, that weight is split into its local x, y and z parts.
    ''' </summary>
    Private Sub WeightLoad()
        'to load displacement joint force in the direction of
        'applied gravitational field (resp x,Y or Z global)
        'by the self-weight of beam/column/shell element
        'used for node joint input and lateral load response spectrum analysis
        'also for resolution of the actually applied gravity load

        Dim ntsecold, ie, j, ii, idn, nodee, ntsec As Integer
        Dim jj(2) As Integer
        Dim weigh, Area As Single, f(2) As Single, w(2) As Single
        Dim fx, fy, fz, Wy, Wz, wei, weig As Single

        ntsecold = 0
        For ie = 1 To Nelem
            ntsec = NumMat(ie)
            ' Material data is reread only when NumMat differs from the previous element's, so a
            ' run of elements with the same material reuses weigh and Area.
            If ntsec <> ntsecold Then
                ntsecold = ntsec
                weigh = DataMat(ntsec, 3)
                Area = DataMat(ntsec, 4)
            End If
            ' Elements whose material has no positive unit weight get no load.
            If weigh <= 0.0# Then Continue For
            For j = 1 To 2
                nodee = NNelem(ie, j)
                ' jj(j) is the offset of node j's first slot in TfD, Ndim slots per Kcomp node
                ' number.
                jj(j) = Ndim * (Kcomp(nodee) - 1)
            Next j
            wei = weigh * Area * RlenBar(ie)
            For ii = 1 To 3
                If GravMulti(ii) = 0.0# Then GoTo Jump200
                weig = wei * GravMulti(ii)
                ' CosYBar(ie, ii) is the ii-th global component of local y, so fy, fz and fx are
                ' the gravity load's parts along local y, z and x.
                fy = weig * CosYBar(ie, ii)
                fz = weig * CosZBar(ie, ii)
                fx = weig * CosXBar(ie, ii)
                If fy = 0.0# Then GoTo Jump30
                ' Half the transverse load goes to each node and is turned back into global
                ' components along local y for TfD slots 1-3. BarYShear drops by the same half at
                ' both ends.
                w(1) = fy / 2.0#
                f(1) = w(1) * CosYBar(ie, 1)
                f(2) = w(1) * CosYBar(ie, 2)
                Wz = w(1) * CosYBar(ie, 3)
                For j = 1 To 2
                    idn = jj(j)
                    TfD(idn + 1) = TfD(idn + 1) + f(1)
                    TfD(idn + 2) = TfD(idn + 2) + f(2)
                    TfD(idn + 3) = TfD(idn + 3) + Wz
                Next j
                BarYShear(ie, 1) = BarYShear(ie, 1) - w(1)
                BarYShear(ie, 2) = BarYShear(ie, 2) - w(1)
                If Ntype = 2 Then
                    ' For Ntype 2 the end moment is w(1)*L/6 = fy*L/12, applied about local z in
                    ' slots 4-6 with opposite signs at the two nodes. Example: fy = 12 and L = 2
                    ' give w(1) = 6 and Wy = 2.
                    Wy = w(1) * RlenBar(ie) / 6.0#
                    f(1) = Wy * CosZBar(ie, 1)
                    f(2) = Wy * CosZBar(ie, 2)
                    Wz = Wy * CosZBar(ie, 3)
                    For j = 1 To 2
                        idn = jj(j)
                        If j = 2 Then
                            ' The sign flip at node 2 holds only because f and Wz are recomputed
                            ' before each such loop.
                            f(1) = -f(1) : f(2) = -f(2) : Wz = -Wz
                        End If
                        TfD(idn + 4) = TfD(idn + 4) + f(1)
                        TfD(idn + 5) = TfD(idn + 5) + f(2)
                        TfD(idn + 6) = TfD(idn + 6) + Wz
                    Next j
                    BarZMoment(ie, 1) = BarZMoment(ie, 1) - Wy
                    BarZMoment(ie, 2) = BarZMoment(ie, 2) + Wy
                End If
Jump30:
                If fz = 0.0# Then GoTo Jump150
                w(1) = fz / 2.0#
                f(1) = w(1) * CosZBar(ie, 1)
                f(2) = w(1) * CosZBar(ie, 2)
                Wz = w(1) * CosZBar(ie, 3)
                For j = 1 To 2
                    idn = jj(j)
                    TfD(idn + 1) = TfD(idn + 1) + f(1)
                    TfD(idn + 2) = TfD(idn + 2) + f(2)
                    TfD(idn + 3) = TfD(idn + 3) + Wz
                Next j
                BarZShear(ie, 1) = BarZShear(ie, 1) - w(1)
                BarZShear(ie, 2) = BarZShear(ie, 2) - w(1)
                If Ntype = 2 Then
                    ' For the local z load the moment acts about local y with the opposite sign,
                    ' hence the leading minus.
                    Wy = -w(1) * RlenBar(ie) / 6.0#
                    f(1) = Wy * CosYBar(ie, 1)
                    f(2) = Wy * CosYBar(ie, 2)
                    Wz = Wy * CosYBar(ie, 3)
                    For j = 1 To 2
                        idn = jj(j)
                        If j = 2 Then
                            f(1) = -f(1) : f(2) = -f(2) : Wz = -Wz
                        End If
                        TfD(idn + 4) = TfD(idn + 4) + f(1)
                        TfD(idn + 5) = TfD(idn + 5) + f(2)
                        TfD(idn + 6) = TfD(idn + 6) + Wz
                    Next j
                    BarYMoment(ie, 1) = BarYMoment(ie, 1) - Wy
                    BarYMoment(ie, 2) = BarYMoment(ie, 2) + Wy
                End If
Jump150:
                If fx = 0.0# Then GoTo Jump200
                ' The axial part is split in half along local x. BarForce gains +w at end 1 and -w
                ' at end 2.
                w(1) = fx / 2.0#
                f(1) = w(1) * CosXBar(ie, 1)
                f(2) = w(1) * CosXBar(ie, 2)
                Wz = w(1) * CosXBar(ie, 3)
                For j = 1 To 2
                    idn = jj(j)
                    TfD(idn + 1) = TfD(idn + 1) + f(1)
                    TfD(idn + 2) = TfD(idn + 2) + f(2)
                    TfD(idn + 3) = TfD(idn + 3) + Wz
                Next j
                BarForce(ie, 1) = BarForce(ie, 1) + w(1)
                BarForce(ie, 2) = BarForce(ie, 2) - w(1)
' Jumping here ends only the current global direction, so the element's remaining directions are
' still loaded.
Jump200:
            Next ii
        Next ie
    End Sub

    ''' <summary>
    ''' Performs the weight loading in double precision, with node offsets always taken from Lr and
    ''' the end shears and moments chosen by KindElem.
    ''' </summary>
    Private Sub WeightLoad2()
        'to load displacement joint force in the direction of
        'applied gravitational field (resp x,Y or Z global)
        'by the self-weight of beam/column/shell element
        'used for node joint input and lateral load response spectrum analysis
        'also for resolution of the actually applied gravity load

        Dim ntsecold, ie, j, ii, idn, nodee, ntsec As Integer
        Dim jj(2) As Integer
        Dim weigh, Area As Double, f(2) As Double, w(2) As Double
        Dim fx, fy, fz, Wx, Wy, Wz, wei, weig As Double

        ntsecold = 0
        For ie = 1 To Nelem
            ntsec = NumMat(ie)
            If ntsec <> ntsecold Then
                ntsecold = ntsec
                weigh = DataMat(ntsec, 3)
                Area = DataMat(ntsec, 4)
            End If
            If weigh <= 0.0# Then Continue For
            For j = 1 To 2
                nodee = NNelem(ie, j)
                jj(j) = Lr(nodee) - 1
            Next j
            wei = weigh * Area * RlenBar(ie)
            For ii = 1 To 3
                If GravMulti(ii) = 0.0# Then GoTo Jump200
                weig = wei * GravMulti(ii)
                fy = weig * CosYBar(ie, ii)
                fz = weig * CosZBar(ie, ii)
                fx = weig * CosXBar(ie, ii)
                If fy = 0.0# Then GoTo Jump30
                ' KindElem 3 puts 3/8 at node 1 and 5/8 at node 2, with moment fy*L/8 only at node
                ' 2. KindElem 4 is the mirror, with its moment only at node 1. KindElem 2 gets
                ' halves and fy*L/12 at both ends, and any other kind gets halves and no moment.
                ' Example: fy = 8, L = 3 gives 3 and 5 with Wy = 3 for kind 3, and 4 and 4 with Wy
                ' = 2 for kind 2.
                Select Case KindElem(ie)
                    Case 3
                        w(1) = 3 * fy / 8 : w(2) = 5 * fy / 8 : Wy = fy * RlenBar(ie) / 8
                    Case 4
                        w(1) = 5 * fy / 8 : w(2) = 3 * fy / 8 : Wy = fy * RlenBar(ie) / 8
                    Case Else
                        w(1) = 0.5 * fy : w(2) = w(1) : Wy = fy * RlenBar(ie) / 12
                End Select
                For j = 1 To 2
                    idn = jj(j)
                    TfD(idn + 1) = TfD(idn + 1) + w(j) * CosYBar(ie, 1)
                    TfD(idn + 2) = TfD(idn + 2) + w(j) * CosYBar(ie, 2)
                    TfD(idn + 3) = TfD(idn + 3) + w(j) * CosYBar(ie, 3)
                    ' End 1 gets +Wy about local z for kinds 2 and 4, and end 2 gets -Wy for kinds
                    ' 2 and 3. This matches the BarZMoment updates after the loop.
                    If KindElem(ie) = 2 Or KindElem(ie) = 4 Then
                        If j = 1 Then
                            TfD(idn + 4) = TfD(idn + 4) + Wy * CosZBar(ie, 1)
                            TfD(idn + 5) = TfD(idn + 5) + Wy * CosZBar(ie, 2)
                            TfD(idn + 6) = TfD(idn + 6) + Wy * CosZBar(ie, 3)
                        End If
                    End If
                    If KindElem(ie) = 2 Or KindElem(ie) = 3 Then
                        If j = 2 Then
                            TfD(idn + 4) = TfD(idn + 4) - Wy * CosZBar(ie, 1)
                            TfD(idn + 5) = TfD(idn + 5) - Wy * CosZBar(ie, 2)
                            TfD(idn + 6) = TfD(idn + 6) - Wy * CosZBar(ie, 3)
                        End If
                    End If
                Next j
                BarYShear(ie, 1) = BarYShear(ie, 1) - w(1)
                BarYShear(ie, 2) = BarYShear(ie, 2) - w(2)
                If KindElem(ie) = 2 Or KindElem(ie) = 4 Then
                    BarZMoment(ie, 1) = BarZMoment(ie, 1) - Wy
                End If
                If KindElem(ie) = 2 Or KindElem(ie) = 3 Then
                    BarZMoment(ie, 2) = BarZMoment(ie, 2) + Wy
                End If
Jump30:
                If fz = 0.0# Then GoTo Jump150
                Select Case KindElem(ie)
                    Case 3
                        ' For the local z load the moment is reversed in sign and acts about local
                        ' y, the same convention as WeightLoad.
                        w(1) = 3 * fz / 8 : w(2) = 5 * fz / 8 : Wy = -fz * RlenBar(ie) / 8
                    Case 4
                        w(1) = 5 * fz / 8 : w(2) = 3 * fz / 8 : Wy = -fz * RlenBar(ie) / 8
                    Case Else
                        w(1) = 0.5 * fz : w(2) = w(1) : Wy = -fz * RlenBar(ie) / 12
                End Select
                For j = 1 To 2
                    idn = jj(j)
                    TfD(idn + 1) = TfD(idn + 1) + w(j) * CosZBar(ie, 1)
                    TfD(idn + 2) = TfD(idn + 2) + w(j) * CosZBar(ie, 2)
                    TfD(idn + 3) = TfD(idn + 3) + w(j) * CosZBar(ie, 3)
                    If KindElem(ie) = 2 Or KindElem(ie) = 4 Then
                        If j = 1 Then
                            TfD(idn + 4) = TfD(idn + 4) + Wy * CosYBar(ie, 1)
                            TfD(idn + 5) = TfD(idn + 5) + Wy * CosYBar(ie, 2)
                            TfD(idn + 6) = TfD(idn + 6) + Wy * CosYBar(ie, 3)
                        End If
                    End If
                    If KindElem(ie) = 2 Or KindElem(ie) = 3 Then
                        If j = 2 Then
                            TfD(idn + 4) = TfD(idn + 4) - Wy * CosYBar(ie, 1)
                            TfD(idn + 5) = TfD(idn + 5) - Wy * CosYBar(ie, 2)
                            TfD(idn + 6) = TfD(idn + 6) - Wy * CosYBar(ie, 3)
                        End If
                    End If
                Next j
                BarZShear(ie, 1) = BarZShear(ie, 1) - w(1)
                BarZShear(ie, 2) = BarZShear(ie, 2) - w(2)
                If KindElem(ie) = 2 Or KindElem(ie) = 4 Then
                    BarYMoment(ie, 1) = BarYMoment(ie, 1) - Wy
                End If
                If KindElem(ie) = 2 Or KindElem(ie) = 3 Then
                    BarYMoment(ie, 2) = BarYMoment(ie, 2) + Wy
                End If
Jump150:
                If fx = 0.0# Then GoTo Jump200
                ' The axial part is always split evenly, whatever KindElem is.
                Wx = 0.5 * fx
                f(1) = Wx * CosXBar(ie, 1)
                f(2) = Wx * CosXBar(ie, 2)
                Wz = Wx * CosXBar(ie, 3)
                For j = 1 To 2
                    idn = jj(j)
                    TfD(idn + 1) = TfD(idn + 1) + f(1)
                    TfD(idn + 2) = TfD(idn + 2) + f(2)
                    TfD(idn + 3) = TfD(idn + 3) + Wz
                Next j
                BarForce(ie, 1) = BarForce(ie, 1) + Wx
                BarForce(ie, 2) = BarForce(ie, 2) - Wx
Jump200:
            Next ii
        Next ie
    End Sub

End Class
