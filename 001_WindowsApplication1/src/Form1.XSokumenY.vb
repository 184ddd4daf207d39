' Writes one VRML cross-section at X index ii into the open file FileNo as a colored
' IndexedFaceSet. It emits a grid of points: a leading row at the DanmenT position, then rows iso
' to Ny, each with Nz heights. It then writes quad faces over that grid, a color table of black
' plus the palette, and per-vertex color levels from binning Q and F between Sta and Ed. With
' DEMCk checked, points are clamped to the ground heights Z2D and F2D, a strip of ground points
' with black faces is appended, and nodes above ground take the color level found where the ground
' crosses their column. The colorIndex entries must follow the coordIndex faces in the same order.
Imports Microsoft.Win32.Registry
Imports System.Threading.Thread

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub XSokumenY()

        '***ローカル変数の宣言****
        Dim min As Long
        Dim Fd As Double

        ' ReDim without Preserve clears CLF on each call; row iso-1 holds the leading row's levels
        ' and rows iso to Ny hold the grid rows.
        ReDim CLF(Ny, Nz)

        ' Bin width of the palette; for example Sta 0, Ed 10 and ColorNo 5 give 2, so the value 5
        ' falls in bin 3 (4 ≤ 5 < 6).
        CoDf = (Ed - Sta) / ColorNo

        PrintLine(FileNo, "Transform{")
        ' Turns the section about the vertical axis by θc degrees, negated and converted to
        ' radians.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)       '**W,H,D方向の回転
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")

        '****DEMの考慮****
        For k = 1 To Nz

            ' With DEM on, a point above the ground height Z2D is pulled down onto the ground, so
            ' the section never rises above the terrain.
            If DEMCk.Checked = True Then
                If Z2D(ii) < Z(k) Then
                    PrintLine(FileNo, X(ii) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z2D(ii) * Val(ZDT.Text), ",")
                Else
                    PrintLine(FileNo, X(ii) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Else
                PrintLine(FileNo, X(ii) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
            End If
        Next

        For j = iso To Ny
            For k = 1 To Nz   'X断面のデータを出力
                If DEMCk.Checked = True Then
                    If F2D(ii, j) < Z(k) Then
                        PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(ii, j) * Val(ZDT.Text), ",")
                    Else
                        PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")

                    End If
                Else
                    PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Next
        Next
        ' Ground strip points: one for the leading row and one per grid row, placed after all
        ' Nz*(Ny-iso+2) grid points; the DEM faces below index them from that offset.
        If DEMCk.Checked = True Then
            PrintLine(FileNo, X(ii) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z2D(ii) * Val(ZDT.Text), ",")
            For j = iso To Ny
                PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(ii, j) * Val(ZDT.Text), ",")
            Next
        End If

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")

        '****断面を四角形に分解して出力****
        For j = 1 To Ny - 1 - (iso - 2)
            For k = 1 To Nz - 1
                PrintLine(FileNo, Nz * (j - 1) + (k - 1), ",", Nz * j + (k - 1), ",", Nz * j + k, ",", Nz * (j - 1) + k, ",", -1, ",")
            Next
        Next

        If DEMCk.Checked = True Then
            For j = 1 To Ny - 1 - (iso - 2)
                ' Joins the top points of two adjacent rows (index Nz*row+Nz-1) to the two
                ' matching ground-strip points, closing the gap between the section top and the
                ' terrain.
                PrintLine(FileNo, Nz * (j - 1) + (Nz - 1), ",", Nz * j + (Nz - 1), ",", Nz * (Ny - iso + 2) + j, ",", Nz * (Ny - iso + 2) + j - 1, ",", -1, ",")
            Next
        End If

        PrintLine(FileNo, "]")

        '****コンター処理****
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Slot 0 is black and is used for missing data and the ground strip; slots 1 to ColorNo
        ' come from CoRF, CoGF and CoBF.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")                    '黒
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")

        '****色処理の境界線をを求める****
        For k = 1 To Nz
            ' 9*10^150 marks a missing value and maps to slot 0; values below Sta clamp to 1,
            ' values from the start of the top bin upward clamp to ColorNo, and the loop finds the
            ' bin for the rest.
            If Q(ii, k) = 9 * 10 ^ 150 Then
                CLF(iso - 1, k) = 0
            ElseIf Q(ii, k) < Sta Then
                CLF(iso - 1, k) = 1
            ElseIf Sta + CoDf * (ColorNo - 1) <= Q(ii, k) Then
                CLF(iso - 1, k) = ColorNo
            Else
                For n = 1 To ColorNo
                    If Sta + CoDf * (n - 1) <= Q(ii, k) And Q(ii, k) < Sta + CoDf * n Then
                        CLF(iso - 1, k) = n : Exit For
                    End If
                Next
            End If

            '****DEMの考慮****
            If DEMCk.Checked = True Then
                If Q(ii, k) <> 9 * 10 ^ 150 Then

                    ' The node is above ground. At k=1 the whole column is above ground, so Q
                    ' becomes the missing marker and the face pass later paints the adjoining
                    ' quads black.
                    If Z2D(ii) < Z(k) Then
                        If k = 1 Then
                            Q(ii, k) = 9 * 10 ^ 150 : GoTo 10
                        ElseIf Z(k - 1) <= Z2D(ii) And Z2D(ii) <= Z(k) Then
                            ' Interpolates linearly to the ground height and writes the result
                            ' back into Q; for example Z 0 and 10, ground 4, and Q 2 and 12 give
                            ' 12 + 10*(4-10)/10 = 6.
                            Q(ii, k) = ((Q(ii, k) - Q(ii, k - 1)) * (Z2D(ii) - Z(k))) / (Z(k) - Z(k - 1)) + Q(ii, k)
                            If Q(ii, k) < Sta Then
                                CLF(iso - 1, k) = 1
                            ElseIf Sta + CoDf * (ColorNo - 1) <= Q(ii, k) Then
                                CLF(iso - 1, k) = ColorNo
                            Else
                                For n = 1 To ColorNo
                                    If Sta + CoDf * (n - 1) <= Q(ii, k) And Q(ii, k) < Sta + CoDf * n Then
                                        CLF(iso - 1, k) = n : Exit For
                                    End If
                                Next
                            End If

                            ' min keeps the level at the ground crossing; higher nodes in this
                            ' column skip the crossing test and receive it at label 10.
                            min = CLF(iso - 1, k)
                        End If

10:                     CLF(iso - 1, k) = min
                    End If

                End If
            End If

        Next

        '****断面のすべてのコンターを求める****
        For j = iso To Ny
            ' Resetting min for each row means an above-ground node with no crossing below it gets
            ' black slot 0.
            min = 0
            For k = 1 To Nz
                If F(ii, j, k) = 9 * 10 ^ 150 Then
                    CLF(j, k) = 0
                ElseIf F(ii, j, k) < Sta Then
                    CLF(j, k) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(ii, j, k) Then
                    CLF(j, k) = ColorNo
                Else
                    For n = 1 To ColorNo
                        If Sta + CoDf * (n - 1) <= F(ii, j, k) And F(ii, j, k) < Sta + CoDf * n Then
                            CLF(j, k) = n : Exit For
                        End If
                    Next
                End If

                '****DEMの考慮****
                If DEMCk.Checked = True Then
                    If F(ii, j, k) <> 9 * 10 ^ 150 Then

                        If F2D(ii, j) < Z(k) Then
                            If k = 1 Then
                                Fd = 9 * 10 ^ 150 : GoTo 11
                            ElseIf Z(k - 1) <= F2D(ii, j) And F2D(ii, j) <= Z(k) Then
                                ' Uses the same interpolation as for Q, but stores the result in
                                ' Fd so F itself is left unchanged.
                                Fd = ((F(ii, j, k) - F(ii, j, k - 1)) * (F2D(ii, j) - Z(k))) / (Z(k) - Z(k - 1)) + F(ii, j, k)
                                If Fd < Sta Then
                                    CLF(j, k) = 1
                                ElseIf (Sta + CoDf * (ColorNo - 1)) <= Fd Then
                                    CLF(j, k) = ColorNo
                                Else
                                    For n = 1 To ColorNo
                                        If (Sta + CoDf * (n - 1)) <= Fd And Fd < (Sta + CoDf * n) Then
                                            CLF(j, k) = n : Exit For
                                        End If
                                    Next
                                End If

                                min = CLF(j, k)
                            End If

11:                         CLF(j, k) = min
                        End If

                    End If
                End If

            Next
            ' / is floating division, so the bar reaches 100 at j = Ny.
            Form2.ProgressBar1.Value = CInt(j / Ny * 100)
        Next

        '****断面を四角形に分解して色出力****
        For j = iso - 1 To Ny - 1
            For k = 1 To Nz - 1
                nn = 0

                If j = iso - 1 Then
                    If Q(ii, k) = 9 * 10 ^ 150 Then nn = 100
                    If Q(ii, k + 1) = 9 * 10 ^ 150 Then nn = 100
                    If F(ii, j + 1, k) = 9 * 10 ^ 150 Then nn = 100
                    If F(ii, j + 1, k + 1) = 9 * 10 ^ 150 Then nn = 100
                Else
                    If F(ii, j, k) = 9 * 10 ^ 150 Then nn = 100
                    If F(ii, j, k + 1) = 9 * 10 ^ 150 Then nn = 100
                    If F(ii, j + 1, k + 1) = 9 * 10 ^ 150 Then nn = 100
                    If F(ii, j + 1, k) = 9 * 10 ^ 150 Then nn = 100
                End If

                If nn = 0 Then
                    ' Vertex order matches the coordIndex quad (j,k), (j+1,k), (j+1,k+1), (j,k+1).
                    PrintLine(FileNo, CLF(j, k), ",", CLF(j + 1, k), ",", CLF(j + 1, k + 1), ",", CLF(j, k + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next

        If DEMCk.Checked = True Then
            ' The range covers Ny-iso+1 entries, one for each ground-strip face, all black.
            For j = (Ny - iso + 1) * (Nz - 1) + 1 To (Ny - iso + 1) * (Nz - 1) + (Ny - iso + 1)
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
            Next
        End If

        PrintLine(FileNo, "]")
        ' solid FALSE makes both sides render, and creaseAngle 0.5 radians smooths the shading
        ' across shallow folds.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub

End Class
