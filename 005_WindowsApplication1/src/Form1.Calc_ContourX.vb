' Builds two-dimensional slices of the three-dimensional field F and turns a slice into
' contour-line points. YOP_Calc and ZOP_Calc interpolate F linearly onto a plane at the coordinate
' typed in DanmenT and store the slice in the shared array Q. Unless DanmenCk is checked, they
' also sort each value into one of 155 equal-width classes in CLF. Calc_ContourX walks the cells
' of Q, indexed by Y then Z, and for each of SN evenly spaced levels appends the points where the
' level crosses the cell edges to PxL, PyL and PzL, leaving the last filled index in Umax. Form2's
' progress bar is updated row by row during the work.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Contour points: PxL holds the Y coordinate, PyL the Z coordinate and PzL the level, and each
    ''' written segment is two consecutive entries. The arrays are never resized here, so they must
    ''' already have room for every point Calc_ContourX writes.
    ''' </summary>
    Dim PxL(), PyL(), PzL() As Double
    ''' <summary>
    ''' Index of the last point written by Calc_ContourX, or -1 when none was written.
    ''' </summary>
    Dim Umax As Long
    ''' <summary>
    ''' Step between successive contour levels, read from IntervalT.
    ''' </summary>
    Dim CoDz As Double
    ''' <summary>
    ''' Fills Q(i, k) with F interpolated onto the plane Y = DanmenT over all X and Z indices, then
    ''' optionally classifies each value into CLF.
    ''' </summary>
    Private Sub YOP_Calc()

        Dim KY, KZ As Long


        ReDim Q(Nx, Nz)
        ReDim CLF(Nx, Nz)

        ' Finds the first Y cell whose range, built from Ymin and Dy, contains the section value.
        ' Assigning Ny - 1 to j ends the loop on that match, so a value on a shared boundary takes
        ' the lower cell. If no cell matches, KY and KZ stay 0. The search uses Ymin and Dy but
        ' the interpolation uses Y(), so both must describe the same grid.
        For j = 1 To Ny - 1
            If Ymin + Dy * (j - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Ymin + Dy * j Then
                KY = j
                KZ = j + 1
                j = Ny - 1
            End If
        Next j

        ' Linear interpolation between planes KY and KZ: at Y(KY) it gives F(KY) and at Y(KZ) it
        ' gives F(KZ). For example, Y(KY) = 2, Y(KZ) = 3, F values 10 and 20 and a section at 2.5
        ' give (10 - 20) * 0.5 / -1 + 10 = 15.
        For i = 1 To Nx
            For k = 1 To Nz
                Q(i, k) = (F(i, KY, k) - F(i, KZ, k)) * (Val(DanmenT.Text) - Y(KY)) / (Y(KY) - Y(KZ)) + F(i, KY, k)
            Next k
        Next i
        ' Splits Sta to Ed into 155 equal classes numbered from 1. Values below Sta keep the class
        ' 0 left by ReDim, and class 155 also takes every value above Ed. With Sta = 0 and Ed =
        ' 155, CoDf is 1 and a value of 3.5 falls in class 4, since 3 <= 3.5 < 4.
        If Not DanmenCk.Checked Then
            CoDf = (Ed - Sta) / 155
            For i = 1 To Nx
                For k = 1 To Nz
                    For n = 1 To 155
                        If n < 155 Then
                            If Sta + CoDf * (n - 1) <= Q(i, k) And Q(i, k) < Sta + CoDf * n Then
                                CLF(i, k) = n
                            End If
                        ElseIf n = 155 Then
                            If Sta + CoDf * (n - 1) <= Q(i, k) Then
                                CLF(i, k) = n
                            End If
                        End If
                    Next n
                Next k
                ' Progress is reported once per X row as a percentage.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Same as YOP_Calc for the plane Z = DanmenT, giving Q(i, j) over X and Y; here KY and KZ hold
    ''' the two bounding Z indices.
    ''' </summary>
    Private Sub ZOP_Calc()
        Dim KY, KZ As Long


        ReDim Q(Nx, Ny)
        ReDim CLF(Nx, Ny)

        ' The first matching Z cell wins, as in YOP_Calc; with no match both indices stay 0.
        For k = 1 To Nz - 1
            If Zmin + Dz * (k - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Zmin + Dz * k Then
                KY = k
                KZ = k + 1
                k = Nz - 1
            End If
        Next k

        For i = 1 To Nx
            For j = 1 To Ny
                Q(i, j) = (F(i, j, KY) - F(i, j, KZ)) * (Val(DanmenT.Text) - Z(KY)) / (Z(KY) - Z(KZ)) + F(i, j, KY)
            Next j
        Next i

        ' Same 155-class split as in YOP_Calc.
        If Not DanmenCk.Checked Then
            CoDf = (Ed - Sta) / 155
            For i = 1 To Nx
                For j = 1 To Ny
                    For n = 1 To 155
                        If n < 155 Then
                            If Sta + CoDf * (n - 1) <= Q(i, j) And Q(i, j) < Sta + CoDf * n Then
                                CLF(i, j) = n
                            End If
                        ElseIf n = 155 Then
                            If Sta + CoDf * (n - 1) <= Q(i, j) Then
                                CLF(i, j) = n
                            End If
                        End If
                    Next n
                Next j
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i
        End If
    End Sub


    ''' <summary>
    ''' Traces contour points through Q, which must already hold values indexed by Y in its first
    ''' dimension and Z in its second. Levels run StartT, StartT + IntervalT and so on, for FaceNT
    ''' levels.
    ''' </summary>
    Private Sub Calc_ContourX()
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Dim SN, ENN, SPL As Long
        Dim CLV As Double
        Dim MaxV, MinV As Double
        Dim n As Long

        CLV = Val(StartT.Text)
        ENN = Val(EndL.Text)
        ' SPL is the next free index in the point arrays.
        SPL = 0

        CoDz = Val(IntervalT.Text)

        SN = Val(FaceNT.Text)
        ' Each cell has corners (i, j) to (i + 1, j + 1), and each of the SN levels is tested
        ' against it.
        For i = 1 To Ny - 1
            For j = 1 To Nz - 1
                For n = 1 To SN
                    ' The cell's lowest and highest corner values; a level outside that range
                    ' cannot cross the cell and is skipped.
                    MinV = Q(i, j)
                    MaxV = Q(i, j)
                    If MinV > Q(i + 1, j) Then
                        MinV = Q(i + 1, j)
                    End If
                    If MinV > Q(i, j + 1) Then
                        MinV = Q(i, j + 1)
                    End If
                    If MinV > Q(i + 1, j + 1) Then
                        MinV = Q(i + 1, j + 1)
                    End If
                    If MaxV < Q(i + 1, j) Then
                        MaxV = Q(i + 1, j)
                    End If
                    If MaxV < Q(i, j + 1) Then
                        MaxV = Q(i, j + 1)
                    End If
                    If MaxV < Q(i + 1, j + 1) Then
                        MaxV = Q(i + 1, j + 1)
                    End If


                    If MinV <= CLV + CoDz * (n - 1) And CLV + CoDz * (n - 1) <= MaxV Then
                        ' All four corners equal means a flat cell, which gives no line.
                        ' Otherwise, when both ends of one edge sit on the level, that whole edge
                        ' is written as one segment. The edges are checked in the order Z(j),
                        ' Y(i), Z(j + 1), Y(i + 1), and only the first match is written.
                        If ((Q(i, j) - Q(i, j + 1)) = 0) And ((Q(i, j) - Q(i + 1, j)) = 0) And ((Q(i + 1, j) - Q(i + 1, j + 1)) = 0) Then


                        ElseIf (Q(i, j) - Q(i + 1, j)) = 0 And (Q(i, j) - (CLV + CoDz * (n - 1))) = 0 Then
                            If (Q(i, j) - (CLV + CoDz * (n - 1))) = 0 Then
                                PxL(SPL) = Y(i)
                                PyL(SPL) = Z(j)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1

                                PxL(SPL) = Y(i + 1)
                                PyL(SPL) = Z(j)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1
                            End If
                        ElseIf (Q(i, j) - Q(i, j + 1)) = 0 And (Q(i, j) - (CLV + CoDz * (n - 1))) = 0 Then
                            If (Q(i, j) - (CLV + CoDz * (n - 1))) = 0 Then
                                PxL(SPL) = Y(i)
                                PyL(SPL) = Z(j)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1

                                PxL(SPL) = Y(i)
                                PyL(SPL) = Z(j + 1)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1
                            End If
                        ElseIf (Q(i, j + 1) - Q(i + 1, j + 1)) = 0 And (Q(i, j + 1) - (CLV + CoDz * (n - 1))) = 0 Then
                            If (Q(i, j + 1) - (CLV + CoDz * (n - 1))) = 0 Then
                                PxL(SPL) = Y(i)
                                PyL(SPL) = Z(j + 1)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1

                                PxL(SPL) = Y(i + 1)
                                PyL(SPL) = Z(j + 1)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1
                            End If
                        ElseIf (Q(i + 1, j) - Q(i + 1, j + 1)) = 0 And (Q(i + 1, j) - (CLV + CoDz * (n - 1))) = 0 Then
                            If (Q(i + 1, j) - (CLV + CoDz * (n - 1))) = 0 Then
                                PxL(SPL) = Y(i + 1)
                                PyL(SPL) = Z(j)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1

                                PxL(SPL) = Y(i + 1)
                                PyL(SPL) = Z(j + 1)
                                PzL(SPL) = CLV + CoDz * (n - 1)
                                SPL = SPL + 1
                            End If
                        Else
                            Dim a, b, c, d As Double
                            Dim KA, KB, KC, KD As Long
                            ' To get here, no edge with equal end values lies on the level, so a
                            ' division by zero gives an infinite value that the range checks below
                            ' leave out. a lies on the Z(j) edge, b on the Y(i) edge, c
                            ' on the Z(j+1) edge and d on the Y(i+1) edge.
                            a = (Y(i + 1) - Y(i)) * (CLV + CoDz * (n - 1) - Q(i, j)) / (Q(i + 1, j) - Q(i, j)) + Y(i)
                            b = (Z(j + 1) - Z(j)) * (CLV + CoDz * (n - 1) - Q(i, j)) / (Q(i, j + 1) - Q(i, j)) + Z(j)
                            c = (Y(i + 1) - Y(i)) * (CLV + CoDz * (n - 1) - Q(i, j + 1)) / (Q(i + 1, j + 1) - Q(i, j + 1)) + Y(i)
                            d = (Z(j + 1) - Z(j)) * (CLV + CoDz * (n - 1) - Q(i + 1, j)) / (Q(i + 1, j + 1) - Q(i + 1, j)) + Z(j)
                            KA = 0
                            KB = 0
                            KC = 0
                            KD = 0

                            ' The ranges are half open so that a level through a corner is counted
                            ' by exactly one edge: corner (i, j) by a, (i + 1, j) by d, (i + 1, j
                            ' + 1) by c and (i, j + 1) by b.
                            If Y(i) <= a And a < Y(i + 1) Then
                                KA = KA + 1
                            End If
                            If Y(i) < c And c <= Y(i + 1) Then
                                KC = KC + 1
                            End If
                            If Z(j) < b And b <= Z(j + 1) Then
                                KB = KB + 1
                            End If
                            If Z(j) <= d And d < Z(j + 1) Then
                                KD = KD + 1
                            End If
                            Dim W As Long
                            ' W counts the edges the level crosses; a W of 0 or 1 writes nothing.
                            W = KA + KC + KB + KD
                            ' Two hits form one segment, written as the two points found.
                            If W = 2 Then
                                If KA = 1 Then
                                    PxL(SPL) = a
                                    PyL(SPL) = Z(j)
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1
                                End If
                                If KC = 1 Then
                                    PxL(SPL) = c
                                    PyL(SPL) = Z(j + 1)
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1
                                End If

                                If KB = 1 Then
                                    PxL(SPL) = Y(i)
                                    PyL(SPL) = b
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1
                                End If
                                If KD = 1 Then
                                    PxL(SPL) = Y(i + 1)
                                    PyL(SPL) = d
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1
                                End If
                            ElseIf W = 3 Then
                                ' Three hits occur when the level passes through a corner. The hit
                                ' at that corner is left out and the remaining hits are written.
                                If (a - Y(i)) = 0 Or (Q(i + 1, j) - (CLV + CoDz * (n - 1))) = 0 Then
                                    ' When Q(i + 1, j) is on the level, d holds that corner, so d
                                    ' is dropped. When a equals Y(i), the corner hit is a, which
                                    ' this branch never writes.
                                    If (Q(i + 1, j) - (CLV + CoDz * (n - 1))) = 0 Then
                                        KD = 0
                                    End If
                                    If KC = 1 Then
                                        PxL(SPL) = c
                                        PyL(SPL) = Z(j + 1)
                                        PzL(SPL) = CLV + CoDz * (n - 1)
                                        SPL = SPL + 1
                                    End If
                                    If KB = 1 Then
                                        PxL(SPL) = Y(i)
                                        PyL(SPL) = b
                                        PzL(SPL) = CLV + CoDz * (n - 1)
                                        SPL = SPL + 1
                                    End If
                                    If KD = 1 Then
                                        PxL(SPL) = Y(i + 1)
                                        PyL(SPL) = d
                                        PzL(SPL) = CLV + CoDz * (n - 1)
                                        SPL = SPL + 1
                                    End If
                                ElseIf (Q(i + 1, j + 1) - (CLV + CoDz * (n - 1))) = 0 Or (Q(i, j + 1) - (CLV + CoDz * (n - 1))) = 0 Then
                                    ' Here b holds corner (i, j + 1) and is dropped. When Q(i + 1,
                                    ' j + 1) is on the level, the corner hit is c, which this
                                    ' branch never writes.
                                    If (Q(i, j + 1) - (CLV + CoDz * (n - 1))) = 0 Then
                                        KB = 0
                                    End If
                                    If KA = 1 Then
                                        PxL(SPL) = a
                                        PyL(SPL) = Z(j)
                                        PzL(SPL) = CLV + CoDz * (n - 1)
                                        SPL = SPL + 1
                                    End If
                                    If KB = 1 Then
                                        PxL(SPL) = Y(i)
                                        PyL(SPL) = b
                                        PzL(SPL) = CLV + CoDz * (n - 1)
                                        SPL = SPL + 1
                                    End If
                                    If KD = 1 Then
                                        PxL(SPL) = Y(i + 1)
                                        PyL(SPL) = d
                                        PzL(SPL) = CLV + CoDz * (n - 1)
                                        SPL = SPL + 1
                                    End If
                                End If
                            ElseIf W = 4 Then
                                ' The shorter of the distances from a to b and from a to d picks
                                ' the pairing: either a-b with c-d, or a-d with b-c. For a unit
                                ' cell from 0 to 1 with a = 0.2, b = 0.3 and d = 0.6, a to b is
                                ' about 0.36 and a to d is 1.0, so a-b and c-d are written.
                                If ((a - Y(i)) ^ 2 + (b - Z(j)) ^ 2) ^ (1 / 2) <= ((a - Y(i + 1)) ^ 2 + (d - Z(j)) ^ 2) ^ (1 / 2) Then
                                    PxL(SPL) = a
                                    PyL(SPL) = Z(j)
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1

                                    PxL(SPL) = Y(i)
                                    PyL(SPL) = b
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1

                                    PxL(SPL) = c
                                    PyL(SPL) = Z(j + 1)
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1

                                    PxL(SPL) = Y(i + 1)
                                    PyL(SPL) = d
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1
                                Else
                                    PxL(SPL) = a
                                    PyL(SPL) = Z(j)
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1

                                    PxL(SPL) = Y(i + 1)
                                    PyL(SPL) = d
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1

                                    PxL(SPL) = Y(i)
                                    PyL(SPL) = b
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1

                                    PxL(SPL) = c
                                    PyL(SPL) = Z(j + 1)
                                    PzL(SPL) = CLV + CoDz * (n - 1)
                                    SPL = SPL + 1
                                End If
                            End If
                        End If
                    End If
                Next n
            Next j
            ' Progress is reported once per Y row.
            Form2.ProgressBar1.Value = i / Ny * 100
        Next i
        ' Umax is the last filled index, so it is -1 when no point was written.
        Umax = SPL - 1
        Form2.ProgressBar1.Visible = False
        Form2.Visible = False
    End Sub

End Class
