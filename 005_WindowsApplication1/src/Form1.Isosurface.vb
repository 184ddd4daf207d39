' Builds a triangulated isosurface of the grid values F over coordinates X, Y and Z for each of FN
' frames, each frame with its own iso-value. A first sweep over the grid nodes finds where the
' iso-value crosses each grid edge, by linear interpolation, or sits exactly on a node. It appends
' those points to PX, PY and PZ and to the per-frame PX2, PY2 and PZ2, and writes each point's
' number into the node marker arrays LxNo, LyNo, LzNo and PoNo. A second sweep over the cells
' gathers up to 8 corner points and 12 edge points lying on each cell, orders them so that
' consecutive points share a cell face, and fans them into triangles in delta and delta2.
' Per-frame counts go into Nmax2, deltaMax and mMax, and the optional Calc_X, Calc_Y and Calc_Z
' calls run only after that frame's triangles exist.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Running 1-based row index into delta and delta2. It is reset to 1 before each frame's cell
    ''' sweep, so ii - 1 afterwards is that frame's triangle count.
    ''' </summary>
    Dim ii As Long

    ''' <summary>
    ''' Surface point coordinates indexed by point number from 0. The 1-D arrays hold the frame
    ''' being built, and the 2-D arrays keep every frame with the frame number as first index.
    ''' </summary>
    Dim PX(), PX2(,), PY(), PY2(,), PZ(), PZ2(,) As Double

    ''' <summary>
    ''' Pn lists the point numbers found on the current cell. Each delta row stores one triangle as
    ''' three point numbers in columns 1 to 3, and delta2 keeps the same rows for every frame.
    ''' </summary>
    Dim Pn() As Double, delta(,) As Double, delta2(,,) As Double
    ''' <summary>
    ''' deltaMax holds the triangle count of each frame. Pi, Pj and Pk hold the grid indices of the
    ''' node, or of the edge start, that each Pn entry came from; they are used to test whether two
    ''' points lie on a common cell face.
    ''' </summary>
    Dim deltaMax() As Long, Pi(), Pj(), Pk() As Double
    ''' <summary>
    ''' Highest point number of the current frame, which is n - 1 and so -1 when no point was found.
    ''' </summary>
    Dim Nmax As Long
    ''' <summary>
    ''' Nmax2 keeps Nmax for each frame, and cv is the frame number of the outer loop.
    ''' </summary>
    Dim Nmax2(), cv As Long
    ''' <summary>
    ''' Per-frame value of m - 1 read after the optional grid calls.
    ''' </summary>
    Dim mMax() As Long

    ''' <summary>
    ''' PoNo holds, for each grid node, the number of the point placed on a node whose value equals
    ''' the iso-value exactly, or -1 if there is none.
    ''' </summary>
    Dim PoNo(,,), PoPX(,,), PoPY(,,), PoPZ(,,) As Double

    ''' <summary>
    ''' Count of points collected for the current cell in Pn, Pi, Pj, Pk and AA.
    ''' </summary>
    Dim PPN As Long

    ''' <summary>
    ''' ReDim without Preserve discards every result from a previous run before the frames are
    ''' rebuilt. The per-frame tables are indexed from 1 by frame number.
    ''' </summary>
    Private Sub Calc_1()

        ' LxNo(i,j,k) holds the point number on the edge from node (i,j,k) to (i+1,j,k), and LyNo
        ' and LzNo do the same along y and z; -1 means the edge has no crossing.
        ReDim LxNo(Nx, Ny, Nz), LyNo(Nx, Ny, Nz), LzNo(Nx, Ny, Nz)

        ReDim LxPX(Nx, Ny, Nz), LxPY(Nx, Ny, Nz), LxPZ(Nx, Ny, Nz)
        ReDim LyPX(Nx, Ny, Nz), LyPY(Nx, Ny, Nz), LyPZ(Nx, Ny, Nz)
        ReDim LzPX(Nx, Ny, Nz), LzPY(Nx, Ny, Nz), LzPZ(Nx, Ny, Nz)

        ' One frame's point numbers must stay below NmaxZ + 10 to fit these arrays.
        ReDim PX(NmaxZ + 10), PX2(FN, NmaxZ + 10), PY(NmaxZ + 10), PY2(FN, NmaxZ + 10), PZ(NmaxZ + 10), PZ2(FN, NmaxZ + 10)

        ReDim Nmax2(FN)

        ' Each frame's triangle rows must fit within 5 * NmaxZ + 10.
        ReDim delta(5 * NmaxZ + 10, 3)
        ReDim delta2(FN, 5 * NmaxZ + 10, 3)

        ReDim deltaMax(FN), mMax(FN)
        ReDim L(FN, 10 * NmaxZ + 10, 2)

        ReDim PoNo(Nx, Ny, Nz)
        ReDim PoPX(Nx, Ny, Nz), PoPY(Nx, Ny, Nz), PoPZ(Nx, Ny, Nz)

        Dim Csum As Double
        ' AA tags each collected point: 0 for a grid node, and 1, 2 or 3 for a crossing on an x, y
        ' or z edge. Index 0 stays unused because PPN counts from 1.
        Dim AA(12) As Integer
        Dim Ta As Double

        For cv = 1 To FN
            n = 0
            Csum = 0
            ' With TouchiVC unchecked the iso-value steps from StartT by Inta, so StartT 10 and
            ' Inta 5 give 10, 15 and 20 for frames 1 to 3. With it checked, every frame uses the
            ' TouchiVT value.
            If TouchiVC.Checked = False Then
                Ta = Val(StartT.Text) + Inta * (cv - 1)
            ElseIf TouchiVC.Checked = True Then
                Ta = Val(TouchiVT.Text)
            End If
            For i = 1 To Nx
                For j = 1 To Ny
                    For k = 1 To Nz
                        ' Every marker is reset to -1 and every edge coordinate to 9e9 for each
                        ' frame, so no value from the previous frame's iso-value survives.
                        LxNo(i, j, k) = -1
                        LyNo(i, j, k) = -1
                        LzNo(i, j, k) = -1
                        PoNo(i, j, k) = -1

                        LxPX(i, j, k) = 9000000000.0
                        LxPY(i, j, k) = 9000000000.0
                        LxPZ(i, j, k) = 9000000000.0

                        LyPX(i, j, k) = 9000000000.0
                        LyPY(i, j, k) = 9000000000.0
                        LyPZ(i, j, k) = 9000000000.0

                        LzPX(i, j, k) = 9000000000.0
                        LzPY(i, j, k) = 9000000000.0
                        LzPZ(i, j, k) = 9000000000.0

                        ' Min and max over the eight corners of the cell whose lowest corner is
                        ' this node. If the iso-value lies outside that range, no edge from this
                        ' node can cross, so the tests below are skipped.
                        If i < Nx And j < Ny And k < Nz Then
                            Qmin = F(i, j, k) : Qmax = F(i, j, k)
                            If Qmin > F(i + 1, j, k) Then Qmin = F(i + 1, j, k)
                            If Qmin > F(i, j + 1, k) Then Qmin = F(i, j + 1, k)
                            If Qmin > F(i, j, k + 1) Then Qmin = F(i, j, k + 1)
                            If Qmin > F(i + 1, j + 1, k) Then Qmin = F(i + 1, j + 1, k)
                            If Qmin > F(i + 1, j, k + 1) Then Qmin = F(i + 1, j, k + 1)
                            If Qmin > F(i, j + 1, k + 1) Then Qmin = F(i, j + 1, k + 1)
                            If Qmin > F(i + 1, j + 1, k + 1) Then Qmin = F(i + 1, j + 1, k + 1)

                            If Qmax < F(i + 1, j, k) Then Qmax = F(i + 1, j, k)
                            If Qmax < F(i, j + 1, k) Then Qmax = F(i, j + 1, k)
                            If Qmax < F(i, j, k + 1) Then Qmax = F(i, j, k + 1)
                            If Qmax < F(i + 1, j + 1, k) Then Qmax = F(i + 1, j + 1, k)
                            If Qmax < F(i + 1, j, k + 1) Then Qmax = F(i + 1, j, k + 1)
                            If Qmax < F(i, j + 1, k + 1) Then Qmax = F(i, j + 1, k + 1)
                            If Qmax < F(i + 1, j + 1, k + 1) Then Qmax = F(i + 1, j + 1, k + 1)
                        Else
                            ' Nodes on an upper face start no full cell. Setting both bounds to Ta
                            ' forces the range test to pass, so their edges in the directions that
                            ' remain are still checked.
                            Qmin = Ta : Qmax = Ta
                        End If

                        If Qmin <= Ta And Ta <= Qmax Then
                            If i < Nx Then
                                ' Strict inequalities mean an edge counts only when Ta lies
                                ' strictly between its end values. This also keeps the difference
                                ' of F values in the division nonzero.
                                If (F(i, j, k) < Ta And Ta < F(i + 1, j, k)) Or (Ta < F(i, j, k) And F(i + 1, j, k) < Ta) Then
                                    ' Interpolates from the far end: X(i)=0, X(i+1)=1, end values
                                    ' 0 and 4 with Ta=1 give 1/4*(1-4)+1 = 0.25.
                                    LxPX(i, j, k) = (X(i + 1) - X(i)) / (F(i + 1, j, k) - F(i, j, k)) * (Ta - F(i + 1, j, k)) + X(i + 1)
                                    ' Each crossing takes the next point number n, is stored in
                                    ' both the current and the per-frame arrays, and its number
                                    ' goes into the edge marker so the cell sweep can find it.
                                    PX(n) = LxPX(i, j, k)
                                    PY(n) = Y(j)
                                    PZ(n) = Z(k)
                                    PX2(cv, n) = PX(n)
                                    PY2(cv, n) = PY(n)
                                    PZ2(cv, n) = PZ(n)
                                    LxNo(i, j, k) = n
                                    n = n + 1
                                End If
                            End If
                            ' A node exactly at the iso-value becomes a point itself and is
                            ' recorded in PoNo, not in an edge marker.
                            If F(i, j, k) = Ta Then
                                PX(n) = X(i)
                                PY(n) = Y(j)
                                PZ(n) = Z(k)
                                PX2(cv, n) = PX(n)
                                PY2(cv, n) = PY(n)
                                PZ2(cv, n) = PZ(n)
                                PoNo(i, j, k) = n
                                n = n + 1
                            End If
                            If j < Ny Then
                                If (F(i, j, k) < Ta And Ta < F(i, j + 1, k)) Or (Ta < F(i, j, k) And F(i, j + 1, k) < Ta) Then
                                    LyPY(i, j, k) = (Y(j + 1) - Y(j)) / (F(i, j + 1, k) - F(i, j, k)) * (Ta - F(i, j + 1, k)) + Y(j + 1)
                                    PX(n) = X(i)
                                    PY(n) = LyPY(i, j, k)
                                    PZ(n) = Z(k)
                                    PX2(cv, n) = PX(n)
                                    PY2(cv, n) = PY(n)
                                    PZ2(cv, n) = PZ(n)
                                    LyNo(i, j, k) = n
                                    n = n + 1
                                End If
                            End If
                            If k < Nz Then
                                If (F(i, j, k) < Ta And Ta < F(i, j, k + 1)) Or (Ta < F(i, j, k) And F(i, j, k + 1) < Ta) Then
                                    LzPZ(i, j, k) = (Z(k + 1) - Z(k)) / (F(i, j, k + 1) - F(i, j, k)) * (Ta - F(i, j, k + 1)) + Z(k + 1)
                                    PX(n) = X(i)
                                    PY(n) = Y(j)
                                    PZ(n) = LzPZ(i, j, k)
                                    PX2(cv, n) = PX(n)
                                    PY2(cv, n) = PY(n)
                                    PZ2(cv, n) = PZ(n)
                                    LzNo(i, j, k) = n
                                    n = n + 1
                                End If
                            End If
                        End If
                    Next k
                Next j
                ' The Double quotient is converted to the bar's integer value, so i=1 of Nx=3
                ' gives 33.
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i

            Nmax = n - 1
            Nmax2(cv) = Nmax

            ' Second sweep: each cell is named by its lowest node, so every index stops one short
            ' of its maximum.
            ii = 1
            For i = 1 To Nx - 1
                For j = 1 To Ny - 1
                    For k = 1 To Nz - 1
                        PPN = 0
                        ' Each of the eight corner checks adds a node lying on the surface with
                        ' tag 0. It then sets the markers of the three cell edges meeting at that
                        ' corner to -1, and since these are the shared marker arrays, cells
                        ' visited later see them cleared too.
                        If PoNo(i, j, k) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 0
                            LxNo(i, j, k) = -1
                            LyNo(i, j, k) = -1
                            LzNo(i, j, k) = -1
                        End If
                        If PoNo(i + 1, j, k) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i + 1, j, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 0
                            LxNo(i, j, k) = -1
                            LyNo(i + 1, j, k) = -1
                            LzNo(i + 1, j, k) = -1
                        End If
                        If PoNo(i + 1, j + 1, k) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i + 1, j + 1, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            AA(PPN) = 0
                            LxNo(i, j + 1, k) = -1
                            LyNo(i + 1, j, k) = -1
                            LzNo(i + 1, j + 1, k) = -1
                        End If
                        If PoNo(i, j + 1, k) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i, j + 1, k)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            AA(PPN) = 0
                            LxNo(i, j + 1, k) = -1
                            LyNo(i, j, k) = -1
                            LzNo(i, j + 1, k) = -1
                        End If
                        If PoNo(i, j + 1, k + 1) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i, j + 1, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k + 1
                            AA(PPN) = 0
                            LxNo(i, j + 1, k + 1) = -1
                            LyNo(i, j, k + 1) = -1
                            LzNo(i, j + 1, k) = -1
                        End If
                        If PoNo(i + 1, j + 1, k + 1) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i + 1, j + 1, k + 1)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j + 1
                            Pk(PPN) = k + 1
                            AA(PPN) = 0
                            LxNo(i, j + 1, k + 1) = -1
                            LyNo(i + 1, j, k + 1) = -1
                            LzNo(i + 1, j + 1, k) = -1
                        End If
                        If PoNo(i + 1, j, k + 1) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i + 1, j, k + 1)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            AA(PPN) = 0
                            LxNo(i, j, k + 1) = -1
                            LyNo(i + 1, j, k + 1) = -1
                            LzNo(i + 1, j, k) = -1
                        End If
                        If PoNo(i, j, k + 1) > -1.0 Then
                            PPN = PPN + 1
                            Pn(PPN) = PoNo(i, j, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            AA(PPN) = 0
                            LxNo(i, j, k + 1) = -1
                            LyNo(i, j, k + 1) = -1
                            LzNo(i, j, k) = -1
                        End If

                        ' The cell's four x-edges start at nodes that differ only in j and k. A
                        ' crossing found on one is added with tag 1 and the indices of its start
                        ' node.
                        If LxNo(i, j, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 1
                        End If
                        If LxNo(i, j, k + 1) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            AA(PPN) = 1
                        End If
                        If LxNo(i, j + 1, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j + 1, k)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            AA(PPN) = 1
                        End If
                        If LxNo(i, j + 1, k + 1) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j + 1, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k + 1
                            AA(PPN) = 1
                        End If

                        ' The four y-edges are collected the same way with tag 2.
                        If LyNo(i, j, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 2
                        End If
                        If LyNo(i, j, k + 1) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i, j, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            AA(PPN) = 2
                        End If
                        If LyNo(i + 1, j, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i + 1, j, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 2
                        End If
                        If LyNo(i + 1, j, k + 1) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i + 1, j, k + 1)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            AA(PPN) = 2
                        End If

                        ' The four z-edges are collected the same way with tag 3.
                        If LzNo(i, j, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 3
                        End If
                        If LzNo(i, j + 1, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i, j + 1, k)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            AA(PPN) = 3
                        End If
                        If LzNo(i + 1, j, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i + 1, j, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k
                            AA(PPN) = 3
                        End If
                        If LzNo(i + 1, j + 1, k) > -1 Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i + 1, j + 1, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            AA(PPN) = 3
                        End If

                        Dim Tn As Long, Tb As Long, Tc As Long, Tk As Long, BB As Long, o As Long
                        ' Ordering is needed only with four or more points, because three points
                        ' form a single triangle in any order.
                        If PPN > 3 Then
                            ' For each position o, the search runs from o onward for the first
                            ' point sharing a face with point o - 1 and swaps it into position o.
                            ' If no match is found, n stays o and the swap changes nothing.
                            For o = 2 To PPN
                                n = o
                                For m = o To PPN
                                    ' And binds tighter than Or, so this reads as three
                                    ' alternatives. The same i with neither point on an x-edge
                                    ' means both lie on the plane x = X(i), and j with y-edges and
                                    ' k with z-edges work alike.
                                    If Pi(o - 1) = Pi(m) And AA(o - 1) <> 1 And AA(m) <> 1 Or Pj(o - 1) = Pj(m) And AA(o - 1) <> 2 And AA(m) <> 2 Or Pk(o - 1) = Pk(m) And AA(o - 1) <> 3 And AA(m) <> 3 Then
                                        n = m
                                        ' Setting m to PPN makes Next leave the loop, so the first
                                        ' match is the one kept.
                                        m = PPN
                                    End If
                                Next m
                                Tn = Pn(o) : Tb = Pi(o) : Tc = Pj(o) : Tk = Pk(o) : BB = AA(o)
                                Pn(o) = Pn(n) : Pi(o) = Pi(n) : Pj(o) = Pj(n) : Pk(o) = Pk(n) : AA(o) = AA(n)
                                Pn(n) = Tn : Pi(n) = Tb : Pj(n) = Tc : Pk(n) = Tk : AA(n) = BB
                            Next o

                        End If

                        ' The ordered points are fanned into triangles around Pn(1).
                        If PPN >= 3 Then
                            delta(ii, 1) = Pn(1) : delta(ii, 2) = Pn(2) : delta(ii, 3) = Pn(3)
                            delta2(cv, ii, 1) = Pn(1) : delta2(cv, ii, 2) = Pn(2) : delta2(cv, ii, 3) = Pn(3)
                            ii = ii + 1
                        End If
                        If PPN >= 4 Then
                            For m = 4 To PPN
                                ' Each new triangle takes its second vertex from the previous
                                ' row's third vertex. Five ordered points p1 to p5 give
                                ' (p1,p2,p3), (p1,p3,p4) and (p1,p4,p5).
                                delta(ii, 1) = Pn(1) : delta(ii, 2) = delta(ii - 1, 3) : delta(ii, 3) = Pn(m)
                                ' delta(ii - 1, 3) holds the same value as delta2(cv, ii - 1, 3),
                                ' so both tables receive identical rows.
                                delta2(cv, ii, 1) = Pn(1) : delta2(cv, ii, 2) = delta(ii - 1, 3) : delta2(cv, ii, 3) = Pn(m)
                                ii = ii + 1
                            Next m
                        End If
                    Next k
                Next j
                Form2.ProgressBar1.Value = i / (Nx - 1) * 100
            Next i
            ' The frame's triangle count is shown on the form and stored for that frame.
            Label8.Text = ii - 1
            deltaMax(cv) = ii - 1

            ' m is reset before the optional grid calls, and mMax(cv) stores m - 1 once they
            ' return, so whatever count those calls leave in m is kept for each frame.
            m = 1
            If XGridCk.Checked = True Then Calc_X()
            If YGridCk.Checked = True Then Calc_Y()
            If ZGridCk.Checked = True Then Calc_Z()

            mMax(cv) = m - 1

            ' Advances the frame progress bar after each frame, for example to 50 after frame 2 of
            ' 4.
            Form2.ProgressBar2.Value = cv / FN * 100

        Next cv

    End Sub

End Class
