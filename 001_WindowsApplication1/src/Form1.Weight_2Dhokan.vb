' Fills the grid array F with a value for every node (X(i), Y(j), Z(k)), estimated from the
' scattered samples Xp, Yp, Zp, Fp numbered 1 to idmax. The estimate is a weighted least-squares
' fit of a full quadratic in the offsets from the node, using weight 1/((R^2+α^2)^s). For each
' node, one pass over the samples finds the nearest sample and sums weighted moments of all the
' others. The nearest sample is held apart with Wm, the reciprocal of its weight. The sums fill
' the 10 by 10 system a and right side b, which Gauss receives, and the fitted constant term
' becomes F(i, j, k). CheckBox1 chooses between two ways of posing that system, and Form2's
' progress bar advances once per x index.
Option Strict Off
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads Nx, Ny, Nz, idmax and the coordinate and sample arrays as they stand, so they must be
    ''' filled before the call. It writes F, a, b and nn, and calls Gauss at most once per node.
    ''' </summary>
    Private Sub Weight_2Dhokan()

        ' Only indices 1 to 10 of a and b are used. ReDim zeroes them here, and every node then
        ' reassigns all 110 of those entries before Gauss runs, so nothing from the previous node
        ' carries over.
        ReDim a(10, 10), b(10)
        ' F is resized, and so cleared, on every call. Index 0 of each dimension is never written,
        ' because the node loops start at 1.
        ReDim F(Nx, Ny, Nz)

        ' nn is the number of unknowns in the fit. It is also the column of the unknown that holds
        ' the node value, which is read out after Gauss.
        nn = 10

        α = Val(αT.Text)
        ' α and s come from text boxes through Val, which yields 0 for text that does not start
        ' with a number. With α = 1 and s = 1, a sample at R = 2 gets weight 1/(4+1) = 0.2. A
        ' larger s makes far samples lose weight faster relative to near ones.
        s = Val(sT.Text)

        ' Each node is handled on its own. All offsets below are measured from the node, so the
        ' fitted polynomial is centred on it and its constant term is its value there.
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz


                    ' The moment sums restart for every node. The letters after W list the powers:
                    ' WXY is the sum of w·dx·dy, with dx = Xp − X(i) and likewise dy and dz. The
                    ' sums cover every sample except the current nearest one.
                    Wa = 0
                    WX = 0
                    WY = 0
                    WZ = 0
                    WXY = 0
                    WYZ = 0
                    WXZ = 0
                    WXX = 0
                    WYY = 0
                    WZZ = 0

                    ' Third-order moments are needed because each normal-equation entry multiplies
                    ' two basis terms of degree up to two.
                    WXXY = 0
                    WXYZ = 0
                    WXXZ = 0
                    WXXX = 0
                    WXYY = 0
                    WXZZ = 0
                    WYYZ = 0
                    WYYY = 0
                    WYZZ = 0
                    WZZZ = 0

                    ' Fourth-order moments are the products of two second-order basis terms, such
                    ' as dx²·dy².
                    WXXYY = 0
                    WXYYZ = 0
                    WXXYZ = 0
                    WXXXY = 0
                    WXYYY = 0
                    WXYZZ = 0
                    WYYZZ = 0
                    WYYYZ = 0
                    WYZZZ = 0
                    WXXZZ = 0
                    WXXXZ = 0
                    WXZZZ = 0
                    WXXXX = 0
                    WYYYY = 0
                    WZZZZ = 0

                    ' These are the sample values weighted by each of the ten basis terms 1, dx,
                    ' dy, dz, dx·dy, dy·dz, dx·dz, dx², dy², dz². They form the right-hand sides.
                    WF = 0
                    WXF = 0
                    WYF = 0
                    WZF = 0
                    WXYF = 0
                    WYZF = 0
                    WXZF = 0
                    WXXF = 0
                    WYYF = 0
                    WZZF = 0

                    ' One pass both finds the nearest sample and sums the rest. The current
                    ' nearest is kept out of the sums and is added only when a closer sample
                    ' displaces it. At the end, every sample except the final nearest has been
                    ' summed exactly once.
                    For n = 1 To idmax
                        ' Euclidean distance; raising to the power 0.5 takes the square root.
                        R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5

                        ' The first sample becomes the provisional nearest without being summed.
                        ' If idmax is 1, every sum stays 0.
                        If n = 1 Then
                            Rm = R
                            Rmin = n

                            Xm = Xp(n)
                            Ym = Yp(n)
                            Zm = Zp(n)
                            Fm = Fp(n)
                            ' Wm is the reciprocal of the nearest sample's weight, not the weight
                            ' itself. For s > 0 it is 0 exactly when α = 0 and the sample sits on
                            ' the node, instead of becoming infinite.
                            Wm = ((Rm ^ 2 + α ^ 2) ^ s)

                            ' u, v and t are the nearest sample's offsets from the node, with the
                            ' same sign as the offsets inside the sums.
                            u = Xm - X(i)
                            v = Ym - Y(j)
                            t = Zm - Z(k)


                        ElseIf n > 1 Then

                            ' Only a strictly smaller distance replaces the nearest. A sample at
                            ' the same distance goes to the Else branch and is summed, so among
                            ' equally near samples the earliest one stays nearest.
                            If Rm > R Then

                                ' Rm still holds the displaced sample's distance here, so this is
                                ' that sample's own weight; Rm must not be updated before these
                                ' sums. Example: with distances 3 then 1, at n = 2 the first
                                ' sample is summed with 1/((9+α²)^s) and the second becomes
                                ' nearest.
                                Wn = 1 / ((Rm ^ 2 + α ^ 2) ^ s)

                                Wa = Wa + Wn
                                ' These offsets use Rmin, the index of the sample being displaced,
                                ' not n.
                                WX = WX + Wn * (Xp(Rmin) - X(i))
                                WY = WY + Wn * (Yp(Rmin) - Y(j))
                                WZ = WZ + Wn * (Zp(Rmin) - Z(k))


                                WXY = WXY + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j))
                                WYZ = WYZ + Wn * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k))
                                WXZ = WXZ + Wn * (Zp(Rmin) - Z(k)) * (Xp(Rmin) - X(i))
                                WXX = WXX + Wn * (Xp(Rmin) - X(i)) ^ 2
                                WYY = WYY + Wn * (Yp(Rmin) - Y(j)) ^ 2
                                WZZ = WZZ + Wn * (Zp(Rmin) - Z(k)) ^ 2

                                WXXY = WXXY + Wn * (Xp(Rmin) - X(i)) ^ 2 * (Yp(Rmin) - Y(j))
                                WXYZ = WXYZ + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k))
                                WXXZ = WXXZ + Wn * (Xp(Rmin) - X(i)) ^ 2 * (Zp(Rmin) - Z(k))
                                WXXX = WXXX + Wn * (Xp(Rmin) - X(i)) ^ 3
                                WXYY = WXYY + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j)) ^ 2
                                WXZZ = WXZZ + Wn * (Xp(Rmin) - X(i)) * (Zp(Rmin) - Z(k)) ^ 2
                                WYYZ = WYYZ + Wn * (Yp(Rmin) - Y(j)) ^ 2 * (Zp(Rmin) - Z(k))
                                WYYY = WYYY + Wn * (Yp(Rmin) - Y(j)) ^ 3
                                WYZZ = WYZZ + Wn * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k)) ^ 2
                                WZZZ = WZZZ + Wn * (Zp(Rmin) - Z(k)) ^ 3

                                WXXYY = WXXYY + Wn * (Xp(Rmin) - X(i)) ^ 2 * (Yp(Rmin) - Y(j)) ^ 2
                                WXYYZ = WXYYZ + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j)) ^ 2 * (Zp(Rmin) - Z(k))
                                WXXYZ = WXXYZ + Wn * (Xp(Rmin) - X(i)) ^ 2 * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k))
                                WXXXY = WXXXY + Wn * (Xp(Rmin) - X(i)) ^ 3 * (Yp(Rmin) - Y(j))
                                WXYYY = WXYYY + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j)) ^ 3
                                WXYZZ = WXYZZ + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k)) ^ 2
                                WYYZZ = WYYZZ + Wn * (Yp(Rmin) - Y(j)) ^ 2 * (Zp(Rmin) - Z(k)) ^ 2
                                WYYYZ = WYYYZ + Wn * (Yp(Rmin) - Y(j)) ^ 3 * (Zp(Rmin) - Z(k))
                                WYZZZ = WYZZZ + Wn * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k)) ^ 3
                                WXXZZ = WXXZZ + Wn * (Xp(Rmin) - X(i)) ^ 2 * (Zp(Rmin) - Z(k)) ^ 2
                                WXXXZ = WXXXZ + Wn * (Xp(Rmin) - X(i)) ^ 3 * (Zp(Rmin) - Z(k))
                                WXZZZ = WXZZZ + Wn * (Xp(Rmin) - X(i)) * (Zp(Rmin) - Z(k)) ^ 3
                                WXXXX = WXXXX + Wn * (Xp(Rmin) - X(i)) ^ 4
                                WYYYY = WYYYY + Wn * (Yp(Rmin) - Y(j)) ^ 4
                                WZZZZ = WZZZZ + Wn * (Zp(Rmin) - Z(k)) ^ 4

                                ' These are the same ten value-weighted terms as in the Else
                                ' branch, applied to the displaced sample.
                                WF = WF + Wn * Fp(Rmin)
                                WXF = WXF + Wn * (Xp(Rmin) - X(i)) * Fp(Rmin)
                                WYF = WYF + Wn * (Yp(Rmin) - Y(j)) * Fp(Rmin)
                                WZF = WZF + Wn * (Zp(Rmin) - Z(k)) * Fp(Rmin)
                                WXYF = WXYF + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j)) * Fp(Rmin)
                                WYZF = WYZF + Wn * (Yp(Rmin) - Y(j)) * (Zp(Rmin) - Z(k)) * Fp(Rmin)
                                WXZF = WXZF + Wn * (Xp(Rmin) - X(i)) * (Zp(Rmin) - Z(k)) * Fp(Rmin)
                                WXXF = WXXF + Wn * (Xp(Rmin) - X(i)) ^ 2 * Fp(Rmin)
                                WYYF = WYYF + Wn * (Yp(Rmin) - Y(j)) ^ 2 * Fp(Rmin)
                                WZZF = WZZF + Wn * (Zp(Rmin) - Z(k)) ^ 2 * Fp(Rmin)

                                ' Sample n becomes the nearest only after the old one is summed.
                                ' Wm, u, v and t are then recomputed exactly as for n = 1.
                                Rm = R
                                Rmin = n

                                Xm = Xp(n)
                                Ym = Yp(n)
                                Zm = Zp(n)
                                Fm = Fp(n)
                                Wm = ((Rm ^ 2 + α ^ 2) ^ s)

                                u = Xm - X(i)
                                v = Ym - Y(j)
                                t = Zm - Z(k)


                            Else

                                ' A sample that is not closer than the current nearest is summed
                                ' with its own distance R.
                                Wn = 1 / ((R ^ 2 + α ^ 2) ^ s)

                                Wa = Wa + Wn

                                ' These sums match the block above term for term, with n and R in
                                ' place of Rmin and Rm. A change to one block has to be made in
                                ' the other too.
                                WX = WX + Wn * (Xp(n) - X(i))
                                WY = WY + Wn * (Yp(n) - Y(j))
                                WZ = WZ + Wn * (Zp(n) - Z(k))

                                WXY = WXY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j))
                                WYZ = WYZ + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k))
                                WXZ = WXZ + Wn * (Zp(n) - Z(k)) * (Xp(n) - X(i))
                                WXX = WXX + Wn * (Xp(n) - X(i)) ^ 2
                                WYY = WYY + Wn * (Yp(n) - Y(j)) ^ 2
                                WZZ = WZZ + Wn * (Zp(n) - Z(k)) ^ 2

                                WXXY = WXXY + Wn * (Xp(n) - X(i)) ^ 2 * (Yp(n) - Y(j))
                                WXYZ = WXYZ + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) * (Zp(n) - Z(k))
                                WXXZ = WXXZ + Wn * (Xp(n) - X(i)) ^ 2 * (Zp(n) - Z(k))
                                WXXX = WXXX + Wn * (Xp(n) - X(i)) ^ 3
                                WXYY = WXYY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) ^ 2
                                WXZZ = WXZZ + Wn * (Xp(n) - X(i)) * (Zp(n) - Z(k)) ^ 2
                                WYYZ = WYYZ + Wn * (Yp(n) - Y(j)) ^ 2 * (Zp(n) - Z(k))
                                WYYY = WYYY + Wn * (Yp(n) - Y(j)) ^ 3
                                WYZZ = WYZZ + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) ^ 2
                                WZZZ = WZZZ + Wn * (Zp(n) - Z(k)) ^ 3

                                WXXYY = WXXYY + Wn * (Xp(n) - X(i)) ^ 2 * (Yp(n) - Y(j)) ^ 2
                                WXYYZ = WXYYZ + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) ^ 2 * (Zp(n) - Z(k))
                                WXXYZ = WXXYZ + Wn * (Xp(n) - X(i)) ^ 2 * (Yp(n) - Y(j)) * (Zp(n) - Z(k))
                                WXXXY = WXXXY + Wn * (Xp(n) - X(i)) ^ 3 * (Yp(n) - Y(j))
                                WXYYY = WXYYY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) ^ 3
                                WXYZZ = WXYZZ + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) ^ 2
                                WYYZZ = WYYZZ + Wn * (Yp(n) - Y(j)) ^ 2 * (Zp(n) - Z(k)) ^ 2
                                WYYYZ = WYYYZ + Wn * (Yp(n) - Y(j)) ^ 3 * (Zp(n) - Z(k))
                                WYZZZ = WYZZZ + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) ^ 3
                                WXXZZ = WXXZZ + Wn * (Xp(n) - X(i)) ^ 2 * (Zp(n) - Z(k)) ^ 2
                                WXXXZ = WXXXZ + Wn * (Xp(n) - X(i)) ^ 3 * (Zp(n) - Z(k))
                                WXZZZ = WXZZZ + Wn * (Xp(n) - X(i)) * (Zp(n) - Z(k)) ^ 3
                                WXXXX = WXXXX + Wn * (Xp(n) - X(i)) ^ 4
                                WYYYY = WYYYY + Wn * (Yp(n) - Y(j)) ^ 4
                                WZZZZ = WZZZZ + Wn * (Zp(n) - Z(k)) ^ 4

                                WF = WF + Wn * Fp(n)
                                WXF = WXF + Wn * (Xp(n) - X(i)) * Fp(n)
                                WYF = WYF + Wn * (Yp(n) - Y(j)) * Fp(n)
                                WZF = WZF + Wn * (Zp(n) - Z(k)) * Fp(n)
                                WXYF = WXYF + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j)) * Fp(n)
                                WYZF = WYZF + Wn * (Yp(n) - Y(j)) * (Zp(n) - Z(k)) * Fp(n)
                                WXZF = WXZF + Wn * (Xp(n) - X(i)) * (Zp(n) - Z(k)) * Fp(n)
                                WXXF = WXXF + Wn * (Xp(n) - X(i)) ^ 2 * Fp(n)
                                WYYF = WYYF + Wn * (Yp(n) - Y(j)) ^ 2 * Fp(n)
                                WZZF = WZZF + Wn * (Zp(n) - Z(k)) ^ 2 * Fp(n)

                            End If

                        End If



                    Next n


                    ' Unchecked path: the nearest sample's equation is taken as p(u,v,t) = Fm +
                    ' Wm·μ, where μ is that sample's weight times its residual. μ is solved for as
                    ' an unknown, so Wm only multiplies and never divides.
                    If CheckBox1.Checked = False Then

                        ' When the nearest sample lies exactly on the node, its value is used
                        ' directly. This also guarantees that u, v and t are not all 0 in the
                        ' divisions below.
                        If u = 0 And v = 0 And t = 0 Then

                            F(i, j, k) = Fm

                        Else

                            ' The axis with the largest offset is chosen, so the divisor is the
                            ' largest of |u|, |v|, |t| and is therefore nonzero. Example: u = −3,
                            ' v = 2, t = 1 takes this branch and divides by −3. On a tie such as u
                            ' = 2, v = −2, the earlier branch wins.
                            If Abs(u) >= Abs(v) And Abs(u) >= Abs(t) Then

                                ' Here the dx coefficient c1 is eliminated through the nearest
                                ' sample's equation. Row r is the normal equation weighted by
                                ' basis term φr: row 2 holds φ = 1, row 1 holds φ = dx, and rows 3
                                ' to 10 follow the basis order. Column 10 is the constant c0, with
                                ' coefficient Σw·φr·(1 − dx/u). That coefficient and b are both
                                ' multiplied by u, so the other unknowns come out multiplied by u
                                ' while c0 does not.
                                a(2, 10) = u * Wa - WX
                                a(1, 10) = u * WX - WXX
                                a(3, 10) = u * WY - WXY
                                a(4, 10) = u * WZ - WXZ
                                a(5, 10) = u * WXY - WXXY
                                a(6, 10) = u * WYZ - WXYZ
                                a(7, 10) = u * WXZ - WXXZ
                                a(8, 10) = u * WXX - WXXX
                                a(9, 10) = u * WYY - WXYY
                                a(10, 10) = u * WZZ - WXZZ

                                ' Column 2 now carries μ instead of c1. Its coefficient is φr at
                                ' the nearest sample plus Wm·Σw·φr·dx/u, since μ enters both the
                                ' nearest sample's own term and the substituted c1. With Wm = 0
                                ' the fit passes exactly through Fm.
                                a(2, 2) = 1 + Wm * WX / u
                                a(1, 2) = u + Wm * WXX / u
                                a(3, 2) = v + Wm * WXY / u
                                a(4, 2) = t + Wm * WXZ / u
                                a(5, 2) = u * v + Wm * WXXY / u
                                a(6, 2) = v * t + Wm * WXYZ / u
                                a(7, 2) = u * t + Wm * WXXZ / u
                                a(8, 2) = u ^ 2 + Wm * WXXX / u
                                a(9, 2) = v ^ 2 + Wm * WXYY / u
                                a(10, 2) = t ^ 2 + Wm * WXZZ / u

                                ' Each remaining column is a basis term minus its nearest-sample
                                ' value times dx/u, summed against φr. For dy this is Σw·φr·(dy −
                                ' v·dx/u), which gives WY − v/u·WX in row 2.
                                a(2, 3) = WY - v / u * WX
                                a(1, 3) = WXY - v / u * WXX
                                a(3, 3) = WYY - v / u * WXY
                                a(4, 3) = WYZ - v / u * WXZ
                                a(5, 3) = WXYY - v / u * WXXY
                                a(6, 3) = WYYZ - v / u * WXYZ
                                a(7, 3) = WXYZ - v / u * WXXZ
                                a(8, 3) = WXXY - v / u * WXXX
                                a(9, 3) = WYYY - v / u * WXYY
                                a(10, 3) = WYZZ - v / u * WXZZ

                                a(2, 4) = WZ - t / u * WX
                                a(1, 4) = WXZ - t / u * WXX
                                a(3, 4) = WYZ - t / u * WXY
                                a(4, 4) = WZZ - t / u * WXZ
                                a(5, 4) = WXYZ - t / u * WXXY
                                a(6, 4) = WYZZ - t / u * WXYZ
                                a(7, 4) = WXZZ - t / u * WXXZ
                                a(8, 4) = WXXZ - t / u * WXXX
                                a(9, 4) = WYYZ - t / u * WXYY
                                a(10, 4) = WZZZ - t / u * WXZZ

                                ' The nearest-sample value of dx·dy is u·v, so the u cancels
                                ' against dx/u and only v times the dx-moment is left.
                                a(2, 5) = WXY - v * WX
                                a(1, 5) = WXXY - v * WXX
                                a(3, 5) = WXYY - v * WXY
                                a(4, 5) = WXYZ - v * WXZ
                                a(5, 5) = WXXYY - v * WXXY
                                a(6, 5) = WXYYZ - v * WXYZ
                                a(7, 5) = WXXYZ - v * WXXZ
                                a(8, 5) = WXXXY - v * WXXX
                                a(9, 5) = WXYYY - v * WXYY
                                a(10, 5) = WXYZZ - v * WXZZ

                                ' The nearest-sample value of dy·dz is v·t, and neither factor is
                                ' u, so the full v·t/u stays.
                                a(2, 6) = WYZ - v * t / u * WX
                                a(1, 6) = WXYZ - v * t / u * WXX
                                a(3, 6) = WYYZ - v * t / u * WXY
                                a(4, 6) = WYZZ - v * t / u * WXZ
                                a(5, 6) = WXYYZ - v * t / u * WXXY
                                a(6, 6) = WYYZZ - v * t / u * WXYZ
                                a(7, 6) = WXYZZ - v * t / u * WXXZ
                                a(8, 6) = WXXYZ - v * t / u * WXXX
                                a(9, 6) = WYYYZ - v * t / u * WXYY
                                a(10, 6) = WYZZZ - v * t / u * WXZZ

                                ' The value of dx·dz is u·t, so again u cancels and t remains.
                                a(2, 7) = WXZ - t * WX
                                a(1, 7) = WXXZ - t * WXX
                                a(3, 7) = WXYZ - t * WXY
                                a(4, 7) = WXZZ - t * WXZ
                                a(5, 7) = WXXYZ - t * WXXY
                                a(6, 7) = WXYZZ - t * WXYZ
                                a(7, 7) = WXXZZ - t * WXXZ
                                a(8, 7) = WXXXZ - t * WXXX
                                a(9, 7) = WXYYZ - t * WXYY
                                a(10, 7) = WXZZZ - t * WXZZ

                                ' The value of dx² is u², and u²/u leaves u.
                                a(2, 8) = WXX - u * WX
                                a(1, 8) = WXXX - u * WXX
                                a(3, 8) = WXXY - u * WXY
                                a(4, 8) = WXXZ - u * WXZ
                                a(5, 8) = WXXXY - u * WXXY
                                a(6, 8) = WXXYZ - u * WXYZ
                                a(7, 8) = WXXXZ - u * WXXZ
                                a(8, 8) = WXXXX - u * WXXX
                                a(9, 8) = WXXYY - u * WXYY
                                a(10, 8) = WXXZZ - u * WXZZ

                                ' The value of dy² is v², giving v²/u.
                                a(2, 9) = WYY - v ^ 2 / u * WX
                                a(1, 9) = WXYY - v ^ 2 / u * WXX
                                a(3, 9) = WYYY - v ^ 2 / u * WXY
                                a(4, 9) = WYYZ - v ^ 2 / u * WXZ
                                a(5, 9) = WXYYY - v ^ 2 / u * WXXY
                                a(6, 9) = WYYYZ - v ^ 2 / u * WXYZ
                                a(7, 9) = WXYYZ - v ^ 2 / u * WXXZ
                                a(8, 9) = WXXYY - v ^ 2 / u * WXXX
                                a(9, 9) = WYYYY - v ^ 2 / u * WXYY
                                a(10, 9) = WYYZZ - v ^ 2 / u * WXZZ

                                ' Column 1 carries the dz² coefficient. That column swap is what
                                ' frees column 10 for the constant.
                                a(2, 1) = WZZ - t ^ 2 / u * WX
                                a(1, 1) = WXZZ - t ^ 2 / u * WXX
                                a(3, 1) = WYZZ - t ^ 2 / u * WXY
                                a(4, 1) = WZZZ - t ^ 2 / u * WXZ
                                a(5, 1) = WXYZZ - t ^ 2 / u * WXXY
                                a(6, 1) = WYZZZ - t ^ 2 / u * WXYZ
                                a(7, 1) = WXZZZ - t ^ 2 / u * WXXZ
                                a(8, 1) = WXXZZ - t ^ 2 / u * WXXX
                                a(9, 1) = WYYZZ - t ^ 2 / u * WXYY
                                a(10, 1) = WZZZZ - t ^ 2 / u * WXZZ

                                ' The right side is Σw·φr·(u·F − Fm·dx), the u-multiplied form of
                                ' Σw·φr·(F − Fm·dx/u) that is left when the known Fm part of the
                                ' substitution is moved across.
                                b(2) = u * WF - Fm * WX
                                b(1) = u * WXF - Fm * WXX
                                b(3) = u * WYF - Fm * WXY
                                b(4) = u * WZF - Fm * WXZ
                                b(5) = u * WXYF - Fm * WXXY
                                b(6) = u * WYZF - Fm * WXYZ
                                b(7) = u * WXZF - Fm * WXXZ
                                b(8) = u * WXXF - Fm * WXXX
                                b(9) = u * WYYF - Fm * WXYY
                                b(10) = u * WZZF - Fm * WXZZ


                            ElseIf Abs(v) >= Abs(u) And Abs(v) >= Abs(t) Then

                                ' Same construction with dy eliminated and v as the divisor. Row 3
                                ' now holds φ = 1 and row 1 holds φ = dy, and the constant column
                                ' and b are multiplied by v.
                                a(3, 10) = v * Wa - WY
                                a(2, 10) = v * WX - WXY
                                a(1, 10) = v * WY - WYY
                                a(4, 10) = v * WZ - WYZ
                                a(5, 10) = v * WXY - WXYY
                                a(6, 10) = v * WYZ - WYYZ
                                a(7, 10) = v * WXZ - WXYZ
                                a(8, 10) = v * WXX - WXXY
                                a(9, 10) = v * WYY - WYYY
                                a(10, 10) = v * WZZ - WYZZ

                                ' Column 2 is the dx coefficient again, with its φr-sum reduced by
                                ' u/v times the matching dy-moment.
                                a(3, 2) = WX - u / v * WY
                                a(2, 2) = WXX - u / v * WXY
                                a(1, 2) = WXY - u / v * WYY
                                a(4, 2) = WXZ - u / v * WYZ
                                a(5, 2) = WXXY - u / v * WXYY
                                a(6, 2) = WXYZ - u / v * WYYZ
                                a(7, 2) = WXXZ - u / v * WXYZ
                                a(8, 2) = WXXX - u / v * WXXY
                                a(9, 2) = WXYY - u / v * WYYY
                                a(10, 2) = WXZZ - u / v * WYZZ

                                ' Column 3 carries μ here, built from v and the dy-moments, just
                                ' as column 2 is in the u branch.
                                a(3, 3) = 1 + Wm * WY / v
                                a(2, 3) = u + Wm * WXY / v
                                a(1, 3) = v + Wm * WYY / v
                                a(4, 3) = t + Wm * WYZ / v
                                a(5, 3) = u * v + Wm * WXYY / v
                                a(6, 3) = v * t + Wm * WYYZ / v
                                a(7, 3) = u * t + Wm * WXYZ / v
                                a(8, 3) = u ^ 2 + Wm * WXXY / v
                                a(9, 3) = v ^ 2 + Wm * WYYY / v
                                a(10, 3) = t ^ 2 + Wm * WYZZ / v

                                a(3, 4) = WZ - t / v * WY
                                a(2, 4) = WXZ - t / v * WXY
                                a(1, 4) = WYZ - t / v * WYY
                                a(4, 4) = WZZ - t / v * WYZ
                                a(5, 4) = WXYZ - t / v * WXYY
                                a(6, 4) = WYZZ - t / v * WYYZ
                                a(7, 4) = WXZZ - t / v * WXYZ
                                a(8, 4) = WXXZ - t / v * WXXY
                                a(9, 4) = WYYZ - t / v * WYYY
                                a(10, 4) = WZZZ - t / v * WYZZ

                                ' The value of dx·dy is u·v, so v cancels and u remains.
                                a(3, 5) = WXY - u * WY
                                a(2, 5) = WXXY - u * WXY
                                a(1, 5) = WXYY - u * WYY
                                a(4, 5) = WXYZ - u * WYZ
                                a(5, 5) = WXXYY - u * WXYY
                                a(6, 5) = WXYYZ - u * WYYZ
                                a(7, 5) = WXXYZ - u * WXYZ
                                a(8, 5) = WXXXY - u * WXXY
                                a(9, 5) = WXYYY - u * WYYY
                                a(10, 5) = WXYZZ - u * WYZZ

                                a(3, 6) = WYZ - t * WY
                                a(2, 6) = WXYZ - t * WXY
                                a(1, 6) = WYYZ - t * WYY
                                a(4, 6) = WYZZ - t * WYZ
                                a(5, 6) = WXYYZ - t * WXYY
                                a(6, 6) = WYYZZ - t * WYYZ
                                a(7, 6) = WXYZZ - t * WXYZ
                                a(8, 6) = WXXYZ - t * WXXY
                                a(9, 6) = WYYYZ - t * WYYY
                                a(10, 6) = WYZZZ - t * WYZZ

                                ' The value of dx·dz is u·t, and neither factor is v, so u·t/v
                                ' stays.
                                a(3, 7) = WXZ - u * t / v * WY
                                a(2, 7) = WXXZ - u * t / v * WXY
                                a(1, 7) = WXYZ - u * t / v * WYY
                                a(4, 7) = WXZZ - u * t / v * WYZ
                                a(5, 7) = WXXYZ - u * t / v * WXYY
                                a(6, 7) = WXYZZ - u * t / v * WYYZ
                                a(7, 7) = WXXZZ - u * t / v * WXYZ
                                a(8, 7) = WXXXZ - u * t / v * WXXY
                                a(9, 7) = WXYYZ - u * t / v * WYYY
                                a(10, 7) = WXZZZ - u * t / v * WYZZ

                                a(3, 8) = WXX - u ^ 2 / v * WY
                                a(2, 8) = WXXX - u ^ 2 / v * WXY
                                a(1, 8) = WXXY - u ^ 2 / v * WYY
                                a(4, 8) = WXXZ - u ^ 2 / v * WYZ
                                a(5, 8) = WXXXY - u ^ 2 / v * WXYY
                                a(6, 8) = WXXYZ - u ^ 2 / v * WYYZ
                                a(7, 8) = WXXXZ - u ^ 2 / v * WXYZ
                                a(8, 8) = WXXXX - u ^ 2 / v * WXXY
                                a(9, 8) = WXXYY - u ^ 2 / v * WYYY
                                a(10, 8) = WXXZZ - u ^ 2 / v * WYZZ

                                ' The value of dy² is v², and v²/v leaves v.
                                a(3, 9) = WYY - v * WY
                                a(2, 9) = WXYY - v * WXY
                                a(1, 9) = WYYY - v * WYY
                                a(4, 9) = WYYZ - v * WYZ
                                a(5, 9) = WXYYY - v * WXYY
                                a(6, 9) = WYYYZ - v * WYYZ
                                a(7, 9) = WXYYZ - v * WXYZ
                                a(8, 9) = WXXYY - v * WXXY
                                a(9, 9) = WYYYY - v * WYYY
                                a(10, 9) = WYYZZ - v * WYZZ

                                a(3, 1) = WZZ - t ^ 2 / v * WY
                                a(2, 1) = WXZZ - t ^ 2 / v * WXY
                                a(1, 1) = WYZZ - t ^ 2 / v * WYY
                                a(4, 1) = WZZZ - t ^ 2 / v * WYZ
                                a(5, 1) = WXYZZ - t ^ 2 / v * WXYY
                                a(6, 1) = WYZZZ - t ^ 2 / v * WYYZ
                                a(7, 1) = WXZZZ - t ^ 2 / v * WXYZ
                                a(8, 1) = WXXZZ - t ^ 2 / v * WXXY
                                a(9, 1) = WYYZZ - t ^ 2 / v * WYYY
                                a(10, 1) = WZZZZ - t ^ 2 / v * WYZZ

                                ' The right side is Σw·φr·(v·F − Fm·dy).
                                b(3) = v * WF - Fm * WY
                                b(2) = v * WXF - Fm * WXY
                                b(1) = v * WYF - Fm * WYY
                                b(4) = v * WZF - Fm * WYZ
                                b(5) = v * WXYF - Fm * WXYY
                                b(6) = v * WYZF - Fm * WYYZ
                                b(7) = v * WXZF - Fm * WXYZ
                                b(8) = v * WXXF - Fm * WXXY
                                b(9) = v * WYYF - Fm * WYYY
                                b(10) = v * WZZF - Fm * WYZZ


                            ElseIf Abs(t) >= Abs(u) And Abs(t) >= Abs(v) Then

                                ' dz is eliminated with t as the divisor. Row 4 holds φ = 1, row 1
                                ' holds φ = dz, column 4 carries μ, and the constant column and b
                                ' are multiplied by t.
                                a(4, 10) = t * Wa - WZ
                                a(2, 10) = t * WX - WXZ
                                a(3, 10) = t * WY - WYZ
                                a(1, 10) = t * WZ - WZZ
                                a(5, 10) = t * WXY - WXYZ
                                a(6, 10) = t * WYZ - WYZZ
                                a(7, 10) = t * WXZ - WXZZ
                                a(8, 10) = t * WXX - WXXZ
                                a(9, 10) = t * WYY - WYYZ
                                a(10, 10) = t * WZZ - WZZZ

                                a(4, 2) = WX - u / t * WZ
                                a(2, 2) = WXX - u / t * WXZ
                                a(3, 2) = WXY - u / t * WYZ
                                a(1, 2) = WXZ - u / t * WZZ
                                a(5, 2) = WXXY - u / t * WXYZ
                                a(6, 2) = WXYZ - u / t * WYZZ
                                a(7, 2) = WXXZ - u / t * WXZZ
                                a(8, 2) = WXXX - u / t * WXXZ
                                a(9, 2) = WXYY - u / t * WYYZ
                                a(10, 2) = WXZZ - u / t * WZZZ

                                a(4, 3) = WY - v / t * WZ
                                a(2, 3) = WXY - v / t * WXZ
                                a(3, 3) = WYY - v / t * WYZ
                                a(1, 3) = WYZ - v / t * WZZ
                                a(5, 3) = WXYY - v / t * WXYZ
                                a(6, 3) = WYYZ - v / t * WYZZ
                                a(7, 3) = WXYZ - v / t * WXZZ
                                a(8, 3) = WXXY - v / t * WXXZ
                                a(9, 3) = WYYY - v / t * WYYZ
                                a(10, 3) = WYZZ - v / t * WZZZ

                                a(4, 4) = 1 + Wm * WZ / t
                                a(2, 4) = u + Wm * WXZ / t
                                a(3, 4) = v + Wm * WYZ / t
                                a(1, 4) = t + Wm * WZZ / t
                                a(5, 4) = u * v + Wm * WXYZ / t
                                a(6, 4) = v * t + Wm * WYZZ / t
                                a(7, 4) = u * t + Wm * WXZZ / t
                                a(8, 4) = u ^ 2 + Wm * WXXZ / t
                                a(9, 4) = v ^ 2 + Wm * WYYZ / t
                                a(10, 4) = t ^ 2 + Wm * WZZZ / t

                                ' The value of dx·dy is u·v, which contains no t, so u·v/t stays.
                                a(4, 5) = WXY - u * v / t * WZ
                                a(2, 5) = WXXY - u * v / t * WXZ
                                a(3, 5) = WXYY - u * v / t * WYZ
                                a(1, 5) = WXYZ - u * v / t * WZZ
                                a(5, 5) = WXXYY - u * v / t * WXYZ
                                a(6, 5) = WXYYZ - u * v / t * WYZZ
                                a(7, 5) = WXXYZ - u * v / t * WXZZ
                                a(8, 5) = WXXXY - u * v / t * WXXZ
                                a(9, 5) = WXYYY - u * v / t * WYYZ
                                a(10, 5) = WXYZZ - u * v / t * WZZZ

                                ' The value of dy·dz is v·t, so t cancels and v remains; columns 7
                                ' and 1 cancel the same way.
                                a(4, 6) = WYZ - v * WZ
                                a(2, 6) = WXYZ - v * WXZ
                                a(3, 6) = WYYZ - v * WYZ
                                a(1, 6) = WYZZ - v * WZZ
                                a(5, 6) = WXYYZ - v * WXYZ
                                a(6, 6) = WYYZZ - v * WYZZ
                                a(7, 6) = WXYZZ - v * WXZZ
                                a(8, 6) = WXXYZ - v * WXXZ
                                a(9, 6) = WYYYZ - v * WYYZ
                                a(10, 6) = WYZZZ - v * WZZZ

                                a(4, 7) = WXZ - u * WZ
                                a(2, 7) = WXXZ - u * WXZ
                                a(3, 7) = WXYZ - u * WYZ
                                a(1, 7) = WXZZ - u * WZZ
                                a(5, 7) = WXXYZ - u * WXYZ
                                a(6, 7) = WXYZZ - u * WYZZ
                                a(7, 7) = WXXZZ - u * WXZZ
                                a(8, 7) = WXXXZ - u * WXXZ
                                a(9, 7) = WXYYZ - u * WYYZ
                                a(10, 7) = WXZZZ - u * WZZZ

                                a(4, 8) = WXX - u ^ 2 / t * WZ
                                a(2, 8) = WXXX - u ^ 2 / t * WXZ
                                a(3, 8) = WXXY - u ^ 2 / t * WYZ
                                a(1, 8) = WXXZ - u ^ 2 / t * WZZ
                                a(5, 8) = WXXXY - u ^ 2 / t * WXYZ
                                a(6, 8) = WXXYZ - u ^ 2 / t * WYZZ
                                a(7, 8) = WXXXZ - u ^ 2 / t * WXZZ
                                a(8, 8) = WXXXX - u ^ 2 / t * WXXZ
                                a(9, 8) = WXXYY - u ^ 2 / t * WYYZ
                                a(10, 8) = WXXZZ - u ^ 2 / t * WZZZ

                                a(4, 9) = WYY - v ^ 2 / t * WZ
                                a(2, 9) = WXYY - v ^ 2 / t * WXZ
                                a(3, 9) = WYYY - v ^ 2 / t * WYZ
                                a(1, 9) = WYYZ - v ^ 2 / t * WZZ
                                a(5, 9) = WXYYY - v ^ 2 / t * WXYZ
                                a(6, 9) = WYYYZ - v ^ 2 / t * WYZZ
                                a(7, 9) = WXYYZ - v ^ 2 / t * WXZZ
                                a(8, 9) = WXXYY - v ^ 2 / t * WXXZ
                                a(9, 9) = WYYYY - v ^ 2 / t * WYYZ
                                a(10, 9) = WYYZZ - v ^ 2 / t * WZZZ

                                a(4, 1) = WZZ - t * WZ
                                a(2, 1) = WXZZ - t * WXZ
                                a(3, 1) = WYZZ - t * WYZ
                                a(1, 1) = WZZZ - t * WZZ
                                a(5, 1) = WXYZZ - t * WXYZ
                                a(6, 1) = WYZZZ - t * WYZZ
                                a(7, 1) = WXZZZ - t * WXZZ
                                a(8, 1) = WXXZZ - t * WXXZ
                                a(9, 1) = WYYZZ - t * WYYZ
                                a(10, 1) = WZZZZ - t * WZZZ

                                ' The right side is Σw·φr·(t·F − Fm·dz).
                                b(4) = t * WF - Fm * WZ
                                b(2) = t * WXF - Fm * WXZ
                                b(3) = t * WYF - Fm * WYZ
                                b(1) = t * WZF - Fm * WZZ
                                b(5) = t * WXYF - Fm * WXYZ
                                b(6) = t * WYZF - Fm * WYZZ
                                b(7) = t * WXZF - Fm * WXZZ
                                b(8) = t * WXXF - Fm * WXXZ
                                b(9) = t * WYYF - Fm * WYYZ
                                b(10) = t * WZZF - Fm * WZZZ

                            End If

                            ' Gauss receives the system through the shared a and b. In every
                            ' branch, column nn holds the constant term without any scaling.
                            Call Gauss()

                            ' The constant term is the polynomial's value at zero offset, which is
                            ' at the node. Because only the other unknowns were multiplied by the
                            ' divisor, no correction is needed.
                            F(i, j, k) = b(nn) / a(nn, nn)

                        End If


                    ElseIf CheckBox1.Checked = True And Wm = 0 Then
                        ' α = 0 and a point on the node: its weight is infinite, so it gives the value.
                        F(i, j, k) = Fm
                    ElseIf CheckBox1.Checked = True Then

                        ' Checked path: the plain normal equations over all samples, with every
                        ' row multiplied by Wm. The nearest sample then enters with factor 1 and
                        ' each other sample with Wm·w. Row r pairs φr with every column. The
                        ' constant sits in column 10 and dz² in column 1, so the node value is the
                        ' last unknown. Row 1 column 10 is 1·1 from the nearest sample plus Wm·Σw.
                        a(1, 10) = 1 + Wa * Wm
                        a(1, 2) = u + WX * Wm
                        a(1, 3) = v + WY * Wm
                        a(1, 4) = t + WZ * Wm
                        a(1, 5) = u * v + WXY * Wm
                        a(1, 6) = v * t + WYZ * Wm
                        a(1, 7) = u * t + WXZ * Wm
                        a(1, 8) = u ^ 2 + WXX * Wm
                        a(1, 9) = v ^ 2 + WYY * Wm
                        a(1, 1) = t ^ 2 + WZZ * Wm

                        ' Each entry is φr·φc at the nearest sample plus Wm times the matching
                        ' moment. The matrix is symmetric in the basis: for example, row 2's dy
                        ' entry and row 3's dx entry are both u·v + WXY·Wm.
                        a(2, 10) = u + WX * Wm
                        a(2, 2) = u ^ 2 + WXX * Wm
                        a(2, 3) = u * v + WXY * Wm
                        a(2, 4) = u * t + WXZ * Wm
                        a(2, 5) = u ^ 2 * v + WXXY * Wm
                        a(2, 6) = u * v * t + WXYZ * Wm
                        a(2, 7) = u ^ 2 * t + WXXZ * Wm
                        a(2, 8) = u ^ 3 + WXXX * Wm
                        a(2, 9) = u * v ^ 2 + WXYY * Wm
                        a(2, 1) = u * t ^ 2 + WXZZ * Wm

                        a(3, 10) = v + WY * Wm
                        a(3, 2) = u * v + WXY * Wm
                        a(3, 3) = v ^ 2 + WYY * Wm
                        a(3, 4) = v * t + WYZ * Wm
                        a(3, 5) = u * v ^ 2 + WXYY * Wm
                        a(3, 6) = v ^ 2 * t + WYYZ * Wm
                        a(3, 7) = u * v * t + WXYZ * Wm
                        a(3, 8) = u ^ 2 * v + WXXY * Wm
                        a(3, 9) = v ^ 3 + WYYY * Wm
                        a(3, 1) = v * t ^ 2 + WYZZ * Wm

                        a(4, 10) = t + WZ * Wm
                        a(4, 2) = u * t + WXZ * Wm
                        a(4, 3) = v * t + WYZ * Wm
                        a(4, 4) = t ^ 2 + WZZ * Wm
                        a(4, 5) = u * v * t + WXYZ * Wm
                        a(4, 6) = v * t ^ 2 + WYZZ * Wm
                        a(4, 7) = u * t ^ 2 + WXZZ * Wm
                        a(4, 8) = u ^ 2 * t + WXXZ * Wm
                        a(4, 9) = v ^ 2 * t + WYYZ * Wm
                        a(4, 1) = t ^ 3 + WZZZ * Wm

                        a(5, 10) = u * v + WXY * Wm
                        a(5, 2) = u ^ 2 * v + WXXY * Wm
                        a(5, 3) = u * v ^ 2 + WXYY * Wm
                        a(5, 4) = u * v * t + WXYZ * Wm
                        a(5, 5) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(5, 6) = u * v ^ 2 * t + WXYYZ * Wm
                        a(5, 7) = u ^ 2 * v * t + WXXYZ * Wm
                        a(5, 8) = u ^ 3 * v + WXXXY * Wm
                        a(5, 9) = u * v ^ 3 + WXYYY * Wm
                        a(5, 1) = u * v * t ^ 2 + WXYZZ * Wm

                        a(6, 10) = v * t + WYZ * Wm
                        a(6, 2) = u * v * t + WXYZ * Wm
                        a(6, 3) = v ^ 2 * t + WYYZ * Wm
                        a(6, 4) = v * t ^ 2 + WYZZ * Wm
                        a(6, 5) = u * v ^ 2 * t + WXYYZ * Wm
                        a(6, 6) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(6, 7) = u * v * t ^ 2 + WXYZZ * Wm
                        a(6, 8) = u ^ 2 * v * t + WXXYZ * Wm
                        a(6, 9) = v ^ 3 * t + WYYYZ * Wm
                        a(6, 1) = v * t ^ 3 + WYZZZ * Wm

                        a(7, 10) = u * t + WXZ * Wm
                        a(7, 2) = u ^ 2 * t + WXXZ * Wm
                        a(7, 3) = u * v * t + WXYZ * Wm
                        a(7, 4) = u * t ^ 2 + WXZZ * Wm
                        a(7, 5) = u ^ 2 * v * t + WXXYZ * Wm
                        a(7, 6) = u * v * t ^ 2 + WXYZZ * Wm
                        a(7, 7) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(7, 8) = u ^ 3 * t + WXXXZ * Wm
                        a(7, 9) = u * v ^ 2 * t + WXYYZ * Wm
                        a(7, 1) = u * t ^ 3 + WXZZZ * Wm

                        a(8, 10) = u ^ 2 + WXX * Wm
                        a(8, 2) = u ^ 3 + WXXX * Wm
                        a(8, 3) = u ^ 2 * v + WXXY * Wm
                        a(8, 4) = u ^ 2 * t + WXXZ * Wm
                        a(8, 5) = u ^ 3 * v + WXXXY * Wm
                        a(8, 6) = u ^ 2 * v * t + WXXYZ * Wm
                        a(8, 7) = u ^ 3 * t + WXXXZ * Wm
                        a(8, 8) = u ^ 4 + WXXXX * Wm
                        a(8, 9) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(8, 1) = u ^ 2 * t ^ 2 + WXXZZ * Wm

                        a(9, 10) = v ^ 2 + WYY * Wm
                        a(9, 2) = u * v ^ 2 + WXYY * Wm
                        a(9, 3) = v ^ 3 + WYYY * Wm
                        a(9, 4) = v ^ 2 * t + WYYZ * Wm
                        a(9, 5) = u * v ^ 3 + WXYYY * Wm
                        a(9, 6) = v ^ 3 * t + WYYYZ * Wm
                        a(9, 7) = u * v ^ 2 * t + WXYYZ * Wm
                        a(9, 8) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(9, 9) = v ^ 4 + WYYYY * Wm
                        a(9, 1) = v ^ 2 * t ^ 2 + WYYZZ * Wm

                        a(10, 10) = t ^ 2 + WZZ * Wm
                        a(10, 2) = u * t ^ 2 + WXZZ * Wm
                        a(10, 3) = v * t ^ 2 + WYZZ * Wm
                        a(10, 4) = t ^ 3 + WZZZ * Wm
                        a(10, 5) = u * v * t ^ 2 + WXYZZ * Wm
                        a(10, 6) = v * t ^ 3 + WYZZZ * Wm
                        a(10, 7) = u * t ^ 3 + WXZZZ * Wm
                        a(10, 8) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(10, 9) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(10, 1) = t ^ 4 + WZZZZ * Wm


                        ' b(r) is φr at the nearest sample times Fm, plus Wm·Σw·φr·F.
                        b(1) = Fm + WF * Wm
                        b(2) = u * Fm + WXF * Wm
                        b(3) = v * Fm + WYF * Wm
                        b(4) = t * Fm + WZF * Wm
                        b(5) = u * v * Fm + WXYF * Wm
                        b(6) = v * t * Fm + WYZF * Wm
                        b(7) = u * t * Fm + WXZF * Wm
                        b(8) = u ^ 2 * Fm + WXXF * Wm
                        b(9) = v ^ 2 * Fm + WYYF * Wm
                        b(10) = t ^ 2 * Fm + WZZF * Wm

                        ' With Wm = 0, every entry here would reduce to φr·φc of the nearest
                        ' sample alone, a rank-one matrix. That is why the branch above takes Fm
                        ' instead.
                        Call Gauss()

                        ' The node value is read the same way as on the unchecked path.
                        F(i, j, k) = b(nn) / a(nn, nn)

                    End If


                Next k
            Next j
            ' Updated once per x slice. i/Nx·100 is a Double converted implicitly under Option
            ' Strict Off: i = 5 with Nx = 20 gives 25, and the last slice gives 100.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i

    End Sub

End Class
