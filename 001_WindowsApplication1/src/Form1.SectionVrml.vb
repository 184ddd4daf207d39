' Writes cross-sections of a gridded 3-D value field to a file, either as a VRML 2.0 scene or as a
' plain grid table. Button10_Click checks the form, calls Danmen and SitenOK, and in VRML mode
' writes the header (headlight, background, viewpoint, light). It then calls XDanmen, YDanmen,
' ZDanmen or DEMDanmen according to the selected direction option. ZDanmen emits one horizontal
' slice as a coloured IndexedFaceSet and can prompt for further slice positions and call itself,
' so several sections are written to the one open file number FileNo until the handler closes it.
' The direction option buttons and DanmenT are rewritten as each extra section is chosen, so after
' an export they hold the last section cut.
Imports System.IO.FileStream
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Drawing.Color

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one horizontal section at height DanmenT (scaled by ZDT) to the open VRML file
    ''' FileNo, as a Transform rotated about the vertical axis and coloured from the palette
    ''' CoRF/CoGF/CoBF through the per-node indices CLF. Every caller here sets DanmenT and calls
    ''' Danmen before calling this, and X and Y are read for indices 1..Nx and 1..Ny.
    ''' </summary>
    Private Sub ZDanmen()

        PrintLine(FileNo, "Transform{")
        ' θc is in degrees and is negated and converted to radians about the z axis; θc = 30 gives
        ' rotation 0 0 1 -0.5236.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * 3.141592653589793 / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Points are written with i outer and j inner, so node (i, j) gets the zero-based index
        ' Ny*(i-1)+(j-1); all points share one z value, giving a flat slice.
        For i = 1 To Nx
            For j = 1 To Ny
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Val(DanmenT.Text) * Val(ZDT.Text), ",")
            Next j
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")

        ' Each cell becomes the quad (i,j),(i+1,j),(i+1,j+1),(i,j+1) closed by -1; with Ny = 4,
        ' cell (1,1) is 0, 4, 5, 1, -1. Nx or Ny below 2 yields no faces.
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * i + j, ",", Ny * (i - 1) + j, ",", -1, ",")
            Next j
        Next i
        PrintLine(FileNo, "]")

        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")

        ' Palette entry 0 is black and is used for cells with missing data; the ColorNo colours
        ' follow at indices 1..ColorNo, so a CLF value of n selects CoRF(n), CoGF(n), CoBF(n).
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")


        For i = 1 To ColorNo

            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")

        ' colorIndex mirrors coordIndex face by face and vertex by vertex, including the -1
        ' separators, so these loops must stay identical in shape to the ones above.
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1

                ' 9.0E+150 marks a missing value in Q; if any of the four corners is missing, nn
                ' flags the cell and all four of its vertices get palette entry 0 instead of their
                ' own colours.
                nn = 0
                If Q(i, j) = 9.0E+150 Then nn = 100
                If Q(i + 1, j) = 9.0E+150 Then nn = 100
                If Q(i + 1, j + 1) = 9.0E+150 Then nn = 100
                If Q(i, j + 1) = 9.0E+150 Then nn = 100

                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", CLF(i, j + 1), ",", -1, ",")

                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next j
        Next i
        PrintLine(FileNo, "]")


        ' solid FALSE makes the slice render from both sides.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

        ' Contour lines and side panels are appended after the slice's Transform is closed, still
        ' into the same file.
        If ConCk.Checked = True Then
            Contour()
        End If

        ' With side panels on, the globals ii, jj and kk select which boundary each Sokumen
        ' routine draws: both X ends, both Y ends, then the level Nz.
        If SokumenCk.Checked = True Then
            ii = 1
            XSokumenZ()
            ii = Nx
            XSokumenZ()
            jj = 1
            YSokumenZ()
            jj = Ny
            YSokumenZ()
            kk = Nz
            ZSokumenZ()

        ElseIf SokumenCk.Checked = False Then

            Dim danmen1 As String
            ' Cancel or an empty answer gives "", which ends the chain; any other answer goes
            ' through Val into DanmenT and ZDanmen calls itself after Danmen, so the user can keep
            ' adding Z slices until cancelling, each one nesting another call.
            danmen1 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
            If danmen1 = "" Then

            Else
                DanmenT.Text = Val(danmen1)
                Danmen()
                ZDanmen()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exports sections in the format named by the button caption: a VRML scene, shown afterwards
    ''' in Form5's browser, or a .grd table of the current section values.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click

        ' StartT, FaceNT and IntervalT must be filled and FaceNT must not be negative, otherwise
        ' only a message is shown.
        If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Or Val(FaceNT.Text) < 0 Then
            Dim wmsg1 As String = MsgBox("開始値，面の数，間隔を正しく入力してください。")
        Else
            ' An empty section position is accepted only when the Z option is selected; in every
            ' other direction the handler stops here.
            If DanmenT.Text = "" Then
                If ZOP.Checked = True Then

                Else
                    Dim wmsg1 As String = MsgBox("断面を切る位置を入力してください。")
                    Exit Sub
                End If
            End If
            ' Danmen and SitenOK run before the angle checks and before any file is chosen.
            Danmen()
            SitenOK()
            ' The view angles must satisfy 0 ≤ θ < 360 and -90 ≤ φ ≤ 90, and the light trend and
            ' dip the same ranges; a failing check lands in an empty branch, so the click ends
            ' with no message and no file.
            If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
            ElseIf Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
            ElseIf Val(LightTrendT.Text) < 0 Or 360 <= Val(LightTrendT.Text) Or LightTrendT.Text = "" Then
            ElseIf Val(LightDipT.Text) < -90 Or 90 < Val(LightDipT.Text) Or LightDipT.Text = "" Then

            Else

                ' The button caption is the mode switch and is compared again after the file is
                ' opened; a caption matching neither string leaves the filter as it was and writes
                ' nothing into the opened file.
                If Button10.Text = "断面図（VRML）出力" Then
                    SaveFileDialog1.InitialDirectory = ""
                    SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
                    SaveFileDialog1.FilterIndex = 1
                ElseIf Button10.Text = "断面図（格子）出力" Then
                    SaveFileDialog1.InitialDirectory = ""
                    SaveFileDialog1.Filter = "格子データファイル(*.grd)|*.grd|全てのファイル|*.*"
                    SaveFileDialog1.FilterIndex = 1
                End If

                If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' File number 5 is held in the shared FileNo that every section writer prints
                    ' to; Output mode replaces an existing file.
                    FileNo = 5
                    FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)

                    If Button10.Text = "断面図（VRML）出力" Then
                        PrintLine(FileNo, "#VRML V2.0 utf8")
                        PrintLine(FileNo, "NavigationInfo {")
                        If hedlightCk.Checked = True Then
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
                            PrintLine(FileNo, "1 1 1")
                        End If
                        PrintLine(FileNo, "]")
                        PrintLine(FileNo, "}")
                        PrintLine(FileNo, "Viewpoint{")
                        PrintLine(FileNo, "position", cx, cy, cz)
                        ' The viewpoint is tilted about the x axis by 90 - φc degrees, in radians;
                        ' φc = 30 gives 1.0472, and φc = 90 gives 0.
                        PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * 3.141592653589793 / 180)
                        PrintLine(FileNo, "}")

                        ' A directional light along (bx, by, bz) is written only when the
                        ' headlight is off, so exactly one of the two lights is in the scene.
                        If hedlightCk.Checked = False Then
                            PrintLine(FileNo, "DirectionalLight{")
                            PrintLine(FileNo, "direction", bx, by, bz)
                            PrintLine(FileNo, "ambientIntensity", 0.5)
                            PrintLine(FileNo, "}")
                        End If

                        ' The selected direction is cut first; when side panels are off, the user
                        ' is then offered the two other directions in turn, and each acceptance
                        ' rewrites the option buttons and DanmenT before cutting.
                        If XOP.Checked = True Then
                            XDanmen()

                            If SokumenCk.Checked = False Then

                                Dim danmen1 As String
                                Dim danmen2 As String
                                Dim danmen3 As String

                                ' MsgBox returns a MsgBoxResult, held here in a String and
                                ' compared back against MsgBoxResult.Ok.
                                danmen1 = MsgBox("Y方向の断面を切りますか？", MsgBoxStyle.OkCancel)

                                If danmen1 = MsgBoxResult.Ok Then
                                    XOP.Checked = False
                                    YOP.Checked = True
                                    ZOP.Checked = False
                                    danmen2 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
                                    If danmen2 = "" Then

                                    Else
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        YDanmen()
                                    End If

                                End If

                                danmen3 = MsgBox("Z方向の断面を切りますか？", MsgBoxStyle.OkCancel)


                                If danmen3 = MsgBoxResult.Ok Then
                                    XOP.Checked = False
                                    YOP.Checked = False
                                    ZOP.Checked = True
                                    ' For Z, typing DEM with DEMCk set clears DanmenT and calls
                                    ' DEMDanmen; with DEMCk unset the answer is taken through Val
                                    ' as a flat Z level; with DEMCk set and other text the number
                                    ' goes to DanmenT and DEMDanmen is still used.
                                    danmen2 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。「DEM」と入力すれば地形面で断面が切れます。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")

                                    If danmen2 = "" Then

                                    ElseIf DEMCk.Checked = True And danmen2 = "DEM" Then
                                        DanmenT.Text = ""
                                        Danmen()
                                        DEMDanmen()
                                    ElseIf DEMCk.Checked = False Then
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        ZDanmen()
                                    ElseIf DEMCk.Checked = True Then
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        DEMDanmen()
                                    End If
                                End If
                            End If
                        ElseIf YOP.Checked = True Then
                            YDanmen()

                            If SokumenCk.Checked = False Then
                                Dim danmen1 As String
                                Dim danmen2 As String
                                Dim danmen3 As String

                                danmen1 = MsgBox("X方向の断面を切りますか？", MsgBoxStyle.OkCancel)

                                If danmen1 = MsgBoxResult.Ok Then
                                    XOP.Checked = True
                                    YOP.Checked = False
                                    ZOP.Checked = False
                                    danmen2 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
                                    If danmen2 = "" Then

                                    Else
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        XDanmen()
                                    End If

                                End If

                                danmen3 = MsgBox("Z方向の断面を切りますか？", MsgBoxStyle.OkCancel)


                                If danmen3 = MsgBoxResult.Ok Then
                                    XOP.Checked = False
                                    YOP.Checked = False
                                    ZOP.Checked = True
                                    danmen2 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。「DEM」と入力すれば地形面で断面が切れます。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")

                                    If danmen2 = "" Then

                                    ElseIf DEMCk.Checked = True And danmen2 = "DEM" Then
                                        DanmenT.Text = ""
                                        Danmen()
                                        DEMDanmen()
                                    ElseIf DEMCk.Checked = False Then
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        ZDanmen()
                                    ElseIf DEMCk.Checked = True Then
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        DEMDanmen()
                                    End If
                                End If
                            End If
                        ElseIf ZOP.Checked = True Then
                            ' For a Z start the first section follows DEMCk; ZDanmen may itself
                            ' prompt for more Z slices before the X and Y offers below appear.
                            If DEMCk.Checked = True Then
                                DEMDanmen()
                            Else
                                ZDanmen()
                            End If


                            If SokumenCk.Checked = False Then
                                Dim danmen1 As String
                                Dim danmen2 As String
                                Dim danmen3 As String

                                danmen1 = MsgBox("X方向の断面を切りますか？", MsgBoxStyle.OkCancel)

                                If danmen1 = MsgBoxResult.Ok Then
                                    XOP.Checked = True
                                    YOP.Checked = False
                                    ZOP.Checked = False
                                    danmen2 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
                                    If danmen2 = "" Then

                                    Else
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        XDanmen()
                                    End If
                                End If

                                danmen3 = MsgBox("Y方向の断面を切りますか？", MsgBoxStyle.OkCancel)


                                If danmen3 = MsgBoxResult.Ok Then
                                    XOP.Checked = False
                                    YOP.Checked = True
                                    ZOP.Checked = False
                                    danmen2 = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
                                    If danmen2 = "" Then

                                    Else
                                        DanmenT.Text = Val(danmen2)
                                        Danmen()
                                        YDanmen()
                                    End If
                                End If
                            End If
                        End If

                        ' Points, grid lines and the GridS3 output are appended after all
                        ' sections, at the end of the same scene.
                        If PointColorCk.Checked = True Or PointCk.Checked = True Then
                            PointData()
                        End If
                        If GridLineCk.Checked = True Then
                            GridLine()
                        End If

                        If GridS3Ck.Checked = True Then
                            GridS3()
                        End If


                    ElseIf Button10.Text = "断面図（格子）出力" Then

                        ' The grid header holds node counts along the two section axes, their
                        ' minima, and the spacings scaled by the exaggeration boxes; e.g. Ny = 50,
                        ' Dy = 10 and YDT = 2 give 50 nodes with spacing 20 on the first axis.
                        If XOP.Checked = True Then
                            PrintLine(FileNo, Ny, Nz, Ymin, Zmin, Dy * Val(YDT.Text), Dz * Val(ZDT.Text))
                            For j = 1 To Ny
                                For k = 1 To Nz

                                    ' Print adds no line break, so the Q values follow the header
                                    ' line without line breaks between them, first index outer and
                                    ' second inner.
                                    Print(FileNo, Q(j, k))
                                Next k
                            Next j

                        ElseIf YOP.Checked = True Then
                            PrintLine(FileNo, Nx, Nz, Xmin, Zmin, Dx * Val(XDT.Text), Dz * Val(ZDT.Text))
                            For i = 1 To Nx
                                For k = 1 To Nz

                                    Print(FileNo, Q(i, k))
                                Next k
                            Next i

                        ElseIf ZOP.Checked = True Then
                            PrintLine(FileNo, Nx, Ny, Xmin, Ymin, Dx * Val(XDT.Text), Dy * Val(YDT.Text))
                            For i = 1 To Nx
                                For j = 1 To Ny

                                    Print(FileNo, Q(i, j))
                                Next j
                            Next i
                        End If
                    End If

                    ' The file is closed on every path before Form5's browser loads it.
                    FileClose(FileNo)

                    ' Only the VRML export is displayed; the grid file is just saved.
                    If Button10.Text = "断面図（VRML）出力" Then
                        Form5.Text = "VRML_断面図"
                        Form5.Visible = True
                        Form5.WebBrowser1.Navigate(SaveFileDialog1.FileName)
                    End If
                End If
            End If
        End If
    End Sub
End Class
