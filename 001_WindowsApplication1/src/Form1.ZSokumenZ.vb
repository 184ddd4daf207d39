' Writes a VRML 2.0 world file describing a colored grid surface and how it is viewed.
' Button12_Click checks the view and light angle text boxes and asks for a file name. It then
' opens the file on number 3 and writes the header, navigation, background, viewpoint and optional
' light. PointData and the optional grid routines follow, and the file is closed and shown in
' Form3's browser. ZSokumenZ writes one Transform node to the same FileNo, so it has to run while
' that file is open.
Imports System.Math

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' φc is the viewpoint elevation in degrees, cx–cz are the viewpoint position and bx–bz are the
    ''' light direction, all written into the file header.
    ''' </summary>
    Dim φc As Double
    Dim bx, by, bz As Double
    Dim cx, cy, cz As Double
    Dim ax, ay, az As Double
    Dim LightT, Rc As Double

    Private Sub ZSokumenZ()

        ' Holds one color index per grid node and is resized to the current grid on every call.
        ReDim CLF(Nx, Ny)


        '色分け
        CoDf = (Ed - Sta) / ColorNo


        'ヒータin Transform
        PrintLine(FileNo, "Transform{")
        ' Turns the surface about the z axis by θc degrees, converted to radians and negated.
        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
        'ヒーターin children
        PrintLine(FileNo, "children Shape{")
        'ヒーターin geometry
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        'ヒーターin coord
        PrintLine(FileNo, "coord Coordinate{")
        'ヒータの座標
        PrintLine(FileNo, "point[")
        For i = 1 To Nx
            For j = 1 To Ny
                ' j varies fastest, so node (i, j) gets the zero-based index Ny*(i-1)+(j-1); every
                ' node sits at height Z(1), scaled by the text-box factors.
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(1) * Val(ZDT.Text), ",")
            Next
        Next
        'ヒーターin
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        'ヒーターの<座標インデックス>
        PrintLine(FileNo, "coordIndex[")
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                ' Each quad lists (i,j), (i+1,j), (i+1,j+1), (i,j+1) and ends with -1; for
                ' example, Ny 3, i 1 and j 1 give 0, 3, 4, 1.
                PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * i + j, ",", Ny * (i - 1) + j, ",", -1, ",")
            Next
        Next
        'ヒーターin
        PrintLine(FileNo, "]")
        'ヒーター色
        PrintLine(FileNo, "color Color{")
        'ヒーター色座標
        PrintLine(FileNo, "color[")
        ' Palette entry 0 is black and is kept for nodes without data; entries 1 to ColorNo follow
        ' it.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        'ヒーターin
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        '色インデックス
        PrintLine(FileNo, "colorIndex[")
        For i = 1 To Nx
            For j = 1 To Ny
                ' 9.0E+150 marks a node with no value. Values below Sta clamp to band 1, and
                ' values from the start of the top band upward go to ColorNo. With Sta 0, CoDf 2
                ' and ColorNo 5, a value of 4.5 meets 4 ≤ v < 6 and gets band 3, while 12 gets
                ' band 5.
                If F(i, j, 1) = 9.0E+150 Then
                    CLF(i, j) = 0
                ElseIf F(i, j, 1) < Sta Then
                    CLF(i, j) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(i, j, 1) Then
                    CLF(i, j) = ColorNo
                Else
                    For n = 1 To ColorNo
                        If Sta + CoDf * (n - 1) <= F(i, j, 1) And F(i, j, 1) < Sta + CoDf * n Then
                            CLF(i, j) = n
                            Exit For
                        End If
                    Next
                End If
            Next
            ' Progress is reported once per row as a percentage of Nx.
            Form2.ProgressBar1.Value = CInt(i / Nx * 100)
        Next

        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                nn = 0
                ' If any corner of the quad has no data, the whole face is drawn with color 0.
                If F(i, j, 1) = 9.0E+150 Then nn = 100
                If F(i + 1, j, 1) = 9.0E+150 Then nn = 100
                If F(i + 1, j + 1, 1) = 9.0E+150 Then nn = 100
                If F(i, j + 1, 1) = 9.0E+150 Then nn = 100

                If nn = 0 Then
                    ' Color indices use the same corner order as coordIndex, so each vertex keeps
                    ' its own node's band.
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", CLF(i, j + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next
        'ヒーター色インデックスin
        PrintLine(FileNo, "]")
        ' solid FALSE makes both sides of the surface visible.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        '色inヒーター
        PrintLine(FileNo, "}")
        'Transform in
        PrintLine(FileNo, "}")
    End Sub

    Private Sub Button12_Click(sender As System.Object, e As System.EventArgs) Handles Button12.Click

        SitenOK()
        ' An angle that is out of range or empty stops the export silently, before any file is
        ' opened.
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
            Exit Sub
        End If
        If Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
            Exit Sub
        End If
        If Val(LightTrendT.Text) < 0 Or 360 <= Val(LightTrendT.Text) Or LightTrendT.Text = "" Then
            Exit Sub
        End If
        If Val(LightDipT.Text) < -90 Or 90 < Val(LightDipT.Text) Or LightDipT.Text = "" Then
            Exit Sub
        End If

        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            FileNo = 3
            ' Every later PrintLine in this class writes to this shared FileNo until FileClose
            ' below.
            FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)

            'VRMLブラウザ初期設定
            PrintLine(FileNo, "#VRML V2.0 utf8")
            'ナビゲーション
            PrintLine(FileNo, "NavigationInfo {")
            If hedlightCk.Checked = True Then
                PrintLine(FileNo, "headlight TRUE")
            ElseIf hedlightCk.Checked = False Then
                PrintLine(FileNo, "headlight FALSE")
            End If
            PrintLine(FileNo, "}")

            'Background in
            PrintLine(FileNo, "Background{")
            '背景色
            PrintLine(FileNo, "skyColor[")
            If BackCk.Checked = False Then
                PrintLine(FileNo, "0 0 0")
            ElseIf BackCk.Checked = True Then
                PrintLine(FileNo, "1 1 1")
            End If
            'Background in
            PrintLine(FileNo, "]")
            PrintLine(FileNo, "}")

            'ビューポイント
            PrintLine(FileNo, "Viewpoint{")
            PrintLine(FileNo, "position", cx, cy, cz)
            ' Tilts the camera about the x axis by 90 minus φc degrees, in radians; φc of 90 gives
            ' no tilt.
            PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * PI / 180)
            PrintLine(FileNo, "}")

            'ライト初期設定
            If hedlightCk.Checked = False Then
                ' The directional light is written only when the headlight is off.
                PrintLine(FileNo, "DirectionalLight{")
                'ライトの方向
                PrintLine(FileNo, "direction", bx, by, bz)
                '環境光強度
                PrintLine(FileNo, "ambientIntensity", 0.5)
                PrintLine(FileNo, "}")
            End If
            PointData()

            If GridLineCk.Checked = True Then
                GridLine()
            End If
            If GridS3Ck.Checked = True Then
                GridS3()
            End If

            FileClose(FileNo)

            ' The saved file is opened in Form3's web browser control.
            Form3.Visible = True
            '保存したファイルを表示する
            Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)

        End If
    End Sub

End Class
