' Writes one VRML scene block for a gridded surface and drives the angle-picking controls of the
' viewpoint tab. DEMDanmen emits a rotated IndexedFaceSet in which each grid cell becomes two
' triangles, colored through a palette whose entry 0 is gray. It then either adds side faces or
' asks for another section position, and calls itself again after Danmen(). F2D is restored from
' F2D2 after each pass. GroupBox11 converts mouse positions into bearing and dip values, sending
' them to the view or light boxes depending on its caption.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Its values are copied back into F2D at the end of every DEMDanmen pass.
    ''' </summary>
    Dim F2D2(,) As Double

    Private Sub DEMDanmen()
        Dim DanmenS As String
        PrintLine(FileNo, "Transform{")
        ' The rotation is about the z axis by -θc degrees, converted to radians.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "appearance Appearance {")
        PrintLine(FileNo, "material Material {")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Points are written with i in the outer loop, so vertex (i,j) gets zero-based index
        ' Ny*(i-1)+(j-1); with Ny=3, vertex (2,1) is index 3.
        For i = 1 To Nx
            For j = 1 To Ny
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(i, j) * Val(ZDT.Text), ",")
            Next j
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                ' Each cell is split into triangles (i,j),(i+1,j),(i,j+1) and
                ' (i+1,j),(i,j+1),(i+1,j+1), each closed by -1; with Ny=3, cell (1,1) gives 0,3,1
                ' and 3,1,4.
                PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * (i - 1) + j, ",", -1, ",")
                PrintLine(FileNo, Ny * i + (j - 1), ",", Ny * (i - 1) + j, ",", Ny * i + j, ",", -1, ",")
            Next j
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Gray is palette entry 0, so the CLF values index CoRF/CoGF/CoBF entries 1..ColorNo
        ' directly and 0 means gray.
        PrintLine(FileNo, 0.5, ",", 0.5, ",", 0.5, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                ' colorIndex must list one face per coordIndex face, in the same corner order; if
                ' any of the cell's four corners has Q equal to 9E+150, both triangles use color
                ' 0.
                nn = 0
                If Q(i, j) = 9E+150 Then nn = 100
                If Q(i + 1, j) = 9E+150 Then nn = 100
                If Q(i + 1, j + 1) = 9E+150 Then nn = 100
                If Q(i, j + 1) = 9E+150 Then nn = 100
                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i, j + 1), ",", -1, ",")
                    PrintLine(FileNo, CLF(i + 1, j), ",", CLF(i, j + 1), ",", CLF(i + 1, j + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", -1, ",")
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next j
        Next i
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        ' The three closing braces end geometry, Shape and Transform, so contours are written as
        ' separate nodes.
        If ConCk.Checked = True Then Contour()
        If SokumenCk.Checked = True Then
            ' ReDim without Preserve discards Q's old contents and resizes it for the face being
            ' drawn; ii, jj and kk choose the faces x=1, x=Nx, y=1, y=Ny and z=Nz.
            ReDim Q(Ny, Nz)
            ii = 1
            XSokumenX()
            ii = Nx
            XSokumenX()
            ReDim Q(Nx, Nz)
            jj = 1
            YSokumenY()
            jj = Ny
            YSokumenY()
            kk = Nz
            ZSokumenZ()
            For i = 1 To Nx
                For j = 1 To Ny
                    F2D(i, j) = F2D2(i, j)
                Next j
            Next i
        ElseIf SokumenCk.Checked = False Then
            For i = 1 To Nx
                For j = 1 To Ny
                    F2D(i, j) = F2D2(i, j)
                Next j
            Next i
            ' The loop goes on through recursion: each accepted entry runs Danmen() and then
            ' DEMDanmen() again, until Cancel returns an empty string.
            DanmenS = InputBox("次の断面を切る位置を入力してOKボタンをクリックしてください。" & _
                "「DEM」と入力すれば地形面で断面が切れます。必要がなければキャンセルボタンをクリックしてください。", "断面を切る位置の選択")
            If DanmenS = "" Then
                Return
            ElseIf DEMCk.Checked = True And DanmenS = "DEM" Then
                DanmenT.Text = ""
                Danmen()
                DEMDanmen()
            Else
                DanmenT.Text = Val(DanmenS)
                Danmen()
                DEMDanmen()
            End If
        End If
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        ' Restores unit scales and view angles 195/55, and sets RT to 2.5 times RL, truncated.
        XDT.Text = 1
        YDT.Text = 1
        ZDT.Text = 1
        θT.Text = 195
        φT.Text = 55
        RT.Text = Int(2.5 * Val(RL.Text))
    End Sub

    Private Sub Bairitu()
        ' RL is half the diagonal of the scaled bounding box; extents 100, 100, 50 at scale 1 give
        ' sqrt(2500+2500+625) = 75, so RT = Int(187.5) = 187.
        RL.Text = ((((Xmax - Xmin) * Val(XDT.Text) / 2) ^ 2 + ((Ymax - Ymin) * Val(YDT.Text) / 2) ^ 2 + ((Zmax - Zmin) * Val(ZDT.Text) / 2) ^ 2) ^ 0.5)
        RT.Text = Int(2.5 * Val(RL.Text))
    End Sub

    ''' <summary>
    ''' Any scale change recomputes RL and RT; the Y and Z handlers do the same.
    ''' </summary>
    Private Sub XDT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XDT.TextChanged
        Bairitu()
    End Sub

    Private Sub YDT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YDT.TextChanged
        Bairitu()
    End Sub

    Private Sub ZDT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZDT.TextChanged
        Bairitu()
    End Sub

    Private Sub GroupBox11_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox11.MouseDown
        ' The caption, set by the GroupBox10/12 clicks, decides whether a click fills the view or
        ' light boxes; the upper area (y<=180) takes the bearing shown in Label13, and the lower
        ' area takes the dip shown in Label14.
        If GroupBox11.Text = "視点方向と視点伏角" Then
            If e.Y <= 180 Then
                θT.Text = Val(Label13.Text)
            ElseIf 180 < e.Y Then
                φT.Text = Val(Label14.Text)
            End If
        ElseIf GroupBox11.Text = "光源方向と光源伏角" Then
            If e.Y <= 180 Then
                LightTrendT.Text = Val(Label13.Text)
            ElseIf 180 < e.Y Then
                LightDipT.Text = Val(Label14.Text)
            End If
        End If
    End Sub

    Private Sub GroupBox11_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox11.MouseMove
        If e.Y <= 180 Then
            Label13.Visible = True
            Label14.Visible = False
            If 85 <= e.X Then
                ' Bearing is measured clockwise from north around the compass center (85,85):
                ' acos(-(y-85)/r), where the 35 factors cancel; at (120,85), r=35 and acos(0)
                ' gives 90 (east). Left of center, 360 minus that angle is used.
                Label13.Text = Int(Math.Acos(-35 * (e.Y - 85) / (35 * (((e.X - 85) ^ 2 + (e.Y - 85) ^ 2) ^ 0.5))) * 180 / Math.PI)
            ElseIf 85 > e.X Then
                Label13.Text = Int(360 - Math.Acos(-35 * (e.Y - 85) / (35 * ((e.X - 85) ^ 2 + (e.Y - 85) ^ 2) ^ 0.5)) * 180 / Math.PI)
            End If
        ElseIf 180 < e.Y Then
            Label13.Visible = False
            Label14.Visible = True
            ' Dip is measured around the pivot (130,275) as acos(-(y-275)/r)-90; at (55,275) this
            ' gives 0, and at the drawn 45 mark (77,328), acos(-0.707)=135 gives 45.
            Label14.Text = Int(Math.Acos(-75 * (e.Y - 275) / (75 * (((e.X - 130) ^ 2 + (e.Y - 275) ^ 2) ^ 0.5))) * 180 / Math.PI - 90)
        End If
    End Sub

    Private Sub GroupBox11_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GroupBox11.Paint
        ' The figures drawn here, a compass of radius 35 centered at (85,85) and a dip fan
        ' pivoting at (130,275), are the geometry that MouseMove's formulas assume.
        Dim fontSample As New Font("Times New Roman", 9)
        e.Graphics.DrawEllipse(Pens.Black, 50, 50, 70, 70)
        e.Graphics.DrawLine(Pens.Black, 85, 40, 85, 130)
        e.Graphics.DrawLine(Pens.Black, 40, 85, 130, 85)
        Dim s As String = "0 (北)"
        Dim brushSample As System.Drawing.Brush = System.Drawing.Brushes.Black
        e.Graphics.DrawString(s, fontSample, brushSample, 80, 20)
        s = "90"
        e.Graphics.DrawString(s, fontSample, brushSample, 132, 78)
        s = "(東)"
        e.Graphics.DrawString(s, fontSample, brushSample, 137, 90)
        s = "180 (南)"
        e.Graphics.DrawString(s, fontSample, brushSample, 75, 135)
        s = "270"
        e.Graphics.DrawString(s, fontSample, brushSample, 12, 78)
        s = "(西)"
        e.Graphics.DrawString(s, fontSample, brushSample, 17, 90)

        e.Graphics.DrawLine(Pens.Black, 130, 200, 125, 210)
        e.Graphics.DrawLine(Pens.Black, 130, 200, 135, 210)
        s = "－90"
        e.Graphics.DrawString(s, fontSample, brushSample, 110, 180)
        e.Graphics.DrawLine(Pens.Black, 130, 200, 130, 350)
        s = "90"
        e.Graphics.DrawString(s, fontSample, brushSample, 120, 355)
        e.Graphics.DrawLine(Pens.Black, 130, 350, 125, 340)
        e.Graphics.DrawLine(Pens.Black, 130, 350, 135, 340)

        e.Graphics.DrawLine(Pens.Black, 55, 275, 130, 275)
        s = "0"
        e.Graphics.DrawString(s, fontSample, brushSample, 38, 267)
        e.Graphics.DrawLine(Pens.Black, 55, 275, 65, 270)
        e.Graphics.DrawLine(Pens.Black, 55, 275, 65, 280)

        e.Graphics.DrawLine(Pens.Black, 77, 222, 87, 225)
        s = "－45"
        e.Graphics.DrawString(s, fontSample, brushSample, 46, 206)
        e.Graphics.DrawLine(Pens.Black, 130, 275, 77, 222)
        e.Graphics.DrawLine(Pens.Black, 77, 222, 80, 232)
        e.Graphics.DrawLine(Pens.Black, 77, 328, 87, 325)
        s = "45"
        e.Graphics.DrawString(s, fontSample, brushSample, 58, 330)
        e.Graphics.DrawLine(Pens.Black, 130, 275, 77, 328)
        e.Graphics.DrawLine(Pens.Black, 77, 328, 80, 318)
        fontSample.Dispose()
    End Sub

    Private Sub TabPage4_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabPage4.MouseMove
        ' Moving over the tab page outside GroupBox11 hides both readouts.
        Label13.Visible = False
        Label14.Visible = False
    End Sub

    Private Sub hedlightCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hedlightCk.CheckedChanged
        ' While the headlight option is on, the manual light direction boxes are disabled.
        If hedlightCk.Checked = True Then
            LightTrendT.Enabled = False
            LightDipT.Enabled = False
        ElseIf hedlightCk.Checked = False Then
            LightTrendT.Enabled = True
            LightDipT.Enabled = True
        End If
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        ' Unchecking hedlightCk fires its CheckedChanged handler, which re-enables the light boxes
        ' before the defaults of trend 180 and dip 45 are set.
        hedlightCk.Checked = False
        LightTrendT.Text = 180
        LightDipT.Text = 45
    End Sub

    Private Sub GroupBox10_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox10.MouseClick
        ' Switches GroupBox11 to view mode, which the MouseDown handler checks by comparing this
        ' exact caption.
        GroupBox11.Text = "視点方向と視点伏角"
        Label15.Text = "視点方向"
        Label16.Text = "視点伏角"
    End Sub

    Private Sub GroupBox12_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupBox12.MouseClick
        ' Switches GroupBox11 to light mode; this caption string must match the one compared in
        ' MouseDown.
        GroupBox11.Text = "光源方向と光源伏角"
        Label15.Text = "光源方向"
        Label16.Text = "光源伏角"
    End Sub

End Class
