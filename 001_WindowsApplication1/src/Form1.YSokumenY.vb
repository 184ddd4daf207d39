' Writes two colored section surfaces of the 3-D grid field F as VRML IndexedFaceSet nodes to the
' open file FileNo: YSokumenY emits a vertical slice at y index jj, and ZSokumenY a horizontal
' slice at z index kk. Both wrap the mesh in a Transform turned about the z axis by -θc degrees
' and scale coordinates by the XDT, YDT and ZDT text boxes. Both map values into ColorNo equal
' bins between Sta and Ed, with palette entry 0, black, for the 9*10^150 missing-value marker.
' YSokumenY can clamp its slice to the ground surface F2D and fills Q with surface values, which
' ZSokumenY reads as its first row; in this file only YSokumenY writes Q.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Vertices are stored column by column, so node (i, k) is point Nz*(i-1)+(k-1); with Nz=5,
    ''' node (2, 3) is point 7. With DEMCk checked, Nx extra surface points follow at Nz*Nx+(i-1)
    ''' and close the top of each column strip.
    ''' </summary>
    Private Sub YSokumenY()
        Dim SurfaceCL As Long
        ' CLF holds one palette index per node and is reallocated on each call to match the
        ' current Nx by Nz slice.
        CLF = New Long(Nx, Nz) {}
        ' Bin width: with Sta=0, Ed=100 and ColorNo=10, CoDf is 10.
        CoDf = (Ed - Sta) / ColorNo

        '段面がDEMのとき、その下をどこにするかで範囲が異なるので注意

        If ZOP.Checked = False Then jj = Ny  '直上のとき

        PrintLine(FileNo, "Transform{")
        ' Converts -θc from degrees to radians for the rotation about the z axis.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")

        For i = 1 To Nx
            For k = 1 To Nz
                If DEMCk.Checked = True Then
                    ' Nodes above the ground surface F2D are pulled down to the surface height, so
                    ' the slice never rises above the terrain.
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
        If DEMCk.Checked = True Then
            For i = 1 To Nx
                ' These surface points are referenced only by the extra DEM strip faces below.
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(jj) * Val(YDT.Text), F2D(i, jj) * Val(ZDT.Text), ",")
            Next
        End If

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        For i = 1 To Nx - 1
            For k = 1 To Nz - 1
                ' Each cell becomes a quad closed by -1; the colorIndex rows below list their
                ' corners in this same order.
                PrintLine(FileNo, Nz * (i - 1) + (k - 1), ",", Nz * i + (k - 1), ",", Nz * i + k, ",", Nz * (i - 1) + k, ",", -1, ",")
            Next
        Next
        If DEMCk.Checked = True Then
            For i = 1 To Nx - 1
                ' Joins the top nodes of columns i and i+1 to the two surface points Nz*Nx+i and
                ' Nz*Nx+i-1.
                PrintLine(FileNo, Nz * (i - 1) + (Nz - 1), ",", Nz * i + (Nz - 1), ",", Nz * Nx + i, ",", Nz * Nx + i - 1, ",", -1, ",")
            Next
        End If
        PrintLine(FileNo, "]")

        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Entry 0 is black and serves missing data and the DEM strip faces; entries 1 to ColorNo
        ' come from CoRF, CoGF and CoBF.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        For i = 1 To Nx
            ' SurfaceCL carries the color of the layer where the ground is crossed up to the nodes
            ' above it in the same column, and restarts at 0 for each column.
            SurfaceCL = 0
            For k = 1 To Nz
                If F(i, jj, k) = 9 * 10 ^ 150 Then
                    CLF(i, k) = 0
                ElseIf F(i, jj, k) < Sta Then
                    CLF(i, k) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(i, jj, k) Then
                    CLF(i, k) = ColorNo
                Else
                    ' Linear search for n with Sta+CoDf*(n-1) <= F < Sta+CoDf*n; with the numbers
                    ' above, 37 lands in bin 4.
                    For n = 1 To ColorNo
                        If Sta + CoDf * (n - 1) <= F(i, jj, k) And F(i, jj, k) < Sta + CoDf * n Then
                            CLF(i, k) = n
                            Exit For
                        End If
                    Next
                End If
                If DEMCk.Checked = True Then
                    If F(i, jj, k) <> 9 * 10 ^ 150 Then
                        ' Q keeps the node value, replaced below when the node lies above ground.
                        Q(i, k) = F(i, jj, k)
                        If F2D(i, jj) < Z(k) Then
                            ' A bottom node above ground has no layer below to interpolate from,
                            ' so it is marked as missing.
                            If k = 1 Then
                                Q(i, k) = 9 * 10 ^ 150
                            ElseIf Z(k - 1) <= F2D(i, jj) And F2D(i, jj) <= Z(k) Then
                                ' Linear interpolation of F to the ground height: with Z 0 and 10,
                                ' F 20 and 40 and ground at 5, Q is (40-20)*(5-10)/10+40 = 30.
                                Q(i, k) = (F(i, jj, k) - F(i, jj, k - 1)) * (F2D(i, jj) - Z(k)) / (Z(k) - Z(k - 1)) + F(i, jj, k)
                                If Q(i, k) < Sta Then
                                    CLF(i, k) = 1
                                ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, k) Then
                                    CLF(i, k) = ColorNo
                                Else
                                    For n = 1 To ColorNo
                                        If Sta + CoDf * (n - 1) <= Q(i, k) And Q(i, k) < Sta + CoDf * n Then
                                            CLF(i, k) = n
                                            Exit For
                                        End If
                                    Next
                                End If
                                SurfaceCL = CLF(i, k)
                            End If
                            ' Every node above ground takes the crossing color, matching its
                            ' vertex that was clamped onto the surface.
                            CLF(i, k) = SurfaceCL
                        End If
                    End If
                End If
            Next
            ' Progress reaches 100 when i equals Nx.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next

        For i = 1 To Nx - 1
            For k = 1 To Nz - 1

                nn = 0
                ' A face with any missing corner is painted fully black through index 0.
                If F(i, jj, k) = 9 * 10 ^ 150 Then nn = 100
                If F(i + 1, jj, k) = 9 * 10 ^ 150 Then nn = 100
                If F(i + 1, jj, k + 1) = 9 * 10 ^ 150 Then nn = 100
                If F(i, jj, k + 1) = 9 * 10 ^ 150 Then nn = 100

                If nn = 0 Then
                    ' Corner order (i,k), (i+1,k), (i+1,k+1), (i,k+1) matches the coordIndex quad.
                    PrintLine(FileNo, CLF(i, k), ",", CLF(i + 1, k), ",", CLF(i + 1, k + 1), ",", CLF(i, k + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next
        If DEMCk.Checked = True Then
            ' One black entry for each of the Nx-1 DEM strip faces keeps colorIndex and coordIndex
            ' face counts equal.
            For i = (Nx - 1) * (Nz - 1) + 1 To (Nx - 1) * (Nz - 1) + (Nx - 1)
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
            Next
        End If

        PrintLine(FileNo, "]")
        ' Both sides of each face are drawn.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")

        ' Closes IndexedFaceSet, Shape and Transform in turn.
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

    End Sub
    ''' <summary>
    ''' Point row 0 lies at the y read from DanmenT and is colored from Q(i, kk); rows 1 onward are
    ''' grid rows iso to Ny, so grid row j starts at point Nx*(j-iso+1).
    ''' </summary>
    Private Sub ZSokumenY()

        ' CLF is indexed (i, j) here; column iso-1 holds the DanmenT row, so iso must be at least
        ' 1.
        CLF = New Long(Nx, Ny) {}
        CoDf = (Ed - Sta) / ColorNo

        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")

        'グリッド座標を記入
        For i = 1 To Nx
            ' Row 0 is the cut line at the DanmenT position, at height Z(kk).
            PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(kk) * Val(ZDT.Text), ",")
        Next
        For j = iso To Ny
            For i = 1 To Nx
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(kk) * Val(ZDT.Text), ",")
            Next
        Next

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")

        ' Face rows fill the Ny-iso+1 gaps between Ny-iso+2 point rows; with iso=3 and Ny=10 that
        ' is 8 rows.
        For j = 1 To Ny - 1 - (iso - 2)
            For i = 1 To Nx - 1
                PrintLine(FileNo, Nx * (j - 1) + (i - 1), ",", Nx * j + (i - 1), ",", Nx * j + i, ",", Nx * (j - 1) + i, ",", -1, ",")
            Next
        Next
        PrintLine(FileNo, "]")

        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "colorIndex[")

        '断面が地表のとき
        For i = 1 To Nx
            ' The first color row is binned from Q, the surface value left by YSokumenY, not from
            ' F.
            If Q(i, kk) = 9 * 10 ^ 150 Then
                CLF(i, iso - 1) = 0
            ElseIf Q(i, kk) < Sta Then
                CLF(i, iso - 1) = 1
            ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, kk) Then
                CLF(i, iso - 1) = ColorNo
            Else
                For n = 1 To ColorNo
                    If Sta + CoDf * (n - 1) <= Q(i, kk) And Q(i, kk) < Sta + CoDf * n Then
                        CLF(i, iso - 1) = n
                        Exit For
                    End If
                Next
            End If
        Next
        '断面が地表下のとき
        For j = iso To Ny
            For i = 1 To Nx
                ' Grid rows use the same clamped binning on F at level kk.
                If F(i, j, kk) = 9 * 10 ^ 150 Then
                    CLF(i, j) = 0
                ElseIf F(i, j, kk) < Sta Then
                    CLF(i, j) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(i, j, kk) Then
                    CLF(i, j) = ColorNo
                Else
                    For n = 1 To ColorNo
                        If Sta + CoDf * (n - 1) <= F(i, j, kk) And F(i, j, kk) < Sta + CoDf * n Then
                            CLF(i, j) = n
                            Exit For
                        End If
                    Next
                End If
            Next
            ' Progress reaches 100 when j equals Ny.
            FORM2.ProgressBar1.Value = j / Ny * 100
        Next

        For j = iso - 1 To Ny - 1

            For i = 1 To Nx - 1
                nn = 0
                ' The first face row joins the Q row to grid row iso, so its lower corners are
                ' checked in Q and its upper corners in F.
                If j = iso - 1 Then
                    If Q(i, kk) = 9 * 10 ^ 150 Then nn = 100
                    If Q(i + 1, kk) = 9 * 10 ^ 150 Then nn = 100
                    If F(i, j + 1, kk) = 9 * 10 ^ 150 Then nn = 100
                    If F(i + 1, j + 1, kk) = 9 * 10 ^ 150 Then nn = 100
                Else
                    If F(i, j, kk) = 9 * 10 ^ 150 Then nn = 100
                    If F(i + 1, j, kk) = 9 * 10 ^ 150 Then nn = 100
                    If F(i + 1, j + 1, kk) = 9 * 10 ^ 150 Then nn = 100
                    If F(i, j + 1, kk) = 9 * 10 ^ 150 Then nn = 100
                End If
                If nn = 0 Then
                    ' Corner order (i,j), (i,j+1), (i+1,j+1), (i+1,j) matches the corners of the
                    ' coordIndex quad for the same face.
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i, j + 1), ",", CLF(i + 1, j + 1), ",", CLF(i + 1, j), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")

        ' Closes IndexedFaceSet, Shape and Transform in turn.
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")


    End Sub
End Class
