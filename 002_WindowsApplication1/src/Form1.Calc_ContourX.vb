' Builds two-dimensional grids from the three-dimensional value array F and traces contour lines
' through them. ZOP_Calc interpolates F at the depth typed in DanmenT into the grid Q. It can swap
' in values taken at the ground surface F2D, and then sorts each grid point into a colour band in
' CLF. Calc_ContourX reads Q as a grid over Y and Z and finds where each requested level crosses
' the edges of every cell. It appends those crossing points to PxL, PyL and PzL and leaves the
' index of the last point in Umax. Q must hold data, and the three point arrays must already be
' sized for every point, before Calc_ContourX runs.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Crossing points found by Calc_ContourX, one point per index: the horizontal coordinate, the
    ''' vertical coordinate and the contour level. They are never resized here, so writing past
    ''' their allocated length fails.
    ''' </summary>
    Dim PxL(), PyL(), PzL() As Double
    ''' <summary>
    ''' Index of the last stored crossing point; it is -1 when no crossing was found.
    ''' </summary>
    Dim Umax As Long
    ''' <summary>
    ''' Spacing between successive contour levels, read from IntervalT.
    ''' </summary>
    Dim CoDz As Double

    ''' <summary>
    ''' Fills Q with values on a horizontal section at the depth in DanmenT, optionally replaces
    ''' them with values at the ground surface, and classifies every point into a colour band in
    ''' CLF.
    ''' </summary>
    Private Sub ZOP_Calc()
        Dim kt As Long
        Dim ke As Long

        ' ReDim discards the previous grids on every call, but the loops below fill only indices 1
        ' to Nx and 1 to Ny, so row and column 0 stay 0.
        ReDim Q(Nx, Ny)      '一時計算用の印字変数Qを配列にする
        ReDim CLF(Nx, Ny)

        ' Finds the layer pair that brackets the depth. Setting k to Nz - 1 ends the loop after
        ' the first match, so a depth lying exactly on a layer boundary takes the upper pair. If
        ' no layer matches, ke stays 0 and every Q becomes no-data below.
        For k = 1 To Nz - 1
            If Zmin + Dz * (k - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Zmin + Dz * k Then
                kt = k        'Z指定時の指定階の断面深さに該当する上と下の階を算出
                ke = k + 1
                k = Nz - 1
            End If
        Next
        ' iso receives ke, which is 0 when no layer bracketed the depth.
        iso = ke

        For i = 1 To Nx '指定された断面の水量をQに代入する
            For j = 1 To Ny
                ' 9.0E+150 is treated throughout as a no-data marker. If either bracketing layer
                ' lacks data, or no layer brackets the depth, the section point does too.
                If ke = 0 OrElse F(i, j, ke) = 9.0E+150 Or F(i, j, kt) = 9.0E+150 Then
                    Q(i, j) = 9.0E+150
                Else
                    ' Linear interpolation between the two layers. For example, with F(kt)=10,
                    ' F(ke)=20, Z(kt)=100, Z(ke)=110 and a depth of 105:
                    ' (10-20)*(105-100)/(100-110)+10 = 15.
                    Q(i, j) = (F(i, j, kt) - F(i, j, ke)) * (Val(DanmenT.Text) - Z(kt)) / (Z(kt) - Z(ke)) + F(i, j, kt)
                End If
            Next
        Next

        ' Where the section depth is at or below the ground value F2D, Q is replaced by the value
        ' interpolated at F2D itself.
        If DEMCk.Checked = True Then        '地盤線以下を除く場合

            For i = 1 To Nx '2水量コンター図法での地盤線以下の処理
                For j = 1 To Ny
                    ' This branch lowers the shared F2D to the section depth and leaves Q as it
                    ' is, so any later use of F2D sees the clipped value.
                    If Val(DanmenT.Text) < F2D(i, j) Then
                        F2D(i, j) = Val(DanmenT.Text)
                    ElseIf Val(DanmenT.Text) >= F2D(i, j) Then
                        ' A ground value below Zmin lies outside the layer range, so the point is
                        ' marked as no-data.
                        If Zmin > F2D(i, j) Then
                            Q(i, j) = 9.0E+150
                        Else
                            ' Looks for the layer that contains F2D. Exit For happens only after a
                            ' successful interpolation, so when a layer pair holds no-data the
                            ' scan goes on. On a shared boundary, the next pair can then overwrite
                            ' the no-data mark.
                            For k = 1 To Nz
                                If Zmin + Dz * (k - 1) <= F2D(i, j) And F2D(i, j) <= Zmin + Dz * k Then
                                    If F(i, j, k + 1) = 9.0E+150 Or F(i, j, k) = 9.0E+150 Then
                                        Q(i, j) = 9.0E+150
                                    Else
                                        Q(i, j) = (F(i, j, k + 1) - F(i, j, k)) * (F2D(i, j) - Z(k + 1)) / (Z(k + 1) - Z(k)) + F(i, j, k + 1)
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            Next
        End If

        ' Colour banding is skipped entirely when DanmenCk is checked, and CLF then stays all 0.
        If DanmenCk.Checked = False Then

            ' Band width. For example, Sta=0, Ed=100 and ColorNo=10 give CoDf=10.
            CoDf = (Ed - Sta) / ColorNo

            '等値線係数CLFへの代入
            For i = 1 To Nx
                For j = 1 To Ny
                    ' Class 0 marks no-data. Values below Sta fall into class 1, and values at or
                    ' above the start of the top band fall into class ColorNo. With the numbers
                    ' above, Q=-5 gives 1, Q=35 gives 4 and Q=95 gives 10.
                    If Q(i, j) = 9.0E+150 Then
                        CLF(i, j) = 0
                    ElseIf Q(i, j) < Sta Then
                        CLF(i, j) = 1
                    ElseIf Q(i, j) >= Sta + CoDf * (ColorNo - 1) Then
                        CLF(i, j) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Sta + CoDf * (n - 1) <= Q(i, j) And Q(i, j) < Sta + CoDf * n Then
                                CLF(i, j) = n
                            End If
                        Next
                    End If
                Next
                ' Progress advances once per row, reaching 100 at i = Nx.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next

        End If

    End Sub

    ''' <summary>
    ''' Traces contour levels through Q, treated as cells between (Y(i), Z(j)) and (Y(i+1), Z(j+1)),
    ''' and appends each edge crossing to the point arrays.
    ''' </summary>
    Private Sub Calc_ContourX()
        Dim x, yz, y1 As Double
        Dim c, d, e, f, g As Long
        Dim h, l, r, r1, na, nb As Double
        Dim nt, iq, cnt As Long
        Dim qs As Double
        ' Form2 serves only as a progress display while the trace runs and is hidden again at the
        ' end.
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        ' Level nt equals r + CoDz*(nt-1). For example, r=10, CoDz=5 and c=3 trace the levels 10,
        ' 15 and 20.
        r = Val(StartT.Text)
        qs = Val(EndL.Text)
        cnt = 0
        CoDz = Val(IntervalT.Text)         '等値線情報入力部の指定された等値線間隔の読込
        c = Val(FaceNT.Text)          '等値線を描く面数の指定された値の読込
        For i = 1 To Ny - 1
            For j = 1 To Nz - 1
                If DEMCk.Checked = True Then
                    ' With DEMCk checked, a cell is skipped whenever Z2D at either of its columns
                    ' is below the cell's top Z(j+1).
                    If Z2D(i) < Z(j + 1) Or Z2D(i + 1) < Z(j + 1) Then
                        Continue For
                    End If
                End If

                For nt = 1 To c
                    ' nn becomes 100 when any corner holds no-data, and such a cell gets no
                    ' crossings.
                    nn = 0

                    If Q(i, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j) = 9.0E+150 Then nn = 100
                    If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                    If Q(i, j + 1) = 9.0E+150 Then nn = 100

                    If nn = 0 Then
                        ' h ends as the smallest corner value and l as the largest, so the level
                        ' can only cross the cell when h <= level <= l.
                        h = Q(i, j)          '等値線値範囲抽出用の最大値と最小値の算出
                        l = Q(i, j)
                        If h > Q(i + 1, j) Then h = Q(i + 1, j)
                        If h > Q(i, j + 1) Then h = Q(i, j + 1)
                        If h > Q(i + 1, j + 1) Then h = Q(i + 1, j + 1)
                        If l < Q(i + 1, j) Then l = Q(i + 1, j)
                        If l < Q(i, j + 1) Then l = Q(i, j + 1)
                        If l < Q(i + 1, j + 1) Then l = Q(i + 1, j + 1)

                        If h <= (r + CoDz * (nt - 1)) And (r + CoDz * (nt - 1)) <= l Then
                            ' When all four corners are equal, every edge would lie on the level.
                            ' GoTo n1 lands on the Next of the level loop, so the cell is skipped
                            ' for this level only.
                            If Q(i, j) - Q(i, j + 1) = 0 And Q(i, j) - Q(i + 1, j) = 0 And Q(i + 1, j) - Q(i + 1, j + 1) = 0 Then
                                GoTo n1
                            End If

                            ' An edge lying flat at the level gives both of its corners as
                            ' crossings. A later block may overwrite x, yz, y1 or r1 set here.
                            If Q(i + 1, j) - Q(i, j) = 0 And Q(i, j) = (r + CoDz * (nt - 1)) Then
                                x = Y(i) : r1 = Z(j)
                            Else
                                ' A product of zero or less means the level lies between the two
                                ' corners of the bottom edge. Equal corners can reach this
                                ' division only when both already equal the level, a case the
                                ' branch above takes, so the denominator is never 0 here. Example:
                                ' Y=0..10, Q=2 and 6, level 3 gives x=2.5.
                                If (Q(i, j) - r - CoDz * (nt - 1)) * (Q(i + 1, j) - r - CoDz * (nt - 1)) <= 0 Then
                                    x = (Y(i + 1) - Y(i)) * (r + CoDz * (nt - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + Y(i)
                                Else
                                    ' A value below Ymin marks no crossing on this edge, so the
                                    ' range tests below reject it.
                                    x = Ymin - 1
                                End If
                            End If


                            If Q(i, j + 1) - Q(i, j) = 0 And Q(i, j) = (r + CoDz * (nt - 1)) Then
                                x = Y(i) : yz = Z(j + 1)
                            Else
                                If (Q(i, j + 1) - r - CoDz * (nt - 1)) * (Q(i, j) - r - CoDz * (nt - 1)) <= 0 Then
                                    ' yz is the crossing on the left edge (Y(i)), interpolated in
                                    ' Z.
                                    yz = (Z(j + 1) - Z(j)) * (r + CoDz * (nt - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Z(j)
                                Else
                                    yz = Zmin - 1
                                End If
                            End If

                            If Q(i + 1, j + 1) - Q(i, j + 1) = 0 And Q(i, j + 1) = (r + CoDz * (nt - 1)) Then
                                yz = Z(j + 1) : y1 = Y(i + 1)
                            Else
                                If (Q(i + 1, j + 1) - r - CoDz * (nt - 1)) * (Q(i, j + 1) - r - CoDz * (nt - 1)) <= 0 Then
                                    ' y1 is the crossing on the top edge (Z(j+1)), interpolated in
                                    ' Y from the corner at Y(i).
                                    y1 = (Y(i + 1) - Y(i)) * (r + CoDz * (nt - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + Y(i)
                                Else
                                    y1 = Ymin - 1
                                End If
                            End If

                            If Q(i + 1, j + 1) - Q(i + 1, j) = 0 And Q(i + 1, j) = (r + CoDz * (nt - 1)) Then
                                y1 = Y(i + 1) : r1 = Z(j)
                            Else
                                If (Q(i + 1, j + 1) - r - CoDz * (nt - 1)) * (Q(i + 1, j) - r - CoDz * (nt - 1)) <= 0 Then
                                    ' r1 is the crossing on the right edge (Y(i+1)), interpolated
                                    ' in Z.
                                    r1 = (Z(j + 1) - Z(j)) * (r + CoDz * (nt - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Z(j)
                                Else
                                    r1 = Zmin - 1
                                End If
                            End If

                            d = 0
                            e = 0
                            f = 0
                            g = 0

                            ' The inclusive and exclusive ends differ per edge so that a level
                            ' passing exactly through a corner is counted by exactly one edge: x
                            ' owns the lower-left corner, r1 the lower-right, y1 the upper-right
                            ' and yz the upper-left.
                            If Y(i) <= x And x < Y(i + 1) Then
                                d = d + 1
                            End If

                            If Y(i) < y1 And y1 <= Y(i + 1) Then
                                f = f + 1
                            End If

                            If Z(j) < yz And yz <= Z(j + 1) Then
                                e = e + 1
                            End If


                            If Z(j) <= r1 And r1 < Z(j + 1) Then
                                g = g + 1
                            End If

                            ' iq counts the edges with a valid crossing. A count of 0 or 1 stores
                            ' nothing.
                            iq = d + f + e + g
                            ' Two crossings form one segment, and both points are appended.
                            If iq = 2 Then
                                If d = 1 Then
                                    PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                End If
                                If f = 1 Then
                                    PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                End If
                                If e = 1 Then
                                    PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                End If
                                If g = 1 Then
                                    PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                End If

                            ElseIf iq = 3 Then
                                ' With three counted crossings, at least one lies on a corner.
                                ' When two of them sit on opposite corners, the diagonal between
                                ' those corners is stored.
                                If x = Y(i) And y1 = Y(i + 1) Then
                                    PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1

                                ElseIf yz = Z(j + 1) And r1 = Z(j) Then
                                    PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1

                                ElseIf r1 = Z(j) And y1 = Y(i + 1) Then
                                    ' Both corners of the right edge are counted. The one farther
                                    ' from the left-edge crossing is paired with it, and the upper
                                    ' corner wins a tie.
                                    na = ((y1 - Y(i)) ^ 2 + (Z(j + 1) - yz) ^ 2) ^ 0.5
                                    nb = ((Y(i + 1) - Y(i)) ^ 2 + (r1 - yz) ^ 2) ^ 0.5
                                    If na >= nb Then
                                        PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1

                                    ElseIf nb > na Then
                                        PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If

                                ElseIf y1 = Y(i + 1) And yz = Z(j + 1) Then
                                    ' Here the two candidates are both compared by distance from
                                    ' the bottom-edge crossing x, and the farther one is again
                                    ' stored.
                                    na = ((y1 - x) ^ 2 + (Z(j + 1) - Z(j)) ^ 2) ^ 0.5
                                    nb = ((Y(i) - x) ^ 2 + (yz - Z(j)) ^ 2) ^ 0.5
                                    If na >= nb Then
                                        PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    ElseIf nb > na Then
                                        PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If

                                ElseIf yz = Z(j + 1) And x = Y(i) Then
                                    na = ((Y(i) - Y(i + 1)) ^ 2 + (yz - r1) ^ 2) ^ 0.5
                                    nb = ((x - Y(i + 1)) ^ 2 + (Z(j) - r1) ^ 2) ^ 0.5
                                    If na >= nb Then
                                        PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    ElseIf nb > na Then
                                        PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If

                                ElseIf x = Y(i) And r1 = Z(j) Then
                                    na = ((x - y1) ^ 2 + (Z(j) - Z(j + 1)) ^ 2) ^ 0.5
                                    nb = ((Y(i + 1) - y1) ^ 2 + (r1 - Z(j + 1)) ^ 2) ^ 0.5
                                    If na >= nb Then
                                        PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1

                                    ElseIf nb > na Then
                                        PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                        PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If

                                Else
                                    ' In the remaining three-crossing cases, points that sit
                                    ' exactly on their owned corner are dropped, and only
                                    ' crossings strictly inside an edge are kept.
                                    If f = 1 And y1 <> Y(i + 1) Then
                                        PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If
                                    If e = 1 And yz <> Z(j + 1) Then
                                        PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If
                                    If g = 1 And r1 <> Z(j) Then
                                        PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If
                                    If d = 1 And x <> Y(i) Then
                                        PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    End If
                                End If

                            ElseIf iq = 4 Then
                                ' Four crossings form a saddle. If the bottom crossing is no
                                ' farther from the left crossing than from the right one, it pairs
                                ' bottom with left and top with right; otherwise it pairs bottom
                                ' with right and left with top.
                                If ((x - Y(i)) ^ 2 + (yz - Z(j)) ^ 2) ^ 0.5 <= ((x - Y(i + 1)) ^ 2 + (r1 - Z(j)) ^ 2) ^ 0.5 Then
                                    PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                Else
                                    PxL(cnt) = x : PyL(cnt) = Z(j) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = Y(i + 1) : PyL(cnt) = r1 : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = Y(i) : PyL(cnt) = yz : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                    PxL(cnt) = y1 : PyL(cnt) = Z(j + 1) : PzL(cnt) = r + CoDz * (nt - 1) : cnt = cnt + 1
                                End If
                            End If
                        End If
                    End If
n1:             Next
            Next
            ' Progress is updated once per Y column; since i stops at Ny - 1, the bar stays short
            ' of 100.
            Form2.ProgressBar1.Value = i / Ny * 100
        Next
        ' cnt is the number of stored points, so Umax is the index of the last one.
        Umax = cnt - 1       '追跡により見出した等値線座標の総数

        Form2.ProgressBar1.Visible = False
        Form2.Visible = False

    End Sub


End Class
