' Exports the current isosurface model as a VRML 2.0 (.wrl) scene, then opens the saved file in
' Form3's WebBrowser. The button handler checks the view angles and asks for a path. It then
' writes through legacy file number 6 in this order: navigation, background, viewpoint and an
' optional light; one face set per surface with optional mesh lines; an optional colored section
' plane; optional contour segments; and finally calls PointData, GridLine and GridS3 as selected
' before the file closes. Every coordinate uses the same per-axis scale factors from XDT, YDT and
' ZDT and the same -θc rotation about z, so the parts stay aligned in the viewer.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.FileIO
Imports System
Imports System.IO.File
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Timers

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole scene in a single pass of sequential PrintLine calls. The file has no
    ''' structure beyond the order of these lines, so every opening "{" or "[" must be matched by a
    ''' later close for the viewer to parse it.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call SitenOK()
        ' Val("") is 0, which would pass the range test, so the explicit empty-text check is what
        ' rejects a blank box. Invalid angles end the handler silently, before any dialog or file
        ' is opened.
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then Exit Sub
        If Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then Exit Sub

        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1
        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' Every PrintLine and the final FileClose use this number, so it must stay the same
            ' from FileOpen until the file is closed.
            FileNo = 6
            FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)
            PrintLine(FileNo, "#VRML V2.0 utf8")
            PrintLine(FileNo, "NavigationInfo {")
            ' Exactly one light source is chosen: the viewer's headlight here, or the
            ' DirectionalLight written further down when the headlight is off.
            If hedlightCk.Checked = True Then
                PrintLine(FileNo, "headlight TRUE")
            ElseIf hedlightCk.Checked <> True Then
                PrintLine(FileNo, "headlight FALSE")
            End If
            PrintLine(FileNo, "}")

            PrintLine(FileNo, "Background{")
            PrintLine(FileNo, "skyColor[")

            ' Unchecked gives a black sky and checked gives white.
            If BackCk.Checked <> True Then
                PrintLine(FileNo, "0 0 0")
            ElseIf BackCk.Checked = True Then
                PrintLine(FileNo, "1 1 1")
            End If
            PrintLine(FileNo, "]")

            PrintLine(FileNo, "}")
            PrintLine(FileNo, "Viewpoint{")
            ' PrintLine spreads its arguments into print zones. VRML treats spaces and commas
            ' alike as separators, so the extra spacing here and the "," items in the lists below
            ' are harmless.
            PrintLine(FileNo, "position", cx, cy, cz)
            ' Tilts the default camera, which looks down -z, about the x axis by (90 - φc) degrees
            ' converted to radians. For example, φc = 90 gives 0 rad (looking straight down) and
            ' φc = 30 gives 60° ≈ 1.047 rad.
            PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * PI / 180)
            PrintLine(FileNo, "}")
            ' Written only when the headlight is off, so the scene still has a light.
            If hedlightCk.Checked <> True Then
                PrintLine(FileNo, "DirectionalLight{")
                PrintLine(FileNo, "direction", bx, by, bz)
                PrintLine(FileNo, "ambientIntensity", 0.5)
                PrintLine(FileNo, "}")
            End If

            ' Surfaces are numbered from 1 to FN. Each one gets its own Transform that carries the
            ' same z rotation as every other node in the scene.
            For cv = 1 To FN
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))

                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "appearance Appearance {")
                PrintLine(FileNo, "material Material {")
                ' FCoL(cv) chooses one palette entry, and that entry's CoRF/CoGF/CoBF components
                ' give the surface a single uniform color.
                PrintLine(FileNo, "diffuseColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                ' In translucent mode the surface color is also written as emissive, so the
                ' surface keeps its color while Par controls how see-through it is.
                If ToumeiCK.Checked <> True Then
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
                ' Vertices are written from index 0, so PX2/PY2/PZ2 entry i becomes VRML vertex i.
                ' The delta2 indices below must therefore lie in 0..Nmax2(cv).
                For i = 0 To Nmax2(cv)

                    PrintLine(FileNo, PX2(cv, i) * Val(XDT.Text), PY2(cv, i) * Val(YDT.Text), PZ2(cv, i) * Val(ZDT.Text), ",")

                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "coordIndex[")

                ' Each delta2 row holds one triangle, and the -1 ends that face. Rows start at 1
                ' and run to deltaMax(cv).
                For i = 1 To deltaMax(cv)

                    PrintLine(FileNo, delta2(cv, i, 1), ",", delta2(cv, i, 2), ",", delta2(cv, i, 3), ",", -1, ",")
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "solid FALSE")
                ' A crease angle of 0 turns off normal smoothing, so each triangle is shaded flat.
                ' "solid FALSE" makes both sides of the faces render.
                PrintLine(FileNo, "creaseAngle 0.0")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")

                ' A single line set serves all three grid checkboxes. It is written once per
                ' surface whenever any of them is checked.
                If XGridCk.Checked = True Or YGridCk.Checked = True Or ZGridCk.Checked = True Then
                    PrintLine(FileNo, "Transform{")
                    PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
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
                    ' A separate IndexedLineSet node cannot share the face set's Coordinate node
                    ' here, so the same scaled vertices are written a second time.
                    For i = 0 To Nmax2(cv)

                        PrintLine(FileNo, PX2(cv, i) * Val(XDT.Text), PY2(cv, i) * Val(YDT.Text), PZ2(cv, i) * Val(ZDT.Text), ",")

                    Next i
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")

                    PrintLine(FileNo, "coordIndex[")

                    ' Each L row gives the two vertex indices of one segment, and the -1 ends that
                    ' polyline.
                    For i = 1 To mMax(cv)

                        PrintLine(FileNo, L(cv, i, 1), ",", L(cv, i, 2), ",", -1, ",")
                    Next i
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "colorIndex[")
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                End If

            Next cv

            ' The ElseIf chain writes at most one section plane. The plane sits at the DanmenT
            ' coordinate on the chosen axis, and no Appearance is written, so its colors come only
            ' from the Color node.
            If XOP.Checked = True Then
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "geometry IndexedFaceSet{")
                PrintLine(FileNo, "coord Coordinate{")
                PrintLine(FileNo, "point[")

                ' The grid nodes are listed with j outer and k inner, so node (j,k) becomes vertex
                ' Nz*(j-1)+(k-1).
                For j = 1 To Ny
                    For k = 1 To Nz

                        PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")

                    Next
                Next j

                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "coordIndex[")

                For j = 1 To Ny - 1
                    For k = 1 To Nz - 1

                        ' Each cell becomes a quad of nodes (j,k), (j+1,k), (j+1,k+1) and (j,k+1).
                        ' For example, with Nz = 4 the cell j=1, k=1 gives 0, 4, 5, 1.
                        PrintLine(FileNo, Nz * (j - 1) + (k - 1), ",", Nz * j + (k - 1), ",", Nz * j + k, ",", Nz * (j - 1) + k, ",", -1, ",")
                    Next k
                Next j
                PrintLine(FileNo, "]")

                ' Palette index 0 is black and indices 1 to 155 are CoRF/CoGF/CoBF(1..155). A CLF
                ' value therefore addresses the palette entry with the same number.
                PrintLine(FileNo, "color Color{")
                PrintLine(FileNo, "color[")
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                For i = 1 To 155
                    PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")


                ' Colors are given per vertex in the same corner order and with the same -1 breaks
                ' as coordIndex, so each corner takes the palette color CLF assigns to its grid
                ' node.
                PrintLine(FileNo, "colorIndex[")
                For j = 1 To Ny - 1
                    For k = 1 To Nz - 1

                        PrintLine(FileNo, CLF(j, k), ",", CLF(j + 1, k), ",", CLF(j + 1, k + 1), ",", CLF(j, k + 1), ",", -1, ",")

                    Next k
                Next j
                PrintLine(FileNo, "]")

                PrintLine(FileNo, "solid FALSE")
                ' A crease angle of 0.5 rad lets neighbouring quads share smoothed normals, unlike
                ' the flat-shaded surfaces above.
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

                ' This is the same layout as the X section, with X(i) taking the place of Y(j).
                ' The stride is still Nz, because k is the inner loop.
                For i = 1 To Nx
                    For k = 1 To Nz

                        PrintLine(FileNo, X(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), Z(k) * Val(ZDT.Text), ",")

                    Next
                Next i

                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "coordIndex[")
                For i = 1 To Nx - 1
                    For k = 1 To Nz - 1

                        PrintLine(FileNo, Nz * (i - 1) + (k - 1), ",", Nz * i + (k - 1), ",", Nz * i + k, ",", Nz * (i - 1) + k, ",", -1, ",")
                    Next k
                Next i

                PrintLine(FileNo, "]")

                PrintLine(FileNo, "color Color{")
                PrintLine(FileNo, "color[")
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                For i = 1 To 155
                    PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "colorIndex[")
                For i = 1 To Nx - 1
                    For k = 1 To Nz - 1

                        PrintLine(FileNo, CLF(i, k), ",", CLF(i + 1, k), ",", CLF(i + 1, k + 1), ",", CLF(i, k + 1), ",", -1, ",")
                    Next k
                Next i

                PrintLine(FileNo, "]")
                PrintLine(FileNo, "solid FALSE")
                PrintLine(FileNo, "creaseAngle 0.5")

                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")

            ElseIf ZOP.Checked = True Then
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "geometry IndexedFaceSet{")
                PrintLine(FileNo, "coord Coordinate{")
                PrintLine(FileNo, "point[")
                ' For the Z section, j is the inner loop, so the stride becomes Ny and node (i,j)
                ' is vertex Ny*(i-1)+(j-1).
                For i = 1 To Nx
                    For j = 1 To Ny

                        PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")

                    Next
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "coordIndex[")
                For i = 1 To Nx - 1
                    For j = 1 To Ny - 1

                        PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * i + j, ",", Ny * (i - 1) + j, ",", -1, ",")
                    Next j
                Next i

                PrintLine(FileNo, "]")

                PrintLine(FileNo, "color Color{")
                PrintLine(FileNo, "color[")
                PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
                For i = 1 To 155
                    PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "colorIndex[")
                For i = 1 To Nx - 1
                    For j = 1 To Ny - 1

                        PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", CLF(i, j + 1), ",", -1, ",")
                    Next j
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "solid FALSE")
                PrintLine(FileNo, "creaseAngle 0.5")

                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")

            End If


            ' Contour lines use the same neutral grey emissive material as the mesh lines and
            ' share the section's rotation.
            If ConCk.Checked = True Then
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * PI / 180))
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
                ' The 2D contour points PxL/PyL are mapped onto the two in-plane axes of whichever
                ' section is checked, with DanmenT fixing the third axis. If no section option is
                ' checked, nothing is printed inside point[].
                For i = 0 To Umax

                    If XOP.Checked = True Then
                        PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), PxL(i) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
                    ElseIf YOP.Checked = True Then
                        PrintLine(FileNo, PxL(i) * Val(XDT.Text), Val(DanmenT.Text) * Val(YDT.Text), PyL(i) * Val(ZDT.Text), ",")
                    ElseIf ZOP.Checked = True Then
                        PrintLine(FileNo, PxL(i) * Val(XDT.Text), PyL(i) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")

                    End If
                Next i
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "coordIndex[")

                ' Consecutive points pair up as separate segments. For example, Umax = 5 gives six
                ' points, the limit (5+1)/2 - 1 = 2, and the segments (0,1), (2,3) and (4,5).
                For i = 0 To (Umax + 1) / 2 - 1
                    PrintLine(FileNo, 2 * i, ",", 2 * i + 1, ",", -1, ",")
                Next i

                PrintLine(FileNo, "]")

                PrintLine(FileNo, "colorIndex[")
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")

            End If
            ' These routines are called while file number 6 is still open, before FileClose.
            If PointCk.Checked = True Then
                PointData()
            End If

            If GridLineCk.Checked = True Then
                GridLine()
            End If
            If GridS3Ck.Checked = True Then
                GridS3()
            End If
            ' FileClose takes a list of file numbers, so passing an array that holds only FileNo
            ' closes just this file.
            Dim nn(0) As Integer
            nn(0) = FileNo
            FileClose(nn)
            ' Form3 is shown first and then navigates to the saved path, so the new scene appears
            ' as soon as the export finishes.
            My.Forms.Form3.Visible = True
            My.Forms.Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)
        End If
    End Sub

End Class
