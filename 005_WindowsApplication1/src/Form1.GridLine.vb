' Writes grid geometry as VRML text to the open file FileNo, as part of Form1. GridLine writes the
' eight corners of the box spanned by the first and last X, Y and Z samples, scaled by the numbers
' in XDT, YDT and ZDT, and joins them into a wireframe. GridS3 writes unscaled grid lines on three
' faces of that box. Both wrap their shape in a Transform rotated about the z axis by -θc degrees.
' Both need FileNo open and X, Y, Z filled up to Nx, Ny, Nz before they run.
Imports System.Math
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Grid"
    Private Sub GridLine()
        PrintLine(FileNo, "Transform{")
        ' Converts degrees to radians, so θc = 90 writes a rotation of about -1.5708 about the
        ' axis 0 0 1.
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedLineSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Corners 0 to 3 go around the bottom face Z(1) as X(1)Y(1), X(Nx)Y(1), X(Nx)Y(Ny),
        ' X(1)Y(Ny), and corners 4 to 7 repeat that order at Z(Nz). Val gives 0 for nonnumeric
        ' text, which flattens that axis.
        Print(FileNo, X(1) * Val(Me.XDT.Text))
        Print(FileNo, Y(1) * Val(Me.YDT.Text))
        Print(FileNo, Z(1) * Val(Me.ZDT.Text))
        PrintLine(FileNo, ",")

        Print(FileNo, X(Nx) * Val(Me.XDT.Text))
        Print(FileNo, Y(1) * Val(Me.YDT.Text))
        Print(FileNo, Z(1) * Val(Me.ZDT.Text))
        PrintLine(FileNo, ",")

        Print(FileNo, X(Nx) * Val(Me.XDT.Text))
        Print(FileNo, Y(Ny) * Val(Me.YDT.Text))
        Print(FileNo, Z(1) * Val(Me.ZDT.Text))
        PrintLine(FileNo, ",")

        PrintLine(FileNo, X(1) * Val(Me.XDT.Text), Y(Ny) * Val(Me.YDT.Text), Z(1) * Val(Me.ZDT.Text), ",")
        PrintLine(FileNo, X(1) * Val(Me.XDT.Text), Y(1) * Val(Me.YDT.Text), Z(Nz) * Val(Me.ZDT.Text), ",")

        PrintLine(FileNo, X(Nx) * Val(Me.XDT.Text), Y(1) * Val(Me.YDT.Text), Z(Nz) * Val(Me.ZDT.Text), ",")

        PrintLine(FileNo, X(Nx) * Val(Me.XDT.Text), Y(Ny) * Val(Me.YDT.Text), Z(Nz) * Val(Me.ZDT.Text), ",")
        PrintLine(FileNo, X(1) * Val(Me.XDT.Text), Y(Ny) * Val(Me.YDT.Text), Z(Nz) * Val(Me.ZDT.Text), ",")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "coordIndex[")
        ' Each face ring repeats its first index to close, and -1 ends each polyline. The next
        ' four pairs are the vertical edges joining matching corners.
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

        ' Gives one entry for every coordIndex entry, -1 included: 6+6+4×3 = 24, each pointing at
        ' the single gray color.
        PrintLine(FileNo, "0,0,0,0,0,0,")
        PrintLine(FileNo, "0,0,0,0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "0,0,0,")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
    End Sub




    Private Sub GridS3()
        PrintLine(FileNo, "Transform{")
        PrintLine(FileNo, "rotation", 0, 0, 1, -θc * PI / 180)
        PrintLine(FileNo, "children Shape{")
        PrintLine(FileNo, "geometry IndexedLineSet{")
        PrintLine(FileNo, "coord Coordinate{")
        PrintLine(FileNo, "point[")
        ' Each pass writes two segments as consecutive point pairs: for Y(i), a line along x on
        ' the bottom face and a line along z on the X(1) face. The Nx and Nz loops cover the Y(Ny)
        ' face the same way.
        For i = 1 To Ny
            PrintLine(FileNo, X(1), Y(i), Z(1), ",")
            PrintLine(FileNo, X(Nx), Y(i), Z(1), ",")
            PrintLine(FileNo, X(1), Y(i), Z(1), ",")
            PrintLine(FileNo, X(1), Y(i), Z(Nz), ",")
        Next
        For i = 1 To Nx
            PrintLine(FileNo, X(i), Y(1), Z(1), ",")
            PrintLine(FileNo, X(i), Y(Ny), Z(1), ",")
            PrintLine(FileNo, X(i), Y(Ny), Z(1), ",")
            PrintLine(FileNo, X(i), Y(Ny), Z(Nz), ",")
        Next
        For i = 1 To Nz
            PrintLine(FileNo, X(1), Y(1), Z(i), ",")
            PrintLine(FileNo, X(1), Y(Ny), Z(i), ",")
            PrintLine(FileNo, X(1), Y(Ny), Z(i), ",")
            PrintLine(FileNo, X(Nx), Y(Ny), Z(i), ",")
        Next

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")

        PrintLine(FileNo, "coordIndex[")
        ' Segment i joins points 2(i-1) and 2(i-1)+1, so i=1 gives 0,1,-1 and i=3 gives 4,5,-1.
        ' With Nx=Ny=Nz=5 there are 30 segments over 60 points.
        For i = 1 To 2 * (Nx + Ny + Nz)

            PrintLine(FileNo, 2 * (i - 1), ",", 2 * (i - 1) + 1, ",", -1, ",")

        Next

        PrintLine(FileNo, "]")
        PrintLine(FileNo, "color Color{")
        PrintLine(FileNo, "color[")
        PrintLine(FileNo, "1 0 0 ,")
        PrintLine(FileNo, "0 1 0 ,")
        PrintLine(FileNo, "0 0 1 ,")
        PrintLine(FileNo, "0.5 0.5 0.5 ,")
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "colorIndex[")
        ' Three entries per segment match its two indices plus the -1, and each selects index 3,
        ' the gray entry.
        For i = 1 To 2 * (Nx + Ny + Nz)
            PrintLine(FileNo, "3,3,3,")

        Next
        PrintLine(FileNo, "]")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")
        PrintLine(FileNo, "}")

    End Sub
#End Region

   
End Class
