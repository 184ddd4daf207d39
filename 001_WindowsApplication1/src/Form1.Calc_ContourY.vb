' Traces contour lines over a gridded field Q, sampled at positions X(i) and Z(j), for a series of
' evenly spaced levels read from text boxes. Each grid cell is tested against every level. Where a
' level crosses the cell, linear interpolation along the cell's edges gives crossing points, which
' are appended to the shared arrays PxL, PyL and PzL in consecutive pairs, each pair one segment.
' Cells with a corner holding the 9.0E+150 marker are skipped, and so are, optionally, cells
' reaching above the profile Z2D. Form2's progress bar is shown during the scan, and Umax is left
' as the index of the last point stored.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Calc_ContourY()

        ' Form2 and its progress bar stay visible only while the scan runs and are hidden again
        ' after Umax is set.
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True

        Dim StartValue, EndValue As Double
        Dim FaceLineValue As Long
        Dim b, bb, r, rr, rrr, ttt As Double
        Dim w, t, tt, ww As Long
        Dim RecordCount, CreatePointCount, k As Long
        ' Val parses only a leading number, so text that does not start with one gives 0.
        StartValue = Val(StartT.Text)
        EndValue = Val(EndL.Text)
        CreatePointCount = 0
        ' CoDz is the step between levels, and level k is StartValue + CoDz * (k - 1); for
        ' example, a start of 10 and a step of 5 give 20 for k = 3.
        CoDz = Val(IntervalT.Text)
        ' FaceLineValue is the number of levels, so 0 or a negative value adds no points at all.
        FaceLineValue = Val(FaceNT.Text)
        ' Both loops stop one short of Nx and Nz because each cell also reads index i + 1 and j +
        ' 1.
        For i = 1 To Nx - 1
            For j = 1 To Nz - 1
                ' When DEMCk is checked, a cell whose upper bound Z(j + 1) lies above Z2D at
                ' either of its two columns is left out. The GoTo lands just before the Next of
                ' the j loop, so only that one cell is skipped.
                If DEMCk.Checked Then
                    If Z2D(i) < Z(j + 1) Or Z2D(i + 1) < Z(j + 1) Then
                        GoTo nexti
                    End If
                End If
                For k = 1 To FaceLineValue
                    ' nn is reset for every level and set to 100 if any corner holds the 9.0E+150
                    ' marker, which stops that cell from producing any points.
                    nn = 0
                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100
                    If nn = 0 Then
                        ' b and bb end up as the minimum and maximum of the four corner values.
                        b = Q(i, j)
                        bb = Q(i, j)
                        If b > Q(i + 1, j) Then b = Q(i + 1, j)
                        If b > Q(i, j + 1) Then b = Q(i, j + 1)
                        If b > Q(i + 1, j + 1) Then b = Q(i + 1, j + 1)
                        If bb < Q(i + 1, j) Then bb = Q(i + 1, j)
                        If bb < Q(i, j + 1) Then bb = Q(i, j + 1)
                        If bb < Q(i + 1, j + 1) Then bb = Q(i + 1, j + 1)

                        ' A level can only cross the cell if it lies between the corner minimum
                        ' and maximum, inclusive; with corners 2, 6, 4 and 3, level 5 passes and
                        ' level 7 does not.
                        If (b <= StartValue + CoDz * (k - 1)) And (StartValue + CoDz * (k - 1) <= bb) Then
                            ' When all four corners are equal the cell is flat and adds nothing,
                            ' even if the level equals that value.
                            If Q(i, j) - Q(i, j + 1) = 0 And (Q(i, j) - Q(i + 1, j) = 0) And (Q(i + 1, j) - Q(i + 1, j + 1) = 0) Then
                            ElseIf Q(i, j) - Q(i + 1, j) = 0 And (Q(i, j) - (StartValue + CoDz * (k - 1)) = 0) Then
                                ' The bottom edge, row Z(j), lies exactly on the level, so it is
                                ' stored whole as one segment. Only the first edge that matches in
                                ' this ElseIf chain is used.
                                PxL(CreatePointCount) = X(i)
                                PyL(CreatePointCount) = Z(j)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                                PxL(CreatePointCount) = X(i + 1)
                                PyL(CreatePointCount) = Z(j)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                            ElseIf (Q(i, j) - Q(i, j + 1) = 0) And Q(i, j) - (StartValue + CoDz * (k - 1)) = 0 Then
                                ' Same for the left edge at X(i), from Z(j) to Z(j + 1).
                                PxL(CreatePointCount) = X(i)
                                PyL(CreatePointCount) = Z(j)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                                PxL(CreatePointCount) = X(i)
                                PyL(CreatePointCount) = Z(j + 1)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                            ElseIf (Q(i, j + 1) - Q(i + 1, j + 1) = 0) And (Q(i, j + 1) - (StartValue + CoDz * (k - 1)) = 0) Then
                                ' Same for the top edge, row Z(j + 1).
                                PxL(CreatePointCount) = X(i)
                                PyL(CreatePointCount) = Z(j + 1)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                                PxL(CreatePointCount) = X(i + 1)
                                PyL(CreatePointCount) = Z(j + 1)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                            ElseIf (Q(i + 1, j) - Q(i + 1, j + 1) = 0) And (Q(i + 1, j) - (StartValue + CoDz * (k - 1)) = 0) Then
                                ' Same for the right edge at X(i + 1).
                                PxL(CreatePointCount) = X(i + 1)
                                PyL(CreatePointCount) = Z(j)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                                PxL(CreatePointCount) = X(i + 1)
                                PyL(CreatePointCount) = Z(j + 1)
                                PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                CreatePointCount = CreatePointCount + 1
                            Else
                                ' r is where the level crosses the bottom edge, by linear
                                ' interpolation. For example, with X(i) = 0, X(i + 1) = 10, Q(i,
                                ' j) = 2, Q(i + 1, j) = 6 and level 3, r = 10 * (3 - 2) / (6 - 2)
                                ' + 0 = 2.5. A flat edge gets Xmin - 1, which places it outside
                                ' the cell so it fails its range test.
                                If Q(i + 1, j) - Q(i, j) = 0 Then
                                    r = Xmin - 1
                                Else
                                    r = (X(i + 1) - X(i)) * (StartValue + CoDz * (k - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                End If

                                ' rr is the crossing on the left edge at X(i), interpolated in Z
                                ' between Q(i, j) and Q(i, j + 1). A flat edge gets Zmin - 1.
                                If Q(i, j + 1) - Q(i, j) = 0 Then
                                    rr = Zmin - 1
                                Else
                                    rr = (Z(j + 1) - Z(j)) * (StartValue + CoDz * (k - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Z(j)
                                End If

                                ' rrr is the crossing on the top edge, interpolated between Q(i, j
                                ' + 1) and Q(i + 1, j + 1).
                                If Q(i + 1, j + 1) - Q(i, j + 1) = 0 Then
                                    rrr = Xmin - 1
                                Else
                                    rrr = (X(i + 1) - X(i)) * (StartValue + CoDz * (k - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                End If

                                ' ttt is the crossing on the right edge at X(i + 1), interpolated
                                ' between Q(i + 1, j) and Q(i + 1, j + 1).
                                If Q(i + 1, j + 1) - Q(i + 1, j) = 0 Then
                                    ttt = Zmin - 1
                                Else
                                    ttt = (Z(j + 1) - Z(j)) * (StartValue + CoDz * (k - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Z(j)
                                End If
                                ' Each flag becomes 1 when its crossing lies on its own edge. The
                                ' ranges are half open: the bottom edge keeps its left end, the
                                ' top edge its right end, the left edge its upper end and the
                                ' right edge its lower end. As a result each corner belongs to
                                ' exactly one edge.
                                w = 0 : t = 0 : tt = 0 : ww = 0
                                If (X(i) <= r) And (r < X(i + 1)) Then
                                    w = w + 1
                                End If
                                If (X(i) < rrr) And (rrr <= X(i + 1)) Then
                                    tt = tt + 1
                                End If
                                If (Z(j) < rr) And (rr <= Z(j + 1)) Then
                                    t = t + 1
                                End If
                                If (Z(j) <= ttt) And (ttt < Z(j + 1)) Then
                                    ww = ww + 1
                                End If
                                ' RecordCount is the number of edges crossed. A count of 2 gives
                                ' one segment and 4 is a saddle giving two segments. A count of 0
                                ' or 1, such as a level touching only one corner, adds nothing.
                                RecordCount = w + tt + t + ww
                                ' A level through the bottom-right or top-right corner drops the point
                                ' counted there, which leaves one segment.
                                If RecordCount = 3 And ttt - Z(j) = 0 Then ww = 0 : RecordCount = 2
                                If RecordCount = 3 And rrr - X(i + 1) = 0 Then tt = 0 : RecordCount = 2
                                ' Points are written in the order bottom, top, left, right. The
                                ' two flagged ones form the segment, and their order within the
                                ' pair does not matter.
                                If RecordCount = 2 Then
                                    If w = 1 Then
                                        PxL(CreatePointCount) = (r) : PyL(CreatePointCount) = Z(j) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                    End If
                                    If tt = 1 Then
                                        PxL(CreatePointCount) = rrr : PyL(CreatePointCount) = Z(j + 1) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                    End If
                                    If t = 1 Then
                                        PxL(CreatePointCount) = X(i) : PyL(CreatePointCount) = rr : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                    End If
                                    If ww = 1 Then
                                        PxL(CreatePointCount) = X(i + 1) : PyL(CreatePointCount) = ttt : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                    End If
                                ElseIf RecordCount = 3 Then
                                    ' With 3 edges the level passes a corner, and the point counted
                                    ' there is dropped: the bottom one when r lies on the left
                                    ' corner, the left one when rrr equals X(i).
                                    If r - X(i) = 0 Then
                                        ' Because w counted the corner, the other two set flags
                                        ' among tt, t and ww supply the pair.
                                        If tt = 1 Then
                                            PxL(CreatePointCount) = rrr : PyL(CreatePointCount) = Z(j + 1) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                            CreatePointCount = CreatePointCount + 1
                                        End If
                                        If t = 1 Then
                                            PxL(CreatePointCount) = X(i) : PyL(CreatePointCount) = rr : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                            CreatePointCount = CreatePointCount + 1
                                        End If
                                        If ww = 1 Then
                                            PxL(CreatePointCount) = X(i + 1) : PyL(CreatePointCount) = ttt : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                            CreatePointCount = CreatePointCount + 1
                                        End If
                                    ElseIf rrr - X(i) = 0 Then
                                        ' A value of rrr equal to X(i) fails the top edge's open
                                        ' lower bound, so tt is 0 here. The pair comes from w and
                                        ' ww, and t is not written. When neither r nor rrr sits on
                                        ' X(i), the cell adds nothing for this level.
                                        If w = 1 Then
                                            PxL(CreatePointCount) = (r) : PyL(CreatePointCount) = Z(j) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                            CreatePointCount = CreatePointCount + 1
                                        End If
                                        If tt = 1 Then
                                            PxL(CreatePointCount) = rrr : PyL(CreatePointCount) = Z(j + 1) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                            CreatePointCount = CreatePointCount + 1
                                        End If
                                        If ww = 1 Then
                                            PxL(CreatePointCount) = X(i + 1) : PyL(CreatePointCount) = ttt : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                            CreatePointCount = CreatePointCount + 1
                                        End If
                                    End If

                                ElseIf RecordCount = 4 Then
                                    ' This is a saddle: the bottom point is joined to whichever of
                                    ' the left or right crossings is nearer, and a tie goes to the
                                    ' left. For example, in a cell from 0 to 10 with r = 5, rr = 2
                                    ' and ttt = 8, the distances are about 5.39 and 9.43, so the
                                    ' segments are bottom to left and top to right.
                                    If ((r - X(i)) ^ 2 + (rr - Z(j)) ^ 2) ^ 0.5 <= ((r - X(i + 1)) ^ 2 + (ttt - Z(j)) ^ 2) ^ 0.5 Then
                                        PxL(CreatePointCount) = (r) : PyL(CreatePointCount) = Z(j) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                        PxL(CreatePointCount) = X(i) : PyL(CreatePointCount) = (rr) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                        PxL(CreatePointCount) = (rrr) : PyL(CreatePointCount) = Z(j + 1) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                        PxL(CreatePointCount) = X(i + 1) : PyL(CreatePointCount) = (ttt) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1

                                    Else
                                        ' Here the right crossing is nearer, so the segments are
                                        ' bottom to right and left to top.
                                        PxL(CreatePointCount) = (r) : PyL(CreatePointCount) = Z(j) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                        PxL(CreatePointCount) = X(i + 1) : PyL(CreatePointCount) = (ttt) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                        PxL(CreatePointCount) = X(i) : PyL(CreatePointCount) = (rr) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                        PxL(CreatePointCount) = (rrr) : PyL(CreatePointCount) = Z(j + 1) : PzL(CreatePointCount) = StartValue + CoDz * (k - 1)
                                        CreatePointCount = CreatePointCount + 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
' The GoTo from the DEMCk test resumes here and moves straight on to the next j.
nexti:
            Next
            ' The bar advances once per column. Since i stops at Nx - 1 it never quite reaches
            ' 100; for example, Nx = 50 ends at 98.
            Form2.ProgressBar1.Value = (i / Nx) * 100
        Next
        ' Umax is the index of the last stored point, or -1 when no level crossed any cell. PzL
        ' holds each point's level.
        Umax = CreatePointCount - 1

        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub

End Class
