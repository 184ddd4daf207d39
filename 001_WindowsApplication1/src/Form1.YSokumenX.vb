' Writes one vertical slice of the gridded field at row jj to the open file FileNo as a VRML
' Transform holding a coloured IndexedFaceSet. The slice starts with a column taken from Q at x =
' DanmenT and continues with the F columns iso to Nx. Vertices, quad indices and per-vertex colour
' indices are all written column by column, Nz per column, so the three blocks must keep the same
' order. When DEMCk is checked, heights above the terrain (Z2D, F2D) are clipped to it, and an
' extra strip of black faces joins the grid top to the terrain line. Form2's progress bar tracks
' the F columns.
Partial Public Class Form1
    Inherits Form

    '-----------------------
    '---切り取る面が年直方向---
    '-----------------------
    Private Sub YSokumenX()

        Dim prevCl As Long
        Dim fVal As Double

        ' CLF holds one colour index per vertex: column iso - 1 is the Q column and iso to Nx are
        ' the F columns, so iso must be at least 1.
        ReDim CLF(Nx, Nz)
        ' Band width: with Sta 0, Ed 100 and ColorNo 10, CoDf is 10, so a value of 35 lands in
        ' band 4 (30 up to 40).
        CoDf = (Ed - Sta) / ColorNo

        PrintLine(FileNo, "Transform{")
        ' Rotates the whole slice about the vertical Z axis by θc degrees, converted to radians
        ' and negated.
        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180.0#))

        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")

        ' First column is the section at x = DanmenT; with DEM on, any node above the terrain
        ' height Z2D(jj) is pulled down onto it.
        For k = 1 To Nz
            If DEMCk.Checked Then
                If Z2D(jj) < Z(k) Then
                    PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z2D(jj) * Val(ZDT.Text), ",")
                Else
                    PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Else
                PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
            End If
        Next

        For i = iso To Nx
            For k = 1 To Nz
                If DEMCk.Checked Then
                    If F2D(i, jj) < Z(k) Then
                        PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), F2D(i, jj) * Val(ZDT.Text), ",")
                    Else
                        PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                    End If
                Else
                    PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Next
        Next

        ' Terrain line: Nx - iso + 2 extra points starting at index Nz * (Nx - iso + 2), one per
        ' column, used only by the strip faces below.
        If DEMCk.Checked Then
            PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z2D(jj) * Val(ZDT.Text), ",")
            For i = iso To Nx
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), F2D(i, jj) * Val(ZDT.Text), ",")
            Next
        End If

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "coordIndex[")

        ' Nx - iso + 1 column pairs; indices are zero-based, so the vertex at column i, level k is
        ' Nz * (i - 1) + (k - 1).
        For i = 1 To Nx - 1 - (iso - 2)
            For k = 1 To Nz - 1
                PrintLine(FileNo, Nz * (i - 1) + (k - 1), ",", Nz * (i) + (k - 1), ",", Nz * (i) + k, ",", Nz * (i - 1) + k, ",", -1, ",")
            Next
        Next

        If DEMCk.Checked Then
            For i = 1 To Nx - 1 - (iso - 2)
                ' Joins the top node of each adjacent column pair to the matching two terrain-line
                ' points.
                PrintLine(FileNo, Nz * (i - 1) + (Nz - 1), ",", Nz * (i) + (Nz - 1), ",", Nz * (Nx - iso + 2) + i, ",", Nz * (Nx - iso + 2) + i - 1, ",", -1, ",")
            Next
        End If

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Colour 0 is black and marks missing or blanked faces; bands 1 to ColorNo follow it.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")

        For k = 1 To Nz

            ' 9.0E+150 marks a missing value and gets colour 0; values below Sta clamp to band 1,
            ' and values at or past the last band's start clamp to ColorNo.
            If Q(jj, k) = 9.0E+150 Then
                CLF(iso - 1, k) = 0
            ElseIf Q(jj, k) < Sta Then
                CLF(iso - 1, k) = 1
            ElseIf Q(jj, k) >= Sta + CoDf * (ColorNo - 1) Then
                CLF(iso - 1, k) = ColorNo
            Else
                For n = 1 To ColorNo
                    If Q(jj, k) >= Sta + CoDf * (n - 1) And Q(jj, k) < Sta + CoDf * (n) Then
                        CLF(iso - 1, k) = n
                        Exit For
                    End If
                Next n
            End If

            ' Above the terrain, the node just above the terrain height takes the value linearly
            ' interpolated at that height, and every higher node reuses its colour through prevCl.
            If DEMCk.Checked Then
                If Q(jj, k) <> 9.0E+150 Then
                    If Z2D(jj) < Z(k) Then
                        If k = 1 Then
                            ' Setting the sentinel here makes every face touching this node render
                            ' black in the face loop below.
                            Q(jj, k) = 9.0E+150
                        ElseIf Z(k - 1) <= Z2D(jj) And Z2D(jj) <= Z(k) Then
                            ' Example: Z(k-1) 10, Z(k) 20, Z2D 15 and Q values 2 and 6 give (6 -
                            ' 2) * (15 - 20) / 10 + 6 = 4. This writes back into Q, whereas the F
                            ' loop keeps its result in fVal.
                            Q(jj, k) = ((Q(jj, k) - Q(jj, k - 1)) * (Z2D(jj) - Z(k)) / (Z(k) - Z(k - 1))) + Q(jj, k)
                            If Q(jj, k) < Sta Then
                                CLF(iso - 1, k) = 1
                            ElseIf Q(jj, k) >= Sta + CoDf * (ColorNo - 1) Then
                                CLF(iso - 1, k) = ColorNo
                            Else
                                For n = 1 To ColorNo
                                    If Q(jj, k) >= Sta + CoDf * (n - 1) And Q(jj, k) < Sta + CoDf * (n) Then
                                        CLF(iso - 1, k) = n
                                        Exit For
                                    End If
                                Next n
                            End If
                            prevCl = CLF(iso - 1, k)
                        End If
                        CLF(iso - 1, k) = prevCl
                    End If
                End If
            End If
        Next

        For i = iso To Nx
            ' prevCl restarts for each column so that one column's terrain colour does not carry
            ' into the next.
            prevCl = 0
            For k = 1 To Nz
                If F(i, jj, k) = 9.0E+150 Then
                    CLF(i, k) = 0
                ElseIf F(i, jj, k) < Sta Then
                    CLF(i, k) = 1
                ElseIf F(i, jj, k) >= Sta + CoDf * (ColorNo - 1) Then
                    CLF(i, k) = ColorNo
                Else
                    For n = 1 To ColorNo
                        If F(i, jj, k) >= Sta + CoDf * (n - 1) And F(i, jj, k) < Sta + CoDf * (n) Then
                            CLF(i, k) = n
                            Exit For
                        End If
                    Next n
                End If
                If DEMCk.Checked Then
                    If F(i, jj, k) <> 9.0E+150 Then
                        If F2D(i, jj) < Z(k) Then
                            If k = 1 Then
                                fVal = 9.0E+150
                            ElseIf Z(k - 1) <= F2D(i, jj) And F2D(i, jj) <= Z(k) Then
                                fVal = ((F(i, jj, k) - F(i, jj, k - 1)) * (F2D(i, jj) - Z(k)) / (Z(k) - Z(k - 1))) + F(i, jj, k)
                                If fVal < Sta Then
                                    CLF(i, k) = 1
                                ElseIf Sta + CoDf * (ColorNo - 1) <= fVal Then
                                    CLF(i, k) = ColorNo
                                Else
                                    For n = 1 To ColorNo
                                        If Sta + CoDf * (n - 1) <= fVal And fVal < Sta + CoDf * (n) Then
                                            CLF(i, k) = n
                                            Exit For
                                        End If
                                    Next n
                                End If
                                prevCl = CLF(i, k)
                            End If
                            CLF(i, k) = prevCl
                        End If
                    End If
                End If
            Next

            ' Percentage of F columns done, computed from i / Nx.
            My.Forms.Form2.ProgressBar1.Value = CInt(i / Nx * 100.0#)

        Next


        ' One colour row per quad, in the same order as coordIndex; column iso - 1 reads its left
        ' corners from Q.
        For i = iso - 1 To Nx - 1

            For k = 1 To Nz - 1
                nn = 0

                If i = iso - 1 Then
                    If Q(jj, k) = 9.0E+150 Then nn = 100
                    If Q(jj, k + 1) = 9.0E+150 Then nn = 100
                    If F(i + 1, jj, k) = 9.0E+150 Then nn = 100
                    If F(i + 1, jj, k + 1) = 9.0E+150 Then nn = 100
                Else
                    If F(i, jj, k) = 9.0E+150 Then nn = 100
                    If F(i + 1, jj, k) = 9.0E+150 Then nn = 100
                    If F(i + 1, jj, k + 1) = 9.0E+150 Then nn = 100
                    If F(i, jj, k + 1) = 9.0E+150 Then nn = 100
                End If

                ' A quad with any missing corner is written all black rather than skipped, so the
                ' colour and coordinate counts stay equal.
                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, k), ",", CLF(i + 1, k), ",", CLF(i + 1, k + 1), ",", CLF(i, k + 1), ",", -1, ",")

                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next

        Next

        If DEMCk.Checked Then
            ' Only the count matters here: one black entry per terrain-strip face, matching the
            ' extra coordIndex rows.
            For i = (Nx - iso + 1) * (Nz - 1) + 1 To (Nx - iso + 1) * (Nz - 1) + Nx - iso + 1
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
            Next
        End If

        PrintLine(FileNo, "]")
        ' solid FALSE draws both sides of the slice; the three closing braces end the face set,
        ' the Shape and the Transform.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

    End Sub


End Class
