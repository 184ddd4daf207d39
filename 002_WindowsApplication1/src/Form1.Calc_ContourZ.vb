' Traces contour lines through a rectangular grid of values Q sampled at coordinates X and Y, and
' keeps two check boxes from being checked together. Calc_ContourZ reads a start level, an
' interval and a number of levels from text boxes. It then walks every grid cell and every level,
' and finds where each level crosses the cell's four edges by linear interpolation. The crossing
' points are appended to the shared arrays PxL, PyL and PzL, and the index of the last one is left
' in Umax. Q, X, Y, Nx, Ny, Xmin and Ymin must be filled before the call, and the output arrays
' must hold every point written.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Paired with GridLineCk: the two CheckedChanged handlers at the end keep at most one of the
    ''' two boxes checked.
    ''' </summary>
    Friend WithEvents GridS3Ck As System.Windows.Forms.CheckBox
    Friend WithEvents GridLineCk As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Each contour level is StartT + CoDz*(LoopC-1) for LoopC from 1 to FaceN. For example,
    ''' StartT=10, IntervalT=5 and FaceNT=4 give levels 10, 15, 20 and 25. A cell is indexed by its
    ''' lower-left corner (i, j), so i stops at Nx-1 and j at Ny-1, which keeps i+1 and j+1 inside
    ''' the grid.
    ''' </summary>
    Private Sub Calc_ContourZ() '等値線計算
        ' Form2 is shown only while the calculation runs and is hidden again at the end.
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True


        Dim StartT As Double '等値線始値
        Dim EndL As Double '等値線終値
        ' Used here as the next free index in PxL, PyL and PzL; it restarts at 0 on each call, so
        ' earlier results are overwritten.
        Dim tU As Long '作業変数(湧水量)
        Dim FaceN As Long '小段面分割数
        ' Val yields 0 for text that does not begin with a number, so a blank box gives zero. A
        ' FaceN of 0 runs no levels and writes no points.
        StartT = Val(Me.StartT.Text) '区間始値を代入
        EndL = Val(Me.EndL.Text) '区間終値を代入
        tU = 0
        ' CoDz is stored in a member rather than a local, so the interval entered here stays set
        ' after the method returns.
        CoDz = Val(Me.IntervalT.Text)  '等値線間隔を代入
        FaceN = CLng(Val(Me.FaceNT.Text))
        For i = 1 To Nx - 1

            For j = 1 To Ny - 1


                ' The level loop sits inside the cell loop, so output points are grouped cell by
                ' cell, and the levels within each cell run in ascending LoopC order.
                For LoopC As Long = 1 To FaceN

                    ' nn becomes 100 when any of the four corners holds the 9.0E+150 marker. Such
                    ' a cell writes no points at any level.
                    nn = 0
                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100
                    If nn = 0 Then
                        ' minQ and Maxq are the lowest and highest of the cell's four corner
                        ' values.
                        Dim minQ As Double
                        Dim Maxq As Double
                        Dim Dz_minx1 As Double
                        Dim Dz_miny1 As Double
                        Dim Dz_minx2 As Double
                        Dim Dz_miny2 As Double
                        minQ = Q(i, j)
                        Maxq = Q(i, j)
                        If minQ > Q(i + 1, j) Then minQ = Q(i + 1, j)
                        If minQ > Q(i, j + 1) Then minQ = Q(i, j + 1)
                        If minQ > Q(i + 1, j + 1) Then minQ = Q(i + 1, j + 1)

                        If Maxq < Q(i + 1, j) Then Maxq = Q(i + 1, j)
                        If Maxq < Q(i, j + 1) Then Maxq = Q(i, j + 1)
                        If Maxq < Q(i + 1, j + 1) Then Maxq = Q(i + 1, j + 1)

                        ' A level outside the corners' range cannot cross the cell and is skipped.
                        ' The test is inclusive, so a level equal to a corner value still reaches
                        ' the edge tests.
                        If minQ <= (StartT + CoDz * (LoopC - 1)) And (StartT + CoDz * (LoopC - 1)) <= Maxq Then
                            ' A cell whose four corners are all equal writes no points, even when
                            ' the level matches that value.
                            If ((Q(i, j) - Q(i, j + 1) = 0) And (Q(i, j) - Q(i + 1, j) = 0) And Q(i + 1, j) - Q(i + 1, j + 1) = 0) Then

                            Else

                                ' Each of the four blocks below handles one edge: bottom (row j)
                                ' fills Dz_minx1, left (column i) fills Dz_miny2, top (row j+1)
                                ' fills Dz_minx2, and right (column i+1) fills Dz_miny1. An edge
                                ' lying flat on the level takes a corner coordinate.
                                If ((Q(i + 1, j) - Q(i, j) = 0) And Q(i, j) = StartT + CoDz * (LoopC - 1)) Then
                                    Dz_minx1 = X(i)
                                    Dz_miny1 = Y(j)

                                ElseIf (Q(i, j) - StartT - (CoDz * (LoopC - 1))) * (Q(i + 1, j) - StartT - (CoDz * (LoopC - 1))) <= 0 Then
                                    ' Reached only when the product of the two corners' offsets
                                    ' from the level is zero or negative, meaning the level lies
                                    ' between them. Example: X(i)=0, X(i+1)=10, corner values 2
                                    ' and 6, level 3 give 10*(3-2)/(6-2)+0 = 2.5. A zero
                                    ' denominator cannot reach here, because equal corners pass
                                    ' the sign test only when both equal the level, and the branch
                                    ' above catches that case.
                                    Dz_minx1 = ((X(i + 1) - X(i)) * ((StartT + (CoDz * (LoopC - 1))) - Q(i, j))) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                Else
                                    ' Xmin - 1 marks the edge as not crossed. It fails the range
                                    ' tests below as long as X(i) is not below Xmin.
                                    Dz_minx1 = Xmin - 1

                                End If

                                If ((Q(i, j + 1) - Q(i, j) = 0) And (Q(i, j) = StartT + (CoDz * (LoopC - 1)))) Then
                                    Dz_minx1 = X(i)
                                    Dz_miny2 = Y(j + 1)

                                ElseIf (Q(i, j + 1) - StartT - (CoDz * (LoopC - 1))) * (Q(i, j) - StartT - (CoDz * (LoopC - 1))) <= 0 Then
                                    ' Same interpolation along the left edge in y, from Q(i,j)
                                    ' toward Q(i,j+1).
                                    Dz_miny2 = ((Y(j + 1) - Y(j)) * ((StartT + (CoDz * (LoopC - 1))) - Q(i, j))) / (Q(i, j + 1) - Q(i, j)) + Y(j)
                                Else
                                    ' Ymin - 1 marks the left edge as not crossed, in the same way
                                    ' as Xmin - 1 above.
                                    Dz_miny2 = Ymin - 1
                                End If
                                If ((Q(i + 1, j + 1) - Q(i, j + 1) = 0) And (StartT + CoDz * (LoopC - 1)) = Q(i, j + 1)) Then
                                    Dz_miny2 = Y(j + 1)
                                    Dz_minx2 = X(i + 1)
                                ElseIf (Q(i + 1, j + 1) - StartT - CoDz * (LoopC - 1)) * (Q(i, j + 1) - StartT - CoDz * (LoopC - 1)) <= 0 Then
                                    ' Top edge: interpolates in x from Q(i,j+1) toward Q(i+1,j+1).
                                    Dz_minx2 = ((X(i + 1) - X(i)) * ((StartT + CoDz * (LoopC - 1)) - Q(i, j + 1))) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                Else
                                    Dz_minx2 = Xmin - 1
                                End If
                                If ((Q(i + 1, j + 1) - Q(i + 1, j) = 0) And (Q(i + 1, j) = StartT + CoDz * (LoopC - 1))) Then
                                    Dz_minx2 = X(i + 1)
                                    Dz_miny1 = Y(j)
                                ElseIf (Q(i + 1, j + 1) - StartT - CoDz * (LoopC - 1)) * (Q(i + 1, j) - StartT - CoDz * (LoopC - 1)) <= 0 Then
                                    ' Right edge: interpolates in y from Q(i+1,j) toward
                                    ' Q(i+1,j+1).
                                    Dz_miny1 = ((Y(j + 1) - Y(j)) * ((StartT + CoDz * (LoopC - 1)) - Q(i + 1, j))) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Y(j)
                                Else
                                    Dz_miny1 = Ymin - 1
                                End If
                                Dim ct1 As Long
                                Dim ct2 As Long
                                Dim ct3 As Long
                                Dim ct4 As Long
                                Dim cts As Long
                                ct1 = 0
                                ct2 = 0
                                ct3 = 0
                                ct4 = 0
                                ' Each flag is 1 when its crossing lies on its edge. The bottom
                                ' and right edges include their lower end and exclude their upper
                                ' end, while the top and left edges do the reverse. As a result, a
                                ' level passing exactly through a corner is counted by only one of
                                ' the two edges that meet there.
                                If X(i) <= Dz_minx1 And Dz_minx1 < X(i + 1) Then ct1 = ct1 + 1
                                If X(i) < Dz_minx2 And Dz_minx2 <= X(i + 1) Then ct2 = ct2 + 1
                                If Y(j) < Dz_miny2 And Dz_miny2 <= Y(j + 1) Then ct4 = ct4 + 1
                                If Y(j) <= Dz_miny1 And Dz_miny1 < Y(j + 1) Then ct3 = ct3 + 1
                                ' cts is the number of crossed edges, from 0 to 4. A count of 0 or
                                ' 1 writes nothing.
                                cts = ct1 + ct2 + ct3 + ct4
                                ' Two crossings form one segment. Its two end points are appended
                                ' in the fixed order bottom, top, left, right, each with z set to
                                ' the level.
                                If cts = 2 Then
                                    If ct1 = 1 Then
                                        PxL(tU) = Dz_minx1
                                        PyL(tU) = Y(j)
                                        ' PzL carries the level itself, so every point of one
                                        ' segment shares the same z.
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                    End If
                                    If ct2 = 1 Then
                                        PxL(tU) = Dz_minx2
                                        PyL(tU) = Y(j + 1)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                    End If
                                    If ct4 = 1 Then
                                        PxL(tU) = X(i)
                                        PyL(tU) = Dz_miny2
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                    End If
                                    If ct3 = 1 Then
                                        PxL(tU) = X(i + 1)
                                        PyL(tU) = Dz_miny1
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                    End If
                                ElseIf cts = 3 Then
                                    ' Three crossings arise when the level meets a corner. The
                                    ' first two branches handle crossings at two opposite corners,
                                    ' bottom-left with top-right, or left-top with right-bottom,
                                    ' and join those two corners.
                                    If Dz_minx1 = X(i) And Dz_minx2 = X(i + 1) Then
                                        PxL(tU) = Dz_minx1
                                        PyL(tU) = Y(j)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = Dz_minx2
                                        PyL(tU) = Y(j + 1)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1

                                    ElseIf Dz_miny2 = Y(j + 1) And Dz_miny1 = Y(j) Then
                                        PxL(tU) = X(i)
                                        PyL(tU) = Dz_miny2
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = X(i + 1)
                                        PyL(tU) = Dz_miny1
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))

                                        tU = tU + 1

                                    ElseIf Dz_miny1 = Y(j) And Dz_minx2 = X(i + 1) Then
                                        ' The corner branches each compare two candidate segments
                                        ' and write the longer one; a tie goes to the first.
                                        ' Example in a 10 by 10 cell: top at x=10, left at y=4,
                                        ' right at y=0 give L15 = sqrt(100+36) ≈ 11.66 and L45 =
                                        ' sqrt(100+16) ≈ 10.77, so the left-top pair is written.
                                        Dim L15 As Double
                                        Dim L45 As Double
                                        L15 = ((Dz_minx2 - X(i)) ^ 2 + (Y(j + 1) - Dz_miny2) ^ 2) ^ 0.5
                                        L45 = ((X(i + 1) - X(i)) ^ 2 + (Dz_miny1 - Dz_miny2) ^ 2) ^ 0.5
                                        If L15 >= L45 Then
                                            PxL(tU) = X(i)
                                            PyL(tU) = Dz_miny2
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))

                                            tU = tU + 1
                                            PxL(tU) = Dz_minx2
                                            PyL(tU) = Y(j + 1)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        ElseIf L45 > L15 Then
                                            PxL(tU) = X(i)
                                            PyL(tU) = Dz_miny2
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                            PxL(tU) = X(i + 1)
                                            PyL(tU) = Dz_miny1
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        End If
                                    ElseIf Dz_minx2 = X(i + 1) And Dz_miny2 = Y(j + 1) Then
                                        Dim L51 As Double
                                        Dim L56 As Double
                                        ' L51 runs from the top crossing to the bottom crossing,
                                        ' and L56 runs from the left crossing to the bottom
                                        ' crossing.
                                        L51 = ((Dz_minx2 - Dz_minx1) ^ 2 + (Y(j + 1) - Y(j)) ^ 2) ^ 0.5
                                        L56 = ((X(i) - Dz_minx1) ^ 2 + (Dz_miny2 - Y(j)) ^ 2) ^ 0.5
                                        If L51 >= L56 Then
                                            PxL(tU) = Dz_minx2
                                            PyL(tU) = Y(j + 1)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                            PxL(tU) = Dz_minx1
                                            PyL(tU) = Y(j)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        ElseIf L56 > L51 Then
                                            PxL(tU) = X(i)
                                            PyL(tU) = Dz_miny2
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                            PxL(tU) = Dz_minx1
                                            PyL(tU) = Y(j)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        End If
                                    ElseIf Dz_miny2 = Y(j + 1) And Dz_minx1 = X(i) Then
                                        Dim L61 As Double
                                        Dim L65 As Double
                                        ' L61 runs from the left crossing to the right crossing,
                                        ' and L65 runs from the bottom crossing to the right
                                        ' crossing.
                                        L61 = ((X(i) - X(i + 1)) ^ 2 + (Dz_miny2 - Dz_miny1) ^ 2) ^ 0.5
                                        L65 = ((Dz_minx1 - X(i + 1)) ^ 2 + (Y(j) - Dz_miny1) ^ 2) ^ 0.5
                                        If L61 >= L65 Then
                                            PxL(tU) = X(i)
                                            PyL(tU) = Dz_miny2
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                            PxL(tU) = X(i + 1)
                                            PyL(tU) = Dz_miny1
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        ElseIf L65 > L61 Then
                                            PxL(tU) = Dz_minx1
                                            PyL(tU) = Y(j)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                            PxL(tU) = X(i + 1)
                                            PyL(tU) = Dz_miny1
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        End If
                                    ElseIf Dz_minx1 = X(i) And Dz_miny1 = Y(j) Then
                                        Dim L16 As Double
                                        Dim L46 As Double
                                        ' L16 runs from the bottom crossing to the top crossing,
                                        ' and L46 runs from the right crossing to the top
                                        ' crossing.
                                        L16 = ((Dz_minx1 - Dz_minx2) ^ 2 + (Y(j) - Y(j + 1)) ^ 2) ^ 0.5
                                        L46 = ((X(i + 1) - Dz_minx2) ^ 2 + (Dz_miny1 - Y(j + 1)) ^ 2) ^ 0.5
                                        If L16 >= L46 Then
                                            PxL(tU) = Dz_minx1
                                            PyL(tU) = Y(j)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                            PxL(tU) = Dz_minx2
                                            PyL(tU) = Y(j + 1)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))

                                            tU = tU + 1
                                        ElseIf L46 > L16 Then
                                            PxL(tU) = X(i + 1)
                                            PyL(tU) = Dz_miny1
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))

                                            tU = tU + 1
                                            PxL(tU) = Dz_minx2
                                            PyL(tU) = Y(j + 1)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))


                                            tU = tU + 1
                                        End If
                                    Else
                                        ' Fallback for other three-crossing layouts. A crossing is
                                        ' written only when it is not at its edge's included end,
                                        ' so only crossings strictly inside an edge appear. The
                                        ' order is top, left, right, bottom, and the number of
                                        ' points appended depends on how many such crossings there
                                        ' are.
                                        If ct2 = 1 And Dz_minx2 <> X(i + 1) Then
                                            PxL(tU) = Dz_minx2
                                            PyL(tU) = Y(j + 1)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                            tU = tU + 1
                                        End If
                                        If ct4 = 1 And Dz_miny2 <> Y(j + 1) Then
                                            PxL(tU) = X(i)
                                            PyL(tU) = Dz_miny2
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                            tU = tU + 1
                                        End If
                                        If ct3 = 1 And Dz_miny1 <> Y(j) Then
                                            PxL(tU) = X(i + 1)
                                            PyL(tU) = Dz_miny1
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                            tU = tU + 1
                                        End If
                                        If ct1 = 1 And Dz_minx1 <> X(i) Then
                                            PxL(tU) = Dz_minx1
                                            PyL(tU) = Y(j)
                                            PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                            tU = tU + 1
                                        End If
                                    End If
                                ElseIf cts = 4 Then
                                    ' Four crossings give two segments. The pairing depends on
                                    ' distance from the bottom crossing: if the left crossing is
                                    ' no farther than the right one, the pairs are bottom-left and
                                    ' top-right; otherwise they are bottom-right and left-top.
                                    If (((Dz_minx1 - X(i)) ^ 2 + (Dz_miny2 - Y(j)) ^ 2) ^ 0.5 <= ((Dz_minx1 - X(i + 1)) ^ 2 + (Dz_miny1 - Y(j)) ^ 2) ^ 0.5) Then
                                        PxL(tU) = Dz_minx1
                                        PyL(tU) = Y(j)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1

                                        PxL(tU) = X(i)
                                        PyL(tU) = Dz_miny2
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = Dz_minx2
                                        PyL(tU) = Y(j + 1)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = X(i + 1)
                                        PyL(tU) = Dz_miny1
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                    Else
                                        PxL(tU) = Dz_minx1
                                        PyL(tU) = Y(j)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = X(i + 1)
                                        PyL(tU) = Dz_miny1
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = X(i)
                                        PyL(tU) = Dz_miny2
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                        PxL(tU) = Dz_minx2
                                        PyL(tU) = Y(j + 1)
                                        PzL(tU) = StartT + (CoDz * (LoopC - 1))
                                        tU = tU + 1
                                    End If

                                End If

                            End If
                        End If

                    End If
                Next
            Next
            ' The progress bar is updated once per column. Because i stops at Nx-1, it ends just
            ' under 100; for example, Nx=50 gives CInt(49/50*100) = 98.
            Form2.ProgressBar1.Value = CInt((i / Nx) * 100)

        Next


        ' Umax is the index of the last point written, so it is -1 when no level crossed any cell.
        Umax = tU - 1

        ' The progress bar and Form2 are hidden only after all cells are processed.
        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub

    ''' <summary>
    ''' Checking this box clears GridS3Ck, while unchecking it leaves GridS3Ck as it is. The cleared
    ''' box's handler then sees Checked as False and does nothing, so the two handlers do not
    ''' trigger each other in a loop.
    ''' </summary>
    Private Sub GridLineCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If GridLineCk.Checked = True Then
            GridS3Ck.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the handler above: checking this box clears GridLineCk.
    ''' </summary>
    Private Sub GridS3Ck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If GridS3Ck.Checked = True Then
            GridLineCk.Checked = False
        End If
    End Sub
End Class
