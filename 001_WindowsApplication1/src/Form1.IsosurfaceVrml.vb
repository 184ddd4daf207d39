' Handles the export button: it checks the input fields, calls Point_Calc and SitenOK, and then
' writes a VRML 2.0 file from the results. For each value of cv up to FN it calls Calc_1 and
' Color_Calc and writes either a coloured face set (with optional grid lines) or grid lines only.
' In equal-value mode the user can add more surfaces for the same cv, and each new value reruns
' Point_Calc. PointData, GridLine and GridS3 may then add more nodes while the file is still open.
' The saved file is then shown in Form3's browser.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click

        Dim RS As String
        Dim R As String = ""


        '精度が正しく入力されているかチェックする
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            RS = MsgBox("開始値，面の数，間隔を正しく入力してください。")
        ElseIf TouchiVC.Checked = True And TouchiVT.Text = "" Then
            RS = MsgBox("作成する等値面の値を入力してください。")
        Else

            ' The wait cursor is reset on every exit path below: the angle-check exits, a
            ' cancelled dialog and normal completion.
            Me.Cursor = Cursors.WaitCursor

            ' Form2 and its two progress bars stay visible while Point_Calc runs and are hidden
            ' right after it.
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True
            Form2.ProgressBar2.Visible = True

            '7-2 頂点の座標と割り当て処理
            Call Point_Calc()

            Form2.Visible = False
            Form2.ProgressBar1.Visible = False
            Form2.ProgressBar2.Visible = False

            ' Viewing and lighting values are checked only after Point_Calc and SitenOK have run,
            ' so bad angles cause a silent return with no file written. Allowed ranges: θ in [0,
            ' 360), φ in [-90, 90], light trend in [0, 360), light dip in [-90, 90]. For example,
            ' θ = 360 or φ = 91 makes the method return.
            Call SitenOK()


            If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
                Me.Cursor = Cursors.Default
                Exit Sub
            ElseIf Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
                Me.Cursor = Cursors.Default
                Exit Sub
            ElseIf Val(LightTrendT.Text) < 0 Or 360 <= Val(LightTrendT.Text) Or LightTrendT.Text = "" Then
                Me.Cursor = Cursors.Default
                Exit Sub
            ElseIf Val(LightDipT.Text) < -90 Or 90 < Val(LightDipT.Text) Or LightDipT.Text = "" Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            SaveFileDialog1.InitialDirectory = ""
            SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
            ' FilterIndex is 1-based, so the .wrl filter is selected first.
            SaveFileDialog1.FilterIndex = 1

            If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Form2.Visible = True
                Form2.ProgressBar1.Visible = True
                Form2.ProgressBar2.Visible = True
                ' The file number lives in a field, and the file stays open through the PointData,
                ' GridLine and GridS3 calls. Those calls all come before FileClose.
                FileNo = 4
                FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)


                PrintLine(FileNo, "#VRML V2.0 utf8")
                PrintLine(FileNo, "NavigationInfo {")
                ' With the headlight off, a DirectionalLight along (bx, by, bz) is written further
                ' down, so the scene still has lighting.
                If hedlightCk.Checked = True Then
                    PrintLine(FileNo, "headlight TRUE")
                ElseIf hedlightCk.Checked = False Then
                    PrintLine(FileNo, "headlight FALSE")
                End If
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "Background{")
                PrintLine(FileNo, "skyColor[")
                ' Black sky by default and white when BackCk is checked.
                If BackCk.Checked = False Then
                    PrintLine(FileNo, "0 0 0")
                ElseIf BackCk.Checked = True Then
                    Print(FileNo, "1 1 1")
                End If
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")

                PrintLine(FileNo, "Viewpoint{")
                ' cx, cy, cz and φc are not set in this method. SitenOK is the last call before
                ' they are used.
                PrintLine(FileNo, "position", cx, cy, cz)
                ' The viewer is tilted about the x axis by (90 − φc) degrees, converted to
                ' radians. For φc = 30 that gives 60°, which is about 1.047 rad.
                PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * Math.PI / 180)
                PrintLine(FileNo, "}")
                If hedlightCk.Checked = False Then
                    PrintLine(FileNo, "DirectionalLight{")
                    PrintLine(FileNo, "direction", bx, by, bz)
                    PrintLine(FileNo, "ambientIntensity", 0.5)
                    PrintLine(FileNo, "}")
                End If

                ' One pass per cv from 1 to FN. The Do loop only repeats in equal-value mode, when
                ' the user asks for more surfaces.
                For cv = 1 To FN
                    Do

                        Call Calc_1()

                        Call Color_Calc()

                        '１段目
                        If ColorGridCk.Checked = False Then
                            PrintLine(FileNo, "Transform{")
                            ' The whole model is turned about z by −θc in radians. For θc = 90
                            ' that is about −1.5708.
                            PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
                            PrintLine(FileNo, "children Shape{")
                            PrintLine(FileNo, "appearance Appearance {")
                            PrintLine(FileNo, "material Material {")
                            Print(FileNo, "diffuseColor")
                            ' The three RGB parts come from CoRF, CoGF and CoBF, each picking its
                            ' value by FCoL(cv). The same colour is used for the diffuse, emissive
                            ' and line colours of this cv.
                            Print(FileNo, CoRF(FCoL(cv)))
                            Print(FileNo, CoGF(FCoL(cv)))
                            PrintLine(FileNo, CoBF(FCoL(cv)))
                            If ToumeiCK.Checked = False Then
                                PrintLine(FileNo, "transparency 0")
                            ElseIf ToumeiCK.Checked = True Then
                                Print(FileNo, "emissiveColor")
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
                            ' Print keeps the line open, so each vertex goes on one line: x, y, z,
                            ' then a comma. Each coordinate is multiplied by the scale factor in
                            ' its text box; for example, PX = 2 with XDT = 10 writes 20. VRML
                            ' treats the commas as whitespace.
                            For i = 0 To Nmax
                                Print(FileNo, PX(i) * Val(XDT.Text))
                                Print(FileNo, PY(i) * Val(YDT.Text))
                                Print(FileNo, PZ(i) * Val(ZDT.Text))
                                PrintLine(FileNo, ",")
                            Next i
                            PrintLine(FileNo, "]")
                            PrintLine(FileNo, "}")
                            PrintLine(FileNo, "coordIndex[")
                            ' Each face is a triangle of three vertex indices from delta, closed
                            ' by −1 as IndexedFaceSet needs. Only the count deltaMax is taken per
                            ' cv; delta itself has no cv index.
                            For i = 1 To deltaMax(cv)
                                Print(FileNo, delta(i, 1))
                                Print(FileNo, ",")
                                Print(FileNo, delta(i, 2))
                                Print(FileNo, ",")
                                Print(FileNo, delta(i, 3))
                                Print(FileNo, ",")
                                Print(FileNo, -1)
                                PrintLine(FileNo, ",")
                            Next i
                            PrintLine(FileNo, "]")
                            ' solid FALSE makes both sides of the surface visible. creaseAngle 0
                            ' keeps the shading faceted.
                            PrintLine(FileNo, "solid FALSE")
                            PrintLine(FileNo, "creaseAngle 0.0")
                            PrintLine(FileNo, "}")
                            PrintLine(FileNo, "}")
                            PrintLine(FileNo, "}")


                            ' If any axis grid box is checked, the grid lines are drawn over the
                            ' surface in the same colour, using the same scaled vertex list.
                            If XGridCk.Checked = True Or YGridCk.Checked = True Or ZGridCk.Checked = True Then

                                PrintLine(FileNo, "Transform{")
                                PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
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
                                    Print(FileNo, PX(i) * Val(XDT.Text))
                                    Print(FileNo, PY(i) * Val(YDT.Text))
                                    Print(FileNo, PZ(i) * Val(ZDT.Text))
                                    PrintLine(FileNo, ",")
                                Next i
                                PrintLine(FileNo, "]")
                                PrintLine(FileNo, "}")
                                PrintLine(FileNo, "coordIndex[")
                                ' Each line is a pair of indices from L, ended by −1, which closes
                                ' one polyline in IndexedLineSet.
                                For i = 1 To mMax(cv)
                                    Print(FileNo, L(i, 1))
                                    Print(FileNo, ",")
                                    Print(FileNo, L(i, 2))
                                    Print(FileNo, ",")
                                    Print(FileNo, -1)
                                    PrintLine(FileNo, ",")
                                Next i
                                PrintLine(FileNo, "]")
                                PrintLine(FileNo, "colorIndex[")
                                PrintLine(FileNo, "]")
                                PrintLine(FileNo, "}")
                                PrintLine(FileNo, "}")
                                PrintLine(FileNo, "}")
                            End If

                        ElseIf ColorGridCk.Checked = True Then
                            ' Lines-only output: the same point list and L index pairs as above,
                            ' with emissive colour and no face set.
                            PrintLine(FileNo, "Transform{")
                            PrintLine(FileNo, "rotation", 0, 0, 1, -(θc * Math.PI / 180))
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
                                Print(FileNo, PX(i) * Val(XDT.Text))
                                Print(FileNo, PY(i) * Val(YDT.Text))
                                Print(FileNo, PZ(i) * Val(ZDT.Text))
                                PrintLine(FileNo, ",")
                            Next i
                            PrintLine(FileNo, "]")
                            PrintLine(FileNo, "}")
                            PrintLine(FileNo, "coordIndex[")
                            For i = 1 To mMax(cv)
                                Print(FileNo, L(i, 1))
                                Print(FileNo, ",")
                                Print(FileNo, L(i, 2))
                                Print(FileNo, ",")
                                Print(FileNo, -1)
                                PrintLine(FileNo, ",")
                            Next i
                            PrintLine(FileNo, "]")
                            PrintLine(FileNo, "colorIndex[")
                            PrintLine(FileNo, "]")

                            PrintLine(FileNo, "}")
                            PrintLine(FileNo, "}")
                            PrintLine(FileNo, "}")

                        End If

                        ' Continue For leaves the Do loop and goes on to the next cv, so without
                        ' equal-value mode each cv is drawn once.
                        If TouchiVC.Checked = False Then Continue For
                        Form2.Visible = False
                        ' R collects the values drawn so far (for example "5  7  ") and shows them
                        ' in the prompt.
                        R = R & CStr(Val(TouchiVT.Text)) & "  "
                        RS = InputBox("他の面も描きますか？描く場合は数値を入力してOKボタンをクリックしてください。描かない場合はキャンセルボタンをクリックしてください。描いた面 = " & R)
                        ' Cancel or an empty answer ends the prompts for this cv.
                        If RS = "" Then Exit Do
                        Form2.Visible = True
                        ' Val turns text that is not a number into 0, so such input draws the
                        ' surface for value 0. Point_Calc is rerun so the next pass uses the new
                        ' value.
                        TouchiVT.Text = Val(RS)
                        Call Point_Calc()
                    Loop
                    ' Reached only through Exit Do; this shows Form2 again, since it was hidden
                    ' for the prompt.
                    Form2.Visible = True
                Next cv

                ' These optional parts are written after all surfaces and before the file is
                ' closed.
                If PointColorCk.Checked = True Or PointCk.Checked = True Then
                    Call PointData()
                End If

                If GridLineCk.Checked = True Then
                    Call GridLine()
                End If

                If GridS3Ck.Checked = True Then
                    Call GridS3()
                End If

                FileClose(FileNo)
                Form2.ProgressBar1.Visible = False
                Form2.ProgressBar2.Visible = False
                Form2.Visible = False
                ' The finished file is shown at once in Form3's WebBrowser control, by its saved
                ' path.
                Form3.Visible = True
                Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)
            End If


            Me.Cursor = Cursors.Default

        End If
    End Sub

End Class
