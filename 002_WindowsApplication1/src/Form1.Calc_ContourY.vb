' Traces contour lines of the gridded value Q over the plane spanned by X and Z, one level at a
' time, at S, S + CoDz, S + 2·CoDz and so on for the count typed in FaceNT. Each grid cell is
' tested at each level: where the level lies between the cell's corner values, crossing points are
' linearly interpolated on its four edges. Those points are appended to PxL, PyL and PzL, holding
' X, Z and the level. Umax is left as the index of the last point written. Form2's progress bar is
' shown while the columns are scanned and hidden at the end.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works on the shared grid X, Z and Q and the shared counts Nx and Nz; PxL, PyL and PzL must
    ''' be sized for every point the scan can write, since Np only grows.
    ''' </summary>
    Private Sub Calc_ContourY()
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        ' Val gives 0 for text that does not start with a number, so an empty StartT makes the
        ' first level 0.
        Dim S As Double = Val(StartT.Text)
        Dim E As Double = Val(EndL.Text)
        Dim U, Np, Len As Long
        Dim Qmin, Qmax As Double
        Dim Xa, Ya, Za, Zb, D1, D2 As Double
        ' Np is the next free slot in PxL/PyL/PzL; it runs across all cells and levels, so points
        ' from each cell follow those of the cells before it.
        Np = 0
        ' CoDz is the spacing between levels, and level U is S + CoDz * (U - 1); for example S =
        ' 100, CoDz = 5 and U = 3 give 110.
        CoDz = Val(IntervalT.Text)
        Len = Val(FaceNT.Text)
        ' Cell (i, j) is the rectangle X(i)..X(i+1) by Z(j)..Z(j+1), so both loops stop one short
        ' of the grid size.
        For i = 1 To Nx - 1
            For j = 1 To Nz - 1
                If DEMCk.Checked = True Then        'DEMを修正した場合は異常値になる場合があるのでそのパスを回避する
                    ' When Z2D(i) or Z2D(i+1) lies below the cell's upper Z, the GoTo jumps to
                    ' skip1 and no level is traced in this cell.
                    If (Z2D(i) < Z(j + 1) Or Z2D(i + 1) < Z(j + 1)) Then GoTo skip1
                End If
                For U = 1 To Len
                    ' nn is cleared for each level and set to 100 when any of the four corners
                    ' equals 9.0E+150; such a cell gives no points at any level.
                    nn = 0
                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100
                    If nn = 0 Then
                        ' Qmin and Qmax are the smallest and largest corner values; a level
                        ' outside that range cannot cross the cell.
                        Qmin = Q(i, j)
                        Qmax = Q(i, j)
                        If Qmin > Q(i + 1, j) Then Qmin = Q(i + 1, j)
                        If Qmin > Q(i, j + 1) Then Qmin = Q(i, j + 1)
                        If Qmin > Q(i + 1, j + 1) Then Qmin = Q(i + 1, j + 1)
                        If Qmax < Q(i + 1, j) Then Qmax = Q(i + 1, j)
                        If Qmax < Q(i, j + 1) Then Qmax = Q(i, j + 1)
                        If Qmax < Q(i + 1, j + 1) Then Qmax = Q(i + 1, j + 1)
                        ' Both bounds are inclusive, so a level equal to a corner value still goes
                        ' through the edge tests.
                        If Qmin <= S + CoDz * (U - 1) And S + CoDz * (U - 1) <= Qmax Then
                            ' A cell whose four corners are equal gives no points here, even when
                            ' the level matches them.
                            If Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then
                                '補足なし（すでにあるのでスキップ）
                            Else
                                ' Bottom edge (Z = Z(j)) crossing Xa; when the edge is flat and
                                ' lies exactly on the level, its left end is used and Zb is set to
                                ' the bottom of the cell.
                                If Q(i + 1, j) - Q(i, j) = 0 And Q(i, j) = S + CoDz * (U - 1) Then
                                    Xa = X(i)
                                    Zb = Z(j)
                                ElseIf (Q(i, j) - S - CoDz * (U - 1)) * (Q(i + 1, j) - S - CoDz * (U - 1)) <= 0 Then
                                    ' The product test above is at most zero only when the level
                                    ' lies between the two end values, and a flat edge never
                                    ' reaches this line, so the divisor is nonzero; e.g. X(i) = 0,
                                    ' X(i+1) = 10, Q = 2 and 6, level 3 gives Xa = 10 * (3 - 2) /
                                    ' (6 - 2) + 0 = 2.5.
                                    Xa = (X(i + 1) - X(i)) * (S + CoDz * (U - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                Else
                                    ' Xmin - 1 marks "no crossing"; it fails the X(i) <= Xa test
                                    ' below as long as Xmin is no greater than X(i).
                                    Xa = Xmin - 1
                                End If

                                ' Left edge (X = X(i)) crossing Za, interpolated in Z; a flat edge
                                ' on the level puts Xa at X(i), replacing the bottom-edge result,
                                ' and Za at the top of the cell.
                                If Q(i, j + 1) - Q(i, j) = 0 And Q(i, j) = S + CoDz * (U - 1) Then
                                    Xa = X(i)
                                    Za = Z(j + 1)
                                ElseIf (Q(i, j + 1) - S - CoDz * (U - 1)) * (Q(i, j) - S - CoDz * (U - 1)) <= 0 Then
                                    Za = (Z(j + 1) - Z(j)) * (S + CoDz * (U - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Z(j)
                                Else
                                    Za = Zmin - 1
                                End If

                                ' Top edge (Z = Z(j+1)) crossing Ya, interpolated from Q(i, j+1)
                                ' toward Q(i+1, j+1); a flat edge on the level sets Za and Ya to
                                ' its two corners.
                                If Q(i + 1, j + 1) - Q(i, j + 1) = 0 And Q(i, j + 1) = S + CoDz * (U - 1) Then
                                    Za = Z(j + 1)
                                    Ya = X(i + 1)
                                ElseIf (Q(i + 1, j + 1) - S - CoDz * (U - 1)) * (Q(i, j + 1) - S - CoDz * (U - 1)) <= 0 Then
                                    Ya = (X(i + 1) - X(i)) * (S + CoDz * (U - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)
                                Else
                                    Ya = Xmin - 1
                                End If

                                ' Right edge (X = X(i+1)) crossing Zb; every branch of this block
                                ' assigns Zb, so it replaces any Zb set by the bottom-edge block.
                                If Q(i + 1, j + 1) - Q(i + 1, j) = 0 And Q(i + 1, j) = S + CoDz * (U - 1) Then
                                    Ya = X(i + 1)
                                    Zb = Z(j)
                                ElseIf (Q(i + 1, j + 1) - S - CoDz * (U - 1)) * (Q(i + 1, j) - S - CoDz * (U - 1)) <= 0 Then
                                    Zb = (Z(j + 1) - Z(j)) * (S + CoDz * (U - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Z(j)
                                Else
                                    Zb = Zmin - 1
                                End If

                                Dim N1, N2, N3, N4, Hantei As Long
                                N1 = 0
                                N2 = 0
                                N3 = 0
                                N4 = 0
                                ' The intervals are half-open in opposite directions so that, with
                                ' X and Z ascending, each corner is counted by one edge only:
                                ' bottom-left by N1, bottom-right by N4, top-right by N3, top-left
                                ' by N2.
                                If X(i) <= Xa And Xa < X(i + 1) Then N1 = N1 + 1
                                If X(i) < Ya And Ya <= X(i + 1) Then N3 = N3 + 1
                                If Z(j) < Za And Za <= Z(j + 1) Then N2 = N2 + 1
                                If Z(j) <= Zb And Zb < Z(j + 1) Then N4 = N4 + 1
                                ' Hantei counts the edges with an in-range crossing; with fewer
                                ' than two nothing is written for this level.
                                Hantei = N1 + N3 + N2 + N4
                                ' Two crossings form one segment, written as two consecutive
                                ' points in the order bottom, top, left, right.
                                If Hantei = 2 Then
                                    If N1 = 1 Then
                                        PxL(Np) = Xa
                                        PyL(Np) = Z(j)
                                        ' Every point of a segment carries the current level as
                                        ' its third coordinate.
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    End If
                                    If N3 = 1 Then
                                        PxL(Np) = Ya
                                        PyL(Np) = Z(j + 1)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    End If
                                    If N2 = 1 Then
                                        PxL(Np) = X(i)
                                        PyL(Np) = Za
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    End If
                                    If N4 = 1 Then
                                        PxL(Np) = X(i + 1)
                                        PyL(Np) = Zb
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    End If
                                ElseIf Hantei = 3 Then
                                    ' Both corners of this diagonal lie on the level, so only they
                                    ' are joined and the third crossing is not written.
                                    If Xa = X(i) And Ya = X(i + 1) Then         '[X(i),Z(j)]-[X(i+1),Z(j+1)] / [X(i),Z(j+1)]-[X(i+1),Z(j)]の場合（四隅を結ぶ 2通り）
                                        PxL(Np) = Xa
                                        PyL(Np) = Z(j)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = Ya
                                        PyL(Np) = Z(j + 1)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    ElseIf Za = Z(j + 1) And Zb = Z(j) Then
                                        PxL(Np) = X(i)
                                        PyL(Np) = Za
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = X(i + 1)
                                        PyL(Np) = Zb
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    ElseIf Zb = Z(j) And Ya = X(i + 1) Then     '[X(i+1),Z(j)]-[X(i),Z(j+1)] / [X(i),Z(j)]-[X(i+1),Z(j+1)]の場合（上記の重複の可能性を排除）
                                        D1 = ((Ya - X(i)) ^ 2 + (Z(j + 1) - Za) ^ 2) ^ 0.5
                                        D2 = ((X(i + 1) - X(i)) ^ 2 + (Zb - Za) ^ 2) ^ 0.5
                                        If D1 >= D2 Then
                                            PxL(Np) = X(i)
                                            PyL(Np) = Za
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = Ya
                                            PyL(Np) = Z(j + 1)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        ElseIf D2 > D1 Then
                                            PxL(Np) = X(i)
                                            PyL(Np) = Za
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = X(i + 1)
                                            PyL(Np) = Zb
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                    ElseIf Ya = X(i + 1) And Za = Z(j + 1) Then '[X(i),Z(j+1)]-[X(i+1),Z(j)] / [X(i+1),Z(j+1)]-[X(i),Z(j)]の場合（上記の重複の可能性を排除）
                                        ' Both top corners lie on the level; the bottom-edge point
                                        ' is joined to the farther of them, D1 measuring to the
                                        ' top-right corner and D2 to the top-left.
                                        D1 = ((Ya - Xa) ^ 2 + (Z(j + 1) - Z(j)) ^ 2) ^ 0.5
                                        D2 = ((X(i) - Xa) ^ 2 + (Za - Z(j)) ^ 2) ^ 0.5
                                        If D1 >= D2 Then
                                            PxL(Np) = Ya
                                            PyL(Np) = Z(j + 1)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = Xa
                                            PyL(Np) = Z(j)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        ElseIf D2 > D1 Then
                                            PxL(Np) = X(i)
                                            PyL(Np) = Za
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = Xa
                                            PyL(Np) = Z(j)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                    ElseIf Za = Z(j + 1) And Xa = X(i) Then     '[X(i),Z(j+1)]-[X(i),Z(j)] / [X(i+1),Z(j+1)]-[X(i+1),Z(j)]の場合（上記の重複の可能性を排除）
                                        ' Both left corners lie on the level; the right-edge point
                                        ' is joined to the farther of them, D1 measuring to the
                                        ' top-left corner and D2 to the bottom-left.
                                        D1 = ((X(i) - X(i + 1)) ^ 2 + (Za - Zb) ^ 2) ^ 0.5
                                        D2 = ((Xa - X(i + 1)) ^ 2 + (Z(j) - Zb) ^ 2) ^ 0.5
                                        If D1 >= D2 Then
                                            PxL(Np) = X(i)
                                            PyL(Np) = Za
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = X(i + 1)
                                            PyL(Np) = Zb
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        ElseIf D2 > D1 Then
                                            PxL(Np) = Xa
                                            PyL(Np) = Z(j)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = X(i + 1)
                                            PyL(Np) = Zb
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                    ElseIf Xa = X(i) And Zb = Z(j) Then         '[X(i),Z(j)]-[X(i),Z(j+1)] / [X(i+1),Z(j)]-[X(i+1),Z(j+1)]の場合（上記の重複の可能性を排除）
                                        ' Both bottom corners lie on the level; the top-edge point
                                        ' is joined to the farther of them, D1 measuring to the
                                        ' bottom-left corner and D2 to the bottom-right.
                                        D1 = ((Xa - Ya) ^ 2 + (Z(j) - Z(j + 1)) ^ 2) ^ 0.5
                                        D2 = ((X(i + 1) - Ya) ^ 2 + (Zb - Z(j + 1)) ^ 2) ^ 0.5
                                        If D1 >= D2 Then
                                            PxL(Np) = Xa
                                            PyL(Np) = Z(j)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = Ya
                                            PyL(Np) = Z(j + 1)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        ElseIf D2 > D1 Then
                                            PxL(Np) = X(i + 1)
                                            PyL(Np) = Zb
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                            PxL(Np) = Ya
                                            PyL(Np) = Z(j + 1)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                    Else
                                        ' Otherwise only crossings that do not sit on their edge's
                                        ' counted corner are written, so the number of points
                                        ' added here depends on how many of them lie strictly
                                        ' inside their edges.
                                        If N1 = 1 And Xa <> X(i) Then
                                            PxL(Np) = Xa
                                            PyL(Np) = Z(j)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                        If N3 = 1 And Ya <> X(i + 1) Then
                                            PxL(Np) = Ya
                                            PyL(Np) = Z(j + 1)
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                        If N2 = 1 And Za <> Z(j + 1) Then
                                            PxL(Np) = X(i)
                                            PyL(Np) = Za
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                        If N4 = 1 And Zb <> Z(j) Then
                                            PxL(Np) = X(i + 1)
                                            PyL(Np) = Zb
                                            PzL(Np) = S + CoDz * (U - 1)
                                            Np = Np + 1
                                        End If
                                    End If
                                ElseIf Hantei = 4 Then
                                    ' All four edges are crossed; the bottom point is paired with
                                    ' the nearer of the left and right points, giving segments
                                    ' bottom–left plus top–right, or else bottom–right plus
                                    ' left–top. For example, with X(i+1) = X(i) + 10, Xa = X(i) +
                                    ' 1 and Za = Zb = Z(j) + 2, the left distance is about 2.24
                                    ' against 9.22, so bottom joins left.
                                    If ((Xa - X(i)) ^ 2 + (Za - Z(j)) ^ 2) ^ 0.5 <= ((Xa - X(i + 1)) ^ 2 + (Zb - Z(j)) ^ 2) ^ 0.5 Then
                                        PxL(Np) = Xa
                                        PyL(Np) = Z(j)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = X(i)
                                        PyL(Np) = Za
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = Ya
                                        PyL(Np) = Z(j + 1)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = X(i + 1)
                                        PyL(Np) = Zb
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    Else
                                        PxL(Np) = Xa
                                        PyL(Np) = Z(j)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = X(i + 1)
                                        PyL(Np) = Zb
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = X(i)
                                        PyL(Np) = Za
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                        PxL(Np) = Ya
                                        PyL(Np) = Z(j + 1)
                                        PzL(Np) = S + CoDz * (U - 1)
                                        Np = Np + 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next U
skip1:
            Next j
            ' Progress is i / Nx as a percentage; i stops at Nx - 1, so it ends just under 100,
            ' e.g. 98 when Nx = 50.
            Form2.ProgressBar1.Value = i / (Nx) * 100
        Next i
        ' Umax is the index of the last point written, or -1 when no cell gave a point.
        Umax = Np - 1
        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub
End Class
