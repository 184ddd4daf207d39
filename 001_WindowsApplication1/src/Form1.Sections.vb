' Builds cross-sections and contour segments from a 3D grid of values held in F, whose missing
' values are marked with the sentinel 9.0E+150. Button8_Click reads the start, end and interval
' fields into the shared Sta, Ed and Inta, and checks that the cut position lies in range. It then
' runs the section routine for the chosen axis and, if ConCk is checked, the matching contour
' routine, before it enables the output buttons. XOP_Calc interpolates F onto the cut plane into
' Q, can clip Q against the surface held in F2D, and sorts each value into a colour band in CLF.
' Calc_X, Calc_Y and Calc_Z walk the grid faces and append segments to the shared list L through
' the shared counter m. Color_Calc maps a single contour level to its colour band.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Upper X index of the grid cell that holds the cut. XOP_Calc sets it.
    ''' </summary>
    Private iso As Long
    ''' <summary>
    ''' Point numbers for points lying on grid edges, with -1 when the edge holds no point. Calc_X,
    ''' Calc_Y and Calc_Z read these as candidate segment endpoints.
    ''' </summary>
    Private LxNo(,,) As Long
    Private LyNo(,,) As Long
    Private LzNo(,,) As Long
    ''' <summary>
    ''' Coordinates of each numbered point, indexed by the numbers stored in PoNo and the edge
    ''' arrays. Calc_X, Calc_Y and Calc_Z compare them exactly with grid lines to find a point that
    ''' sits on a face corner.
    ''' </summary>
    Private PX() As Double
    Private PY() As Double
    Private PZ() As Double
    Private cv As Long
    ''' <summary>
    ''' Colour band for each contour index cv. Color_Calc fills this array.
    ''' </summary>
    Private FCoL() As Long
    ''' <summary>
    ''' Section values indexed by (j, k) on the cut plane. The value 9.0E+150 marks cells with no
    ''' data or cells removed by the surface clip.
    ''' </summary>
    Private Q(,) As Double
    ''' <summary>
    ''' Point numbers at the grid nodes themselves, with the same -1 meaning "no point" as the edge
    ''' arrays.
    ''' </summary>
    Private PoNo(,,) As Double
    Private PoPX(,,) As Double
    Private PoPY(,,) As Double
    Private PoPZ(,,) As Double
    Private delta(,) As Double
    Private deltaMax() As Long
    Private mMax() As Long
    Private Nmax As Long
    ''' <summary>
    ''' Number of points found on the face currently being examined by Calc_X, Calc_Y or Calc_Z.
    ''' </summary>
    Private PPN As Long
    ''' <summary>
    ''' Colour band for each Q cell: 0 for missing, otherwise a value from 1 to ColorNo.
    ''' </summary>
    Private CLF(,) As Long
    Private CoDf As Double
    ''' <summary>
    ''' Surface value at each (x, y) node. XOP_Calc interpolates it along the cut into Z2D, one
    ''' value per j.
    ''' </summary>
    Private F2D(,) As Double
    Private Z2D() As Double

    ''' <summary>
    ''' Finds the band whose range [Sta+ColNo*(i-1), Sta+ColNo*i) holds the level. Without TouchiVC
    ''' the level is StartT+Inta*(cv-1) and the result goes to FCoL(cv); with TouchiVC the level is
    ''' TouchiVT and the result goes to FCoL(1). Example: Sta=0, Ed=100, ColorNo=5 gives ColNo=20;
    ''' Inta=15 and cv=3 give level 30, which falls in band 2.
    ''' </summary>
    Private Sub Color_Calc()
        Dim ColNo As Double
        ' ReDim without Preserve clears the bands stored for earlier cv values.
        ReDim FCoL(FN)
        ColNo = (Ed - Sta) / ColorNo
        If TouchiVC.Checked = False Then
            For i = 1 To ColorNo
                If i < ColorNo Then
                    If Sta + ColNo * (i - 1) <= Val(StartT.Text) + Inta * (cv - 1) And Sta + Inta * (cv - 1) < Sta + ColNo * i Then
                        FCoL(cv) = i
                        ' Setting the loop variable to ColorNo makes Next end the loop once the
                        ' first band matches.
                        i = ColorNo
                    End If
                ElseIf i = ColorNo Then
                    ' The last band has no upper bound, so levels at or above Ed still land in
                    ' band ColorNo.
                    If Sta + ColNo * (i - 1) <= Sta + Inta * (cv - 1) Then
                        FCoL(cv) = i
                        i = ColorNo
                    End If
                End If
            Next i
        ElseIf TouchiVC.Checked = True Then
            For i = 1 To ColorNo
                If i < ColorNo Then
                    If Sta + ColNo * (i - 1) <= Val(TouchiVT.Text) And Val(TouchiVT.Text) < Sta + ColNo * i Then
                        FCoL(1) = i
                        i = ColorNo
                    End If
                ElseIf i = ColorNo Then
                    If Sta + ColNo * (i - 1) <= Val(TouchiVT.Text) Then
                        FCoL(1) = i
                        i = ColorNo
                    End If
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Walks every face lying in a constant-X plane and gathers up to eight points from its four
    ''' corners and four edges. Two points form one segment, appended to L(m, 1..2). With three
    ''' points, the first one that sits exactly on a face corner is dropped and the other two form
    ''' the segment. Faces with four points add nothing. The shared counter m keeps growing across
    ''' calls, so the caller must set it first.
    ''' </summary>
    Private Sub Calc_X()
        For i = 1 To Nx
            For j = 1 To Ny - 1
                For k = 1 To Nz - 1
                    PPN = 0
                    '第1点
                    If PoNo(i, j, (k + 1)) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, (k + 1))
                    End If

                    '第2点
                    If PoNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, k)
                    End If

                    '第3点
                    If PoNo(i, (j + 1), (k + 1)) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, (j + 1), (k + 1))
                    End If

                    '第4点
                    If PoNo(i, (j + 1), k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, (j + 1), k)
                    End If

                    '第5点
                    If LzNo(i, (j + 1), k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, (j + 1), k)
                    End If

                    '第6点
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k)
                    End If

                    '第7点
                    If LyNo(i, j, (k + 1)) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, (k + 1))
                    End If

                    '第8点
                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j, k)
                    End If
                    '-----PnおよびZ-------------------------------------------
                    If PPN = 2 Then
                        L(m, 1) = Pn(1)
                        L(m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 3 Then
                        ' A point whose Y and Z both equal a corner of this face is a node point,
                        ' not an edge crossing. If no point matches, the face adds no segment.
                        If PY(Pn(1)) = Y(j) And PZ(Pn(1)) = Z(k) Or PY(Pn(1)) = Y(j + 1) And PZ(Pn(1)) = Z(k) Or PY(Pn(1)) = Y(j) And PZ(Pn(1)) = Z(k + 1) Or PY(Pn(1)) = Y(j + 1) And PZ(Pn(1)) = Z(k + 1) Then
                            L(m, 1) = Pn(2)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        ElseIf PY(Pn(2)) = Y(j) And PZ(Pn(2)) = Z(k) Or PY(Pn(2)) = Y(j + 1) And PZ(Pn(2)) = Z(k) Or PY(Pn(2)) = Y(j) And PZ(Pn(2)) = Z(k + 1) Or PY(Pn(2)) = Y(j + 1) And PZ(Pn(2)) = Z(k + 1) Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        ElseIf PY(Pn(3)) = Y(j) And PZ(Pn(3)) = Z(k) Or PY(Pn(3)) = Y(j + 1) And PZ(Pn(3)) = Z(k) Or PY(Pn(3)) = Y(j) And PZ(Pn(3)) = Z(k + 1) Or PY(Pn(3)) = Y(j + 1) And PZ(Pn(3)) = Z(k + 1) Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(2)
                            m = m + 1
                        End If
                    ElseIf PPN = 4 Then
                    End If
                Next k
            Next j
            ' The percentage follows the outer index, reaching 100 at i = Nx.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next i
    End Sub
    ''' <summary>
    ''' Same face scan as Calc_X, over faces lying in constant-Y planes. Its corner test compares X
    ''' and Z with the face's grid lines.
    ''' </summary>
    Private Sub Calc_Y()
        For i = 1 To Nx - 1
            For j = 1 To Ny
                For k = 1 To Nz - 1
                    PPN = 0
                    '第1点
                    If PoNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, k)
                    End If

                    '第2点
                    If PoNo(i, j, (k + 1)) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, (k + 1))
                    End If

                    '第3点
                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k)
                    End If

                    '第4点
                    If LxNo(i, j, (k + 1)) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, (k + 1))
                    End If

                    '第5点
                    If PoNo((i + 1), j, (k + 1)) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo((i + 1), j, (k + 1))
                    End If

                    '第6点
                    If LzNo((i + 1), j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo((i + 1), j, k)
                    End If

                    '第7点
                    If PoNo((i + 1), j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo((i + 1), j, k)
                    End If

                    '第8点
                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j, k)
                    End If
                    '-----PnおよびZ-------------------------------------------
                    If PPN = 2 Then
                        L(m, 1) = Pn(1)
                        L(m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 3 Then
                        If PX(Pn(1)) = X(i) And PZ(Pn(1)) = Z(k) Or PX(Pn(1)) = X(i + 1) And PZ(Pn(1)) = Z(k) Or PX(Pn(1)) = X(i) And PZ(Pn(1)) = Z(k + 1) Or PX(Pn(1)) = X(i + 1) And PZ(Pn(1)) = Z(k + 1) Then
                            L(m, 1) = Pn(2)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        ElseIf PX(Pn(2)) = X(i) And PZ(Pn(2)) = Z(k) Or PX(Pn(2)) = X(i + 1) And PZ(Pn(2)) = Z(k) Or PX(Pn(2)) = X(i) And PZ(Pn(2)) = Z(k + 1) Or PX(Pn(2)) = X(i + 1) And PZ(Pn(2)) = Z(k + 1) Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        ElseIf PX(Pn(3)) = X(i) And PZ(Pn(3)) = Z(k) Or PX(Pn(3)) = X(i + 1) And PZ(Pn(3)) = Z(k) Or PX(Pn(3)) = X(i) And PZ(Pn(3)) = Z(k + 1) Or PX(Pn(3)) = X(i + 1) And PZ(Pn(3)) = Z(k + 1) Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(2)
                            m = m + 1
                        End If
                    ElseIf PPN = 4 Then
                    End If
                Next k
            Next j
            ' The outer loop stops at Nx-1, so the percentage divides by Nx-1.
            Form2.ProgressBar1.Value = i / (Nx - 1) * 100
        Next i
    End Sub
    ''' <summary>
    ''' Same face scan as Calc_X, over faces lying in constant-Z planes. Its corner test compares X
    ''' and Y with the face's grid lines.
    ''' </summary>
    Private Sub Calc_Z()
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For k = 1 To Nz
                    PPN = 0
                    '第1点
                    If PoNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, j, k)
                    End If

                    '第2点
                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k)
                    End If

                    '第3点
                    If PoNo((i + 1), j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo((i + 1), j, k)
                    End If

                    '第4点
                    If LyNo((i + 1), j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo((i + 1), j, k)
                    End If

                    '第5点
                    If PoNo((i + 1), (j + 1), k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo((i + 1), (j + 1), k)
                    End If

                    '第6点
                    If LxNo(i, (j + 1), k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, (j + 1), k)
                    End If

                    '第7点
                    If PoNo(i, (j + 1), k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = PoNo(i, (j + 1), k)
                    End If

                    '第8点
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k)
                    End If
                    '-----PnおよびZ-------------------------------------------
                    If PPN = 2 Then
                        L(m, 1) = Pn(1)
                        L(m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 3 Then
                        If PX(Pn(1)) = X(i) And PY(Pn(1)) = Y(j) Or PX(Pn(1)) = X(i + 1) And PY(Pn(1)) = Y(j) Or PX(Pn(1)) = X(i) And PY(Pn(1)) = Y(j + 1) Or PX(Pn(1)) = X(i + 1) And PY(Pn(1)) = Y(j + 1) Then
                            L(m, 1) = Pn(2)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        ElseIf PX(Pn(2)) = X(i) And PY(Pn(2)) = Y(j) Or PX(Pn(2)) = X(i + 1) And PY(Pn(2)) = Y(j) Or PX(Pn(2)) = X(i) And PY(Pn(2)) = Y(j + 1) Or PX(Pn(2)) = X(i + 1) And PY(Pn(2)) = Y(j + 1) Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        ElseIf PX(Pn(3)) = X(i) And PY(Pn(3)) = Y(j) Or PX(Pn(3)) = X(i + 1) And PY(Pn(3)) = Y(j) Or PX(Pn(3)) = X(i) And PY(Pn(3)) = Y(j + 1) Or PX(Pn(3)) = X(i + 1) And PY(Pn(3)) = Y(j + 1) Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(2)
                            m = m + 1
                        End If

                    ElseIf PPN = 4 Then

                    End If
                Next k
            Next j
            Form2.ProgressBar1.Value = i / (Nx - 1) * 100
        Next i
    End Sub
    ''' <summary>
    ''' Checking ConCk clears DanmenCk, so the two boxes are never checked together. ConCk also
    ''' unchecks itself when StartT, FaceNT or IntervalT is empty, and a re-entry through
    ''' CheckedChanged then ends at the first branch.
    ''' </summary>
    Private Sub ConCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConCk.Checked = False Then
            Exit Sub
        ElseIf ConCk.Checked = True Then
            '-------------------------------------------------------------
            DanmenCk.Checked = False
            '-------------------------------------------------------------
            If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Then
                ConCk.Checked = False
                Exit Sub
            Else
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps the two boxes exclusive from the DanmenCk side.
    ''' </summary>
    Private Sub DanmenCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DanmenCk.Checked = True Then
            ConCk.Checked = False
        End If
    End Sub
    '断面図
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Sta, Ed and Inta are shared fields that XOP_Calc and Color_Calc read later, so they must
        ' be set before the axis routine runs. Val of an empty box gives 0.
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
        Dim s As String
        Dim dnCount As Long
        If DanmenT.Text = "" Then
            s = MsgBox("断面を切る位置を入力してください。")
            Exit Sub
        Else
            ' The cut position must lie within minL to maxL, bounds included. Otherwise the
            ' handler only shows a message.
            If (Val(minL.Text) <= Val(DanmenT.Text)) And (Val(DanmenT.Text) <= Val(maxL.Text)) Then
                Me.Cursor = Cursors.WaitCursor

                'ProgressBarの設定
                Form2.Visible = True
                Form2.ProgressBar1.Visible = True

                'cvの順序を数える
                CountL.Text = Val(CountL.Text) + 1
                dnCount = Val(CountL.Text)

                If XOP.Checked = True Then
                    XOP_Calc()
                    If ConCk.Checked = True Then
                        Calc_ContourX()
                    End If
                ElseIf YOP.Checked = True Then
                    YOP_Calc()
                    If ConCk.Checked = True Then
                        Calc_ContourY()
                    End If
                ElseIf ZOP.Checked = True Then
                    ZOP_Calc()
                    If ConCk.Checked = True Then
                        Calc_ContourZ()
                    End If
                End If
                If DanmenCk.Checked = False Then
                    Button10.Text = "断面図（VRML）出力"
                ElseIf DanmenCk.Checked = True Then
                    Button10.Text = "断面図（格子）出力"
                End If

                'ProgressBarを消去する
                Form2.ProgressBar1.Visible = False
                Form2.Visible = False
                Button10.Enabled = True
                ' Button11 is enabled only once both Button9 and Button10 have been enabled.
                If Button9.Enabled = True And Button10.Enabled = True Then
                    Button11.Enabled = True
                End If
                Me.Cursor = Cursors.Default
            Else
                s = MsgBox("範囲外です")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the section at X = DanmenT. It first finds the grid cell that brackets the cut, then
    ''' linearly interpolates F between the two X columns for each (j, k). When DEMCk is checked, it
    ''' replaces values beyond the surface Z2D. When DanmenCk is unchecked, it sorts every value
    ''' into colour bands.
    ''' </summary>
    Private Sub XOP_Calc()
        ReDim Z2D(Ny)

        ReDim Q(Ny, Nz)
        ReDim CLF(Ny, Nz)
        Dim ii As Long, iii As Long
        Dim QDem As Double


        For i = 1 To Nx - 1
            ' A cut lying exactly on a grid line matches the lower cell first, and setting i to
            ' Nx-1 ends the loop there. If no cell matches, ii and iii stay 0.
            If (Xmin + Dx * (i - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Xmin + Dx * i) = True Then
                ii = i
                iii = i + 1
                i = Nx - 1
            End If
        Next i
        iso = iii
        For j = 1 To Ny
            If DEMCk.Checked Then
                ' Resetting QDem for each j makes layers past the surface fall back to the
                ' sentinel until a crossing value is found in this column.
                QDem = 9.0E+150
                Z2D(j) = (F2D(iii, j) - F2D(ii, j)) * (Val(DanmenT.Text) - X(ii)) / (X(iii) - X(ii)) + F2D(ii, j)
            End If
            For k = 1 To Nz
                ' If either neighbouring column is missing, the result is missing too, and the
                ' GoTo also skips the surface handling for this cell.
                If F(ii, j, k) = 9.0E+150 Or F(iii, j, k) = 9.0E+150 Then
                    Q(j, k) = 9.0E+150
                    GoTo Continub
                End If
                ' This is linear interpolation between the two columns. Example: with F(ii)=10,
                ' F(iii)=20, X(ii)=0, X(iii)=10 and a cut at 2.5, (10-20)*2.5/(0-10)+10 = 12.5.
                Q(j, k) = (F(ii, j, k) - F(iii, j, k)) * (Val(DanmenT.Text) - X(ii)) / (X(ii) - X(iii)) + F(ii, j, k)

                If DEMCk.Checked Then
                    ' Layers whose Z exceeds the surface value Z2D(j) are overwritten with QDem.
                    ' At k=1 there is no layer below to interpolate from, so the value becomes the
                    ' sentinel.
                    If Z2D(j) < Z(k) Then
                        If k = 1 Then '最浅層面（０ｍより浅い）の場合
                            Q(j, k) = 9.0E+150
                            QDem = 9.0E+150
                        Else
                            If Z(k - 1) <= Z2D(j) And Z2D(j) <= Z(k) Then
                                ' Interpolates between layers k-1 and k at the surface height.
                                ' Example: with Q(k-1)=5, Q(k)=9, Z(k-1)=0, Z(k)=10 and Z2D=4,
                                ' (9-5)*(4-10)/10+9 = 6.6. Later layers in the same column reuse
                                ' this value through QDem.
                                Q(j, k) = (Q(j, k) - Q(j, k - 1)) * (Z2D(j) - Z(k)) / (Z(k) - Z(k - 1)) + Q(j, k)
                                QDem = Q(j, k)
                            End If
                        End If
                        Q(j, k) = QDem
                    End If
                End If
Continub:
            Next k
        Next j
        If DanmenCk.Checked = False Then
            ' CoDf is the band width, as in Color_Calc. Example: with Sta=0, Ed=100 and ColorNo=5,
            ' the bands start at 0, 20, 40, 60 and 80. Q=47 goes to band 3, Q=-3 is clamped to
            ' band 1, and Q=85 goes to band 5.
            CoDf = (Ed - Sta) / (ColorNo)
            For j = 1 To Ny
                For k = 1 To Nz
                    If Q(j, k) = 9.0E+150 Then
                        CLF(j, k) = 0
                    ElseIf Q(j, k) < Sta Then
                        CLF(j, k) = 1

                    ElseIf Q(j, k) >= (Sta + CoDf * (ColorNo - 1)) Then
                        CLF(j, k) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If (Sta + CoDf * (n - 1)) <= Q(j, k) And Q(j, k) < (Sta + CoDf * (n)) Then
                                CLF(j, k) = n
                            End If
                        Next n
                    End If
                Next k
                ' The percentage here follows j because this loop runs after the section has been
                ' computed.
                Form2.ProgressBar1.Value = j / Ny * 100
            Next j
        End If
    End Sub
End Class
