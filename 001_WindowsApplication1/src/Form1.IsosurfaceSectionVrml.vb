' Builds a VRML 2.0 scene of isosurfaces, a coloured cross-section and optional contour lines from
' the current grid data, then shows the saved file in a browser window. One button handler checks
' the inputs and runs Danmen, Point_Calc and SitenOK in that order; it then checks the view and
' light angles and asks for a file name. For each surface it calls Calc_1 and Color_Calc and
' writes that surface's shapes from the arrays they leave behind. It then writes the section
' plane, the contours and any extra point or grid layers before closing the file.
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exits early on bad input, so nothing is computed and no file is opened; every shape it
    ''' writes shares one Z rotation so the surfaces, section and lines stay aligned.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Val of a non-numeric string returns 0, so a text that is not a number passes the
        ' negative check here and counts as zero faces.
        If (StartT.Text = "") Or (FaceNT.Text = "") Or (IntervalT.Text = "") Or (Val(FaceNT.Text) < 0) Then
            MsgBox("開始値，面の数，間隔を正しく入力してください。")
            Exit Sub
        End If
        If TouchiVC.Checked = True And TouchiVT.Text = "" Then
            MsgBox("作成する等値面の値を入力してください。")
            Exit Sub
        End If
        ' An empty section position is accepted only with the Z plane selected; the ZOP branches
        ' below then use DEMDanmen or the PzL heights instead of a fixed level.
        If DanmenT.Text = "" Then
            If ZOP.Checked Then
            Else
                MsgBox("断面を切る位置を入力してください。")
                Exit Sub
            End If
        End If

        ' These three calls run before the angle checks, so the computed state is rebuilt even
        ' when the method later exits without saving.
        Call Danmen()
        Me.Cursor = Cursors.WaitCursor
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Form2.ProgressBar2.Visible = True
        Call Point_Calc()
        Form2.Visible = False
        Form2.ProgressBar1.Visible = False
        Form2.ProgressBar2.Visible = False

        Call SitenOK()
        Me.Cursor = Cursors.Default

        ' These angle checks fail silently and leave the method before the save dialog, with no
        ' message to the user.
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
        SaveFileDialog1.InitialDirectory = ""        'ダイアログボックスを表示するフォルダ
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"        '［ファイルの種類］に表示されるフィルタ
        SaveFileDialog1.FilterIndex = 1        '初期で表示するフィルタの番号
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            'OKボタンがクリックされたとき、選択されたファイルに書き出す
            Me.Cursor = Cursors.WaitCursor
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True
            Form2.ProgressBar2.Visible = True
            ' FileNo is a form-level field set before the file is opened, so every PrintLine that
            ' follows writes to this file.
            FileNo = 6
            FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)
            ' PrintLine separates several arguments with print-zone spacing, which VRML reads as
            ' plain whitespace, so numbers and keywords can be passed as separate items.
            PrintLine(FileNo, "#VRML V2.0 utf8")
            PrintLine(FileNo, "NavigationInfo {")
            ' A headlight is written only when the box is checked; otherwise the DirectionalLight
            ' block further down supplies the lighting.
            If hedlightCk.Checked Then
                PrintLine(FileNo, "headlight TRUE")
            ElseIf hedlightCk.Checked = False Then
                PrintLine(FileNo, "headlight FALSE")
            End If
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "Background{")
            PrintLine(FileNo, "skyColor[")
            ' The sky colour is black (0 0 0) unless BackCk is checked, which gives white (1 1 1).
            If BackCk.Checked = False Then
                PrintLine(FileNo, "0 0 0")
            ElseIf BackCk.Checked = True Then
                PrintLine(FileNo, "1 1 1")
            End If
            PrintLine(FileNo, "]")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "Viewpoint{")
            PrintLine(FileNo, "position", cx, cy, cz)
            ' Turns the camera about the X axis by (90 - φc) degrees, converted to radians; for
            ' example φc = 30 gives 60°, about 1.047 rad.
            PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * PI / 180)
            PrintLine(FileNo, "}")
            If hedlightCk.Checked = False Then
                PrintLine(FileNo, "DirectionalLight{")
                ' The light direction comes from bx, by, bz, which are not set in this method and
                ' must already hold values from the earlier calculation steps.
                PrintLine(FileNo, "direction", bx, by, bz)
                PrintLine(FileNo, "ambientIntensity", 0.5)
                PrintLine(FileNo, "}")
            End If

            ' Surfaces are numbered 1 to FN; the per-surface arrays (PX, PY, PZ, delta, L, FCoL)
            ' are read right after Calc_1 and Color_Calc run for index cv.
            For cv = 1 To FN
                '面の作成
                Call Calc_1()
                Call Color_Calc()

                ' When ColorGridCk is unchecked, the filled surface is written, followed by its
                ' wire grid if any axis grid is checked; when it is checked, only the grid lines
                ' are written.
                If ColorGridCk.Checked = False Then
                    PrintLine(FileNo, "Transform{")
                    ' Rotates about the Z axis by -θc degrees in radians; for example θc = 90
                    ' gives -1.5708, about -π/2.
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "appearance Appearance {")
                    PrintLine(FileNo, "material Material {")
                    ' FCoL(cv) picks one palette entry, so each whole surface gets a single
                    ' colour.
                    PrintLine(FileNo, "diffuseColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                    ' With transparency on, the emissive colour is set equal to the diffuse colour
                    ' and the transparency level comes from Par.
                    If ToumeiCK.Checked = False Then
                        PrintLine(FileNo, "transparency", 0)
                    ElseIf ToumeiCK.Checked = True Then
                        PrintLine(FileNo, "emissiveColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                        PrintLine(FileNo, "transparency", Par)
                        PrintLine(FileNo, "ambientIntensity 0.5")
                    End If
                    PrintLine(FileNo, "specularColor 0.5 0.5 0.5")
                    PrintLine(FileNo, "shininess 0.2")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "geometry IndexedFaceSet{")
                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")
                    ' Points are written from index 0 because VRML coordIndex is zero-based; the
                    ' delta entries must refer to these positions. Each axis is stretched by its
                    ' own exaggeration factor from XDT, YDT or ZDT.
                    For i = 0 To Nmax
                        PrintLine(FileNo, PX(i) * Val(XDT.Text), PY(i) * Val(YDT.Text), PZ(i) * Val(ZDT.Text), ",")
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "coordIndex[")
                    ' Each delta row is one triangle, and -1 closes that face.
                    For i = 1 To deltaMax(cv)
                        PrintLine(FileNo, delta(i, 1), ",", delta(i, 2), ",", delta(i, 3), ",", -1, ",")
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "solid FALSE")
                    PrintLine(FileNo, "creaseAngle 0.0")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    If XGridCk.Checked = True Or YGridCk.Checked = True Or ZGridCk.Checked = True Then
                        PrintLine(FileNo, "Transform{")
                        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                        PrintLine(FileNo, "children Shape{")
                        PrintLine(FileNo, "appearance Appearance {")
                        PrintLine(FileNo, "material Material {")
                        PrintLine(FileNo, "emissiveColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                        PrintLine(FileNo, "transparency  0")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "geometry IndexedLineSet{")
                        PrintLine(FileNo, "coord Coordinate{")
                        PrintLine(FileNo, "point[")
                        For i = 0 To Nmax
                            PrintLine(FileNo, PX(i) * Val(XDT.Text), PY(i) * Val(YDT.Text), PZ(i) * Val(ZDT.Text), ",")
                        Next
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "coordIndex[")
                        ' Each L row is a two-point segment of the wire grid, taken from the same
                        ' point list as the faces.
                        For i = 1 To mMax(cv)
                            PrintLine(FileNo, L(i, 1), ",", L(i, 2), ",", -1, ",")
                        Next
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "colorIndex[")
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                    End If
                Else
                    If ColorGridCk.Checked = True Then
                        PrintLine(FileNo, "Transform{")
                        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                        PrintLine(FileNo, "children Shape{")
                        PrintLine(FileNo, "appearance Appearance {")
                        PrintLine(FileNo, "material Material {")
                        PrintLine(FileNo, "emissiveColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                        PrintLine(FileNo, "transparency  0")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "geometry IndexedLineSet{")
                        PrintLine(FileNo, "coord Coordinate{")
                        PrintLine(FileNo, "point[")
                        For i = 0 To Nmax
                            PrintLine(FileNo, PX(i) * Val(XDT.Text), PY(i) * Val(YDT.Text), PZ(i) * Val(ZDT.Text), ",")
                        Next
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "coordIndex[")
                        For i = 1 To mMax(cv)
                            PrintLine(FileNo, L(i, 1), ",", L(i, 2), ",", -1, ",")
                        Next
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "colorIndex[")
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                    End If
                End If
            Next
            ' The section is a regular grid of vertices on the chosen plane, coloured per vertex
            ' through CLF.
            If XOP.Checked Then
                '断面の作成
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "geometry IndexedFaceSet{")
                PrintLine(FileNo, "coord Coordinate{")
                PrintLine(FileNo, "point[")
                ' Vertex (j, k) is stored at zero-based index Nz*(j-1)+k-1 because k runs fastest;
                ' with Nz = 3, (1,1) is 0 and (2,1) is 3.
                For j = 1 To Ny
                    For k = 1 To Nz
                        PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                    Next
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "coordIndex[")
                For j = 1 To Ny - 1
                    For k = 1 To Nz - 1
                        ' Each quad links (j,k), (j+1,k), (j+1,k+1) and (j,k+1); with Nz = 3, j =
                        ' 1 and k = 1 this gives 0, 3, 4, 1.
                        PrintLine(FileNo, Nz * (j - 1) + k - 1, ",", Nz * j + k - 1, ",", Nz * j + k, ",", Nz * (j - 1) + k, ",", -1, ",")
                    Next
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "color Color{")
                PrintLine(FileNo, "color[")
                ' Black takes palette slot 0 and CoRF/CoGF/CoBF fill slots 1 to ColorNo, so a CLF
                ' value indexes the palette directly and a value of 0 shows black.
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                For i = 1 To ColorNo
                    PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "colorIndex[")
                For j = 1 To Ny - 1
                    For k = 1 To Nz - 1
                        ' The colour indices follow the same corner order as the coordIndex quad
                        ' above, so each corner gets its own CLF colour.
                        PrintLine(FileNo, CLF(j, k), ",", CLF(j + 1, k), ",", CLF(j + 1, k + 1), ",", CLF(j, k + 1), ",", -1, ",")
                    Next
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "solid FALSE")
                PrintLine(FileNo, "creaseAngle 0.5")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
            ElseIf YOP.Checked = True Then
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "geometry IndexedFaceSet{")
                PrintLine(FileNo, "coord Coordinate{")
                PrintLine(FileNo, "point[")
                For i = 1 To Nx
                    For k = 1 To Nz
                        ' For the Y plane, x varies in the outer loop, so index Nz*(i-1)+k-1
                        ' locates vertex (i, k) in the same way as the X-plane case.
                        PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")
                    Next
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "coordIndex[")
                For i = 1 To Nx - 1
                    For k = 1 To Nz - 1
                        PrintLine(FileNo, Nz * (i - 1) + k - 1, ",", Nz * i + k - 1, ",", Nz * i + k, ",", Nz * (i - 1) + k, ",", -1, ",")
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
                For i = 1 To Nx - 1
                    For k = 1 To Nz - 1
                        PrintLine(FileNo, CLF(i, k), ",", CLF(i + 1, k), ",", CLF(i + 1, k + 1), ",", CLF(i, k + 1), ",", -1, ",")
                    Next
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "solid FALSE")
                PrintLine(FileNo, "creaseAngle 0.5")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
            ElseIf ZOP.Checked = True Then
                ' With DEM data and no fixed height, DEMDanmen writes the section in place of the
                ' flat plane.
                If DEMCk.Checked = True And DanmenT.Text = "" Then
                    Call DEMDanmen()
                Else
                    PrintLine(FileNo, "Transform{")
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "geometry IndexedFaceSet{")
                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")
                    For i = 1 To Nx
                        For j = 1 To Ny
                            ' For the Z plane, y varies fastest, so the stride is Ny; with Ny = 4,
                            ' vertex (2,1) is index 4.
                            PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "coordIndex[")
                    For i = 1 To Nx - 1
                        For j = 1 To Ny - 1
                            PrintLine(FileNo, Ny * (i - 1) + j - 1, ",", Ny * i + j - 1, ",", Ny * i + j, ",", Ny * (i - 1) + j, ",", -1, ",")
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
                    For i = 1 To Nx - 1
                        For j = 1 To Ny - 1
                            PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", CLF(i, j + 1), ",", -1, ",")
                        Next
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "solid FALSE")
                    PrintLine(FileNo, "creaseAngle 0.5")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                End If
            End If
            ' Contour lines are drawn in black and placed on the same plane as the section, using
            ' the same axis scales.
            If ConCk.Checked = True Then
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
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
                ' PxL and PyL give the two in-plane coordinates; which real axes they map to
                ' depends on the selected plane.
                For i = 0 To Umax
                    If XOP.Checked = True Then
                        PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), PxL(i) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
                    ElseIf YOP.Checked = True Then
                        PrintLine(FileNo, PxL(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
                    ElseIf ZOP.Checked = True Then
                        ' With no fixed Z level, PzL supplies each point's height, so the contours
                        ' follow the DEM surface.
                        If DanmenT.Text = "" Then
                            PrintLine(FileNo, PxL(i) * Val(XDT.Text), PyL(i) * Val(YDT.Text), PzL(i) * Val(ZDT.Text), ",")
                        Else
                            PrintLine(FileNo, PxL(i) * Val(XDT.Text), PyL(i) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
                        End If
                    End If
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "coordIndex[")
                ' Points are paired in order, so each consecutive pair forms one segment; Umax = 5
                ' gives six points and segments (0,1), (2,3), (4,5).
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


            ' These extra layers are called while the file is still open, so they must come before
            ' FileClose.
            If PointColorCk.Checked = True Or PointCk.Checked = True Then Call PointData()
            If GridLineCk.Checked = True Then Call GridLine()
            If GridS3Ck.Checked = True Then Call GridS3()

            ' The file must be closed before the browser is pointed at it, so that all written
            ' content is in the file when it loads.
            FileClose(FileNo)
            Form2.ProgressBar1.Visible = False
            Form2.ProgressBar2.Visible = False
            Form2.Visible = False
            Form3.Visible = True
            Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)
        End If
        Me.Cursor = Cursors.Default
    End Sub

End Class
