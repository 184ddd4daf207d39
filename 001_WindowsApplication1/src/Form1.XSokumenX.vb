' Writes one side face of the model as a VRML Transform holding an IndexedFaceSet to the open file
' FileNo: a grid of vertices in the plane X(ii), quads joining them, a palette, and a colour index
' for each quad corner. Values F(ii, j, k) are sorted into ColorNo equal bands from Sta to Ed.
' When DEMCk is checked, vertices above the terrain height F2D are lowered onto it and an extra
' strip of faces is added. Points, faces and colour indices must be written in the same j-then-k
' order, because the indices refer to positions in those lists.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub XSokumenX()  'Ｘ側面の描画
        Dim Cb As Int64 'カラー番号の退避
        ReDim CLF(Ny, Nz)
        ' Band width; e.g. Sta=0, Ed=10, ColorNo=5 gives CoDf=2.
        CoDf = (Ed - Sta) / ColorNo

        ' When ZOP is checked, ii keeps the value it already had.
        If ZOP.Checked = False Then ii = Nx '指定された断面を求める(ＸＹ)

        PrintLine(FileNo, "Transform{")
        ' Turns the face about the Z axis by -θc degrees, converted to radians.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")

        '３Ｄソリッド
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        '頂点座標の設定
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        For j = 1 To Ny
            For k = 1 To Nz
                If DEMCk.Checked = True Then
                    If F2D(ii, j) < Z(k) Then
                        ' Points above the terrain are dropped to height F2D, so the top of the
                        ' face follows the ground.
                        PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(ii, j) * Val(ZDT.Text), ",")

                    Else : PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                    End If
                Else : PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Next k
        Next j
        If DEMCk.Checked = True Then
            For j = 1 To Ny
                ' Adds Ny more vertices at terrain height, at indices Ny*Nz to Ny*Nz+Ny-1.
                PrintLine(FileNo, X(ii) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(ii, j) * Val(ZDT.Text), ",")
            Next j
        End If
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        'The "coordIndex[]" field specifies
        PrintLine(FileNo, "coordIndex[")
        For j = 1 To Ny - 1
            For k = 1 To Nz - 1
                ' Vertex (j,k) has index Nz*(j-1)+(k-1), so each line is one quad followed by the
                ' -1 terminator.
                PrintLine(FileNo, Nz * (j - 1) + (k - 1), ",", Nz * j + (k - 1), ",", Nz * j + k, ",", Nz * (j - 1) + k, ",", -1, ",")
            Next k
        Next j
        If DEMCk.Checked = True Then
            For j = 1 To Ny - 1
                ' Joins the top vertex (k=Nz) of columns j and j+1 to the terrain vertices for j+1
                ' and j.
                PrintLine(FileNo, Nz * (j - 1) + Nz - 1, ",", Nz * j + Nz - 1, ",", Ny * Nz + j, ",", Ny * Nz + j - 1, ",", -1, ",")
            Next j
        End If
        PrintLine(FileNo, "]")

        'The "color[]" field holds a color for each polygon
        '初めに色の設定
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Palette entry 0 is black and is used for cells equal to 9.0E+150. Entries 1..ColorNo
        ' follow.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        'The "colorIndex[]" field specifies
        PrintLine(FileNo, "colorIndex[")
        For j = 1 To Ny
            Cb = 0
            For k = 1 To Nz
                'セル情報の格納
                If F(ii, j, k) = 9.0E+150 Then
                    CLF(j, k) = 0
                ElseIf F(ii, j, k) < Sta Then
                    CLF(j, k) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(ii, j, k) Then
                    CLF(j, k) = ColorNo
                Else
                    For n = 1 To ColorNo
                        ' With the numbers above, F=5 falls in band n=3, since 4<=5<6. Values of 8
                        ' or more were already given ColorNo.
                        If Sta + CoDf * (n - 1) <= F(ii, j, k) And F(ii, j, k) < Sta + CoDf * n Then CLF(j, k) = n : Exit For
                    Next n
                End If
                '計算領域にデータが出ると場合
                If DEMCk.Checked = True Then
                    If F(ii, j, k) <> 9.0E+150 Then
                        Q(j, k) = F(ii, j, k)
                        If F2D(ii, j) < Z(k) Then
                            If k = 1 Then
                                Q(j, k) = 9.0E+150
                            Else
                                If Z(k - 1) <= F2D(ii, j) And F2D(ii, j) <= Z(k) Then
                                    ' Interpolates F linearly between levels k-1 and k to find its
                                    ' value at the terrain height.
                                    Q(j, k) = (F(ii, j, k) - F(ii, j, k - 1)) * (F2D(ii, j) - Z(k)) / (Z(k) - Z(k - 1)) + F(ii, j, k)
                                    If Q(j, k) < Sta Then
                                        CLF(j, k) = 1
                                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(j, k) Then
                                        CLF(j, k) = ColorNo
                                    Else
                                        For n = 1 To ColorNo
                                            If Sta + CoDf * (n - 1) <= Q(j, k) And Q(j, k) < Sta + CoDf * n Then CLF(j, k) = n : Exit For
                                        Next n
                                    End If
                                    Cb = CLF(j, k)
                                End If
                            End If
                            ' Cells above the terrain take the colour of the cell that crosses the
                            ' terrain. Cb is reset to 0 for each column, so a column with no
                            ' crossing cell gets colour 0.
                            CLF(j, k) = Cb
                        End If
                    End If
                End If
            Next k
            Form2.ProgressBar1.Value = j / Ny * 100
        Next j
        'コンター分布の出力
        For j = 1 To Ny - 1
            For k = 1 To Nz - 1
                nn = 0
                ' If any corner of the quad equals 9.0E+150, the whole quad is painted black.
                If F(ii, j, k) = 9.0E+150 Then nn = 100
                If F(ii, j + 1, k) = 9.0E+150 Then nn = 100
                If F(ii, j + 1, k + 1) = 9.0E+150 Then nn = 100
                If F(ii, j, k + 1) = 9.0E+150 Then nn = 100
                If nn = 0 Then
                    PrintLine(FileNo, CLF(j, k), ",", CLF(j + 1, k), ",", CLF(j + 1, k + 1), ",", CLF(j, k + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next k
        Next j
        '計算領域内のコンターカラー出力
        If DEMCk.Checked = True Then
            ' Writes one black entry for each of the Ny-1 terrain-strip faces, keeping colorIndex
            ' aligned with coordIndex.
            For j = (Ny - 1) * (Nz - 1) + 1 To (Ny - 1) * (Nz - 1) + (Ny - 1)
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
            Next j
        End If
        PrintLine(FileNo, "]")
        ' solid FALSE makes both sides of the face render.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub

End Class
