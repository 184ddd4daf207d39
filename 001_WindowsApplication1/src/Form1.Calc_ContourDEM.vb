' Traces contour lines through a gridded surface and stores each contour segment as two
' consecutive points in the shared PxL, PyL and PzL arrays. One routine does all the work. It
' reads the start level, interval and level count from the form's text boxes, keeping the interval
' in the shared CoDz. It then scans every grid cell, with i as the outer loop, tests every level
' against each cell and advances a progress bar on Form2, and finally sets Umax to the last
' written index. Q, X, Y, F2D, Nx, Ny, Xmin and Ymin are read but never set here, so they must be
' filled before the call.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading.Thread


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each cell and level, the level is tested against the cell's four corner values in Q. An
    ''' edge lying exactly on the level becomes a segment. Otherwise the points where the level
    ''' crosses the cell's edges are found by linear interpolation and paired into segments.
    ''' </summary>
    Private Sub Calc_ContourDEM()
        ' Form2 stays visible only while the scan runs and is hidden again at the end.
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True

        Dim x1, x2, y1, y2 As Double
        Dim x3, y3, x4, y4 As Double
        Dim num, Num2, F1, F2, F3, F4 As Long
        Dim xc, yc, D1, D2 As Double
        Dim k As Long
        Dim StartT, EndL, IntervalT As Double
        Dim FaceNT As Long

        ' Val reads leading numeric text and yields 0 for text that is not numeric. An empty
        ' interval box therefore gives CoDz = 0, and every level then equals StartT.
        StartT = Val(Me.StartT.Text)
        EndL = Val(Me.EndL.Text)
        ' k is the next free slot in PxL, PyL and PzL. They are written from index 0 with no
        ' bounds check, so they must already be large enough for every point produced.
        k = 0
        CoDz = Val(Me.IntervalT.Text)
        ' Level num is StartT + CoDz * (num - 1). For example, StartT = 100, CoDz = 5 and FaceNT =
        ' 4 give levels 100, 105, 110 and 115. A FaceNT below 1 means no levels are traced.
        FaceNT = Val(Me.FaceNT.Text)

        ' The loops stop one short of Nx and Ny because every cell also reads index i + 1 and j +
        ' 1.
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For num = 1 To FaceNT
                    ' nn becomes 100 when any corner holds 9.0E+150, and such a cell is skipped
                    ' for every level.
                    nn = 0
                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100
                    If nn = 0 Then
                        ' x1 ends as the smallest and x2 as the largest of the four corners.
                        ' Corners 100, 120, 110 and 90 give a range of 90 to 120, so level 105 is
                        ' traced in that cell.
                        x1 = Q(i, j)
                        x2 = Q(i, j)
                        If x1 > Q(i + 1, j) Then x1 = Q(i + 1, j)
                        If x1 > Q(i, j + 1) Then x1 = Q(i, j + 1)
                        If x1 > Q(i + 1, j + 1) Then x1 = Q(i + 1, j + 1)
                        If x2 < Q(i + 1, j) Then x2 = Q(i + 1, j)
                        If x2 < Q(i, j + 1) Then x2 = Q(i, j + 1)
                        If x2 < Q(i + 1, j + 1) Then x2 = Q(i + 1, j + 1)
                        ' The test includes both ends, so a level equal to a corner value is still
                        ' processed.
                        If (x1 <= StartT + CoDz * (num - 1)) And (StartT + CoDz * (num - 1) <= x2) Then
                            ' The three equalities together mean all four corners are equal, and
                            ' by the range test they equal the level. A flat cell like this writes
                            ' nothing.
                            If Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then
                            ElseIf Q(i, j) - Q(i + 1, j) = 0 And Q(i, j) - (StartT + CoDz * (num - 1)) = 0 Then
                                ' The bottom edge lies on the level, so the whole edge is written
                                ' as one segment. The later ElseIf branches are then skipped, so
                                ' at most one edge segment is written per cell and level.
                                PxL(k) = X(i)
                                PyL(k) = Y(j)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                                PxL(k) = X(i + 1)
                                PyL(k) = Y(j)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                            ElseIf Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - (StartT + CoDz * (num - 1)) = 0 Then
                                ' The left edge lies on the level and is written as one segment.
                                PxL(k) = X(i)
                                PyL(k) = Y(j)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                                PxL(k) = X(i)
                                PyL(k) = Y(j + 1)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                            ElseIf Q(i, j + 1) - Q(i + 1, j + 1) = 0 And Q(i, j + 1) - (StartT + CoDz * (num - 1)) = 0 Then
                                ' The top edge lies on the level and is written as one segment.
                                PxL(k) = X(i)
                                PyL(k) = Y(j + 1)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                                PxL(k) = X(i + 1)
                                PyL(k) = Y(j + 1)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                            ElseIf Q(i + 1, j) - Q(i + 1, j + 1) = 0 And Q(i + 1, j) - (StartT + CoDz * (num - 1)) = 0 Then
                                ' The right edge lies on the level and is written as one segment.
                                PxL(k) = X(i + 1)
                                PyL(k) = Y(j)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                                PxL(k) = X(i + 1)
                                PyL(k) = Y(j + 1)
                                PzL(k) = (StartT + CoDz * (num - 1))
                                k = k + 1
                            Else
                                If (Q(i + 1, j) - Q(i, j)) = 0 Then
                                    ' On a flat edge no crossing exists. Xmin - 1 is used so that
                                    ' the range test below rejects it whenever Xmin is no greater
                                    ' than X(i).
                                    xc = Xmin - 1
                                Else
                                    ' xc is the crossing on the bottom edge. With X(i) = 0, X(i+1)
                                    ' = 10, Q(i,j) = 100, Q(i+1,j) = 120 and level 105, xc = 10 *
                                    ' 5 / 20 + 0 = 2.5.
                                    xc = ((X(i + 1) - X(i)) * (StartT + CoDz * (num - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i))
                                End If
                                If Q(i, j + 1) - Q(i, j) = 0 Then
                                    yc = Ymin - 1
                                Else
                                    ' yc is the crossing on the left edge, interpolated between
                                    ' Q(i,j) and Q(i,j+1).
                                    yc = ((Y(j + 1) - Y(j)) * (StartT + CoDz * (num - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Y(j))
                                End If
                                If (Q(i + 1, j + 1) - Q(i, j + 1)) = 0 Then
                                    D1 = Xmin - 1
                                Else
                                    ' D1 is the crossing on the top edge, measured from Q(i,j+1).
                                    D1 = (X(i + 1) - X(i)) * (StartT + CoDz * (num - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                End If
                                If Q(i + 1, j + 1) - Q(i + 1, j) = 0 Then
                                    D2 = Ymin - 1
                                Else
                                    ' D2 is the crossing on the right edge, measured from
                                    ' Q(i+1,j).
                                    D2 = (Y(j + 1) - Y(j)) * (StartT + CoDz * (num - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Y(j)
                                End If

                                F1 = 0 : F2 = 0 : F3 = 0 : F4 = 0 'F1:xc F2:yc F3:D1 F4:D2
                                ' The half-open ranges give each corner to one edge: bottom-left
                                ' to the bottom edge (F1), bottom-right to the right edge (F4),
                                ' top-right to the top edge (F3) and top-left to the left edge
                                ' (F2). This way a level through a corner is not counted on both
                                ' edges.
                                If (X(i) <= xc) And (xc < X(i + 1)) Then F1 = F1 + 1
                                If (X(i) < D1) And (D1 <= X(i + 1)) Then F3 = F3 + 1
                                If (Y(j) < yc) And (yc <= Y(j + 1)) Then F2 = F2 + 1
                                If (Y(j) <= D2) And (D2 < Y(j + 1)) Then F4 = F4 + 1

                                ' Num2 counts the crossings found. A count of 0 or 1 writes
                                ' nothing.
                                Num2 = F1 + F3 + F2 + F4
                                ' A level through the bottom-right or top-right corner drops the point
                                ' counted there, which leaves one segment.
                                If Num2 = 3 And (D2 - Y(j)) = 0 Then F4 = 0 : Num2 = 2
                                If Num2 = 3 And (D1 - X(i + 1)) = 0 Then F3 = 0 : Num2 = 2
                                ' Two crossings make one segment. The points are written in the
                                ' order F1, F3, F2, F4, and only the pairing of consecutive points
                                ' matters.
                                If Num2 = 2 Then
                                    If F1 = 1 Then ' F1の点はもてるか？
                                        PxL(k) = xc
                                        PyL(k) = Y(j)
                                        ' PzL holds F2D interpolated at the crossing's fraction
                                        ' along the edge, not the level itself. With xc at 0.25 of
                                        ' the edge and F2D values of 10 and 30, PzL is 15.
                                        PzL(k) = ((F2D(i + 1, j) - F2D(i, j)) * (xc - X(i)) / (X(i + 1) - X(i)) + F2D(i, j))
                                        k = k + 1
                                    End If
                                    If F3 = 1 Then
                                        PxL(k) = D1
                                        PyL(k) = Y(j + 1)
                                        PzL(k) = ((F2D(i + 1, j + 1) - F2D(i, j + 1)) * (D1 - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1))
                                        k = k + 1
                                    End If
                                    If F2 = 1 Then
                                        PxL(k) = X(i)
                                        PyL(k) = yc
                                        PzL(k) = ((F2D(i, j + 1) - F2D(i, j)) * (yc - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j))
                                        k = k + 1
                                    End If
                                    If F4 = 1 Then
                                        PxL(k) = X(i + 1)
                                        PyL(k) = D2
                                        PzL(k) = ((F2D(i + 1, j + 1) - F2D(i + 1, j)) * (D2 - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j))
                                        k = k + 1
                                    End If
                                ElseIf Num2 = 3 Then
                                    ' With three crossings the level passes a corner, and the
                                    ' point counted there is dropped.
                                    If (xc - X(i)) = 0 Then
                                        ' Here the level meets the bottom-left corner. The bottom
                                        ' point counted at that corner is skipped, and the other
                                        ' two counted crossings are written.
                                        If F3 = 1 Then
                                            PxL(k) = D1
                                            PyL(k) = Y(j + 1)
                                            PzL(k) = ((F2D(i + 1, j + 1) - F2D(i, j + 1)) * (D1 - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1))
                                            k = k + 1
                                        End If
                                        If F2 = 1 Then
                                            PxL(k) = X(i)
                                            PyL(k) = yc
                                            PzL(k) = ((F2D(i, j + 1) - F2D(i, j)) * (yc - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j))
                                            k = k + 1
                                        End If
                                        If F4 = 1 Then
                                            PxL(k) = X(i + 1)
                                            PyL(k) = D2
                                            PzL(k) = ((F2D(i + 1, j + 1) - F2D(i + 1, j)) * (D2 - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j))
                                            k = k + 1
                                        End If
                                    ElseIf (D1 - X(i)) = 0 Then
                                        ' Here the level meets the top-left corner, where F3 is 0
                                        ' because the top edge excludes X(i). So F1, F2 and F4 are
                                        ' all 1, and F1 + F4 = 2 skips the left point, leaving the
                                        ' bottom and right points. Any other three-crossing case
                                        ' writes nothing.
                                        If F1 = 1 Then
                                            PxL(k) = xc
                                            PyL(k) = Y(j)
                                            PzL(k) = ((F2D(i + 1, j) - F2D(i, j)) * (xc - X(i)) / (X(i + 1) - X(i)) + F2D(i, j))
                                            k = k + 1
                                        End If
                                        If F2 = 1 And (F1 + F4) < 2 Then
                                            PxL(k) = X(i)
                                            PyL(k) = yc
                                            PzL(k) = ((F2D(i, j + 1) - F2D(i, j)) * (yc - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j))
                                            k = k + 1
                                        End If
                                        If F4 = 1 Then
                                            PxL(k) = X(i + 1)
                                            PyL(k) = D2
                                            PzL(k) = ((F2D(i + 1, j + 1) - F2D(i + 1, j)) * (D2 - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j))
                                            k = k + 1
                                        End If
                                    End If
                                ElseIf Num2 = 4 Then
                                    ' With four crossings, two segments are possible. The code
                                    ' compares the distance from the bottom crossing to the left
                                    ' crossing with its distance to the right crossing. With xc =
                                    ' X(i) + 1, yc = Y(j) + 1, D2 = Y(j) + 1 and a cell width of
                                    ' 10, these are about 1.41 and 9.06, so bottom joins left and
                                    ' top joins right.
                                    If ((xc - X(i)) ^ 2 + (yc - Y(j)) ^ 2) ^ 0.5 <= ((xc - X(i + 1)) ^ 2 + (D2 - Y(j)) ^ 2) ^ 0.5 Then
                                        PxL(k) = xc
                                        PyL(k) = Y(j)
                                        PzL(k) = ((F2D(i + 1, j) - F2D(i, j)) * (xc - X(i)) / (X(i + 1) - X(i)) + F2D(i, j))
                                        k = k + 1
                                        PxL(k) = X(i)
                                        PyL(k) = yc
                                        PzL(k) = ((F2D(i, j + 1) - F2D(i, j)) * (yc - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j))
                                        k = k + 1
                                        PxL(k) = D1
                                        PyL(k) = Y(j + 1)
                                        PzL(k) = ((F2D(i + 1, j + 1) - F2D(i, j + 1)) * (D1 - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1))
                                        k = k + 1
                                        PxL(k) = X(i + 1)
                                        PyL(k) = D2
                                        PzL(k) = ((F2D(i + 1, j + 1) - F2D(i + 1, j)) * (D2 - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j))
                                        k = k + 1
                                    Else
                                        ' In the other pairing, bottom joins right and left joins
                                        ' top, and each segment still takes two consecutive slots.
                                        PxL(k) = xc
                                        PyL(k) = Y(j)
                                        PzL(k) = ((F2D(i + 1, j) - F2D(i, j)) * (xc - X(i)) / (X(i + 1) - X(i)) + F2D(i, j))
                                        k = k + 1
                                        PxL(k) = X(i + 1)
                                        PyL(k) = D2
                                        PzL(k) = ((F2D(i + 1, j + 1) - F2D(i + 1, j)) * (D2 - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j))
                                        k = k + 1
                                        PxL(k) = X(i)
                                        PyL(k) = yc
                                        PzL(k) = ((F2D(i, j + 1) - F2D(i, j)) * (yc - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j))
                                        k = k + 1
                                        PxL(k) = D1
                                        PyL(k) = Y(j + 1)
                                        PzL(k) = ((F2D(i + 1, j + 1) - F2D(i, j + 1)) * (D1 - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1))

                                        k = k + 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next num
            Next j
            ' The bar advances once per i, with i / Nx as a floating division. For example, Nx =
            ' 200 and i = 50 give 25.
            Form2.ProgressBar1.Value = (i / Nx) * 100
        Next i

        ' Umax is the last written index, or -1 when no point was written.
        Umax = k - 1
        Form2.ProgressBar1.Visible = False
        Form2.Visible = False

    End Sub

End Class
