' Builds, from the 3D grid of samples in F1 with spacings Dx1, Dy1 and Dz1, the first derivatives
' Fx, Fy and Fz, the mixed derivatives Fxy, Fyz and Fxz, and Fxyz at every node, then fills a 64
' by 64 coefficient table. Every result comes from one-dimensional passes: each pass sizes the
' shared work arrays to one axis, loads SM for a single grid line, calls PARPQ, and copies SM back
' into the target array. Each mixed derivative is built in stages: boundary lines come first, by
' solving along a second axis over an earlier result, and a later pass pins its end values to
' them. The passes must therefore run in the order shown. The loop counters i, j and k, nn, the
' work arrays, AMU1, ALMN and Form2's progress bar are all shared state outside this method.
Option Strict Off
Option Explicit On
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs F1, Nx1, Ny1, Nz1 and nonzero Dx1, Dy1 and Dz1 set beforehand. Each axis needs at
    ''' least two points, because every end formula reads index 2 and index nn - 1. Every PARPQ call
    ''' runs on the UI thread and updates the progress bar between grid lines.
    ''' </summary>
    Private Sub Spline_3D()
        ' ReDim throws away earlier results and zero-fills, so every call rebuilds all seven
        ' arrays from F1. Index 0 of each dimension is allocated but never written, since all
        ' loops start at 1.
        ReDim Fx(Nx1, Ny1, Nz1)
        ReDim Fy(Nx1, Ny1, Nz1)
        ReDim Fz(Nx1, Ny1, Nz1)
        ReDim Fxy(Nx1, Ny1, Nz1)
        ReDim Fyz(Nx1, Ny1, Nz1)
        ReDim Fxz(Nx1, Ny1, Nz1)
        ReDim Fxyz(Nx1, Ny1, Nz1)

        ' nn is set before the ReDims because they size the five work arrays from it. Resizing
        ' also clears values left over from the previous pass, so SM and its helpers always match
        ' the axis being solved.
        nn = Nx1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        ' The value 2 goes with passes whose ends in SM are one-sided difference estimates. The
        ' passes that pin end values to earlier results use 0 instead.
        AMU1 = 2
        ALMN = 2

        ' First x pass: one PARPQ call per (j, k) line, Ny1 * Nz1 calls in all.
        For k = 1 To Nz1
            For j = 1 To Ny1
                ' End values are four times the one-sided difference over the spacing. For F1
                ' along x of 0, 1 and 4 with Dx1 = 1, SM(1) = 4 * (1 - 0) = 4 and SM(3) = 4 * (4 -
                ' 1) = 12.
                SM(1) = 4 * (F1(2, j, k) - F1(1, j, k)) / Dx1
                SM(nn) = 4 * (F1(nn, j, k) - F1(nn - 1, j, k)) / Dx1
                For i = 2 To nn - 1
                    ' Interior values are the central difference scaled by 3 / (2 * spacing). In
                    ' the same example, SM(2) = 1.5 * (4 - 0) = 6.
                    SM(i) = 3 / (2 * Dx1) * (F1(i + 1, j, k) - F1(i - 1, j, k))
                Next i
                ' PARPQ takes no arguments, and its result is read back from SM on the next lines.
                ' SM must therefore be fully loaded for this line before the call.
                Call PARPQ()
                ' The solved SM for this line becomes Fx along the whole x line, the end points
                ' included.
                For i = 1 To nn
                    Fx(i, j, k) = SM(i)
                Next i
            Next j
            ' With Option Strict Off, the Double k / Nz1 * 100 is converted implicitly to Integer.
            ' For example, k = 1 and Nz1 = 3 gives 33.33, which is stored as 33. The value reaches
            ' 100 at the last k, and the next pass starts again from a low value.
            Form2.ProgressBar1.Value = k / Nz1 * 100
        Next k

        ' The y pass has the same structure as the x pass, with the stencil on the second index
        ' and the spacing Dy1. It fills Fy for every (i, k) line.
        nn = Ny1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 2
        ALMN = 2

        For k = 1 To Nz1
            For i = 1 To Nx1
                SM(1) = 4 * (F1(i, 2, k) - F1(i, 1, k)) / Dy1
                SM(nn) = 4 * (F1(i, nn, k) - F1(i, nn - 1, k)) / Dy1
                For j = 2 To nn - 1
                    SM(j) = 3 / (2 * Dy1) * (F1(i, j + 1, k) - F1(i, j - 1, k))
                Next j
                Call PARPQ()
                For j = 1 To nn
                    Fy(i, j, k) = SM(j)
                Next j
            Next i
            Form2.ProgressBar1.Value = k / Nz1 * 100
        Next k

        ' The z pass puts i in the outer loop, so its progress follows i / Nx1 instead of k / Nz1.
        nn = Nz1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 2
        ALMN = 2

        For i = 1 To Nx1
            For j = 1 To Ny1
                ' The stencil here runs along the third index, with Dz1 as the spacing.
                SM(1) = 4 * (F1(i, j, 2) - F1(i, j, 1)) / Dz1
                SM(nn) = 4 * (F1(i, j, nn) - F1(i, j, nn - 1)) / Dz1
                For k = 2 To nn - 1
                    SM(k) = 3 / (2 * Dz1) * (F1(i, j, k + 1) - F1(i, j, k - 1))
                Next k
                Call PARPQ()
                For k = 1 To nn
                    Fz(i, j, k) = SM(k)
                Next k
            Next j
            Form2.ProgressBar1.Value = i / Nx1 * 100
        Next i

        ' Fxy, stage one: Fy is solved along x, but only on the rows j = 1 and j = Ny1. It reads
        ' Fy, so it has to run after the y pass. Other rows of Fxy stay zero until the next stage
        ' overwrites them.
        nn = Nx1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 2
        ALMN = 2

        For k = 1 To Nz1
            ' Only j = 1 and j = Ny1 are visited. With Ny1 = 5, the first iteration has j = 1. The
            ' second iteration starts at j = 2, the next line turns it into 5, the body runs, and
            ' the reset at the bottom puts j back at 2, so Next makes it 3 and the loop ends.
            For j = 1 To 2
                If j = 2 Then j = Ny1
                ' The same end and interior formulas as the x pass, applied to Fy instead of F1.
                SM(1) = 4 * (Fy(2, j, k) - Fy(1, j, k)) / Dx1
                SM(nn) = 4 * (Fy(nn, j, k) - Fy(nn - 1, j, k)) / Dx1
                For i = 2 To nn - 1
                    SM(i) = 3 / (2 * Dx1) * (Fy(i + 1, j, k) - Fy(i - 1, j, k))
                Next i
                Call PARPQ()
                For i = 1 To nn
                    Fxy(i, j, k) = SM(i)
                Next i
                ' The reset keeps j inside the 1-to-2 range. With Ny1 = 1, the line above would
                ' otherwise turn j = 2 back into 1 on every pass, and the loop would never end.
                If j = Ny1 Then j = 2
            Next j
            Form2.ProgressBar1.Value = k / Nz1 * 100
        Next k

        ' Fxy, stage two: along y for every (i, k). The ends are pinned to the stage-one rows and
        ' the interior comes from Fx, so both Fy along x and Fx along y feed the result.
        nn = Ny1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        ' The ends are set to 0 here because SM(1) and SM(nn) hold prescribed edge values, not
        ' difference estimates. Each end row then reads 2 * S = SM, so the values are doubled.
        AMU1 = 0
        ALMN = 0

        For k = 1 To Nz1
            For i = 1 To Nx1
                ' Example: if Fxy(i, 1, k) is 0.5, SM(1) becomes 1 and the solved end is again
                ' 0.5. The stage-one value survives the full-line copy below.
                SM(1) = 2 * Fxy(i, 1, k)
                SM(nn) = 2 * Fxy(i, nn, k)
                For j = 2 To nn - 1
                    ' The interior uses central differences of Fx along y, the same stencil as the
                    ' y pass but over Fx.
                    SM(j) = 3 / (2 * Dy1) * (Fx(i, j + 1, k) - Fx(i, j - 1, k))
                Next j
                Call PARPQ()
                ' The copy writes the ends too, but they reproduce the values read at the top of
                ' this loop.
                For j = 1 To nn
                    Fxy(i, j, k) = SM(j)
                Next j
            Next i
            Form2.ProgressBar1.Value = k / Nz1 * 100
        Next k

        ' Fyz, stage one: Fz is solved along y, only on the planes k = 1 and k = Nz1. It reads Fz,
        ' so the z pass must come first.
        nn = Ny1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 2
        ALMN = 2

        For i = 1 To Nx1
            ' The same two-value trick as the Fxy boundary loop, here visiting only k = 1 and k =
            ' Nz1.
            For k = 1 To 2
                If k = 2 Then k = Nz1
                SM(1) = 4 * (Fz(i, 2, k) - Fz(i, 1, k)) / Dy1
                SM(nn) = 4 * (Fz(i, nn, k) - Fz(i, nn - 1, k)) / Dy1
                For j = 2 To nn - 1
                    SM(j) = 3 / (2 * Dy1) * (Fz(i, j + 1, k) - Fz(i, j - 1, k))
                Next j
                Call PARPQ()
                For j = 1 To nn
                    Fyz(i, j, k) = SM(j)
                Next j
                ' Resetting k to 2 lets Next end the loop, and it also prevents the endless loop
                ' when Nz1 is 1.
                If k = Nz1 Then k = 2
            Next k
            Form2.ProgressBar1.Value = i / Nx1 * 100
        Next i

        ' Fyz, stage two: along z for every (i, j). The ends come from the two planes filled
        ' above, and the interior from Fy differenced along z.
        nn = Nz1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 0
        ALMN = 0

        For i = 1 To Nx1
            For j = 1 To Ny1
                ' Doubling the stored plane value makes the solved end equal to it, as in the Fxy
                ' stage.
                SM(1) = 2 * Fyz(i, j, 1)
                SM(nn) = 2 * Fyz(i, j, nn)
                For k = 2 To nn - 1
                    SM(k) = 3 / (2 * Dz1) * (Fy(i, j, k + 1) - Fy(i, j, k - 1))
                Next k
                Call PARPQ()
                For k = 1 To nn
                    Fyz(i, j, k) = SM(k)
                Next k
            Next j
            Form2.ProgressBar1.Value = i / Nx1 * 100
        Next i

        ' Fxz, stage one: Fx is solved along z, only on the faces i = 1 and i = Nx1. The outer
        ' loop is j, so progress follows j / Ny1.
        nn = Nz1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 2
        ALMN = 2

        For j = 1 To Ny1
            For i = 1 To 2
                ' Visits only i = 1 and i = Nx1, with the same counter reset as the other boundary
                ' loops.
                If i = 2 Then i = Nx1
                SM(1) = 4 * (Fx(i, j, 2) - Fx(i, j, 1)) / Dz1
                SM(nn) = 4 * (Fx(i, j, nn) - Fx(i, j, nn - 1)) / Dz1
                For k = 2 To nn - 1
                    SM(k) = 3 / (2 * Dz1) * (Fx(i, j, k + 1) - Fx(i, j, k - 1))
                Next k
                Call PARPQ()
                For k = 1 To nn
                    Fxz(i, j, k) = SM(k)
                Next k
                If i = Nx1 Then i = 2
            Next i
            Form2.ProgressBar1.Value = j / Ny1 * 100
        Next j

        ' Fxz, stage two: along x for every (j, k). The ends come from the two faces above, and
        ' the interior from Fz differenced along x.
        nn = Nx1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 0
        ALMN = 0

        For j = 1 To Ny1
            For k = 1 To Nz1
                SM(1) = 2 * Fxz(1, j, k)
                SM(nn) = 2 * Fxz(nn, j, k)
                For i = 2 To nn - 1
                    ' The interior takes its central differences from Fz along x. The ends, set
                    ' just above, hold the stage-one faces.
                    SM(i) = 3 / (2 * Dx1) * (Fz(i + 1, j, k) - Fz(i - 1, j, k))
                Next i
                Call PARPQ()
                For i = 1 To nn
                    Fxz(i, j, k) = SM(i)
                Next i
            Next k
            Form2.ProgressBar1.Value = j / Ny1 * 100
        Next j

        ' Fxyz, stage one: Fyz is solved along x, only on the four edge lines where j is 1 or Ny1
        ' and k is 1 or Nz1. That makes at most four PARPQ calls, and it needs the finished Fyz.
        nn = Nx1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 2
        ALMN = 2

        For k = 1 To 2
            ' The outer loop uses the same counter trick on k that the inner loop uses on j.
            If k = 2 Then k = Nz1
            For j = 1 To 2
                If j = 2 Then j = Ny1
                ' The end and interior formulas are as in the x pass, applied to the finished Fyz.
                SM(1) = 4 * (Fyz(2, j, k) - Fyz(1, j, k)) / Dx1
                SM(nn) = 4 * (Fyz(nn, j, k) - Fyz(nn - 1, j, k)) / Dx1
                For i = 2 To nn - 1
                    SM(i) = 3 / (2 * Dx1) * (Fyz(i + 1, j, k) - Fyz(i - 1, j, k))
                Next i
                Call PARPQ()
                For i = 1 To nn
                    Fxyz(i, j, k) = SM(i)
                Next i
                If j = Ny1 Then j = 2
            Next j
            ' k is reset before the progress update, so the bar shows 50 after the first plane and
            ' 100 after the second.
            If k = Nz1 Then k = 2
            Form2.ProgressBar1.Value = k / 2 * 100
        Next k

        ' Fxyz, stage two: along y, only on the planes k = 1 and k = Nz1. The ends are pinned to
        ' the edge lines from stage one, and the interior comes from Fxz differenced along y.
        nn = Ny1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 0
        ALMN = 0

        For k = 1 To 2
            If k = 2 Then k = Nz1
            For i = 1 To Nx1
                ' On these planes only the edge rows j = 1 and j = Ny1 were filled by stage one.
                ' This doubling carries them through the solve unchanged.
                SM(1) = 2 * Fxyz(i, 1, k)
                SM(nn) = 2 * Fxyz(i, nn, k)
                For j = 2 To nn - 1
                    SM(j) = 3 / (2 * Dy1) * (Fxz(i, j + 1, k) - Fxz(i, j - 1, k))
                Next j
                Call PARPQ()
                For j = 1 To nn
                    Fxyz(i, j, k) = SM(j)
                Next j
            Next i
            If k = Nz1 Then k = 2
            ' As in stage one, the k reset makes this show 50 and then 100.
            Form2.ProgressBar1.Value = k / 2 * 100
        Next k

        ' Fxyz, stage three: along z for every (i, j). The ends need Fxyz filled on both full
        ' planes, which stage two provides, and the interior comes from Fxy differenced along z.
        nn = Nz1
        ReDim AAS(nn)
        ReDim AB(nn)
        ReDim SM(nn)
        ReDim AMU(nn)
        ReDim ALM(nn)
        AMU1 = 0
        ALMN = 0

        For i = 1 To Nx1
            For j = 1 To Ny1
                SM(1) = 2 * Fxyz(i, j, 1)
                SM(nn) = 2 * Fxyz(i, j, nn)
                For k = 2 To nn - 1
                    ' Fxy is read here after both of its stages, so this last pass depends on
                    ' every earlier Fxy step.
                    SM(k) = 3 / (2 * Dz1) * (Fxy(i, j, k + 1) - Fxy(i, j, k - 1))
                Next k
                Call PARPQ()
                For k = 1 To nn
                    Fxyz(i, j, k) = SM(k)
                Next k
            Next j
            Form2.ProgressBar1.Value = i / Nx1 * 100
        Next i

        ' ReDim zero-fills both arrays, so only the entries set below are nonzero and row and
        ' column 0 stay unused. This method only sizes b and never writes to it.
        ReDim a(64, 64)
        ReDim b(64)

        'Logic: A a=b
        'このAは8頂点の変化分を表現する。
        'Aは64式を1つずつ定式化していくしかないッピ
        a(1, 8) = 1
        ' Rows 1, 2, 5, 6, 17, 18, 21 and 22 each hold a single 1.
        a(2, 32) = 1
        ' Rows 3 and 4 use the values 3, -3, -1, -2 and -2, 2, 1, 1 on the same four columns. The
        ' same pair of patterns recurs on other column sets, in rows 7 and 8, 9 and 13, and 10 and
        ' 14.
        a(3, 7) = 3
        a(3, 8) = -3
        a(3, 31) = -1
        a(3, 32) = -2
        a(4, 7) = -2
        a(4, 8) = 2
        a(4, 31) = 1
        a(4, 32) = 1
        a(5, 24) = 1
        a(6, 48) = 1
        a(7, 23) = 3
        a(7, 24) = -3
        a(7, 47) = -1
        a(7, 48) = -2
        a(8, 23) = -2
        a(8, 24) = 2
        a(8, 47) = 1
        a(8, 48) = 1

        a(9, 6) = 3
        a(9, 8) = -3
        a(9, 22) = -1
        a(9, 24) = -2
        a(10, 30) = 3
        a(10, 32) = -3
        a(10, 46) = -1
        a(10, 48) = -2
        ' Rows 11, 12, 15 and 16 each set 16 entries, all on the same 16 columns: 5 to 8, 21 to
        ' 24, 29 to 32 and 45 to 48.
        a(11, 5) = 9
        a(11, 6) = -9
        a(11, 7) = -9
        a(11, 8) = 9
        a(11, 21) = -3
        a(11, 22) = 3
        a(11, 23) = -6
        a(11, 24) = 6
        a(11, 29) = -3
        a(11, 30) = -6
        a(11, 31) = 3
        a(11, 32) = 6
        a(11, 45) = 1
        a(11, 46) = 2
        a(11, 47) = 2
        a(11, 48) = 4
        a(12, 5) = -6
        a(12, 6) = 6
        a(12, 7) = 6
        a(12, 8) = -6
        a(12, 21) = 2
        a(12, 22) = -2
        a(12, 23) = 4
        a(12, 24) = -4
        a(12, 29) = 3
        a(12, 30) = 3
        a(12, 31) = -3
        a(12, 32) = -3
        a(12, 45) = -1
        a(12, 46) = -1
        a(12, 47) = -2
        a(12, 48) = -2
        a(13, 6) = -2
        a(13, 8) = 2
        a(13, 22) = 1
        a(13, 24) = 1
        a(14, 30) = -2
        a(14, 32) = 2
        a(14, 46) = 1
        a(14, 48) = 1
        a(15, 5) = -6
        a(15, 6) = 6
        a(15, 7) = 6
        a(15, 8) = -6
        a(15, 21) = 3
        a(15, 22) = -3
        a(15, 23) = 3
        a(15, 24) = -3
        a(15, 29) = 2
        a(15, 30) = 4
        a(15, 31) = -2
        a(15, 32) = -4
        a(15, 45) = -1
        a(15, 46) = -2
        a(15, 47) = -1
        a(15, 48) = -2
        a(16, 5) = 4
        a(16, 6) = -4
        a(16, 7) = -4
        a(16, 8) = 4
        a(16, 21) = -2
        a(16, 22) = 2
        a(16, 23) = -2
        a(16, 24) = 2
        a(16, 29) = -2
        a(16, 30) = -2
        a(16, 31) = 2
        a(16, 32) = 2
        a(16, 45) = 1
        a(16, 46) = 1
        a(16, 47) = 1
        a(16, 48) = 1

        ' Rows 17 to 32 repeat the values of rows 1 to 16 in shifted columns. For example, row 27
        ' holds row 11's values, with columns 5 to 8 moved to 13 to 16 and columns 45 to 48 moved
        ' to 61 to 64.
        a(17, 16) = 1
        a(18, 56) = 1
        a(19, 15) = 3
        a(19, 16) = -3
        a(19, 55) = -1
        a(19, 56) = -2
        a(20, 15) = -2
        a(20, 16) = 2
        a(20, 55) = 1
        a(20, 56) = 1
        a(21, 40) = 1
        a(22, 64) = 1
        a(23, 39) = 3
        a(23, 40) = -3
        a(23, 63) = -1
        a(23, 64) = -2
        a(24, 39) = -2
        a(24, 40) = 2
        a(24, 63) = 1
        a(24, 64) = 1

        a(25, 14) = 3
        a(25, 16) = -3
        a(25, 38) = -1
        a(25, 40) = -2
        a(26, 54) = 3
        a(26, 56) = -3
        a(26, 62) = -1
        a(26, 64) = -2
        a(27, 13) = 9
        a(27, 14) = -9
        a(27, 15) = -9
        a(27, 16) = 9
        a(27, 37) = -3
        a(27, 38) = 3
        a(27, 39) = -6
        a(27, 40) = 6
        a(27, 53) = -3
        a(27, 54) = -6
        a(27, 55) = 3
        a(27, 56) = 6
        a(27, 61) = 1
        a(27, 62) = 2
        a(27, 63) = 2
        a(27, 64) = 4
        a(28, 13) = -6
        a(28, 14) = 6
        a(28, 15) = 6
        a(28, 16) = -6
        a(28, 37) = 2
        a(28, 38) = -2
        a(28, 39) = 4
        a(28, 40) = -4
        a(28, 53) = 3
        a(28, 54) = 3
        a(28, 55) = -3
        a(28, 56) = -3
        a(28, 61) = -1
        a(28, 62) = -1
        a(28, 63) = -2
        a(28, 64) = -2
        a(29, 14) = -2
        a(29, 16) = 2
        a(29, 38) = 1
        a(29, 40) = 1
        a(30, 54) = -2
        a(30, 56) = 2
        a(30, 62) = 1
        a(30, 64) = 1
        a(31, 13) = -6
        a(31, 14) = 6
        a(31, 15) = 6
        a(31, 16) = -6
        a(31, 37) = 3
        a(31, 38) = -3
        a(31, 39) = 3
        a(31, 40) = -3
        a(31, 53) = 2
        a(31, 54) = 4
        a(31, 55) = -2
        a(31, 56) = -4
        a(31, 61) = -1
        a(31, 62) = -2
        a(31, 63) = -1
        a(31, 64) = -2
        a(32, 13) = 4
        a(32, 14) = -4
        a(32, 15) = -4
        a(32, 16) = 4
        a(32, 37) = -2
        a(32, 38) = 2
        a(32, 39) = -2
        a(32, 40) = 2
        a(32, 53) = -2
        a(32, 54) = -2
        a(32, 55) = 2
        a(32, 56) = 2
        a(32, 61) = 1
        a(32, 62) = 1
        a(32, 63) = 1
        a(32, 64) = 1

        ' Rows 33, 34, 37 and 38 use the 3, -3, -1, -2 pattern. Rows 49, 50, 53 and 54, sixteen
        ' rows later, hold the matching -2, 2, 1, 1 pattern on the same columns.
        a(33, 4) = 3
        a(33, 8) = -3
        a(33, 12) = -1
        a(33, 16) = -2
        a(34, 28) = 3
        a(34, 32) = -3
        a(34, 52) = -1
        a(34, 56) = -2
        ' Rows 35, 36, 51 and 52 set 16 entries each on one shared column set, and rows 39, 40, 55
        ' and 56 do the same on another.
        a(35, 3) = 9
        a(35, 4) = -9
        a(35, 7) = -9
        a(35, 8) = 9
        a(35, 11) = -3
        a(35, 12) = 3
        a(35, 15) = -6
        a(35, 16) = 6
        a(35, 27) = -3
        a(35, 28) = -6
        a(35, 31) = 3
        a(35, 32) = 6
        a(35, 51) = 1
        a(35, 52) = 2
        a(35, 55) = 2
        a(35, 56) = 4
        a(36, 3) = -6
        a(36, 4) = 6
        a(36, 7) = 6
        a(36, 8) = -6
        a(36, 11) = 2
        a(36, 12) = -2
        a(36, 15) = 4
        a(36, 16) = -4
        a(36, 27) = 3
        a(36, 28) = 3
        a(36, 31) = -3
        a(36, 32) = -3
        a(36, 51) = -1
        a(36, 52) = -1
        a(36, 55) = -2
        a(36, 56) = -2
        a(37, 20) = 3
        a(37, 24) = -3
        a(37, 36) = -1
        a(37, 40) = -2
        a(38, 44) = 3
        a(38, 48) = -3
        a(38, 60) = -1
        a(38, 64) = -2
        a(39, 19) = 9
        a(39, 20) = -9
        a(39, 23) = -9
        a(39, 24) = 9
        a(39, 35) = -3
        a(39, 36) = 3
        a(39, 39) = -6
        a(39, 40) = 6
        a(39, 43) = -3
        a(39, 44) = -6
        a(39, 47) = 3
        a(39, 48) = 6
        a(39, 59) = 1
        a(39, 60) = 2
        a(39, 63) = 2
        a(39, 64) = 4
        a(40, 19) = -6
        a(40, 20) = 6
        a(40, 23) = 6
        a(40, 24) = -6
        a(40, 35) = 2
        a(40, 36) = -2
        a(40, 39) = 4
        a(40, 40) = -4
        a(40, 43) = 3
        a(40, 44) = 3
        a(40, 47) = -3
        a(40, 48) = -3
        a(40, 59) = -1
        a(40, 60) = -1
        a(40, 63) = -2
        a(40, 64) = -2

        ' Rows 41, 42, 45, 46, 57, 58, 61 and 62 each set 16 entries, all in even-numbered
        ' columns.
        a(41, 2) = 9
        a(41, 4) = -9
        a(41, 6) = -9
        a(41, 8) = 9
        a(41, 10) = -3
        a(41, 12) = 3
        a(41, 14) = -6
        a(41, 16) = 6
        a(41, 18) = -3
        a(41, 20) = -6
        a(41, 22) = 3
        a(41, 24) = 6
        a(41, 34) = 1
        a(41, 36) = 2
        a(41, 38) = 2
        a(41, 40) = 4
        a(42, 26) = 9
        a(42, 28) = -9
        a(42, 30) = -9
        a(42, 32) = 9
        a(42, 42) = -3
        a(42, 44) = -6
        a(42, 46) = 3
        a(42, 48) = 6
        a(42, 50) = -3
        a(42, 52) = 3
        a(42, 54) = -6
        a(42, 56) = 6
        a(42, 58) = 1
        a(42, 60) = 2
        a(42, 62) = 2
        a(42, 64) = 4
        ' Rows 43, 44, 47, 48, 59, 60, 63 and 64 are the only rows that set all 64 columns. Row 43
        ' has the largest magnitudes, from 27 down to 1.
        a(43, 1) = 27
        a(43, 2) = -27
        a(43, 3) = -27
        a(43, 4) = 27
        a(43, 5) = -27
        a(43, 6) = 27
        a(43, 7) = 27
        a(43, 8) = -27
        a(43, 9) = -9
        a(43, 10) = 9
        a(43, 11) = 9
        a(43, 12) = -9
        a(43, 13) = -18
        a(43, 14) = 18
        a(43, 15) = 18
        a(43, 16) = -18
        a(43, 17) = -9
        a(43, 18) = 9
        a(43, 19) = -18
        a(43, 20) = 18
        a(43, 21) = 9
        a(43, 22) = -9
        a(43, 23) = 18
        a(43, 24) = -18
        a(43, 25) = -9
        a(43, 26) = -18
        a(43, 27) = 9
        a(43, 28) = 18
        a(43, 29) = 9
        a(43, 30) = 18
        a(43, 31) = -9
        a(43, 32) = -18
        a(43, 33) = 3
        a(43, 34) = -3
        a(43, 35) = 6
        a(43, 36) = -6
        a(43, 37) = 6
        a(43, 38) = -6
        a(43, 39) = 12
        a(43, 40) = -12
        a(43, 41) = 3
        a(43, 42) = 6
        a(43, 43) = 6
        a(43, 44) = 12
        a(43, 45) = -3
        a(43, 46) = -6
        a(43, 47) = -6
        a(43, 48) = -12
        a(43, 49) = 3
        a(43, 50) = 6
        a(43, 51) = -3
        a(43, 52) = -6
        a(43, 53) = 6
        a(43, 54) = 12
        a(43, 55) = -6
        a(43, 56) = -12
        a(43, 57) = -1
        a(43, 58) = -2
        a(43, 59) = -2
        a(43, 60) = -4
        a(43, 61) = -2
        a(43, 62) = -4
        a(43, 63) = -4
        a(43, 64) = -8
        a(44, 1) = -18
        a(44, 2) = 18
        a(44, 3) = 18
        a(44, 4) = -18
        a(44, 5) = 18
        a(44, 6) = -18
        a(44, 7) = -18
        a(44, 8) = 18
        a(44, 9) = 6
        a(44, 10) = -6
        a(44, 11) = -6
        a(44, 12) = 6
        a(44, 13) = 12
        a(44, 14) = -12
        a(44, 15) = -12
        a(44, 16) = 12
        a(44, 17) = 6
        a(44, 18) = -6
        a(44, 19) = 12
        a(44, 20) = -12
        a(44, 21) = -6
        a(44, 22) = 6
        a(44, 23) = -12
        a(44, 24) = 12
        a(44, 25) = 9
        a(44, 26) = 9
        a(44, 27) = -9
        a(44, 28) = -9
        a(44, 29) = -9
        a(44, 30) = -9
        a(44, 31) = 9
        a(44, 32) = 9
        a(44, 33) = -2
        a(44, 34) = 2
        a(44, 35) = -4
        a(44, 36) = 4
        a(44, 37) = -4
        a(44, 38) = 4
        a(44, 39) = -8
        a(44, 40) = 8
        a(44, 41) = -3
        a(44, 42) = -3
        a(44, 43) = -6
        a(44, 44) = -6
        a(44, 45) = 3
        a(44, 46) = 3
        a(44, 47) = 6
        a(44, 48) = 6
        a(44, 49) = -3
        a(44, 50) = -3
        a(44, 51) = 3
        a(44, 52) = 3
        a(44, 53) = -6
        a(44, 54) = -6
        a(44, 55) = 6
        a(44, 56) = 6
        a(44, 57) = 1
        a(44, 58) = 1
        a(44, 59) = 2
        a(44, 60) = 2
        a(44, 61) = 2
        a(44, 62) = 2
        a(44, 63) = 4
        a(44, 64) = 4
        a(45, 2) = -6
        a(45, 4) = 6
        a(45, 6) = 6
        a(45, 8) = -6
        a(45, 10) = 2
        a(45, 12) = -2
        a(45, 14) = 4
        a(45, 16) = -4
        a(45, 18) = 3
        a(45, 20) = 3
        a(45, 22) = -3
        a(45, 24) = -3
        a(45, 34) = -1
        a(45, 36) = -1
        a(45, 38) = -2
        a(45, 40) = -2
        a(46, 26) = -6
        a(46, 28) = 6
        a(46, 30) = 6
        a(46, 32) = -6
        a(46, 42) = 3
        a(46, 44) = 3
        a(46, 46) = -3
        a(46, 48) = -3
        a(46, 50) = 2
        a(46, 52) = -2
        a(46, 54) = 4
        a(46, 56) = -4
        a(46, 58) = -1
        a(46, 60) = -1
        a(46, 62) = -2
        a(46, 64) = -2
        ' Row 47 matches row 44 in columns 1 to 16 but differs from it in most columns beyond 16.
        a(47, 1) = -18
        a(47, 2) = 18
        a(47, 3) = 18
        a(47, 4) = -18
        a(47, 5) = 18
        a(47, 6) = -18
        a(47, 7) = -18
        a(47, 8) = 18
        a(47, 9) = 6
        a(47, 10) = -6
        a(47, 11) = -6
        a(47, 12) = 6
        a(47, 13) = 12
        a(47, 14) = -12
        a(47, 15) = -12
        a(47, 16) = 12
        a(47, 17) = 9
        a(47, 18) = -9
        a(47, 19) = 9
        a(47, 20) = -9
        a(47, 21) = -9
        a(47, 22) = 9
        a(47, 23) = -9
        a(47, 24) = 9
        a(47, 25) = 6
        a(47, 26) = 12
        a(47, 27) = -6
        a(47, 28) = -12
        a(47, 29) = -6
        a(47, 30) = -12
        a(47, 31) = 6
        a(47, 32) = 12
        a(47, 33) = -3
        a(47, 34) = 3
        a(47, 35) = -3
        a(47, 36) = 3
        a(47, 37) = -6
        a(47, 38) = 6
        a(47, 39) = -6
        a(47, 40) = 6
        a(47, 41) = -3
        a(47, 42) = -6
        a(47, 43) = -3
        a(47, 44) = -6
        a(47, 45) = 3
        a(47, 46) = 6
        a(47, 47) = 3
        a(47, 48) = 6
        a(47, 49) = -2
        a(47, 50) = -4
        a(47, 51) = 2
        a(47, 52) = 4
        a(47, 53) = -4
        a(47, 54) = -8
        a(47, 55) = 4
        a(47, 56) = 8
        a(47, 57) = 1
        a(47, 58) = 2
        a(47, 59) = 1
        a(47, 60) = 2
        a(47, 61) = 2
        a(47, 62) = 4
        a(47, 63) = 2
        a(47, 64) = 4
        a(48, 1) = 12
        a(48, 2) = -12
        a(48, 3) = -12
        a(48, 4) = 12
        a(48, 5) = -12
        a(48, 6) = 12
        a(48, 7) = 12
        a(48, 8) = -12
        a(48, 9) = -4
        a(48, 10) = 4
        a(48, 11) = 4
        a(48, 12) = -4
        a(48, 13) = -8
        a(48, 14) = 8
        a(48, 15) = 8
        a(48, 16) = -8
        a(48, 17) = -6
        a(48, 18) = 6
        a(48, 19) = -6
        a(48, 20) = 6
        a(48, 21) = 6
        a(48, 22) = -6
        a(48, 23) = 6
        a(48, 24) = -6
        a(48, 25) = -6
        a(48, 26) = -6
        a(48, 27) = 6
        a(48, 28) = 6
        a(48, 29) = 6
        a(48, 30) = 6
        a(48, 31) = -6
        a(48, 32) = -6
        a(48, 33) = 2
        a(48, 34) = -2
        a(48, 35) = 2
        a(48, 36) = -2
        a(48, 37) = 4
        a(48, 38) = -4
        a(48, 39) = 4
        a(48, 40) = -4
        a(48, 41) = 3
        a(48, 42) = 3
        a(48, 43) = 3
        a(48, 44) = 3
        a(48, 45) = -3
        a(48, 46) = -3
        a(48, 47) = -3
        a(48, 48) = -3
        a(48, 49) = 2
        a(48, 50) = 2
        a(48, 51) = -2
        a(48, 52) = -2
        a(48, 53) = 4
        a(48, 54) = 4
        a(48, 55) = -4
        a(48, 56) = -4
        a(48, 57) = -1
        a(48, 58) = -1
        a(48, 59) = -1
        a(48, 60) = -1
        a(48, 61) = -2
        a(48, 62) = -2
        a(48, 63) = -2
        a(48, 64) = -2

        a(49, 4) = -2
        a(49, 8) = 2
        a(49, 12) = 1
        a(49, 16) = 1
        a(50, 28) = -2
        a(50, 32) = 2
        a(50, 52) = 1
        a(50, 56) = 1
        a(51, 3) = -6
        a(51, 4) = 6
        a(51, 7) = 6
        a(51, 8) = -6
        a(51, 11) = 3
        a(51, 12) = -3
        a(51, 15) = 3
        a(51, 16) = -3
        a(51, 27) = 2
        a(51, 28) = 4
        a(51, 31) = -2
        a(51, 32) = -4
        a(51, 51) = -1
        a(51, 52) = -2
        a(51, 55) = -1
        a(51, 56) = -2
        a(52, 3) = 4
        a(52, 4) = -4
        a(52, 7) = -4
        a(52, 8) = 4
        a(52, 11) = -2
        a(52, 12) = 2
        a(52, 15) = -2
        a(52, 16) = 2
        a(52, 27) = -2
        a(52, 28) = -2
        a(52, 31) = 2
        a(52, 32) = 2
        a(52, 51) = 1
        a(52, 52) = 1
        a(52, 55) = 1
        a(52, 56) = 1
        a(53, 20) = -2
        a(53, 24) = 2
        a(53, 36) = 1
        a(53, 40) = 1
        a(54, 44) = -2
        a(54, 48) = 2
        a(54, 60) = 1
        a(54, 64) = 1
        a(55, 19) = -6
        a(55, 20) = 6
        a(55, 23) = 6
        a(55, 24) = -6
        a(55, 35) = 3
        a(55, 36) = -3
        a(55, 39) = 3
        a(55, 40) = -3
        a(55, 43) = 2
        a(55, 44) = 4
        a(55, 47) = -2
        a(55, 48) = -4
        a(55, 59) = -1
        a(55, 60) = -2
        a(55, 63) = -1
        a(55, 64) = -2
        a(56, 19) = 4
        a(56, 20) = -4
        a(56, 23) = -4
        a(56, 24) = 4
        a(56, 35) = -2
        a(56, 36) = 2
        a(56, 39) = -2
        a(56, 40) = 2
        a(56, 43) = -2
        a(56, 44) = -2
        a(56, 47) = 2
        a(56, 48) = 2
        a(56, 59) = 1
        a(56, 60) = 1
        a(56, 63) = 1
        a(56, 64) = 1
        a(57, 2) = -6
        a(57, 4) = 6
        a(57, 6) = 6
        a(57, 8) = -6
        a(57, 10) = 3
        a(57, 12) = -3
        a(57, 14) = 3
        a(57, 16) = -3
        a(57, 18) = 2
        a(57, 20) = 4
        a(57, 22) = -2
        a(57, 24) = -4
        a(57, 34) = -1
        a(57, 36) = -2
        a(57, 38) = -1
        a(57, 40) = -2
        a(58, 26) = -6
        a(58, 28) = 6
        a(58, 30) = 6
        a(58, 32) = -6
        a(58, 42) = 2
        a(58, 44) = 4
        a(58, 46) = -2
        a(58, 48) = -4
        a(58, 50) = 3
        a(58, 52) = -3
        a(58, 54) = 3
        a(58, 56) = -3
        a(58, 58) = -1
        a(58, 60) = -2
        a(58, 62) = -1
        a(58, 64) = -2
        a(59, 1) = -18
        a(59, 2) = 18
        a(59, 3) = 18
        a(59, 4) = -18
        a(59, 5) = 18
        a(59, 6) = -18
        a(59, 7) = -18
        a(59, 8) = 18
        a(59, 9) = 9
        a(59, 10) = -9
        a(59, 11) = -9
        a(59, 12) = 9
        a(59, 13) = 9
        a(59, 14) = -9
        a(59, 15) = -9
        a(59, 16) = 9
        a(59, 17) = 6
        a(59, 18) = -6
        a(59, 19) = 12
        a(59, 20) = -12
        a(59, 21) = -6
        a(59, 22) = 6
        a(59, 23) = -12
        a(59, 24) = 12
        a(59, 25) = 6
        a(59, 26) = 12
        a(59, 27) = -6
        a(59, 28) = -12
        a(59, 29) = -6
        a(59, 30) = -12
        a(59, 31) = 6
        a(59, 32) = 12
        a(59, 33) = -3
        a(59, 34) = 3
        a(59, 35) = -6
        a(59, 36) = 6
        a(59, 37) = -3
        a(59, 38) = 3
        a(59, 39) = -6
        a(59, 40) = 6
        a(59, 41) = -2
        a(59, 42) = -4
        a(59, 43) = -4
        a(59, 44) = -8
        a(59, 45) = 2
        a(59, 46) = 4
        a(59, 47) = 4
        a(59, 48) = 8
        a(59, 49) = -3
        a(59, 50) = -6
        a(59, 51) = 3
        a(59, 52) = 6
        a(59, 53) = -3
        a(59, 54) = -6
        a(59, 55) = 3
        a(59, 56) = 6
        a(59, 57) = 1
        a(59, 58) = 2
        a(59, 59) = 2
        a(59, 60) = 4
        a(59, 61) = 1
        a(59, 62) = 2
        a(59, 63) = 2
        a(59, 64) = 4
        ' Row 60 has the same values as row 48 in columns 1 to 8, and differs in many later
        ' columns.
        a(60, 1) = 12
        a(60, 2) = -12
        a(60, 3) = -12
        a(60, 4) = 12
        a(60, 5) = -12
        a(60, 6) = 12
        a(60, 7) = 12
        a(60, 8) = -12
        a(60, 9) = -6
        a(60, 10) = 6
        a(60, 11) = 6
        a(60, 12) = -6
        a(60, 13) = -6
        a(60, 14) = 6
        a(60, 15) = 6
        a(60, 16) = -6
        a(60, 17) = -4
        a(60, 18) = 4
        a(60, 19) = -8
        a(60, 20) = 8
        a(60, 21) = 4
        a(60, 22) = -4
        a(60, 23) = 8
        a(60, 24) = -8
        a(60, 25) = -6
        a(60, 26) = -6
        a(60, 27) = 6
        a(60, 28) = 6
        a(60, 29) = 6
        a(60, 30) = 6
        a(60, 31) = -6
        a(60, 32) = -6
        a(60, 33) = 2
        a(60, 34) = -2
        a(60, 35) = 4
        a(60, 36) = -4
        a(60, 37) = 2
        a(60, 38) = -2
        a(60, 39) = 4
        a(60, 40) = -4
        a(60, 41) = 2
        a(60, 42) = 2
        a(60, 43) = 4
        a(60, 44) = 4
        a(60, 45) = -2
        a(60, 46) = -2
        a(60, 47) = -4
        a(60, 48) = -4
        a(60, 49) = 3
        a(60, 50) = 3
        a(60, 51) = -3
        a(60, 52) = -3
        a(60, 53) = 3
        a(60, 54) = 3
        a(60, 55) = -3
        a(60, 56) = -3
        a(60, 57) = -1
        a(60, 58) = -1
        a(60, 59) = -2
        a(60, 60) = -2
        a(60, 61) = -1
        a(60, 62) = -1
        a(60, 63) = -2
        a(60, 64) = -2
        a(61, 2) = 4
        a(61, 4) = -4
        a(61, 6) = -4
        a(61, 8) = 4
        a(61, 10) = -2
        a(61, 12) = 2
        a(61, 14) = -2
        a(61, 16) = 2
        a(61, 18) = -2
        a(61, 20) = -2
        a(61, 22) = 2
        a(61, 24) = 2
        a(61, 34) = 1
        a(61, 36) = 1
        a(61, 38) = 1
        a(61, 40) = 1
        a(62, 26) = 4
        a(62, 28) = -4
        a(62, 30) = -4
        a(62, 32) = 4
        a(62, 42) = -2
        a(62, 44) = -2
        a(62, 46) = 2
        a(62, 48) = 2
        a(62, 50) = -2
        a(62, 52) = 2
        a(62, 54) = -2
        a(62, 56) = 2
        a(62, 58) = 1
        a(62, 60) = 1
        a(62, 62) = 1
        a(62, 64) = 1
        a(63, 1) = 12
        a(63, 2) = -12
        a(63, 3) = -12
        a(63, 4) = 12
        a(63, 5) = -12
        a(63, 6) = 12
        a(63, 7) = 12
        a(63, 8) = -12
        a(63, 9) = -6
        a(63, 10) = 6
        a(63, 11) = 6
        a(63, 12) = -6
        a(63, 13) = -6
        a(63, 14) = 6
        a(63, 15) = 6
        a(63, 16) = -6
        a(63, 17) = -6
        a(63, 18) = 6
        a(63, 19) = -6
        a(63, 20) = 6
        a(63, 21) = 6
        a(63, 22) = -6
        a(63, 23) = 6
        a(63, 24) = -6
        a(63, 25) = -4
        a(63, 26) = -8
        a(63, 27) = 4
        a(63, 28) = 8
        a(63, 29) = 4
        a(63, 30) = 8
        a(63, 31) = -4
        a(63, 32) = -8
        a(63, 33) = 3
        a(63, 34) = -3
        a(63, 35) = 3
        a(63, 36) = -3
        a(63, 37) = 3
        a(63, 38) = -3
        a(63, 39) = 3
        a(63, 40) = -3
        a(63, 41) = 2
        a(63, 42) = 4
        a(63, 43) = 2
        a(63, 44) = 4
        a(63, 45) = -2
        a(63, 46) = -4
        a(63, 47) = -2
        a(63, 48) = -4
        a(63, 49) = 2
        a(63, 50) = 4
        a(63, 51) = -2
        a(63, 52) = -4
        a(63, 53) = 2
        a(63, 54) = 4
        a(63, 55) = -2
        a(63, 56) = -4
        a(63, 57) = -1
        a(63, 58) = -2
        a(63, 59) = -1
        a(63, 60) = -2
        a(63, 61) = -1
        a(63, 62) = -2
        a(63, 63) = -1
        a(63, 64) = -2
        ' Row 64 uses only the magnitudes 8, 4, 2 and 1, and its last eight columns are all +1.
        a(64, 1) = -8
        a(64, 2) = 8
        a(64, 3) = 8
        a(64, 4) = -8
        a(64, 5) = 8
        a(64, 6) = -8
        a(64, 7) = -8
        a(64, 8) = 8
        a(64, 9) = 4
        a(64, 10) = -4
        a(64, 11) = -4
        a(64, 12) = 4
        a(64, 13) = 4
        a(64, 14) = -4
        a(64, 15) = -4
        a(64, 16) = 4
        a(64, 17) = 4
        a(64, 18) = -4
        a(64, 19) = 4
        a(64, 20) = -4
        a(64, 21) = -4
        a(64, 22) = 4
        a(64, 23) = -4
        a(64, 24) = 4
        a(64, 25) = 4
        a(64, 26) = 4
        a(64, 27) = -4
        a(64, 28) = -4
        a(64, 29) = -4
        a(64, 30) = -4
        a(64, 31) = 4
        a(64, 32) = 4
        a(64, 33) = -2
        a(64, 34) = 2
        a(64, 35) = -2
        a(64, 36) = 2
        a(64, 37) = -2
        a(64, 38) = 2
        a(64, 39) = -2
        a(64, 40) = 2
        a(64, 41) = -2
        a(64, 42) = -2
        a(64, 43) = -2
        a(64, 44) = -2
        a(64, 45) = 2
        a(64, 46) = 2
        a(64, 47) = 2
        a(64, 48) = 2
        a(64, 49) = -2
        a(64, 50) = -2
        a(64, 51) = 2
        a(64, 52) = 2
        a(64, 53) = -2
        a(64, 54) = -2
        a(64, 55) = 2
        a(64, 56) = 2
        a(64, 57) = 1
        a(64, 58) = 1
        a(64, 59) = 1
        a(64, 60) = 1
        a(64, 61) = 1
        a(64, 62) = 1
        a(64, 63) = 1
        ' This is the last entry. The method returns with a filled and b still all zero, because
        ' no system is solved here.
        a(64, 64) = 1

    End Sub

End Class
