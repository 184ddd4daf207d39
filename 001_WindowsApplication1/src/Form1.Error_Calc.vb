' Estimates how well a tricubic interpolant fits scattered samples and reports the result on the
' form. Error_Calc first runs Spline_3D, then derives second-derivative grids Fxx, Fyy and Fzz
' from Fx, Fy and Fz by solving a tridiagonal spline system along each axis with PARPQ. Next it
' evaluates the tricubic patch at every in-range point (Xp, Yp, Zp) and accumulates absolute and
' relative errors against Fp. Finally it forms trapezoid-weighted integrals of squared first and
' second derivatives. PARPQ works through the shared fields nn, AAS, AB, AMU, ALM and SM, and it
' overwrites the shared counters m and n.
Option Explicit On
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Predicted value for each sample point, indexed 1..idmax like Fp.
    ''' </summary>
    Dim Fpp() As Double
    ''' <summary>
    ''' Absolute error |Fpp - Fp| per sample point; a point outside the grid keeps the zero left by
    ''' ReDim.
    ''' </summary>
    Dim Fsa() As Double
    Dim Dxx, Dyy, Dzz As Double
    Dim Fxx(,,) As Double, Fyy(,,) As Double, Fzz(,,) As Double
    ''' <summary>
    ''' Work arrays for PARPQ: AB is the diagonal, AMU the upper band, ALM the lower band, AAS the
    ''' elimination factors, and SM holds the right-hand side, which becomes the solution.
    ''' </summary>
    Dim AAS(), AB(), AMU(), ALM() As Double, AMU1, ALMN As Double, SM() As Double
    Dim Fx(,,), Fy(,,), Fz(,,) As Double
    Dim Fxy(,,), Fyz(,,), Fxz(,,), Fxyz(,,) As Double

    '########################LocalFunction########################

    Private Sub Error_Calc()
        Dim p, gosa, soutai, fh, f, e, cf(,,) As Double
        Dim cnt, r, s, t, u, v, w As Long
        Dim al, be, ga, gb, gc As Double
        ' Holds the 64 patch coefficients with indices 0..3 for the powers of the x, y and z local
        ' coordinates.
        ReDim cf(3, 3, 3)
        ReDim Fpp(idmax), Fsa(idmax)
        Form2.Visible = True '再表示
        Form2.ProgressBar1.Visible = True '進捗度プログレスバーの表示

        Spline_3D()
        ReDim Fxx(Nx1, Ny1, Nz1), Fyy(Nx1, Ny1, Nz1), Fzz(Nx1, Ny1, Nz1)
        nn = Nx1
        ReDim AAS(nn), AB(nn), SM(nn), AMU(nn), ALM(nn)
        ' With AMU1 = ALMN = 2 each end row reads 2*s1 + 2*s2 = 4*(difference)/h, so the two end
        ' slopes average the one-sided slope.
        AMU1 = 2.0#
        ALMN = 2.0
        For k = 1 To Nz1
            For j = 1 To Ny1
                ' Example with Fx = 1, 3, 5 and Dx1 = 1: SM becomes 8, 6, 8, and PARPQ returns 2,
                ' 2, 2, the exact constant slope of linear data.
                SM(1) = 4 * (Fx(2, j, k) - Fx(1, j, k)) / Dx1
                SM(nn) = 4 * (Fx(nn, j, k) - Fx(nn - 1, j, k)) / Dx1
                For i = 2 To nn - 1
                    SM(i) = 0.5# * 3 / Dx1 * (Fx(i + 1, j, k) - Fx(i - 1, j, k))
                Next i
                PARPQ()
                For i = 1 To nn
                    Fxx(i, j, k) = SM(i)
                Next i
            Next j
            Form2.ProgressBar1.Value = k / Nz1 * 100 '進捗度プログレスバー
        Next k

        nn = Ny1
        ReDim AAS(nn), AB(nn), SM(nn), AMU(nn), ALM(nn)
        AMU1 = 2.0#
        ALMN = 2.0
        For k = 1 To Nz1
            For i = 1 To Nx1
                SM(1) = 4 * (Fy(i, 2, k) - Fy(i, 1, k)) / Dy1
                SM(nn) = 4 * (Fy(i, nn, k) - Fy(i, nn - 1, k)) / Dy1
                For j = 2 To nn - 1
                    SM(j) = 0.5# * 3 / Dy1 * (Fy(i, j + 1, k) - Fy(i, j - 1, k))
                Next j
                PARPQ()
                For j = 1 To nn
                    Fyy(i, j, k) = SM(j)
                Next j
            Next i
            Form2.ProgressBar1.Value = k / Nz1 * 100 '進捗度プログレスバー
        Next k

        nn = Nz1
        ReDim AAS(nn), AB(nn), SM(nn), AMU(nn), ALM(nn)
        AMU1 = 2.0#
        ALMN = 2.0
        For i = 1 To Nx1
            For j = 1 To Ny1
                SM(1) = 4 * (Fz(i, j, 2) - Fz(i, j, 1)) / Dz1
                SM(nn) = 4 * (Fz(i, j, nn) - Fz(i, j, nn - 1)) / Dz1
                For k = 2 To nn - 1
                    SM(k) = 0.5# * 3 / Dz1 * (Fz(i, j, k + 1) - Fz(i, j, k - 1))
                Next k
                PARPQ()
                For k = 1 To nn
                    Fzz(i, j, k) = SM(k)
                Next k
            Next j
            Form2.ProgressBar1.Value = i / Nx1 * 100 '進捗度プログレスバー
        Next i
        '########################誤差########################

        gosa = 0.0#
        soutai = 0.0#
        m = 0
        cnt = 0
        f = -1.0#
        e = 0.0#
        For n = 1 To idmax

            ' A point outside the grid box is skipped: it is not counted, and its Fpp and Fsa stay
            ' zero.
            If Xp(n) < X(1) Or X(Nx) < Xp(n) Or Yp(n) < Y(1) Or Y(Ny) < Yp(n) Or Zp(n) < Z(1) Or Z(Nz) < Zp(n) Then
                GoTo sonomae

            End If
            ' The search is inclusive at both ends and stops at the first match, so a point lying
            ' on an interior node falls in the lower cell; ii never exceeds Nx-1, so ii+1 stays in
            ' range.
            For i = 1 To Nx - 1
                If X(i) <= Xp(n) And Xp(n) <= X(i + 1) Then
                    ii = i
                    Exit For
                End If
            Next i
            For j = 1 To Ny - 1
                If Y(j) <= Yp(n) And Yp(n) <= Y(j + 1) Then
                    jj = j
                    Exit For
                End If
            Next j
            For k = 1 To Nz - 1
                If Z(k) <= Zp(n) And Zp(n) <= Z(k + 1) Then
                    kk = k
                    Exit For
                End If
            Next k
            ' The eight corners are ordered with the x offset as the high bit, then y, then z, and
            ' every derivative block below repeats that order.
            b(1) = F1(ii, jj, kk)
            b(2) = F1(ii, jj, kk + 1)
            b(3) = F1(ii, jj + 1, kk)
            b(4) = F1(ii, jj + 1, kk + 1)
            b(5) = F1(ii + 1, jj, kk)
            b(6) = F1(ii + 1, jj, kk + 1)
            b(7) = F1(ii + 1, jj + 1, kk)
            b(8) = F1(ii + 1, jj + 1, kk + 1)
            ' The local coordinate shrinks as x grows and is scaled by Dx1, so d/dt = -Dx1 * d/dx,
            ' which explains the negative sign.
            b(9) = -(Dx1) * Fx(ii, jj, kk)
            b(10) = -(Dx1) * Fx(ii, jj, kk + 1)
            b(11) = -(Dx1) * Fx(ii, jj + 1, kk)
            b(12) = -(Dx1) * Fx(ii, jj + 1, kk + 1)
            b(13) = -(Dx1) * Fx(ii + 1, jj, kk)
            b(14) = -(Dx1) * Fx(ii + 1, jj, kk + 1)
            b(15) = -(Dx1) * Fx(ii + 1, jj + 1, kk)
            b(16) = -(Dx1) * Fx(ii + 1, jj + 1, kk + 1)
            b(17) = -(Dy1) * Fy(ii, jj, kk)
            b(18) = -(Dy1) * Fy(ii, jj, kk + 1)
            b(19) = -(Dy1) * Fy(ii, jj + 1, kk)
            b(20) = -(Dy1) * Fy(ii, jj + 1, kk + 1)
            b(21) = -(Dy1) * Fy(ii + 1, jj, kk)
            b(22) = -(Dy1) * Fy(ii + 1, jj, kk + 1)
            b(23) = -(Dy1) * Fy(ii + 1, jj + 1, kk)
            b(24) = -(Dy1) * Fy(ii + 1, jj + 1, kk + 1)
            b(25) = -(Dz1) * Fz(ii, jj, kk)
            b(26) = -(Dz1) * Fz(ii, jj, kk + 1)
            b(27) = -(Dz1) * Fz(ii, jj + 1, kk)
            b(28) = -(Dz1) * Fz(ii, jj + 1, kk + 1)
            b(29) = -(Dz1) * Fz(ii + 1, jj, kk)
            b(30) = -(Dz1) * Fz(ii + 1, jj, kk + 1)
            b(31) = -(Dz1) * Fz(ii + 1, jj + 1, kk)
            b(32) = -(Dz1) * Fz(ii + 1, jj + 1, kk + 1)
            ' The two sign flips cancel for mixed second derivatives, and the triple product below
            ' keeps one negative.
            b(33) = (Dx1 * Dy1) * Fxy(ii, jj, kk)
            b(34) = (Dx1 * Dy1) * Fxy(ii, jj, kk + 1)
            b(35) = (Dx1 * Dy1) * Fxy(ii, jj + 1, kk)
            b(36) = (Dx1 * Dy1) * Fxy(ii, jj + 1, kk + 1)
            b(37) = (Dx1 * Dy1) * Fxy(ii + 1, jj, kk)
            b(38) = (Dx1 * Dy1) * Fxy(ii + 1, jj, kk + 1)
            b(39) = (Dx1 * Dy1) * Fxy(ii + 1, jj + 1, kk)
            b(40) = (Dx1 * Dy1) * Fxy(ii + 1, jj + 1, kk + 1)
            b(41) = (Dy1 * Dz1) * Fyz(ii, jj, kk)
            b(42) = (Dy1 * Dz1) * Fyz(ii, jj, kk + 1)
            b(43) = (Dy1 * Dz1) * Fyz(ii, jj + 1, kk)
            b(44) = (Dy1 * Dz1) * Fyz(ii, jj + 1, kk + 1)
            b(45) = (Dy1 * Dz1) * Fyz(ii + 1, jj, kk)
            b(46) = (Dy1 * Dz1) * Fyz(ii + 1, jj, kk + 1)
            b(47) = (Dy1 * Dz1) * Fyz(ii + 1, jj + 1, kk)
            b(48) = (Dy1 * Dz1) * Fyz(ii + 1, jj + 1, kk + 1)
            b(49) = (Dx1 * Dz1) * Fxz(ii, jj, kk)
            b(50) = (Dx1 * Dz1) * Fxz(ii, jj, kk + 1)
            b(51) = (Dx1 * Dz1) * Fxz(ii, jj + 1, kk)
            b(52) = (Dx1 * Dz1) * Fxz(ii, jj + 1, kk + 1)
            b(53) = (Dx1 * Dz1) * Fxz(ii + 1, jj, kk)
            b(54) = (Dx1 * Dz1) * Fxz(ii + 1, jj, kk + 1)
            b(55) = (Dx1 * Dz1) * Fxz(ii + 1, jj + 1, kk)
            b(56) = (Dx1 * Dz1) * Fxz(ii + 1, jj + 1, kk + 1)
            b(57) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii, jj, kk)
            b(58) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii, jj, kk + 1)
            b(59) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii, jj + 1, kk)
            b(60) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii, jj + 1, kk + 1)
            b(61) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii + 1, jj, kk)
            b(62) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii + 1, jj, kk + 1)
            b(63) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii + 1, jj + 1, kk)
            b(64) = -(Dx1 * Dy1 * Dz1) * Fxyz(ii + 1, jj + 1, kk + 1)
            u = 0
            v = 0
            w = 0
            ' Each row of a times b yields one coefficient; r-1 = 16u + 4v + w, so for example r =
            ' 6 fills cf(0, 1, 1).
            For r = 1 To 64
                p = 0
                For s = 1 To 64
                    p += b(s) * a(r, s)
                Next s
                cf(u, v, w) = p
                w += 1
                If w = 4 Then
                    v += 1
                    w = 0
                End If
                If v = 4 Then
                    u += 1
                    v = 0
                End If
            Next r

            '#########################################################

            fh = 0
            For r = 0 To 3
                For s = 0 To 3
                    For t = 0 To 3

                        ' Sums the tricubic polynomial in the three local coordinates, each
                        ' measured from node ii+1, jj+1 or kk+1 and divided by the cell step.
                        fh += cf(r, s, t) * ((X1(ii + 1) - Xp(n)) / Dx1) ^ r * ((Y1(jj + 1) - Yp(n)) / Dy1) ^ s * ((Z1(kk + 1) - Zp(n)) / Dz1) ^ t 'Xp(j),Yp(j),Zpでのzハット計算

                    Next t
                Next s
            Next r

            Fpp(n) = fh

            Fsa(n) = Math.Abs(Fpp(n) - Fp(n))
            ' When the reference value is zero, the absolute error is added instead, which avoids
            ' dividing by zero.
            If Fp(n) = 0 Then
                soutai += Math.Abs(Fpp(n) - Fp(n))
            Else
                soutai += Math.Abs((Fpp(n) - Fp(n)) / Fp(n))
            End If

            ' f starts at -1 as a marker and takes the first error seen; if no point is in range
            ' it stays -1 and is shown as the minimum.
            If f = -1 Then

                f = Fsa(n)
            End If
            If e < Fsa(n) Then e = Fsa(n)
            If f > Fsa(n) Then f = Fsa(n)
            cnt += 1
            ' m counts exact matches and cnt counts every evaluated point, so cnt - m is the
            ' number of points with nonzero error.
            If Fsa(n) = 0 Then
                m += 1
            Else
                gosa += Math.Abs(Fpp(n) - Fp(n)) 'データ点での誤差
            End If
' Skipped points jump here, so the progress bar still advances.
sonomae:
            Form2.ProgressBar1.Value = n / idmax * 100 '進捗度プログレスバー
        Next n

        '########################相対誤差########################
        al = 0.0#
        be = 0.0#
        For i = 1 To Nx1
            For j = 1 To Ny1
                For k = 1 To Nz1

                    ' Trapezoid weights: each boundary index gets 0.5, so a corner node weighs
                    ' 0.125, an edge node 0.25, a face node 0.5 and an interior node 1.
                    If i = 1 Or i = Nx1 Then
                        ga = 0.5
                    ElseIf 1 < i And i < Nx1 Then
                        ga = 1.0#
                    End If

                    If j = 1 Or j = Ny1 Then
                        gb = 0.5
                    ElseIf 1 < j And j < Ny1 Then
                        gb = 1.0#
                    End If
                    If k = 1 Or k = Nz1 Then
                        gc = 0.5
                    ElseIf 1 < k And k < Nz1 Then
                        gc = 1.0#
                    End If

                    ' al integrates the squared gradient and be the squared second derivatives
                    ' over the grid, each term scaled by the cell volume.
                    al = al + ga * gb * gc * (Fx(i, j, k) ^ 2.0 + Fy(i, j, k) ^ 2.0 + Fz(i, j, k) ^ 2.0) * Dx1 * Dy1 * Dz1
                    be = be + ga * gb * gc * (Fxx(i, j, k) ^ 2.0 + Fyy(i, j, k) ^ 2.0 + Fzz(i, j, k) ^ 2.0 + (Fxy(i, j, k) ^ 2.0 + Fyz(i, j, k) ^ 2.0 + Fxz(i, j, k) ^ 2.0)) * Dx1 * Dy1 * Dz1

                Next k
            Next j
            Form2.ProgressBar1.Value = i / Nx1 * 100 '進捗度プログレスバー
        Next i

        Form2.Visible = False
        Form2.ProgressBar1.Visible = False

        '########################表示########################
        If cnt = 0 Then
            allgosa.Text = 0
            SoutaiT.Text = "±" & 0
        Else
            allgosa.Text = "±" & gosa
            SoutaiT.Text = "±" & soutai
        End If
        NpL.Text = cnt - m
        NaL.Text = Val(DataL.Text)
        N0L.Text = m
        ErrorMaxL.Text = e
        ErrorMinL.Text = f
        J1L.Text = al
        J2L.Text = be
    End Sub

    '########################EventHandler########################

    Private Sub avelgosa_Click(sender As Object, e As EventArgs) Handles SoutaiT.Click

    End Sub

    ''' <summary>
    ''' Each edit of the three count boxes recomputes the spacing labels and the button state.
    ''' </summary>
    Private Sub NxxT_TextChanged(sender As Object, e As EventArgs) Handles NxxT.TextChanged
        TextOK2()
    End Sub

    Private Sub NyyT_TextChanged(sender As Object, e As EventArgs) Handles NyyT.TextChanged
        TextOK2()
    End Sub

    Private Sub NzzT_TextChanged(sender As Object, e As EventArgs) Handles NzzT.TextChanged
        TextOK2()
    End Sub
    '########################SubProcedure########################

    Private Sub TextOK2()
        ' Spacing is range/(count-1); for example, a range of 0 to 10 with 6 nodes gives 2. A
        ' count of 1 or less, or text that Val reads as 0, shows the placeholder label instead.
        If Val(NxxT.Text) > 1 Then
            DxxL.Text = (Xmax - Xmin) / (Val(NxxT.Text) - 1)
        Else
            DxxL.Text = "Dxx"
        End If
        If Val(NyyT.Text) > 1 Then
            DyyL.Text = (Ymax - Ymin) / (Val(NyyT.Text) - 1)
        Else
            DyyL.Text = "Dyy"
        End If
        If Val(NzzT.Text) > 1 Then
            DzzL.Text = (Zmax - Zmin) / (Val(NzzT.Text) - 1)
        Else
            DzzL.Text = "Dzz"
        End If
        ' The button is disabled only when a box is empty; non-numeric text still enables it.
        If NxxT.Text = "" Or NyyT.Text = "" Or NzzT.Text = "" Then
            Button19.Enabled = False
        Else
            Button19.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Solves the tridiagonal system (ALM below, 2 on the diagonal, AMU above) with SM as the
    ''' right-hand side by the Thomas algorithm, leaving the solution in SM; it uses the class-level
    ''' m and n as loop counters, so callers must not rely on them across the call.
    ''' </summary>
    Private Sub PARPQ()
        ' With two nodes both end rows are the same equation, so the equal-slope solution is taken.
        If nn = 2 Then
            SM(1) = SM(1) / (2.0# + AMU1)
            SM(2) = SM(1)
            Exit Sub
        End If
        AB(1) = 2.0#
        AMU(1) = AMU1
        ALM(nn) = ALMN

        For m = 2 To nn - 1
            ALM(m) = 0.5#
            AMU(m) = 1.0# - ALM(m)
        Next m
        ' Forward elimination: each AB(m) is the pivot after the row above has been subtracted,
        ' scaled by AAS(m).
        For m = 2 To nn
            AAS(m) = ALM(m) / AB(m - 1)

            AB(m) = 2.0# - AAS(m) * AMU(m - 1)
        Next m
        For m = 2 To nn
            SM(m) = SM(m) - AAS(m) * SM(m - 1)

        Next m
        ' Back substitution starts from the last row, and n runs from nn-1 down to 1.
        SM(nn) = SM(nn) / AB(nn)

        For m = 1 To nn - 1
            n = nn - 1 - m + 1
            SM(n) = (SM(n) - AMU(n) * SM(n + 1)) / AB(n)
        Next m

    End Sub


End Class
