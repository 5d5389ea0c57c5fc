' Builds per-element bar geometry and element matrices for a frame model held in form-level
' arrays. CosCalc and CosCalcD walk every element and fill its length (RlenBar), unit axis
' (CosXBar) and third axis (CosZBar). The third axis is the cross product of the axis with a
' CosYBar that must already be filled. The three CoeffMatrix routines then read RlenBar plus
' material columns from DataMat. They write a local 12-by-12 stiffness Ek (and, in CoeffMatrixSK
' only, a mass Em) and rotate it with the shared Trans matrix, so Trans must be set for element ie
' before each call.
Imports System.Math
Partial Public Class Bars3EPVRCal3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each element, takes the start node from NNelem(Ke,1) and the end node from NNelem(Ke,2)
    ''' and subtracts their coordinates to get the bar vector, end minus start. When KindDPL is
    ''' positive, nodal displacements from Tfx are added first, so length and cosines follow the
    ''' displaced shape.
    ''' </summary>
    Private Sub CosCalc()
        Dim i, Ke, Lf, Le As Integer
        Dim Slen As Single
        Dim Cosx(3) As Single

        For Ke = 1 To Nelem

            Lf = NNelem(Ke, 1)
            Le = NNelem(Ke, 2)
            Cosx(1) = Xdata(Le) - Xdata(Lf)
            Cosx(2) = Ydata(Le) - Ydata(Lf)
            Cosx(3) = Zdata(Le) - Zdata(Lf)

            If KindDPL > 0 Then
                If Ntype < 3 Then
                    ' 3D ΟΠΣ
                    Lf = Ndim * (Kcomp(Lf) - 1)
                    Le = Ndim * (Kcomp(Le) - 1)
                Else
                    ' 2D ΟΠΣ
                    Lf = (Lr(Lf) - 1)
                    Le = (Lr(Le) - 1)
                End If
                Cosx(1) = Cosx(1) + Tfx(Le + 1) - Tfx(Lf + 1)
                Cosx(2) = Cosx(2) + Tfx(Le + 2) - Tfx(Lf + 2)
                Cosx(3) = Cosx(3) + Tfx(Le + 3) - Tfx(Lf + 3)
            End If

            Slen = 0.0
            For i = 1 To 3
                Slen = Slen + Cosx(i) * Cosx(i)
            Next
            ' Every cosine is divided by this length, so the two ends, including any added
            ' displacement, must not coincide.
            RlenBar(Ke) = Sqrt(Slen)
            For i = 1 To 3
                CosXBar(Ke, i) = Cosx(i) / RlenBar(Ke)
            Next

            ' Forms CosZBar as CosXBar cross CosYBar. Example: ends (0,0,0) and (3,4,0) give
            ' length 5 and CosXBar (0.6,0.8,0); with CosYBar (0,0,1) this yields CosZBar
            ' (0.8,-0.6,0).
            Slen = CosXBar(Ke, 2) * CosYBar(Ke, 3)
            CosZBar(Ke, 1) = Slen - CosXBar(Ke, 3) * CosYBar(Ke, 2)
            Slen = CosXBar(Ke, 3) * CosYBar(Ke, 1)
            CosZBar(Ke, 2) = Slen - CosXBar(Ke, 1) * CosYBar(Ke, 3)
            Slen = CosXBar(Ke, 1) * CosYBar(Ke, 2)
            CosZBar(Ke, 3) = Slen - CosXBar(Ke, 2) * CosYBar(Ke, 1)
        Next

    End Sub
    ''' <summary>
    ''' Same length, cosine and cross-product steps as CosCalc, but the displaced position sums two
    ''' sources, TfS read directly and TfxAll read through the Lcomp index map. The offset in the
    ''' Ntype&lt;3 case uses the raw node number rather than Kcomp.
    ''' </summary>
    Private Sub CosCalcD()
        Dim i, Ke, Lf, Le As Integer
        Dim Slen As Single
        Dim Cosx(3) As Single

        For Ke = 1 To Nelem

            Lf = NNelem(Ke, 1)
            Le = NNelem(Ke, 2)
            Cosx(1) = Xdata(Le) - Xdata(Lf)
            Cosx(2) = Ydata(Le) - Ydata(Lf)
            Cosx(3) = Zdata(Le) - Zdata(Lf)

            If KindDPL > 0 Then
                If Ntype < 3 Then
                    ' 3D ΟΠΣ
                    Lf = Ndim * (Lf - 1)
                    Le = Ndim * (Le - 1)
                Else
                    ' 2D ΟΠΣ
                    Lf = (LrD(Lf) - 1)
                    Le = (LrD(Le) - 1)
                End If
                For i = 1 To 3
                    ' Both increments use the same offset plus i: TfS is indexed at that position,
                    ' while TfxAll is indexed at whatever position Lcomp maps it to.
                    Cosx(i) = Cosx(i) + TfS(Le + i) - TfS(Lf + i)
                    Cosx(i) = Cosx(i) + TfxAll(Lcomp(Le + i)) - TfxAll(Lcomp(Lf + i))
                Next
            End If

            Slen = 0.0
            For i = 1 To 3
                Slen = Slen + Cosx(i) * Cosx(i)
            Next

            RlenBar(Ke) = Sqrt(Slen)
            For i = 1 To 3
                CosXBar(Ke, i) = Cosx(i) / RlenBar(Ke)
            Next

            Slen = CosXBar(Ke, 2) * CosYBar(Ke, 3)
            CosZBar(Ke, 1) = Slen - CosXBar(Ke, 3) * CosYBar(Ke, 2)
            Slen = CosXBar(Ke, 3) * CosYBar(Ke, 1)
            CosZBar(Ke, 2) = Slen - CosXBar(Ke, 1) * CosYBar(Ke, 3)
            Slen = CosXBar(Ke, 1) * CosYBar(Ke, 2)
            CosZBar(Ke, 3) = Slen - CosXBar(Ke, 2) * CosYBar(Ke, 1)

        Next

    End Sub
    ''' <summary>
    ''' Builds the local stiffness Ek and consistent mass Em of element ie, then rotates them with
    ''' Trans. Kind picks the end conditions: 1 axial only, 2 both ends rigid, 3 and 4 with bending
    ''' rotations released at one end. For Kind above 2 it blends released and rigid forms by Crate.
    ''' Only the entries listed are written, so other cells of Ek and Em keep their prior contents.
    ''' </summary>
    Private Sub CoeffMatrixSK(ByVal istage As Integer, ByVal ie As Integer)
        ' (Ekb = [Ek]*[T])*[T]T
        Dim i, j, k, Kind, num As Integer
        Dim Em1, Em2, Em3, Em4, Em5, Em6, Em7, Em8, Em9, Em10, Sum As Single

        ' Weight of the released form in the Crate blend further down; Crate = 0 keeps the
        ' released matrix unchanged and Crate = 1 turns it into the Kind 2 matrix.
        Dim emult As Single = 1.0 - Crate

        Kind = KindElem(ie)
        num = NumMat(ie)
        ' Modulus is the mean of the two end values Eyb(ie,1) and Eyb(ie,2); for example 200 and
        ' 210 give 205.
        Dim cy As Single = 0.5 * (Eyb(ie, 1) + Eyb(ie, 2))
        Dim pois, Vmatr, Wmatr, Alen As Single
        Dim Jt As Single
        Dim c1 As Single

        pois = DataMat(num, 2)
        Dim Area As Single = DataMat(num, 4)
        Vmatr = DataMat(num, 5)
        Wmatr = DataMat(num, 6)
        Jt = DataMat(num, 7)

        ' Shear modulus from modulus and Poisson ratio, E/(2(1+pois)), used only for the torsion
        ' term cm.
        c1 = cy / (2 * (1 + pois))
        Dim Rou As Single = RouMat(num)
        Alen = RlenBar(ie)

        Dim ALenQ As Single = Alen * Alen
        Dim ALenC As Single = Alen * ALenQ
        ' ck is the axial term E*A/L and cm the torsion term G*J/L; both are placed with opposite
        ' signs at the two ends so each row sums to zero.
        Dim ck As Single = cy * Area / Alen
        Dim cm As Single = c1 * Jt / Alen
        Dim cv1, cv2, cv3, cv4 As Single
        ' Kind 2 uses the fixed-fixed coefficients 12, 6 and 4 over powers of L; every other Kind
        ' gets the coefficient 3, which fits a bar with one rotation released. Kind 1 never uses
        ' these values, since no case below writes bending terms for it.
        If Kind = 2 Then
            cv1 = 12 * cy * Wmatr / ALenC
            cv2 = 6 * cy * Wmatr / ALenQ
            cv3 = 12 * cy * Vmatr / ALenC
            cv4 = 6 * cy * Vmatr / ALenQ
            Em1 = 4 * cy * Vmatr / Alen
            Em2 = 4 * cy * Wmatr / Alen
        Else
            cv1 = 3 * cy * Wmatr / ALenC
            cv2 = 3 * cy * Wmatr / ALenQ
            cv3 = 3 * cy * Vmatr / ALenC
            cv4 = 3 * cy * Vmatr / ALenQ
            Em1 = 3 * cy * Vmatr / Alen
            Em2 = 3 * cy * Wmatr / Alen
        End If

        ' ΜΗΤΡΩΟ ΕΛΕΣΜΟΥ ΔΥΣΚΑΜΨΙΑΣ ΓΙΑ ΡΑΒΔΟ ΚΩΔ.ΤΟΠ. 1
        Ek(1, 1) = ck
        Ek(1, 7) = -ck
        Ek(7, 1) = -ck
        Ek(7, 7) = ck

        ' ΠΡΟΣΘΗΚΗ ΒΑΣΙΚΩΝ ΜΕΓΕΘΩΝ ΓΙΑ ΡΑΒΔΟ ΚΩΔ.ΤΟΠ. 2
        Select Case Kind
            ' All twelve bending and torsion terms; Kind 1 has no case here, so it keeps only the
            ' axial block just written.
            Case 2
                Ek(2, 2) = cv1
                Ek(2, 6) = cv2
                Ek(6, 2) = cv2
                Ek(2, 8) = -cv1
                Ek(8, 2) = -cv1
                Ek(2, 12) = cv2
                Ek(12, 2) = cv2
                Ek(3, 3) = cv3
                Ek(3, 5) = -cv4
                Ek(5, 3) = -cv4
                Ek(3, 9) = -cv3
                Ek(9, 3) = -cv3
                Ek(3, 11) = -cv4
                Ek(11, 3) = -cv4
                Ek(4, 4) = cm
                Ek(4, 10) = -cm
                Ek(10, 4) = -cm
                Ek(5, 5) = Em1
                Ek(5, 9) = cv4
                Ek(9, 5) = cv4
                Ek(5, 11) = 0.5 * Em1
                Ek(11, 5) = 0.5 * Em1
                Ek(6, 6) = Em2
                Ek(6, 8) = -cv2
                Ek(8, 6) = -cv2
                Ek(6, 12) = 0.5 * Em2
                Ek(12, 6) = 0.5 * Em2
                Ek(8, 8) = cv1
                Ek(8, 12) = -cv2
                Ek(12, 8) = -cv2
                Ek(9, 9) = cv3
                Ek(9, 11) = cv4
                Ek(11, 9) = cv4
                Ek(10, 10) = cm
                Ek(11, 11) = Em1
                Ek(12, 12) = Em2
            ' Only DOFs 2, 3, 8, 9, 11 and 12 are written, so the rotations at DOFs 5 and 6 stay
            ' free of bending terms, and torsion is left out.
            Case 3
                Ek(2, 2) = cv1
                Ek(2, 8) = -cv1
                Ek(2, 12) = cv2
                Ek(3, 3) = cv3
                Ek(3, 9) = -cv3
                Ek(3, 11) = -cv4
                Ek(8, 2) = -cv1
                Ek(8, 8) = cv1
                Ek(8, 12) = -cv2
                Ek(9, 3) = -cv3
                Ek(9, 9) = cv3
                Ek(9, 11) = cv4
                Ek(11, 3) = -cv4
                Ek(11, 9) = cv4
                Ek(11, 11) = Em1
                Ek(12, 2) = cv2
                Ek(12, 8) = -cv2
                Ek(12, 12) = Em2
            ' Mirror of Kind 3: the bending terms reach rotations 5 and 6 and leave DOFs 11 and 12
            ' untouched.
            Case 4
                Ek(2, 2) = cv1
                Ek(2, 6) = cv2
                Ek(2, 8) = -cv1
                Ek(3, 3) = cv3
                Ek(3, 5) = -cv4
                Ek(3, 9) = -cv3
                Ek(5, 3) = -cv4
                Ek(5, 5) = Em1
                Ek(5, 9) = cv4
                Ek(6, 2) = cv2
                Ek(6, 6) = Em2
                Ek(6, 8) = -cv2
                Ek(8, 2) = -cv1
                Ek(8, 6) = -cv2
                Ek(8, 8) = cv1
                Ek(9, 3) = -cv3
                Ek(9, 5) = cv4
                Ek(9, 9) = cv3
        End Select

        ' Recomputes the fixed-fixed coefficients and mixes them in by Crate. Example with
        ' cy*Vmatr = 8, L = 2 and Crate = 0.25 for Kind 3: Ek(11,11) = 0.75*12 + 0.25*16 = 13.
        ' Each mirrored cell is copied from its partner so Ek stays symmetric.
        If Kind > 2 Then
            cv1 = 12 * cy * Wmatr / ALenC
            cv2 = 6 * cy * Wmatr / ALenQ
            cv3 = 12 * cy * Vmatr / ALenC
            cv4 = 6 * cy * Vmatr / ALenQ
            Em1 = 4 * cy * Vmatr / Alen
            Em2 = 4 * cy * Wmatr / Alen
            Ek(2, 2) = emult * Ek(2, 2) + Crate * cv1
            Ek(2, 6) = emult * Ek(2, 6) + Crate * cv2
            Ek(6, 2) = Ek(2, 6)
            Ek(2, 8) = emult * Ek(2, 8) - Crate * cv1
            Ek(8, 2) = Ek(2, 8)
            Ek(2, 12) = emult * Ek(2, 12) + Crate * cv2
            Ek(12, 2) = Ek(2, 12)
            Ek(3, 3) = emult * Ek(3, 3) + Crate * cv3
            Ek(3, 5) = emult * Ek(3, 5) - Crate * cv4
            Ek(5, 3) = Ek(3, 5)
            Ek(3, 9) = emult * Ek(3, 9) - Crate * cv3
            Ek(9, 3) = Ek(3, 9)
            Ek(3, 11) = emult * Ek(3, 11) - Crate * cv4
            Ek(11, 3) = Ek(3, 11)
            ' Torsion and the (5,11) coupling have no released counterpart, so they scale with
            ' Crate alone. With Crate = 0 they drop to zero.
            Ek(4, 4) = Crate * cm
            Ek(4, 10) = -Crate * cm
            Ek(10, 4) = Ek(4, 10)
            Ek(5, 5) = emult * Ek(5, 5) + Crate * Em1
            Ek(5, 9) = emult * Ek(5, 9) + Crate * cv4
            Ek(9, 5) = Ek(5, 9)
            Ek(5, 11) = Crate * 0.5 * Em1
            Ek(11, 5) = Ek(5, 11)
            Ek(6, 6) = emult * Ek(6, 6) + Crate * Em2
            Ek(6, 8) = emult * Ek(6, 8) - Crate * cv2
            Ek(8, 6) = Ek(6, 8)
            Ek(6, 12) = emult * Ek(6, 12) + Crate * 0.5 * Em2
            Ek(12, 6) = Ek(6, 12)
            Ek(8, 8) = emult * Ek(8, 8) + Crate * cv1
            Ek(8, 12) = emult * Ek(8, 12) - Crate * cv2
            Ek(12, 8) = Ek(8, 12)
            Ek(9, 9) = emult * Ek(9, 9) + Crate * cv3
            Ek(9, 11) = emult * Ek(9, 11) + Crate * cv4
            Ek(11, 9) = Ek(9, 11)
            Ek(10, 10) = Crate * cm
            Ek(11, 11) = emult * Ek(11, 11) + Crate * Em1
            Ek(12, 12) = emult * Ek(12, 12) + Crate * Em2
        End If

        ' Ekb = Ek times Trans, the element stiffness with columns in the rotated frame.
        For i = 1 To Nvar
            For j = 1 To Nvar
                Sum = 0.0
                For k = 1 To Nvar
                    Sum = Sum + Ek(i, k) * Trans(k, j)
                Next
                Ekb(i, j) = Sum
            Next
        Next
        ' Only when istage is 0 is Ek overwritten with Trans transposed times Ekb; for any other
        ' stage Ek stays local and Ekb holds the half-rotated product.
        If istage = 0 Then
            For i = 1 To Nvar
                For j = 1 To Nvar
                    Sum = 0.0
                    For k = 1 To Nvar
                        Sum = Sum + Trans(k, i) * Ekb(k, j)
                    Next
                    Ek(i, j) = Sum
                Next
            Next

        End If

        ' Em1 and Em2 are reused from stiffness work: Em1 now holds the bar's total mass rho*A*L,
        ' and the axial mass pair is m/3 on the diagonal and m/6 off it.
        Em1 = Rou * Area * Alen
        Em2 = Em1 / 3
        Em5 = 0.5 * Em2
        Em(1, 1) = Em2
        Em(1, 7) = Em5
        Em(7, 1) = Em5
        Em(7, 7) = Em2

        Select Case Kind
            ' Axial-only bars get the same linear m/3 and m/6 pattern in both transverse
            ' directions, with no rotational mass.
            Case 1
                Em(2, 2) = Em2
                Em(2, 8) = Em5
                Em(3, 3) = Em2
                Em(3, 9) = Em5
                Em(8, 2) = Em5
                Em(8, 8) = Em2
                Em(9, 3) = Em5
                Em(9, 9) = Em2
            Case 2
                ' Standard consistent beam mass: 13/35 and 9/70 of m for translations, 11L/210 and
                ' 13L/420 for couplings, and L²/105 and L²/140 for rotations.
                Em3 = 13 * Em1 / 35
                Em4 = 11 * Em1 * Alen / 210
                Em5 = 9 * Em1 / 70
                Em6 = 13 * Em1 * Alen / 420
                ' cy no longer holds the averaged modulus from here on. It becomes (Vmatr + Wmatr)
                ' / Area for the torsional mass, so all stiffness work must come before this
                ' point.
                cy = (Vmatr + Wmatr) / Area
                Em7 = Em1 * cy / 3
                Em8 = 0.5 * Em7
                Em9 = Em1 * ALenQ / 105
                Em10 = Em1 * ALenQ / 140
                Em(2, 2) = Em3
                Em(2, 6) = Em4
                Em(6, 2) = Em4
                Em(2, 8) = Em5
                Em(8, 2) = Em5
                Em(2, 12) = -Em6
                Em(12, 2) = -Em6
                Em(3, 3) = Em3
                Em(3, 5) = -Em4
                Em(5, 3) = -Em4
                Em(3, 9) = Em5
                Em(9, 3) = Em5
                Em(3, 11) = Em6
                Em(11, 3) = Em6
                Em(4, 4) = Em7
                Em(4, 10) = Em8
                Em(10, 4) = Em8
                Em(5, 5) = Em9
                Em(5, 9) = -Em6
                Em(9, 5) = -Em6
                Em(5, 11) = -Em10
                Em(11, 5) = -Em10
                Em(6, 6) = Em9
                Em(6, 8) = Em6
                Em(8, 6) = Em6
                Em(6, 12) = -Em10
                Em(12, 6) = -Em10
                Em(8, 8) = Em3
                Em(8, 12) = -Em4
                Em(12, 8) = -Em4
                Em(9, 9) = Em3
                Em(9, 11) = Em4
                Em(11, 9) = Em4
                Em(10, 10) = Em7
                Em(11, 11) = Em9
                Em(12, 12) = Em9

            ' Mass for the bar with DOFs 11 and 12 kept; the signs copied into (3,11) and (9,11)
            ' follow the same sign pattern as the stiffness.
            Case 3
                Em(2, 2) = Em1 / 5
                Em(2, 8) = 2 * Em1 / 15
                Em(2, 12) = -Em1 * Alen / 20
                Em(3, 3) = Em(2, 2)
                Em(3, 9) = Em(2, 8)
                Em(3, 11) = -Em(2, 12)
                Em(8, 8) = 8 * Em1 / 15
                Em(8, 12) = -7 * Em1 * Alen / 60
                Em(9, 9) = Em(8, 8)
                Em(9, 11) = -Em(8, 12)
                Em(11, 11) = Em1 * ALenQ / 30
                Em(12, 12) = Em(11, 11)
                Em(8, 2) = Em(2, 8)
                Em(9, 3) = Em(3, 9)
                Em(11, 3) = Em(3, 11)
                Em(11, 9) = Em(9, 11)
                Em(12, 2) = Em(2, 12)
                Em(12, 8) = Em(8, 12)
            ' Mass for the bar whose bending rotations sit at DOFs 5 and 6, the mirror of Kind 3
            ' with the large and small translation terms swapped between ends.
            Case 4
                Em(2, 2) = 8 * Em1 / 15
                Em(2, 6) = 7 * Em1 * Alen / 60
                Em(2, 8) = 2 * Em1 / 15
                Em(3, 3) = Em(2, 2)
                Em(3, 5) = -Em(2, 6)
                Em(3, 9) = Em(2, 8)
                Em(5, 5) = Em1 * ALenQ / 30
                Em(5, 9) = -Em1 * Alen / 20
                Em(6, 6) = Em(5, 5)
                Em(6, 8) = -Em(5, 9)
                Em(8, 8) = Em1 / 5
                Em(9, 9) = Em(8, 8)
                Em(5, 3) = Em(3, 5)
                Em(6, 2) = Em(2, 6)
                Em(8, 2) = Em(2, 8)
                Em(8, 6) = Em(6, 8)
                Em(9, 3) = Em(3, 9)
                Em(9, 5) = Em(5, 9)
        End Select

        ' Same Crate blend as the stiffness, now between the released mass and the Kind 2
        ' consistent mass; torsion and the rotation-to-rotation couplings take only the Crate
        ' share.
        If Kind > 2 Then
            Em3 = 13 * Em1 / 35
            Em4 = 11 * Em1 * Alen / 210
            Em5 = 9 * Em1 / 70
            Em6 = 13 * Em1 * Alen / 420
            cy = (Vmatr + Wmatr) / Area
            Em7 = Em1 * cy / 3
            Em8 = 0.5 * Em7
            Em9 = Em1 * ALenQ / 105
            Em10 = Em1 * ALenQ / 140
            Em(2, 2) = emult * Em(2, 2) + Crate * Em3
            Em(2, 6) = emult * Em(2, 6) + Crate * Em4
            Em(6, 2) = Em(2, 6)
            Em(2, 8) = emult * Em(2, 8) + Crate * Em5
            Em(8, 2) = Em(2, 8)
            Em(2, 12) = emult * Em(2, 12) - Crate * Em6
            Em(12, 2) = Em(2, 12)
            Em(3, 3) = emult * Em(3, 3) + Crate * Em3
            Em(3, 5) = emult * Em(3, 5) - Crate * Em4
            Em(5, 3) = Em(3, 5)
            Em(3, 9) = emult * Em(3, 9) + Crate * Em5
            Em(9, 3) = Em(3, 9)
            Em(3, 11) = emult * Em(3, 11) + Crate * Em6
            Em(11, 3) = Em(3, 11)
            Em(4, 4) = Crate * Em7
            Em(4, 10) = Crate * Em8
            Em(10, 4) = Em(4, 10)
            Em(5, 5) = emult * Em(5, 5) + Crate * Em9
            Em(5, 9) = emult * Em(5, 9) - Crate * Em6
            Em(9, 5) = Em(5, 9)
            Em(5, 11) = -Crate * Em10
            Em(11, 5) = Em(5, 11)
            Em(6, 6) = emult * Em(6, 6) + Crate * Em9
            Em(6, 8) = emult * Em(6, 8) + Crate * Em6
            Em(8, 6) = Em(6, 8)
            Em(6, 12) = -Crate * Em10
            Em(12, 6) = Em(6, 12)
            Em(8, 8) = emult * Em(8, 8) + Crate * Em3
            Em(8, 12) = emult * Em(8, 12) - Crate * Em4
            Em(12, 8) = Em(8, 12)
            Em(9, 9) = emult * Em(9, 9) + Crate * Em3
            Em(9, 11) = emult * Em(9, 11) + Crate * Em4
            Em(11, 9) = Em(9, 11)
            Em(10, 10) = Crate * Em7
            Em(11, 11) = emult * Em(11, 11) + Crate * Em9
            Em(12, 12) = emult * Em(12, 12) + Crate * Em9

        End If

        ' Unlike the stiffness, the mass is always rotated to Trans transposed times Em times
        ' Trans, whatever istage is.
        For i = 1 To Nvar
            For j = 1 To Nvar
                Sum = 0.0
                For k = 1 To Nvar
                    Sum = Sum + Em(i, k) * Trans(k, j)
                Next
                Emb(i, j) = Sum
            Next
        Next
        For i = 1 To Nvar
            For j = 1 To Nvar
                Sum = 0.0
                For k = 1 To Nvar
                    Sum = Sum + Trans(k, i) * Emb(k, j)
                Next
                Em(i, j) = Sum
            Next
        Next

    End Sub
    ''' <summary>
    ''' Stiffness-only copy of CoeffMatrixSK: the same Kind cases, Crate blend and istage handling,
    ''' with no mass matrix built. The same rule holds that unlisted cells of Ek keep their prior
    ''' values.
    ''' </summary>
    Private Sub CoeffMatrix2SK(ByVal istage As Integer, ByVal ie As Integer)
        ' ΕΙΔΙΚΗ ΠΕΡΙΠΤΩΣΗ 2ΚΟΩ.ΤΟΠ.

        Dim i, j, k, Kind, num As Integer
        Dim EK11, Ek12 As Single
        Dim emult As Single = 1.0 - Crate
        Kind = KindElem(ie)
        num = NumMat(ie)
        Dim cy As Single = 0.5 * (Eyb(ie, 1) + Eyb(ie, 2))
        Dim pois, Vmatr, Wmatr, Jt, Alen As Single
        Dim c1 As Single
        Dim cv1, cv2, cv3, cv4, Sum As Single
        pois = DataMat(num, 2)
        Dim Area = DataMat(num, 4)
        Vmatr = DataMat(num, 5)
        Wmatr = DataMat(num, 6)
        Jt = DataMat(num, 7)
        c1 = cy / (2 * (1 + pois))
        Alen = RlenBar(ie)
        Dim aq As Single = Alen * Alen
        Dim ac As Single = Alen * aq
        Dim ck As Single = cy * Area / Alen
        Dim cm As Single = c1 * Jt / Alen
        ' Kind 2 takes the fixed-fixed coefficients; other Kinds take the coefficient 3 here and
        ' get the fixed-fixed ones only inside the blend below.
        If Kind = 2 Then
            cv1 = 12 * cy * Wmatr / ac
            cv2 = 6 * cy * Wmatr / aq
            cv3 = 12 * cy * Vmatr / ac
            cv4 = 6 * cy * Vmatr / aq
            EK11 = 4 * cy * Vmatr / Alen
            Ek12 = 4 * cy * Wmatr / Alen
        Else
            cv1 = 3 * cy * Wmatr / ac
            cv2 = 3 * cy * Wmatr / aq
            cv3 = 3 * cy * Vmatr / ac
            cv4 = 3 * cy * Vmatr / aq
            EK11 = 3 * cy * Vmatr / Alen
            Ek12 = 3 * cy * Wmatr / Alen
        End If

        ' ΜΗΤΡΩΟ ΕΛΕΣΜΟΥ ΔΥΣΚΑΜΨΙΑΣ ΓΙΑ ΡΑΒΔΟ ΚΩΔ.ΤΟΠ. 1
        Ek(1, 1) = ck
        Ek(1, 7) = -ck
        Ek(7, 1) = -ck
        Ek(7, 7) = ck

        ' ΠΡΟΣΘΗΚΗ ΒΑΣΙΚΩΝ ΜΕΓΕΘΩΝ ΓΙΑ ΡΑΒΔΟ ΚΩΔ.ΤΟΠ. 2
        Select Case Kind
            Case 2
                Ek(2, 2) = cv1
                Ek(2, 6) = cv2
                Ek(6, 2) = cv2
                Ek(2, 8) = -cv1
                Ek(8, 2) = -cv1
                Ek(2, 12) = cv2
                Ek(12, 2) = cv2
                Ek(3, 3) = cv3
                Ek(3, 5) = -cv4
                Ek(5, 3) = -cv4
                Ek(3, 9) = -cv3
                Ek(9, 3) = -cv3
                Ek(3, 11) = -cv4
                Ek(11, 3) = -cv4
                Ek(4, 4) = cm
                Ek(4, 10) = -cm
                Ek(10, 4) = -cm
                Ek(5, 5) = EK11
                Ek(5, 9) = cv4
                Ek(9, 5) = cv4
                Ek(5, 11) = 0.5 * EK11
                Ek(11, 5) = 0.5 * EK11
                Ek(6, 6) = Ek12
                Ek(6, 8) = -cv2
                Ek(8, 6) = -cv2
                Ek(6, 12) = 0.5 * Ek12
                Ek(12, 6) = 0.5 * Ek12
                Ek(8, 8) = cv1
                Ek(8, 12) = -cv2
                Ek(12, 8) = -cv2
                Ek(9, 9) = cv3
                Ek(9, 11) = cv4
                Ek(11, 9) = cv4
                Ek(10, 10) = cm
                Ek(11, 11) = EK11
                Ek(12, 12) = Ek12
            Case 3
                Ek(2, 2) = cv1
                Ek(2, 8) = -cv1
                Ek(2, 12) = cv2
                Ek(3, 3) = cv3
                Ek(3, 9) = -cv3
                Ek(3, 11) = -cv4
                Ek(8, 2) = -cv1
                Ek(8, 8) = cv1
                Ek(8, 12) = -cv2
                Ek(9, 3) = -cv3
                Ek(9, 9) = cv3
                Ek(9, 11) = cv4
                Ek(11, 3) = -cv4
                Ek(11, 9) = cv4
                Ek(11, 11) = EK11
                Ek(12, 2) = cv2
                Ek(12, 8) = -cv2
                Ek(12, 12) = Ek12
            Case 4
                Ek(2, 2) = cv1
                Ek(2, 6) = cv2
                Ek(2, 8) = -cv1
                Ek(3, 3) = cv3
                Ek(3, 5) = -cv4
                Ek(3, 9) = -cv3
                Ek(5, 3) = -cv4
                Ek(5, 5) = EK11
                Ek(5, 9) = cv4
                Ek(6, 2) = cv2
                Ek(6, 6) = Ek12
                Ek(6, 8) = -cv2
                Ek(8, 2) = -cv1
                Ek(8, 6) = -cv2
                Ek(8, 8) = cv1
                Ek(9, 3) = -cv3
                Ek(9, 5) = cv4
                Ek(9, 9) = cv3
        End Select

        ' Blend by Crate as in CoeffMatrixSK: emult weights the released value and Crate the fixed
        ' value; torsion terms, which start at zero for Kinds 3 and 4, end up as Crate*cm.
        If Kind > 2 Then
            cv1 = 12 * cy * Wmatr / ac
            cv2 = 6 * cy * Wmatr / aq
            cv3 = 12 * cy * Vmatr / ac
            cv4 = 6 * cy * Vmatr / aq
            EK11 = 4 * cy * Vmatr / Alen
            Ek12 = 4 * cy * Wmatr / Alen
            Ek(2, 2) = emult * Ek(2, 2) + Crate * cv1
            Ek(2, 6) = emult * Ek(2, 6) + Crate * cv2
            Ek(6, 2) = Ek(2, 6)
            Ek(2, 8) = emult * Ek(2, 8) - Crate * cv1
            Ek(8, 2) = Ek(2, 8)
            Ek(2, 12) = emult * Ek(2, 12) + Crate * cv2
            Ek(12, 2) = Ek(2, 12)
            Ek(3, 3) = emult * Ek(3, 3) + Crate * cv3
            Ek(3, 5) = emult * Ek(3, 5) - Crate * cv4
            Ek(5, 3) = Ek(3, 5)
            Ek(3, 9) = emult * Ek(3, 9) - Crate * cv3
            Ek(9, 3) = Ek(3, 9)
            Ek(3, 11) = emult * Ek(3, 11) - Crate * cv4
            Ek(11, 3) = Ek(3, 11)
            Ek(4, 4) = Crate * cm
            Ek(4, 10) = -Crate * cm
            Ek(10, 4) = Ek(4, 10)
            Ek(5, 5) = emult * Ek(5, 5) + Crate * EK11
            Ek(5, 9) = emult * Ek(5, 9) + Crate * cv4
            Ek(9, 5) = Ek(5, 9)
            Ek(5, 11) = Crate * 0.5 * EK11
            Ek(11, 5) = Ek(5, 11)
            Ek(6, 6) = emult * Ek(6, 6) + Crate * Ek12
            Ek(6, 8) = emult * Ek(6, 8) - Crate * cv2
            Ek(8, 6) = Ek(6, 8)
            Ek(6, 12) = emult * Ek(6, 12) + Crate * 0.5 * Ek12
            Ek(12, 6) = Ek(6, 12)
            Ek(8, 8) = emult * Ek(8, 8) + Crate * cv1
            Ek(8, 12) = emult * Ek(8, 12) - Crate * cv2
            Ek(12, 8) = Ek(8, 12)
            Ek(9, 9) = emult * Ek(9, 9) + Crate * cv3
            Ek(9, 11) = emult * Ek(9, 11) + Crate * cv4
            Ek(11, 9) = Ek(9, 11)
            Ek(10, 10) = Crate * cm
            Ek(11, 11) = emult * Ek(11, 11) + Crate * EK11
            Ek(12, 12) = emult * Ek(12, 12) + Crate * Ek12
        End If

        ' Ekb = Ek*Trans; with istage 0 Ek is then replaced by the fully rotated Trans transposed
        ' times Ekb.
        For i = 1 To Nvar
            For j = 1 To Nvar
                Sum = 0.0
                For k = 1 To Nvar
                    Sum = Sum + Ek(i, k) * Trans(k, j)
                Next
                Ekb(i, j) = Sum
            Next
        Next
        If istage = 0 Then
            For i = 1 To Nvar
                For j = 1 To Nvar
                    Sum = 0.0
                    For k = 1 To Nvar
                        Sum = Sum + Trans(k, i) * Ekb(k, j)
                    Next
                    Ek(i, j) = Sum
                Next
            Next

        End If

    End Sub
    ''' <summary>
    ''' Stiffness without Kind or Crate: the layout is chosen by Ntype alone. Ntype 1 gets an
    ''' axial-only matrix and Ntype 2 a full fixed-fixed 12-DOF bar. Any other Ntype writes nothing
    ''' to Ek before the rotation.
    ''' </summary>
    Private Sub CoeffMatrix2(ByVal istage As Integer, ByVal ie As Integer)
        ' ΕΙΔΙΚΗ ΠΕΡΙΠΤΩΣΗ 2ΚΟΩ.ΤΟΠ.

        Dim i, j, k, num As Integer


        Dim EK11, Ek12, EK31 As Single

        num = NumMat(ie)
        Dim cy As Single = 0.5 * (Eyb(ie, 1) + Eyb(ie, 2))
        Dim pois, Vmatr, Wmatr, Jt, Alen As Single
        Dim c1 As Single
        Dim cv1, cv2, cv3, cv4, Sum As Single
        pois = DataMat(num, 2)
        Dim Area = DataMat(num, 4)
        Vmatr = DataMat(num, 5)
        Wmatr = DataMat(num, 6)
        Jt = DataMat(num, 7)
        c1 = cy / (2 * (1 + pois))
        Alen = RlenBar(ie)
        Dim aq As Single = Alen * Alen
        Dim ac As Single = Alen * aq
        Dim ck As Single = cy * Area / Alen
        ' c1 and ck are computed for every Ntype, but only Ntype 1 and Ntype 2 place terms in Ek.
        Select Case Ntype
            Case 1

                ' ΜΗΤΡΩΟ ΕΛΕΣΜΟΥ ΔΥΣΚΑΜΨΙΑΣ ΓΙΑ ΡΑΒΔΟ ΚΩΔ.ΤΟΠ. 1

                Ek(1, 1) = ck
                ' Axial pair at DOFs 1 and 4, so the end node's axial DOF sits at position 4 in
                ' this layout.
                Ek(1, 4) = -ck
                Ek(4, 1) = -ck
                Ek(4, 4) = ck

            Case 2

                ' ΜΗΤΡΩΟ ΕΛΕΣΜΟΥ ΔΥΣΚΑΜΨΙΑΣ ΓΙΑ ΡΑΒΔΟ ΚΩΔ.ΤΟΠ. 2

                cv1 = 12 * cy * Wmatr / ac
                cv2 = 6 * cy * Wmatr / aq
                cv3 = 12 * cy * Vmatr / ac
                cv4 = 6 * cy * Vmatr / aq
                ' Here EK11 is the torsion term G*J/L, Ek12 the bending term 4EI/L built from
                ' Wmatr and EK31 the one built from Vmatr, so the names do not match those in the
                ' other routines.
                EK11 = c1 * Jt / Alen
                Ek12 = 4 * cy * Wmatr / Alen
                EK31 = 4 * cy * Vmatr / Alen
                Ek(1, 1) = ck
                Ek(1, 7) = -ck
                Ek(7, 1) = -ck
                Ek(2, 2) = cv1
                Ek(2, 6) = cv2
                Ek(6, 2) = cv2
                Ek(2, 8) = -cv1
                Ek(8, 2) = -cv1
                Ek(2, 12) = cv2
                Ek(12, 2) = cv2
                Ek(3, 3) = cv3
                Ek(3, 5) = -cv4
                Ek(5, 3) = -cv4
                Ek(3, 9) = -cv3
                Ek(9, 3) = -cv3
                Ek(3, 11) = -cv4
                Ek(11, 3) = -cv4
                Ek(4, 4) = EK11
                Ek(4, 10) = -EK11
                Ek(10, 4) = -EK11
                Ek(5, 5) = EK31
                Ek(5, 9) = cv4
                Ek(9, 5) = cv4
                Ek(5, 11) = 0.5 * EK31
                Ek(11, 5) = 0.5 * EK31
                Ek(6, 6) = Ek12
                Ek(6, 8) = -cv2
                Ek(8, 6) = -cv2
                Ek(6, 12) = 0.5 * Ek12
                Ek(12, 6) = 0.5 * Ek12
                Ek(7, 7) = ck
                Ek(8, 8) = cv1
                Ek(8, 12) = -cv2
                Ek(12, 8) = -cv2
                Ek(9, 9) = cv3
                Ek(9, 11) = cv4
                Ek(11, 9) = cv4
                Ek(10, 10) = EK11
                Ek(11, 11) = EK31
                Ek(12, 12) = Ek12
        End Select

        ' Rotation as in the other routines: Ekb always, and Ek replaced by the rotated form only
        ' when istage is 0.
        For i = 1 To Nvar
            For j = 1 To Nvar
                Sum = 0.0
                For k = 1 To Nvar
                    Sum = Sum + Ek(i, k) * Trans(k, j)
                Next
                Ekb(i, j) = Sum
            Next
        Next
        If istage = 0 Then
            For i = 1 To Nvar
                For j = 1 To Nvar
                    Sum = 0.0
                    For k = 1 To Nvar
                        Sum = Sum + Trans(k, i) * Ekb(k, j)
                    Next
                    Ek(i, j) = Sum
                Next
            Next

        End If

    End Sub


End Class
