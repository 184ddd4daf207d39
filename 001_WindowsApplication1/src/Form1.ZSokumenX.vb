' Writes one slice (level kk) of the field to the open output file FileNo as a VRML-style
' Transform node holding a coloured IndexedFaceSet, rotated about the z axis. The grid points are
' one leading column built from Q, followed by columns iso to Nx of F. Each vertex gets a colour
' band in CLF, and each quad's colour indices come from CLF. Quads that touch the 9E+150
' missing-value marker are painted with colour 0. It relies on the shared grid arrays, scales and
' counters being set before the call.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ZSokumenX()
        '等高線の描画
        ReDim CLF(Nx, Ny)
        ' Width of each colour band, e.g. Sta=0, Ed=10, ColorNo=5 gives CoDf=2.
        CoDf = (Ed - Sta) / ColorNo
        PrintLine(FileNo, "Transform{")
        ' Rotates about the z axis by -θc, converted from degrees to radians.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedFaceSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' This leading column sits at the fixed x from DanmenT and plays the role of column iso-1,
        ' so the point list holds Ny*(Nx-iso+2) points.
        For j = 1 To Ny
            PrintLine(FileNo, Val(DanmenT.Text) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(kk) * Val(ZDT.Text), ",")
        Next
        For i = iso To Nx
            For j = 1 To Ny
                PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), Z(kk) * Val(ZDT.Text), ",")
            Next
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        ' Runs Nx-iso+1 quad columns, one fewer than the point columns; Ny*(i-1)+(j-1) is the j-th
        ' point of the i-th column in point order.
        For i = 1 To Nx - 1 - (iso - 2)
            For j = 1 To Ny - 1
                PrintLine(FileNo, Ny * (i - 1) + (j - 1), ",", Ny * i + (j - 1), ",", Ny * i + j, ",", Ny * (i - 1) + j, ",", -1, ",")
            Next
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        ' Entry 0 is black and is reserved for missing values; palette entries are 1 to ColorNo.
        PrintLine(FileNo, 0, ",", 0, ",", 0, ",")
        For i = 1 To ColorNo
            PrintLine(FileNo, CoRF(i), ",", CoGF(i), ",", CoBF(i), ",")
        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        For j = 1 To Ny
            ' Values below Sta clamp to 1 and values from the top band upward clamp to ColorNo;
            ' e.g. with Sta=0 and CoDf=2, a value of 5 falls in band 3 because 4<=5<6.
            If Q(j, kk) = 9E+150 Then
                CLF(iso - 1, j) = 0
            ElseIf Q(j, kk) < Sta Then
                CLF(iso - 1, j) = 1
            ElseIf Sta + CoDf * (ColorNo - 1) <= Q(j, kk) Then
                CLF(iso - 1, j) = ColorNo
            Else
                For n = 1 To ColorNo
                    If Sta + CoDf * (n - 1) <= Q(j, kk) And Q(j, kk) < Sta + CoDf * n Then
                        CLF(iso - 1, j) = n
                        Exit For
                    End If
                Next
            End If
        Next
        For i = iso To Nx
            For j = 1 To Ny
                If F(i, j, kk) = 9E+150 Then
                    CLF(i, j) = 0
                ElseIf F(i, j, kk) < Sta Then
                    CLF(i, j) = 1
                ElseIf Sta + CoDf * (ColorNo - 1) <= F(i, j, kk) Then
                    CLF(i, j) = ColorNo
                Else
                    For n = 1 To ColorNo
                        If Sta + CoDf * (n - 1) <= F(i, j, kk) And F(i, j, kk) < Sta + CoDf * n Then
                            CLF(i, j) = n
                            Exit For
                        End If
                    Next
                End If
            Next
            Form2.ProgressBar1.Value = CInt(i / Nx * 100)
        Next
        For i = iso - 1 To Nx - 1
            For j = 1 To Ny - 1
                nn = 0
                ' The first quad column takes its left corners from Q, the rest from F.
                If i = iso - 1 Then
                    If Q(j, kk) = 9E+150 Then nn = 100
                    If Q(j + 1, kk) = 9E+150 Then nn = 100
                    If F(i + 1, j, kk) = 9E+150 Then nn = 100
                    If F(i + 1, j + 1, kk) = 9E+150 Then nn = 100
                Else
                    If F(i, j, kk) = 9E+150 Then nn = 100
                    If F(i + 1, j, kk) = 9E+150 Then nn = 100
                    If F(i + 1, j + 1, kk) = 9E+150 Then nn = 100
                    If F(i, j + 1, kk) = 9E+150 Then nn = 100
                End If
                ' Corner order matches the coordIndex quads, so colours are given per vertex; any
                ' missing corner blackens the whole quad.
                If nn = 0 Then
                    PrintLine(FileNo, CLF(i, j), ",", CLF(i + 1, j), ",", CLF(i + 1, j + 1), ",", CLF(i, j + 1), ",", -1, ",")
                ElseIf nn = 100 Then
                    PrintLine(FileNo, 0, ",", 0, ",", 0, ",", 0, ",", -1, ",")
                End If
            Next
        Next
        PrintLine(FileNo, "]")
        ' Lets both faces of the surface be drawn.
        PrintLine(FileNo, "solid FALSE")
        PrintLine(FileNo, "creaseAngle 0.5")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

    End Sub
End Class
