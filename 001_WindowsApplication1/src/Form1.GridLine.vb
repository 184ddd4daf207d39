' Writes a VRML-style scene to an open file. PointData turns each data point into a colored
' sphere. GridLine draws a bounding box, and optionally a terrain grid, as one indexed line set.
' PointData first sorts every value Fp(i) into one of ColorNo equal-width bins between Sta and Ed,
' keeps the bin in CLFP, and uses it to pick the sphere color. Both methods scale coordinates by
' the numbers typed in XDT, YDT and ZDT and turn the scene by -θc degrees about the vertical axis.
' Each writes complete, brace-balanced nodes to FileNo, which must already be open for output.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private FileNo As Integer
    ''' <summary>
    ''' Bin number per point, 1-based and sized to idmax; PointData fills it before its sphere loop
    ''' reads it.
    ''' </summary>
    Dim CLFP() As Long
    ''' <summary>
    ''' Rotation about the vertical axis in degrees; both methods negate it and convert it to
    ''' radians.
    ''' </summary>
    Dim θc As Double

    Private Sub PointData()
        ReDim CLFP(idmax)
        ' Bin width. Example: Sta=0, Ed=10, ColorNo=5 gives 2, so Fp=5 falls in bin 3 (4 <= 5 <
        ' 6), Fp=-1 in bin 1 and Fp=12 in bin 5.
        CoDf = (Ed - Sta) / ColorNo
        For i = 1 To idmax
            ' Values below Sta are clamped into the first bin.
            If Sta > Fp(i) Then
                CLFP(i) = 1
            Else
                For j = 1 To ColorNo
                    If j < ColorNo Then
                        If Sta + CoDf * (j - 1) <= Fp(i) And Fp(i) < Sta + CoDf * (j) Then
                            CLFP(i) = j
                        End If
                    ElseIf j = ColorNo Then
                        ' The top bin is open-ended, so values at or above Ed still get color
                        ' ColorNo.
                        If Sta + CoDf * (j - 1) <= Fp(i) Then
                            CLFP(i) = j
                        End If
                    End If
                Next
            End If
            ' Percent done, reaching 100 on the last point.
            Form2.ProgressBar1.Value = i / idmax * 100
        Next
        For i = 1 To idmax
            Dim x_, y_ As Double
            ' Rotates the scaled (x, y) by -θc degrees about the origin, while Z is only scaled.
            ' Spheres get no rotation field, so this math keeps them aligned with the grid that
            ' GridLine turns through its Transform.
            x_ = Xp(i) * Val(XDT.Text) * Math.Cos(-θc * Math.PI / 180) - Yp(i) * Val(YDT.Text) * Math.Sin(-θc * Math.PI / 180)
            y_ = Xp(i) * Val(XDT.Text) * Math.Sin(-θc * Math.PI / 180) + Yp(i) * Val(YDT.Text) * Math.Cos(-θc * Math.PI / 180)
            PrintLine(FileNo, "Transform{")
            PrintLine(FileNo, "translation", x_, y_, Zp(i) * Val(ZDT.Text))
            PrintLine(FileNo, "children Shape{")
            PrintLine(FileNo, "appearance Appearance{")
            PrintLine(FileNo, "material Material{")
            ' When checked, the color comes from the point's bin in the CoRF/CoGF/CoBF tables;
            ' otherwise a 0.8 gray is written whatever BackCk holds.
            If PointColorCk.Checked = True Then
                Print(FileNo, "diffuseColor")
                Print(FileNo, CoRF(CLFP(i)))
                Print(FileNo, CoGF(CLFP(i)))
                PrintLine(FileNo, CoBF(CLFP(i)))
            ElseIf PointColorCk.Checked = False Then
                If BackCk.Checked = True Then
                    Print(FileNo, "diffuseColor")
                    Print(FileNo, 0.8)
                    Print(FileNo, 0.8)
                    PrintLine(FileNo, 0.8)
                ElseIf BackCk.Checked = False Then
                    Print(FileNo, "diffuseColor")
                    Print(FileNo, 0.8)
                    Print(FileNo, 0.8)
                    PrintLine(FileNo, 0.8)
                End If
            End If
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "geometry Sphere{")
            Print(FileNo, "radius")
            ' Radius is the mean of the three scaled extents divided by 100; extents 100, 200 and
            ' 300 at scale 1 give 2.
            PrintLine(FileNo, ((Xmax - Xmin) * Val(XDT.Text) + (Ymax - Ymin) * Val(YDT.Text) + (Zmax - Zmin) * Val(ZDT.Text)) / 3 / 100)
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "}")
        Next
    End Sub
    Private Sub GridLine()
        Dim Judge_Gadai As String
        PrintLine(FileNo, "Transform{")
        ' VRML rotation takes axis 0 0 1 and an angle in radians, matching the rotation PointData
        ' applies to each point.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * Math.PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedLineSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Points 0 to 3 are the bottom corners at Z(1), and points 4 to 7 the top corners at
        ' Z(Nz). Both sets follow the order (1,1), (Nx,1), (Nx,Ny), (1,Ny), which the coordIndex
        ' lines below rely on.
        Print(FileNo, X(1) * Val(XDT.Text))
        Print(FileNo, Y(1) * Val(YDT.Text))
        Print(FileNo, Z(1) * Val(ZDT.Text))
        PrintLine(FileNo, ",")
        Print(FileNo, X(Nx) * Val(XDT.Text))
        Print(FileNo, Y(1) * Val(YDT.Text))
        Print(FileNo, Z(1) * Val(ZDT.Text))
        PrintLine(FileNo, ",")
        Print(FileNo, X(Nx) * Val(XDT.Text))
        Print(FileNo, Y(Ny) * Val(YDT.Text))
        Print(FileNo, Z(1) * Val(ZDT.Text))
        PrintLine(FileNo, ",")
        PrintLine(FileNo, X(1) * Val(XDT.Text), Y(Ny) * Val(YDT.Text), Z(1) * Val(ZDT.Text), ",")
        PrintLine(FileNo, X(1) * Val(XDT.Text), Y(1) * Val(YDT.Text), Z(Nz) * Val(ZDT.Text), ",")
        PrintLine(FileNo, X(Nx) * Val(XDT.Text), Y(1) * Val(YDT.Text), Z(Nz) * Val(ZDT.Text), ",")
        PrintLine(FileNo, X(Nx) * Val(XDT.Text), Y(Ny) * Val(YDT.Text), Z(Nz) * Val(ZDT.Text), ",")
        PrintLine(FileNo, X(1) * Val(XDT.Text), Y(Ny) * Val(YDT.Text), Z(Nz) * Val(ZDT.Text), ",")
        ' The terrain grid is offered only when the group box caption matches this text and the
        ' user answers Yes.
        If GroupBox6.Text = "断面図設定（地形面DEM入力済）" Then
            Judge_Gadai = MsgBox("地形面グリッドを表示しますか？", MsgBoxStyle.YesNo)
            If Judge_Gadai = vbYes Then
                ' Terrain point (i, j) lands at index j + 7 + Ny*(i-1), after the eight corners;
                ' with Ny=2, point (2,1) is 10 and (3,1) is 12.
                For i = 1 To Nx
                    For j = 1 To Ny
                        PrintLine(FileNo, X(i) * Val(XDT.Text), Y(j) * Val(YDT.Text), F2D(i, j) * Val(ZDT.Text), ",")
                    Next
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                PrintLine(FileNo, "coordIndex[")
                ' Bottom loop, top loop, then the four vertical edges.
                PrintLine(FileNo, "0 , 1 , 2 , 3 , 0 , -1 ,")
                PrintLine(FileNo, "4 , 5 , 6 , 7 , 4 , -1 , ")
                PrintLine(FileNo, "0 , 4 , -1 , ")
                PrintLine(FileNo, "1 , 5 , -1 , ")
                PrintLine(FileNo, "2 , 6 , -1 , ")
                PrintLine(FileNo, "3 , 7 , -1 , ")
                ' For every grid point except the last row and column, one segment runs to the
                ' next i and one to the next j.
                For i = 1 To Nx - 1
                    For j = 1 To Ny - 1
                        PrintLine(FileNo, j + 7 + Ny * (i - 1), ",", j + 7 + Ny * i, ", -1 ,")
                        PrintLine(FileNo, j + 7 + Ny * (i - 1), ",", j + 8 + Ny * (i - 1), ", -1 ,")
                    Next
                Next
                ' Finishes the grid: segments along i at j=Ny, then along j at i=Nx.
                For i = 1 To Nx - 1
                    PrintLine(FileNo, Ny + 7 + Ny * (i - 1), ",", Ny + 7 + Ny * i, ", -1 ,")
                Next
                For j = 1 To Ny - 1
                    PrintLine(FileNo, j + 7 + Ny * (Nx - 1), ",", j + 8 + Ny * (Nx - 1), ", -1 ,")
                Next
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "color Color{")
                PrintLine(FileNo, "color[")
                PrintLine(FileNo, "0.5 0.5 0.5 ,")
                PrintLine(FileNo, "]")
                PrintLine(FileNo, "}")
                ' colorIndex mirrors coordIndex entry for entry, -1 terminators included, and
                ' every entry points at the one gray color. Any segment added above needs a
                ' matching line here.
                PrintLine(FileNo, "colorIndex[")
                PrintLine(FileNo, "0,0,0,0,0,0,")
                PrintLine(FileNo, "0,0,0,0,0,0,")
                PrintLine(FileNo, "0,0,0,")
                PrintLine(FileNo, "0,0,0,")
                PrintLine(FileNo, "0,0,0,")
                PrintLine(FileNo, "0,0,0,")
                For i = 1 To Nx - 1
                    For j = 1 To Ny - 1
                        PrintLine(FileNo, "0,0,0,")
                        PrintLine(FileNo, "0,0,0,")
                    Next
                Next
                For i = 1 To Nx - 1
                    PrintLine(FileNo, "0,0,0,")
                Next
                For j = 1 To Ny - 1
                    PrintLine(FileNo, "0,0,0,")
                Next
                ' Skips the plain box's bracket, index and color block, which this branch has
                ' already written with the grid included.
                GoTo CloseShape
            End If
        End If
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        PrintLine(FileNo, "0 , 1 , 2 , 3 , 0 , -1 ,")
        PrintLine(FileNo, "4 , 5 , 6 , 7 , 4 , -1 , ")
        PrintLine(FileNo, "0 , 4 , -1 , ")
        PrintLine(FileNo, "1 , 5 , -1 , ")
        PrintLine(FileNo, "2 , 6 , -1 , ")
        PrintLine(FileNo, "3 , 7 , -1 , ")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, "0.5 0.5 0.5 ,")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        PrintLine(FileNo, "0,0,0,0,0,0,")
        PrintLine(FileNo, "0,0,0,0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
' Both paths meet here to close colorIndex, IndexedLineSet, Shape and Transform.
CloseShape:
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub
End Class
