' Resamples a gridded 3D field onto a new grid whose point counts come from the NxxT, NyyT and
' NzzT text boxes, and lets the user switch the displayed data between that result and the source
' grid. Button19 builds the new axes, calls Spline_3D, and fills each new node from 64 values read
' from F1 and the arrays Fx through Fxyz, mapped through the matrix a. The result is stored twice,
' in F for display and in F2 as a kept copy, with its range in Fmin_c and Fmax_c. Button20 then
' swaps Nx/Ny/Nz, Dx/Dy/Dz, F and the axes between the copy ending in 1 and the copy ending in 2.
' Button21 writes the point arrays to a CSV file.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The new grid's point counts, read from the text boxes in Button19.
    ''' </summary>
    Dim Nxx As Long
    Dim Nyy As Long
    Dim Nzz As Long
    ''' <summary>
    ''' Saved copy of the resampled grid's counts and steps, so Button20 can restore them after the
    ''' original grid has been shown.
    ''' </summary>
    Dim Nx2 As Long
    Dim Ny2 As Long
    Dim Nz2 As Long
    Dim Dx2 As Double
    Dim Dy2 As Double
    Dim Dz2 As Double
    ''' <summary>
    ''' Kept copy of the resampled values; F is rebuilt from it whenever Button20 switches back to
    ''' the resampled data.
    ''' </summary>
    Dim F2(,,) As Double
    ''' <summary>
    ''' Range of the resampled data, saved so Button20 can restore it to the labels.
    ''' </summary>
    Dim Fmin_c As Double
    Dim Fmax_c As Double

    Private Sub Button19_Click(sender As System.Object, e As System.EventArgs) Handles Button19.Click
        Dim L1 As Double
        Dim J1 As Long
        Dim J2 As Long
        Dim J3 As Long
        Dim L2(3, 3, 3) As Double
        Dim J4 As Long
        Dim J5 As Long
        Dim J6 As Long
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Nxx = Val(NxxT.Text)
        Nyy = Val(NyyT.Text)
        Nzz = Val(NzzT.Text)

        ' Step is span divided by intervals: 5 points over 0 to 8 give a step of 2.
        Dxx = (Xmax - Xmin) / (Val(NxxT.Text) - 1)
        Dyy = (Ymax - Ymin) / (Val(NyyT.Text) - 1)
        Dzz = (Zmax - Zmin) / (Val(NzzT.Text) - 1)

        ' The active grid settings, which Button20 later overwrites, take the new values here.
        Nx = Nxx
        Ny = Nyy
        Nz = Nzz
        Dx = Dxx
        Dy = Dyy
        Dz = Dzz

        Nx2 = Nxx
        Ny2 = Nyy
        Nz2 = Nzz
        Dx2 = Dxx
        Dy2 = Dyy
        Dz2 = Dzz

        ' Arrays are used from index 1, so index 0 of each dimension is left unused.
        ReDim X(Nx), Y(Ny), Z(Nz), F(Nx, Ny, Nz)
        ReDim F2(Nx, Ny, Nz)
        For i = 1 To Nx
            X(i) = Xmin + (i - 1) * Dx
        Next i
        For j = 1 To Ny
            Y(j) = Ymin + (j - 1) * Dy
        Next j
        For k = 1 To Nz
            Z(k) = Zmin + (k - 1) * Dz
        Next k


        Call Spline_3D()
        Form2.ProgressBar2.Visible = True
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    ' Finds the source cell below the new point, rounding up except for fractions
                    ' under 0.0001; with Dx/Dx1 = 0.5, i = 4 gives Int(2.4999) = 2 and i = 3 gives
                    ' Int(1.9999) = 1, so a point on a source node takes the cell whose upper node
                    ' it sits on.
                    ii = Int((i - 1) * (Dx / Dx1) + 0.9999)
                    jj = Int((j - 1) * (Dy / Dy1) + 0.9999)
                    kk = Int((k - 1) * (Dz / Dz1) + 0.9999)
                    ' The first point gives Int(0.9999) = 0, so it is moved to cell 1.
                    If ii = 0 Then ii = 1
                    If jj = 0 Then jj = 1
                    If kk = 0 Then kk = 1
                    ' Values at the cell's eight corners, with k changing fastest, then j, then i.
                    b(1) = F1(ii, jj, kk)
                    b(2) = F1(ii, jj, kk + 1)
                    b(3) = F1(ii, jj + 1, kk)
                    b(4) = F1(ii, jj + 1, kk + 1)
                    b(5) = F1(ii + 1, jj, kk)
                    b(6) = F1(ii + 1, jj, kk + 1)
                    b(7) = F1(ii + 1, jj + 1, kk)
                    b(8) = F1(ii + 1, jj + 1, kk + 1)
                    ' Each group of eight is scaled by the source steps its name letters refer to,
                    ' and the groups from Fx, Fy, Fz and Fxyz carry a minus sign.
                    b(9) = -Dx1 * Fx(ii, jj, kk)
                    b(10) = -Dx1 * Fx(ii, jj, kk + 1)
                    b(11) = -Dx1 * Fx(ii, jj + 1, kk)
                    b(12) = -Dx1 * Fx(ii, jj + 1, kk + 1)
                    b(13) = -Dx1 * Fx(ii + 1, jj, kk)
                    b(14) = -Dx1 * Fx(ii + 1, jj, kk + 1)
                    b(15) = -Dx1 * Fx(ii + 1, jj + 1, kk)
                    b(16) = -Dx1 * Fx(ii + 1, jj + 1, kk + 1)
                    b(17) = -Dy1 * Fy(ii, jj, kk)
                    b(18) = -Dy1 * Fy(ii, jj, kk + 1)
                    b(19) = -Dy1 * Fy(ii, jj + 1, kk)
                    b(20) = -Dy1 * Fy(ii, jj + 1, kk + 1)
                    b(21) = -Dy1 * Fy(ii + 1, jj, kk)
                    b(22) = -Dy1 * Fy(ii + 1, jj, kk + 1)
                    b(23) = -Dy1 * Fy(ii + 1, jj + 1, kk)
                    b(24) = -Dy1 * Fy(ii + 1, jj + 1, kk + 1)
                    b(25) = -Dz1 * Fz(ii, jj, kk)
                    b(26) = -Dz1 * Fz(ii, jj, kk + 1)
                    b(27) = -Dz1 * Fz(ii, jj + 1, kk)
                    b(28) = -Dz1 * Fz(ii, jj + 1, kk + 1)
                    b(29) = -Dz1 * Fz(ii + 1, jj, kk)
                    b(30) = -Dz1 * Fz(ii + 1, jj, kk + 1)
                    b(31) = -Dz1 * Fz(ii + 1, jj + 1, kk)
                    b(32) = -Dz1 * Fz(ii + 1, jj + 1, kk + 1)
                    b(33) = Dx1 * Dy1 * Fxy(ii, jj, kk)
                    b(34) = Dx1 * Dy1 * Fxy(ii, jj, kk + 1)
                    b(35) = Dx1 * Dy1 * Fxy(ii, jj + 1, kk)
                    b(36) = Dx1 * Dy1 * Fxy(ii, jj + 1, kk + 1)
                    b(37) = Dx1 * Dy1 * Fxy(ii + 1, jj, kk)
                    b(38) = Dx1 * Dy1 * Fxy(ii + 1, jj, kk + 1)
                    b(39) = Dx1 * Dy1 * Fxy(ii + 1, jj + 1, kk)
                    b(40) = Dx1 * Dy1 * Fxy(ii + 1, jj + 1, kk + 1)
                    b(41) = Dy1 * Dz1 * Fyz(ii, jj, kk)
                    b(42) = Dy1 * Dz1 * Fyz(ii, jj, kk + 1)
                    b(43) = Dy1 * Dz1 * Fyz(ii, jj + 1, kk)
                    b(44) = Dy1 * Dz1 * Fyz(ii, jj + 1, kk + 1)
                    b(45) = Dy1 * Dz1 * Fyz(ii + 1, jj, kk)
                    b(46) = Dy1 * Dz1 * Fyz(ii + 1, jj, kk + 1)
                    b(47) = Dy1 * Dz1 * Fyz(ii + 1, jj + 1, kk)
                    b(48) = Dy1 * Dz1 * Fyz(ii + 1, jj + 1, kk + 1)
                    b(49) = Dx1 * Dz1 * Fxz(ii, jj, kk)
                    b(50) = Dx1 * Dz1 * Fxz(ii, jj, kk + 1)
                    b(51) = Dx1 * Dz1 * Fxz(ii, jj + 1, kk)
                    b(52) = Dx1 * Dz1 * Fxz(ii, jj + 1, kk + 1)
                    b(53) = Dx1 * Dz1 * Fxz(ii + 1, jj, kk)
                    b(54) = Dx1 * Dz1 * Fxz(ii + 1, jj, kk + 1)
                    b(55) = Dx1 * Dz1 * Fxz(ii + 1, jj + 1, kk)
                    b(56) = Dx1 * Dz1 * Fxz(ii + 1, jj + 1, kk + 1)
                    b(57) = -Dx1 * Dy1 * Dz1 * Fxyz(ii, jj, kk)
                    b(58) = -Dx1 * Dy1 * Dz1 * Fxyz(ii, jj, kk + 1)
                    b(59) = -Dx1 * Dy1 * Dz1 * Fxyz(ii, jj + 1, kk)
                    b(60) = -Dx1 * Dy1 * Dz1 * Fxyz(ii, jj + 1, kk + 1)
                    b(61) = -Dx1 * Dy1 * Dz1 * Fxyz(ii + 1, jj, kk)
                    b(62) = -Dx1 * Dy1 * Dz1 * Fxyz(ii + 1, jj, kk + 1)
                    b(63) = -Dx1 * Dy1 * Dz1 * Fxyz(ii + 1, jj + 1, kk)
                    b(64) = -Dx1 * Dy1 * Dz1 * Fxyz(ii + 1, jj + 1, kk + 1)

                    J1 = 0
                    J2 = 0
                    J3 = 0
                    ' Each row of a gives one coefficient as a dot product with the 64-entry b
                    ' vector.
                    For J4 = 1 To 64
                        L1 = 0
                        For J5 = 1 To 64
                            L1 = L1 + b(J5) * a(J4, J5)
                        Next J5
                        L2(J1, J2, J3) = L1
                        ' J3 changes fastest, then J2, then J1, so J4 = 5 is stored in L2(0, 1,
                        ' 0).
                        J3 = J3 + 1
                        If J3 = 4 Then J2 = J2 + 1 : J3 = 0
                        If J2 = 4 Then J1 = J1 + 1 : J2 = 0
                Next J4

                    Dim L5 As Double
                    L5 = 0
                    For J4 = 0 To 3
                        For J5 = 0 To 3
                            For J6 = 0 To 3
                                ' Sums the tricubic polynomial, with each offset measured back
                                ' from the upper cell node (ii + 1, jj + 1, kk + 1) and divided by
                                ' the source step.
                                L5 = L5 + L2(J4, J5, J6) * ((X1(ii + 1) - X(i)) / Dx1) ^ J4 * ((Y1(jj + 1) - Y(j)) / Dy1) ^ J5 * ((Z1(kk + 1) - Z(k)) / Dz1) ^ J6
                            Next J6
                        Next J5
                    Next J4
                    F(i, j, k) = L5
                    F2(i, j, k) = L5
                Next k
            Next j
            ' The progress bar reaches 100 when the last i slice is done.
            Form2.ProgressBar2.Value = i / Nx * 100
        Next i

        ' The range scan starts from the first node so that it works for any sign of the data.
        Fmin = F(1, 1, 1)
        Fmax = F(1, 1, 1)

        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    If Fmin > F(i, j, k) Then Fmin = F(i, j, k)
                    If Fmax < F(i, j, k) Then Fmax = F(i, j, k)
                Next k
            Next j
        Next i

        Fmin2L.Text = Fmin
        Fmax2L.Text = Fmax
        Fmin_c = Fmin
        Fmax_c = Fmax

        Form2.Visible = False
        Form2.ProgressBar1.Visible = False
        Form2.ProgressBar2.Visible = False

        ' Resampling runs once; after that, only switching between the two data sets is offered.
        Button19.Enabled = False
        Button20.Enabled = True

    End Sub

    Private Sub Button20_Click(sender As System.Object, e As System.EventArgs) Handles Button20.Click
        ' The button caption records which data set is shown, and each branch sets the other
        ' caption so the next click goes the other way.
        If Button20.Text = "オリジナルに戻す" Then
            Nx = Nx1
            Ny = Ny1
            Nz = Nz1
            Dx = Dx1
            Dy = Dy1
            Dz = Dz1
            Fmin = Fmin_o
            Fmax = Fmax_o
            Fmin2L.Text = Fmin
            Fmax2L.Text = Fmax

            ' F is sized and copied from F1 rather than assigned, so F1 and F2 keep their values
            ' for later switches.
            ReDim F(Nx, Ny, Nz)

            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        F(i, j, k) = F1(i, j, k)
                    Next k
                Next j
            Next i

            Button20.Text = "変更後のデータへ"
        ElseIf Button20.Text = "変更後のデータへ" Then
            Nx = Nx2
            Ny = Ny2
            Nz = Nz2
            Dx = Dx2
            Dy = Dy2
            Dz = Dz2
            Fmin = Fmin_c
            Fmax = Fmax_c
            Fmin2L.Text = Fmin
            Fmax2L.Text = Fmax
            ReDim F(Nx, Ny, Nz)

            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        F(i, j, k) = F2(i, j, k)
                    Next k
                Next j
            Next i
            Button20.Text = "オリジナルに戻す"
        End If

        ' The axes are rebuilt from the restored counts and steps, so X, Y and Z match whichever
        ' grid F now holds.
        ReDim X(Nx), Y(Ny), Z(Nz)
        For i = 1 To Nx
            X(i) = Xmin + (i - 1) * Dx
        Next i
        For j = 1 To Ny
            Y(j) = Ymin + (j - 1) * Dy
        Next j
        For k = 1 To Nz
            Z(k) = Zmin + (k - 1) * Dz
        Next k

    End Sub

    Private Sub Button21_Click(sender As System.Object, e As System.EventArgs) Handles Button21.Click

        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "CSV（カンマ区切り）(*.csv)|*.csv"
        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

            ' File number 9 must be closed again with FileClose below.
            FileOpen(9, SaveFileDialog1.FileName, OpenMode.Output)

            For i = 1 To idmax
                ' Only points whose Fpp is nonzero are written, one line each with the index,
                ' coordinates, Fp and Fpp.
                If Not Fpp(i) = 0 Then
                    PrintLine(9, (i & "," & Xp(i) & "," & Yp(i) & "," & Zp(i) & "," & Fp(i) & "," & Fpp(i)))
                End If
            Next i

            FileClose(9)

        End If
    End Sub

End Class
