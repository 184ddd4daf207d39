' Builds a colored VRML surface of the terrain grid, from a cut position along X (read from
' DanmenT) to the last column. Elevation_DEMX interpolates the surface height at the cut. It then
' samples the 3D field F at the surface height, at the cut and on each later column, into Q. Q is
' binned into palette indices CLF, and points, triangles, palette and color indices are written as
' one Transform node to the open file FileNo.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Meshカラー表作成＋VRML表示"
    Private Sub Elevation_DEMX()
        Dim i1, i2 As Long
        Dim ZZ1, ZZ2 As Double

        ReDim Z2D(Ny), Q(Nx, Ny), CLF(Nx, Ny)
        ' Finds the X interval holding the cut; a cut outside X(1)..X(Nx) leaves i1 at zero and
        ' nothing is written.
        For i = 1 To Nx - 1
            If X(i) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= X(i + 1) Then
                i1 = i
                i2 = i + 1
                Exit For
            End If
        Next i
        If i1 = 0 Then Exit Sub
        For j = 1 To Ny
            ' Linear interpolation in X, e.g. F2D values 100 and 110 with the cut a quarter of the
            ' way across give 102.5.
            Z2D(j) = (F2D(i2, j) - F2D(i1, j)) * (Val(DanmenT.Text) - X(i1)) / (X(i2) - X(i1)) + F2D(i1, j)     'Z座標変換
            For k = 1 To Nz - 1
                ' 9.0E+150 marks that no Z layer brackets the surface height; it remains if the
                ' loop ends without a match.
                Q(i1, j) = 9.0E+150
                If Zmin + (k - 1) * Dz <= Z2D(j) And Z2D(j) <= Zmin + k * Dz Then
                    ZZ1 = (F(i1 + 1, j, k) - F(i1, j, k)) * (Val(DanmenT.Text) - X(i1)) / (X(i1 + 1) - X(i1)) + F(i1, j, k)
                    ZZ2 = (F(i1 + 1, j, k + 1) - F(i1, j, k + 1)) * (Val(DanmenT.Text) - X(i1)) / (X(i1 + 1) - X(i1)) + F(i1, j, k + 1)
                    ' ZZ1 and ZZ2 are F at layers k and k+1, already interpolated to the cut;
                    ' blending by height, Z(k)=10, Z(k+1)=20, Z2D=15, ZZ1=1, ZZ2=3 gives 2.
                    Q(i1, j) = (ZZ1 - ZZ2) * (Z2D(j) - Z(k)) / (Z(k) - Z(k + 1)) + ZZ1
                    Exit For
                End If
            Next k
        Next j
        'メッシュを表示する（i1平面)
        For i = i1 + 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz - 1
                    Q(i, j) = 9.0E+150
                    If Zmin + (k - 1) * Dz <= F2D(i, j) And F2D(i, j) <= Zmin + k * Dz Then
                        Q(i, j) = (F(i, j, k) - F(i, j, k + 1)) * (F2D(i, j) - Z(k)) / (Z(k) - Z(k + 1)) + F(i, j, k)
                        Exit For
                    End If
                Next k
            Next j
        Next i
        ' When DanmenCk is checked, CLF keeps the zeros from ReDim and every face uses the grey
        ' entry.
        If DanmenCk.Checked = False Then
            'メッシュを表示する（i1平面)
            CoDf = (Ed - Sta) / ColorNo
            For i = i1 To Nx
                For j = 1 To Ny
                    If Q(i, j) = 9.0E+150 Then
                        CLF(i, j) = 0
                    ElseIf Q(i, j) < Sta Then
                        CLF(i, j) = 1
                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, j) Then
                        CLF(i, j) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Sta + CoDf * (n - 1) <= Q(i, j) And Q(i, j) < Sta + CoDf * n Then
                                CLF(i, j) = n
                            End If
                        Next n
                    End If
                Next j
                Form2.ProgressBar1.Value = CInt(i / Nx * 100)
            Next i
        End If
        PrintLine(FileNo, "Transform{")         'Z軸合わせ
        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))

        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "appearance Appearance {")
        PrintLine(FileNo, "material Material {")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' The first row of points is the cut itself at height Z2D, followed by the full grid
        ' columns, all scaled by XDT, YDT and ZDT.
        For j = 1 To Ny
            PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z2D(j) * Val(ZDT.Text), ",")
        Next j
        For i = i1 + 1 To Nx
            For j = 1 To Ny
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(i, j) * Val(ZDT.Text), ",")
            Next j
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        For i = 1 To Nx - 1 - (i1 - 1)
            For j = 1 To Ny - 1
                ' Rows i-1 and i of Ny points form quads split into two triangles, e.g. Ny=3, i=1,
                ' j=1 gives 0,3,1 and 3,1,4.
                PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * (i - 1) + j, ",", -1, ",")
                PrintLine(FileNo, Ny * i + (j - 1), ",", Ny * (i - 1) + j, ",", Ny * i + j, ",", -1, ",")
            Next j
        Next i
        PrintLine(FileNo, "]")
        '
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Entry 0 is mid grey for missing values; entries 1..ColorNo match the bands.
        PrintLine(FileNo, 0.5, ",", 0.5, ",", 0.5, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        For i = i1 To Nx - 1
            For j = 1 To Ny - 1
                nn = 0
                ' This covers the same Nx-i1 quad rows and vertex order as coordIndex; if any
                ' corner lacks a value, both triangles are grey.
                If Q(i, j) = 9.0E+150 Then nn = 100
                If Q(i + 1, j) = 9.0E+150 Then nn = 100
                If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                If Q(i, j + 1) = 9.0E+150 Then nn = 100
                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i, j + 1), ",", -1, ",")
                    PrintLine(FileNo, CLF(i + 1, j), ",", CLF(i, j + 1), ",", CLF(i + 1, j + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", -1, ",")
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next j
        Next i
        PrintLine(FileNo, "]")  'coloridenx終了

        ' solid FALSE shows both faces; creaseAngle 0.5 radians smooths shading across gentle
        ' folds.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")  'ifs終了
        PrintLine(FileNo, "}")  'shape終了
        PrintLine(FileNo, "}")  'tr終了
    End Sub
#End Region

End Class
