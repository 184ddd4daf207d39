' Writes the loaded surfaces, and optionally points and grids, to a VRML 2.0 file, then shows that
' file in Form3's browser. Button9_Click checks the two view angles and asks for a path. It opens
' file number 4 and writes the headlight, background, viewpoint and optional directional light. It
' then writes each surface as a rotated IndexedFaceSet, with an optional IndexedLineSet grid.
' PointData, GridLine and GridS3 append to the same open file through the shared FileNo, so they
' must run between FileOpen and FileClose.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Legacy file number that Button9_Click opens and PointData writes to; it is only valid while
    ''' that file is open.
    ''' </summary>
    Dim FileNo As Integer
    ''' <summary>
    ''' Colour bin (1 to 155) for each point, filled by PointData; a point left at 0 takes colour
    ''' entry 0.
    ''' </summary>
    Dim CLFP() As Long
    ''' <summary>
    ''' Colour tables indexed by FCoL for surfaces and by CLFP for points, so they need entries up
    ''' to index 155.
    ''' </summary>
    Dim CoRF(), CoGF(), CoBF() As Double
    ''' <summary>
    ''' View angles in degrees; they are converted to radians only where written to the file.
    ''' </summary>
    Dim θc, φc As Double
    ''' <summary>
    ''' bx, by, bz set the directional light direction and cx, cy, cz the viewpoint position.
    ''' </summary>
    Dim bx, by, bz, cx, cy, cz As Double
    ''' <summary>
    ''' Writes the whole scene in one pass; the order of the blocks follows the VRML nesting, so a
    ''' moved PrintLine breaks the braces.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs)

        SitenOK()
        ' The empty-text checks are needed because Val("") returns 0, which would pass the range
        ' test. A bad θ ends the sub through the empty branch and a bad φ through Exit Sub, so no
        ' file is written either way.
        If Val(θT.Text) < 0 Or Val(θT.Text) >= 360 Or θT.Text = "" Then
        ElseIf Val(φT.Text) < -90 Or Val(φT.Text) > 90 Or φT.Text = "" Then
            Exit Sub
        Else

            SaveFileDialog1.InitialDirectory = ""
            SaveFileDialog1.Filter =
                        "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
            SaveFileDialog1.FilterIndex = 1
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then


                FileNo = 4 'VRML対応

                FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)
                PrintLine(FileNo, "#VRML V2.0 utf8") 'VRM対応 「;」なし
                PrintLine(FileNo, "NavigationInfo {")
                If hedlightCk.Checked = True Then 'ヘッドライトのＯＮＯＦＦ用チェックボックス([headlightCk])がチェックがあれば(True ならば)実行
                    PrintLine(FileNo, "headlight TRUE")
                ElseIf hedlightCk.Checked = False Then
                    PrintLine(FileNo, "headlight FALSE")
                End If
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "Background{")
                PrintLine(FileNo, "skyColor[")

                If BackCk.Checked = False Then
                    PrintLine(FileNo, "0 0 0")
                ElseIf BackCk.Checked = True Then
                    Print(FileNo, "1 1 1")
                End If
                PrintLine(FileNo, "]")

                PrintLine(FileNo, "}")

                PrintLine(FileNo, "Viewpoint{") '視点情報 2014/7/31追記
                ' Each numeric argument after the keyword is written as its own
                ' whitespace-separated token on the same line.
                PrintLine(FileNo, "position", cx, cy, cz)
                ' Tilts the camera about X by 90 − φc degrees; φc = 30 gives 60° = π/3 ≈ 1.047
                ' rad, and φc = 90 gives no tilt.
                PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * Math.PI / 180)
                PrintLine(FileNo, "}")

                ' A fixed light is added only when the headlight is off, so the scene always has
                ' one light source.
                If hedlightCk.Checked = False Then
                    PrintLine(FileNo, "DirectionalLight{") '指向光源指定2014/8/2
                    PrintLine(FileNo, "direction", bx, by, bz)
                    PrintLine(FileNo, "ambientIntensity", 0.5)
                    PrintLine(FileNo, "}")
                End If

                ' Surfaces are numbered from 1 to FN; each one gets its own Transform with the
                ' same Z rotation.
                For cv = 1 To FN
                    PrintLine(FileNo, "Transform{")
                    ' Rotates by −θc about Z; θc = 45 gives −0.785 rad. PointData applies the same
                    ' rotation by hand so points line up with surfaces.
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))

                    PrintLine(FileNo, "children Shape{")

                    PrintLine(FileNo, "appearance Appearance {")
                    PrintLine(FileNo, "material Material {")
                    ' Print adds no line break, so the keyword and its three colour values stay on
                    ' one line.
                    Print(FileNo, "diffuseColor")                     'materialのあとに改行すると改行文字がはいる
                    Print(FileNo, CoRF(FCoL(cv)))
                    Print(FileNo, CoGF(FCoL(cv)))
                    PrintLine(FileNo, CoBF(FCoL(cv)))

                    '被写体透明処理
                    If ToumeiCK.Checked = False Then
                        PrintLine(FileNo, "transparency 0")
                    ElseIf ToumeiCK.Checked = True Then
                        ' In transparent mode the emissive colour equals the diffuse colour and
                        ' the transparency comes from Par.
                        Print(FileNo, "emissiveColor")                     'materialのあとに改行すると改行文字がはいる
                        Print(FileNo, CoRF(FCoL(cv)))
                        Print(FileNo, CoGF(FCoL(cv)))
                        PrintLine(FileNo, CoBF(FCoL(cv)))
                        Print(FileNo, "transparency")
                        PrintLine(FileNo, Par)
                        PrintLine(FileNo, "ambientIntensity 0.5")
                    End If

                    PrintLine(FileNo, "specularColor 0.5 0.5 0.5")
                    PrintLine(FileNo, "shininess 0.2")

                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "geometry IndexedFaceSet{")

                    PrintLine(FileNo, "coord Coordinate{")
                    PrintLine(FileNo, "point[")

                    ' Vertices are 0-based up to Nmax2(cv), and each axis is scaled by its text
                    ' box. Blank scale text gives 0 and flattens that axis.
                    For i = 0 To Nmax2(cv)
                        Print(FileNo, PX2(cv, i) * Val(XDT.Text))
                        Print(FileNo, PY2(cv, i) * Val(YDT.Text))
                        Print(FileNo, PZ2(cv, i) * Val(ZDT.Text))
                        PrintLine(FileNo, ",")
                    Next

                    PrintLine(FileNo, "]")

                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "coordIndex[")

                    ' Each triangle lists three vertex indices into the point list above and ends
                    ' with −1, the VRML face terminator.
                    For i = 1 To deltaMax(cv)
                        Print(FileNo, delta2(cv, i, 1))
                        Print(FileNo, ",")
                        Print(FileNo, delta2(cv, i, 2))
                        Print(FileNo, ",")
                        Print(FileNo, delta2(cv, i, 3))
                        Print(FileNo, ",")
                        Print(FileNo, -1)
                        PrintLine(FileNo, ",")

                    Next

                    PrintLine(FileNo, "]")

                    ' solid FALSE draws both sides of each face, and creaseAngle 0 shades every
                    ' face flat.
                    PrintLine(FileNo, "solid FALSE")
                    PrintLine(FileNo, "creaseAngle 0.0")

                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}") 'tronsform Data 2014/7/5

                    ' Any one grid box turns on the line set; which axes appear depends only on
                    ' what L holds.
                    If XGridCk.Checked = True Or YGridCk.Checked = True Or ZGridCk.Checked = True Then
                        PrintLine(FileNo, "Transform{")
                        PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
                        PrintLine(FileNo, "children Shape{")
                        PrintLine(FileNo, "appearance Appearance {")
                        PrintLine(FileNo, "material Material {")
                        PrintLine(FileNo, "emissiveColor 0.5 0.5 0.5")
                        PrintLine(FileNo, "transparency  0")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "geometry IndexedLineSet{")

                        PrintLine(FileNo, "coord Coordinate{")
                        PrintLine(FileNo, "point[")

                        ' The same scaled vertex list is repeated because a VRML Coordinate node
                        ' here belongs to a single geometry.
                        For i = 0 To Nmax2(cv)
                            Print(FileNo, PX2(cv, i) * Val(XDT.Text))
                            Print(FileNo, PY2(cv, i) * Val(YDT.Text))
                            Print(FileNo, PZ2(cv, i) * Val(ZDT.Text))
                            PrintLine(FileNo, ",")
                        Next

                        PrintLine(FileNo, "]")

                        PrintLine(FileNo, "}")

                        PrintLine(FileNo, "coordIndex[")

                        ' Each grid segment joins two vertices, L(cv,i,1) and L(cv,i,2), and ends
                        ' with −1.
                        For i = 1 To mMax(cv)
                            Print(FileNo, L(cv, i, 1))
                            Print(FileNo, ",")
                            Print(FileNo, L(cv, i, 2))
                            Print(FileNo, ",")
                            Print(FileNo, -1)
                            PrintLine(FileNo, ",")

                        Next

                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "colorIndex[")
                        PrintLine(FileNo, "]")

                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "}")
                    End If
                Next

                ' These blocks append after all surfaces and depend on FileNo still being open.
                If PointCk.Checked = True Then
                    PointData()
                End If
                If GridLineCk.Checked = True Then
                    GridLine()
                End If
                If GridS3Ck.Checked = True Then
                    GridS3()
                End If

                FileClose(FileNo)

                ' The browser loads the file only after FileClose, so the written content is
                ' complete.
                Form3.Visible = True
                Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)

            End If
        End If
    End Sub
#Region "点群Draw"

    ''' <summary>
    ''' Appends one coloured sphere per point, with the colour chosen by value bin.
    ''' </summary>
    Private Sub PointData()
        ReDim CLFP(idmax)
        ' Splits Sta..Ed into 155 equal bins. With Sta = 0 and Ed = 310, CoDf = 2 and Fp = 5 falls
        ' in bin 3, [4, 6). Fp below Sta stays in bin 0.
        CoDf = (Ed - Sta) / 155
        For i = 1 To idmax
            For j = 1 To 155
                If j < 155 Then
                    If Sta + CoDf * (j - 1) <= Fp(i) And Fp(i) < Sta + CoDf * j Then
                        CLFP(i) = j
                    End If
                ElseIf j = 155 Then
                    ' The last bin has no upper bound and catches every value from Sta + 154·CoDf
                    ' upward. If Ed = Sta, all values at or above Sta land here.
                    If Sta + CoDf * (j - 1) <= Fp(i) Then
                        CLFP(i) = j
                    End If
                End If

            Next

            ' The percentage is converted to an integer on assignment; for idmax = 3 and i = 1,
            ' 33.3 becomes 33.
            Form2.ProgressBar1.Value = i / idmax * 100
        Next

        For i = 1 To idmax

            ' Rotates by −θc about Z, as the surface Transform does, then applies the axis scales
            ' to the rotated X and Y.
            Dim Xz As Double = Xp(i) * Math.Cos(-θc * Math.PI / 180) - Yp(i) * Math.Sin(-θc * Math.PI / 180)
            Dim Yz As Double = Xp(i) * Math.Sin(-θc * Math.PI / 180) + Yp(i) * Math.Cos(-θc * Math.PI / 180)

            PrintLine(FileNo, "Transform{")
            PrintLine(FileNo, "translation", Xz * Val(XDT.Text), Yz * Val(YDT.Text), Zp(i) * Val(ZDT.Text))
            PrintLine(FileNo, "children Shape{")
            PrintLine(FileNo, "appearance Appearance{")
            PrintLine(FileNo, "material Material{")
            Print(FileNo, "diffuseColor")
            Print(FileNo, CoRF(CLFP(i)))
            Print(FileNo, CoGF(CLFP(i)))
            PrintLine(FileNo, CoBF(CLFP(i)))
            '点の影が真っ黒にならないようにライトのエミッション値を変更する
            Print(FileNo, "emissiveColor")
            Print(FileNo, CoRF(CLFP(i)))
            Print(FileNo, CoGF(CLFP(i)))
            PrintLine(FileNo, CoBF(CLFP(i)))

            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "geometry Sphere{")
            Print(FileNo, "radius")
            ' The radius is the mean of the three scaled extents divided by 100. Extents of 10, 20
            ' and 30 at scale 1 give 0.2.
            PrintLine(FileNo, ((Xmax - Xmin) * Val(XDT.Text) + (Ymax - Ymin) * Val(YDT.Text) + (Zmax - Zmin) * Val(ZDT.Text)) / 3 / 100)
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")

        Next

    End Sub


#End Region

End Class
