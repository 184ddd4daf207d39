' Writes VRML-style scene text to the open file FileNo for a vertical cross-section cut at the Y
' value typed in DanmenT. YDanmen writes the section plane as coloured quads from Z, Q and CLF,
' optionally clipped to the ground line Z2D. Depending on the checkboxes, it then adds contours,
' side faces and the ground drape, or asks for another cut position and repeats. Elevation_DEMY
' rebuilds the ground line at the cut, samples F at ground level from the cut row to row Ny, bins
' the samples into ColorNo colours and writes a triangulated surface. Both procedures wrap their
' geometry in a Transform rotated about Z by -θc degrees, and both read form-level grids and
' counts (X, Y, Z, F, F2D, Nx, Ny, Nz) that they do not fill.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '定義変数
    '色を表す配列

    '表層DEM配列
    ''' <summary>
    ''' Drapes the ground surface F2D north of the section line, coloured by grid values sampled at
    ''' the ground level.
    ''' </summary>
    Private Sub Elevation_DEMY()
        ' Js starts at 0, so it stays 0 when no Y interval holds the cut position, and the early
        ' exit below relies on that.
        Dim Z0 As Double, Z1 As Double, Js As Long, Je As Long
        'Y軸
        ReDim Z2D(Nx), Q(Nx, Ny), CLF(Nx, Ny)
        ' Finds the first Y interval containing the cut. For example, with Y = 0, 10, 20 and a cut
        ' at 15, Js = 2 and Je = 3. A cut exactly on Y(2) picks the lower interval.
        For j = 1 To Ny - 1
            If Y(j) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Y(j + 1) Then
                Js = j
                Je = j + 1
                Exit For
            End If
        Next
        If Js = 0 Then Exit Sub
        For i = 1 To Nx
            'ジオイド(標高Z2D(i))
            Z2D(i) = (F2D(i, Je) - F2D(i, Js)) * (Val(DanmenT.Text) - Y(Js)) / (Y(Je) - Y(Js)) + F2D(i, Js)
            For k = 1 To Nz - 1
                ' 9.0E+150 is the "no value" marker that the colouring and face loops test for. It
                ' stays in place when the ground height lies outside every Z layer.
                Q(i, Js) = 9.0E+150
                If Zmin + (k - 1) * Dz <= Z2D(i) And Z2D(i) <= Zmin + k * Dz Then
                    Z0 = (F(i, Js + 1, k) - F(i, Js, k)) * (Val(DanmenT.Text) - Y(Js)) / (Y(Js + 1) - Y(Js)) + F(i, Js, k)
                    Z1 = (F(i, Js + 1, k + 1) - F(i, Js, k + 1)) * (Val(DanmenT.Text) - Y(Js)) / (Y(Js + 1) - Y(Js)) + F(i, Js, k + 1)
                    ' Interpolates in Z between Z0 at Z(k) and Z1 at Z(k+1). At Z2D = Z(k) the
                    ' result is Z0, and at Z2D = Z(k+1) it is Z1.
                    Q(i, Js) = (Z0 - Z1) * (Z2D(i) - Z(k)) / (Z(k) - Z(k + 1)) + Z0
                    Exit For
                End If
            Next
        Next

        ' Rows beyond the cut need no Y interpolation, because F2D and F are sampled directly on
        ' the grid.
        For j = Js + 1 To Ny
            For i = 1 To Nx
                For k = 1 To Nz - 1
                    Q(i, j) = 9.0E+150
                    If Zmin + (k - 1) * Dz <= F2D(i, j) And F2D(i, j) <= Zmin + k * Dz Then
                        Q(i, j) = (F(i, j, k) - F(i, j, k + 1)) * (F2D(i, j) - Z(k)) / (Z(k) - Z(k + 1)) + F(i, j, k)
                        Exit For
                    End If
                Next
            Next
        Next
        If DanmenCk.Checked = False Then
            ' Bin width for the colour scale. With Sta = 0, Ed = 100 and ColorNo = 10, CoDf = 10,
            ' so Q = 35 gets colour 4 (30 <= 35 < 40). Values below Sta are forced to colour 1,
            ' and values at or above the last bin start are forced to colour ColorNo.
            CoDf = (Ed - Sta) / ColorNo
            '枠内にカラーを設定します
            For j = Js To Ny
                For i = 1 To Nx
                    ' Marked cells get colour 0, which is the grey entry written first in the
                    ' colour list. When DanmenCk is checked this block is skipped, and CLF keeps
                    ' the zeros from ReDim, so the whole surface is grey.
                    If Q(i, j) = 9.0E+150 Then
                        CLF(i, j) = 0
                    ElseIf Q(i, j) < Sta Then
                        CLF(i, j) = 1
                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, j) Then
                        CLF(i, j) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Sta + CoDf * (n - 1) <= Q(i, j) And Q(i, j) < Sta + CoDf * n Then CLF(i, j) = n
                        Next
                    End If
                Next
                ' Reports progress by row, reaching 100 at j = Ny.
                Form2.ProgressBar1.Value = (j / Ny) * 100
            Next
        End If

        '3DMLデータ出力をします。
        '1.変換SECTIONの作成と座標変換
        PrintLine(FileNo, "Transform{")
        '1-1.座標系の回転
        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
        '1-2.ジオメトリーリストのスタート
        PrintLine(FileNo, "children Shape{")
        '1-3.境界層色の空白設定
        PrintLine(FileNo, "appearance Appearance {")
        ' Empty Material node.
        PrintLine(FileNo, "material Material {")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "geometry IndexedFaceSet{")

        '2.座標データの出力
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' The first row of points lies on the cut line at the interpolated ground height. Rows
        ' Js+1 to Ny follow, giving Ny-Js+1 rows of Nx points with zero-based index
        ' Nx*(row-1)+(i-1).
        For i = 1 To Nx
            PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z2D(i) * Val(ZDT.Text), ",")
        Next
        For j = Js + 1 To Ny
            For i = 1 To Nx
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(i, j) * Val(ZDT.Text), ",")
            Next
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        '3.座標番号データの出力
        PrintLine(FileNo, "coordIndex[")
        ' Ny-Js strips between consecutive point rows. Row 1 here is the cut line, not grid row 1.
        For j = 1 To Ny - 1 - (Js - 1)
            For i = 1 To Nx - 1
                ' Each grid cell is split into two triangles that share the (i+1, lower row) and
                ' (i, upper row) corners.
                PrintLine(FileNo, Nx * (j - 1) + (i - 1), ",", Nx * j + (i - 1), ",", Nx * (j - 1) + i, ",", -1, ",")
                PrintLine(FileNo, Nx * j + (i - 1), ",", Nx * (j - 1) + i, ",", Nx * j + i, ",", -1, ",")
            Next
        Next
        PrintLine(FileNo, "]")

        '4.色の設定
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, 0.5, ",", 0.5, ",", 0.5, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        '5.色の番号設定
        PrintLine(FileNo, "colorIndex[")
        ' Colour indices are listed per vertex in the same corner order as coordIndex, so face
        ' counts and vertex order must match the loop at 104.
        For j = Js To Ny - 1
            For i = 1 To Nx - 1
                '枠外の色設定に参照位置を取り込ませないためのストッパー
                nn = 0
                ' If any corner of a cell has no value, the whole cell is written with colour 0,
                ' so marked cells never pick up a real colour.
                If Q(i, j) = 9.0E+150 Then nn = 100
                If Q(i + 1, j) = 9.0E+150 Then nn = 100
                If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                If Q(i, j + 1) = 9.0E+150 Then nn = 100
                'カラー化
                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i, j + 1), ",", CLF(i + 1, j), ",", -1, ",")
                    PrintLine(FileNo, CLF(i, j + 1), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", -1, ",")
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next
        PrintLine(FileNo, "]")

        '6.座標データの属性設定
        PrintLine(FileNo, "solid FALSE")
        ' solid FALSE draws both sides of the surface, and creaseAngle 0.5 (in radians) smooths
        ' shading across shallow folds.
        PrintLine(FileNo, "creaseAngle 0.5")

        '7.リストの終了(いずれかが必須)
        PrintLine(FileNo, "}")     'ジオメトリ終了の小括弧
        PrintLine(FileNo, "}")     'シェープ終了の小括弧
        PrintLine(FileNo, "}")     '変換シェープ終了の小括弧
    End Sub
    ''' <summary>
    ''' Writes the section plane at the cut. Z2D, Q and CLF must already be filled for this cut,
    ''' because this procedure only reads them.
    ''' </summary>
    Private Sub YDanmen()

        '3DMLデータ出力をします。
        '1.変換SECTIONの作成と座標変換
        PrintLine(FileNo, "Transform{")
        '1-1.座標系の回転
        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
        '1-2.ジオメトリーリストのスタート
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")

        '2.座標データの出力
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        For i = 1 To Nx
            For k = 1 To Nz
                ' With DEMCk checked, points above the ground line are pulled down to ground
                ' height, so the section is clipped at the surface.
                If DEMCk.Checked = True And Z2D(i) < Z(k) Then
                    PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z2D(i) * Val(ZDT.Text), ",")
                Else
                    PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Next
        Next
        ' Extra Nx ground points start at index Nz*Nx and join the top grid points in the quads at
        ' 193.
        If DEMCk.Checked = True Then
            For i = 1 To Nx
                PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z2D(i) * Val(ZDT.Text), ",")
            Next
        End If
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        '3.座標番号データの出力
        PrintLine(FileNo, "coordIndex[")
        For i = 1 To Nx - 1
            For k = 1 To Nz - 1
                ' Column i point k has zero-based index Nz*(i-1)+(k-1). Each quad walks two
                ' neighbouring columns between levels k and k+1.
                PrintLine(FileNo, Nz * (i - 1) + (k - 1), ",", Nz * i + (k - 1), ",", Nz * i + k, ",", Nz * (i - 1) + k, ",", -1, ",")
            Next
        Next
        If DEMCk.Checked = True Then
            For i = 1 To Nx - 1
                PrintLine(FileNo, Nz * (i - 1) + (Nz - 1), ",", Nz * i + (Nz - 1), ",", Nz * Nx + i, ",", Nz * Nx + i - 1, ",", -1, ",")
            Next
        End If
        PrintLine(FileNo, "]")

        '4.色の設定
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Index 0 is black here, not the grey used by Elevation_DEMY.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        '5.色の番号設定
        PrintLine(FileNo, "colorIndex[")
        ' Q and CLF are read as (i, k) here, so they index X and Z on the section plane rather
        ' than X and Y.
        For i = 1 To Nx - 1
            For k = 1 To Nz - 1
                '枠外の色設定に参照位置を取り込ませないためのストッパー
                nn = 0
                If Q(i, k) = 9.0E+150 Then nn = 100
                If Q(i + 1, k) = 9.0E+150 Then nn = 100
                If Q(i + 1, k + 1) = 9.0E+150 Then nn = 100
                If Q(i, k + 1) = 9.0E+150 Then nn = 100
                'カラー化
                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, k), ",", CLF(i + 1, k), ",", CLF(i + 1, k + 1), ",", CLF(i, k + 1), ",", -1, ",")
                Else
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next
        If DEMCk.Checked = True Then
            ' Writes one black quad for each of the Nx-1 ground strip faces from 193, keeping the
            ' colour list aligned with coordIndex.
            For i = (Nx - 1) * (Nz - 1) + 1 To (Nx - 1) * (Nz - 1) + (Nx - 1)
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
            Next
        End If
        PrintLine(FileNo, "]")

        '6.座標データの属性設定
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")

        '7.リストの終了(いずれかが必須)
        PrintLine(FileNo, "}")     'ジオメトリ終了の小括弧
        PrintLine(FileNo, "}")     'シェープ終了の小括弧
        PrintLine(FileNo, "}")     '変換シェープ終了の小括弧
        If ConCk.Checked = True Then
            Contour()
        End If
        If SokumenCk.Checked = True Then
            ' ii, kk and jj select the boundary slice that each side-face routine draws. The top Z
            ' face is skipped when the ground drape replaces it.
            ii = 1
            XSokumenY()
            ii = Nx
            XSokumenY()
            kk = 1
            ZSokumenY()
            If DEMCk.Checked = False Then
                kk = Nz
                ZSokumenY()
            End If
            jj = Ny
            YSokumenY()
            ' Called last because it ReDims Z2D, Q and CLF, which the face output above has
            ' already used.
            If DEMCk.Checked = True Then Elevation_DEMY()
        Else
            If SokumenCk.Checked = False Then
                Dim Mes As String
                '次の文を表示します。
                Mes = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
                'OKが押されたら表示します。
                If Mes = "" Then Exit Sub
                ' A blank entry or Cancel ends the loop. Otherwise the new position is stored,
                ' Danmen refills the section data, and YDanmen calls itself again for the next
                ' cut.
                DanmenT.Text = Val(Mes)
                Danmen()
                YDanmen()
            End If
        End If
    End Sub
End Class
