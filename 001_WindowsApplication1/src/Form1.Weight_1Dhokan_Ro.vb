' Interpolates scattered point values Fp at (Xp, Yp, Zp), for points 1 to idmax, onto every node
' X(i), Y(j), Z(k) of a grid, writing the results into F(i, j, k). Both routines choose each
' node's neighbours the same way: every point within radius Ro, topped up with the nearest points
' beyond Ro until MNP are used, or the MNP nearest of all points when none lies within Ro. Weights
' are 1/(R^2+α^2)^s, with α and s read from the form, and the nearest neighbour is held apart in
' Fm and Wm, so with α = 0 a node sitting on a point takes that point's value. Weight_Average_Ro
' forms a weighted average, while Weight_1Dhokan_Ro gathers weighted moment sums into a(4, 4) and
' b(4) and calls Gauss() to fit a linear function of the offsets. Both share the loop field m and
' advance Form2's progress bar after each X slice.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loop index shared by both routines for scans over the neighbour slots; as a class field its
    ''' value persists between calls.
    ''' </summary>
    Dim m As Long

    ''' <summary>
    ''' Sets F at each node to the weighted average of the node's neighbour values, with the nearest
    ''' neighbour kept apart in Fm and Wm rather than in the sums.
    ''' </summary>
    Sub Weight_Average_Ro()
        ' ReDim without Preserve discards any previous grid; only indices 1..Nx, 1..Ny and 1..Nz
        ' are written.
        ReDim F(Nx, Ny, Nz)
        Dim Rmax As Double
        Dim nmax As Long
        ' Slots 1..MNP hold the distance and point index of neighbours gathered after the radius
        ' search; filling every slot in the no-point-inside path needs idmax to be at least MNP.
        Dim Rall(0 To MNP) As Double, nall(0 To MNP) As Long
        Dim counter As Long
        Dim t1 As Double
        Dim t2 As Double
        α = Val(αT.Text) : s = Val(sT.Text)


        ' counter counts points taken for the current node and must be 0 when a node starts,
        ' because the radius loop reads counter = 0 as "no nearest point yet".
        counter = 0
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    ' Rm starts huge so the first point inside Ro always passes Rm > R and becomes
                    ' the nearest.
                    WF = 0 : Wa = 0 : Rm = 9.0E+150
                    ' With Ro = 0 the radius search is skipped, counter stays 0, and the node
                    ' falls back to its MNP nearest points below.
                    If Ro <> 0 Then
                        For n = 1 To idmax
                            R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                            ' A point at exactly Ro counts as inside.
                            If R <= Ro Then
                                If Rm > R Then
                                    If counter > 0 Then
                                        ' A closer point has arrived, so the previous nearest
                                        ' (index Rmin, distance Rm) moves into the ordinary sums
                                        ' with its own weight before being replaced. With s = 0
                                        ' every weight is 1 and the result is a plain mean.
                                        Wn = 1 / (Rm ^ 2 + α ^ 2) ^ s
                                        WF = WF + Wn * Fp(Rmin)
                                        Wa = Wa + Wn
                                        Rm = R
                                        Rmin = n
                                        Fm = Fp(n)
                                        ' Wm is the reciprocal of the nearest point's weight, kept
                                        ' that way so it is 0, not infinite, when α = 0 and the
                                        ' point lies on the node.
                                        Wm = (Rm ^ 2 + α ^ 2) ^ s
                                    ElseIf counter = 0 Then
                                        Rm = R
                                        Rmin = n
                                        Fm = Fp(n)
                                        Wm = (Rm ^ 2 + α ^ 2) ^ s
                                    End If
                                Else
                                    ' Not closer than the current nearest, so this point goes
                                    ' straight into WF and Wa.
                                    Wn = 1 / (R ^ 2 + α ^ 2) ^ s
                                    WF = WF + Wn * Fp(n)
                                    Wa = Wa + Wn
                                End If
                                counter = counter + 1
                            End If
                        Next n
                    End If

                    ' Fewer than MNP points lay within Ro, so more are gathered; with MNP or more,
                    ' only the points inside Ro are used.
                    If counter < MNP Then
                        ' No point within Ro: keep the MNP nearest of all idmax points in Rall and
                        ' nall.
                        If counter = 0 Then
                            For n = 1 To idmax
                                R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                                ' The first MNP points fill the slots in order, so slot number
                                ' equals point number and Rmin and nmax are slot indices.
                                If n = 1 Then
                                    Rm = R
                                    Rmin = 1
                                    Rmax = R
                                    nmax = 1
                                    Rall(n) = R
                                    nall(n) = n
                                ElseIf n <= MNP Then
                                    If Rm > R Then
                                        Rm = R
                                        Rmin = n
                                    End If
                                    If Rmax < R Then
                                        Rmax = R
                                        nmax = n
                                    End If
                                    Rall(n) = R
                                    nall(n) = n
                                ElseIf MNP < n Then
                                    ' A point closer than the farthest kept one overwrites that
                                    ' slot, then all slots are rescanned for the new nearest and
                                    ' farthest. Example with MNP = 3 and kept distances 4, 9, 6: a
                                    ' point at 5 replaces the 9, leaving 4, 5, 6 with Rmax = 6.
                                    If Rmax > R Then
                                        Rall(nmax) = R
                                        nall(nmax) = n

                                        Rm = Rall(1) : Rmin = 1 : Rmax = Rall(1) : nmax = 1
                                        For m = 2 To MNP
                                            If Rm > Rall(m) Then
                                                Rm = Rall(m)
                                                Rmin = m
                                            End If
                                            If Rmax < Rall(m) Then
                                                Rmax = Rall(m)
                                                nmax = m
                                            End If
                                        Next m
                                    End If
                                End If
                            Next n
                            ' Swap the nearest into slot 1 so it becomes Fm and Wm, and start the
                            ' summation at id = 2 so it is not counted twice.
                            id = 2 : t1 = Rall(1) : t2 = nall(1)
                            Rall(1) = Rall(Rmin) : Rall(Rmin) = t1
                            nall(1) = nall(Rmin) : nall(Rmin) = t2
                            n = nall(1)

                            Rm = Rall(1)
                            Xm = Xp(n) : Ym = Yp(n) : Zm = Zp(n) : Fm = Fp(n)
                            Wm = (Rm ^ 2 + α ^ 2) ^ s
                            u = Xm - X(i) : v = Ym - Y(j) : t = Zm - Z(k)
                        Else
                            ' Points inside Ro are already summed, so slots id = counter+1 to MNP
                            ' receive the nearest points beyond Ro. Example: MNP = 5 with 2 points
                            ' inside gives id = 3, and the 3 closest outer points are added. Each
                            ' outer point is farther than each inner one, so Fm and Wm stay with
                            ' the inner nearest.
                            id = counter + 1 : Rmax = 0 : nmax = id
                            For n = 1 To idmax
                                R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                                If R > Ro Then
                                    ' counter keeps counting outer points; once it passes MNP the
                                    ' slots are full and only replacement of the farthest remains.
                                    counter = counter + 1
                                    If counter <= MNP Then
                                        If Rmax < R Then
                                            Rmax = R
                                            nmax = counter
                                        End If
                                        Rall(counter) = R
                                        nall(counter) = n
                                    ElseIf MNP < counter Then
                                        If Rmax > R Then
                                            Rall(nmax) = R
                                            nall(nmax) = n

                                            ' The rescan covers only slots id..MNP, since slots
                                            ' below id are not filled in this path.
                                            Rmax = Rall(id) : nmax = id
                                            For m = id To MNP
                                                If Rmax < Rall(m) Then
                                                    Rmax = Rall(m)
                                                    nmax = m
                                                End If
                                            Next m
                                        End If
                                    End If
                                End If
                            Next n
                            Rmin = 0
                        End If

                        ' Add the gathered neighbours to the weighted sums.
                        For m = id To MNP
                            R = Rall(m) : n = nall(m)
                            Wn = 1 / (R ^ 2 + α ^ 2) ^ s
                            WF = WF + Wn * Fp(n)
                            Wa = Wa + Wn
                        Next m
                    End If

                    ' Equals (Fm/Wm + WF)/(1/Wm + Wa), the weighted average over all neighbours,
                    ' written so Wm is never a divisor. Example with α = 0, s = 1: nearest at Rm =
                    ' 1 with Fm = 10 gives Wm = 1; one more point at R = 2 with value 20 gives Wa
                    ' = 0.25 and WF = 5, so F = 15/1.25 = 12. If Wm = 0 the result is Fm.
                    F(i, j, k) = (Fm + WF * Wm) / (1 + Wa * Wm)
                    ' Reset so the next node's radius loop starts with no nearest point.
                    counter = 0

                Next k
            Next j
            ' Percentage of X slices done, converted to the bar's integer Value; it reaches 100 at
            ' i = Nx.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
    End Sub


    ''' <summary>
    ''' Same neighbour choice as Weight_Average_Ro, but it fits a value plus a linear change in x, y
    ''' and z around each node from weighted moment sums, solving a 4 by 4 system with Gauss();
    ''' CheckBox1 selects one of two ways to build the system.
    ''' </summary>
    Sub Weight_1Dhokan_Ro()
        ' a and b are the class-level system that Gauss() works on; only indices 1 to 4 are
        ' filled.
        ReDim a(4, 4), b(4)
        ReDim F(Nx, Ny, Nz)
        Dim Rmax As Double
        Dim nmax As Long
        Dim Rall(0 To MNP) As Double, nall(0 To MNP) As Long
        Dim counter As Long
        Dim t1 As Double
        Dim t2 As Double

        counter = 0
        ' Order of the system; the node value is read from row and column nn.
        nn = 4
        α = Val(αT.Text) : s = Val(sT.Text)


        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    ' Per-node sums: Wa of weights, WX, WY, WZ of weighted offsets from the node,
                    ' WXX to WYZ of weighted offset products, and WF, WXF, WYF, WZF of weighted
                    ' values and value-times-offset.
                    WX = 0 : WY = 0 : WZ = 0 : WXX = 0
                    WXY = 0 : WXZ = 0 : WYY = 0 : WYZ = 0
                    WZZ = 0 : WF = 0 : WXF = 0 : WYF = 0
                    WZF = 0
                    Wa = 0
                    If Ro <> 0 Then
                        For n = 1 To idmax
                            R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                            If R <= Ro Then
                                ' The first point inside Ro becomes the nearest unconditionally,
                                ' so Rm needs no reset between nodes; u, v and t hold its offset
                                ' from the node.
                                If counter = 0 Then
                                    Rm = R : Rmin = n : Xm = Xp(n) : Ym = Yp(n) : Zm = Zp(n) : Fm = Fp(n)
                                    Wm = (Rm ^ 2 + α ^ 2) ^ s
                                    u = Xm - X(i) : v = Ym - Y(j) : t = Zm - Z(k)

                                ElseIf counter > 0 Then
                                    If Rm > R Then
                                        ' The previous nearest enters every moment sum with its
                                        ' own weight before the closer point takes its place.
                                        Wn = 1 / (Rm ^ 2 + α ^ 2) ^ s
                                        Wa = Wa + Wn
                                        WX = WX + Wn * (Xp(Rmin) - X(i))
                                        WXX = WXX + Wn * (Xp(Rmin) - X(i)) * (Xp(Rmin) - X(i))
                                        WY = WY + Wn * (Yp(Rmin) - Y(j))
                                        WYY = WYY + Wn * (Yp(Rmin) - Y(j)) * (Yp(Rmin) - Y(j))
                                        WZ = WZ + Wn * (Zp(Rmin) - Z(k))
                                        WZZ = WZZ + Wn * (Zp(Rmin) - Z(k)) ^ 2
                                        WXY = WXY + Wn * (Xp(Rmin) - X(i)) * (Yp(Rmin) - Y(j))
                                        WXZ = WXZ + Wn * (Zp(Rmin) - Z(k)) * (Xp(Rmin) - X(i))
                                        WYZ = WYZ + Wn * (Zp(Rmin) - Z(k)) * (Yp(Rmin) - Y(j))
                                        WF = WF + Wn * Fp(Rmin)
                                        WXF = WXF + Wn * Fp(Rmin) * (Xp(Rmin) - X(i))
                                        WYF = WYF + Wn * Fp(Rmin) * (Yp(Rmin) - Y(j))
                                        WZF = WZF + Wn * Fp(Rmin) * (Zp(Rmin) - Z(k))

                                        Rm = R : Rmin = n : Xm = Xp(n) : Ym = Yp(n) : Zm = Zp(n) : Fm = Fp(n)
                                        Wm = (Rm ^ 2 + α ^ 2) ^ s
                                        u = Xm - X(i) : v = Ym - Y(j) : t = Zm - Z(k)
                                    Else
                                        ' Not closer than the nearest, so the point is added to
                                        ' every sum.
                                        Wn = 1 / (R ^ 2 + α ^ 2) ^ s
                                        Wa = Wa + Wn
                                        WX = WX + Wn * (Xp(n) - X(i))
                                        WXX = WXX + Wn * (Xp(n) - X(i)) * (Xp(n) - X(i))
                                        WY = WY + Wn * (Yp(n) - Y(j))
                                        WYY = WYY + Wn * (Yp(n) - Y(j)) * (Yp(n) - Y(j))
                                        WZ = WZ + Wn * (Zp(n) - Z(k))
                                        WZZ = WZZ + Wn * (Zp(n) - Z(k)) ^ 2
                                        WXY = WXY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j))
                                        WXZ = WXZ + Wn * (Zp(n) - Z(k)) * (Xp(n) - X(i))
                                        WYZ = WYZ + Wn * (Zp(n) - Z(k)) * (Yp(n) - Y(j))
                                        WF = WF + Wn * Fp(n)
                                        WXF = WXF + Wn * Fp(n) * (Xp(n) - X(i))
                                        WYF = WYF + Wn * Fp(n) * (Yp(n) - Y(j))
                                        WZF = WZF + Wn * Fp(n) * (Zp(n) - Z(k))
                                    End If
                                End If
                                counter = counter + 1
                            End If
                        Next n
                    End If

                    ' Neighbours are topped up exactly as in Weight_Average_Ro, including the
                    ' nearest being swapped into slot 1.
                    If counter < MNP Then
                        If counter = 0 Then
                            For n = 1 To idmax
                                R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                                If n = 1 Then
                                    Rm = R
                                    Rmin = 1
                                    Rmax = R
                                    nmax = 1
                                    Rall(n) = R
                                    nall(n) = n
                                ElseIf n <= MNP Then
                                    If Rm > R Then
                                        Rm = R
                                        Rmin = n
                                    End If
                                    If Rmax < R Then
                                        Rmax = R
                                        nmax = n
                                    End If
                                    Rall(n) = R
                                    nall(n) = n
                                ElseIf MNP < n Then
                                    If Rmax > R Then
                                        Rall(nmax) = R
                                        nall(nmax) = n

                                        Rm = Rall(1) : Rmin = 1 : Rmax = Rall(1) : nmax = 1
                                        For m = 2 To MNP
                                            If Rm > Rall(m) Then
                                                Rm = Rall(m)
                                                Rmin = m
                                            End If
                                            If Rmax < Rall(m) Then
                                                Rmax = Rall(m)
                                                nmax = m
                                            End If
                                        Next m
                                    End If
                                End If
                            Next n
                            id = 2 : t1 = Rall(1) : t2 = nall(1)
                            Rall(1) = Rall(Rmin) : Rall(Rmin) = t1
                            nall(1) = nall(Rmin) : nall(Rmin) = t2
                            n = nall(1)

                            Rm = Rall(1)
                            Xm = Xp(n) : Ym = Yp(n) : Zm = Zp(n) : Fm = Fp(n)
                            Wm = (Rm ^ 2 + α ^ 2) ^ s
                            ' Offset of the nearest neighbour from the node, used by both system
                            ' builders below.
                            u = Xm - X(i) : v = Ym - Y(j) : t = Zm - Z(k)
                        Else
                            id = counter + 1 : Rmax = 0 : nmax = id
                            For n = 1 To idmax
                                R = ((Xp(n) - X(i)) ^ 2 + (Yp(n) - Y(j)) ^ 2 + (Zp(n) - Z(k)) ^ 2) ^ 0.5
                                If R > Ro Then
                                    counter = counter + 1
                                    If counter <= MNP Then
                                        If Rmax < R Then
                                            Rmax = R
                                            nmax = counter
                                        End If
                                        Rall(counter) = R
                                        nall(counter) = n
                                    ElseIf MNP < counter Then
                                        If Rmax > R Then
                                            Rall(nmax) = R
                                            nall(nmax) = n

                                            Rmax = Rall(id) : nmax = id
                                            For m = id To MNP
                                                If Rmax < Rall(m) Then
                                                    Rmax = Rall(m)
                                                    nmax = m
                                                End If
                                            Next m
                                        End If
                                    End If
                                End If
                            Next n
                            Rmin = 0
                        End If

                        ' Extra neighbours enter the same moment sums as the points inside Ro.
                        For m = id To MNP
                            R = Rall(m) : n = nall(m)
                            Wn = 1 / (R ^ 2 + α ^ 2) ^ s
                            Wa = Wa + Wn
                            WX = WX + Wn * (Xp(n) - X(i))
                            WXX = WXX + Wn * (Xp(n) - X(i)) * (Xp(n) - X(i))
                            WY = WY + Wn * (Yp(n) - Y(j))
                            WYY = WYY + Wn * (Yp(n) - Y(j)) * (Yp(n) - Y(j))
                            WZ = WZ + Wn * (Zp(n) - Z(k))
                            WZZ = WZZ + Wn * (Zp(n) - Z(k)) ^ 2
                            WXY = WXY + Wn * (Xp(n) - X(i)) * (Yp(n) - Y(j))
                            WXZ = WXZ + Wn * (Zp(n) - Z(k)) * (Xp(n) - X(i))
                            WYZ = WYZ + Wn * (Zp(n) - Z(k)) * (Yp(n) - Y(j))
                            WF = WF + Wn * Fp(n)
                            WXF = WXF + Wn * Fp(n) * (Xp(n) - X(i))
                            WYF = WYF + Wn * Fp(n) * (Yp(n) - Y(j))
                            WZF = WZF + Wn * Fp(n) * (Zp(n) - Z(k))
                        Next m
                    End If


                    ' Unchecked: the system combines the moment sums with the nearest point's
                    ' offset, value Fm and Wm; a node on the nearest point (u = v = t = 0) takes
                    ' Fm directly and skips the divisions below.
                    If CheckBox1.Checked = False Then
                        If u = 0 And v = 0 And t = 0 Then
                            F(i, j, k) = Fm
                        Else
                            ' Divide by whichever offset component has the largest magnitude, with
                            ' ties going to u and then v; since the offsets are not all zero, that
                            ' divisor is nonzero. The three branches build the same equations with
                            ' the roles of x, y, z and the rows permuted.
                            If Math.Abs(u) >= Math.Abs(v) And Math.Abs(u) >= Math.Abs(t) Then
                                a(2, 4) = u * Wa - WX
                                a(2, 2) = 1 + Wm * WX / u
                                a(2, 3) = WY - v / u * WX
                                a(2, 1) = WZ - t / u * WX
                                a(1, 4) = u * WX - WXX
                                a(1, 2) = u + Wm * WXX / u
                                a(1, 3) = WXY - v / u * WXX
                                a(1, 1) = WXZ - t / u * WXX
                                a(3, 4) = u * WY - WXY
                                a(3, 2) = v + Wm * WXY / u
                                a(3, 3) = WYY - v / u * WXY
                                a(3, 1) = WYZ - t / u * WXY
                                a(4, 4) = u * WZ - WXZ
                                a(4, 2) = t + Wm * WXZ / u
                                a(4, 3) = WYZ - v / u * WXZ
                                a(4, 1) = WZZ - t / u * WXZ
                                b(2) = u * WF - Fm * WX
                                b(1) = u * WXF - Fm * WXX
                                b(3) = u * WYF - Fm * WXY
                                b(4) = u * WZF - Fm * WXZ

                            ElseIf Math.Abs(v) >= Math.Abs(u) And Math.Abs(v) >= Math.Abs(t) Then
                                a(3, 4) = v * Wa - WY
                                a(3, 2) = WX - u / v * WY
                                a(3, 3) = 1 + Wm * WY / v
                                a(3, 1) = WZ - t / v * WY
                                a(2, 4) = v * WX - WXY
                                a(2, 2) = WXX - u / v * WXY
                                a(2, 3) = u + Wm * WXY / v
                                a(2, 1) = WXZ - t / v * WXY
                                a(1, 4) = v * WY - WYY
                                a(1, 2) = WXY - u / v * WYY
                                a(1, 3) = v + Wm * WYY / v
                                a(1, 1) = WYZ - t / v * WYY
                                a(4, 4) = v * WZ - WYZ
                                a(4, 2) = WXZ - u / v * WYZ
                                a(4, 3) = t + Wm * WYZ / v
                                a(4, 1) = WZZ - t / v * WYZ
                                b(3) = v * WF - Fm * WY
                                b(2) = v * WXF - Fm * WXY
                                b(1) = v * WYF - Fm * WYY
                                b(4) = v * WZF - Fm * WYZ
                            ElseIf Math.Abs(t) >= Math.Abs(u) And Math.Abs(t) >= Math.Abs(v) Then
                                a(4, 4) = t * Wa - WZ
                                a(4, 2) = WX - u / t * WZ
                                a(4, 3) = WY - v / t * WZ
                                a(4, 1) = 1 + Wm * WZ / t
                                a(2, 4) = t * WX - WXZ
                                a(2, 2) = WXX - u / t * WXZ
                                a(2, 3) = WXY - v / t * WXZ
                                a(2, 1) = u + Wm * WXZ / t
                                a(3, 4) = t * WY - WYZ
                                a(3, 2) = WXY - u / t * WYZ
                                a(3, 3) = WYY - v / t * WYZ
                                a(3, 1) = v + Wm * WYZ / t
                                a(1, 4) = t * WZ - WZZ
                                a(1, 2) = WXZ - u / t * WZZ
                                a(1, 3) = WYZ - v / t * WZZ
                                a(1, 1) = t + Wm * WZZ / t
                                b(4) = t * WF - Fm * WZ
                                b(2) = t * WXF - Fm * WXZ
                                b(3) = t * WYF - Fm * WYZ
                                b(1) = t * WZF - Fm * WZZ
                            End If
                            ' Gauss() works on the shared a and b; the node value is then taken as
                            ' b(nn)/a(nn, nn), column 4 carrying the constant term.
                            Gauss()
                            F(i, j, k) = b(nn) / a(nn, nn)
                        End If

                    ElseIf CheckBox1.Checked = True And Wm = 0 Then
                        ' α = 0 and a point on the node: its weight is infinite, so it gives the value.
                        F(i, j, k) = Fm
                    ElseIf CheckBox1.Checked = True Then
                        ' Checked: weighted least-squares normal equations for c + gx*dx + gy*dy +
                        ' gz*dz with each weight multiplied by Wm, so the nearest point counts 1
                        ' and every other point Wn*Wm. Columns 1 to 4 hold gz, gx, gy and c; rows
                        ' 1 to 4 are the equations for c, x, y and z.
                        a(1, 4) = 1 + Wa * Wm
                        a(1, 2) = u + WX * Wm
                        a(1, 3) = v + WY * Wm
                        a(1, 1) = t + WZ * Wm
                        a(2, 4) = u + WX * Wm
                        a(2, 2) = u ^ 2 + WXX * Wm
                        a(2, 3) = u * v + WXY * Wm
                        a(2, 1) = u * t + WXZ * Wm
                        a(3, 4) = v + WY * Wm
                        a(3, 2) = u * v + WXY * Wm
                        a(3, 3) = v ^ 2 + WYY * Wm
                        a(3, 1) = v * t + WYZ * Wm
                        a(4, 4) = t + WZ * Wm
                        a(4, 2) = u * t + WXZ * Wm
                        a(4, 3) = v * t + WYZ * Wm
                        a(4, 1) = t ^ 2 + WZZ * Wm
                        b(1) = Fm + WF * Wm
                        b(2) = u * Fm + WXF * Wm
                        b(3) = v * Fm + WYF * Wm
                        b(4) = t * Fm + WZF * Wm
                        ' The constant term c is the fitted value at the node, where all offsets
                        ' are zero, and is read from row and column nn after Gauss().
                        Gauss()
                        F(i, j, k) = b(nn) / a(nn, nn)
                    End If

                    ' Reset so the next node's radius loop starts with no nearest point.
                    counter = 0
                Next k
            Next j
            ' Percentage of X slices done, converted to the bar's integer Value.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
    End Sub

End Class
