' Builds contour line points from a gridded surface. For every cell of the Q grid and every
' requested level, it finds where that level crosses the cell's four edges and appends the
' crossing points to the PxL, PyL and PzL arrays, mostly in consecutive pairs that form one
' segment each. The height stored in PzL is interpolated from the F2D grid, not from Q, so lines
' are traced on one field and tagged with values of another. Settings come from the form's text
' boxes, and the grids and coordinates come from form-level arrays. Umax is left as the index of
' the last stored point, and Form2's progress bar is shown only while the scan runs.
Imports System.Drawing.Drawing2D

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Level number Lev has the value StartV + CoDz * (Lev - 1), so StartV = 100, CoDz = 5 and Lev
    ''' = 3 give 110. PointCnt starts at zero on each call, so earlier points are overwritten, not
    ''' added to.
    ''' </summary>
    Private Sub Calc_ContourDEM()  '等高線を作る

        Form2.Visible = True  '進捗状況表示フォーム2を表示する
        Form2.ProgressBar1.Visible = True  'プログレスバーの表示

        ' Edge crossings use the names as they stand: xSW is an X on the Y(j) edge, yNE is a Y on
        ' the X(i) edge, ySE is an X on the Y(j+1) edge, and xSE is a Y on the X(i+1) edge.
        Dim Lev As Long, N3 As Long, K As Long, S As Long, Nt As Long, Lx As Long, PointCnt As Long, EndV As Double
        Dim LevN As Long
        Dim Ly As Double, StartV As Double
        Dim L1 As Double, L2 As Double
        Dim aa As Double
        Dim xSW As Double, xSE As Double, ySE As Double, yNE As Double


        StartV = Val(StartT.Text) '始点を取得
        EndV = Val(EndL.Text)  '終点を取得
        PointCnt = 0

        '等高線間隔を取得

        CoDz = Val(IntervalT.Text)
        ' The level count is read into N3, but N3 is reused below as the per-cell crossing count.
        N3 = Val(FaceNT.Text)  '要素数
        ' LevN keeps the level count for the loop bound, because N3 is overwritten inside the
        ' loop.
        LevN = N3


        ' Cells run from index 1 to Nx - 1 and 1 to Ny - 1, and each uses corners i, i + 1, j and
        ' j + 1, so the grids must have valid data up to Nx and Ny.
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For Lev = 1 To LevN '等高線を作る
                    nn = 0
                    ' A cell with any corner equal to 9 * 10 ^ 150 is left out for every level.
                    If Q(i, j) = 9 * 10 ^ 150 Then nn = 100
                    If Q(i + 1, j) = 9 * 10 ^ 150 Then nn = 100
                    If Q(i + 1, j + 1) = 9 * 10 ^ 150 Then nn = 100
                    If Q(i, j + 1) = 9 * 10 ^ 150 Then nn = 100
                    If nn = 0 Then
                        Ly = Q(i, j)
                        aa = Q(i, j)
                        If Ly > Q(i + 1, j) Then Ly = Q(i + 1, j)
                        If Ly > Q(i, j + 1) Then Ly = Q(i, j + 1)
                        If Ly > Q(i + 1, j + 1) Then Ly = Q(i + 1, j + 1)
                        If aa < Q(i + 1, j) Then aa = Q(i + 1, j)
                        If aa < Q(i, j + 1) Then aa = Q(i, j + 1)
                        If aa < Q(i + 1, j + 1) Then aa = Q(i + 1, j + 1)
                        ' Ly is the lowest and aa the highest of the four corners. A level is
                        ' processed only if it lies within that range, and both ends count.
                        If Ly <= StartV + CoDz * (Lev - 1) And StartV + CoDz * (Lev - 1) <= aa Then

                            ' When all four corners are equal, the cell is flat. The only level
                            ' that can pass the range test is that value itself, and no points are
                            ' added.
                            If (Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0) Then '四辺が重なった時は何もしない
                            Else
                                ' If the Y(j) edge is flat at exactly the level, the crossing is
                                ' put at the X(i) corner. Here the ElseIf test does not catch it,
                                ' because it would divide by zero.
                                If Q(i + 1, j) - Q(i, j) = 0 And Q(i, j) = StartV + CoDz * (Lev - 1) Then
                                    xSW = X(i) : xSE = Y(j)
                                ElseIf (Q(i, j) - StartV - CoDz * (Lev - 1)) * (Q(i + 1, j) - StartV - CoDz * (Lev - 1)) <= 0 Then

                                    ' The ElseIf's product is zero or negative only when the level
                                    ' lies between the two corner values. Equal corners reach it
                                    ' only if they equal the level, which the branch above
                                    ' handles, so this division never has a zero divisor. For
                                    ' example, X = 10..20, Q = 100..120 and level 105 give xSW =
                                    ' 12.5.
                                    xSW = (X(i + 1) - X(i)) * (StartV + CoDz * (Lev - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + X(i)
                                Else
                                    ' With no crossing, the value is set below Xmin, so the count
                                    ' tests below leave this edge out as long as X(i) is not below
                                    ' Xmin.
                                    xSW = Xmin - 1

                                End If
                                ' The same flat-edge and sign rules are applied to the X(i) edge,
                                ' this time with Y positions.
                                If Q(i, j + 1) - Q(i, j) = 0 And Q(i, j) = StartV + CoDz * (Lev - 1) Then
                                    xSW = X(i) : yNE = Y(j + 1)
                                ElseIf (Q(i, j + 1) - StartV - CoDz * (Lev - 1)) * (Q(i, j) - StartV - CoDz * (Lev - 1)) <= 0 Then
                                    yNE = (Y(j + 1) - Y(j)) * (StartV + CoDz * (Lev - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Y(j)

                                Else
                                    ' Here a value below Ymin stands for "no crossing", in the
                                    ' same way as Xmin - 1 on the X edges.
                                    yNE = Ymin - 1

                                End If
                                ' The Y(j+1) edge is handled the same way, interpolating in X from
                                ' the corner at X(i).
                                If Q(i + 1, j + 1) - Q(i, j + 1) = 0 And Q(i, j + 1) = StartV + CoDz * (Lev - 1) Then
                                    yNE = Y(j + 1) : ySE = X(i + 1)
                                ElseIf (Q(i + 1, j + 1) - StartV - CoDz * (Lev - 1)) * (Q(i, j + 1) - StartV - CoDz * (Lev - 1)) <= 0 Then
                                    ySE = (X(i + 1) - X(i)) * (StartV + CoDz * (Lev - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + X(i)

                                Else
                                    ySE = Xmin - 1

                                End If
                                ' The X(i+1) edge is handled the same way, interpolating in Y from
                                ' the corner at Y(j).
                                If Q(i + 1, j + 1) - Q(i + 1, j) = 0 And Q(i + 1, j) = StartV + CoDz * (Lev - 1) Then
                                    ySE = X(i + 1) : xSE = Y(j)
                                ElseIf (Q(i + 1, j + 1) - StartV - CoDz * (Lev - 1)) * (Q(i + 1, j) - StartV - CoDz * (Lev - 1)) <= 0 Then
                                    xSE = (Y(j + 1) - Y(j)) * (StartV + CoDz * (Lev - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Y(j)

                                Else
                                    xSE = Ymin - 1

                                End If
                                K = 0
                                S = 0
                                Nt = 0
                                Lx = 0
                                ' Each edge test is half-open at a different end, so each corner
                                ' counts on just one edge. Corner (i, j) counts for xSW, (i + 1,
                                ' j) for xSE, (i + 1, j + 1) for ySE and (i, j + 1) for yNE. A
                                ' level passing through a corner therefore is not counted twice.
                                If X(i) <= xSW And xSW < X(i + 1) Then K = K + 1 '交点の個数判定
                                If X(i) < ySE And ySE <= X(i + 1) Then Nt = Nt + 1
                                If Y(j) < yNE And yNE <= Y(j + 1) Then S = S + 1
                                If Y(j) <= xSE And xSE < Y(j + 1) Then Lx = Lx + 1
                                ' A count of 0 or 1 matches none of the branches below. For
                                ' example, a level that only touches a single corner adds no
                                ' point.
                                N3 = K + Nt + S + Lx

                                ' With two crossings, one segment is stored as two consecutive
                                ' points, in the fixed order Y(j), Y(j+1), X(i), X(i+1) edge.
                                If N3 = 2 Then '交点が2の時
                                    If K = 1 Then
                                        ' PzL is interpolated linearly from F2D along the same
                                        ' edge. With F2D = 2 and 6 at the ends and xSW = 12.5 on
                                        ' 10..20, the value is 2 + 4 * 0.25 = 3.
                                        PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = (F2D(i + 1, j) - F2D(i, j)) * (xSW - X(i)) / (X(i + 1) - X(i)) + F2D(i, j) : PointCnt = PointCnt + 1
                                    End If

                                    If Nt = 1 Then
                                        PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i, j + 1)) * (ySE - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1) : PointCnt = PointCnt + 1
                                    End If
                                    If S = 1 Then
                                        PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = (F2D(i, j + 1) - F2D(i, j)) * (yNE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j) : PointCnt = PointCnt + 1
                                    End If
                                    If Lx = 1 Then
                                        PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i + 1, j)) * (xSE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j) : PointCnt = PointCnt + 1
                                    End If

                                ElseIf N3 = 3 Then '交点が3の時
                                    ' Three crossings mean at least one corner lies exactly on the
                                    ' level. The first two cases are opposite corners on the
                                    ' level, and that diagonal is stored with the corner F2D
                                    ' values.
                                    If xSW = X(i) And ySE = X(i + 1) Then
                                        PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = F2D(i, j) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = F2D(i + 1, j + 1) : PointCnt = PointCnt + 1
                                    ElseIf yNE = Y(j + 1) And xSE = Y(j) Then
                                        PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = F2D(i, j + 1) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = F2D(i + 1, j) : PointCnt = PointCnt + 1

                                    ElseIf xSE = Y(j) And ySE = X(i + 1) Then
                                        ' Both X(i+1) corners lie on the level. L1 and L2 measure
                                        ' from the X(i) crossing to each of them, and the segment
                                        ' goes to the farther corner; on a tie, the Y(j+1) corner
                                        ' is used.
                                        L1 = ((ySE - X(i)) ^ 2 + (Y(j + 1) - yNE) ^ 2) ^ 0.5
                                        L2 = ((X(i + 1) - X(i)) ^ 2 + (xSE - yNE) ^ 2) ^ 0.5
                                        If L1 >= L2 Then
                                            PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = (F2D(i, j + 1) - F2D(i, j)) * (yNE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = F2D(i + 1, j + 1) : PointCnt = PointCnt + 1
                                        ElseIf L2 > L1 Then
                                            PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = (F2D(i, j + 1) - F2D(i, j)) * (yNE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = F2D(i + 1, j) : PointCnt = PointCnt + 1

                                        End If
                                    ElseIf ySE = X(i + 1) And yNE = Y(j + 1) Then
                                        ' Both Y(j+1) corners lie on the level. The Y(j) crossing
                                        ' is joined to whichever of them is farther, and a tie
                                        ' picks the X(i+1) corner.
                                        L1 = ((ySE - xSW) ^ 2 + (Y(j + 1) - Y(j)) ^ 2) ^ 0.5
                                        L2 = ((X(i) - xSW) ^ 2 + (yNE - Y(j)) ^ 2) ^ 0.5
                                        If L1 >= L2 Then
                                            PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = F2D(i + 1, j + 1) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = (F2D(i + 1, j) - F2D(i, j)) * (xSW - X(i)) / (X(i + 1) - X(i)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        ElseIf L2 > L1 Then
                                            PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = F2D(i, j + 1) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = (F2D(i + 1, j) - F2D(i, j)) * (xSW - X(i)) / (X(i + 1) - X(i)) + F2D(i, j) : PointCnt = PointCnt + 1

                                        End If
                                    ElseIf yNE = Y(j + 1) And xSW = X(i) Then
                                        ' Both X(i) corners lie on the level. The X(i+1) crossing
                                        ' is joined to the farther one, and a tie picks the Y(j+1)
                                        ' corner.
                                        L1 = ((X(i) - X(i + 1)) ^ 2 + (yNE - xSE) ^ 2) ^ 0.5
                                        L2 = ((xSW - X(i + 1)) ^ 2 + (Y(j) - xSE) ^ 2) ^ 0.5
                                        If L1 >= L2 Then
                                            PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = F2D(i, j + 1) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i + 1, j)) * (xSE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j) : PointCnt = PointCnt + 1
                                        ElseIf L2 > L1 Then
                                            PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = F2D(i, j) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i + 1, j)) * (xSE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j) : PointCnt = PointCnt + 1

                                        End If
                                    ElseIf xSW = X(i) And xSE = Y(j) Then
                                        ' Both Y(j) corners lie on the level. The Y(j+1) crossing
                                        ' is joined to the farther one, and a tie picks the X(i)
                                        ' corner.
                                        L1 = ((xSW - ySE) ^ 2 + (Y(j) - Y(j + 1)) ^ 2) ^ 0.5
                                        L2 = ((X(i + 1) - ySE) ^ 2 + (xSE - Y(j + 1)) ^ 2) ^ 0.5
                                        If L1 >= L2 Then
                                            PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = F2D(i, j) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i, j + 1)) * (ySE - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1) : PointCnt = PointCnt + 1
                                        ElseIf L2 > L1 Then
                                            PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = F2D(i + 1, j) : PointCnt = PointCnt + 1
                                            PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i, j + 1)) * (ySE - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1) : PointCnt = PointCnt + 1

                                        End If

                                    Else

                                        ' In the remaining three-crossing cases, a crossing is
                                        ' stored only if it is not at the corner that its edge's
                                        ' count test includes. Corner points are dropped here, and
                                        ' only crossings inside edges are kept.
                                        If Nt = 1 And ySE <> X(i + 1) Then
                                            PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i, j + 1)) * (ySE - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1) : PointCnt = PointCnt + 1
                                        End If
                                        If S = 1 And yNE <> Y(j + 1) Then
                                            PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = (F2D(i, j + 1) - F2D(i, j)) * (yNE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        End If
                                        If Lx = 1 And xSE <> Y(j) Then
                                            PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i + 1, j)) * (xSE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j) : PointCnt = PointCnt + 1
                                        End If
                                        If K = 1 And xSW <> X(i) Then
                                            PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = (F2D(i + 1, j) - F2D(i, j)) * (xSW - X(i)) / (X(i + 1) - X(i)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        End If

                                    End If
                                ElseIf N3 = 4 Then '交点が4の時
                                    ' Four crossings form a saddle. The Y(j) crossing is paired
                                    ' with the nearer of the X(i) and X(i+1) crossings. For
                                    ' example, on a unit cell with xSW = 0.2, yNE = 0.3 and xSE =
                                    ' 0.8, the distances are 0.36 and 1.13. That gives the
                                    ' segments Y(j)–X(i) and Y(j+1)–X(i+1).
                                    If ((xSW - X(i)) ^ 2 + (yNE - Y(j)) ^ 2) ^ 0.5 <= ((xSW - X(i + 1)) ^ 2 + (xSE - Y(j)) ^ 2) ^ 0.5 Then
                                        PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = (F2D(i + 1, j) - F2D(i, j)) * (xSW - X(i)) / (X(i + 1) - X(i)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = (F2D(i, j + 1) - F2D(i, j)) * (yNE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i, j + 1)) * (ySE - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i + 1, j)) * (xSE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j) : PointCnt = PointCnt + 1

                                    Else
                                        ' Otherwise the pairing is Y(j)–X(i+1) and X(i)–Y(j+1), so
                                        ' the two segments still come as consecutive point pairs.
                                        PxL(PointCnt) = xSW : PyL(PointCnt) = Y(j) : PzL(PointCnt) = (F2D(i + 1, j) - F2D(i, j)) * (xSW - X(i)) / (X(i + 1) - X(i)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = X(i + 1) : PyL(PointCnt) = xSE : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i + 1, j)) * (xSE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i + 1, j) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = X(i) : PyL(PointCnt) = yNE : PzL(PointCnt) = (F2D(i, j + 1) - F2D(i, j)) * (yNE - Y(j)) / (Y(j + 1) - Y(j)) + F2D(i, j) : PointCnt = PointCnt + 1
                                        PxL(PointCnt) = ySE : PyL(PointCnt) = Y(j + 1) : PzL(PointCnt) = (F2D(i + 1, j + 1) - F2D(i, j + 1)) * (ySE - X(i)) / (X(i + 1) - X(i)) + F2D(i, j + 1) : PointCnt = PointCnt + 1

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            ' Progress is updated once per column of cells, as a percentage of Nx. The last update
            ' is (Nx - 1) / Nx * 100, so the bar never quite reaches 100.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next
        ' Umax is the index of the last stored point, not a count, and it is -1 when no point was
        ' found.
        Umax = PointCnt - 1 '等高線両端点の数を保存

        Form2.ProgressBar1.Visible = False 'プログレスバーの表示を消す
        Form2.Visible = False '進捗状況表示フォーム2を消す

    End Sub

#Region "Visual Basic Form \ 設計サポートで生成されたコード"

#End Region

End Class
