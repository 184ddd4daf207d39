' Writes VRML scene text to the open file FileNo, each node wrapped in a Transform rotated about
' the z axis by -θc degrees, converted to radians. XDanmen writes a colored face mesh for a
' section at fixed x, then may add Contour's line segments and side faces. GridS3 writes a gray
' edge grid from the X, Y, Z node arrays. The order of each point list fixes the indices written
' after it, so the two must change together.
Option Strict Off
Option Explicit On
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ii, jj and kk hold the grid index of the side face XDanmen writes next; each is set just
    ''' before the matching call.
    ''' </summary>
    Dim ii As Long
    Dim jj As Long
    Dim kk As Long


    Private Sub GridS3()
        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedLineSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        'X方向の格子線
        For i = 1 To Ny
            ' Each pass writes four points, making two segments: along x at Z(1), then along z at
            ' X(1). The Y and Z loops follow the same pattern, giving 2*(Nx+Ny+Nz) segments.
            PrintLine(FileNo, X(1), Y(i), Z(1), ",")
            PrintLine(FileNo, X(Nx), Y(i), Z(1), ",")
            PrintLine(FileNo, X(1), Y(i), Z(1), ",")
            PrintLine(FileNo, X(1), Y(i), Z(Nz), ",")
        Next i
        'Y方向の格子線
        For i = 1 To Nx
            PrintLine(FileNo, X(i), Y(1), Z(1), ",")
            PrintLine(FileNo, X(i), Y(Ny), Z(1), ",")
            PrintLine(FileNo, X(i), Y(Ny), Z(1), ",")
            PrintLine(FileNo, X(i), Y(Ny), Z(Nz), ",")
        Next i
        'Z方向の格子線
        For i = 1 To Nz
            PrintLine(FileNo, X(1), Y(1), Z(i), ",")
            PrintLine(FileNo, X(1), Y(Ny), Z(i), ",")
            PrintLine(FileNo, X(1), Y(Ny), Z(i), ",")
            PrintLine(FileNo, X(Nx), Y(Ny), Z(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        ' Segment i joins points 2(i-1) and 2(i-1)+1; for example, i=3 gives 4,5,-1.
        For i = 1 To 2 * (Nx + Ny + Nz)
            PrintLine(FileNo, 2 * (i - 1), ",", 2 * (i - 1) + 1, ",", -1, ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, "1 0 0 ,")
        PrintLine(FileNo, "0 1 0 ,")
        PrintLine(FileNo, "0 0 1 ,")
        PrintLine(FileNo, "0.5 0.5 0.5 ,")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        For i = 1 To 2 * (Nx + Ny + Nz)
            ' Three entries per segment cover its two vertices and the -1 terminator; all use
            ' palette entry 3, the gray.
            PrintLine(FileNo, "3,3,3,")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub

    Private Sub Contour()
        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "appearance Appearance {")
        PrintLine(FileNo, "material Material {")
        PrintLine(FileNo, "emissiveColor 0 0 0")
        PrintLine(FileNo, "transparency  0")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "geometry IndexedLineSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        '点
        For i = 0 To Umax
            ' The section position from DanmenT fills the axis picked by XOP, YOP or ZOP, and each
            ' coordinate is scaled by XDT, YDT or ZDT; a z section with DEMCk checked takes its
            ' height from PzL instead.
            If XOP.Checked = True Then
                PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), PxL(i) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
            ElseIf YOP.Checked = True Then
                PrintLine(FileNo, PxL(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
            ElseIf ZOP.Checked = True Then
                If (DEMCk.Checked = True) Then
                    PrintLine(FileNo, PxL(i) * Val(XDT.Text), PyL(i) * Val(YDT.Text), PzL(i) * Val(ZDT.Text), ",")
                Else
                    PrintLine(FileNo, PxL(i) * Val(XDT.Text), PyL(i) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
                End If
            End If
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        ' Consecutive points pair into segments: Umax=5 gives six points and segments
        ' (0,1),(2,3),(4,5).
        For i = 0 To (Umax + 1) / 2 - 1
            PrintLine(FileNo, 2 * i, ",", 2 * i + 1, ",", -1, ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "colorIndex[")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub
    Private Sub XDanmen()
        '壁の座標値
        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Points are written with k innermost, so point (j,k) has index Nz*(j-1)+(k-1). With DEMCk
        ' checked, a point above the terrain height Z2D(j) is clamped down to it.
        For j = 1 To Ny
            For k = 1 To Nz
                If (DEMCk.Checked = True) And (Z2D(j) < Z(k)) Then
                    PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z2D(j) * Val(ZDT.Text), ",")
                Else
                    PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                End If
            Next k
        Next j

        '壁面の座標値の定義
        If DEMCk.Checked = True Then
            ' Ny extra terrain-height points follow the grid, at indices Ny*Nz+(j-1).
            For j = 1 To Ny
                PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z2D(j) * Val(ZDT.Text), ",")
            Next j
        End If

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        For j = 1 To Ny - 1
            For k = 1 To Nz - 1
                ' Quad (j,k),(j+1,k),(j+1,k+1),(j,k+1); with Nz=3, j=1, k=1 this gives 0,3,4,1.
                PrintLine(FileNo, Nz * (j - 1) + (k - 1), ",", Nz * j + (k - 1), ",", Nz * j + k, ",", Nz * (j - 1) + k, ",", -1, ",")
            Next k
        Next j
        '壁面の連結
        If DEMCk.Checked = True Then
            For j = 1 To Ny - 1
                ' Joins the top row of columns j and j+1 to the extra terrain points; for example,
                ' Nz=3, Ny=4, j=1 gives 2,5,13,12.
                PrintLine(FileNo, Nz * (j - 1) + Nz - 1, ",", Nz * j + Nz - 1, ",", Ny * Nz + j, ",", Ny * Nz + j - 1, ",", -1, ",")
            Next j
        End If
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Palette entry 0 is black, and colorIndex 0 below selects it; entries 1 to ColorNo follow
        ' from CoRF, CoGF and CoBF.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        For j = 1 To Ny - 1
            For k = 1 To Nz - 1
                ' If any corner's Q equals the 9.0E+150 marker, all four vertices get black;
                ' otherwise each vertex takes its CLF index.
                nn = 0
                If Q(j, k) = 9.0E+150 Then nn = 100
                If Q(j + 1, k) = 9.0E+150 Then nn = 100
                If Q(j + 1, k + 1) = 9.0E+150 Then nn = 100
                If Q(j, k + 1) = 9.0E+150 Then nn = 100
                If nn = 0 Then
                    PrintLine(FileNo, CLF(j, k), ",", CLF(j + 1, k), ",", CLF(j + 1, k + 1), ",", CLF(j, k + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next k
        Next j
        '壁面の色インデックス
        If DEMCk.Checked = True Then
            ' One black entry per wall quad, Ny-1 in all; j only counts.
            For j = (Ny - 1) * (Nz - 1) + 1 To (Ny - 1) * (Nz - 1) + (Ny - 1)
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
            Next j
        End If

        PrintLine(FileNo, "]")
        'solid
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")


        If ConCk.Checked = True Then Call Contour()

        ' Writes the two y ends, the bottom and the far x face. The top at Nz is written only
        ' without DEMCk; with DEMCk, Elevation_DEMX is called instead.
        If SokumenCk.Checked = True Then
            'ｙ方向左側面
            jj = 1
            Call YSokumenX()
            'ｙ方向右側面
            jj = Ny
            Call YSokumenX()
            'ｚ方向底面
            kk = 1
            Call ZSokumenX()
            'ｚ方向上面
            If DEMCk.Checked = False Then kk = Nz : Call ZSokumenX()
            'ｘ方向背面
            ii = Nx
            Call XSokumenX()
            '地形面
            If DEMCk.Checked = True Then Call Elevation_DEMX()

        ElseIf SokumenCk.Checked = False Then

            Dim tDanmen As String

            ' Cancel or an empty entry ends the loop here, and a non-numeric entry becomes 0
            ' through Val. Each accepted position reruns Danmen, then recursively appends another
            ' section to the same file.
            tDanmen = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", _
                                "断面を切る位置の選択")
            If tDanmen = "" Then Exit Sub
            DanmenT.Text = Val(tDanmen)
            Call Danmen()
            Call XDanmen()
        End If
    End Sub

End Class
