Partial Public Class Form1
    Inherits Form


    '***** 管理 *****

    Private Sub Button10_Click(sender As Object, e As EventArgs)
        ' SitenOK is called before the angle checks, so it runs even when those checks end the
        ' handler early.
        SitenOK()
        ' Val of an empty string is 0, which passes both range tests, so the explicit empty check
        ' is what rejects a blank box. The accepted range is 0 to just under 360, so 360 exits and
        ' 359.9 passes.
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then Exit Sub
        ' Unlike the θ check, both ends are allowed here, so -90 and 90 pass.
        If Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then Exit Sub
        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            '***** ﾌｧｲﾙを開く *****
            FileNo = 5
            ' OpenMode.Output creates the file or truncates an existing one. The fixed number 5 is
            ' the handle every PrintLine and Print below writes to.
            FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)

            '***** VRML出力 *****
            If Button10.Text = "断面図（VRML）出力" Then
                PrintLine(FileNo, "#VRML V2.0 utf8")
                PrintLine(FileNo, "NavigationInfo {")
                ' Headlight and the DirectionalLight below are exclusive, so the scene is lit by
                ' one or the other, never both.
                If hedlightCk.Checked = True Then
                    PrintLine(FileNo, "headlight TRUE")     'ヘッドライト
                ElseIf hedlightCk.Checked = False Then
                    PrintLine(FileNo, "headlight FALSE")
                End If
                PrintLine(FileNo, "}")
                '***** 背景設定 *****
                PrintLine(FileNo, "Background{")
                PrintLine(FileNo, "skyColor[")
                ' skyColor gets a single color, either black or white depending on BackCk.
                If BackCk.Checked = False Then PrintLine(FileNo, "0 0 0")
                If BackCk.Checked = True Then PrintLine(FileNo, "1 1 1")
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                '***** 視点設定 *****
                PrintLine(FileNo, "Viewpoint{")
                PrintLine(FileNo, "position", cx, cy, cz)
                ' Rotation about the X axis by (90 - φc) degrees, converted to radians. For
                ' example, φc = 30 gives 60° ≈ 1.047 rad, and φc = 90 gives 0, the default VRML
                ' view down the -Z axis.
                PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * Math.PI / 180)
                PrintLine(FileNo, "}")
                '***** 光の当たり方設定 *****
                If hedlightCk.Checked = False Then
                    PrintLine(FileNo, "DirectionalLight{")
                    PrintLine(FileNo, "direction", bx, by, bz)
                    PrintLine(FileNo, "ambientIntensity", 0.5)
                    PrintLine(FileNo, "}")
                End If

                '*****　Ｘ方向 *****
                If XOP.Checked = True Then
                    PrintLine(FileNo, "Transform{")                 '回転
                    ' Rotation about the Z axis by -θc degrees in radians. The contour-line
                    ' Transform uses the same angle so the lines stay aligned with the faces.
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "geometry IndexedFaceSet{")
                    '***** コンターの座標 *****
                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")
                    ' Points are written with k varying fastest, so node (j, k) gets point index
                    ' Nz*(j-1)+(k-1). X is fixed at the section position.
                    For j = 1 To Ny
                        For k = 1 To Nz
                            PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "coordIndex[")
                    For j = 1 To Ny - 1
                        For k = 1 To Nz - 1
                            ' Each grid cell becomes one quad, with corners (j,k), (j+1,k),
                            ' (j+1,k+1), (j,k+1), ended by -1. With Ny=3 and Nz=4, the cell j=1,
                            ' k=1 gives 0,4,5,1, and there are (3-1)*(4-1)=6 faces.
                            PrintLine(FileNo, Nz * (j - 1) + (k - 1), ",", Nz * j + (k - 1), ",", Nz * j + k, ",", Nz * (j - 1) + k, ",", -1, ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    '***** 色の定義 *****
                    PrintLine(FileNo, "color Color{")
                    PrintLine(FileNo, "color[")
                    ' Entry 0 is black, so palette entries CoRF(1..155) land at color indices
                    ' 1..155 and CLF values can be used directly as indices.
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                    For i = 1 To 155
                        PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                    Next
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "colorIndex[")
                    For j = 1 To Ny - 1
                        For k = 1 To Nz - 1
                            ' colorIndex follows coordIndex corner for corner, with the same -1
                            ' terminators, so each vertex takes the palette color of its node.
                            ' Every CLF value must stay within 0..155.
                            PrintLine(FileNo, CLF(j, k), ",", CLF(j + 1, k), ",", CLF(j + 1, k + 1), ",", CLF(j, k + 1), ",", -1, ",")
                        Next
                    Next
                    '***** 面の両面性、稜線の処理 *****
                    PrintLine(FileNo, "]")
                    ' solid FALSE draws both faces of each quad, so the plane stays visible from
                    ' either side.
                    PrintLine(FileNo, "solid FALSE")        '両面可視化
                    PrintLine(FileNo, "creaseAngle 0.5")    '稜線(30°以上なら)ハイライト
                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")


                ElseIf YOP.Checked = True Then
                    '*****　Ｙ方向 *****
                    PrintLine(FileNo, "Transform{")                 '回転
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "geometry IndexedFaceSet{")
                    '***** コンターの座標 *****
                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")
                    ' The Y section uses the same layout as the X section with i over Nx in place
                    ' of j, so the point index is Nz*(i-1)+(k-1).
                    For i = 1 To Nx
                        For k = 1 To Nz
                            PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "coordIndex[")
                    For i = 1 To Nx - 1
                        For k = 1 To Nz - 1
                            PrintLine(FileNo, Nz * (i - 1) + (k - 1), ",", Nz * i + (k - 1), ",", Nz * i + k, ",", Nz * (i - 1) + k, ",", -1, ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    '***** 色の定義 *****
                    PrintLine(FileNo, "color Color{")
                    PrintLine(FileNo, "color[")
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                    For i = 1 To 155
                        PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                    Next
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "colorIndex[")
                    For i = 1 To Nx - 1
                        For k = 1 To Nz - 1
                            PrintLine(FileNo, CLF(i, k), ",", CLF(i + 1, k), ",", CLF(i + 1, k + 1), ",", CLF(i, k + 1), ",", -1, ",")
                        Next
                    Next
                    '***** 面の両面性、稜線の処理 *****
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "solid FALSE")        '両面可視化
                    PrintLine(FileNo, "creaseAngle 0.5")    '稜線(30°以上なら)ハイライト
                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")


                ElseIf ZOP.Checked = True Then
                    '*****　Ｚ方向 *****
                    PrintLine(FileNo, "Transform{")                 '回転
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "geometry IndexedFaceSet{")
                    '***** コンターの座標 *****
                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")
                    For i = 1 To Nx
                        For j = 1 To Ny
                            PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "coordIndex[")
                    For i = 1 To Nx - 1
                        For j = 1 To Ny - 1
                            ' Here j is the inner loop, so the row stride is Ny rather than Nz.
                            ' Node (i, j) has index Ny*(i-1)+(j-1).
                            PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * i + j, ",", Ny * (i - 1) + j, ",", -1, ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    '***** 色の定義 *****
                    PrintLine(FileNo, "color Color{")
                    PrintLine(FileNo, "color[")
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                    For i = 1 To 155
                        PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                    Next
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "colorIndex[")
                    For i = 1 To Nx - 1
                        For j = 1 To Ny - 1
                            ' As in the other sections, the color corners follow the same order as
                            ' the coordIndex quad above.
                            PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", CLF(i, j + 1), ",", -1, ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")

                    '***** 面の両面性、稜線の処理 *****
                    PrintLine(FileNo, "solid FALSE")        '両面可視化
                    PrintLine(FileNo, "creaseAngle 0.5")    '稜線(30°以上なら)ハイライト
                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")

                End If
                '***** 符号表示 *****
                If ConCk.Checked = True Then
                    ' The contour lines get the same Z rotation as the face set so both line up in
                    ' the scene.
                    PrintLine(FileNo, "Transform{")                 '回転
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "appearance Appearance {")
                    PrintLine(FileNo, "material Material {")
                    ' With no Color node on the line set, the lines are drawn in emissiveColor, so
                    ' they appear black.
                    PrintLine(FileNo, "emissiveColor 0 0 0")
                    PrintLine(FileNo, "transparency  0")    '透過度 0は透明でない（デフォルト値）
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "geometry IndexedLineSet{")
                    '***** 符号の座標 *****
                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")
                    ' Umax+1 points are written, and consecutive pairs are the two ends of one
                    ' segment. PxL and PyL are in-plane coordinates mapped onto the two axes other
                    ' than the section axis.
                    For i = 0 To Umax
                        If XOP.Checked = True Then
                            PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), PxL(i) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
                        ElseIf YOP.Checked = True Then
                            PrintLine(FileNo, PxL(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
                        ElseIf ZOP.Checked = True Then
                            PrintLine(FileNo, PxL(i) * Val(XDT.Text), PyL(i) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
                        End If
                    Next
                    '(Umax+1)/2個のデータがある
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    '***** 座標と色の対応 *****
                    PrintLine(FileNo, "coordIndex[")
                    ' Each pair 2i, 2i+1 forms one segment. For example, Umax=5 gives six points,
                    ' i = 0..2, and segments (0,1), (2,3), (4,5). An odd Umax is needed for every
                    ' point to belong to a pair.
                    For i = 0 To (Umax + 1) / 2 - 1
                        PrintLine(FileNo, 2 * i, ",", 2 * i + 1, ",", -1, ",")
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "colorIndex[")
                    PrintLine(FileNo, "]")

                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                End If

                ' These routines are called before FileClose, so file 5 is still open while they
                ' run.
                If PointCk.Checked = True Then PointData()
                If GridLineCk.Checked = True Then GridLine()
                If GridS3Ck.Checked Then GridS3()

                '***** 断面図（格子）出力 *****
            ElseIf Button10.Text = "断面図（格子）出力" Then
                If XOP.Checked = True Then
                    'データ数出力
                    PrintLine(FileNo, Ny, Nz, Ymin, Zmin, Dy * Val(YDT.Text), Dz * Val(ZDT.Text))
                    For j = 1 To Ny
                        For k = 1 To Nz
                            ' Print writes no line break, so every value follows the header on one
                            ' line, separated by print zones. The order has k varying fastest, the
                            ' same node order as the VRML point lists.
                            Print(FileNo, Q(j, k)) '値の出力
                        Next
                    Next
                ElseIf YOP.Checked = True Then
                    'データ数出力
                    PrintLine(FileNo, Nx, Nz, Xmin, Zmin, Dx * Val(XDT.Text), Dz * Val(ZDT.Text))
                    For i = 1 To Nx
                        For k = 1 To Nz
                            ' Same layout as the X branch, with i over Nx as the outer loop.
                            Print(FileNo, Q(i, k)) '値の出力
                        Next
                    Next
                ElseIf ZOP.Checked = True Then
                    'データ数出力
                    PrintLine(FileNo, Nx, Ny, Xmin, Ymin, Dx * Val(XDT.Text), Dy * Val(YDT.Text))
                    For i = 1 To Nx
                        For j = 1 To Ny
                            ' Same layout again, with j varying fastest.
                            Print(FileNo, Q(i, j)) '値の出力
                        Next
                    Next
                End If

            End If

            '***** ファイルを閉じる *****
            FileClose(FileNo)
            ' The browser navigates to the saved file whichever format was written, including the
            ' plain value table.
            Form5.Text = "VRML_断面図"
            Form5.Visible = True
            Form5.WebBrowser1.Navigate(SaveFileDialog1.FileName)
        End If
    End Sub


End Class
