' Builds 2-D slices of a 3-D gridded value F and turns them into colour classes and contour
' segments for the form. YOP_Calc and ZOP_Calc each find the two grid layers that bracket the cut
' position typed in DanmenT and linearly interpolate F onto that plane into the shared array Q.
' When DEMCk is checked they also clip Q against the ground surface F2D, and unless DanmenCk is
' checked they bin Q into colour classes in CLF. Calc_ContourX walks a Q grid whose indexes run
' along Y and Z, tests each cell against evenly spaced levels, and appends segment endpoints to
' PxL, PyL and PzL, leaving the last index in the Umax field. The value 9.0E+150 marks missing
' data throughout and passes into any result that touches it, and Form2's progress bar tracks the
' outer loops.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index of the last contour point Calc_ContourX stored in PxL, PyL and PzL, or -1 when it
    ''' stored none. Points are written in consecutive pairs, each pair being the two ends of one
    ''' segment.
    ''' </summary>
    Dim Umax As Long
    ''' <summary>
    ''' Spacing between contour levels, read from IntervalT at the start of Calc_ContourX.
    ''' </summary>
    Dim CoDz As Double

    ''' <summary>
    ''' Cuts F at the Y position in DanmenT and fills Q(i, k) over X index i and Z index k. It also
    ''' sets iso to the upper bracketing layer j2.
    ''' </summary>
    Private Sub YOP_Calc()
        Dim j1 As Long, j2 As Long
        Dim Temp As Double

        ' Holds, for each X index, the ground height interpolated onto the cut line. It is only
        ' filled when DEMCk is checked.
        ReDim Z2D(Nx)

        ReDim Q(Nx, Nz), CLF(Nx, Nz)
        ' Finds the Y interval that contains the cut value. Setting j to Ny - 1 makes Next end the
        ' loop after the first match, so a value exactly on a boundary takes the lower interval.
        ' If no interval contains the value, j1 and j2 keep their initial 0.
        For j = 1 To Ny - 1
            If Ymin + Dy * (j - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Ymin + Dy * j Then
                j1 = j
                j2 = j + 1
                j = Ny - 1
            End If
        Next
        iso = j2
        For i = 1 To Nx
            If DEMCk.Checked = True Then
                ' Temp carries the value at the ground surface upward through the column, and it
                ' starts as missing for each X position.
                Temp = 9.0E+150
                Z2D(i) = (F2D(i, j2) - F2D(i, j1)) * (Val(DanmenT.Text) - Y(j1)) / (Y(j2) - Y(j1)) + F2D(i, j1)
            End If
            For k = 1 To Nz
                ' A missing value at either bracketing layer makes the interpolated point missing.
                If F(i, j1, k) = 9.0E+150 Or F(i, j2, k) = 9.0E+150 Then
                    Q(i, k) = 9.0E+150
                Else
                    ' Linear interpolation between layers j1 and j2. For example, Y(j1)=10,
                    ' Y(j2)=20, F values 4 and 8 and a cut at 12.5 give (4-8)*2.5/(-10)+4 = 5.
                    Q(i, k) = (F(i, j1, k) - F(i, j2, k)) * (Val(DanmenT.Text) - Y(j1)) / (Y(j1) - Y(j2)) + F(i, j1, k)
                    If DEMCk.Checked = True Then
                        ' Nodes above the ground are replaced. The first node above ground gets
                        ' the value interpolated at the ground height from itself and the node
                        ' below, and higher nodes reuse that value through Temp. If the ground
                        ' lies below the lowest node, the whole column stays missing.
                        If Z2D(i) < Z(k) Then
                            If k = 1 Then
                                Q(i, k) = 9.0E+150
                                Temp = 9.0E+150
                                GoTo skip
                            ElseIf Z(k - 1) <= Z2D(i) And Z2D(i) <= Z(k) Then
                                ' Interpolates at the ground height. For example, Z(k-1)=0,
                                ' Z(k)=10, Q values 2 and 6 and ground at 5 give (6-2)*(5-10)/10+6
                                ' = 4.
                                Q(i, k) = (Q(i, k) - Q(i, k - 1)) * (Z2D(i) - Z(k)) / (Z(k) - Z(k - 1)) + Q(i, k)
                                Temp = Q(i, k)
                            End If
skip:
                            ' Every node above ground ends here, including through the k = 1 jump,
                            ' so it takes the carried ground value or the missing marker.
                            Q(i, k) = Temp
                        End If
                    End If
                End If
            Next
        Next

        If DanmenCk.Checked = False Then
            ' For example, Sta=0, Ed=10 and ColorNo=5 give CoDf=2. Q=5.3 falls in band 3 (4 to 6),
            ' Q=9 is at or above 8 and gets band 5, Q=-1 gets band 1, and a missing value gets 0.
            CoDf = (Ed - Sta) / ColorNo
            For i = 1 To Nx
                For k = 1 To Nz
                    If Q(i, k) = 9.0E+150 Then
                        CLF(i, k) = 0
                    ElseIf Q(i, k) < Sta Then
                        CLF(i, k) = 1
                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, k) Then
                        CLF(i, k) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            ' Bands are half-open, so a value lying exactly on a boundary goes to
                            ' the upper band.
                            If Sta + CoDf * (n - 1) <= Q(i, k) And Q(i, k) < Sta + CoDf * n Then CLF(i, k) = n
                        Next
                    End If
                Next
                ' Progress is the percentage of X columns done.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works like YOP_Calc but for a horizontal cut at the Z value in DanmenT. It fills Q(i, j)
    ''' over the X and Y indexes and sets iso to k2.
    ''' </summary>
    Private Sub ZOP_Calc()
        Dim k1 As Long, k2 As Long

        ReDim Q(Nx, Ny), CLF(Nx, Ny)
        ' The first matching Z interval wins, so a value on a boundary takes the lower interval.
        For k = 1 To Nz - 1
            If Zmin + Dz * (k - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Zmin + Dz * k Then
                k1 = k
                k2 = k + 1
                k = Nz - 1
            End If
        Next
        iso = k2
        For i = 1 To Nx
            For j = 1 To Ny
                If F(i, j, k2) = 9.0E+150 Or F(i, j, k1) = 9.0E+150 Then
                    Q(i, j) = 9.0E+150
                Else
                    ' Same linear form as in YOP_Calc, but between layers k1 and k2.
                    Q(i, j) = (F(i, j, k1) - F(i, j, k2)) * (Val(DanmenT.Text) - Z(k1)) / (Z(k1) - Z(k2)) + F(i, j, k1)
                End If
            Next

        Next
        If DEMCk.Checked = True Then
            For i = 1 To Nx
                For j = 1 To Ny
                    ' Ground above the plane keeps the plane value. This lowers the shared F2D to
                    ' the plane for the drawing; Danmen restores it from F2D2 before the next cut.
                    If Val(DanmenT.Text) < F2D(i, j) Then
                        F2D(i, j) = Val(DanmenT.Text)
                    ElseIf Val(DanmenT.Text) >= F2D(i, j) Then
                        ' Ground below the bottom of the grid leaves no layer to sample, so the
                        ' point is missing.
                        If Zmin > F2D(i, j) Then
                            Q(i, j) = 9.0E+150
                        Else
                            ' Finds the layer interval that holds the ground height and stores in
                            ' Q the value interpolated at the ground. For example, Z(k)=0,
                            ' Z(k+1)=10, F values 2 and 6 and ground at 5 give 4*(-5)/10+6 = 4.
                            ' GoTo skip ends the search at the first usable interval.
                            For k = 1 To Nz
                                If Zmin + Dz * (k - 1) <= F2D(i, j) And F2D(i, j) <= Zmin + Dz * k Then
                                    If F(i, j, k + 1) = 9.0E+150 Or F(i, j, k) = 9.0E+150 Then
                                        Q(i, j) = 9.0E+150
                                    Else
                                        Q(i, j) = (F(i, j, k + 1) - F(i, j, k)) * (F2D(i, j) - Z(k + 1)) / (Z(k + 1) - Z(k)) + F(i, j, k + 1)
                                        GoTo skip
                                    End If
                                End If
                            Next
                        End If
                    End If
skip:
                Next
            Next
        End If

        If DanmenCk.Checked = False Then
            CoDf = (Ed - Sta) / ColorNo
            For i = 1 To Nx
                For j = 1 To Ny
                    If Q(i, j) = 9.0E+150 Then
                        CLF(i, j) = 0
                    ElseIf Q(i, j) < Sta Then
                        CLF(i, j) = 1
                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, j) Then
                        CLF(i, j) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Sta + CoDf * (n - 1) <= Q(i, j) And Q(i, j) < Sta + CoDf * n Then CLF(i, j) = n
                        Next
                    End If
                Next
                ' Progress is the percentage of X columns done.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next
        End If
    End Sub

    ''' <summary>
    ''' Contours the Q grid on the Y-Z plane one cell at a time, using the case tests that follow
    ''' for each level. Every case writes its points in pairs, so Umax advances by 2 or 4 for each
    ''' level that crosses a cell.
    ''' </summary>
    Private Sub Calc_ContourX()
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Dim minQ As Double, maxQ As Double
        Dim EndV As Double
        Dim Ptg As Long, ContourZ As Long
        Dim pq1 As Long, pq2 As Long, pq As Long
        Dim tx1 As Double, tx2 As Double, ty1 As Double, ty2 As Double
        Dim A As Long, B As Long
        Dim Sta As Double
        Dim Umax As Long

        ' Sta here is local and hides any form-level Sta used by the banding routines. Levels are
        ' Sta + CoDz*(Ptg-1) for Ptg from 1 to ContourZ, so Sta=10, CoDz=5 and FaceNT=4 give 10,
        ' 15, 20 and 25.
        Sta = Val(StartT.Text)
        EndV = Val(EndL.Text)
        Umax = 0
        CoDz = Val(IntervalT.Text)

        ContourZ = Val(FaceNT.Text)
        For i = 1 To Ny - 1
            For j = 1 To Nz - 1
                ' With DEMCk checked, a cell is skipped for every level unless the ground at both
                ' of its Y nodes is at or above its top Z(j+1).
                If DEMCk.Checked = True Then If Z2D(i) < Z(j + 1) Or Z2D(i + 1) < Z(j + 1) Then GoTo skip5
                For Ptg = 1 To ContourZ
                    nn = 0
                    ' Any missing corner sets nn to 100, which drops the cell for this level.
                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100
                    If nn = 0 Then
                        minQ = Q(i, j)
                        maxQ = Q(i, j)
                        If minQ > Q(i + 1, j) Then minQ = Q(i + 1, j)
                        If minQ > Q(i, j + 1) Then minQ = Q(i, j + 1)
                        If minQ > Q(i + 1, j + 1) Then minQ = Q(i + 1, j + 1)
                        If maxQ < Q(i + 1, j) Then maxQ = Q(i + 1, j)
                        If maxQ < Q(i, j + 1) Then maxQ = Q(i, j + 1)
                        If maxQ < Q(i + 1, j + 1) Then maxQ = Q(i + 1, j + 1)

                        ' Only a level within the cell's corner range can cross the cell.
                        If minQ <= Sta + CoDz * (Ptg - 1) And Sta + CoDz * (Ptg - 1) <= maxQ Then
                            ' A flat cell yields nothing. An edge whose two corners both equal the
                            ' level is emitted whole as one segment, checked in the order bottom,
                            ' left, top, right.
                            If Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then

                            ElseIf Q(i, j) - Q(i + 1, j) = 0 And Q(i, j) - (Sta + CoDz * (Ptg - 1)) = 0 Then
                                PxL(Umax) = Y(i)
                                PyL(Umax) = Z(j)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                                PxL(Umax) = Y(i + 1)
                                PyL(Umax) = Z(j)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                            ElseIf Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - (Sta + CoDz * (Ptg - 1)) = 0 Then
                                PxL(Umax) = Y(i)
                                PyL(Umax) = Z(j)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                                PxL(Umax) = Y(i)
                                PyL(Umax) = Z(j + 1)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1

                            ElseIf Q(i, j + 1) - Q(i + 1, j + 1) = 0 And Q(i, j + 1) - (Sta + CoDz * (Ptg - 1)) = 0 Then
                                PxL(Umax) = Y(i)
                                PyL(Umax) = Z(j + 1)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                                PxL(Umax) = Y(i + 1)
                                PyL(Umax) = Z(j + 1)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                            ElseIf Q(i + 1, j) - Q(i + 1, j + 1) = 0 And Q(i + 1, j) - (Sta + CoDz * (Ptg - 1)) = 0 Then
                                PxL(Umax) = Y(i + 1)
                                PyL(Umax) = Z(j)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                                PxL(Umax) = Y(i + 1)
                                PyL(Umax) = Z(j + 1)
                                PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                Umax = Umax + 1
                            Else
                                ' Crossing points are tx1 on the bottom edge, ty1 on the left, tx2
                                ' on the top and ty2 on the right. An edge with equal ends gets a
                                ' coordinate one below Ymin or Zmin, so its range test fails for
                                ' coordinates at or above those minimums.
                                If Q(i + 1, j) - Q(i, j) = 0 Then
                                    tx1 = Ymin - 1
                                Else
                                    tx1 = (Y(i + 1) - Y(i)) * (Sta + CoDz * (Ptg - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + Y(i)
                                End If

                                If Q(i, j + 1) - Q(i, j) = 0 Then
                                    ty1 = Zmin - 1
                                Else
                                    ty1 = (Z(j + 1) - Z(j)) * (Sta + CoDz * (Ptg - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Z(j)
                                End If

                                If Q(i + 1, j + 1) - Q(i, j + 1) = 0 Then
                                    tx2 = Ymin - 1
                                Else
                                    tx2 = (Y(i + 1) - Y(i)) * (Sta + CoDz * (Ptg - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + Y(i)
                                End If

                                If Q(i + 1, j + 1) - Q(i + 1, j) = 0 Then
                                    ty2 = Zmin - 1
                                Else
                                    ty2 = (Z(j + 1) - Z(j)) * (Sta + CoDz * (Ptg - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Z(j)
                                End If

                                pq1 = 0
                                pq2 = 0
                                A = 0
                                B = 0

                                ' The half-open tests let only one edge claim each corner: the
                                ' bottom edge takes bottom-left, the right edge bottom-right, the
                                ' top edge top-right and the left edge top-left. pq counts the
                                ' crossings found.
                                If Y(i) <= tx1 And tx1 < Y(i + 1) Then pq1 = pq1 + 1
                                If Y(i) < tx2 And tx2 <= Y(i + 1) Then A = A + 1
                                If Z(j) < ty1 And ty1 <= Z(j + 1) Then pq2 = pq2 + 1
                                If Z(j) <= ty2 And ty2 < Z(j + 1) Then B = B + 1

                                pq = pq1 + A + pq2 + B
                                ' A level through the bottom-right or top-right corner drops the point
                                ' counted there, which leaves one segment.
                                If pq = 3 And ty2 - Z(j) = 0 Then B = 0 : pq = 2
                                If pq = 3 And tx2 - Y(i + 1) = 0 Then A = 0 : pq = 2

                                ' Two crossings form one segment, and its ends are written in the
                                ' order bottom, top, left, right.
                                If pq = 2 Then
                                    If pq1 = 1 Then
                                        PxL(Umax) = tx1
                                        PyL(Umax) = Z(j)
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                    End If
                                    If A = 1 Then
                                        PxL(Umax) = tx2
                                        PyL(Umax) = Z(j + 1)
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                    End If
                                    If pq2 = 1 Then
                                        PxL(Umax) = Y(i)
                                        PyL(Umax) = ty1
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                    End If
                                    If B = 1 Then
                                        PxL(Umax) = Y(i + 1)
                                        PyL(Umax) = ty2
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                    End If
                                ElseIf pq = 3 Then
                                    ' The level passes a corner, and the point counted there is
                                    ' dropped.
                                    If tx1 - Y(i) = 0 Then
                                        If A = 1 Then
                                            PxL(Umax) = tx2
                                            PyL(Umax) = Z(j + 1)
                                            PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                            Umax = Umax + 1
                                        End If
                                        If pq2 = 1 Then
                                            PxL(Umax) = Y(i)
                                            PyL(Umax) = ty1
                                            PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                            Umax = Umax + 1
                                        End If
                                        If B = 1 Then
                                            PxL(Umax) = Y(i + 1)
                                            PyL(Umax) = ty2
                                            PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                            Umax = Umax + 1
                                        End If
                                    ElseIf tx2 - Y(i) = 0 Then
                                        If pq1 = 1 Then
                                            PxL(Umax) = tx1
                                            PyL(Umax) = Z(j)
                                            PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                            Umax = Umax + 1
                                        End If
                                        If A = 1 Then
                                            PxL(Umax) = tx2
                                            PyL(Umax) = Z(j + 1)
                                            PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                            Umax = Umax + 1
                                        End If
                                        If B = 1 Then
                                            PxL(Umax) = Y(i + 1)
                                            PyL(Umax) = ty2
                                            PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                            Umax = Umax + 1
                                        End If
                                    End If
                                ElseIf pq = 4 Then
                                    ' Four crossings mean a saddle. The bottom crossing is paired
                                    ' with whichever of the left or right crossings lies closer to
                                    ' it, and the remaining two crossings make the other segment.
                                    If ((tx1 - Y(i)) ^ 2.0! + (ty1 - Z(j)) ^ 2.0#) ^ 0.5 <= ((tx1 - Y(i + 1)) ^ 2.0! + (ty2 - Z(j)) ^ 2.0!) ^ 0.5 Then
                                        PxL(Umax) = tx1
                                        PyL(Umax) = Z(j)
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                        PxL(Umax) = Y(i)
                                        PyL(Umax) = ty1
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                        PxL(Umax) = tx2
                                        PyL(Umax) = Z(j + 1)
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                        PxL(Umax) = Y(i + 1)
                                        PyL(Umax) = ty2
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1

                                    Else

                                        PxL(Umax) = tx1
                                        PyL(Umax) = Z(j)
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                        PxL(Umax) = Y(i + 1)
                                        PyL(Umax) = ty2
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                        PxL(Umax) = Y(i)
                                        PyL(Umax) = ty1
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1
                                        PxL(Umax) = tx2
                                        PyL(Umax) = Z(j + 1)
                                        PzL(Umax) = Sta + CoDz * (Ptg - 1)
                                        Umax = Umax + 1

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
skip5:
            Next
            ' Progress is the percentage of Y columns done.
            Form2.ProgressBar1.Value = i / Ny * 100
        Next
        ' The local Umax counts the stored points, so subtracting one gives the index of the last
        ' point for the field.
        Me.Umax = Umax - 1

        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub

End Class
