' Writes an animated VRML 2.0 scene in which a series of isosurfaces, one per index cv from 1 to
' FN, appear one after another, then opens the file in Form5's browser. Button14_Click checks the
' form's text fields, runs Point_Calc while the Form2 progress window shows, checks the view and
' light angles after SitenOK, and asks for a file name. For each cv it calls Calc_1 and
' Color_Calc, then writes that surface's geometry with a looping TimeSensor and ScalarInterpolator
' routed to its material transparency. PointData, GridLine and GridS3 run before the file, opened
' under the shared FileNo field, is closed.
Imports System
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " VRMLで動画作成 "
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        Dim Change As Long
        Dim low As String

        ' Start value, face count and interval must all be filled in, and a negative face count is
        ' refused, although zero passes. Or does not short-circuit, but nothing here can fail on
        ' evaluation.
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            low = MsgBox("開始値，面の数，間隔を正しく入力してください。")
            Exit Sub
        End If

        If TouchiVC.Checked = True And TouchiVT.Text = "" Then
            low = MsgBox("作成する等値面の値を入力してください。")
            Exit Sub
        End If

        ' OrElse keeps the division from running when EDtT is zero. Requiring CLng(Dt/EDt) >= 1
        ' ensures Change, computed below from the same ratio, is at least 1, so 2 / Change and the
        ' key loops stay valid.
        If DtT.Text = "" OrElse EDtT.Text = "" OrElse Val(EDtT.Text) = 0 OrElse CLng(Val(DtT.Text) / Val(EDtT.Text)) < 1 Then
            low = MsgBox("等値面動画設定を正しく行ってください。")
            Exit Sub
        End If

        ' Exits above this line leave the cursor alone. Every later exit goes through FIN, so the
        ' wait cursor is always restored.
        Me.Cursor = Cursors.WaitCursor

        ' The progress window shows only while Point_Calc runs. It is hidden again before the
        ' angle checks and the save dialog, then shown once more for the file writing.
        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Form2.ProgressBar2.Visible = True

        Call Point_Calc()

        Form2.Visible = False
        Form2.ProgressBar1.Visible = False
        Form2.ProgressBar2.Visible = False

        '視点、 照射設定のチェック
        Call SitenOK()
        ' Azimuth must be in [0, 360) and elevation in [-90, 90], for both view and light. A
        ' failure jumps to FIN with no message, so nothing is written.
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
            GoTo FIN
        End If
        If Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
            GoTo FIN
        End If
        If Val(LightTrendT.Text) < 0 Or 360 <= Val(LightTrendT.Text) Or LightTrendT.Text = "" Then
            GoTo FIN
        End If
        If Val(LightDipT.Text) < -90 Or 90 < Val(LightDipT.Text) Or LightDipT.Text = "" Then
            GoTo FIN
        End If

        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then
            GoTo FIN
        End If

        Form2.Visible = True
        Form2.ProgressBar1.Visible = True
        Form2.ProgressBar2.Visible = True

        ' FileNo is a shared field. PointData, GridLine and GridS3 are called before FileClose, so
        ' the file is still open under this number while they run.
        FileNo = 7
        Dim C0, t As Double
        C0 = Val(DtT.Text)
        t = Val(EDtT.Text)
        ' Assigning to a Long rounds the ratio. For example, Dt = 1 and EDt = 0.5 gives Change = 2
        ' interpolator steps per surface.
        Change = C0 / t
        FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)
        PrintLine(FileNo, "#VRML V2.0 utf8")
        PrintLine(FileNo, "NavigationInfo {")
        ' Without the headlight, a DirectionalLight is written further down so the scene is still
        ' lit.
        If hedlightCk.Checked = True Then
            PrintLine(FileNo, "headlight TRUE")
        ElseIf (hedlightCk.Checked = False) Then
            PrintLine(FileNo, "headlight FALSE")
        End If
        PrintLine(FileNo, "}")
        '背景色の設定
        PrintLine(FileNo, "Background{")
        PrintLine(FileNo, "skyColor[")
        ' The background is black unless BackCk is checked, in which case it is white.
        If BackCk.Checked = False Then
            PrintLine(FileNo, "0 0 0")
        ElseIf BackCk.Checked = True Then
            PrintLine(FileNo, "1 1 1")
        End If
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        '視点の設定
        PrintLine(FileNo, "Viewpoint{")
        PrintLine(FileNo, "position", cx, cy, cz)
        ' Rotates the camera about the X axis by (90 - φc) degrees, converted to radians. For
        ' example, φc = 30 gives 60°, about 1.047 rad.
        PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * PI / 180)
        PrintLine(FileNo, "}")

        If hedlightCk.Checked = False Then
            PrintLine(FileNo, "DirectionalLight{")
            PrintLine(FileNo, "direction", bx, by, bz)
            PrintLine(FileNo, "ambientIntensity", 0.5)
            PrintLine(FileNo, "}")
        End If

        ' Each pass writes one self-contained Group. Its Timer, TransValue and Transpa names are
        ' reused, and a VRML ROUTE binds to the most recent node defined with a name, so each pair
        ' of ROUTEs drives the group written just before it.
        For cv = 1 To FN
            ' The writes below read deltaMax(cv), delta, mMax(cv), L and FCoL(cv) after these two
            ' calls for the current cv.
            Call Calc_1()
            Call Color_Calc()

            ' Unchecked writes a filled triangle surface with diffuseColor, plus an optional
            ' separate line set when any axis grid box is checked. Checked writes only a line set
            ' coloured by emissiveColor.
            If ColorGridCk.Checked = False Then
                '１次元格子ならば！
                PrintLine(FileNo, "Group{")
                PrintLine(FileNo, "children[")
                PrintLine(FileNo, "Transform{")
                ' Turns the model about the Z axis by -θc degrees to match the view azimuth.
                PrintLine(FileNo, "rotation", 0, 0, 1, -θc * PI / 180)
                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "appearance Appearance {")
                PrintLine(FileNo, "material DEF Transpa Material {")
                PrintLine(FileNo, "diffuseColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                ' Every surface starts fully transparent. Only its interpolator window sets
                ' transparency to 0.
                PrintLine(FileNo, "transparency 1.0")
                PrintLine(FileNo, "specularColor 0.5 0.5 0.5")
                PrintLine(FileNo, "shininess 0.2")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "geometry IndexedFaceSet{")
                PrintLine(FileNo, "coord Coordinate{")
                PrintLine(FileNo, "point[")
                For i = 0 To Nmax
                    ' The vertex list is the same for every cv and is scaled per axis by XDT, YDT
                    ' and ZDT. It is written again inside each group.
                    PrintLine(FileNo, PX(i) * Val(XDT.Text), PY(i) * Val(YDT.Text), PZ(i) * Val(ZDT.Text), ",")
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "coordIndex[")
                For i = 1 To deltaMax(cv)
                    ' Each triangle takes three vertex indices from delta, ended by -1 as
                    ' IndexedFaceSet requires.
                    PrintLine(FileNo, delta(i, 1), ",", delta(i, 2), ",", delta(i, 3), ",", -1, ",")
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "solid FALSE")
                PrintLine(FileNo, "creaseAngle 0.0")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "}")

                ' With no triangles, the Transform, the children list and the Group are closed at
                ' once, and no timer or ROUTE is written for this cv.
                If deltaMax(cv) <= 0 Then
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                Else
                    PrintLine(FileNo, "},")

                    PrintLine(FileNo, "DEF Timer TimeSensor{")
                    ' (2 / Change + FaceN) * Dt equals (Change * FaceN + 2) key steps of Dt /
                    ' Change each, which is about EDt. For example, Dt = 1, Change = 2 and FaceN =
                    ' 3 gives 4 s over 8 steps of 0.5 s.
                    PrintLine(FileNo, "cycleInterval", (2 / Change + Val(FaceNT.Text)) * C0)
                    PrintLine(FileNo, "loop TRUE")
                    PrintLine(FileNo, "},")
                    PrintLine(FileNo, "DEF TransValue ScalarInterpolator{")

                    PrintLine(FileNo, "key[")
                    For i = 0 To Change * Val(FaceNT.Text) + 2
                        ' Print keeps the values on one line. They are evenly spaced i / (Change *
                        ' FaceN + 2), going from 0 to 1 in Change * FaceN + 3 keys.
                        Print(FileNo, 1 / (Change * Val(FaceNT.Text) + 2) * i)
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "keyValue[")
                    For i = 0 To Change * Val(FaceNT.Text) + 2
                        ' Surface cv is opaque for keys (cv-1)*Change+1 through cv*Change+1. For
                        ' example, Change = 2 and cv = 2 gives keys 3 to 5, which are fractions
                        ' 0.375 to 0.625 of the cycle. Linear interpolation fades it in and out
                        ' over the neighbouring step.
                        If (cv - 1) * Change + 1 <= i And i <= cv * Change + 1 Then
                            Print(FileNo, 0)
                        Else
                            Print(FileNo, 1)
                        End If
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "ROUTE Timer.fraction_changed TO TransValue.set_fraction")
                    PrintLine(FileNo, "ROUTE TransValue.value_changed TO Transpa.set_transparency")
                End If
                ' The grid lines get their own Group, timer and interpolator, so they appear and
                ' vanish together with the surface of the same cv.
                If XGridCk.Checked = True Or YGridCk.Checked = True Or ZGridCk.Checked = True Then
                    PrintLine(FileNo, "Group{")
                    PrintLine(FileNo, "children[")
                    PrintLine(FileNo, "Transform{")
                    PrintLine(FileNo, "rotation", 0, 0, 1, -θc * PI / 180)
                    PrintLine(FileNo, "children Shape{")
                    PrintLine(FileNo, "appearance Appearance {")
                    PrintLine(FileNo, "material DEF Transpa Material {")
                    PrintLine(FileNo, "emissiveColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                    PrintLine(FileNo, "transparency  1.0")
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
                        ' Each segment is a pair of vertex indices from L, ended by -1.
                        PrintLine(FileNo, L(i, 1), ",", L(i, 2), ",", -1, ",")
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "colorIndex[")
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "}")
                    ' As in the face branch, whether the animation nodes are attached depends on
                    ' deltaMax(cv).
                    If deltaMax(cv) <= 0 Then
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                    Else
                        PrintLine(FileNo, "},")

                        PrintLine(FileNo, "DEF Timer TimeSensor{")
                        PrintLine(FileNo, "cycleInterval", (2 / Change + Val(FaceNT.Text)) * C0)
                        PrintLine(FileNo, "loop TRUE")
                        PrintLine(FileNo, "},")
                        PrintLine(FileNo, "DEF TransValue ScalarInterpolator{")

                        PrintLine(FileNo, "key[")
                        For i = 0 To Change * Val(FaceNT.Text) + 2
                            Print(FileNo, 1 / (Change * Val(FaceNT.Text) + 2) * i)
                        Next
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "keyValue[")
                        For i = 0 To Change * Val(FaceNT.Text) + 2
                            If (cv - 1) * Change + 1 <= i And i <= cv * Change + 1 Then
                                Print(FileNo, 0)
                            Else
                                Print(FileNo, 1)
                            End If
                        Next
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "ROUTE Timer.fraction_changed TO TransValue.set_fraction")
                        PrintLine(FileNo, "ROUTE TransValue.value_changed TO Transpa.set_transparency")
                    End If
                End If
            ElseIf ColorGridCk.Checked = True Then
                '２次元格子ならば！
                PrintLine(FileNo, "Group{")
                PrintLine(FileNo, "children[")
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -θc * PI / 180)
                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "appearance Appearance {")
                PrintLine(FileNo, "material DEF Transpa Material {")
                ' Emissive colour keeps the lines visible in the colour FCoL(cv) whatever the
                ' lighting.
                PrintLine(FileNo, "emissiveColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
                PrintLine(FileNo, "transparency  1.0")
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
                If deltaMax(cv) <= 0 Then
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                Else
                    PrintLine(FileNo, "},")

                    PrintLine(FileNo, "DEF Timer TimeSensor{")
                    PrintLine(FileNo, "cycleInterval", (2 / Change + Val(FaceNT.Text)) * C0)
                    PrintLine(FileNo, "loop TRUE")
                    PrintLine(FileNo, "},")
                    PrintLine(FileNo, "DEF TransValue ScalarInterpolator{")

                    PrintLine(FileNo, "key[")
                    For i = 0 To Change * Val(FaceNT.Text) + 2
                        Print(FileNo, 1 / (Change * Val(FaceNT.Text) + 2) * i)
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "keyValue[")
                    For i = 0 To Change * Val(FaceNT.Text) + 2
                        If (cv - 1) * Change + 1 <= i And i <= cv * Change + 1 Then
                            Print(FileNo, 0)
                        Else
                            Print(FileNo, 1)
                        End If
                    Next
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "}")
                    PrintLine(FileNo, "ROUTE Timer.fraction_changed TO TransValue.set_fraction")
                    PrintLine(FileNo, "ROUTE TransValue.value_changed TO Transpa.set_transparency")
                End If
            End If
        Next 'cv loop

        '観測点の描画
        If PointColorCk.Checked = True Or PointCk.Checked = True Then
            ' The point, grid-line and grid routines run only after every cv group has been
            ' written. Their output, if any, follows the animated surfaces.
            Call PointData()
        End If

        'グリッド線の描画
        If GridLineCk.Checked = True Then
            Call GridLine()
        End If

        'グリッドの描画
        If GridS3Ck.Checked = True Then
            Call GridS3()
        End If
        FileClose(FileNo)
        Form2.ProgressBar1.Visible = False
        Form2.ProgressBar2.Visible = False
        Form2.Visible = False

        Form5.Text = "VRML_動画"
        Form5.Visible = True
        ' The saved .wrl file is loaded straight into Form5's WebBrowser for viewing.
        Form5.WebBrowser1.Navigate(SaveFileDialog1.FileName)
FIN:
        Me.Cursor = Cursors.Default
    End Sub
#End Region

End Class
