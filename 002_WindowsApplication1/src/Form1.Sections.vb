' Builds vertical cross-sections through a 3D gridded field F and links contour crossing points
' into line segments. Button8_Click reads the start, end and interval values, checks the cut
' position, then calls XOP_Calc, YOP_Calc or ZOP_Calc, and the matching contour routine when ConCk
' is on. XOP_Calc and YOP_Calc interpolate F onto the cut plane in Q, can clip Q above a ground
' surface F2D, and classify each node into a colour band in CLF. Calc_X/Y/Z add segments to L
' through the shared counter m, and Color_Calc maps a contour level to a band. The value 9.0E+150
' marks nodes with no data throughout.
Imports System.Drawing.Imaging


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to PN2, the upper grid index of the interval that holds the cut.
    ''' </summary>
    Dim iso As Long
    Dim X(), Y(), Z() As Double
    ''' <summary>
    ''' Point numbers of contour crossings on grid edges along x, y and z. A value above -1 means
    ''' the edge has a crossing, and the number indexes PX/PY/PZ.
    ''' </summary>
    Dim LxNo(,,) As Long
    Dim LyNo(,,) As Long
    Dim LzNo(,,) As Long
    ''' <summary>
    ''' Pn is scratch space for one cell's crossing numbers, filled from index 1, so it needs at
    ''' least five slots.
    ''' </summary>
    Dim PX(), PY(), PZ(), Pn() As Double
    Dim cv As Long
    ''' <summary>
    ''' Colour band per contour level, indexed by level number cv, or by 1 when a single value is
    ''' used.
    ''' </summary>
    Dim FCoL() As Long
    Dim Q(,) As Double
    Dim PPN As Long
    ''' <summary>
    ''' Colour band per section node: 0 for no data, otherwise 1..ColorNo.
    ''' </summary>
    Dim CLF(,) As Long
    Dim CoDf As Double
    Dim ColorNo As Long
    ''' <summary>
    ''' F2D holds ground elevation per (x, y) node, and Z2D holds that elevation interpolated along
    ''' the cut.
    ''' </summary>
    Dim F2D(,) As Double
    Dim Z2D() As Double

    Friend WithEvents DanmenCk As System.Windows.Forms.CheckBox
    Friend WithEvents ConCk As System.Windows.Forms.CheckBox
    Friend WithEvents DanmenT As System.Windows.Forms.TextBox
    Friend WithEvents CountL As System.Windows.Forms.Label
    Friend WithEvents ZOP As System.Windows.Forms.RadioButton
    Friend WithEvents YOP As System.Windows.Forms.RadioButton
    Friend WithEvents XOP As System.Windows.Forms.RadioButton
    Friend WithEvents DEMCk As System.Windows.Forms.CheckBox

#Region "等値線の計算"
    ''' <summary>
    ''' Splits [Sta, Ed] into ColorNo equal bands of width dd and stores the band that holds the
    ''' level value. Setting i = ColorNo ends the loop at the first match. A value below Sta matches
    ''' no band, so its entry stays 0. Example: Sta=0, Ed=100, ColorNo=10, Inta=5, cv=3 gives level
    ''' 10, which lands in band 2 (10 &lt;= 10 &lt; 20).
    ''' </summary>
    Private Sub Color_Calc()
        FCoL = New Long(FN) {}
        Dim dd As Double
        dd = (Ed - Sta) / ColorNo
        If TouchiVC.Checked = False Then
            For i = 1 To ColorNo
                If i < ColorNo Then
                    If ((Sta + dd * (i - 1)) <= Val(StartT.Text) + Inta * (cv - 1)) And (Sta + Inta * (cv - 1) < Sta + dd * i) Then
                        FCoL(cv) = i
                        i = ColorNo
                    End If
                ElseIf i = ColorNo Then
                    If (Sta + dd * (i - 1)) <= Sta + Inta * (cv - 1) Then
                        FCoL(cv) = i
                        i = ColorNo
                    End If
                End If
            Next
        ElseIf TouchiVC.Checked = True Then
            For i = 1 To ColorNo
                If i < ColorNo Then
                    If ((Sta + dd * (i - 1)) <= Val(TouchiVT.Text)) And (Val(TouchiVT.Text) < Sta + dd * i) Then
                        FCoL(1) = i
                        i = ColorNo
                    End If
                ElseIf i = ColorNo Then
                    If ((Sta + dd * (i - 1)) <= Val(TouchiVT.Text)) Then
                        FCoL(1) = i
                        i = ColorNo
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Scans every cell of each x-plane, whose edges are two z-edges (at j and j+1) and two y-edges
    ''' (at k and k+1). Their crossing points are gathered into Pn. Two crossings give one segment
    ''' in L at row m. Four crossings form an ambiguous cell that yields two segments. One or three
    ''' crossings add nothing.
    ''' </summary>
    Private Sub Calc_X()
        For i = 1 To Nx
            For j = 1 To Ny - 1
                For k = 1 To Nz - 1
                    PPN = 0
                    If LzNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j + 1, k)
                    End If
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k)
                    End If
                    If LyNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k + 1)
                    End If
                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j, k)
                    End If
                    If PPN = 2 Then
                        L(m, 1) = Pn(1)
                        L(m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 4 Then
                        ' To resolve the four-crossing case, Pn(2) is joined to whichever of Pn(4)
                        ' or Pn(1) lies closer in the y-z plane. The remaining two points form the
                        ' second segment.
                        If ((PY(Pn(2)) - PY(Pn(4))) ^ 2 + (PZ(Pn(2)) - PZ(Pn(4))) ^ 2) ^ 0.5 <= ((PY(Pn(2)) - PY(Pn(1))) ^ 2 + (PZ(Pn(2)) - PZ(Pn(1))) ^ 2) ^ 0.5 Then
                            L(m, 1) = Pn(4)
                            L(m, 2) = Pn(2)
                            m = m + 1
                            L(m, 1) = Pn(3)
                            L(m, 2) = Pn(1)
                            m = m + 1
                        Else
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(2)
                            m = m + 1
                            L(m, 1) = Pn(3)
                            L(m, 2) = Pn(4)
                            m = m + 1
                        End If
                    End If
                Next
            Next
            ' Progress is reported once per plane, as a percentage of Nx.
            Form2.ProgressBar1.Value = i / Nx * 100
        Next
    End Sub
    ''' <summary>
    ''' Same as Calc_X, but works on cells of each y-plane, using x-edges at k and k+1 and z-edges
    ''' at i and i+1.
    ''' </summary>
    Private Sub Calc_Y()
        For i = 1 To Nx - 1
            For j = 1 To Ny
                For k = 1 To Nz - 1
                    PPN = 0
                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k)
                    End If
                    If LxNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k + 1)
                    End If
                    If LzNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i + 1, j, k)
                    End If
                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LzNo(i, j, k)
                    End If
                    If PPN = 2 Then
                        L(m, 1) = Pn(1)
                        L(m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 4 Then
                        ' Pn(1) is joined to whichever of Pn(4) or Pn(3) lies closer in the x-z
                        ' plane.
                        If ((PX(Pn(1)) - PX(Pn(4))) ^ 2 + (PZ(Pn(1)) - PZ(Pn(4))) ^ 2) ^ 0.5 <= ((PX(Pn(1)) - PX(Pn(3))) ^ 2 + (PZ(Pn(1)) - PZ(Pn(3))) ^ 2) ^ 0.5 Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(4)
                            m = m + 1
                            L(m, 1) = Pn(2)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        Else
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(3)
                            m = m + 1
                            L(m, 1) = Pn(2)
                            L(m, 2) = Pn(4)
                            m = m + 1
                        End If
                    End If
                Next k
            Next j
            Form2.ProgressBar1.Value = i / (Nx - 1) * 100
        Next i
    End Sub
    ''' <summary>
    ''' Same as Calc_X for cells of each z-plane. Edges are gathered in the order x-edge at j,
    ''' y-edge at i+1, x-edge at j+1, y-edge at i.
    ''' </summary>
    Private Sub Calc_Z()
        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For k = 1 To Nz
                    PPN = 0
                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j, k)
                    End If
                    If LyNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i + 1, j, k)
                    End If
                    If LxNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LxNo(i, j + 1, k)
                    End If
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1
                        Pn(PPN) = LyNo(i, j, k)
                    End If
                    If PPN = 2 Then
                        L(m, 1) = Pn(1)
                        L(m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 4 Then
                        ' Compares squared distances. This picks the same pairing as comparing
                        ' true distances, without the square root.
                        If (PX(Pn(1)) - PX(Pn(4))) ^ 2 + (PY(Pn(1)) - PY(Pn(4))) ^ 2 <= (PX(Pn(1)) - PX(Pn(2))) ^ 2 + (PY(Pn(1)) - PY(Pn(2))) ^ 2 Then
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(4)
                            m = m + 1
                            L(m, 1) = Pn(3)
                            L(m, 2) = Pn(2)
                            m = m + 1
                        Else
                            L(m, 1) = Pn(1)
                            L(m, 2) = Pn(2)
                            m = m + 1
                            L(m, 1) = Pn(4)
                            L(m, 2) = Pn(3)
                            m = m + 1
                        End If
                    End If
                Next k
            Next j
            Form2.ProgressBar1.Value = i / (Nx - 1) * 100
        Next i
    End Sub
#End Region
#Region "鉛直方向断面作成"
    ''' <summary>
    ''' Keeps ConCk and DanmenCk mutually exclusive. It also refuses to stay checked while the
    ''' start, face or interval box is empty. Unchecking DanmenCk from here leaves that handler with
    ''' nothing to do.
    ''' </summary>
    Private Sub ConCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ConCk.Checked = False Then
            Exit Sub
        ElseIf ConCk.Checked = True Then
            DanmenCk.Checked = False
            If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Then
                ConCk.Checked = False
            Else
            End If
        End If

    End Sub

    Private Sub DanmenCk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If DanmenCk.Checked Then
            ConCk.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Sta, Inta and Ed must be set before the section routines run, because the colour bands are
    ''' built from them. An empty position shows a prompt, and a position outside [minL, maxL] shows
    ''' an out-of-range message.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)
        Dim cv As Long
        Dim n As String
        If DanmenT.Text = "" Then
            n = MsgBox("断面を切る位置を入力してください。")
        ElseIf Val(minL.Text) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Val(maxL.Text) Then
            Me.Cursor = Cursors.WaitCursor
            Form2.Visible = True
            Form2.ProgressBar1.Visible = True
            ' CountL counts sections made. Its new value goes into the local cv.
            CountL.Text = Val(CountL.Text) + 1
            cv = Val(CountL.Text)
            If XOP.Checked Then
                Call XOP_Calc()
                If ConCk.Checked Then
                    Calc_ContourX()
                End If
            ElseIf YOP.Checked Then
                Call YOP_Calc()
                If ConCk.Checked Then
                    Calc_ContourY()
                End If
            ElseIf ZOP.Checked Then
                Call ZOP_Calc()
                If ConCk.Checked Then
                    Calc_ContourZ()
                End If
            End If
            ' The output button label follows the mode: VRML output when DanmenCk is off, grid
            ' output when it is on.
            If DanmenCk.Checked = False Then
                Button10.Text = "断面図（VRML）出力"
            ElseIf DanmenCk.Checked = True Then
                Button10.Text = "断面図（格子）出力"
            End If
            Form2.ProgressBar1.Visible = False
            Form2.Visible = False
            Button10.Enabled = True
            ' Button11 is enabled only once both Button9 and Button10 are enabled.
            If Button9.Enabled And Button10.Enabled Then
                Button11.Enabled = True
            End If
            Me.Cursor = Cursors.Default
        Else
            n = MsgBox("範囲外です")
        End If
    End Sub

#Region "鉛直断面・X方向"
    ''' <summary>
    ''' Makes a section at constant x. It finds the grid interval [PN1, PN2] that holds the cut,
    ''' then interpolates F linearly between those two y-z slices into Q(j, k).
    ''' </summary>
    Private Sub XOP_Calc()
        Dim PN1, PN2 As Long
        Dim Z1 As Double
        ReDim Z2D(Ny)
        ReDim Q(Ny, Nz)
        ReDim CLF(Ny, Nz)
        ' A cut that lies exactly on a grid line matches the lower interval first. Setting i = Nx
        ' - 1 stops the search there.
        For i = 1 To Nx - 1
            If Xmin + Dx * (i - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Xmin + Dx * i Then
                PN1 = i
                PN2 = i + 1
                i = Nx - 1
            End If
        Next
        iso = PN2
        For j = 1 To Ny
            If DEMCk.Checked Then
                Z1 = 9.0E+150
                ' Ground elevation is interpolated the same way as the field, so every column j
                ' gets its own surface height.
                Z2D(j) = (F2D(PN2, j) - F2D(PN1, j)) * (Val(DanmenT.Text) - X(PN1)) / (X(PN2) - X(PN1)) + F2D(PN1, j)
            End If
            For k = 1 To Nz
                ' If either neighbouring node has no data, the result has no data too.
                If F(PN1, j, k) = 9.0E+150 Or F(PN2, j, k) = 9.0E+150 Then
                    Q(j, k) = 9.0E+150
                Else
                    ' This is linear interpolation from PN1 toward PN2. Example: X(PN1)=0,
                    ' X(PN2)=10, cut at 4, F values 2 and 7 give (2-7)*4/(-10)+2 = 4.
                    Q(j, k) = (F(PN1, j, k) - F(PN2, j, k)) * (Val(DanmenT.Text) - X(PN1)) / (X(PN1) - X(PN2)) + F(PN1, j, k)
                    If DEMCk.Checked Then
                        ' Nodes above the ground surface are overwritten. Z1 carries the surface
                        ' value up the column, so every higher node gets the same value. If the
                        ' surface is below the first level, those nodes get the no-data marker
                        ' instead.
                        If Z2D(j) < Z(k) Then
                            If k = 1 Then '地表面にぶつかる場合
                                Q(j, k) = 9.0E+150
                                Z1 = 9.0E+150
                            Else
                                If Z(k - 1) <= Z2D(j) And Z2D(j) <= Z(k) Then
                                    ' Interpolates between levels k-1 and k at the surface height.
                                    ' Example: Z=10 and 20, surface 14, Q=5 and 15 give
                                    ' 10*(-6)/10+15 = 9.
                                    Q(j, k) = (Q(j, k) - Q(j, k - 1)) * (Z2D(j) - Z(k)) / (Z(k) - Z(k - 1)) + Q(j, k)
                                    Z1 = Q(j, k)
                                End If
                            End If
                            Q(j, k) = Z1
                        End If
                    End If
                End If
            Next
        Next
        ' Colour classes are computed only when DanmenCk is off. Values below Sta go to band 1,
        ' and values at or above the last band's start go to ColorNo. Example: Sta=0, Ed=100,
        ' ColorNo=10 gives CoDf=10, so Q=37 goes to band 4 (30 <= 37 < 40).
        If DanmenCk.Checked = False Then
            CoDf = (Ed - Sta) / ColorNo
            For j = 1 To Ny
                For k = 1 To Nz
                    If Q(j, k) = 9.0E+150 Then
                        CLF(j, k) = 0
                    ElseIf Q(j, k) < Sta Then
                        CLF(j, k) = 1
                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(j, k) Then
                        CLF(j, k) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Sta + CoDf * (n - 1) <= Q(j, k) And Q(j, k) < Sta + CoDf * n Then
                                CLF(j, k) = n
                            End If
                        Next
                    End If
                Next
                Form2.ProgressBar1.Value = j / Ny * 100
            Next
        End If
    End Sub
#End Region
#Region "鉛直断面・Y方向"
    ''' <summary>
    ''' Mirrors XOP_Calc with x and y swapped. It cuts at constant y between Y(PN1) and Y(PN2) and
    ''' fills Q(i, k) and CLF(i, k) over the x-z plane.
    ''' </summary>
    Private Sub YOP_Calc()
        Dim PN1, PN2 As Long
        Dim Z1 As Double
        ReDim Z2D(Nx)
        ReDim Q(Nx, Nz)
        ReDim CLF(Nx, Nz)
        For j = 1 To Ny - 1
            If Ymin + Dy * (j - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Ymin + Dy * j Then
                PN1 = j
                PN2 = j + 1
                j = Ny - 1
            End If
        Next
        iso = PN2
        For i = 1 To Nx
            If DEMCk.Checked Then
                Z1 = 9.0E+150
                ' Ground height for column i is interpolated between the two y-rows that bracket
                ' the cut.
                Z2D(i) = (F2D(i, PN2) - F2D(i, PN1)) * (Val(DanmenT.Text) - Y(PN1)) / (Y(PN2) - Y(PN1)) + F2D(i, PN1)
            End If
            For k = 1 To Nz
                If F(i, PN1, k) = 9.0E+150 Or F(i, PN2, k) = 9.0E+150 Then
                    Q(i, k) = 9.0E+150
                Else
                    ' Same linear interpolation as the x case, weighted by the distance from
                    ' Y(PN1).
                    Q(i, k) = (F(i, PN1, k) - F(i, PN2, k)) * (Val(DanmenT.Text) - Y(PN1)) / (Y(PN1) - Y(PN2)) + F(i, PN1, k)
                    If DEMCk.Checked Then
                        If Z2D(i) < Z(k) Then
                            If k = 1 Then '地表面にぶつかる場合
                                Q(i, k) = 9.0E+150
                                Z1 = 9.0E+150
                            Else
                                If Z(k - 1) <= Z2D(i) And Z2D(i) <= Z(k) Then
                                    Q(i, k) = (Q(i, k) - Q(i, k - 1)) * (Z2D(i) - Z(k)) / (Z(k) - Z(k - 1)) + Q(i, k)
                                    Z1 = Q(i, k)
                                End If
                            End If
                            Q(i, k) = Z1
                        End If
                    End If
                End If
            Next
        Next
        ' Same band rules as XOP_Calc, with 0 meaning no data.
        If DanmenCk.Checked = False Then
            CoDf = (Ed - Sta) / ColorNo
            For i = 1 To Nx
                For k = 1 To Nz
                    If Q(i, k) = 9.0E+150 Then
                        CLF(i, k) = 0
                    ElseIf Q(i, k) < Sta Then
                        CLF(i, k) = 1
                    ElseIf Sta + CoDf * (ColorNo - 1) <= Q(i, k) Then
                        CLF(i, k) = ColorNo
                    Else
                        For n = 1 To ColorNo
                            If Sta + CoDf * (n - 1) <= Q(i, k) And Q(i, k) < Sta + CoDf * n Then
                                CLF(i, k) = n
                            End If
                        Next
                    End If
                Next k
                Form2.ProgressBar1.Value = i / Nx * 100
            Next i
        End If
    End Sub
#End Region
#End Region

End Class
