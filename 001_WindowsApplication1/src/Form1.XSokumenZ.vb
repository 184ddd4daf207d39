' Writes one coloured side wall of the gridded field to the open file FileNo as a VRML Transform
' holding an IndexedFaceSet. XSokumenZ draws the wall at the fixed X column ii, across Y and
' depth, and YSokumenZ draws it at the fixed Y row jj, across X and depth. Each emits vertex rows
' for depth levels 1 to iso-1 taken from F, then a last row at the DanmenT level taken from Q. It
' then writes one quad per cell, a palette, and per-vertex colour indices that must stay in the
' same order as coordIndex. Both share CLF, CoDf and the palette arrays CoRF, CoGF and CoBF.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Š•bÊ?‘¤–Ê"
    Private Sub XSokumenZ()
        '9.29
        ReDim CLF(Ny, Nz)
        ' CLF holds one palette index per vertex, with column iso used for the Q row, so iso must
        ' not exceed Nz. CoDf is the width of each colour band: for example, Sta=0, Ed=10 and
        ' ColorNo=5 give bands 2 wide.
        CoDf = (Ed - Sta) / ColorNo

        PrintLine(FileNo, "Transform{")
        ' VRML rotation is an axis (here Z) plus an angle in radians, so -θc degrees is converted
        ' with π/180.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")

        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Vertices go row by row, Ny per depth level, so the vertex at depth row k and column j
        ' has zero-based index Ny*(k-1)+(j-1). Val returns 0 for non-numeric scale text.
        For k = 1 To iso - 1
            For j = 1 To Ny
                PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
            Next j
        Next k
        ' The last row, zero-based row iso-1, sits at the DanmenT depth rather than at Z(iso).
        For j = 1 To Ny
            PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
        Next j
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "coordIndex[")
        For k = 1 To iso - 1
            For j = 1 To Ny - 1
                ' Each quad links rows k-1 and k with columns j-1 and j. For example, Ny=4, k=1,
                ' j=1 gives 0,4,5,1. The -1 ends the face.
                PrintLine(FileNo, Ny * (k - 1) + (j - 1), ",", Ny * k + (j - 1), ",",
                                  Ny * k + j, ",", Ny * (k - 1) + j, ",", -1, ",")
            Next j
        Next k
        PrintLine(FileNo, "]")

        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Palette entry 0 is black and is kept for missing data, so the real colours take indices
        ' 1 to ColorNo.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "colorIndex[")
        For k = 1 To iso - 1
            For j = 1 To Ny
                ' 9.0E+150 marks a missing value. Values below Sta clamp to 1, and values at or
                ' above the last band's start clamp to ColorNo. With the example bands, 4.5 falls
                ' in band 3 (4 to 6) and 9 clamps to 5.
                If F(ii, j, k) = 9.0E+150 Then
                    CLF(j, k) = 0
                ElseIf F(ii, j, k) < Sta Then
                    CLF(j, k) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(ii, j, k) Then
                    CLF(j, k) = ColorNo
                Else
                    For n = 1 To ColorNo
                        ' The GoTo leaves the band search at the first match and lands on the Next
                        ' j.
                        If Sta + CoDf * (n - 1) <= F(ii, j, k) And F(ii, j, k) < Sta + CoDf * n Then
                            CLF(j, k) = n
                            GoTo Loop1
                        End If
                    Next
                End If
Loop1:
            Next j
            ' Progress is scaled by Nz, so the bar reaches 100 only when iso-1 equals Nz.
            Form2.ProgressBar1.Value = (k / Nz) * 100
        Next k
        ' The top row's colours come from Q, which matches the DanmenT vertex row written above.
        For j = 1 To Ny
            If Q(ii, j) = 9.0E+150 Then
                CLF(j, iso) = 0
            ElseIf Q(ii, j) < Sta Then
                CLF(j, iso) = 1
            ElseIf Sta + CoDf * (ColorNo - 1) <= Q(ii, j) Then
                CLF(j, iso) = ColorNo
            Else
                For n = 1 To ColorNo
                    If Sta + CoDf * (n - 1) <= Q(ii, j) And Q(ii, j) < Sta + CoDf * n Then
                        CLF(j, iso) = n
                        GoTo Loop2
                    End If
                Next
            End If
Loop2:
        Next j

        'y’n–Ê•”ˆ—
        For k = 1 To iso - 1
        For j = 1 To Ny - 1
            nn = 0
            ' On the top cell row, the upper corners are Q values, and on other rows they come
            ' from F at k+1. A missing corner anywhere blanks the whole face.
            If k = iso - 1 Then
                If Q(ii, j) = 9.0E+150 Then nn = 100
                If Q(ii, j + 1) = 9.0E+150 Then nn = 100
                If F(ii, j, k) = 9.0E+150 Then nn = 100
                If F(ii, j + 1, k) = 9.0E+150 Then nn = 100
            Else
                If F(ii, j, k) = 9.0E+150 Then nn = 100
                If F(ii, j + 1, k) = 9.0E+150 Then nn = 100
                If F(ii, j + 1, k + 1) = 9.0E+150 Then nn = 100
                If F(ii, j, k + 1) = 9.0E+150 Then nn = 100
            End If
            If nn = 0 Then
                ' The corners are listed in the same order as coordIndex, because with per-vertex
                ' colour VRML pairs each colorIndex entry with the matching coordIndex entry.
                PrintLine(FileNo, CLF(j, k), ",", CLF(j, k + 1), ",",
                                  CLF(j + 1, k + 1), ",", CLF(j + 1, k), ",", -1, ",")
            ElseIf nn = 100 Then
                ' A face with a missing corner gets black on all four vertices but still uses its
                ' slot, which keeps later faces aligned with their coordinates.
                PrintLine(FileNo, 0, ",", 0, ",",
                                  0, ",", 0, ",", -1, ",")
            End If
        Next j
        Next k

        PrintLine(FileNo, "]")
        ' solid FALSE shows both sides of the wall. creaseAngle 0.5 (radians) smooths shading only
        ' across gentle bends.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub
#End Region

#Region "ƒx?‘¤–Ê"
    Private Sub YSokumenZ()
        '9.29
        ReDim CLF(Nx, Nz)
        ' This is the same procedure as XSokumenZ, with X columns along the wall and jj fixing the
        ' Y row.
        CoDf = (Ed - Sta) / ColorNo

        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")

        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Here each depth row holds Nx vertices, so the vertex at row k and column i has index
        ' Nx*(k-1)+(i-1).
        For k = 1 To iso - 1
            For i = 1 To Nx
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
            Next i
        Next k
        For i = 1 To Nx
            PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "coordIndex[")
        For k = 1 To iso - 1
            ' The quads use the same scheme as the X wall, with Nx as the row stride.
            For i = 1 To Nx - 1
                PrintLine(FileNo, Nx * (k - 1) + (i - 1), ",", Nx * k + (i - 1), ",",
                                  Nx * k + i, ",", Nx * (k - 1) + i, ",", -1, ",")
            Next i
        Next k
        PrintLine(FileNo, "]")

        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "colorIndex[")
        For k = 1 To iso - 1
            For i = 1 To Nx
                If F(i, jj, k) = 9.0E+150 Then
                    CLF(i, k) = 0
                ElseIf F(i, jj, k) < Sta Then
                    CLF(i, k) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(i, jj, k) Then
                    CLF(i, k) = ColorNo
                Else
                    For n = 1 To ColorNo
                        If Sta + CoDf * (n - 1) <= F(i, jj, k) And F(i, jj, k) < Sta + CoDf * n Then
                            CLF(i, k) = n
                            GoTo Loop1
                        End If
                    Next
                End If
Loop1:
            Next i
            ' This progress bar is scaled by the number of F rows, so it reaches 100 on the last
            ' one.
            Form2.ProgressBar1.Value = (k / (iso - 1)) * 100
        Next k
        For i = 1 To Nx
            If Q(i, jj) = 9.0E+150 Then
                CLF(i, iso) = 0
            ElseIf Q(i, jj) < Sta Then
                CLF(i, iso) = 1
            ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, jj) Then
                CLF(i, iso) = ColorNo
            Else
                For n = 1 To ColorNo
                    If Sta + CoDf * (n - 1) <= Q(i, jj) And Q(i, jj) < Sta + CoDf * n Then
                        CLF(i, iso) = n
                        GoTo Loop2
                    End If
                Next
            End If
Loop2:
        Next i

        'y’n–Ê•”ˆ—
        For k = 1 To iso - 1
        For i = 1 To Nx - 1
            nn = 0
            ' A missing corner blanks the whole face here in the same way as in XSokumenZ.
            If k = iso - 1 Then
                If Q(i, jj) = 9.0E+150 Then nn = 100
                If Q(i + 1, jj) = 9.0E+150 Then nn = 100
                If F(i, jj, k) = 9.0E+150 Then nn = 100
                If F(i + 1, jj, k) = 9.0E+150 Then nn = 100
            Else
                If F(i, jj, k) = 9.0E+150 Then nn = 100
                If F(i + 1, jj, k) = 9.0E+150 Then nn = 100
                If F(i + 1, jj, k + 1) = 9.0E+150 Then nn = 100
                If F(i, jj, k + 1) = 9.0E+150 Then nn = 100
            End If
            If nn = 0 Then
                PrintLine(FileNo, CLF(i, k), ",", CLF(i, k + 1), ",",
                                  CLF(i + 1, k + 1), ",", CLF(i + 1, k), ",", -1, ",")
            ElseIf nn = 100 Then
                PrintLine(FileNo, 0, ",", 0, ",",
                                  0, ",", 0, ",", -1, ",")
            End If
        Next i
        Next k

        ' The three closing braces end IndexedFaceSet, Shape and Transform, in that order.
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub
#End Region

End Class
