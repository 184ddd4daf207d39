' Builds a triangulated surface through the 3-D grid values F at one level lv, then records how
' many triangles it produced. The first pass visits every node. It stores a point in PX/PY/PZ
' wherever the level crosses a grid edge, using linear interpolation, and also at any node whose
' value equals the level exactly. LxNo/LyNo/LzNo/PoNo map each edge or node to its point index.
' The second pass visits each cell, gathers that cell's points into Pn, and writes triangles as
' rows of three point indexes into delta. The triangles are split face quads, fans of
' face-adjacent chains, or fans to a fully crossed face. Loop counters and n, m, ii, PPN, Pn, Pj
' and Pk are form fields, so Calc_X, Calc_Y and Calc_Z, called at the end, can see them.
Partial Public Class Form1
    Inherits Form

    '--------------------------------------------------------------------------------
    '   3D
    '--------------------------------------------------------------------------------
    '1gijgK
    Private Sub Calc_1()
        ' ReDim without Preserve reallocates and zeroes every array here, deltaMax and mMax
        ' included, on each call. Node arrays span 0..Nx etc. while the loops use 1-based indexes.
        ' PX/PY/PZ capacity bounds the point count, and each delta row holds three indexes into
        ' PX/PY/PZ.
        ReDim LxNo(Nx, Ny, Nz)
        ReDim LyNo(Nx, Ny, Nz)
        ReDim LzNo(Nx, Ny, Nz)
        ReDim PX(NmaxZ + 10)
        ReDim PY(NmaxZ + 10)
        ReDim PZ(NmaxZ + 10)
        ReDim delta(5 * NmaxZ + 10, 3)
        ReDim deltaMax(FN)
        ReDim mMax(FN)
        ReDim L(10 * NmaxZ + 10, 2)
        ReDim PoNo(Nx, Ny, Nz)
        ReDim PoPX(Nx, Ny, Nz)
        ReDim PoPY(Nx, Ny, Nz)
        ReDim PoPZ(Nx, Ny, Nz)

        ' These are scratch holders for swapping one collected point's index, position and tag
        ' while the general-case chain is reordered.
        Dim d, e, ff, g, h, NN As Long
        Dim c, lv As Double
        ' Each counter counts crossed edges on one cell face: Ash the bottom face Z(k), D4 the top
        ' face Z(k+1), Ash2 X(i), Ash3 X(i+1), Ash4 Y(j), Ash5 Y(j+1). A value of 4 means all four
        ' edges of that face are crossed.
        Dim Ash As Byte
        Dim D4 As Byte
        Dim Ash2, Ash3, Ash4, Ash5 As Byte
        ' Ash7 tags each collected point: 0 node on the level, 1 x-edge, 2 y-edge, 3 z-edge. Pi
        ' holds the i of the point's node or edge start, alongside the shared Pj and Pk.
        Dim Ash7(12) As Integer
        Dim Pi(12) As Double
        ' n counts stored points through the first pass, and is later reused as a scratch position
        ' within Pn.
        n = 0
        c = 0

        If TouchiVC.Checked = False Then
            ' Stepped level: for example StartT "10", Inta 5 and cv 3 give lv = 10 + 5*2 = 20. Val
            ' yields 0 for text that does not start with a number.
            lv = Val(StartT.Text) + Inta * (cv - 1)
        ElseIf TouchiVC.Checked = True Then
            ' Fixed level: every call uses the same lv taken from TouchiVT.
            lv = Val(TouchiVT.Text)
        End If

        '------ CgC~Yn ------
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    'pN?
                    LxNo(i, j, k) = -1
                    LyNo(i, j, k) = -1
                    LzNo(i, j, k) = -1

                    PoNo(i, j, k) = -1

                    ' Only nodes with a whole cell ahead of them get the min/max of that cell's
                    ' eight corners.
                    If i < Nx And j < Ny And k < Nz Then
                        'OwZψ͕폜(990D20ˁj
                        Qmin = 9.0E+100  ' Double^ł̍ől =1.79769313486231570E+308
                        Qmax = -9.0E+100  ' Double^ł̍ŏl =-1.79769313486231570E+308

                        ' Entries equal to 9.0E+150 are left out of the range and, further down,
                        ' out of every edge test.
                        If F(i, j, k) <> 9.0E+150 And Qmin > F(i, j, k) Then Qmin = F(i, j, k)
                        If F(i, j, k) <> 9.0E+150 And Qmax < F(i, j, k) Then Qmax = F(i, j, k)
                        If F(i + 1, j, k) <> 9.0E+150 And Qmin > F(i + 1, j, k) Then Qmin = F(i + 1, j, k)
                        If F(i, j + 1, k) <> 9.0E+150 And Qmin > F(i, j + 1, k) Then Qmin = F(i, j + 1, k)
                        If F(i, j, k + 1) <> 9.0E+150 And Qmin > F(i, j, k + 1) Then Qmin = F(i, j, k + 1)
                        If F(i + 1, j + 1, k) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k) Then Qmin = F(i + 1, j + 1, k)
                        If F(i + 1, j, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j, k + 1) Then Qmin = F(i + 1, j, k + 1)
                        If F(i, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i, j + 1, k + 1) Then Qmin = F(i, j + 1, k + 1)
                        If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmin > F(i + 1, j + 1, k + 1) Then Qmin = F(i + 1, j + 1, k + 1)

                        If F(i + 1, j, k) <> 9.0E+150 And Qmax < F(i + 1, j, k) Then Qmax = F(i + 1, j, k)
                        If F(i, j + 1, k) <> 9.0E+150 And Qmax < F(i, j + 1, k) Then Qmax = F(i, j + 1, k)
                        If F(i, j, k + 1) <> 9.0E+150 And Qmax < F(i, j, k + 1) Then Qmax = F(i, j, k + 1)
                        If F(i + 1, j + 1, k) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k) Then Qmax = F(i + 1, j + 1, k)
                        If F(i + 1, j, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j, k + 1) Then Qmax = F(i + 1, j, k + 1)
                        If F(i, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i, j + 1, k + 1) Then Qmax = F(i, j + 1, k + 1)
                        If F(i + 1, j + 1, k + 1) <> 9.0E+150 And Qmax < F(i + 1, j + 1, k + 1) Then Qmax = F(i + 1, j + 1, k + 1)

                        'Mdl͂PlDPEQlŊĂ‚DPnʂ周RpŕȎ蒼
                        '‚‚ ‚̈ʂœDPĚ“_łmIɑ݂
                    Else
                        ' On the last layer in any direction, setting both bounds to lv makes the
                        ' range test always pass. Only the edges that still exist, guarded by the
                        ' j<Ny and k<Nz checks, are tested there.
                        Qmin = lv
                        Qmax = lv
                    End If

                    ' This is a quick rejection: if lv lies outside the cell's corner range, none
                    ' of this node's three edges can cross it.
                    If Qmin <= lv And lv <= Qmax Then
                        'Ńݒl‚ ‚
                        If i < Nx Then
                            ' Both endpoints must be real values for an interpolated point.
                            If F(i, j, k) <> 9.0E+150 And F(i + 1, j, k) <> 9.0E+150 Then
                                'F(i,j,k)ƒx(i,j,k)ŤWȏPln‚t
                                If F(i, j, k) < lv And lv < F(i + 1, j, k) Or lv < F(i, j, k) And F(i + 1, j, k) < lv Then
                                    '(i,j,k)ƒx(i+1,j,k)ĚŹŤČĚšm_ƒxiirl
                                    PX(n) = (X(i + 1) - X(i)) / (F(i + 1, j, k) - F(i, j, k)) * (lv - F(i + 1, j, k)) + X(i + 1)
                                    PY(n) = Y(j)
                                    PZ(n) = Z(k)
                                    'PʂgpĚŤW‚ۑi‚ߓ]Őˁj
                                    LxNo(i, j, k) = n
                                    n = n + 1
                                End If
                            End If
                        End If
                        ' A node exactly on the level becomes a point of its own, stored in PoNo.
                        ' This test is not guarded by the 9.0E+150 check.
                        If F(i, j, k) = lv Then
                            'F(i,j,k)ƒx(i,j,k)ŤWȏPln‚t
                            '(i,j,k)ŒXɃȗtő݂p
                            '‚ ƂŕOŒXł݂XVĚ{ȍ~͕sv
                            PX(n) = X(i)
                            PY(n) = Y(j)
                            PZ(n) = Z(k)

                            'i,j,k̓_(i,j,k)ƑΉl
                            'PoNo(i,j,k)̒ŗL͉33}ŎwĚj
                            '’lɂ
                            PoNo(i, j, k) = n
                            n = n + 1
                        End If

                        If j < Ny Then
                            If F(i, j, k) <> 9.0E+150 And F(i, j + 1, k) <> 9.0E+150 Then
                                'F(i,j,k)ƒx(i,j+1,k)ŤWȏPln‚t
                                If F(i, j, k) < lv And lv < F(i, j + 1, k) Or lv < F(i, j, k) And F(i, j + 1, k) < lv Then
                                    '(i,j,k)ƒx(i,j+1,k)ĚŹŤČĚšm_ƒxiƒxjrl
                                    PX(n) = X(i)
                                    ' The same interpolation runs along y from Y(j+1); the other
                                    ' two coordinates stay at the node.
                                    PY(n) = (Y(j + 1) - Y(j)) / (F(i, j + 1, k) - F(i, j, k)) * (lv - F(i, j + 1, k)) + Y(j + 1)
                                    PZ(n) = Z(k)
                                    'PʂgpĚŤW‚ۑi‚ߓ]Őˁj
                                    LyNo(i, j, k) = n
                                    n = n + 1
                                End If
                            End If
                        End If

                        If k < Nz Then
                            If F(i, j, k) <> 9.0E+150 And F(i, j, k + 1) <> 9.0E+150 Then
                                'F(i,j,k)ƒx(i,j,k+1)ŤWȏPln‚t
                                If F(i, j, k) < lv And lv < F(i, j, k + 1) Or lv < F(i, j, k) And F(i, j, k + 1) < lv Then
                                    '(i,j,k)ƒx(i,j,k+1)ĚŹŤČĚšm_ƒxijƒxkrl
                                    PX(n) = X(i)
                                    PY(n) = Y(j)
                                    ' The same interpolation runs along z from Z(k+1).
                                    PZ(n) = (Z(k + 1) - Z(k)) / (F(i, j, k + 1) - F(i, j, k)) * (lv - F(i, j, k + 1)) + Z(k + 1)
                                    'PʂgpĚŤW‚ۑi‚ߓ]Őˁj
                                    LzNo(i, j, k) = n
                                    n = n + 1
                                End If
                            End If
                        End If
                    End If

                Next k
            Next j
            ' Progress runs 0 to 100 across the i sweep; the Double is converted to the bar's
            ' integer Value.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
        ' Nmax is the last stored point index, since points were numbered from 0.
        Nmax = n - 1
        '------ PʑSʂo^ ------


        ii = 1
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For k = 1 To Nz - 1
                    '2DfW@\ꍇẌv I
                    If DEMCk.Checked = True Then
                        ' The DEM option skips a cell whose top Z(k+1) exceeds F2D at any of its
                        ' four columns. The label sits after Next k, so the jump also drops every
                        ' remaining k of this (i,j) column.
                        If Z(k + 1) > F2D(i, j) Or Z(k + 1) > F2D(i + 1, j) Or Z(k + 1) > F2D(i, j + 1) Or Z(k + 1) > F2D(i + 1, j + 1) Then
                            GoTo EndDemck0
                        End If
                    End If

                    ' PPN counts the points collected for this cell; Pn(1..PPN) holds their
                    ' indexes, in the order collected.
                    PPN = 0

                    'PoNo(i,j,k)e_
                    If PoNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j, k) = -1
                        LyNo(i, j, k) = -1
                        LzNo(i, j, k) = -1
                    End If
                    If PoNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 0

                        LxNo(i, j, k) = -1
                        'ɑ̓_‚gpĚŤW‚ő
                        LyNo(i + 1, j, k) = -1
                        LzNo(i + 1, j, k) = -1
                    End If
                    If PoNo(i + 1, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i + 1, j + 1, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j + 1, k) = -1
                        LyNo(i + 1, j, k) = -1
                        LzNo(i + 1, j + 1, k) = -1
                    End If
                    If PoNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j + 1, k) = -1
                        LyNo(i, j, k) = -1
                        LzNo(i, j + 1, k) = -1
                    End If

                    If PoNo(i, j + 1, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j + 1, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j + 1, k + 1) = -1
                        LyNo(i, j, k + 1) = -1
                        LzNo(i, j + 1, k) = -1
                    End If
                    If PoNo(i + 1, j + 1, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i + 1, j + 1, k + 1)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j + 1
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j + 1, k + 1) = -1
                        LyNo(i + 1, j, k + 1) = -1
                        LzNo(i + 1, j + 1, k) = -1
                    End If
                    If PoNo(i + 1, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i + 1, j, k + 1)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j, k + 1) = -1
                        LyNo(i + 1, j, k + 1) = -1
                        LzNo(i + 1, j, k) = -1
                    End If
                    If PoNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 0
                        'ɑ̓_‚gpĚŤW‚ő
                        LxNo(i, j, k + 1) = -1
                        LyNo(i, j, k + 1) = -1
                        LzNo(i, j, k) = -1
                    End If
                    'PoNo(i,j,k)ق̓_(̂ő`_Áh\)

                    Ash = 0
                    D4 = 0
                    Ash2 = 0
                    Ash3 = 0
                    Ash4 = 0
                    Ash5 = 0

                    ' Edge points follow in a fixed order: x-edges, then y, then z. Each one
                    ' raises the counters of the two faces it lies on; this x-edge, for instance,
                    ' lies on the bottom face and on face Y(j). Later code relies on these Pn
                    ' positions.
                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 1
                        Ash = Ash + 1
                        Ash4 = Ash4 + 1
                    End If
                    If LxNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 1
                        D4 = D4 + 1
                        Ash4 = Ash4 + 1
                    End If
                    If LxNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        Ash7(PPN) = 1
                        Ash = Ash + 1
                        Ash5 = Ash5 + 1
                    End If
                    If LxNo(i, j + 1, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j + 1, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 1
                        D4 = D4 + 1
                        Ash5 = Ash5 + 1
                    End If

                    '------ y ------
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 2
                        Ash = Ash + 1
                        Ash2 = Ash2 + 1
                    End If
                    If LyNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 2
                        D4 = D4 + 1
                        Ash2 = Ash2 + 1
                    End If
                    If LyNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 2
                        Ash = Ash + 1
                        Ash3 = Ash3 + 1
                    End If
                    If LyNo(i + 1, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i + 1, j, k + 1)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                        Ash7(PPN) = 2
                        D4 = D4 + 1
                        Ash3 = Ash3 + 1
                    End If

                    '------ z ------

                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 3
                        Ash2 = Ash2 + 1
                        Ash4 = Ash4 + 1
                    End If
                    If LzNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        Ash7(PPN) = 3
                        Ash2 = Ash2 + 1
                        Ash5 = Ash5 + 1
                    End If
                    If LzNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                        Ash7(PPN) = 3
                        Ash3 = Ash3 + 1
                        Ash4 = Ash4 + 1
                    End If
                    If LzNo(i + 1, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i + 1, j + 1, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                        Ash7(PPN) = 3
                        Ash3 = Ash3 + 1
                        Ash5 = Ash5 + 1
                    End If

                    '------
                    'strgp
                    '------
                    If Ash = 4 Or D4 = 4 And k = Nz - 1 Then
                        delta(ii, 1) = Pn(1)
                        delta(ii, 2) = Pn(2)
                        delta(ii, 3) = Pn(3)
                        ii = ii + 1
                        delta(ii, 1) = Pn(1)
                        delta(ii, 2) = Pn(2)
                        delta(ii, 3) = Pn(4)
                        ii = ii + 1
                    ElseIf Ash2 = 4 Or Ash3 = 4 And i = Nx - 1 Then
                        For m = 1 To PPN
                            If Ash7(m) = 2 Then
                                ' n is set to the position just before that entry, so
                                ' Pn(n+1)..Pn(n+4) are read as the quad.
                                n = m - 1
                                GoTo EndFor1
                            End If
                        Next m
EndFor1:
                        delta(ii, 1) = Pn(n + 1)
                        delta(ii, 2) = Pn(n + 2)
                        delta(ii, 3) = Pn(n + 3)
                        ii = ii + 1
                        delta(ii, 1) = Pn(n + 1)
                        delta(ii, 2) = Pn(n + 2)
                        delta(ii, 3) = Pn(n + 4)
                        ii = ii + 1
                    ElseIf Ash4 = 4 Or Ash5 = 4 And j = Ny - 1 Then
                        For m = 1 To PPN
                            If Ash7(m) = 3 Then
                                n = m - 1
                                GoTo EndFor2
                            End If
                        Next m
EndFor2:
                        delta(ii, 1) = Pn(1)
                        delta(ii, 2) = Pn(2)
                        delta(ii, 3) = Pn(n + 1)
                        ii = ii + 1
                        delta(ii, 1) = Pn(1)
                        delta(ii, 2) = Pn(2)
                        delta(ii, 3) = Pn(n + 2)
                        ii = ii + 1
                    End If

                    ' Second stage: every other point of the cell is joined to one side of the
                    ' fully crossed face. The side is chosen by which corner its edge or node
                    ' starts at, so a point starting at (i+1,j,k) pairs with Pn(1) and Pn(4).
                    If Ash = 4 Or D4 = 4 Then
                        ' Starting at 5 skips the four entries already used as the quad. Points
                        ' starting on layer k+1 match no branch and get no triangle.
                        For m = 5 To PPN
                            If Pi(m) = i And Pj(m) = j And Pk(m) = k Then
                                delta(ii, 1) = Pn(1)
                                delta(ii, 2) = Pn(3)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i And Pj(m) = j + 1 And Pk(m) = k Then
                                delta(ii, 1) = Pn(2)
                                delta(ii, 2) = Pn(3)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i + 1 And Pj(m) = j And Pk(m) = k Then
                                delta(ii, 1) = Pn(1)
                                delta(ii, 2) = Pn(4)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i + 1 And Pj(m) = j + 1 And Pk(m) = k Then
                                delta(ii, 1) = Pn(2)
                                delta(ii, 2) = Pn(4)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            End If
                        Next m
                        '------
                        '  ɉɂ܂
                        '------
                    ElseIf Ash2 = 4 Or Ash3 = 4 Then
                        For m = 1 To PPN
                            If Ash7(m) = 2 Then
                                n = m - 1
                                GoTo EndFor3
                            End If
                        Next m
EndFor3:
                        ' Only entries ahead of the first y-edge are candidates, and they are
                        ' matched by start corner on face X(i).
                        For m = 1 To n
                            If Pi(m) = i And Pj(m) = j And Pk(m) = k Then
                                delta(ii, 1) = Pn(n + 1)
                                delta(ii, 2) = Pn(n + 3)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i And Pj(m) = j And Pk(m) = k + 1 Then
                                delta(ii, 1) = Pn(n + 2)
                                delta(ii, 2) = Pn(n + 3)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i And Pj(m) = j + 1 And Pk(m) = k Then
                                delta(ii, 1) = Pn(n + 1)
                                delta(ii, 2) = Pn(n + 4)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i And Pj(m) = j + 1 And Pk(m) = k + 1 Then
                                delta(ii, 1) = Pn(n + 2)
                                delta(ii, 2) = Pn(n + 4)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            End If
                        Next m

                    ElseIf Ash4 = 4 Or Ash5 = 4 Then
                        For m = 1 To PPN
                            If Ash7(m) = 3 Then
                                n = m - 1
                                GoTo EndFor4
                            End If
                        Next m
EndFor4:
                        ' The scan starts at 3 because Pn(1) and Pn(2) form the side shared with
                        ' the quad. It stops before the first z-edge.
                        For m = 3 To n
                            If Pi(m) = i And Pj(m) = j And Pk(m) = k Then
                                delta(ii, 1) = Pn(1)
                                delta(ii, 2) = Pn(n + 1)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i And Pj(m) = j And Pk(m) = k + 1 Then
                                delta(ii, 1) = Pn(2)
                                delta(ii, 2) = Pn(n + 1)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i + 1 And Pj(m) = j And Pk(m) = k Then
                                delta(ii, 1) = Pn(1)
                                delta(ii, 2) = Pn(n + 2)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            ElseIf Pi(m) = i + 1 And Pj(m) = j And Pk(m) = k + 1 Then
                                delta(ii, 1) = Pn(2)
                                delta(ii, 2) = Pn(n + 2)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            End If
                        Next m
                    Else
                        ' General case: the points are reordered so that each shares a cell face
                        ' with the one before, turning them into a polygon chain.
                        If PPN > 3 Then
                            'n̕]\
                            For NN = 2 To PPN
                                n = NN
                                For m = NN To PPN
                                    ' Same Pi with neither point an x-edge means both lie in the
                                    ' plane X(Pi); y and z work alike. For example, a y-edge and a
                                    ' z-edge both starting at i qualify.
                                    If Pi(NN - 1) = Pi(m) And Ash7(NN - 1) <> 1 And Ash7(m) <> 1 Or Pj(NN - 1) = Pj(m) And Ash7(NN - 1) <> 2 And Ash7(m) <> 2 Or Pk(NN - 1) = Pk(m) And Ash7(NN - 1) <> 3 And Ash7(m) <> 3 Then
                                        n = m
                                        ' Setting m to PPN ends the For after this pass with n
                                        ' holding the match. With no match n stays NN, and the
                                        ' swap below does nothing.
                                        m = PPN
                                    End If
                                Next
                                ' Index, position and tag of entry NN trade places with entry n,
                                ' so they stay aligned.
                                g = Pn(NN)
                                d = Pi(NN)
                                e = Pj(NN)
                                ff = Pk(NN)
                                h = Ash7(NN)
                                Pn(NN) = Pn(n)
                                Pi(NN) = Pi(n)
                                Pj(NN) = Pj(n)
                                Pk(NN) = Pk(n)
                                Ash7(NN) = Ash7(n)
                                Pn(n) = g
                                Pi(n) = d
                                Pj(n) = e
                                Pk(n) = ff
                                Ash7(n) = h

                            Next
                        End If

                        '̐
                        '------
                        'xg
                        '------

                        If PPN >= 3 Then
                            delta(ii, 1) = Pn(1)
                            delta(ii, 2) = Pn(2)
                            delta(ii, 3) = Pn(3)
                            ii = ii + 1
                        End If
                        If PPN >= 4 Then
                            For m = 4 To PPN
                                delta(ii, 1) = Pn(1)
                                ' delta(ii-1,3) is the previous Pn(m-1), so neighbouring fan
                                ' triangles share an edge.
                                delta(ii, 2) = delta(ii - 1, 3)
                                delta(ii, 3) = Pn(m)
                                ii = ii + 1
                            Next m
                        End If
                        '------
                        'Ί݂gA lŒfI
                        '------
                    End If
                Next k
EndDemck0:
                '----------------------------------------- TC(i+1,j,k) -----------------------------------------
            Next j
            ' Progress of the triangle pass, scaled over the Nx-1 cell columns.
            Form2.ProgressBar1.Value = i / (Nx - 1) * 100
        Next i

        ' The triangle count for level step cv; rows 1..ii-1 of delta are filled.
        deltaMax(cv) = ii - 1

        ' m is reset to 1 for the optional grid routines; mMax(cv) takes m-1 afterwards, which is
        ' 0 if none of them runs.
        m = 1
        If XGridCk.Checked = True Or ColorGridCk.Checked = True Then Call Calc_X()
        If YGridCk.Checked = True Or ColorGridCk.Checked = True Then Call Calc_Y()
        If ZGridCk.Checked = True Or ColorGridCk.Checked = True Then Call Calc_Z()
        mMax(cv) = m - 1

        ' Overall progress is this step's share of FN.
        Form2.ProgressBar2.Value = cv / FN * 100
    End Sub

End Class
