Imports System.Drawing.Imaging


Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Builds the surface at level e for the current level index cv. The first pass puts at most
    ''' one crossing point on every grid edge whose end values bracket e. The second pass turns each
    ''' cell's points into triangles in Delta. The triangle count is then stored for cv and the
    ''' requested slice routines run.
    ''' </summary>
    Private Sub Calc_1()
        ' aa, bb, cc and dd are declared Long and are not read or written anywhere in the routine.
        Dim aa As Long
        Dim bb As Long
        Dim cc As Long
        Dim dd As Long

        Dim c As Double
        ' d is the swap slot for the ordering step near the end of each cell. It holds one point
        ' index while two entries of Pn trade places.
        Dim d As Long
        ' F1 and F2 are working copies of an edge's two end values. Only these copies are raised
        ' when an end equals the level; F itself is never assigned in this routine.
        Dim F1 As Double
        Dim F2 As Double
        ' h is the slot index of the ordering loop that runs at the end of each cell.
        Dim h As Long

        ' In VB.NET every name in this list is Byte, not just the last one.
        Dim tp1, tp2, tp3, tp4, tp5, tp6 As Byte
        ' A is sized 0 to 12, so a cell's full set of twelve crossing points fits in slots 1 to
        ' 12. Slot 0 is never written.
        Dim A(12) As Integer

        ' Chok is sized 0 to 20 so each edge flag can be addressed directly by its number, 9 to
        ' 20. Slots below 9 are cleared with the rest for each cell, but no edge maps to them.
        Dim Chok(20) As Boolean

        ' Reallocated on every call without Preserve, so no edge index from an earlier level
        ' survives.
        ReDim LxNo(Nx, Ny, Nz)
        ' LyNo has the same shape as LxNo. Every loop below starts each axis at 1, so index 0 on
        ' each axis is never written or read.
        ReDim LyNo(Nx, Ny, Nz)
        ReDim LzNo(Nx, Ny, Nz)

        ' Room for indices 0 to NmaxZ + 10. More edges crossing the level than that overrun these
        ' arrays.
        ReDim PX(0 To NmaxZ + 10)
        ' PX, PY and PZ are parallel arrays: index n in all three is one crossing point. They are
        ' always sized together so that an index valid in one is valid in all three.
        ReDim PY(0 To NmaxZ + 10)
        ReDim PZ(0 To NmaxZ + 10)

        ' Each row is one triangle, with columns 1 to 3 holding indices into PX, PY and PZ. Rows
        ' start at 1 (see ii), so at most 5 * NmaxZ + 10 triangles fit.
        ReDim Delta(0 To (5 * NmaxZ) + 10, 0 To 3)

        ' deltaMax is sized for level indices 0 to FN. This routine writes only the entry for cv,
        ' once the triangle pass is complete.
        ReDim deltaMax(0 To FN)
        ' mMax uses the same indexing as deltaMax. Its entry for cv is written only after the
        ' slice routines have run.
        ReDim mMax(0 To FN)

        ReDim L(0 To (10 * NmaxZ) + 10, 0 To 2)

        ReDim PoPX(Nx, Ny, Nz)
        ReDim PoPY(Nx, Ny, Nz)
        ReDim PoPZ(Nx, Ny, Nz)

        ' n is the index of the last crossing point. Starting it at -1 gives the first point index
        ' 0, matching the 0-based PX, PY and PZ.
        n = -1
        c = 0

        ' Dx, Dy and Dz are locals that the PPN = 8 contest narrows cell by cell. Narrowing them
        ' leaves the fields Me.Dx, Me.Dy and Me.Dz untouched for any code that reads them later.
        Dim Dx As Double
        Dim Dy As Double
        Dim Dz As Double


        ' e is the single level value that both passes work against. It is fixed before the first
        ' pass and is not changed after that.
        Dim e As Double
        ' The level e. With the box unchecked, it steps from StartT by Inta per level: StartT =
        ' 10, Inta = 5 and cv = 3 give e = 20. With the box checked, it is the single value in
        ' TouchiVT. Val reads the leading number of the text and gives 0 when there is none.
        If TouchiVC.Checked = False Then
            e = Val(StartT.Text) + Inta * (cv - 1)
        ElseIf TouchiVC.Checked = True Then
            e = Val(TouchiVT.Text)
        End If

        ' The first pass visits every node, including those on the last plane of each axis. This
        ' lets edges that lie on the far faces of the grid be tested as well.
        For i = 1 To Nx

            For j = 1 To Ny

                For k = 1 To Nz

                    ' -1 marks an edge without a point, and the triangle pass tests > -1 before
                    ' using an index. Every node is reset here, including the last planes, which
                    ' the triangle pass reads as the far side of a cell.
                    LxNo(i, j, k) = -1
                    ' LyNo and LzNo get the same -1 mark. A node whose edges are all skipped keeps
                    ' all three marks.
                    LyNo(i, j, k) = -1
                    LzNo(i, j, k) = -1

                    ' An interior node uses the value range of its own cell as a filter. All three
                    ' edges that leave the node are edges of that cell, so a range that misses e
                    ' rules out every one of them.
                    If i < Nx And j < Ny And k < Nz Then

                        ' The bounds start inverted. If all eight corners hold 9.0E+150, they stay
                        ' inverted and no value of e lies between them, so none of this node's
                        ' edges is tested.
                        Qmin = 9.0E+100
                        Qmax = -9.0E+100

                        ' Qmin and Qmax become the lowest and highest of the eight corner values
                        ' of the cell whose lowest node is (i, j, k). Values of 9.0E+150 are left
                        ' out of both.
                        If F(i, j, k) <> 9.0E+150 And Qmin > F(i, j, k) Then
                            ' Corner (i, j, k) is checked against both bounds here. The seven
                            ' other corners follow, first for Qmin and then for Qmax; the order of
                            ' these checks does not affect the result.
                            Qmin = F(i, j, k)
                        End If

                        If F(i, j, k) <> 9.0E+150 And Qmax < F(i, j, k) Then
                            Qmax = F(i, j, k)
                        End If

                        ' Corners (i + 1, j, k), (i, j + 1, k) and (i, j, k + 1) are the far ends
                        ' of the x-, y- and z-edges that leave this node.
                        If F(i + 1, j, k) <> 9.0E+150 And Qmin > F(i + 1, j, k) Then
                            Qmin = F(i + 1, j, k)
                        End If

                        If F(i, j + 1, k) <> 9.0E+150 And Qmin > F(i, j + 1, k) Then
                            Qmin = F(i, j + 1, k)
                        End If

                        If F(i, j, k + 1) <> 9.0E+150 And Qmin > F(i, j, k + 1) Then
                            Qmin = F(i, j, k + 1)
                        End If

                        ' The remaining four corners are not ends of any edge this node owns. They
                        ' only widen the range, so they can let a node through whose own edges
                        ' then yield no point.
                        If F(i + 1, j + 1, k) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k) Then
                            Qmin = F(i + 1, j + 1, k)
                        End If

                        If F(i + 1, j, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j, k + 1) Then
                            Qmin = F(i + 1, j, k + 1)
                        End If

                        If F(i, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i, j + 1, k + 1) Then
                            Qmin = F(i, j + 1, k + 1)
                        End If

                        If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k + 1) Then
                            Qmin = F(i + 1, j + 1, k + 1)
                        End If

                        ' For example, corners 2, 7 and 9.0E+150, with five values of 4, give Qmin
                        ' = 2 and Qmax = 7. The no-data value is ignored, so e = 3 passes the
                        ' filter and e = 8 does not.
                        If F(i + 1, j, k) <> 9.0E+150 And Qmax < F(i + 1, j, k) Then
                            Qmax = F(i + 1, j, k)
                        End If

                        If F(i, j + 1, k) <> 9.0E+150 And Qmax < F(i, j + 1, k) Then
                            Qmax = F(i, j + 1, k)
                        End If

                        If F(i, j, k + 1) <> 9.0E+150 And Qmax < F(i, j, k + 1) Then
                            Qmax = F(i, j, k + 1)
                        End If

                        If F(i + 1, j + 1, k) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k) Then
                            Qmax = F(i + 1, j + 1, k)
                        End If

                        If F(i + 1, j, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j, k + 1) Then
                            Qmax = F(i + 1, j, k + 1)
                        End If

                        If F(i, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i, j + 1, k + 1) Then
                            Qmax = F(i, j + 1, k + 1)
                        End If

                        If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k + 1) Then
                            Qmax = F(i + 1, j + 1, k + 1)
                        End If

                    Else

                        ' Nodes on the last plane of any axis have no cell of their own but still
                        ' own edges along the other axes. For example, node (Nx, j, k) owns the y-
                        ' and z-edges at x = X(Nx). Setting both bounds to e lets the next test
                        ' pass, so those edges are still checked one by one.
                        Qmin = e
                        Qmax = e

                    End If


                    ' The cell-wide bound is only a quick filter. Each edge is checked on its own
                    ' below, so a cell that brackets e may still yield no point on a given edge.
                    If Qmin <= e And e <= Qmax Then

                        ' The x-edge exists for every node off the last x plane. This includes
                        ' nodes on the last y or z plane, which reach this point because their
                        ' range was forced to e.
                        If i < Nx Then

                            ' An edge with 9.0E+150 at either end gets no point.
                            If F(i, j, k) <> 9.0E+150 And F(i + 1, j, k) <> 9.0E+150 Then
                                ' F1 and F2 start as the raw end values. The next two tests alter
                                ' only an end that is exactly equal to e.
                                F1 = F(i, j, k)
                                F2 = F(i + 1, j, k)

                                ' An end value equal to e is raised by a small fraction of the
                                ' data range Fmax - Fmin. When the raise changes the stored
                                ' Double, that end counts as above e. The edge then takes a point
                                ' only if its other end lies below e, so a level that meets a node
                                ' exactly is not placed on every edge through that node.
                                If F(i, j, k) = e Then
                                    ' For example, Fmax = 100 and Fmin = 0 give a raise of 100 *
                                    ' 0.0000000001 = 0.00000001. An end equal to e = 20 is then
                                    ' treated as 20.00000001, which lies above e.
                                    F1 = F(i, j, k) + (Fmax - Fmin) * 0.0000000001
                                End If

                                If F(i + 1, j, k) = e Then
                                    ' Each end is raised on its own test, so when both ends equal
                                    ' e both get the same raise. When the raise changes both
                                    ' values, neither end lies at or below e and the edge gets no
                                    ' point.
                                    F2 = F(i + 1, j, k) + (Fmax - Fmin) * 0.0000000001
                                End If

                                ' Either direction of crossing is accepted, whether the value
                                ' rises or falls along the edge.
                                If (F1 <= e And e <= F2) Or (e <= F1 And F2 <= e) Then

                                    ' n rises only when a point is written. The point indices
                                    ' therefore run from 0 to the final n with no gaps.
                                    n = n + 1
                                    ' Linear interpolation between the edge ends, written from the
                                    ' X(i + 1) end. Example: X(i) = 0, X(i + 1) = 10, F1 = 2, F2 =
                                    ' 6 and e = 3 give 10 / 4 * (3 - 6) + 10 = 2.5. That is a
                                    ' quarter of the way along, since (3 - 2) / (6 - 2) = 0.25.
                                    PX(n) = (X(i + 1) - X(i)) / (F2 - F1) * (e - F2) + X(i + 1)
                                    ' When the two ends differ, the bracket test keeps the
                                    ' interpolated x between X(i) and X(i + 1). The y and z values
                                    ' are copied as they are, so they match the grid exactly.
                                    PY(n) = Y(j)
                                    PZ(n) = Z(k)
                                    ' Each edge's point is stored once, under the node at its low
                                    ' end. Every cell touching that edge reads the same index, so
                                    ' neighbouring cells' triangles share vertices.
                                    LxNo(i, j, k) = n

                                End If

                            End If

                        End If


                        ' The y-edge from (i, j, k) to (i, j + 1, k) follows the same rules as the
                        ' x-edge and exists only while j < Ny.
                        If j < Ny Then

                            If F(i, j, k) <> 9.0E+150 And F(i, j + 1, k) <> 9.0E+150 Then
                                F1 = F(i, j, k)
                                F2 = F(i, j + 1, k)

                                If F(i, j, k) = e Then
                                    F1 = F(i, j, k) + (Fmax - Fmin) * 0.0000000001
                                End If

                                If F(i, j + 1, k) = e Then
                                    F2 = F(i, j + 1, k) + (Fmax - Fmin) * 0.0000000001
                                End If

                                ' Both rising and falling edges are accepted. For example, ends F1
                                ' = 8 and F2 = 4 with e = 5 fail the first clause and pass the
                                ' second, since 5 <= 8 and 4 <= 5.
                                If (F1 <= e And e <= F2) Or (e <= F1 And F2 <= e) Then

                                    n = n + 1
                                    PX(n) = X(i)
                                    ' Same interpolation along y. The point keeps X(i) and Z(k)
                                    ' exactly, which the face test in the ordering step relies on.
                                    PY(n) = (Y(j + 1) - Y(j)) / (F2 - F1) * (e - F2) + Y(j + 1)
                                    PZ(n) = Z(k)
                                    ' The y-edge point is stored under the same node as the x-edge
                                    ' point, but in the LyNo table. A single node can therefore
                                    ' own up to three points at once, one per axis.
                                    LyNo(i, j, k) = n
                                End If

                            End If

                        End If

                        ' The z-edge from (i, j, k) to (i, j, k + 1) exists only while k < Nz.
                        If k < Nz Then

                            ' A no-data value at either end of the z-edge leaves LzNo at -1 for
                            ' this node.
                            If F(i, j, k) <> 9.0E+150 And F(i, j, k + 1) <> 9.0E+150 Then
                                F1 = F(i, j, k)
                                F2 = F(i, j, k + 1)

                                If F(i, j, k) = e Then
                                    F1 = F(i, j, k) + (Fmax - Fmin) * 0.0000000001
                                End If

                                If F(i, j, k + 1) = e Then
                                    F2 = F(i, j, k + 1) + (Fmax - Fmin) * 0.0000000001
                                End If

                                If (F1 <= e And e <= F2) Or (e <= F1 And F2 < e) Then

                                    n = n + 1
                                    PX(n) = X(i)
                                    ' For example, ends 2 at Z(k) = 0 and 6 at Z(k + 1) = 4 with e
                                    ' = 3 give PZ = 4 / 4 * (3 - 6) + 4 = 1. That is a quarter of
                                    ' the way up the edge, matching (3 - 2) / (6 - 2) = 0.25.
                                    PY(n) = Y(j)
                                    ' Same interpolation along z. The point keeps X(i) and Y(j)
                                    ' exactly.
                                    PZ(n) = (Z(k + 1) - Z(k)) / (F2 - F1) * (e - F2) + Z(k + 1)
                                    LzNo(i, j, k) = n
                                End If

                            End If

                        End If

                    End If


                Next k


            Next j

            ' (i / Nx) * 100 is a Double, e.g. i = 10 of Nx = 40 gives 25, and it is converted to
            ' Integer for Value. ProgressBar.Value throws when set outside Minimum to Maximum, so
            ' the bar's range must cover 0 to 100.
            Form2.ProgressBar1.Value = (i / Nx) * 100

        Next i
        ' Nmax has to be taken here, because n is reused below as a vote counter and swap index
        ' and the point count would otherwise be lost. It is -1 when no edge crosses the level.
        Nmax = n


        ' Triangle rows start at 1, so deltaMax(cv) = ii - 1 below is the number of triangles
        ' written.
        ii = 1

        ' Once tp is True, the cell regathers its point list from the unclaimed edges before the
        ' fan runs. tp is set by the corner cuts and by the PPN = 8 case.
        Dim tp As Boolean

        ' Each cell is addressed by its lowest node (i, j, k). Its twelve edges are read from
        ' LxNo, LyNo and LzNo at that node and at the neighbouring nodes one step up in the other
        ' two axes.
        For i = 1 To Nx - 1
            ' Cells stop one short of Nx, Ny and Nz on each axis, because each cell also reads the
            ' nodes one step up on every axis.
            For j = 1 To Ny - 1
                For k = 1 To Nz - 1

                    If DEMCk.Checked = True Then
                        ' Exit For ends the whole k loop, not just this cell. Once a cell's top,
                        ' Z(k + 1), lies above the terrain height F2D at any of the cell's four
                        ' columns, no later k in this (i, j) column is triangulated. The crossing
                        ' points themselves were already placed in the first pass.
                        If Z(k + 1) > F2D(i, j) Or Z(k + 1) > F2D(i + 1, j) Or Z(k + 1) > F2D(i, j + 1) Or Z(k + 1) > F2D(i + 1, j + 1) Then
                            Exit For
                        End If
                    End If

                    ' Chok(9) to Chok(20) stand for the twelve cell edges. True means the edge's
                    ' point is already used by an explicit triangle and stays out of the fan. 9 to
                    ' 12 are the x-edges at (j, k), (j, k + 1), (j + 1, k) and (j + 1, k + 1). 13
                    ' to 16 are the y-edges at (i, k), (i, k + 1), (i + 1, k) and (i + 1, k + 1).
                    ' 17 to 20 are the z-edges at (i, j), (i, j + 1), (i + 1, j) and (i + 1, j +
                    ' 1).
                    For m = 1 To 20
                        ' Slots 1 to 8 are cleared as well, although no edge maps to them.
                        Chok(m) = False
                    Next

                    ' tp1 to tp6 count the cell's points per face: tp1 the bottom at Z(k), tp2 the
                    ' top at Z(k + 1), tp3 x = X(i), tp4 x = X(i + 1), tp5 y = Y(j) and tp6 y =
                    ' Y(j + 1). Each edge lies on two faces, so it adds to two counters. A face
                    ' holds at most four points.
                    tp = False
                    tp1 = 0
                    tp2 = 0
                    tp3 = 0
                    tp4 = 0
                    tp5 = 0
                    tp6 = 0

                    ' PPN counts the points gathered for this cell. At this stage no edge is
                    ' claimed yet, so PPN equals the number of crossed edges, from 0 to 12.
                    PPN = 0

                    ' Gathers the cell's points in a fixed edge order: x-edges, then y-edges, then
                    ' z-edges. Pn holds point indices, Pi, Pj and Pk the owning node, and A the
                    ' axis as 1, 2 or 3. Slots run from 1 to PPN, which is at most 12. The Chok
                    ' test always passes here because every flag was just cleared; it matters in
                    ' the rebuild further down.
                    If LxNo(i, j, k) > -1 And Chok(9) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        A(PPN) = 1
                        tp1 = tp1 + 1
                        tp5 = tp5 + 1
                    End If

                    If LxNo(i, j, k + 1) > -1 And Chok(10) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        A(PPN) = 1
                        tp2 = tp2 + 1
                        tp5 = tp5 + 1
                    End If

                    If LxNo(i, j + 1, k) > -1 And Chok(11) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        A(PPN) = 1
                        tp1 = tp1 + 1
                        tp6 = tp6 + 1
                    End If

                    If LxNo(i, j + 1, k + 1) > -1 And Chok(12) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j + 1, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k + 1
                        A(PPN) = 1
                        tp2 = tp2 + 1
                        tp6 = tp6 + 1
                    End If


                    ' The y-edges, 13 to 16, fill the next free slots. Where a y-edge point lands
                    ' therefore depends on how many x-edges were crossed before it.
                    If LyNo(i, j, k) > -1 And Chok(13) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        A(PPN) = 2
                        tp1 = tp1 + 1
                        tp3 = tp3 + 1
                    End If

                    If LyNo(i, j, k + 1) > -1 And Chok(14) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        A(PPN) = 2
                        tp2 = tp2 + 1
                        tp3 = tp3 + 1
                    End If

                    If LyNo(i + 1, j, k) > -1 And Chok(15) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                        A(PPN) = 2
                        tp1 = tp1 + 1
                        tp4 = tp4 + 1
                    End If

                    If LyNo(i + 1, j, k + 1) > -1 And Chok(16) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i + 1, j, k + 1)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        A(PPN) = 2
                        tp2 = tp2 + 1
                        tp4 = tp4 + 1
                    End If


                    ' The z-edges, 17 to 20, come last. When all twelve edges are crossed, they
                    ' occupy slots 9 to 12.
                    If LzNo(i, j, k) > -1 And Chok(17) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        A(PPN) = 3
                        tp3 = tp3 + 1
                        tp5 = tp5 + 1
                    End If

                    If LzNo(i, j + 1, k) > -1 And Chok(18) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        A(PPN) = 3
                        tp3 = tp3 + 1
                        tp6 = tp6 + 1
                    End If

                    If LzNo(i + 1, j, k) > -1 And Chok(19) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                        A(PPN) = 3
                        tp4 = tp4 + 1
                        tp5 = tp5 + 1
                    End If

                    If LzNo(i + 1, j + 1, k) > -1 And Chok(20) = False Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i + 1, j + 1, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        A(PPN) = 3
                        tp4 = tp4 + 1
                        tp6 = tp6 + 1
                    End If


                    ' Three points make a single triangle, written straight away.
                    If PPN = 3 Then
                        Delta(ii, 1) = Pn(1)
                        Delta(ii, 2) = Pn(2)
                        Delta(ii, 3) = Pn(3)
                        ii = ii + 1
                        ' Zeroing PPN stops the ordering and fan loops below from running. Without
                        ' this, the same three points would be written as a second triangle.
                        PPN = 0

                    Else

                        ' All twelve edges are crossed, and the cell is cut into corner triangles.
                        ' Each takes the three points on the edges that meet at one cell corner.
                        ' Corners are tried in opposite pairs. A corner is cut when its points lie
                        ' nearer to each other than to the points on the far side of each face.
                        ' The first pass demands that all three faces agree, the next two, the
                        ' last one.
                        If PPN = 12 Then

                            ' PPN = 12 means every one of the twelve edge indices is valid. Each
                            ' vote below can therefore read PX, PY and PZ without meeting a -1
                            ' index.
                            tp = False

                            m = 0
                            ' n held the last point index during the first pass, but that value is
                            ' already saved in Nmax. Here n counts the votes of the corner
                            ' opposite (i, j, k).
                            n = 0

                            ' Each vote compares two distances on one face. Here, on the bottom
                            ' face, it asks whether the x-edge point at (j, k) is nearer the
                            ' y-edge point at i than the one at i + 1. The coordinate left out is
                            ' the same for both points, so the 2D distance equals the true one. A
                            ' tie counts as a vote.
                            If (((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face x = X(i). It asks whether the bottom y-edge
                            ' point lies nearer the z-edge point at j than the one at j + 1. All
                            ' three points share x = X(i).
                            If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face y = Y(j). It compares the bottom x-edge
                            ' point with the z-edge points at i and i + 1, all of which share y =
                            ' Y(j).
                            If (((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' n collects the same three votes for the opposite corner (i + 1, j +
                            ' 1, k + 1), edges 12, 16 and 20.
                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' For the far corner, this vote is on the face x = X(i + 1). It
                            ' compares the top y-edge point there with the z-edge points at j + 1
                            ' and j.
                            If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face y = Y(j + 1). It compares the top x-edge
                            ' point there with the z-edge points at i + 1 and i.
                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' All three faces agree, so corner (i, j, k) is cut. This pair of
                            ' corners shares no edge, so both can be cut without consulting Chok.
                            If m = 3 Then
                                ' The triangle's vertices are the corner's x-, y- and z-edge
                                ' points, in that order. Each edge is flagged as it is used. If
                                ' both corners of the pair score 3, both are cut.
                                Delta(ii, 1) = LxNo(i, j, k)
                                Chok(9) = True
                                Delta(ii, 2) = LyNo(i, j, k)
                                Chok(13) = True
                                Delta(ii, 3) = LzNo(i, j, k)
                                Chok(17) = True
                                ii = ii + 1
                                tp = True
                            End If

                            If n = 3 Then
                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                Chok(12) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                Chok(16) = True
                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                Chok(20) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' Next opposite pair: corner (i, j, k + 1) with edges 10, 14, 17,
                            ' against corner (i + 1, j + 1, k) with edges 11, 15, 20. From here on
                            ' a corner is cut only if none of its edges is claimed, because
                            ' corners next to each other share an edge.
                            m = 0
                            n = 0

                            ' This vote is on the top face. It compares the x-edge point at (j, k
                            ' + 1) with the y-edge points at i and i + 1.
                            If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face x = X(i). It compares the top y-edge point
                            ' with the z-edge points at j and j + 1. The z-edges span the full
                            ' height of the cell, so they serve top corners as well as bottom
                            ' ones.
                            If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face y = Y(j). It compares the top x-edge point
                            ' with the z-edge points at i and i + 1.
                            If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' For the opposite corner, this vote is on the bottom face. It
                            ' compares the x-edge point at (j + 1, k) with the y-edge points at i
                            ' + 1 and i.
                            If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face x = X(i + 1). It compares the bottom y-edge
                            ' point there with the z-edge points at j + 1 and j.
                            If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face y = Y(j + 1). It compares the bottom x-edge
                            ' point there with the z-edge points at i + 1 and i.
                            If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            'Z
                            If m = 3 And Chok(17) = False And Chok(10) = False And Chok(14) = False Then
                                ' Corner (i, j, k + 1) shares edge 17 with corner (i, j, k). If
                                ' that corner was cut in the first test, this one is blocked even
                                ' with three votes.
                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                Chok(10) = True
                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                Chok(14) = True
                                Delta(ii, 3) = LzNo(i, j, k)
                                Chok(17) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' Corner (i + 1, j + 1, k) shares edge 20 with the far corner (i + 1,
                            ' j + 1, k + 1). If that corner was cut, this one is blocked.
                            If n = 3 And Chok(20) = False And Chok(11) = False And Chok(15) = False Then
                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                Chok(11) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                Chok(15) = True
                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                Chok(20) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' Pair corner (i, j + 1, k), edges 11, 13, 18, with corner (i + 1, j,
                            ' k + 1), edges 10, 16, 19.
                            m = 0
                            n = 0

                            ' This vote is on the bottom face. It compares the x-edge point at (j
                            ' + 1, k) with the y-edge points at i and i + 1.
                            If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face x = X(i). It compares the bottom y-edge
                            ' point with the z-edge points at j + 1 and j.
                            If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face y = Y(j + 1). It compares the bottom x-edge
                            ' point there with the z-edge points at i and i + 1.
                            If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face x = X(i + 1). It compares the top y-edge
                            ' point there with the z-edge points at j and j + 1.
                            If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face y = Y(j). It compares the top x-edge point
                            ' with the z-edge points at i + 1 and i.
                            If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            'Y
                            If m = 3 And Chok(11) = False And Chok(13) = False And Chok(18) = False Then
                                ' Corner (i, j + 1, k) shares edge 13 with (i, j, k) and edge 11
                                ' with (i + 1, j + 1, k). A cut of either earlier corner blocks
                                ' it.
                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                Chok(11) = True
                                Delta(ii, 2) = LyNo(i, j, k)
                                Chok(13) = True
                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                Chok(18) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' Corner (i + 1, j, k + 1) shares edge 10 with (i, j, k + 1) and edge
                            ' 16 with the far corner. It also shares edge 19 with (i + 1, j, k),
                            ' which is tested after it.
                            If n = 3 And Chok(10) = False And Chok(16) = False And Chok(19) = False Then
                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                Chok(10) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                Chok(16) = True
                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                Chok(19) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' Last pair: corner (i, j + 1, k + 1), edges 12, 14, 18, and corner (i
                            ' + 1, j, k), edges 9, 15, 19.
                            m = 0
                            n = 0

                            ' This vote is on the top face. It compares the x-edge point at (j +
                            ' 1, k + 1) with the y-edge points at i and i + 1.
                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face x = X(i). It compares the top y-edge point
                            ' with the z-edge points at j + 1 and j.
                            If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' This vote is on the face y = Y(j + 1). It compares the top x-edge
                            ' point there with the z-edge points at i and i + 1.
                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                m = m + 1
                            End If

                            ' For corner (i + 1, j, k), this vote is on the bottom face. It
                            ' compares the x-edge point at (j, k) with the y-edge points at i + 1
                            ' and i.
                            If (((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face x = X(i + 1). It compares the bottom y-edge
                            ' point there with the z-edge points at j and j + 1.
                            If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            ' This vote is on the face y = Y(j). It compares the bottom x-edge
                            ' point with the z-edge points at i + 1 and i.
                            If (((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                n = n + 1
                            End If

                            'X
                            If m = 3 And Chok(12) = False And Chok(14) = False And Chok(18) = False Then
                                ' Corner (i, j + 1, k + 1) shares edge 12 with the far corner,
                                ' edge 14 with (i, j, k + 1) and edge 18 with (i, j + 1, k).
                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                Chok(12) = True
                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                Chok(14) = True
                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                Chok(18) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' Corner (i + 1, j, k) shares edge 9 with (i, j, k), edge 15 with (i +
                            ' 1, j + 1, k) and edge 19 with (i + 1, j, k + 1).
                            If n = 3 And Chok(9) = False And Chok(15) = False And Chok(19) = False Then
                                Delta(ii, 1) = LxNo(i, j, k)
                                Chok(9) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                Chok(15) = True
                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                Chok(19) = True
                                ii = ii + 1
                                tp = True
                            End If

                            ' If any corner was cut on full agreement, the weaker passes are
                            ' skipped and only the fill at Lab1 runs.
                            If tp = True Then
                            Else
                                '2
                                m = 0
                                ' This pass runs only when the full-agreement pass cut nothing.
                                ' Every Chok flag is therefore still clear, and no corner scored
                                ' three. The votes are recomputed from unchanged points, so a
                                ' score of exactly 2 below means two or more.
                                n = 0

                                If (((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                ' These three votes repeat the first pass's votes for the far
                                ' corner. The points have not moved, so each vote comes out the
                                ' same.
                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                ' Two of three faces agree. Corner (i, j, k) and its opposite come
                                ' first in this pass, so they again need no Chok check.
                                If m = 2 Then
                                    Delta(ii, 1) = LxNo(i, j, k)
                                    Chok(9) = True
                                    Delta(ii, 2) = LyNo(i, j, k)
                                    Chok(13) = True
                                    Delta(ii, 3) = LzNo(i, j, k)
                                    Chok(17) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 2 Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                    Chok(12) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                    Chok(16) = True
                                    Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                    Chok(20) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                ' The remaining pairs repeat the first pass's order but accept two
                                ' votes. A cut made earlier in this pass can still block a
                                ' neighbouring corner through a shared edge.
                                m = 0
                                n = 0

                                If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                'Z
                                If m = 2 And Chok(17) = False And Chok(10) = False And Chok(14) = False Then
                                    Delta(ii, 1) = LxNo(i, j, k + 1)
                                    Chok(10) = True
                                    Delta(ii, 2) = LyNo(i, j, k + 1)
                                    Chok(14) = True
                                    Delta(ii, 3) = LzNo(i, j, k)
                                    Chok(17) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 2 And Chok(20) = False And Chok(11) = False And Chok(15) = False Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k)
                                    Chok(11) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k)
                                    Chok(15) = True
                                    Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                    Chok(20) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                m = 0
                                n = 0

                                If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                'Y
                                If m = 2 And Chok(11) = False And Chok(13) = False And Chok(18) = False Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k)
                                    Chok(11) = True
                                    Delta(ii, 2) = LyNo(i, j, k)
                                    Chok(13) = True
                                    Delta(ii, 3) = LzNo(i, j + 1, k)
                                    Chok(18) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 2 And Chok(10) = False And Chok(16) = False And Chok(19) = False Then
                                    Delta(ii, 1) = LxNo(i, j, k + 1)
                                    Chok(10) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                    Chok(16) = True
                                    Delta(ii, 3) = LzNo(i + 1, j, k)
                                    Chok(19) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                m = 0
                                n = 0

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                'X
                                If m = 2 And Chok(12) = False And Chok(14) = False And Chok(18) = False Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                    Chok(12) = True
                                    Delta(ii, 2) = LyNo(i, j, k + 1)
                                    Chok(14) = True
                                    Delta(ii, 3) = LzNo(i, j + 1, k)
                                    Chok(18) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 2 And Chok(9) = False And Chok(15) = False And Chok(19) = False Then
                                    Delta(ii, 1) = LxNo(i, j, k)
                                    Chok(9) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k)
                                    Chok(15) = True
                                    Delta(ii, 3) = LzNo(i + 1, j, k)
                                    Chok(19) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                ' A corner cut on two votes ends the search. The single-vote pass
                                ' runs only when no corner has been cut yet.
                                If tp = True Then
                                    GoTo Lab1
                                End If

                                ' 1
                                m = 0
                                ' To reach here, no corner scored two or more in either earlier
                                ' pass. Each m and n below is therefore 0 or 1, and m = 1 means at
                                ' least one face agreed.
                                n = 0

                                If (((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                ' Last pass: one vote is enough, under the same Chok rules as
                                ' before.
                                If m = 1 Then
                                    Delta(ii, 1) = LxNo(i, j, k)
                                    Chok(9) = True
                                    Delta(ii, 2) = LyNo(i, j, k)
                                    Chok(13) = True
                                    Delta(ii, 3) = LzNo(i, j, k)
                                    Chok(17) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 1 Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                    Chok(12) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                    Chok(16) = True
                                    Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                    Chok(20) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                ' Here the second pair is scored again for the single-vote test.
                                ' Corners cut just above can already block these through edges 17
                                ' and 20.
                                m = 0
                                n = 0

                                If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                'Z
                                If m = 1 And Chok(17) = False And Chok(10) = False And Chok(14) = False Then
                                    Delta(ii, 1) = LxNo(i, j, k + 1)
                                    Chok(10) = True
                                    Delta(ii, 2) = LyNo(i, j, k + 1)
                                    Chok(14) = True
                                    Delta(ii, 3) = LzNo(i, j, k)
                                    Chok(17) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 1 And Chok(20) = False And Chok(11) = False And Chok(15) = False Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k)
                                    Chok(11) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k)
                                    Chok(15) = True
                                    Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                    Chok(20) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                ' Here the third pair is scored again. Flags set by the earlier
                                ' single-vote cuts still apply.
                                m = 0
                                n = 0

                                If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                'Y
                                If m = 1 And Chok(11) = False And Chok(13) = False And Chok(18) = False Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k)
                                    Chok(11) = True
                                    Delta(ii, 2) = LyNo(i, j, k)
                                    Chok(13) = True
                                    Delta(ii, 3) = LzNo(i, j + 1, k)
                                    Chok(18) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 1 And Chok(10) = False And Chok(16) = False And Chok(19) = False Then
                                    Delta(ii, 1) = LxNo(i, j, k + 1)
                                    Chok(10) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                    Chok(16) = True
                                    Delta(ii, 3) = LzNo(i + 1, j, k)
                                    Chok(19) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                ' Here the last pair is scored again, and it is blocked by any
                                ' earlier cut that used edge 12, 14, 18, 9, 15 or 19.
                                m = 0
                                n = 0

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    m = m + 1
                                End If

                                If (((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                If (((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                    n = n + 1
                                End If

                                'X
                                If m = 1 And Chok(12) = False And Chok(14) = False And Chok(18) = False Then
                                    Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                    Chok(12) = True
                                    Delta(ii, 2) = LyNo(i, j, k + 1)
                                    Chok(14) = True
                                    Delta(ii, 3) = LzNo(i, j + 1, k)
                                    Chok(18) = True
                                    ii = ii + 1
                                    tp = True
                                End If

                                If n = 1 And Chok(9) = False And Chok(15) = False And Chok(19) = False Then
                                    Delta(ii, 1) = LxNo(i, j, k)
                                    Chok(9) = True
                                    Delta(ii, 2) = LyNo(i + 1, j, k)
                                    Chok(15) = True
                                    Delta(ii, 3) = LzNo(i + 1, j, k)
                                    Chok(19) = True
                                    ii = ii + 1
                                    tp = True
                                End If
                            End If

' Every PPN = 12 path reaches this fill. Any corner whose three edges are all still unclaimed
' becomes a triangle, tried in a fixed order. Neighbouring corners share an edge, so an earlier
' corner blocks its neighbours. With all twelve edges free, the order takes (i, j, k), (i, j + 1,
' k + 1), (i + 1, j, k + 1) and (i + 1, j + 1, k), which together use all twelve points.
Lab1:
                            ' If an earlier pass cut corner (i, j, k), its edges 9, 13 and 17 are
                            ' flagged, so this test fails and the corner is not written twice.
                            If Chok(9) = False And Chok(13) = False And Chok(17) = False Then
                                Delta(ii, 1) = LxNo(i, j, k)
                                Chok(9) = True
                                Delta(ii, 2) = LyNo(i, j, k)
                                Chok(13) = True
                                Delta(ii, 3) = LzNo(i, j, k)
                                Chok(17) = True
                                ii = ii + 1
                            End If

                            ' Corner (i, j, k + 1) uses edges 10, 14 and 17. It is blocked
                            ' whenever (i, j, k) was cut or was just filled, since both use edge
                            ' 17.
                            If Chok(10) = False And Chok(14) = False And Chok(17) = False Then
                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                Chok(10) = True
                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                Chok(14) = True
                                Delta(ii, 3) = LzNo(i, j, k)
                                Chok(17) = True
                                ii = ii + 1
                            End If

                            ' Corner (i, j + 1, k) uses edges 11, 13 and 18. A cut or fill of (i,
                            ' j, k) blocks it through edge 13.
                            If Chok(11) = False And Chok(13) = False And Chok(18) = False Then
                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                Chok(11) = True
                                Delta(ii, 2) = LyNo(i, j, k)
                                Chok(13) = True
                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                Chok(18) = True
                                ii = ii + 1
                            End If

                            ' Corner (i, j + 1, k + 1) uses edges 12, 14 and 18.
                            If Chok(12) = False And Chok(14) = False And Chok(18) = False Then
                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                Chok(12) = True
                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                Chok(14) = True
                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                Chok(18) = True
                                ii = ii + 1
                            End If

                            ' Corner (i + 1, j, k) uses edges 9, 15 and 19. A cut or fill of (i,
                            ' j, k) blocks it through edge 9.
                            If Chok(9) = False And Chok(15) = False And Chok(19) = False Then
                                Delta(ii, 1) = LxNo(i, j, k)
                                Chok(9) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                Chok(15) = True
                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                Chok(19) = True
                                ii = ii + 1
                            End If

                            ' Corner (i + 1, j, k + 1) uses edges 10, 16 and 19.
                            If Chok(10) = False And Chok(16) = False And Chok(19) = False Then
                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                Chok(10) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                Chok(16) = True
                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                Chok(19) = True
                                ii = ii + 1
                            End If

                            ' Corner (i + 1, j + 1, k) uses edges 11, 15 and 20.
                            If Chok(11) = False And Chok(15) = False And Chok(20) = False Then
                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                Chok(11) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                Chok(15) = True
                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                Chok(20) = True
                                ii = ii + 1
                            End If

                            ' Here is a trace of the fill. If the votes cut (i, j, k) and the far
                            ' corner, edges 9, 13, 17, 12, 16 and 20 are taken, so each of the
                            ' eight fill tests fails. The six free edges, 10, 11, 14, 15, 18 and
                            ' 19, then reach the fan as six points and give four triangles.
                            If Chok(12) = False And Chok(16) = False And Chok(20) = False Then
                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                Chok(12) = True
                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                Chok(16) = True
                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                Chok(20) = True
                                ii = ii + 1
                            End If

                        Else

                            ' Four to nine points. PPN of 10 or 11 takes neither branch and goes
                            ' straight to the fan, as does PPN below 3.
                            If 3 < PPN And PPN <= 9 Then

                                ' These locals shadow the fields of the same name, so Me. is
                                ' needed to read the fields. They are re-seeded for every cell
                                ' that reaches this branch and are shrunk only by the PPN = 8
                                ' corner tests below.
                                Dx = Me.Dx
                                Dy = Me.Dy
                                Dz = Me.Dz

                                ' The eight corner blocks below run in a fixed order: (i, j, k),
                                ' (i, j, k + 1), (i, j + 1, k), (i, j + 1, k + 1), (i + 1, j, k),
                                ' (i + 1, j, k + 1), (i + 1, j + 1, k), then (i + 1, j + 1, k +
                                ' 1). tp turns True on the first cut, or for PPN = 8 on the first
                                ' winning corner.
                                tp = False

                                ' Corner (i, j, k), edges 9, 13 and 17, is handled only when all
                                ' three of its edges are crossed. PPN = 9 weighs the corner
                                ' against its neighbours, PPN = 8 runs the closest-corner contest,
                                ' and PPN 4 to 7 cuts the corner outright.
                                If LxNo(i, j, k) > -1 And LyNo(i, j, k) > -1 And LzNo(i, j, k) > -1 Then

                                    ' With exactly nine points, the three uncrossed edges can
                                    ' match the edge set of at most one corner. At most one of the
                                    ' eight blocks therefore finds its opposite corner uncrossed
                                    ' and acts. Every edge its votes and triangles read is then
                                    ' among the nine crossed edges.
                                    If PPN = 9 Then

                                        ' Only when the opposite corner (i + 1, j + 1, k + 1) has
                                        ' none of its edges crossed. Otherwise nothing is cut at
                                        ' this corner for PPN = 9.
                                        If LxNo(i, j + 1, k + 1) = -1 And LyNo(i + 1, j, k + 1) = -1 And LzNo(i + 1, j + 1, k) = -1 Then

                                            m = 0

                                            ' These are the same three face votes used for this
                                            ' corner in the twelve-point case.
                                            If (((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            ' Two or more votes cut this corner. Fewer votes cut
                                            ' the two neighbouring corners (i, j, k + 1) and (i +
                                            ' 1, j, k) instead, each using one of this corner's
                                            ' edges plus two of its own.
                                            If m >= 2 Then

                                                ' Here the crossed edges are 9, 10, 11, 13, 14, 15,
                                                ' 17, 18 and 19. Cutting this corner alone leaves
                                                ' 10, 11, 14, 15, 18 and 19 for the fan, which gives
                                                ' four triangles.
                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1
                                                tp = True

                                            Else

                                                ' The fallback claims edges 10, 14, 17, 9, 15 and 19
                                                ' in two triangles. That leaves 11, 13 and 18, which
                                                ' the fan turns into one triangle.
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                ii = ii + 1
                                                tp = True

                                            End If

                                        End If

                                    Else

                                        If PPN = 8 Then

                                            ' For PPN = 8, m is a score from 0 to 3 for each
                                            ' corner, and it is reset before each corner is
                                            ' scored.
                                            m = 0

                                            ' For PPN = 8 a corner scores by how close its three
                                            ' points sit to the corner node, measured against the
                                            ' running bounds Dx, Dy and Dz. The comparison is
                                            ' strict, so a tie does not score.
                                            If Math.Abs(PX(LxNo(i, j, k)) - X(i)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i, j, k)) - Y(j)) < Dy Then
                                                m = m + 1
                                            End If

                                            ' Each offset is measured from node (i, j, k) along
                                            ' the point's own edge.
                                            If Math.Abs(PZ(LzNo(i, j, k)) - Z(k)) < Dz Then
                                                m = m + 1
                                            End If

                                            ' In the PPN = 8 case ii is not advanced here. Each
                                            ' corner that wins writes over the same Delta row, and
                                            ' the row is committed once at the PPN = 8 check
                                            ' further down. So at most one corner triangle
                                            ' survives: the last corner in the fixed order to
                                            ' score two or more.
                                            If m >= 2 Then

                                                ' The bounds shrink to this corner's own offsets, so
                                                ' a later corner must be closer on at least two axes
                                                ' to replace it. Example: starting bounds 1, 1, 1
                                                ' and offsets 0.2, 0.3, 0.9 here leave bounds of
                                                ' 0.2, 0.3, 0.9. A later corner with offsets 0.1,
                                                ' 0.5, 0.4 still scores two, on x and z, and takes
                                                ' the row.
                                                Dx = Math.Abs(PX(LxNo(i, j, k)) - X(i))
                                                Dy = Math.Abs(PY(LyNo(i, j, k)) - Y(j))
                                                Dz = Math.Abs(PZ(LzNo(i, j, k)) - Z(k))

                                                ' Claims from a corner that has just been replaced
                                                ' are dropped, so its edges return to the fan. Only
                                                ' the current winner's three edges stay claimed.
                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next

                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                tp = True
                                            End If
                                        Else

                                            ' Four to seven points: the corner is cut with no
                                            ' distance test.
                                            Delta(ii, 1) = LxNo(i, j, k)
                                            ' For four to seven points, every corner whose three
                                            ' edges are crossed is cut in turn, with no Chok
                                            ' check. Two neighbouring corners can therefore both
                                            ' use the edge they share.
                                            Chok(9) = True
                                            Delta(ii, 2) = LyNo(i, j, k)
                                            Chok(13) = True
                                            Delta(ii, 3) = LzNo(i, j, k)
                                            Chok(17) = True
                                            ii = ii + 1
                                            tp = True

                                        End If

                                    End If

                                End If

                                'Zの法線が重なる場合
                                If LxNo(i, j, k + 1) > -1 And LyNo(i, j, k + 1) > -1 And LzNo(i, j, k) > -1 Then

                                    ' Corner (i, j, k + 1), edges 10, 14 and 17. PPN = 9 needs the
                                    ' opposite corner (i + 1, j + 1, k) uncrossed, and the
                                    ' fallback pair is (i, j, k) and (i + 1, j, k + 1).
                                    If PPN = 9 Then

                                        ' This test makes 10, 11 and 20 the uncrossed edges...
                                        ' Correction: the uncrossed edges are 11, 15 and 20, so
                                        ' the crossed ones are 9, 10, 12, 13, 14, 16, 17, 18 and
                                        ' 19. The votes and both fallback triangles use only
                                        ' these.
                                        If LxNo(i, j + 1, k) = -1 And LyNo(i + 1, j, k) = -1 And LzNo(i + 1, j + 1, k) = -1 Then

                                            m = 0

                                            ' This vote is on the top face. It compares the x-edge
                                            ' point at (j, k + 1) with the y-edge points at i and
                                            ' i + 1, the same test as in the twelve-point case.
                                            If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 9, 12, 13, 16, 18
                                                ' and 19 for the fan, which gives four triangles.
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1
                                                tp = True
                                            Else

                                                ' The fallback claims edges 9, 13, 17, 10, 16 and
                                                ' 19. That leaves 12, 14 and 18, which the fan
                                                ' closes as one triangle.
                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                ii = ii + 1
                                                tp = True

                                            End If
                                        End If
                                    Else

                                        If PPN = 8 Then

                                            m = 0

                                            ' The offsets for this corner are taken from node (i,
                                            ' j, k + 1). Only the z-point is measured from a
                                            ' different plane than for corner (i, j, k).
                                            If Math.Abs(PX(LxNo(i, j, k + 1)) - X(i)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i, j, k + 1)) - Y(j)) < Dy Then
                                                m = m + 1
                                            End If

                                            ' Offsets are measured from this corner's own node, so
                                            ' the z-point is compared with Z(k + 1).
                                            If Math.Abs(PZ(LzNo(i, j, k)) - Z(k + 1)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j, k + 1)) - X(i))
                                                Dy = Math.Abs(PY(LyNo(i, j, k + 1)) - Y(j))
                                                Dz = Math.Abs(PZ(LzNo(i, j, k)) - Z(k + 1))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next

                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j, k + 1)
                                            Chok(10) = True
                                            Delta(ii, 2) = LyNo(i, j, k + 1)
                                            Chok(14) = True
                                            Delta(ii, 3) = LzNo(i, j, k)
                                            Chok(17) = True
                                            ii = ii + 1
                                            tp = True
                                        End If

                                    End If
                                End If


                                'Yの法線が重なる場合
                                If LxNo(i, j + 1, k) > -1 And LyNo(i, j, k) > -1 And LzNo(i, j + 1, k) > -1 Then

                                    ' Corner (i, j + 1, k), edges 11, 13 and 18. PPN = 9 needs the
                                    ' opposite corner (i + 1, j, k + 1) uncrossed, and the
                                    ' fallback pair is (i + 1, j + 1, k) and (i, j, k).
                                    If PPN = 9 Then

                                        ' Here the uncrossed edges are 10, 16 and 19, so the
                                        ' crossed ones are 9, 11, 12, 13, 14, 15, 17, 18 and 20.
                                        If LxNo(i, j, k + 1) = -1 And LyNo(i + 1, j, k + 1) = -1 And LzNo(i + 1, j, k) = -1 Then

                                            m = 0

                                            If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 9, 12, 14, 15, 17
                                                ' and 20 for the fan.
                                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                                Chok(11) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                                Chok(18) = True
                                                ii = ii + 1
                                                tp = True
                                            Else

                                                ' The fallback claims edges 11, 15, 20, 9, 13 and
                                                ' 17, which leaves 12, 14 and 18 for one fan
                                                ' triangle.
                                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                                Chok(11) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1
                                                tp = True
                                            End If
                                        End If
                                    Else

                                        If PPN = 8 Then

                                            m = 0

                                            ' The offsets for this corner are taken from node (i,
                                            ' j + 1, k), so the y-edge point is compared with Y(j
                                            ' + 1).
                                            If Math.Abs(PX(LxNo(i, j + 1, k)) - X(i)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i, j, k)) - Y(j + 1)) < Dy Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PZ(LzNo(i, j + 1, k)) - Z(k)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j + 1, k)) - X(i))
                                                Dy = Math.Abs(PY(LyNo(i, j, k)) - Y(j + 1))
                                                Dz = Math.Abs(PZ(LzNo(i, j + 1, k)) - Z(k))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next
                                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                                Chok(11) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                                Chok(18) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j + 1, k)
                                            Chok(11) = True
                                            Delta(ii, 2) = LyNo(i, j, k)
                                            Chok(13) = True
                                            Delta(ii, 3) = LzNo(i, j + 1, k)
                                            Chok(18) = True
                                            ii = ii + 1
                                            tp = True
                                        End If
                                    End If
                                End If


                                ' Corner (i, j + 1, k + 1), edges 12, 14 and 18. PPN = 9 needs the
                                ' opposite corner (i + 1, j, k) uncrossed, and the fallback pair
                                ' is (i, j, k + 1) and (i + 1, j + 1, k + 1).
                                If LxNo(i, j + 1, k + 1) > -1 And LyNo(i, j, k + 1) > -1 And LzNo(i, j + 1, k) > -1 Then

                                    If PPN = 9 Then

                                        ' Here the uncrossed edges are 9, 15 and 19, so the
                                        ' crossed ones are 10, 11, 12, 13, 14, 16, 17, 18 and 20.
                                        If LxNo(i, j, k) = -1 And LyNo(i + 1, j, k) = -1 And LzNo(i + 1, j, k) = -1 Then

                                            m = 0

                                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k + 1)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 10, 11, 13, 16,
                                                ' 17 and 20 for the fan.
                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                                Chok(18) = True
                                                ii = ii + 1
                                                tp = True
                                            Else

                                                ' The fallback claims edges 10, 14, 17, 12, 16 and
                                                ' 20, which leaves 11, 13 and 18 for one fan
                                                ' triangle.
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1
                                                tp = True
                                            End If

                                        End If
                                    Else
                                        If PPN = 8 Then

                                            m = 0

                                            ' The offsets for this corner are taken from node (i,
                                            ' j + 1, k + 1): X(i), Y(j + 1) and Z(k + 1).
                                            If Math.Abs(PX(LxNo(i, j + 1, k + 1)) - X(i)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i, j, k + 1)) - Y(j + 1)) < Dy Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PZ(LzNo(i, j + 1, k)) - Z(k + 1)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j + 1, k + 1)) - X(i))
                                                Dy = Math.Abs(PY(LyNo(i, j, k + 1)) - Y(j + 1))
                                                Dz = Math.Abs(PZ(LzNo(i, j + 1, k)) - Z(k + 1))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next

                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                                Chok(18) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                            Chok(12) = True
                                            Delta(ii, 2) = LyNo(i, j, k + 1)
                                            Chok(14) = True
                                            Delta(ii, 3) = LzNo(i, j + 1, k)
                                            Chok(18) = True
                                            ii = ii + 1
                                            tp = True
                                        End If
                                    End If
                                End If

                                'Xの法線が重なる場合
                                If LxNo(i, j, k) > -1 And LyNo(i + 1, j, k) > -1 And LzNo(i + 1, j, k) > -1 Then

                                    ' Corner (i + 1, j, k), edges 9, 15 and 19. PPN = 9 needs the
                                    ' opposite corner (i, j + 1, k + 1) uncrossed, and the
                                    ' fallback pair is (i, j, k) and (i + 1, j + 1, k).
                                    If PPN = 9 Then

                                        ' Here the uncrossed edges are 12, 14 and 18, so the
                                        ' crossed ones are 9, 10, 11, 13, 15, 16, 17, 19 and 20.
                                        If LxNo(i, j + 1, k + 1) = -1 And LyNo(i, j, k + 1) = -1 And LzNo(i, j + 1, k) = -1 Then

                                            m = 0

                                            If (((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 10, 11, 13, 16,
                                                ' 17 and 20 for the fan.
                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                ii = ii + 1

                                                tp = True

                                            Else

                                                ' The fallback claims edges 9, 13, 17, 11, 15 and
                                                ' 20, which leaves 10, 16 and 19 for one fan
                                                ' triangle.
                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i, j, k)
                                                Chok(13) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                                Chok(11) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1

                                                tp = True

                                            End If
                                        End If
                                    Else

                                        If PPN = 8 Then

                                            m = 0

                                            ' Offsets are taken from node (i + 1, j, k): X(i + 1),
                                            ' Y(j) and Z(k).
                                            If Math.Abs(PX(LxNo(i, j, k)) - X(i + 1)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i + 1, j, k)) - Y(j)) < Dy Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PZ(LzNo(i + 1, j, k)) - Z(k)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j, k)) - X(i + 1))
                                                Dy = Math.Abs(PY(LyNo(i + 1, j, k)) - Y(j))
                                                Dz = Math.Abs(PZ(LzNo(i + 1, j, k)) - Z(k))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next
                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j, k)
                                            Chok(9) = True
                                            Delta(ii, 2) = LyNo(i + 1, j, k)
                                            Chok(15) = True
                                            Delta(ii, 3) = LzNo(i + 1, j, k)
                                            Chok(19) = True
                                            ii = ii + 1
                                            tp = True
                                        End If
                                    End If
                                End If

                                ' Corner (i + 1, j, k + 1), edges 10, 16 and 19. PPN = 9 needs the
                                ' opposite corner (i, j + 1, k) uncrossed, and the fallback pair
                                ' is (i, j, k + 1) and (i + 1, j + 1, k + 1).
                                If LxNo(i, j, k + 1) > -1 And LyNo(i + 1, j, k + 1) > -1 And LzNo(i + 1, j, k) > -1 Then

                                    If PPN = 9 Then

                                        ' Here the uncrossed edges are 11, 13 and 18, so the
                                        ' crossed ones are 9, 10, 12, 14, 15, 16, 17, 19 and 20.
                                        If LxNo(i, j + 1, k) = -1 And LyNo(i, j, k) = -1 And LzNo(i, j + 1, k) = -1 Then

                                            m = 0

                                            If (((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            ' This vote is on the face x = X(i + 1). It compares
                                            ' the top y-edge point there with the z-edge points at
                                            ' j and j + 1.
                                            If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j, k + 1)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k + 1)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k + 1)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 9, 12, 14, 15, 17
                                                ' and 20 for the fan.
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                ii = ii + 1
                                                tp = True
                                            Else

                                                ' The fallback claims edges 10, 14, 17, 12, 16 and
                                                ' 20, which leaves 9, 15 and 19 for one fan
                                                ' triangle.
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j, k)
                                                Chok(17) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1
                                                tp = True
                                            End If
                                        End If
                                    Else

                                        If PPN = 8 Then

                                            m = 0

                                            ' The offsets for this corner are taken from node (i +
                                            ' 1, j, k + 1): X(i + 1), Y(j) and Z(k + 1).
                                            If Math.Abs(PX(LxNo(i, j, k + 1)) - X(i + 1)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i + 1, j, k + 1)) - Y(j)) < Dy Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PZ(LzNo(i + 1, j, k)) - Z(k + 1)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j, k + 1)) - X(i + 1))
                                                Dy = Math.Abs(PY(LyNo(i + 1, j, k + 1)) - Y(j))
                                                Dz = Math.Abs(PZ(LzNo(i + 1, j, k)) - Z(k + 1))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j, k + 1)
                                            Chok(10) = True
                                            Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                            Chok(16) = True
                                            Delta(ii, 3) = LzNo(i + 1, j, k)
                                            Chok(19) = True
                                            ii = ii + 1
                                            tp = True
                                        End If
                                    End If
                                End If

                                ' Corner (i + 1, j + 1, k), edges 11, 15 and 20. PPN = 9 needs the
                                ' opposite corner (i, j, k + 1) uncrossed, and the fallback pair
                                ' is (i + 1, j, k) and (i + 1, j + 1, k + 1).
                                If LxNo(i, j + 1, k) > -1 And LyNo(i + 1, j, k) > -1 And LzNo(i + 1, j + 1, k) > -1 Then

                                    If PPN = 9 Then

                                        ' Here the uncrossed edges are 10, 14 and 17, so the
                                        ' crossed ones are 9, 11, 12, 13, 15, 16, 18, 19 and 20.
                                        If LxNo(i, j, k + 1) = -1 And LyNo(i, j, k + 1) = -1 And LzNo(i, j, k) = -1 Then

                                            m = 0

                                            If (((PX(LxNo(i, j + 1, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j + 1, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j + 1, k)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 9, 12, 13, 16, 18
                                                ' and 19 for the fan.
                                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                                Chok(11) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1
                                                tp = True

                                            Else

                                                ' The fallback claims edges 9, 15, 19, 12, 16 and
                                                ' 20, which leaves 11, 13 and 18 for one fan
                                                ' triangle.
                                                Delta(ii, 1) = LxNo(i, j, k)
                                                Chok(9) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1
                                                tp = True
                                            End If
                                        End If
                                    Else

                                        If PPN = 8 Then

                                            m = 0

                                            ' The offsets for this corner are taken from node (i +
                                            ' 1, j + 1, k): X(i + 1), Y(j + 1) and Z(k).
                                            If Math.Abs(PX(LxNo(i, j + 1, k)) - X(i + 1)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i + 1, j, k)) - Y(j + 1)) < Dy Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PZ(LzNo(i + 1, j + 1, k)) - Z(k)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j + 1, k)) - X(i + 1))
                                                Dy = Math.Abs(PY(LyNo(i + 1, j, k)) - Y(j + 1))
                                                Dz = Math.Abs(PZ(LzNo(i + 1, j + 1, k)) - Z(k))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next
                                                Delta(ii, 1) = LxNo(i, j + 1, k)
                                                Chok(11) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k)
                                                Chok(15) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j + 1, k)
                                            Chok(11) = True
                                            Delta(ii, 2) = LyNo(i + 1, j, k)
                                            Chok(15) = True
                                            Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                            Chok(20) = True
                                            ii = ii + 1
                                            tp = True
                                        End If
                                    End If
                                End If

                                ' Corner (i + 1, j + 1, k + 1), edges 12, 16 and 20. PPN = 9 needs
                                ' the opposite corner (i, j, k) uncrossed, and the fallback pair
                                ' is (i + 1, j, k + 1) and (i, j + 1, k + 1).
                                If LxNo(i, j + 1, k + 1) > -1 And LyNo(i + 1, j, k + 1) > -1 And LzNo(i + 1, j + 1, k) > -1 Then

                                    If PPN = 9 Then

                                        ' Here the uncrossed edges are 9, 13 and 17, so the
                                        ' crossed ones are 10, 11, 12, 14, 15, 16, 18, 19 and 20.
                                        If LxNo(i, j, k) = -1 And LyNo(i, j, k) = -1 And LzNo(i, j, k) = -1 Then

                                            m = 0

                                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i + 1, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i + 1, j, k + 1))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LyNo(i, j, k + 1))) ^ 2 + (PY(LxNo(i, j + 1, k + 1)) - PY(LyNo(i, j, k + 1))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i + 1, j, k + 1)) - PY(LzNo(i + 1, j, k))) ^ 2 + (PZ(LyNo(i + 1, j, k + 1)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If (((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i + 1, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i + 1, j + 1, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j + 1, k + 1)) - PX(LzNo(i, j + 1, k))) ^ 2 + (PZ(LxNo(i, j + 1, k + 1)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                ' Cutting this corner alone leaves 10, 11, 14, 15,
                                                ' 18 and 19 for the fan.
                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                ii = ii + 1
                                                tp = True
                                            Else

                                                ' The fallback claims edges 10, 16, 19, 12, 14 and
                                                ' 18, which leaves 11, 15 and 20 for one fan
                                                ' triangle.
                                                Delta(ii, 1) = LxNo(i, j, k + 1)
                                                Chok(10) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j, k)
                                                Chok(19) = True
                                                ii = ii + 1

                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i, j, k + 1)
                                                Chok(14) = True
                                                Delta(ii, 3) = LzNo(i, j + 1, k)
                                                Chok(18) = True
                                                ii = ii + 1
                                                tp = True
                                            End If
                                        End If
                                    Else

                                        If PPN = 8 Then

                                            m = 0

                                            ' The offsets for the last corner are taken from node
                                            ' (i + 1, j + 1, k + 1). Because it runs last, it wins
                                            ' the contest whenever it scores two or more.
                                            If Math.Abs(PX(LxNo(i, j + 1, k + 1)) - X(i + 1)) < Dx Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PY(LyNo(i + 1, j, k + 1)) - Y(j + 1)) < Dy Then
                                                m = m + 1
                                            End If

                                            If Math.Abs(PZ(LzNo(i + 1, j + 1, k)) - Z(k + 1)) < Dz Then
                                                m = m + 1
                                            End If

                                            If m >= 2 Then

                                                Dx = Math.Abs(PX(LxNo(i, j + 1, k + 1)) - X(i + 1))
                                                Dy = Math.Abs(PY(LyNo(i + 1, j, k + 1)) - Y(j + 1))
                                                Dz = Math.Abs(PZ(LzNo(i + 1, j + 1, k)) - Z(k + 1))

                                                For m = 9 To 20
                                                    Chok(m) = False
                                                Next
                                                Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                                Chok(12) = True
                                                Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                Chok(16) = True
                                                Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                Chok(20) = True
                                                tp = True
                                            End If
                                        Else
                                            Delta(ii, 1) = LxNo(i, j + 1, k + 1)
                                            Chok(12) = True
                                            Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                            Chok(16) = True
                                            Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                            Chok(20) = True
                                            ii = ii + 1
                                            tp = True
                                        End If
                                    End If
                                End If

                                ' Commits the single corner triangle the PPN = 8 tests left in
                                ' Delta(ii). With no winning corner, the bottom face is checked
                                ' first, then the face at x = X(i), then the face at y = Y(j), and
                                ' the first one holding four points is split into a quad.
                                If PPN = 8 Then

                                    If tp = True Then
                                        ii = ii + 1
                                    Else

                                        If tp = False Then
                                            ' The bottom face holds four points. The x-edge point
                                            ' at (j, k) is joined to whichever bottom y-edge
                                            ' point, at i or i + 1, lies nearer. That pair is
                                            ' carried up to the matching pair on the top face as a
                                            ' quad of two triangles. The four edges used are
                                            ' claimed, so the fan skips them.
                                            If tp1 = 4 Then

                                                If (((PX(LxNo(i, j, k)) - PX(LyNo(i, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LyNo(i + 1, j, k))) ^ 2 + (PY(LxNo(i, j, k)) - PY(LyNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                    ' The two triangles make the quad x9, y13, y14, x10,
                                                    ' which runs from the bottom face up to the top
                                                    ' face.
                                                    Delta(ii, 1) = LxNo(i, j, k)
                                                    Delta(ii, 2) = LyNo(i, j, k)
                                                    Delta(ii, 3) = LyNo(i, j, k + 1)
                                                    ii = ii + 1

                                                    Delta(ii, 1) = LxNo(i, j, k)
                                                    Delta(ii, 2) = LyNo(i, j, k + 1)
                                                    Delta(ii, 3) = LxNo(i, j, k + 1)
                                                    ii = ii + 1
                                                    Chok(9) = True
                                                    Chok(10) = True
                                                    Chok(13) = True
                                                    Chok(14) = True
                                                Else
                                                    ' Here y15 is the nearer point, so the quad runs x9,
                                                    ' y15, y16, x10 and claims edges 9, 10, 15 and 16.
                                                    Delta(ii, 1) = LxNo(i, j, k)
                                                    Delta(ii, 2) = LyNo(i + 1, j, k)
                                                    Delta(ii, 3) = LyNo(i + 1, j, k + 1)
                                                    ii = ii + 1

                                                    Delta(ii, 1) = LxNo(i, j, k)
                                                    Delta(ii, 2) = LyNo(i + 1, j, k + 1)
                                                    Delta(ii, 3) = LxNo(i, j, k + 1)
                                                    ii = ii + 1
                                                    Chok(9) = True
                                                    Chok(10) = True
                                                    Chok(15) = True
                                                    Chok(16) = True
                                                End If
                                            Else
                                                ' Same split for the face at x = X(i). The y-edge
                                                ' point at (i, j, k) is joined to the nearer z-edge
                                                ' point, at j or j + 1, and the pair is carried
                                                ' across to x = X(i + 1).
                                                If tp3 = 4 Then

                                                    If (((PY(LyNo(i, j, k)) - PY(LzNo(i, j, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PY(LyNo(i, j, k)) - PY(LzNo(i, j + 1, k))) ^ 2 + (PZ(LyNo(i, j, k)) - PZ(LzNo(i, j + 1, k))) ^ 2) ^ 0.5) Then
                                                        ' The two triangles make the quad y13, z17, z19, y15
                                                        ' and claim edges 13, 15, 17 and 19.
                                                        Delta(ii, 1) = LyNo(i, j, k)
                                                        Delta(ii, 2) = LzNo(i, j, k)
                                                        Delta(ii, 3) = LzNo(i + 1, j, k)
                                                        ii = ii + 1
                                                        Delta(ii, 1) = LyNo(i, j, k)
                                                        Delta(ii, 2) = LzNo(i + 1, j, k)
                                                        Delta(ii, 3) = LyNo(i + 1, j, k)
                                                        ii = ii + 1
                                                        Chok(13) = True
                                                        Chok(15) = True
                                                        Chok(17) = True
                                                        Chok(19) = True
                                                    Else
                                                        ' The two triangles make the quad y13, z18, z20, y15
                                                        ' and claim edges 13, 15, 18 and 20.
                                                        Delta(ii, 1) = LyNo(i, j, k)
                                                        Delta(ii, 2) = LzNo(i, j + 1, k)
                                                        Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                        ii = ii + 1
                                                        Delta(ii, 1) = LyNo(i, j, k)
                                                        Delta(ii, 2) = LzNo(i + 1, j + 1, k)
                                                        Delta(ii, 3) = LyNo(i + 1, j, k)
                                                        ii = ii + 1
                                                        Chok(13) = True
                                                        Chok(15) = True
                                                        Chok(18) = True
                                                        Chok(20) = True
                                                    End If

                                                Else

                                                    ' Same split for the face at y = Y(j). The x-edge
                                                    ' point at (j, k) is joined to the nearer z-edge
                                                    ' point, at i or i + 1, and the pair is carried
                                                    ' across to y = Y(j + 1). If none of the three faces
                                                    ' holds four points, nothing is written here.
                                                    If tp5 = 4 Then

                                                        If (((PX(LxNo(i, j, k)) - PX(LzNo(i, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i, j, k))) ^ 2) ^ 0.5 <= ((PX(LxNo(i, j, k)) - PX(LzNo(i + 1, j, k))) ^ 2 + (PZ(LxNo(i, j, k)) - PZ(LzNo(i + 1, j, k))) ^ 2) ^ 0.5) Then
                                                            ' The two triangles make the quad x9, z17, z18, x11
                                                            ' and claim edges 9, 11, 17 and 18.
                                                            Delta(ii, 1) = LxNo(i, j, k)
                                                            Delta(ii, 2) = LzNo(i, j, k)
                                                            Delta(ii, 3) = LzNo(i, j + 1, k)
                                                            ii = ii + 1
                                                            Delta(ii, 1) = LxNo(i, j, k)
                                                            Delta(ii, 2) = LzNo(i, j + 1, k)
                                                            Delta(ii, 3) = LxNo(i, j + 1, k)
                                                            ii = ii + 1
                                                            Chok(9) = True
                                                            Chok(11) = True
                                                            Chok(17) = True
                                                            Chok(18) = True
                                                        Else
                                                            ' The two triangles make the quad x9, z19, z20, x11
                                                            ' and claim edges 9, 11, 19 and 20.
                                                            Delta(ii, 1) = LxNo(i, j, k)
                                                            Delta(ii, 2) = LzNo(i + 1, j, k)
                                                            Delta(ii, 3) = LzNo(i + 1, j + 1, k)
                                                            ii = ii + 1
                                                            Delta(ii, 1) = LxNo(i, j, k)
                                                            Delta(ii, 2) = LzNo(i + 1, j + 1, k)
                                                            Delta(ii, 3) = LxNo(i, j + 1, k)
                                                            ii = ii + 1
                                                            Chok(9) = True
                                                            Chok(11) = True
                                                            Chok(19) = True
                                                            Chok(20) = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Set even when no face split applied, so the
                                            ' unclaimed points are always regathered before the
                                            ' fan.
                                            tp = True
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    End If

                    ' After any explicit triangles, the point list is rebuilt from the edges not
                    ' yet claimed in Chok, so the fan below covers only what is left. When tp is
                    ' False, the list gathered at the top of the cell is used as it stands.
                    If tp = True Then

                        tp1 = 0
                        tp2 = 0
                        tp3 = 0
                        tp4 = 0
                        tp5 = 0
                        tp6 = 0

                        ' Pn slots above the new PPN keep stale entries from the first gathering.
                        ' The ordering and fan loops read only slots 1 to PPN, so those entries
                        ' are never used.
                        PPN = 0

                        ' Same gathering as at the top of the cell, now skipping claimed edges.
                        ' The face counters are recounted for the points that remain.
                        If LxNo(i, j, k) > -1 And Chok(9) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            A(PPN) = 1
                            tp1 = tp1 + 1
                            tp5 = tp5 + 1
                        End If

                        If LxNo(i, j, k + 1) > -1 And Chok(10) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            A(PPN) = 1
                            tp2 = tp2 + 1
                            tp5 = tp5 + 1
                        End If

                        If LxNo(i, j + 1, k) > -1 And Chok(11) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j + 1, k)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            A(PPN) = 1
                            tp1 = tp1 + 1
                            tp6 = tp6 + 1
                        End If

                        If LxNo(i, j + 1, k + 1) > -1 And Chok(12) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LxNo(i, j + 1, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k + 1
                            A(PPN) = 1
                            tp2 = tp2 + 1
                            tp6 = tp6 + 1
                        End If


                        ' Claimed y-edges drop out at this point, so the slots close up and the
                        ' later points move forward.
                        If LyNo(i, j, k) > -1 And Chok(13) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            A(PPN) = 2
                            tp1 = tp1 + 1
                            tp3 = tp3 + 1
                        End If

                        If LyNo(i, j, k + 1) > -1 And Chok(14) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i, j, k + 1)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            A(PPN) = 2
                            tp2 = tp2 + 1
                            tp3 = tp3 + 1
                        End If

                        If LyNo(i + 1, j, k) > -1 And Chok(15) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i + 1, j, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k
                            A(PPN) = 2
                            tp1 = tp1 + 1
                            tp4 = tp4 + 1
                        End If

                        If LyNo(i + 1, j, k + 1) > -1 And Chok(16) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LyNo(i + 1, j, k + 1)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k + 1
                            A(PPN) = 2
                            tp2 = tp2 + 1
                            tp4 = tp4 + 1
                        End If


                        If LzNo(i, j, k) > -1 And Chok(17) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i, j, k)
                            Pi(PPN) = i
                            Pj(PPN) = j
                            Pk(PPN) = k
                            A(PPN) = 3
                            tp3 = tp3 + 1
                            tp5 = tp5 + 1
                        End If

                        If LzNo(i, j + 1, k) > -1 And Chok(18) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i, j + 1, k)
                            Pi(PPN) = i
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            A(PPN) = 3
                            tp3 = tp3 + 1
                            tp6 = tp6 + 1
                        End If

                        If LzNo(i + 1, j, k) > -1 And Chok(19) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i + 1, j, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j
                            Pk(PPN) = k
                            A(PPN) = 3
                            tp4 = tp4 + 1
                            tp5 = tp5 + 1
                        End If

                        If LzNo(i + 1, j + 1, k) > -1 And Chok(20) = False Then
                            PPN = PPN + 1
                            Pn(PPN) = LzNo(i + 1, j + 1, k)
                            Pi(PPN) = i + 1
                            Pj(PPN) = j + 1
                            Pk(PPN) = k
                            A(PPN) = 3
                            tp4 = tp4 + 1
                            tp6 = tp6 + 1
                        End If

                    End If


                    ' Orders the remaining points into a walk around the polygon. For each slot h,
                    ' the first later point that shares a cell face with the point in slot h - 1
                    ' is swapped into slot h. Two points share a face when one coordinate is equal
                    ' and also equals that face's X, Y or Z value. If no later point qualifies, n
                    ' stays h and the swap leaves the list as it was.
                    For h = 2 To PPN

                        n = h
                        ' The search starts at slot h itself. A point already in that slot which
                        ' shares a face with the previous point therefore stays where it is.
                        For m = h To PPN

                            ' Exact equality works for face coordinates because a crossing point's
                            ' two fixed coordinates are copied straight from X, Y or Z. Only the
                            ' coordinate along its own edge is interpolated.
                            If (PX(Pn(h - 1)) = PX(Pn(m)) And (PX(Pn(m)) = X(i) Or PX(Pn(m)) = X(i + 1))) Then

                                ' The first match wins. Other candidates that also share a face
                                ' stay where they are and are considered again for the next slot.
                                n = m
                                GoTo Lab2
                            ElseIf (PY(Pn(h - 1)) = PY(Pn(m)) And (PY(Pn(m)) = Y(j) Or PY(Pn(m)) = Y(j + 1))) Then

                                ' The three tests are alternatives for the same candidate, and any
                                ' one of them is enough. Their order does not change which slot is
                                ' chosen.
                                n = m
                                GoTo Lab2
                            ElseIf (PZ(Pn(h - 1)) = PZ(Pn(m)) And (PZ(Pn(m)) = Z(k) Or PZ(Pn(m)) = Z(k + 1))) Then

                                n = m
                                GoTo Lab2

                            End If

                        Next m
Lab2:

                        ' For example, with h = 2 and a match found at m = 4, d takes Pn(2), Pn(2)
                        ' takes Pn(4), and Pn(4) takes the old Pn(2).
                        d = Pn(h)
                        Pn(h) = Pn(n)
                        Pn(n) = d
                    Next h


                    ' Fans the ordered points from Pn(1): PPN points give PPN - 2 triangles. For
                    ' example, five points give (1,2,3), (1,3,4) and (1,4,5). With fewer than
                    ' three points the loop does not run.
                    For m = 2 To PPN - 1
                        ' Every fan triangle shares Pn(1), so the first point in the ordered list
                        ' is a vertex of all PPN - 2 triangles.
                        Delta(ii, 1) = Pn(1)
                        Delta(ii, 2) = Pn(m)
                        Delta(ii, 3) = Pn(m + 1)
                        ii = ii + 1
                    Next

                Next k
            Next j

            ' Second-pass progress reaches 100 at the last cell layer, i = Nx - 1.
            Form2.ProgressBar1.Value = (i / (Nx - 1)) * 100
        Next i

        ' The triangle count for this level: rows 1 to deltaMax(cv) of Delta are filled.
        deltaMax(cv) = ii - 1

        ' m is reset before the slice routines run, and whatever they leave in m, less one, is
        ' stored as mMax(cv). Each slice runs if its own box or ColorGridCk is checked.
        m = 1
        ' deltaMax(cv) is stored before this call, so the triangle count for this level is already
        ' in place while the slice routines run.
        If XGridCk.Checked = True Or ColorGridCk.Checked = True Then
            Calc_X()
        End If

        If YGridCk.Checked = True Or ColorGridCk.Checked = True Then
            Calc_Y()
        End If

        If ZGridCk.Checked = True Or ColorGridCk.Checked = True Then
            Calc_Z()
        End If
        mMax(cv) = m - 1

        ' Overall progress across levels as cv / FN in percent, e.g. cv = 3 of FN = 12 gives 25.
        Form2.ProgressBar2.Value = (cv / FN) * 100

    End Sub

End Class
