' Turns a gridded surface into contour line segments, and stops two grid-display checkboxes from
' being checked together. Calc_ContourZ reads the start level, the interval and the number of
' levels from text boxes. It then visits every grid cell for every level and appends segment
' endpoints to the shared PxL, PyL and PzL arrays. The grid values Q, the coordinates X and Y, the
' sizes Nx and Ny, and Xmin and Ymin must be set before the call. Form2 shows a progress bar while
' the method runs.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Levels are StCoD + CoDz * (k - 1) for k = 1 to FaceN; a start of 100, an interval of 5 and 3
    ''' faces give levels 100, 105 and 110. Each cell is tested against each level on its own, so a
    ''' level that runs through several cells yields a separate segment in each cell.
    ''' </summary>
    Private Sub Calc_ContourZ()
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True

        Dim maxY As Long
        Dim minY As Long
        Dim minX As Double
        Dim maxX As Double
        Dim P1x As Double
        Dim P1y As Double
        Dim P2x As Double
        Dim P2y As Double
        Dim s As Long
        Dim k As Long
        Dim StCoD As Double
        Dim EnCoD As Double
        Dim FaceN As Long
        Dim w As Long

        StCoD = Val(StartT.Text)
        EnCoD = Val(EndL.Text)
        s = 0
        CoDz = Val(IntervalT.Text)

        ' Val gives 0 for text that does not begin with a number, so an empty or non-numeric count
        ' runs no levels.
        FaceN = Val(FaceNT.Text)
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For k = 1 To FaceN
                    ' nn works as a flag: if any corner equals 9.0E+150, the cell is skipped for
                    ' this level.
                    nn = 0
                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100
                    If nn = 0 Then
                        ' Here minX and maxX hold the lowest and highest of the four corner
                        ' values, not x coordinates. The level is handled only when it lies in
                        ' that range, ends included.
                        minX = Q(i, j)
                        maxX = Q(i, j)
                        If minX > Q(i + 1, j) Then minX = Q(i + 1, j)
                        If minX > Q(i, j + 1) Then minX = Q(i, j + 1)
                        If minX > Q(i + 1, j + 1) Then minX = Q(i + 1, j + 1)
                        If maxX < Q(i + 1, j) Then maxX = Q(i + 1, j)
                        If maxX < Q(i, j + 1) Then maxX = Q(i, j + 1)
                        If maxX < Q(i + 1, j + 1) Then maxX = Q(i + 1, j + 1)

                        If minX <= StCoD + CoDz * (k - 1) And StCoD + CoDz * (k - 1) <= maxX Then
                            ' A cell whose four corners are equal adds nothing, even though the
                            ' level then equals that shared value.
                            If Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then
                            ElseIf Q(i, j) - Q(i + 1, j) = 0 And Q(i, j) - (StCoD + CoDz * (k - 1)) = 0 Then
                                ' An edge whose two corners both lie exactly on the level is
                                ' stored whole as one segment. The checks run bottom, left, top,
                                ' right, so when several edges qualify, only the first one matched
                                ' is stored.
                                PxL(s) = X(i)
                                PyL(s) = Y(j)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                                PxL(s) = X(i + 1)
                                PyL(s) = Y(j)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                            ElseIf Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - (StCoD + CoDz * (k - 1)) = 0 Then
                                PxL(s) = X(i)
                                PyL(s) = Y(j)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                                PxL(s) = X(i)
                                PyL(s) = Y(j + 1)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                            ElseIf Q(i, j + 1) - Q(i + 1, j + 1) = 0 And Q(i, j + 1) - (StCoD + CoDz * (k - 1)) = 0 Then
                                PxL(s) = X(i)
                                PyL(s) = Y(j + 1)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                                PxL(s) = X(i + 1)
                                PyL(s) = Y(j + 1)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                            ElseIf Q(i + 1, j) - Q(i + 1, j + 1) = 0 And Q(i + 1, j) - (StCoD + CoDz * (k - 1)) = 0 Then
                                PxL(s) = X(i + 1)
                                PyL(s) = Y(j)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                                PxL(s) = X(i + 1)
                                PyL(s) = Y(j + 1)
                                PzL(s) = StCoD + CoDz * (k - 1)
                                s = s + 1
                            Else
                                ' Each crossing comes from linear interpolation along one edge.
                                ' For example, X(i) = 0, X(i + 1) = 10, Q(i, j) = 2, Q(i + 1, j) =
                                ' 6 and a level of 3 give P1x = 10 * (3 - 2) / (6 - 2) + 0 = 2.5.
                                ' P1x and P2x lie on the bottom and top edges; P2y and P1y lie on
                                ' the left and right edges.
                                If Q(i + 1, j) - Q(i, j) = 0 Then
                                    ' A flat edge gets a coordinate one below Xmin, or Ymin for
                                    ' the y edges, so that the range tests below reject it as long
                                    ' as the grid coordinates are not below those minimums.
                                    P1x = Xmin - 1
                                Else
                                    P1x = (X(i + 1) - X(i)) * (StCoD + CoDz * (k - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                End If
                                If Q(i, j + 1) - Q(i, j) = 0 Then
                                    P2y = Ymin - 1
                                Else
                                    P2y = (Y(j + 1) - Y(j)) * (StCoD + CoDz * (k - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Y(j)
                                End If

                                If Q(i + 1, j + 1) - Q(i, j + 1) = 0 Then
                                    P2x = Xmin - 1
                                Else
                                    P2x = (X(i + 1) - X(i)) * (StCoD + CoDz * (k - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                End If
                                If Q(i + 1, j + 1) - Q(i + 1, j) = 0 Then
                                    P1y = Ymin - 1
                                Else
                                    P1y = (Y(j + 1) - Y(j)) * (StCoD + CoDz * (k - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Y(j)
                                End If
                                ' The four variables are reused as 0/1 flags for a crossing on the
                                ' bottom, top, left and right edge, and w counts them.
                                minY = 0 : maxY = 0 : minX = 0 : maxX = 0
                                ' The half-open ranges count each corner on exactly one edge:
                                ' bottom-left on the bottom, bottom-right on the right, top-left
                                ' on the left and top-right on the top. A level through a corner
                                ' therefore raises one flag, not two.
                                If X(i) <= P1x And P1x < X(i + 1) Then minY = minY + 1
                                If X(i) < P2x And P2x <= X(i + 1) Then minX = minX + 1
                                If Y(j) < P2y And P2y <= Y(j + 1) Then maxY = maxY + 1
                                If Y(j) <= P1y And P1y < Y(j + 1) Then maxX = maxX + 1
                                w = minY + minX + maxY + maxX
                                ' A level through the top-left or bottom-right corner drops the point
                                ' counted there, which leaves one segment.
                                If w = 3 And P2y - Y(j + 1) = 0 Then maxY = 0 : w = 2
                                If w = 3 And P1y - Y(j) = 0 Then maxX = 0 : w = 2
                                ' Two crossings make one segment, written in the order bottom,
                                ' top, left, right. When w is 0 or 1, no branch matches and the
                                ' cell adds nothing for this level.
                                If w = 2 Then
                                    If minY = 1 Then
                                        PxL(s) = P1x
                                        PyL(s) = Y(j)
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                    End If
                                    If minX = 1 Then
                                        PxL(s) = P2x
                                        PyL(s) = Y(j + 1)
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                    End If
                                    If maxY = 1 Then
                                        PxL(s) = X(i)
                                        PyL(s) = P2y
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                    End If
                                    If maxX = 1 Then
                                        PxL(s) = X(i + 1)
                                        PyL(s) = P1y
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                    End If
                                ElseIf w = 3 Then
                                    ' The crossing counted at the corner that lies on the level is
                                    ' dropped, and the remaining crossings are stored. If no test
                                    ' matches, the cell adds no points for this level.
                                    If P1x - X(i) = 0 Then
                                        If minX = 1 Then
                                            PxL(s) = P2x
                                            PyL(s) = Y(j + 1)
                                            PzL(s) = StCoD + CoDz * (k - 1)
                                            s = s + 1
                                        End If
                                        If maxY = 1 Then
                                            PxL(s) = X(i)
                                            PyL(s) = P2y
                                            PzL(s) = StCoD + CoDz * (k - 1)
                                            s = s + 1
                                        End If
                                        If maxX = 1 Then
                                            PxL(s) = X(i + 1)
                                            PyL(s) = P1y
                                            PzL(s) = StCoD + CoDz * (k - 1)
                                            s = s + 1
                                        End If
                                    ElseIf P2x - X(i + 1) = 0 Then
                                        If minY = 1 Then
                                            PxL(s) = P1x
                                            PyL(s) = Y(j)
                                            PzL(s) = StCoD + CoDz * (k - 1)
                                            s = s + 1
                                        End If
                                        If maxY = 1 Then
                                            PxL(s) = X(i)
                                            PyL(s) = P2y
                                            PzL(s) = StCoD + CoDz * (k - 1)
                                            s = s + 1
                                        End If
                                        If maxX = 1 Then
                                            PxL(s) = X(i + 1)
                                            PyL(s) = P1y
                                            PzL(s) = StCoD + CoDz * (k - 1)
                                            s = s + 1
                                        End If
                                    End If
                                ElseIf w = 4 Then
                                    ' Four crossings mean the level splits the cell between
                                    ' opposite corners. The left side of the test is the distance
                                    ' from the bottom crossing to the left crossing, and the right
                                    ' side is the distance from the bottom crossing to the right
                                    ' crossing. The shorter pairing wins, and a tie goes to
                                    ' bottom-left. Points are then written as bottom with left,
                                    ' followed by top with right.
                                    If ((P1x - X(i)) ^ 2 + (P2y - Y(j)) ^ 2) ^ 0.5 <= ((P1x - X(i + 1)) ^ 2 + (P1y - Y(j)) ^ 2) ^ 0.5 Then
                                        PxL(s) = P1x
                                        PyL(s) = Y(j)
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                        PxL(s) = X(i)
                                        PyL(s) = P2y
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                        PxL(s) = P2x
                                        PyL(s) = Y(j + 1)
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                        PxL(s) = X(i + 1)
                                        PyL(s) = P1y
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                    Else

                                        ' In this pairing, the bottom crossing joins the right
                                        ' crossing and the left crossing joins the top one.
                                        PxL(s) = P1x
                                        PyL(s) = Y(j)
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                        PxL(s) = X(i + 1)
                                        PyL(s) = P1y
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                        PxL(s) = X(i)
                                        PyL(s) = P2y
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                        PxL(s) = P2x
                                        PyL(s) = Y(j + 1)
                                        PzL(s) = StCoD + CoDz * (k - 1)
                                        s = s + 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next k
            Next j
            ' Progress is updated once per column of cells. The Double ratio is converted to an
            ' integer on assignment and tops out at (Nx - 1) / Nx * 100 on the last pass.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i

        ' Segments are read as consecutive pairs of points from index 0. Umax is the last index
        ' filled, or -1 when no point was stored.
        Umax = s - 1

        Form2.ProgressBar1.Visible = False
        Form2.Visible = False

    End Sub

    Private Sub GridLineCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Checking the line-grid box clears the other box, but clearing it does not check the
        ' other one. If the cleared box's handler then runs, it finds that box unchecked and does
        ' nothing, so the two handlers do not call each other in a loop.
        If GridLineCk.Checked = True Then GridS3Ck.Checked = False
    End Sub

    Private Sub GridS3Ck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Mirrors the handler above: checking this box clears the line-grid box.
        If GridS3Ck.Checked = True Then GridLineCk.Checked = False
    End Sub

End Class
