' Traces contour lines across a rectangular grid of values Q, and keeps two grid check boxes from
' being checked together. Both contour routines read the start level, the interval and the number
' of levels from the form's text boxes. They walk every grid cell at every level and append
' segment end points to the PxL, PyL and PzL arrays, which are declared outside these methods,
' then store the last used index in Umax. The two routines differ only in whether the second
' coordinate comes from Z with Nz points or from Y with Ny points. Form2 serves as a progress
' window, shown at the start of each run and hidden at the end.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds contour segments over the X–Z grid. Each level value L = StartT + CoDz * (lv - 1)
    ''' that lies inside a cell yields either no points or two end points per line piece, appended
    ''' at index u. For example, with StartT = 10 and CoDz = 5, level 3 is 20. Q, X, Z, Nx, Nz, i
    ''' and j are not declared here, so they must already be filled in before the call.
    ''' </summary>
    Private Sub Calc_ContourY()
        ' The default Form2 instance acts as a progress window; it is shown before the loops and
        ' hidden once they finish.
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        ' s, m, t and n flag whether the level crosses sides 1, 3, 2 and 4 of the current cell, v
        ' is their sum, and u is the next free slot in the output arrays.
        Dim k, m, n, s, t, v As Long
        Dim MinV, MaxV As Double
        Dim lv, u As Long, StartT, EndL As Double
        Dim pLx1, pLx2, pLy1, pLy2 As Double
        ' The local StartT shadows the text box of the same name, so Me. is needed to reach the
        ' control. Val gives 0 for text that does not begin with a number.
        StartT = Val(Me.StartT.Text)
        EndL = Val(Me.EndL.Text)
        ' Writing starts at slot 0, so after the loops u holds the number of stored points.
        u = 0
        ' CoDz is held outside this method, so the interval read here stays visible to other code
        ' after the run.
        CoDz = Val(Me.IntervalT.Text)
        ' k is the number of levels to trace; when it is 0 or negative the level loop below never
        ' runs and no points are produced.
        k = Val(Me.FaceNT.Text)
        ' Cells run only to Nx - 1 and Nz - 1 because each cell also reads the corner at i + 1 and
        ' j + 1.
        For i = 1 To Nx - 1
            For j = 1 To Nz - 1
                ' The level loop sits inside the cell loop, so all points for one cell are
                ' appended before the next cell, with levels in ascending lv order.
                For lv = 1 To k
                    ' The smallest and largest of the four corner values bound every value that
                    ' linear interpolation along the sides can produce. A level outside that
                    ' range, inclusive at both ends, cannot cross the cell.
                    MinV = Q(i, j) : MaxV = Q(i, j)
                    If MinV > Q(i + 1, j) Then MinV = Q(i + 1, j)
                    If MinV > Q(i, j + 1) Then MinV = Q(i, j + 1)
                    If MinV > Q(i + 1, j + 1) Then MinV = Q(i + 1, j + 1)

                    If MaxV < Q(i + 1, j) Then MaxV = Q(i + 1, j)
                    If MaxV < Q(i, j + 1) Then MaxV = Q(i, j + 1)
                    If MaxV < Q(i + 1, j + 1) Then MaxV = Q(i + 1, j + 1)

                    'Protect of not level projection how many point 
                    If (MinV <= StartT + CoDz * (lv - 1)) And (StartT + CoDz * (lv - 1) <= MaxV) Then
                        ' The three equalities chain together, so all four corners hold the same
                        ' value. Such a cell appends nothing, even when that value equals the
                        ' level.
                        If (Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0) Then
                            'Protect 4P same level
                        Else
                            ' Only the first flat side found, in the order side 1, 2, 3, 4, is
                            ' handled. A flat side adds its two end points only when it sits
                            ' exactly at the level; otherwise the cell adds nothing at this level
                            ' and the other sides are not examined.
                            If Q(i, j) - Q(i + 1, j) = 0 Then
                                'Side 1 same level
                                If Q(i, j) - (StartT + CoDz * (lv - 1)) = 0 Then
                                    ' Side 1 runs along Z(j) from X(i) to X(i+1); both ends go in
                                    ' as one segment.
                                    PxL(u) = X(i) : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                    PxL(u) = X(i + 1) : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                End If
                            Else
                                ' Side 2 is the edge at X(i) from Z(j) to Z(j+1).
                                If Q(i, j) - Q(i, j + 1) = 0 Then
                                    'Side 2 same level
                                    If Q(i, j) - (StartT + CoDz * (lv - 1)) = 0 Then
                                        PxL(u) = X(i) : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                        PxL(u) = X(i) : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                    End If
                                Else
                                    ' Side 3 is the edge at Z(j+1) from X(i) to X(i+1).
                                    If Q(i, j + 1) - Q(i + 1, j + 1) = 0 Then
                                        'Side 3 same level
                                        If Q(i, j + 1) - (StartT + CoDz * (lv - 1)) = 0 Then
                                            PxL(u) = X(i) : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                            PxL(u) = X(i + 1) : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                        End If
                                    Else
                                        ' Side 4 is the edge at X(i+1) from Z(j) to Z(j+1).
                                        ' Reaching the Else below means no side is flat, so none
                                        ' of the four divisions can divide by zero.
                                        If Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then
                                            'Side 4 same level
                                            If Q(i + 1, j) - (StartT + CoDz * (lv - 1)) = 0 Then
                                                PxL(u) = X(i + 1) : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                PxL(u) = X(i + 1) : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                            End If
                                        Else
                                            'Side 1
                                            pLx1 = (X(i + 1) - X(i)) * (StartT + CoDz * (lv - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                            'Side 2
                                            pLy1 = (Z(j + 1) - Z(j)) * (StartT + CoDz * (lv - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Z(j)
                                            'Side 3
                                            pLx2 = (X(i + 1) - X(i)) * (StartT + CoDz * (lv - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                            'Side 4
                                            pLy2 = (Z(j + 1) - Z(j)) * (StartT + CoDz * (lv - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Z(j)
                                            ' Each value above places the level on the full line
                                            ' through one side by linear interpolation. For
                                            ' example, with X(i) = 0, X(i+1) = 2, Q(i,j) = 10,
                                            ' Q(i+1,j) = 20 and level 15, pLx1 = 2 * 5 / 10 + 0 =
                                            ' 1. A result can fall outside the side when the level
                                            ' is not between that side's two corners, which the
                                            ' range tests below filter out.
                                            s = 0 : t = 0 : m = 0 : n = 0
                                            'Detect if height great via one side, s:k, t:m, m:t, n:s
                                            If (X(i) <= pLx1) And (pLx1 < X(i + 1)) Then s = s + 1
                                            ' Each range is half open, so for a grid whose
                                            ' coordinates grow with the index every corner belongs
                                            ' to exactly one side. (i,j) is counted by s, (i+1,j)
                                            ' by n, (i+1,j+1) by m and (i,j+1) by t. A level
                                            ' passing through a corner is therefore not counted
                                            ' twice by its two sides.
                                            If (X(i) < pLx2) And (pLx2 <= X(i + 1)) Then m = m + 1
                                            If (Z(j) < pLy1) And (pLy1 <= Z(j + 1)) Then t = t + 1
                                            If (Z(j) <= pLy2) And (pLy2 < Z(j + 1)) Then n = n + 1

                                            ' v counts the sides the level crosses. The branches
                                            ' below handle two, three and four crossings; any
                                            ' other count adds no points.
                                            v = s + m + t + n
                                            'the point is one side level 
                                            If v = 2 Then
                                                ' With exactly two crossings, the two interpolated
                                                ' points found are appended as one segment.
                                                If s = 1 Then
                                                    PxL(u) = pLx1 : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                                If m = 1 Then
                                                    PxL(u) = pLx2 : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                                If t = 1 Then
                                                    PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                                If n = 1 Then
                                                    PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                            Else
                                                'Treat special case if have 3 point at 1 side level rich the calculate precision
                                                If v = 3 Then
                                                    ' Three crossings where pLx1 equals X(i) mean the
                                                    ' level passes through corner (i,j), counted by s.
                                                    ' The side 1 point is dropped and the other two
                                                    ' flagged points form the segment.
                                                    If pLx1 - X(i) = 0 Then
                                                        If m = 1 Then
                                                            PxL(u) = pLx2 : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                        If t = 1 Then
                                                            PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                        If n = 1 Then
                                                            PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                    Else
                                                        ' Here the level passes through corner (i,j+1), so m
                                                        ' is 0 and t holds that corner. The s and n points
                                                        ' are appended and the corner point from side 2 is
                                                        ' left out. If neither corner test matches, three
                                                        ' crossings add nothing.
                                                        If pLx2 - X(i) = 0 Then
                                                            If s = 1 Then
                                                                PxL(u) = pLx1 : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            End If
                                                            If m = 1 Then
                                                                PxL(u) = pLx2 : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            End If
                                                            If n = 1 Then
                                                                PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' Four crossings form a saddle cell that holds two
                                                    ' separate line pieces. The side 1 point is paired
                                                    ' with whichever is nearer, the side 2 point or the
                                                    ' side 4 point, and the remaining two points form
                                                    ' the second segment.
                                                    If v = 4 Then
                                                        'check stright line pLx1 - X(i+1)
                                                        If ((pLx1 - X(i)) ^ 2 + (pLy1 - Z(j)) ^ 2) ^ 0.5 <= ((pLx1 - X(i + 1)) ^ 2 + (pLy2 - Z(j)) ^ 2) ^ 0.5 Then
                                                            'Line 1
                                                            PxL(u) = pLx1 : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            ' The first pair joins side 1 to side 2; the next
                                                            ' pair joins side 3 to side 4.
                                                            PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            'Line 2
                                                            PxL(u) = pLx2 : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        Else
                                                            'Line 1
                                                            PxL(u) = pLx1 : PyL(u) = Z(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            ' Here side 1 joins side 4, and the following pair
                                                            ' joins side 2 to side 3. Every branch appends 0, 2
                                                            ' or 4 points, so the arrays always hold whole
                                                            ' segments in consecutive pairs.
                                                            PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            'Line 2
                                                            PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            PxL(u) = pLx2 : PyL(u) = Z(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next lv
            Next j
            ' The progress value is set once per column of cells and tops out below 100, since i
            ' stops at Nx - 1. For example, with Nx = 50, the last value set is 98.
            Form2.ProgressBar1.Value = (i / Nx) * 100
        Next i
        ' Umax is the index of the last point written; if no level crossed any cell it becomes -1.
        Umax = u - 1
        ' The progress bar and its window are hidden again once every cell has been processed.
        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub
    ''' <summary>
    ''' Performs the same tracing as Calc_ContourY, but over the X–Y grid. The second coordinate
    ''' comes from Y and the cell count from Ny, while Q is indexed the same way, so the same level,
    ''' crossing and pairing rules apply.
    ''' </summary>
    Private Sub Calc_ContourZ()
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Dim k, m, n, s, t, v As Long
        Dim MinV, MaxV As Double
        Dim lv, u As Long, StartT, EndL As Double
        Dim pLx1, pLx2, pLy1, pLy2 As Double
        ' As in Calc_ContourY, Me. reaches the text boxes that the locals StartT and EndL hide.
        StartT = Val(Me.StartT.Text)
        EndL = Val(Me.EndL.Text)
        u = 0
        CoDz = Val(Me.IntervalT.Text)
        k = Val(Me.FaceNT.Text)
        For i = 1 To Nx - 1
            ' Columns run to Ny - 1 here because each cell reads Y(j + 1).
            For j = 1 To Ny - 1
                For lv = 1 To k
                    MinV = Q(i, j) : MaxV = Q(i, j)
                    If MinV > Q(i + 1, j) Then MinV = Q(i + 1, j)
                    If MinV > Q(i, j + 1) Then MinV = Q(i, j + 1)
                    If MinV > Q(i + 1, j + 1) Then MinV = Q(i + 1, j + 1)

                    If MaxV < Q(i + 1, j) Then MaxV = Q(i + 1, j)
                    If MaxV < Q(i, j + 1) Then MaxV = Q(i, j + 1)
                    If MaxV < Q(i + 1, j + 1) Then MaxV = Q(i + 1, j + 1)

                    'Protect of not level projection how many point
                    If (MinV <= StartT + CoDz * (lv - 1)) And (StartT + CoDz * (lv - 1) <= MaxV) Then
                        ' All four corners equal means the cell is flat and adds nothing, even at
                        ' its own level.
                        If (Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0) Then
                            'Protect 4P same level
                        Else
                            If Q(i, j) - Q(i + 1, j) = 0 Then
                                'Side 1 same level
                                If Q(i, j) - (StartT + CoDz * (lv - 1)) = 0 Then
                                    ' A flat side 1 exactly at the level adds its two ends, at
                                    ' Y(j), as one segment.
                                    PxL(u) = X(i) : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                    PxL(u) = X(i + 1) : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                End If
                            Else
                                If Q(i, j) - Q(i, j + 1) = 0 Then
                                    'Side 2 same level
                                    If Q(i, j) - (StartT + CoDz * (lv - 1)) = 0 Then
                                        PxL(u) = X(i) : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                        PxL(u) = X(i) : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                    End If
                                Else
                                    If Q(i, j + 1) - Q(i + 1, j + 1) = 0 Then
                                        'Side 3 same level
                                        If Q(i, j + 1) - (StartT + CoDz * (lv - 1)) = 0 Then
                                            PxL(u) = X(i) : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                            PxL(u) = X(i + 1) : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                        End If
                                    Else
                                        If Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then
                                            'Side 4 same level
                                            If Q(i + 1, j) - (StartT + CoDz * (lv - 1)) = 0 Then
                                                PxL(u) = X(i + 1) : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                PxL(u) = X(i + 1) : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                            End If
                                        Else
                                            'Side 1
                                            pLx1 = (X(i + 1) - X(i)) * (StartT + CoDz * (lv - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                            'Side 2
                                            pLy1 = (Y(j + 1) - Y(j)) * (StartT + CoDz * (lv - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Y(j)
                                            'Side 3
                                            pLx2 = (X(i + 1) - X(i)) * (StartT + CoDz * (lv - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                            'Side 4
                                            pLy2 = (Y(j + 1) - Y(j)) * (StartT + CoDz * (lv - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Y(j)
                                            ' These are the same interpolations as in the X–Z
                                            ' routine, with Y in place of Z along the second axis.
                                            ' The side checks above ensure no denominator is zero.
                                            s = 0 : t = 0 : m = 0 : n = 0
                                            'Detect if height great via one side, s:k, t:m, m:t, n:s
                                            If (X(i) <= pLx1) And (pLx1 < X(i + 1)) Then s = s + 1
                                            If (X(i) < pLx2) And (pLx2 <= X(i + 1)) Then m = m + 1
                                            If (Y(j) < pLy1) And (pLy1 <= Y(j + 1)) Then t = t + 1
                                            ' Half-open ranges give each corner to a single side,
                                            ' just as in Calc_ContourY.
                                            If (Y(j) <= pLy2) And (pLy2 < Y(j + 1)) Then n = n + 1

                                            v = s + m + t + n
                                            'the point is one side level
                                            If v = 2 Then
                                                If s = 1 Then
                                                    PxL(u) = pLx1 : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                                If m = 1 Then
                                                    PxL(u) = pLx2 : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                                If t = 1 Then
                                                    PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                                If n = 1 Then
                                                    PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                End If
                                            Else
                                                'Treat special case if have 3 point at 1 side level rich the calculate precision
                                                If v = 3 Then
                                                    ' The level passes through corner (i,j); its side 1
                                                    ' point is dropped to avoid a duplicate end point.
                                                    If pLx1 - X(i) = 0 Then
                                                        If m = 1 Then
                                                            PxL(u) = pLx2 : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                        If t = 1 Then
                                                            PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                        If n = 1 Then
                                                            PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                    Else
                                                        ' The level passes through corner (i,j+1), so only
                                                        ' the s and n points are kept as the segment.
                                                        If pLx2 - X(i) = 0 Then
                                                            If s = 1 Then
                                                                PxL(u) = pLx1 : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            End If
                                                            If m = 1 Then
                                                                PxL(u) = pLx2 : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            End If
                                                            If n = 1 Then
                                                                PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' In a saddle cell, the shorter link from the side 1
                                                    ' point decides how the four crossings are paired
                                                    ' into two segments.
                                                    If v = 4 Then
                                                        'check stright line pLx1 - X(i+1)
                                                        If ((pLx1 - X(i)) ^ 2 + (pLy1 - Y(j)) ^ 2) ^ 0.5 <= ((pLx1 - X(i + 1)) ^ 2 + (pLy2 - Y(j)) ^ 2) ^ 0.5 Then
                                                            'Line 1
                                                            PxL(u) = pLx1 : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            'Line 2
                                                            PxL(u) = pLx2 : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        Else
                                                            'Line 1
                                                            PxL(u) = pLx1 : PyL(u) = Y(j) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            PxL(u) = X(i + 1) : PyL(u) = pLy2 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            'Line 2
                                                            PxL(u) = X(i) : PyL(u) = pLy1 : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                            PxL(u) = pLx2 : PyL(u) = Y(j + 1) : PzL(u) = StartT + CoDz * (lv - 1) : u = u + 1
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next lv
            Next j
            ' Progress moves once per column and, as before, never quite reaches 100.
            Form2.ProgressBar1.Value = (i / Nx) * 100
        Next i
        ' Umax holds the last filled index and is -1 when nothing was found.
        Umax = u - 1
        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub
    ''' <summary>
    ''' Unchecks GridS3Ck whenever GridLineCk becomes checked, so the two options are never on
    ''' together.
    ''' </summary>
    Private Sub GridLineCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unchecking the other box raises its own CheckedChanged, but that handler acts only on a
        ' checked state, so the two handlers do not call each other back and forth.
        If GridLineCk.Checked Then GridS3Ck.Checked = False
    End Sub

    ''' <summary>
    ''' Mirrors GridLineCk_CheckedChanged: checking GridS3Ck clears GridLineCk.
    ''' </summary>
    Private Sub GridS3Ck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clearing the other box does nothing further, since its handler returns when its box is
        ' unchecked.
        If GridS3Ck.Checked Then GridLineCk.Checked = False
    End Sub
End Class
