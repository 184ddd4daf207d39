' Exports a VRML 2.0 animation to a user-chosen .wrl file and then shows it in Form5's web
' browser, resets the form's inputs, and reveals a function combo box. In the export, each shape
' index cv from 1 to FN becomes a group that starts fully transparent. A shared TimeSensor and
' ScalarInterpolator make each group opaque in turn, so the shapes appear one after another. The
' export reads class-level arrays (PX2, delta2, L, Nmax2, deltaMax, mMax) and the view values cx,
' cy, cz, θc, φc, bx, by, bz. It calls SitenOK before checking the view angles. File number FileNo
' stays open while PointData, GridLine and GridS3 append to the scene, and it is closed only after
' them.
Option Strict Off
Option Explicit On
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Writes the header, lights and viewpoint first, then the shape groups, then the optional
    ''' extras. Any failed check exits quietly, with no file opened.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim NS As Long
        Dim Ltmp As Double

        SitenOK()

        '視線の設定
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
            Exit Sub
        ElseIf Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
            Exit Sub
        End If

        SaveFileDialog1.InitialDirectory = ""
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"

        SaveFileDialog1.FilterIndex = 1

        If SaveFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Return
        End If

        ' File number 7 is kept in the shared FileNo field, so the helper routines called later
        ' can write to the same open file.
        FileNo = 7
        Ltmp = Val(DtT.Text)
        ' NS is the number of animation steps per shape, computed as total time DtT divided by
        ' step time EDtT. With the reset defaults, DtT 3 and EDtT 0.5, NS is 6. Testing EDtT <= 0
        ' first avoids dividing by zero, and ratios that round below 1 are rejected.
        If Val(EDtT.Text) <= 0 OrElse Math.Round(Ltmp / Val(EDtT.Text)) < 1 Then
            Exit Sub
        End If
        NS = Ltmp / Val(EDtT.Text) '秒

        FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)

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
        ' Tilts the camera about the x axis by (90 - φc) degrees, converted to radians. For
        ' example, φc = 30 gives 60°, about 1.047 rad.
        PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * Math.PI / 180) '1,0,0を中心に回転,向きを書く

        PrintLine(FileNo, "}")

        ' A directional light is added only when the headlight is off, so the scene is never left
        ' unlit.
        If hedlightCk.Checked = False Then
            PrintLine(FileNo, "DirectionalLight{")
            PrintLine(FileNo, "direction", bx, by, bz)
            PrintLine(FileNo, "ambientIntensity", 0.5)
            PrintLine(FileNo, "}")
        End If

        For cv = 1 To FN

            PrintLine(FileNo, "Group{")
            PrintLine(FileNo, "children[")
            PrintLine(FileNo, "Transform{")
            ' Every group is spun about the z axis by -θc, which turns it clockwise by the view
            ' azimuth.
            PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180) '0,0,1軸に回転,時計回り

            PrintLine(FileNo, "children Shape{")
            PrintLine(FileNo, "appearance Appearance {")
            PrintLine(FileNo, "material DEF Transpa Material {")
            PrintLine(FileNo, "diffuseColor", CoRF(FCoL(cv)), CoGF(FCoL(cv)), CoBF(FCoL(cv)))
            ' Faces start fully transparent, and the interpolator routed to Transpa later sets
            ' transparency to 0 during this shape's time window.
            PrintLine(FileNo, "transparency 1.0")
            PrintLine(FileNo, "specularColor 0.5 0.5 0.5")
            PrintLine(FileNo, "shininess 0.2")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "geometry IndexedFaceSet{")
            PrintLine(FileNo, "coord Coordinate{")
            PrintLine(FileNo, "point[")
            ' Vertices 0 to Nmax2(cv) are scaled per axis by XDT, YDT and ZDT. Factors of 1 write
            ' the raw coordinates.
            For i = 0 To Nmax2(cv)
                PrintLine(FileNo, PX2(cv, i) * Val(XDT.Text), PY2(cv, i) * Val(YDT.Text), PZ2(cv, i) * Val(ZDT.Text), ",")
            Next i

            PrintLine(FileNo, "]")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "coordIndex[")
            ' Each face is a triangle with three vertex indices, ended by -1 as IndexedFaceSet
            ' requires.
            For i = 1 To deltaMax(cv)
                PrintLine(FileNo, delta2(cv, i, 1), ",", delta2(cv, i, 2), ",", delta2(cv, i, 3), ",", -1, ",")
            Next i

            PrintLine(FileNo, "]")
            PrintLine(FileNo, "solid FALSE")
            PrintLine(FileNo, "creaseAngle 0.0")
            PrintLine(FileNo, "}") 'geometry
            PrintLine(FileNo, "}") 'children Shape
            ' With no faces, the Transform, children and Group are closed plainly and no timer or
            ' interpolator is written for this shape.
            If deltaMax(cv) <= 0 Then
                PrintLine(FileNo, "}") 'Transform{
                PrintLine(FileNo, "]") 'children[
                PrintLine(FileNo, "}") 'Group{
            Else
                ' The trailing comma keeps the children list open so the TimeSensor and
                ' interpolator can follow as siblings.
                PrintLine(FileNo, "},")

                '透過アニメーション
                PrintLine(FileNo, "DEF Timer TimeSensor{")
                ' Loop period is (2/NS + FaceNT) × DtT seconds. With NS 6, FaceNT 3 and DtT 3:
                ' (0.333 + 3) × 3 = 10 s.
                PrintLine(FileNo, "cycleInterval", (2 / NS + Val(FaceNT.Text)) * Ltmp) '秒
                PrintLine(FileNo, "loop TRUE")
                PrintLine(FileNo, "},")

                PrintLine(FileNo, "DEF TransValue ScalarInterpolator{")
                PrintLine(FileNo, "key[")
                ' Writes NS×FaceNT+3 evenly spaced keys from 0 to 1, all on one line because Print
                ' adds no newline. With NS 6 and FaceNT 3 there are 21 keys spaced 0.05 apart.
                For i = 0 To NS * Val(FaceNT.Text) + 2
                    Print(FileNo, 1 / (NS * Val(FaceNT.Text) + 2) * i)
                Next i


                PrintLine(FileNo, "]")
                PrintLine(FileNo, "keyValue[")
                For i = 0 To NS * Val(FaceNT.Text) + 2
                    ' Shape cv is opaque (0) only for steps (cv-1)·NS+1 through cv·NS+1. With NS
                    ' 6, cv 2 shows at steps 7–13, and neighbouring shapes share one boundary
                    ' step.
                    If (cv - 1) * NS + 1 <= i And i <= cv * NS + 1 Then
                        Print(FileNo, 0)
                    Else
                        Print(FileNo, 1)
                    End If
                Next i

                PrintLine(FileNo, "]")

                PrintLine(FileNo, "}") 'DEF TransValue ScalarInterpolator{
                PrintLine(FileNo, "]") 'children[
                PrintLine(FileNo, "}") 'Group{
                ' The timer's fraction drives the interpolator, whose output sets the Transpa
                ' material's transparency.
                PrintLine(FileNo, "ROUTE Timer.fraction_changed TO TransValue.set_fraction")
                PrintLine(FileNo, "ROUTE TransValue.value_changed TO Transpa.set_transparency")

            End If
            ' When any grid box is checked, the same shape is also written as line segments with a
            ' gray emissive colour, timed like its faces.
            If XGridCk.Checked = True Or YGridCk.Checked = True Or ZGridCk.Checked = True Then
                PrintLine(FileNo, "Group{")
                PrintLine(FileNo, "children[")
                PrintLine(FileNo, "Transform{")
                PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180) '0,0,1軸に回転,時計回り

                PrintLine(FileNo, "children Shape{")
                PrintLine(FileNo, "appearance Appearance {")
                PrintLine(FileNo, "material DEF Transpa Material {")
                PrintLine(FileNo, "emissiveColor 0.5 0.5 0.5")
                PrintLine(FileNo, "transparency  1.0")
                PrintLine(FileNo, "}") 'material{
                PrintLine(FileNo, "}") 'appearance{
                PrintLine(FileNo, "geometry IndexedLineSet{")
                PrintLine(FileNo, "coord Coordinate{")
                PrintLine(FileNo, "point[")
                For i = 0 To Nmax2(cv)
                    PrintLine(FileNo, PX2(cv, i) * Val(XDT.Text), PY2(cv, i) * Val(YDT.Text), PZ2(cv, i) * Val(ZDT.Text), ",")
                Next i

                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}") 'coord Coordinate{
                PrintLine(FileNo, "coordIndex[")
                ' Each segment joins the two vertex indices L(cv, i, 1) and L(cv, i, 2), ended by
                ' -1.
                For i = 1 To mMax(cv)
                    PrintLine(FileNo, L(cv, i, 1), ",", L(cv, i, 2), ",", -1, ",")
                Next
                PrintLine(FileNo, "]")

                PrintLine(FileNo, "colorIndex[")
                PrintLine(FileNo, "]")

                PrintLine(FileNo, "}") 'geometry

                PrintLine(FileNo, "}") 'children Shape{

                ' Line animation also depends on deltaMax, so the lines of a shape with no faces
                ' get no timer.
                If deltaMax(cv) <= 0 Then
                    PrintLine(FileNo, "}") 'Transform{
                    PrintLine(FileNo, "]") 'children[
                    PrintLine(FileNo, "}") 'Group{
                Else
                    PrintLine(FileNo, "},")

                    '透過アニメーション
                    PrintLine(FileNo, "DEF Timer TimeSensor{")
                    PrintLine(FileNo, "cycleInterval", (2 / NS + Val(FaceNT.Text)) * Ltmp) '秒
                    PrintLine(FileNo, "loop TRUE")
                    PrintLine(FileNo, "},")

                    PrintLine(FileNo, "DEF TransValue ScalarInterpolator{")
                    PrintLine(FileNo, "key[")
                    For i = 0 To NS * Val(FaceNT.Text) + 2
                        Print(FileNo, 1 / (NS * Val(FaceNT.Text) + 2) * i)
                    Next i


                    PrintLine(FileNo, "]")
                    PrintLine(FileNo, "keyValue[")
                    For i = 0 To NS * Val(FaceNT.Text) + 2
                        If (cv - 1) * NS + 1 <= i And i <= cv * NS + 1 Then
                            Print(FileNo, 0)
                        Else
                            Print(FileNo, 1)
                        End If
                    Next i

                    PrintLine(FileNo, "]")

                    PrintLine(FileNo, "}") 'DEF TransValue ScalarInterpolator{
                    PrintLine(FileNo, "]") 'children[
                    PrintLine(FileNo, "}") 'Group{
                    PrintLine(FileNo, "ROUTE Timer.fraction_changed TO TransValue.set_fraction")
                    PrintLine(FileNo, "ROUTE TransValue.value_changed TO Transpa.set_transparency")

                End If
            End If
        Next cv

        ' The optional extras are written while the file is still open, after all shape groups.
        If PointCk.Checked = True Then
            PointData()
        End If

        If GridLineCk.Checked = True Then
            GridLine()
        End If

        If GridS3Ck.Checked = True Then
            GridS3()
        End If

        ' The file is closed before Form5 navigates to it, so the viewer reads the finished file.
        FileClose(FileNo)

        Form5.Text = "VRML_動画"
        Form5.Visible = True
        ' Form5's WebBrowser loads the saved .wrl path directly.
        Form5.WebBrowser1.Navigate(SaveFileDialog1.FileName)

    End Sub

    ''' <summary>
    ''' Puts the form back to its no-data state. Labels get placeholder text, range and count boxes
    ''' are cleared and re-enabled, and options are unchecked. The export buttons are disabled, so
    ''' the user must set things up again before exporting.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DataL.Text = "NoData"
        FileNameL.Text = "測定データファイルは開かれていません"
        DEMFileNameL.Text = "格子データ（DEM）ファイルは開かれていません"
        XminL.Text = "Xmin"
        YminL.Text = "Ymin"
        ZminL.Text = "Zmin"
        XmaxL.Text = "Xmax"
        YmaxL.Text = "Ymax"
        ZmaxL.Text = "Zmax"
        FminL.Text = "Fmin"
        FmaxL.Text = "Fmax"

        Xmin2L.Text = "NoData"
        Ymin2L.Text = "NoData"
        Zmin2L.Text = "NoData"
        Xmax2L.Text = "NoData"
        Ymax2L.Text = "NoData"
        Zmax2L.Text = "NoData"
        Nx2L.Text = "NoData"
        Ny2L.Text = "NoData"
        Nz2L.Text = "NoData"
        Dx2L.Text = "NoData"
        Dy2L.Text = "NoData"
        Dz2L.Text = "NoData"

        XminT.Text = ""
        YminT.Text = ""
        ZminT.Text = ""
        XmaxT.Text = ""
        YmaxT.Text = ""
        ZmaxT.Text = ""
        NxT.Text = ""
        NyT.Text = ""
        NzT.Text = ""
        αT.Text = 0
        sT.Text = 2

        XminT.Enabled = True
        YminT.Enabled = True
        ZminT.Enabled = True
        XmaxT.Enabled = True
        YmaxT.Enabled = True
        ZmaxT.Enabled = True
        NxT.Enabled = True
        NyT.Enabled = True
        NzT.Enabled = True
        αT.Enabled = True
        sT.Enabled = True

        WAck.Checked = True
        WNck.Checked = False
        ComboBox1.Text = "関数の選択"
        ' The combo box is hidden until WNck_CheckedChanged shows it again.
        ComboBox1.Visible = False
        CheckBox1.Checked = False

        Button3.Text = "推定実行"
        Button3.Enabled = False

        Fmin2L.Text = "Fmin"
        Fmax2L.Text = "Fmax"


        TouchiVC.Checked = False
        TouchiVT.Text = ""
        TouchiVT.Visible = False
        StartT.Text = ""
        IntervalT.Text = ""
        ' Clearing FaceNT leaves no face count for the animation's key and timing formulas until
        ' the user enters one.
        FaceNT.Text = ""
        EndL.Text = "End"

        XGridCk.Checked = False
        YGridCk.Checked = False
        ZGridCk.Checked = False
        ToumeiCK.Checked = False
        ParcentT.Text = 0
        ParcentT.Enabled = False
        Button7.Enabled = False

        ' These defaults give NS = 3 / 0.5 = 6 steps per shape in Button14_Click.
        DtT.Text = 3
        EDtT.Text = 0.5
        XOP.Checked = False
        YOP.Checked = False
        ZOP.Checked = False
        minL.Text = "min"
        maxL.Text = "max"
        DanmenT.Text = ""
        ConCk.Checked = False
        DanmenCk.Checked = False
        Button8.Enabled = False

        ' Scale factors of 1 make the export write coordinates unchanged.
        XDT.Text = 1
        YDT.Text = 1
        ZDT.Text = 1
        PointCk.Checked = False
        GridLineCk.Checked = False
        GridS3Ck.Checked = False

        BackCk.Checked = False
        Button5.Enabled = False
        Button9.Enabled = False
        Button10.Enabled = False
        Button11.Enabled = False
        Button12.Enabled = False
        Button13.Enabled = False
        ' Button14, the VRML animation export, stays disabled until it is enabled again elsewhere.
        Button14.Enabled = False

        ' Form3 and Form4 are hidden as well.
        Form3.Visible = False
        Form4.Visible = False

    End Sub


    ''' <summary>
    ''' Checking WNck only shows ComboBox1. Unchecking leaves it visible, and Button15_Click is what
    ''' hides it.
    ''' </summary>
    Private Sub WNck_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If WNck.Checked = True Then
            ComboBox1.Visible = True
        End If

    End Sub
End Class
