' Fills the grid array F at indices 1 to Nx, 1 to Ny and 1 to Nz by fitting a ten-term quadratic
' in x, y, z offsets to the scattered samples (xp, yp, zp, Fp). Each sample is weighted by 1/((R²
' + α²)^s). For each grid point it gathers the samples within radius Ro and, when fewer than MNP
' are found, adds the nearest others. The nearest sample used is kept apart as an anchor, while
' the rest feed shared moment sums W*. CheckBox1 picks one of two 10×10 systems in the shared
' arrays a and b, which Gauss solves, and the fit's constant term becomes F(i, j, k).
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Weight_2Dhokan_Ro()

        ' ReDim without Preserve allocates a fresh, zero-filled F on every call; the loops below
        ' start at 1, so the index-0 planes keep the value 0.
        ReDim F(0 To Nx, 0 To Ny, 0 To Nz)

        ' Gauss is called without arguments, so the 10×10 system and its right side reach it only
        ' through these shared arrays; indices 1 to 10 are filled and index 0 is left alone.
        ReDim a(10, 10)
        ReDim b(10)

        ' cnt counts the samples found inside radius Ro for the current grid point; after the
        ' radius search it doubles as the next free slot when the candidate list is topped up, and
        ' it must be 0 when a grid point starts.
        Dim cnt As Long

        ' Rlist holds distances and num the matching sample indices of the candidates used to top
        ' up the set; slots 1 to MNP are used, slot 0 never.
        Dim Rlist(MNP) As Double
        Dim num(MNP) As Long
        ' lmax and longmax track the largest distance in Rlist and its slot, so a closer sample
        ' can replace the farthest candidate without any sorting.
        Dim lmax As Double
        Dim longmax As Long
        ' tmp and tmpN hold slot 1 while the nearest candidate is swapped into it.
        Dim tmp As Double
        Dim tmpN As Double

        cnt = 0
        ' nn is the system size; the read-out b(nn)/a(nn, nn) picks the unknown in column 10.
        nn = 10
        α = Val(αT.Text)
        ' α, read on the line above, and s come from text boxes through Val, which yields 0 for
        ' text that does not start with a number; with α = 0 and s > 0 a sample lying exactly on a
        ' grid point gets (0 + 0)^s = 0 as its inverse weight.
        s = Val(sT.Text)
        ' X, Y and Z give the coordinates of each grid line, and every offset below is measured
        ' from the point (X(i), Y(j), Z(k)).
        For i = 1 To Nx
            For j = 1 To Ny
                For k = 1 To Nz
                    ' The moment sums restart for every grid point. Each is Σ Wn times the product
                    ' of the offsets its letters name, e.g. WXXY = Σ Wn·dx²·dy with dx = xp −
                    ' X(i); the highest, such as WXXXX, are needed by the quadratic-by-quadratic
                    ' entries of the systems.
                    Wa = 0
                    WX = 0
                    WY = 0
                    WZ = 0
                    WXY = 0
                    WYZ = 0
                    WXZ = 0
                    WXX = 0
                    WYY = 0
                    WZZ = 0
                    WXXY = 0
                    WXYZ = 0
                    WXXZ = 0
                    WXXX = 0
                    WXYY = 0
                    WXZZ = 0
                    WYYZ = 0
                    WYYY = 0
                    WYZZ = 0
                    WZZZ = 0
                    WXXYY = 0
                    WXYYZ = 0
                    WXXYZ = 0
                    WXXXY = 0
                    WXYYY = 0
                    WXYZZ = 0
                    WYYZZ = 0
                    WYYYZ = 0
                    WYZZZ = 0
                    WXXZZ = 0
                    WXXXZ = 0
                    WXZZZ = 0
                    WXXXX = 0
                    WYYYY = 0
                    WZZZZ = 0
                    ' The value sums pair the sample value with the offset products up to second
                    ' order, e.g. WF = Σ Wn·Fp and WXF = Σ Wn·dx·Fp; they feed the right-hand side
                    ' b.
                    WF = 0
                    WXF = 0
                    WYF = 0
                    WZF = 0
                    WXYF = 0
                    WYZF = 0
                    WXZF = 0
                    WXXF = 0
                    WYYF = 0
                    WZZF = 0

                    ' Ro = 0 switches the radius search off; cnt then stays 0 and the grid point
                    ' falls through to the search over all samples below. A negative Ro finds
                    ' nothing either, since R is never negative.
                    If Ro <> 0 Then

                        For n = 1 To idmax

                            ' Euclidean distance from the grid point to sample n; ^ 0.5 takes the
                            ' square root.
                            R = ((xp(n) - X(i)) ^ 2 + (yp(n) - Y(j)) ^ 2 + (zp(n) - Z(k)) ^ 2) ^ 0.5

                            ' Every sample within Ro, boundary included, is used, so more than MNP
                            ' samples can enter the sums when Ro is large.
                            If R <= Ro Then

                                ' The first in-range sample only becomes the anchor and is not
                                ' added to the sums; Rmin keeps its index so it can still be
                                ' summed if a nearer sample appears.
                                If cnt = 0 Then

                                    Rm = R
                                    Rmin = n
                                    Xm = xp(n)
                                    Ym = yp(n)
                                    Zm = zp(n)
                                    Fm = Fp(n)
                                    ' Wm is the anchor's (R² + α²)^s, the reciprocal of its weight
                                    ' rather than the weight itself; both systems below use it
                                    ' only as a factor.
                                    Wm = ((Rm ^ 2 + α ^ 2) ^ s)

                                    ' u, v and t are the anchor's offsets from the grid point; the
                                    ' unchecked solve divides by the largest of them.
                                    u = Xm - X(i)
                                    v = Ym - Y(j)
                                    t = Zm - Z(k)

                                ElseIf cnt > 0 Then

                                    ' A strictly nearer sample takes over as anchor after the old
                                    ' anchor is added to the sums; equal distances go to the Else
                                    ' branch, so the earlier sample stays anchor. Example with
                                    ' in-range distances 3, 1, 2 in loop order: 3 becomes anchor,
                                    ' 1 demotes 3 into the sums, 2 is summed directly; the sums
                                    ' hold 3 and 2 and the anchor is 1.
                                    If Rm > R Then

                                        ' The weight uses Rm, the demoted anchor's own distance,
                                        ' not the current R, so the old anchor is weighted for
                                        ' where it actually lies.
                                        Wn = 1 / ((Rm ^ 2 + α ^ 2) ^ s)

                                        Wa = Wa + Wn
                                        ' Offsets come from index Rmin, the old anchor, because n
                                        ' is the sample replacing it.
                                        WX = WX + Wn * (xp(Rmin) - X(i))
                                        WY = WY + Wn * (yp(Rmin) - Y(j))
                                        WZ = WZ + Wn * (zp(Rmin) - Z(k))
                                        WXY = WXY + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j))
                                        WYZ = WYZ + Wn * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k))
                                        WXZ = WXZ + Wn * (zp(Rmin) - Z(k)) * (xp(Rmin) - X(i))
                                        WXX = WXX + Wn * (xp(Rmin) - X(i)) ^ 2
                                        WYY = WYY + Wn * (yp(Rmin) - Y(j)) ^ 2
                                        WZZ = WZZ + Wn * (zp(Rmin) - Z(k)) ^ 2
                                        WXXY = WXXY + Wn * (xp(Rmin) - X(i)) ^ 2 * (yp(Rmin) - Y(j))
                                        WXYZ = WXYZ + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k))
                                        WXXZ = WXXZ + Wn * (xp(Rmin) - X(i)) ^ 2 * (zp(Rmin) - Z(k))
                                        WXXX = WXXX + Wn * (xp(Rmin) - X(i)) ^ 3
                                        WXYY = WXYY + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j)) ^ 2
                                        WXZZ = WXZZ + Wn * (xp(Rmin) - X(i)) * (zp(Rmin) - Z(k)) ^ 2
                                        WYYZ = WYYZ + Wn * (yp(Rmin) - Y(j)) ^ 2 * (zp(Rmin) - Z(k))
                                        WYYY = WYYY + Wn * (yp(Rmin) - Y(j)) ^ 3
                                        WYZZ = WYZZ + Wn * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k)) ^ 2
                                        WZZZ = WZZZ + Wn * (zp(Rmin) - Z(k)) ^ 3
                                        WXXYY = WXXYY + Wn * (xp(Rmin) - X(i)) ^ 2 * (yp(Rmin) - Y(j)) ^ 2
                                        WXYYZ = WXYYZ + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j)) ^ 2 * (zp(Rmin) - Z(k))
                                        WXXYZ = WXXYZ + Wn * (xp(Rmin) - X(i)) ^ 2 * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k))
                                        WXXXY = WXXXY + Wn * (xp(Rmin) - X(i)) ^ 3 * (yp(Rmin) - Y(j))
                                        WXYYY = WXYYY + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j)) ^ 3
                                        WXYZZ = WXYZZ + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k)) ^ 2
                                        WYYZZ = WYYZZ + Wn * (yp(Rmin) - Y(j)) ^ 2 * (zp(Rmin) - Z(k)) ^ 2
                                        WYYYZ = WYYYZ + Wn * (yp(Rmin) - Y(j)) ^ 3 * (zp(Rmin) - Z(k))
                                        WYZZZ = WYZZZ + Wn * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k)) ^ 3
                                        WXXZZ = WXXZZ + Wn * (xp(Rmin) - X(i)) ^ 2 * (zp(Rmin) - Z(k)) ^ 2
                                        WXXXZ = WXXXZ + Wn * (xp(Rmin) - X(i)) ^ 3 * (zp(Rmin) - Z(k))
                                        WXZZZ = WXZZZ + Wn * (xp(Rmin) - X(i)) * (zp(Rmin) - Z(k)) ^ 3
                                        WXXXX = WXXXX + Wn * (xp(Rmin) - X(i)) ^ 4
                                        WYYYY = WYYYY + Wn * (yp(Rmin) - Y(j)) ^ 4
                                        WZZZZ = WZZZZ + Wn * (zp(Rmin) - Z(k)) ^ 4

                                        ' The value sums likewise take Fp(Rmin), the old anchor's
                                        ' value.
                                        WF = WF + Wn * Fp(Rmin)
                                        WXF = WXF + Wn * (xp(Rmin) - X(i)) * Fp(Rmin)
                                        WYF = WYF + Wn * (yp(Rmin) - Y(j)) * Fp(Rmin)
                                        WZF = WZF + Wn * (zp(Rmin) - Z(k)) * Fp(Rmin)
                                        WXYF = WXYF + Wn * (xp(Rmin) - X(i)) * (yp(Rmin) - Y(j)) * Fp(Rmin)
                                        WYZF = WYZF + Wn * (yp(Rmin) - Y(j)) * (zp(Rmin) - Z(k)) * Fp(Rmin)
                                        WXZF = WXZF + Wn * (xp(Rmin) - X(i)) * (zp(Rmin) - Z(k)) * Fp(Rmin)
                                        WXXF = WXXF + Wn * (xp(Rmin) - X(i)) ^ 2 * Fp(Rmin)
                                        WYYF = WYYF + Wn * (yp(Rmin) - Y(j)) ^ 2 * Fp(Rmin)
                                        WZZF = WZZF + Wn * (zp(Rmin) - Z(k)) ^ 2 * Fp(Rmin)

                                        ' The anchor data are overwritten only after the old
                                        ' anchor has been summed; doing it first would put the new
                                        ' anchor into the sums and drop the old one.
                                        Rm = R
                                        Rmin = n
                                        Xm = xp(n)
                                        Ym = yp(n)
                                        Zm = zp(n)
                                        Fm = Fp(n)
                                        Wm = ((Rm ^ 2 + α ^ 2) ^ s)

                                        u = Xm - X(i)
                                        v = Ym - Y(j)
                                        t = Zm - Z(k)

                                    Else

                                        ' A sample no nearer than the anchor goes straight into
                                        ' the sums with its own weight.
                                        Wn = 1 / ((R ^ 2 + α ^ 2) ^ s)

                                        Wa = Wa + Wn
                                        WX = WX + Wn * (xp(n) - X(i))
                                        WY = WY + Wn * (yp(n) - Y(j))
                                        WZ = WZ + Wn * (zp(n) - Z(k))
                                        WXY = WXY + Wn * (xp(n) - X(i)) * (yp(n) - Y(j))
                                        WYZ = WYZ + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k))
                                        WXZ = WXZ + Wn * (zp(n) - Z(k)) * (xp(n) - X(i))
                                        WXX = WXX + Wn * (xp(n) - X(i)) ^ 2
                                        WYY = WYY + Wn * (yp(n) - Y(j)) ^ 2
                                        WZZ = WZZ + Wn * (zp(n) - Z(k)) ^ 2
                                        WXXY = WXXY + Wn * (xp(n) - X(i)) ^ 2 * (yp(n) - Y(j))
                                        WXYZ = WXYZ + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) * (zp(n) - Z(k))
                                        WXXZ = WXXZ + Wn * (xp(n) - X(i)) ^ 2 * (zp(n) - Z(k))
                                        WXXX = WXXX + Wn * (xp(n) - X(i)) ^ 3
                                        WXYY = WXYY + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) ^ 2
                                        WXZZ = WXZZ + Wn * (xp(n) - X(i)) * (zp(n) - Z(k)) ^ 2
                                        WYYZ = WYYZ + Wn * (yp(n) - Y(j)) ^ 2 * (zp(n) - Z(k))
                                        WYYY = WYYY + Wn * (yp(n) - Y(j)) ^ 3
                                        WYZZ = WYZZ + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k)) ^ 2
                                        WZZZ = WZZZ + Wn * (zp(n) - Z(k)) ^ 3
                                        WXXYY = WXXYY + Wn * (xp(n) - X(i)) ^ 2 * (yp(n) - Y(j)) ^ 2
                                        WXYYZ = WXYYZ + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) ^ 2 * (zp(n) - Z(k))
                                        WXXYZ = WXXYZ + Wn * (xp(n) - X(i)) ^ 2 * (yp(n) - Y(j)) * (zp(n) - Z(k))
                                        WXXXY = WXXXY + Wn * (xp(n) - X(i)) ^ 3 * (yp(n) - Y(j))
                                        WXYYY = WXYYY + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) ^ 3
                                        WXYZZ = WXYZZ + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) * (zp(n) - Z(k)) ^ 2
                                        WYYZZ = WYYZZ + Wn * (yp(n) - Y(j)) ^ 2 * (zp(n) - Z(k)) ^ 2
                                        WYYYZ = WYYYZ + Wn * (yp(n) - Y(j)) ^ 3 * (zp(n) - Z(k))
                                        WYZZZ = WYZZZ + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k)) ^ 3
                                        WXXZZ = WXXZZ + Wn * (xp(n) - X(i)) ^ 2 * (zp(n) - Z(k)) ^ 2
                                        WXXXZ = WXXXZ + Wn * (xp(n) - X(i)) ^ 3 * (zp(n) - Z(k))
                                        WXZZZ = WXZZZ + Wn * (xp(n) - X(i)) * (zp(n) - Z(k)) ^ 3
                                        WXXXX = WXXXX + Wn * (xp(n) - X(i)) ^ 4
                                        WYYYY = WYYYY + Wn * (yp(n) - Y(j)) ^ 4
                                        WZZZZ = WZZZZ + Wn * (zp(n) - Z(k)) ^ 4

                                        WF = WF + Wn * Fp(n)
                                        WXF = WXF + Wn * (xp(n) - X(i)) * Fp(n)
                                        WYF = WYF + Wn * (yp(n) - Y(j)) * Fp(n)
                                        WZF = WZF + Wn * (zp(n) - Z(k)) * Fp(n)
                                        WXYF = WXYF + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) * Fp(n)
                                        WYZF = WYZF + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k)) * Fp(n)
                                        WXZF = WXZF + Wn * (xp(n) - X(i)) * (zp(n) - Z(k)) * Fp(n)
                                        WXXF = WXXF + Wn * (xp(n) - X(i)) ^ 2 * Fp(n)
                                        WYYF = WYYF + Wn * (yp(n) - Y(j)) ^ 2 * Fp(n)
                                        WZZF = WZZF + Wn * (zp(n) - Z(k)) ^ 2 * Fp(n)

                                    End If

                                End If

                                ' cnt counts every in-range sample including the anchor, so cnt =
                                ' 3 means the anchor plus two summed samples.
                                cnt = cnt + 1

                            End If

                        Next

                    End If

                    ' With fewer than MNP samples in range, extra samples are added until MNP are
                    ' in play, anchor included. With cnt ≥ MNP this block is skipped and only the
                    ' in-range samples are used.
                    If cnt < MNP Then

                        ' No sample in range, or Ro = 0: the MNP nearest of all samples are kept,
                        ' the nearest of them becomes the anchor and the rest are summed.
                        If cnt = 0 Then

                            ' Single pass over all samples that keeps the MNP smallest distances
                            ' in Rlist and num without sorting.
                            For n = 1 To idmax

                                ' Distances are recomputed here; in this branch nothing from the
                                ' radius search is reused.
                                R = ((xp(n) - X(i)) ^ 2 + (yp(n) - Y(j)) ^ 2 + (zp(n) - Z(k)) ^ 2) ^ 0.5

                                ' Sample 1 seeds both the nearest tracker (Rm, Rmin) and the
                                ' farthest tracker (lmax, longmax).
                                If n = 1 Then

                                    Rm = R
                                    Rmin = 1
                                    lmax = R
                                    longmax = 1
                                    Rlist(n) = R
                                    num(n) = n

                                ElseIf n <= MNP Then

                                    ' While slots 1 to MNP are filling, slot index and sample
                                    ' index are equal, so Rmin and longmax can hold n directly;
                                    ' the strict comparisons keep the earlier sample on ties.
                                    If Rm > R Then
                                        Rm = R
                                        Rmin = n
                                    End If
                                    If lmax < R Then
                                        lmax = R
                                        longmax = n
                                    End If
                                    Rlist(n) = R
                                    num(n) = n

                                ElseIf MNP < n Then

                                    ' Once the list is full, a sample replaces the farthest
                                    ' candidate only if it is strictly nearer; an equally distant
                                    ' sample is dropped.
                                    If lmax > R Then

                                        Rlist(longmax) = R
                                        num(longmax) = n
                                        ' A replacement can change both the nearest and the
                                        ' farthest slot, so both are found again by scanning slots
                                        ' 1 to MNP; from here on Rmin and longmax are slot
                                        ' indices. Example with MNP = 3 and distances 5, 2, 7, 4:
                                        ' the list is 5, 2, 7 with the farthest in slot 3; the 4
                                        ' replaces the 7, giving 5, 2, 4 with the nearest in slot
                                        ' 2 and the farthest in slot 1.
                                        Rm = Rlist(1)
                                        Rmin = 1
                                        lmax = Rlist(1)
                                        longmax = 1
                                        For m = 2 To MNP
                                            If Rm > Rlist(m) Then
                                                Rm = Rlist(m)
                                                Rmin = m
                                            End If
                                            If lmax < Rlist(m) Then
                                                lmax = Rlist(m)
                                                longmax = m
                                            End If
                                        Next

                                    End If

                                End If

                            Next

                            ' id = 2 makes the summing loop skip slot 1, which is about to hold
                            ' the anchor.
                            id = 2
                            ' The nearest candidate is swapped into slot 1 so the anchor sits
                            ' outside the summed range id to MNP; when Rmin is already 1 the swap
                            ' changes nothing.
                            tmp = Rlist(1)
                            tmpN = num(1)
                            Rlist(1) = Rlist(Rmin)
                            Rlist(Rmin) = tmp
                            num(1) = num(Rmin)
                            num(Rmin) = tmpN
                            ' n now holds the anchor's sample index from num(1), and the anchor
                            ' fields and offsets u, v, t are set from it as in the radius search.
                            n = num(1)
                            Rm = Rlist(1)
                            Xm = xp(n)
                            Ym = yp(n)
                            Zm = zp(n)
                            Fm = Fp(n)
                            Wm = ((Rm ^ 2 + α ^ 2) ^ s)

                            u = Xm - X(i)
                            v = Ym - Y(j)
                            t = Zm - Z(k)

                        Else


                            ' Some samples were in range: cnt carries on as the slot counter, so
                            ' outside candidates fill slots cnt + 1 to MNP and the total used
                            ' comes to MNP. Example: MNP = 10 and cnt = 3 give id = 4 and seven
                            ' slots for the nearest samples beyond Ro. Starting lmax at 0 lets the
                            ' first candidate set the farthest.
                            id = cnt + 1 : lmax = 0 : longmax = id

                            For n = 1 To idmax

                                R = ((xp(n) - X(i)) ^ 2 + (yp(n) - Y(j)) ^ 2 + (zp(n) - Z(k)) ^ 2) ^ 0.5

                                ' Only samples beyond Ro are candidates; those within Ro are
                                ' already summed or are the anchor.
                                If R > Ro Then
                                    cnt = cnt + 1

                                    ' While slots remain free, the sample takes the next one and
                                    ' the farthest tracker is updated.
                                    If cnt <= MNP Then
                                        If lmax < R Then
                                            lmax = R
                                            longmax = cnt
                                        End If
                                        Rlist(cnt) = R
                                        num(cnt) = n
                                    ElseIf MNP < cnt Then
                                        ' When the slots are full, a strictly nearer sample
                                        ' replaces the farthest candidate.
                                        If lmax > R Then
                                            Rlist(longmax) = R
                                            num(longmax) = n


                                            ' The farthest is searched again over slots id to MNP
                                            ' only, since slots below id are never written in this
                                            ' branch.
                                            lmax = Rlist(id)
                                            longmax = id
                                            For m = id To MNP
                                                If lmax < Rlist(m) Then
                                                    lmax = Rlist(m)
                                                    longmax = m
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                            Next

                            ' Rmin is cleared; the anchor from the radius search stays in Xm, Ym,
                            ' Zm, Fm, Wm and u, v, t.
                            Rmin = 0

                        End If

                        ' Slots id to MNP are added to the sums with the same weight formula as
                        ' the radius search. In the all-samples case that means slots 2 to MNP; in
                        ' the top-up case only the samples beyond Ro, because those inside were
                        ' summed already.
                        For m = id To MNP


                            ' R and n are reloaded from the lists; n is the sample index, not the
                            ' slot.
                            R = Rlist(m)
                            n = num(m)


                            ' Example: α = 1 and s = 1 at R = 2 give Wn = 1/(4 + 1) = 0.2; with s
                            ' > 0 a larger s makes distant samples fall off faster.
                            Wn = 1 / ((R ^ 2 + α ^ 2) ^ s)

                            Wa = Wa + Wn
                            WX = WX + Wn * (xp(n) - X(i))
                            WY = WY + Wn * (yp(n) - Y(j))
                            WZ = WZ + Wn * (zp(n) - Z(k))
                            WXY = WXY + Wn * (xp(n) - X(i)) * (yp(n) - Y(j))
                            WYZ = WYZ + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k))
                            WXZ = WXZ + Wn * (zp(n) - Z(k)) * (xp(n) - X(i))
                            WXX = WXX + Wn * (xp(n) - X(i)) ^ 2
                            WYY = WYY + Wn * (yp(n) - Y(j)) ^ 2
                            WZZ = WZZ + Wn * (zp(n) - Z(k)) ^ 2
                            WXXY = WXXY + Wn * (xp(n) - X(i)) ^ 2 * (yp(n) - Y(j))
                            WXYZ = WXYZ + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) * (zp(n) - Z(k))
                            WXXZ = WXXZ + Wn * (xp(n) - X(i)) ^ 2 * (zp(n) - Z(k))
                            WXXX = WXXX + Wn * (xp(n) - X(i)) ^ 3
                            WXYY = WXYY + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) ^ 2
                            WXZZ = WXZZ + Wn * (xp(n) - X(i)) * (zp(n) - Z(k)) ^ 2
                            WYYZ = WYYZ + Wn * (yp(n) - Y(j)) ^ 2 * (zp(n) - Z(k))
                            WYYY = WYYY + Wn * (yp(n) - Y(j)) ^ 3
                            WYZZ = WYZZ + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k)) ^ 2
                            WZZZ = WZZZ + Wn * (zp(n) - Z(k)) ^ 3
                            WXXYY = WXXYY + Wn * (xp(n) - X(i)) ^ 2 * (yp(n) - Y(j)) ^ 2
                            WXYYZ = WXYYZ + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) ^ 2 * (zp(n) - Z(k))
                            WXXYZ = WXXYZ + Wn * (xp(n) - X(i)) ^ 2 * (yp(n) - Y(j)) * (zp(n) - Z(k))
                            WXXXY = WXXXY + Wn * (xp(n) - X(i)) ^ 3 * (yp(n) - Y(j))
                            WXYYY = WXYYY + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) ^ 3
                            WXYZZ = WXYZZ + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) * (zp(n) - Z(k)) ^ 2
                            WYYZZ = WYYZZ + Wn * (yp(n) - Y(j)) ^ 2 * (zp(n) - Z(k)) ^ 2
                            WYYYZ = WYYYZ + Wn * (yp(n) - Y(j)) ^ 3 * (zp(n) - Z(k))
                            WYZZZ = WYZZZ + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k)) ^ 3
                            WXXZZ = WXXZZ + Wn * (xp(n) - X(i)) ^ 2 * (zp(n) - Z(k)) ^ 2
                            WXXXZ = WXXXZ + Wn * (xp(n) - X(i)) ^ 3 * (zp(n) - Z(k))
                            WXZZZ = WXZZZ + Wn * (xp(n) - X(i)) * (zp(n) - Z(k)) ^ 3
                            WXXXX = WXXXX + Wn * (xp(n) - X(i)) ^ 4
                            WYYYY = WYYYY + Wn * (yp(n) - Y(j)) ^ 4
                            WZZZZ = WZZZZ + Wn * (zp(n) - Z(k)) ^ 4

                            WF = WF + Wn * Fp(n)
                            WXF = WXF + Wn * (xp(n) - X(i)) * Fp(n)
                            WYF = WYF + Wn * (yp(n) - Y(j)) * Fp(n)
                            WZF = WZF + Wn * (zp(n) - Z(k)) * Fp(n)
                            WXYF = WXYF + Wn * (xp(n) - X(i)) * (yp(n) - Y(j)) * Fp(n)
                            WYZF = WYZF + Wn * (yp(n) - Y(j)) * (zp(n) - Z(k)) * Fp(n)
                            WXZF = WXZF + Wn * (xp(n) - X(i)) * (zp(n) - Z(k)) * Fp(n)
                            WXXF = WXXF + Wn * (xp(n) - X(i)) ^ 2 * Fp(n)
                            WYYF = WYYF + Wn * (yp(n) - Y(j)) ^ 2 * Fp(n)
                            WZZF = WZZF + Wn * (zp(n) - Z(k)) ^ 2 * Fp(n)

                        Next

                    End If

                    ' Unchecked: the system is built from sums measured against the anchor, and
                    ' the column for the linear term along the anchor's largest offset is replaced
                    ' by a column that carries Wm.
                    If CheckBox1.Checked = False Then

                        ' When the anchor lies on the grid point all three offsets are 0, none can
                        ' serve as a divisor, and the anchor's value is taken as is.
                        If u = 0 And v = 0 And t = 0 Then

                            F(i, j, k) = Fm

                        Else

                            ' Picks the axis with the largest anchor offset as divisor. Because
                            ' the on-node case was ruled out just above, that offset is nonzero,
                            ' and ratios such as v/u stay between −1 and 1. Ties go to u, then v,
                            ' then t, so the last ElseIf is always true when it is reached.
                            If Math.Abs(u) >= Math.Abs(v) And Math.Abs(u) >= Math.Abs(t) Then

                                ' Column 10 holds the constant term. Row r stands for a basis term
                                ' φ_r of the fit (constant, x, y, z, xy, yz, xz, xx, yy, zz), with
                                ' the constant and x rows in rows 2 and 1 here; its column-10
                                ' entry is u·Σ Wn·φ_r − Σ Wn·x·φ_r. Example: u = 2 and one summed
                                ' sample with dx = 1, Wn = 0.5 give a(2, 10) = 2·0.5 − 0.5·1 =
                                ' 0.5.
                                a(2, 10) = u * Wa - WX
                                a(1, 10) = u * WX - WXX
                                a(3, 10) = u * WY - WXY
                                a(4, 10) = u * WZ - WXZ
                                a(5, 10) = u * WXY - WXXY
                                a(6, 10) = u * WYZ - WXYZ
                                a(7, 10) = u * WXZ - WXXZ
                                a(8, 10) = u * WXX - WXXX
                                a(9, 10) = u * WYY - WXYY
                                a(10, 10) = u * WZZ - WXZZ

                                ' Column 2, the x-linear slot, is replaced: each entry is φ_r at
                                ' the anchor plus Wm·Σ Wn·φ_r·x / u, and it is the only column in
                                ' this branch that carries Wm.
                                a(2, 2) = 1 + Wm * WX / u
                                a(1, 2) = u + Wm * WXX / u
                                a(3, 2) = v + Wm * WXY / u
                                a(4, 2) = t + Wm * WXZ / u
                                a(5, 2) = u * v + Wm * WXXY / u
                                a(6, 2) = v * t + Wm * WXYZ / u
                                a(7, 2) = u * t + Wm * WXXZ / u
                                a(8, 2) = u ^ 2 + Wm * WXXX / u
                                a(9, 2) = v ^ 2 + Wm * WXYY / u
                                a(10, 2) = t ^ 2 + Wm * WXZZ / u

                                ' Columns 3 to 9 and 1 hold the remaining terms ψ (y, z, xy, yz,
                                ' xz, xx, yy, zz), each entry being Σ Wn·φ_r·(ψ − ψ_anchor·x/u)
                                ' with ψ_anchor taken from u, v, t; for ψ = y in the constant row
                                ' that is WY − (v/u)·WX.
                                a(2, 3) = WY - v / u * WX
                                a(1, 3) = WXY - v / u * WXX
                                a(3, 3) = WYY - v / u * WXY
                                a(4, 3) = WYZ - v / u * WXZ
                                a(5, 3) = WXYY - v / u * WXXY
                                a(6, 3) = WYYZ - v / u * WXYZ
                                a(7, 3) = WXYZ - v / u * WXXZ
                                a(8, 3) = WXXY - v / u * WXXX
                                a(9, 3) = WYYY - v / u * WXYY
                                a(10, 3) = WYZZ - v / u * WXZZ

                                a(2, 4) = WZ - t / u * WX
                                a(1, 4) = WXZ - t / u * WXX
                                a(3, 4) = WYZ - t / u * WXY
                                a(4, 4) = WZZ - t / u * WXZ
                                a(5, 4) = WXYZ - t / u * WXXY
                                a(6, 4) = WYZZ - t / u * WXYZ
                                a(7, 4) = WXZZ - t / u * WXXZ
                                a(8, 4) = WXXZ - t / u * WXXX
                                a(9, 4) = WYYZ - t / u * WXYY
                                a(10, 4) = WZZZ - t / u * WXZZ

                                ' For xy the anchor term u·v divided by u reduces to v, so no
                                ' division appears; xz (to t) and xx (to u) reduce the same way.
                                a(2, 5) = WXY - v * WX
                                a(1, 5) = WXXY - v * WXX
                                a(3, 5) = WXYY - v * WXY
                                a(4, 5) = WXYZ - v * WXZ
                                a(5, 5) = WXXYY - v * WXXY
                                a(6, 5) = WXYYZ - v * WXYZ
                                a(7, 5) = WXXYZ - v * WXXZ
                                a(8, 5) = WXXXY - v * WXXX
                                a(9, 5) = WXYYY - v * WXYY
                                a(10, 5) = WXYZZ - v * WXZZ

                                a(2, 6) = WYZ - v * t / u * WX
                                a(1, 6) = WXYZ - v * t / u * WXX
                                a(3, 6) = WYYZ - v * t / u * WXY
                                a(4, 6) = WYZZ - v * t / u * WXZ
                                a(5, 6) = WXYYZ - v * t / u * WXXY
                                a(6, 6) = WYYZZ - v * t / u * WXYZ
                                a(7, 6) = WXYZZ - v * t / u * WXXZ
                                a(8, 6) = WXXYZ - v * t / u * WXXX
                                a(9, 6) = WYYYZ - v * t / u * WXYY
                                a(10, 6) = WYZZZ - v * t / u * WXZZ

                                a(2, 7) = WXZ - t * WX
                                a(1, 7) = WXXZ - t * WXX
                                a(3, 7) = WXYZ - t * WXY
                                a(4, 7) = WXZZ - t * WXZ
                                a(5, 7) = WXXYZ - t * WXXY
                                a(6, 7) = WXYZZ - t * WXYZ
                                a(7, 7) = WXXZZ - t * WXXZ
                                a(8, 7) = WXXXZ - t * WXXX
                                a(9, 7) = WXYYZ - t * WXYY
                                a(10, 7) = WXZZZ - t * WXZZ

                                a(2, 8) = WXX - u * WX
                                a(1, 8) = WXXX - u * WXX
                                a(3, 8) = WXXY - u * WXY
                                a(4, 8) = WXXZ - u * WXZ
                                a(5, 8) = WXXXY - u * WXXY
                                a(6, 8) = WXXYZ - u * WXYZ
                                a(7, 8) = WXXXZ - u * WXXZ
                                a(8, 8) = WXXXX - u * WXXX
                                a(9, 8) = WXXYY - u * WXYY
                                a(10, 8) = WXXZZ - u * WXZZ

                                ' For yy the anchor term v² stays divided by u, giving Σ
                                ' Wn·φ_r·(y² − v²·x/u).
                                a(2, 9) = WYY - v ^ 2 / u * WX
                                a(1, 9) = WXYY - v ^ 2 / u * WXX
                                a(3, 9) = WYYY - v ^ 2 / u * WXY
                                a(4, 9) = WYYZ - v ^ 2 / u * WXZ
                                a(5, 9) = WXYYY - v ^ 2 / u * WXXY
                                a(6, 9) = WYYYZ - v ^ 2 / u * WXYZ
                                a(7, 9) = WXYYZ - v ^ 2 / u * WXXZ
                                a(8, 9) = WXXYY - v ^ 2 / u * WXXX
                                a(9, 9) = WYYYY - v ^ 2 / u * WXYY
                                a(10, 9) = WYYZZ - v ^ 2 / u * WXZZ

                                ' Column 1 holds the zz term, matching the layout of the checked
                                ' system, where the constant and zz columns trade places.
                                a(2, 1) = WZZ - t ^ 2 / u * WX
                                a(1, 1) = WXZZ - t ^ 2 / u * WXX
                                a(3, 1) = WYZZ - t ^ 2 / u * WXY
                                a(4, 1) = WZZZ - t ^ 2 / u * WXZ
                                a(5, 1) = WXYZZ - t ^ 2 / u * WXXY
                                a(6, 1) = WYZZZ - t ^ 2 / u * WXYZ
                                a(7, 1) = WXZZZ - t ^ 2 / u * WXXZ
                                a(8, 1) = WXXZZ - t ^ 2 / u * WXXX
                                a(9, 1) = WYYZZ - t ^ 2 / u * WXYY
                                a(10, 1) = WZZZZ - t ^ 2 / u * WXZZ

                                ' Right side: u·Σ Wn·φ_r·Fp − Fm·Σ Wn·φ_r·x, scaled by u like
                                ' column 10. With the sample from the column-10 example, Fp = 3
                                ' and Fm = 5: b(2) = 2·0.5·3 − 5·0.5·1 = 0.5.
                                b(2) = u * WF - Fm * WX
                                b(1) = u * WXF - Fm * WXX
                                b(3) = u * WYF - Fm * WXY
                                b(4) = u * WZF - Fm * WXZ
                                b(5) = u * WXYF - Fm * WXXY
                                b(6) = u * WYZF - Fm * WXYZ
                                b(7) = u * WXZF - Fm * WXXZ
                                b(8) = u * WXXF - Fm * WXXX
                                b(9) = u * WYYF - Fm * WXYY
                                b(10) = u * WZZF - Fm * WXZZ

                            ElseIf Math.Abs(v) >= Math.Abs(u) And Math.Abs(v) >= Math.Abs(t) Then

                                ' Same construction with v as divisor: the constant and y rows sit
                                ' in rows 3 and 1, and column 3, the y-linear slot, becomes the Wm
                                ' column.
                                a(3, 10) = v * Wa - WY
                                a(2, 10) = v * WX - WXY
                                a(1, 10) = v * WY - WYY
                                a(4, 10) = v * WZ - WYZ
                                a(5, 10) = v * WXY - WXYY
                                a(6, 10) = v * WYZ - WYYZ
                                a(7, 10) = v * WXZ - WXYZ
                                a(8, 10) = v * WXX - WXXY
                                a(9, 10) = v * WYY - WYYY
                                a(10, 10) = v * WZZ - WYZZ

                                ' Column 2 now holds the x term reduced against y: Σ Wn·φ_r·(x −
                                ' u·y/v).
                                a(3, 2) = WX - u / v * WY
                                a(2, 2) = WXX - u / v * WXY
                                a(1, 2) = WXY - u / v * WYY
                                a(4, 2) = WXZ - u / v * WYZ
                                a(5, 2) = WXXY - u / v * WXYY
                                a(6, 2) = WXYZ - u / v * WYYZ
                                a(7, 2) = WXXZ - u / v * WXYZ
                                a(8, 2) = WXXX - u / v * WXXY
                                a(9, 2) = WXYY - u / v * WYYY
                                a(10, 2) = WXZZ - u / v * WYZZ

                                ' The Wm column of this branch: φ_r at the anchor plus Wm·Σ
                                ' Wn·φ_r·y / v.
                                a(3, 3) = 1 + Wm * WY / v
                                a(2, 3) = u + Wm * WXY / v
                                a(1, 3) = v + Wm * WYY / v
                                a(4, 3) = t + Wm * WYZ / v
                                a(5, 3) = u * v + Wm * WXYY / v
                                a(6, 3) = v * t + Wm * WYYZ / v
                                a(7, 3) = u * t + Wm * WXYZ / v
                                a(8, 3) = u ^ 2 + Wm * WXXY / v
                                a(9, 3) = v ^ 2 + Wm * WYYY / v
                                a(10, 3) = t ^ 2 + Wm * WYZZ / v

                                a(3, 4) = WZ - t / v * WY
                                a(2, 4) = WXZ - t / v * WXY
                                a(1, 4) = WYZ - t / v * WYY
                                a(4, 4) = WZZ - t / v * WYZ
                                a(5, 4) = WXYZ - t / v * WXYY
                                a(6, 4) = WYZZ - t / v * WYYZ
                                a(7, 4) = WXZZ - t / v * WXYZ
                                a(8, 4) = WXXZ - t / v * WXXY
                                a(9, 4) = WYYZ - t / v * WYYY
                                a(10, 4) = WZZZ - t / v * WYZZ

                                ' Here xy, yz and yy lose the division, since u·v/v = u, v·t/v = t
                                ' and v²/v = v.
                                a(3, 5) = WXY - u * WY
                                a(2, 5) = WXXY - u * WXY
                                a(1, 5) = WXYY - u * WYY
                                a(4, 5) = WXYZ - u * WYZ
                                a(5, 5) = WXXYY - u * WXYY
                                a(6, 5) = WXYYZ - u * WYYZ
                                a(7, 5) = WXXYZ - u * WXYZ
                                a(8, 5) = WXXXY - u * WXXY
                                a(9, 5) = WXYYY - u * WYYY
                                a(10, 5) = WXYZZ - u * WYZZ

                                a(3, 6) = WYZ - t * WY
                                a(2, 6) = WXYZ - t * WXY
                                a(1, 6) = WYYZ - t * WYY
                                a(4, 6) = WYZZ - t * WYZ
                                a(5, 6) = WXYYZ - t * WXYY
                                a(6, 6) = WYYZZ - t * WYYZ
                                a(7, 6) = WXYZZ - t * WXYZ
                                a(8, 6) = WXXYZ - t * WXXY
                                a(9, 6) = WYYYZ - t * WYYY
                                a(10, 6) = WYZZZ - t * WYZZ

                                a(3, 7) = WXZ - u * t / v * WY
                                a(2, 7) = WXXZ - u * t / v * WXY
                                a(1, 7) = WXYZ - u * t / v * WYY
                                a(4, 7) = WXZZ - u * t / v * WYZ
                                a(5, 7) = WXXYZ - u * t / v * WXYY
                                a(6, 7) = WXYZZ - u * t / v * WYYZ
                                a(7, 7) = WXXZZ - u * t / v * WXYZ
                                a(8, 7) = WXXXZ - u * t / v * WXXY
                                a(9, 7) = WXYYZ - u * t / v * WYYY
                                a(10, 7) = WXZZZ - u * t / v * WYZZ

                                a(3, 8) = WXX - u ^ 2 / v * WY
                                a(2, 8) = WXXX - u ^ 2 / v * WXY
                                a(1, 8) = WXXY - u ^ 2 / v * WYY
                                a(4, 8) = WXXZ - u ^ 2 / v * WYZ
                                a(5, 8) = WXXXY - u ^ 2 / v * WXYY
                                a(6, 8) = WXXYZ - u ^ 2 / v * WYYZ
                                a(7, 8) = WXXXZ - u ^ 2 / v * WXYZ
                                a(8, 8) = WXXXX - u ^ 2 / v * WXXY
                                a(9, 8) = WXXYY - u ^ 2 / v * WYYY
                                a(10, 8) = WXXZZ - u ^ 2 / v * WYZZ

                                a(3, 9) = WYY - v * WY
                                a(2, 9) = WXYY - v * WXY
                                a(1, 9) = WYYY - v * WYY
                                a(4, 9) = WYYZ - v * WYZ
                                a(5, 9) = WXYYY - v * WXYY
                                a(6, 9) = WYYYZ - v * WYYZ
                                a(7, 9) = WXYYZ - v * WXYZ
                                a(8, 9) = WXXYY - v * WXXY
                                a(9, 9) = WYYYY - v * WYYY
                                a(10, 9) = WYYZZ - v * WYZZ

                                a(3, 1) = WZZ - t ^ 2 / v * WY
                                a(2, 1) = WXZZ - t ^ 2 / v * WXY
                                a(1, 1) = WYZZ - t ^ 2 / v * WYY
                                a(4, 1) = WZZZ - t ^ 2 / v * WYZ
                                a(5, 1) = WXYZZ - t ^ 2 / v * WXYY
                                a(6, 1) = WYZZZ - t ^ 2 / v * WYYZ
                                a(7, 1) = WXZZZ - t ^ 2 / v * WXYZ
                                a(8, 1) = WXXZZ - t ^ 2 / v * WXXY
                                a(9, 1) = WYYZZ - t ^ 2 / v * WYYY
                                a(10, 1) = WZZZZ - t ^ 2 / v * WYZZ

                                ' Right side scaled by v, matching column 10.
                                b(3) = v * WF - Fm * WY
                                b(2) = v * WXF - Fm * WXY
                                b(1) = v * WYF - Fm * WYY
                                b(4) = v * WZF - Fm * WYZ
                                b(5) = v * WXYF - Fm * WXYY
                                b(6) = v * WYZF - Fm * WYYZ
                                b(7) = v * WXZF - Fm * WXYZ
                                b(8) = v * WXXF - Fm * WXXY
                                b(9) = v * WYYF - Fm * WYYY
                                b(10) = v * WZZF - Fm * WYZZ

                            ElseIf Math.Abs(t) >= Math.Abs(u) And Math.Abs(t) >= Math.Abs(v) Then

                                ' Same construction with t as divisor: the constant and z rows sit
                                ' in rows 4 and 1, and column 4, the z-linear slot, becomes the Wm
                                ' column.
                                a(4, 10) = t * Wa - WZ
                                a(2, 10) = t * WX - WXZ
                                a(3, 10) = t * WY - WYZ
                                a(1, 10) = t * WZ - WZZ
                                a(5, 10) = t * WXY - WXYZ
                                a(6, 10) = t * WYZ - WYZZ
                                a(7, 10) = t * WXZ - WXZZ
                                a(8, 10) = t * WXX - WXXZ
                                a(9, 10) = t * WYY - WYYZ
                                a(10, 10) = t * WZZ - WZZZ

                                a(4, 2) = WX - u / t * WZ
                                a(2, 2) = WXX - u / t * WXZ
                                a(3, 2) = WXY - u / t * WYZ
                                a(1, 2) = WXZ - u / t * WZZ
                                a(5, 2) = WXXY - u / t * WXYZ
                                a(6, 2) = WXYZ - u / t * WYZZ
                                a(7, 2) = WXXZ - u / t * WXZZ
                                a(8, 2) = WXXX - u / t * WXXZ
                                a(9, 2) = WXYY - u / t * WYYZ
                                a(10, 2) = WXZZ - u / t * WZZZ

                                a(4, 3) = WY - v / t * WZ
                                a(2, 3) = WXY - v / t * WXZ
                                a(3, 3) = WYY - v / t * WYZ
                                a(1, 3) = WYZ - v / t * WZZ
                                a(5, 3) = WXYY - v / t * WXYZ
                                a(6, 3) = WYYZ - v / t * WYZZ
                                a(7, 3) = WXYZ - v / t * WXZZ
                                a(8, 3) = WXXY - v / t * WXXZ
                                a(9, 3) = WYYY - v / t * WYYZ
                                a(10, 3) = WYZZ - v / t * WZZZ

                                ' The Wm column of this branch: φ_r at the anchor plus Wm·Σ
                                ' Wn·φ_r·z / t.
                                a(4, 4) = 1 + Wm * WZ / t
                                a(2, 4) = u + Wm * WXZ / t
                                a(3, 4) = v + Wm * WYZ / t
                                a(1, 4) = t + Wm * WZZ / t
                                a(5, 4) = u * v + Wm * WXYZ / t
                                a(6, 4) = v * t + Wm * WYZZ / t
                                a(7, 4) = u * t + Wm * WXZZ / t
                                a(8, 4) = u ^ 2 + Wm * WXXZ / t
                                a(9, 4) = v ^ 2 + Wm * WYYZ / t
                                a(10, 4) = t ^ 2 + Wm * WZZZ / t

                                a(4, 5) = WXY - u * v / t * WZ
                                a(2, 5) = WXXY - u * v / t * WXZ
                                a(3, 5) = WXYY - u * v / t * WYZ
                                a(1, 5) = WXYZ - u * v / t * WZZ
                                a(5, 5) = WXXYY - u * v / t * WXYZ
                                a(6, 5) = WXYYZ - u * v / t * WYZZ
                                a(7, 5) = WXXYZ - u * v / t * WXZZ
                                a(8, 5) = WXXXY - u * v / t * WXXZ
                                a(9, 5) = WXYYY - u * v / t * WYYZ
                                a(10, 5) = WXYZZ - u * v / t * WZZZ

                                ' Here yz, xz and zz lose the division, since v·t/t = v, u·t/t = u
                                ' and t²/t = t.
                                a(4, 6) = WYZ - v * WZ
                                a(2, 6) = WXYZ - v * WXZ
                                a(3, 6) = WYYZ - v * WYZ
                                a(1, 6) = WYZZ - v * WZZ
                                a(5, 6) = WXYYZ - v * WXYZ
                                a(6, 6) = WYYZZ - v * WYZZ
                                a(7, 6) = WXYZZ - v * WXZZ
                                a(8, 6) = WXXYZ - v * WXXZ
                                a(9, 6) = WYYYZ - v * WYYZ
                                a(10, 6) = WYZZZ - v * WZZZ

                                a(4, 7) = WXZ - u * WZ
                                a(2, 7) = WXXZ - u * WXZ
                                a(3, 7) = WXYZ - u * WYZ
                                a(1, 7) = WXZZ - u * WZZ
                                a(5, 7) = WXXYZ - u * WXYZ
                                a(6, 7) = WXYZZ - u * WYZZ
                                a(7, 7) = WXXZZ - u * WXZZ
                                a(8, 7) = WXXXZ - u * WXXZ
                                a(9, 7) = WXYYZ - u * WYYZ
                                a(10, 7) = WXZZZ - u * WZZZ

                                a(4, 8) = WXX - u ^ 2 / t * WZ
                                a(2, 8) = WXXX - u ^ 2 / t * WXZ
                                a(3, 8) = WXXY - u ^ 2 / t * WYZ
                                a(1, 8) = WXXZ - u ^ 2 / t * WZZ
                                a(5, 8) = WXXXY - u ^ 2 / t * WXYZ
                                a(6, 8) = WXXYZ - u ^ 2 / t * WYZZ
                                a(7, 8) = WXXXZ - u ^ 2 / t * WXZZ
                                a(8, 8) = WXXXX - u ^ 2 / t * WXXZ
                                a(9, 8) = WXXYY - u ^ 2 / t * WYYZ
                                a(10, 8) = WXXZZ - u ^ 2 / t * WZZZ

                                a(4, 9) = WYY - v ^ 2 / t * WZ
                                a(2, 9) = WXYY - v ^ 2 / t * WXZ
                                a(3, 9) = WYYY - v ^ 2 / t * WYZ
                                a(1, 9) = WYYZ - v ^ 2 / t * WZZ
                                a(5, 9) = WXYYY - v ^ 2 / t * WXYZ
                                a(6, 9) = WYYYZ - v ^ 2 / t * WYZZ
                                a(7, 9) = WXYYZ - v ^ 2 / t * WXZZ
                                a(8, 9) = WXXYY - v ^ 2 / t * WXXZ
                                a(9, 9) = WYYYY - v ^ 2 / t * WYYZ
                                a(10, 9) = WYYZZ - v ^ 2 / t * WZZZ

                                a(4, 1) = WZZ - t * WZ
                                a(2, 1) = WXZZ - t * WXZ
                                a(3, 1) = WYZZ - t * WYZ
                                a(1, 1) = WZZZ - t * WZZ
                                a(5, 1) = WXYZZ - t * WXYZ
                                a(6, 1) = WYZZZ - t * WYZZ
                                a(7, 1) = WXZZZ - t * WXZZ
                                a(8, 1) = WXXZZ - t * WXXZ
                                a(9, 1) = WYYZZ - t * WYYZ
                                a(10, 1) = WZZZZ - t * WZZZ

                                ' Right side scaled by t, matching column 10.
                                b(4) = t * WF - Fm * WZ
                                b(2) = t * WXF - Fm * WXZ
                                b(3) = t * WYF - Fm * WYZ
                                b(1) = t * WZF - Fm * WZZ
                                b(5) = t * WXYF - Fm * WXYZ
                                b(6) = t * WYZF - Fm * WYZZ
                                b(7) = t * WXZF - Fm * WXZZ
                                b(8) = t * WXXF - Fm * WXXZ
                                b(9) = t * WYYF - Fm * WYYZ
                                b(10) = t * WZZF - Fm * WZZZ

                            End If

                            ' Gauss solves whichever of the three systems was just written into a
                            ' and b.
                            Call Gauss()

                            ' The read-out takes the column-10 unknown, the constant term; since
                            ' every offset is measured from the grid point, that constant is the
                            ' fitted value at (X(i), Y(j), Z(k)).
                            F(i, j, k) = b(nn) / a(nn, nn)

                        End If

                    End If

                    ' The two If blocks test the same check box, so exactly one runs per grid
                    ' point. This formulation never divides by an offset; only a point on the node
                    ' with α = 0 (Wm = 0, an infinite weight) gives the value directly.
                    If CheckBox1.Checked = True And Wm = 0 Then
                        F(i, j, k) = Fm
                    ElseIf CheckBox1.Checked = True Then

                        ' Checked: weighted normal equations of the ten-term fit with the anchor
                        ' included at weight 1/Wm, all multiplied by Wm so nothing is divided by
                        ' it. Entry (r, c) is φ_r·ψ_c at the anchor plus Wm·Σ Wn·φ_r·ψ_c. Rows run
                        ' constant, x, y, z, xy, yz, xz, xx, yy, zz; columns keep that order
                        ' except that the constant sits in column 10 and zz in column 1.
                        a(1, 10) = 1 + Wa * Wm
                        a(1, 2) = u + WX * Wm
                        a(1, 3) = v + WY * Wm
                        a(1, 4) = t + WZ * Wm
                        a(1, 5) = u * v + WXY * Wm
                        a(1, 6) = v * t + WYZ * Wm
                        a(1, 7) = u * t + WXZ * Wm
                        a(1, 8) = u ^ 2 + WXX * Wm
                        a(1, 9) = v ^ 2 + WYY * Wm
                        a(1, 1) = t ^ 2 + WZZ * Wm

                        ' Apart from the swapped first and last columns the matrix is symmetric,
                        ' e.g. a(2, 10) = a(1, 2) = u + WX·Wm.
                        a(2, 10) = u + WX * Wm
                        a(2, 2) = u ^ 2 + WXX * Wm
                        a(2, 3) = u * v + WXY * Wm
                        a(2, 4) = u * t + WXZ * Wm
                        a(2, 5) = u ^ 2 * v + WXXY * Wm
                        a(2, 6) = u * v * t + WXYZ * Wm
                        a(2, 7) = u ^ 2 * t + WXXZ * Wm
                        a(2, 8) = u ^ 3 + WXXX * Wm
                        a(2, 9) = u * v ^ 2 + WXYY * Wm
                        a(2, 1) = u * t ^ 2 + WXZZ * Wm

                        a(3, 10) = v + WY * Wm
                        a(3, 2) = u * v + WXY * Wm
                        a(3, 3) = v ^ 2 + WYY * Wm
                        a(3, 4) = v * t + WYZ * Wm
                        a(3, 5) = u * v ^ 2 + WXYY * Wm
                        a(3, 6) = v ^ 2 * t + WYYZ * Wm
                        a(3, 7) = u * v * t + WXYZ * Wm
                        a(3, 8) = u ^ 2 * v + WXXY * Wm
                        a(3, 9) = v ^ 3 + WYYY * Wm
                        a(3, 1) = v * t ^ 2 + WYZZ * Wm

                        a(4, 10) = t + WZ * Wm
                        a(4, 2) = u * t + WXZ * Wm
                        a(4, 3) = v * t + WYZ * Wm
                        a(4, 4) = t ^ 2 + WZZ * Wm
                        a(4, 5) = u * v * t + WXYZ * Wm
                        a(4, 6) = v * t ^ 2 + WYZZ * Wm
                        a(4, 7) = u * t ^ 2 + WXZZ * Wm
                        a(4, 8) = u ^ 2 * t + WXXZ * Wm
                        a(4, 9) = v ^ 2 * t + WYYZ * Wm
                        a(4, 1) = t ^ 3 + WZZZ * Wm

                        ' The quadratic rows multiply two second-order terms, which is why the
                        ' sums run up to fourth order.
                        a(5, 10) = u * v + WXY * Wm
                        a(5, 2) = u ^ 2 * v + WXXY * Wm
                        a(5, 3) = u * v ^ 2 + WXYY * Wm
                        a(5, 4) = u * v * t + WXYZ * Wm
                        a(5, 5) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(5, 6) = u * v ^ 2 * t + WXYYZ * Wm
                        a(5, 7) = u ^ 2 * v * t + WXXYZ * Wm
                        a(5, 8) = u ^ 3 * v + WXXXY * Wm
                        a(5, 9) = u * v ^ 3 + WXYYY * Wm
                        a(5, 1) = u * v * t ^ 2 + WXYZZ * Wm

                        a(6, 10) = v * t + WYZ * Wm
                        a(6, 2) = u * v * t + WXYZ * Wm
                        a(6, 3) = v ^ 2 * t + WYYZ * Wm
                        a(6, 4) = v * t ^ 2 + WYZZ * Wm
                        a(6, 5) = u * v ^ 2 * t + WXYYZ * Wm
                        a(6, 6) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(6, 7) = u * v * t ^ 2 + WXYZZ * Wm
                        a(6, 8) = u ^ 2 * v * t + WXXYZ * Wm
                        a(6, 9) = v ^ 3 * t + WYYYZ * Wm
                        a(6, 1) = v * t ^ 3 + WYZZZ * Wm

                        a(7, 10) = u * t + WXZ * Wm
                        a(7, 2) = u ^ 2 * t + WXXZ * Wm
                        a(7, 3) = u * v * t + WXYZ * Wm
                        a(7, 4) = u * t ^ 2 + WXZZ * Wm
                        a(7, 5) = u ^ 2 * v * t + WXXYZ * Wm
                        a(7, 6) = u * v * t ^ 2 + WXYZZ * Wm
                        a(7, 7) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(7, 8) = u ^ 3 * t + WXXXZ * Wm
                        a(7, 9) = u * v ^ 2 * t + WXYYZ * Wm
                        a(7, 1) = u * t ^ 3 + WXZZZ * Wm

                        a(8, 10) = u ^ 2 + WXX * Wm
                        a(8, 2) = u ^ 3 + WXXX * Wm
                        a(8, 3) = u ^ 2 * v + WXXY * Wm
                        a(8, 4) = u ^ 2 * t + WXXZ * Wm
                        a(8, 5) = u ^ 3 * v + WXXXY * Wm
                        a(8, 6) = u ^ 2 * v * t + WXXYZ * Wm
                        a(8, 7) = u ^ 3 * t + WXXXZ * Wm
                        a(8, 8) = u ^ 4 + WXXXX * Wm
                        a(8, 9) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(8, 1) = u ^ 2 * t ^ 2 + WXXZZ * Wm

                        a(9, 10) = v ^ 2 + WYY * Wm
                        a(9, 2) = u * v ^ 2 + WXYY * Wm
                        a(9, 3) = v ^ 3 + WYYY * Wm
                        a(9, 4) = v ^ 2 * t + WYYZ * Wm
                        a(9, 5) = u * v ^ 3 + WXYYY * Wm
                        a(9, 6) = v ^ 3 * t + WYYYZ * Wm
                        a(9, 7) = u * v ^ 2 * t + WXYYZ * Wm
                        a(9, 8) = u ^ 2 * v ^ 2 + WXXYY * Wm
                        a(9, 9) = v ^ 4 + WYYYY * Wm
                        a(9, 1) = v ^ 2 * t ^ 2 + WYYZZ * Wm

                        ' Row 10 is the zz equation; its column-10 entry pairs zz with the
                        ' constant term.
                        a(10, 10) = t ^ 2 + WZZ * Wm
                        a(10, 2) = u * t ^ 2 + WXZZ * Wm
                        a(10, 3) = v * t ^ 2 + WYZZ * Wm
                        a(10, 4) = t ^ 3 + WZZZ * Wm
                        a(10, 5) = u * v * t ^ 2 + WXYZZ * Wm
                        a(10, 6) = v * t ^ 3 + WYZZZ * Wm
                        a(10, 7) = u * t ^ 3 + WXZZZ * Wm
                        a(10, 8) = u ^ 2 * t ^ 2 + WXXZZ * Wm
                        a(10, 9) = v ^ 2 * t ^ 2 + WYYZZ * Wm
                        a(10, 1) = t ^ 4 + WZZZZ * Wm

                        ' Right side: φ_r·Fm at the anchor plus Wm·Σ Wn·φ_r·Fp. Example: Rm = 2, α
                        ' = 0 and s = 1 give Wm = 4, so b(1) = Fm + 4·WF; a sample at distance 4
                        ' has Wn = 1/16, and after dividing through by 4 the anchor carries weight
                        ' 1/4.
                        b(1) = Fm + WF * Wm
                        b(2) = u * Fm + WXF * Wm
                        b(3) = v * Fm + WYF * Wm
                        b(4) = t * Fm + WZF * Wm
                        b(5) = u * v * Fm + WXYF * Wm
                        b(6) = v * t * Fm + WYZF * Wm
                        b(7) = u * t * Fm + WXZF * Wm
                        b(8) = u ^ 2 * Fm + WXXF * Wm
                        b(9) = v ^ 2 * Fm + WYYF * Wm
                        b(10) = t ^ 2 * Fm + WZZF * Wm

                        ' Gauss works on the same shared a and b as in the unchecked case.
                        Call Gauss()

                        ' Reads the constant term, the fitted value at the grid point, exactly as
                        ' in the unchecked case.
                        F(i, j, k) = b(nn) / a(nn, nn)

                    End If

                    ' cnt is reset here, not at the top of the loop; the radius search and the
                    ' top-up choice need it to start at 0 for every grid point.
                    cnt = 0

                Next

                ' This sits inside the j loop, so the bar is set Ny times for each i with a value
                ' that depends only on i; '/' is floating division, e.g. Nx = 40 and i = 10 give
                ' 25, and i = Nx gives 100.
                Form2.ProgressBar1.Value = CInt(i / Nx * 100)

            Next

        Next

    End Sub

End Class
