' Builds a cross-section through a field F sampled on an Nx by Ny by Nz grid at coordinates X, Y,
' Z, and maps values to 155 colour bands spread evenly from Sta to Ed. Button8_Click reads start,
' end and interval into the shared Sta, Ed and Inta, checks the cut position against minL and
' maxL, then runs the X, Y or Z slice routine and, when ConCk is ticked, the matching contour
' routine, showing progress on Form2. XOP_Calc interpolates F onto the cut plane into Q and bands
' each value into CLF, while Color_Calc bands each contour level into FCoL. Calc_X, Calc_Y and
' Calc_Z read the point tables LxNo, LyNo and LzNo, where -1 means no point, and append two-point
' segments to L at row m under cv, so m keeps growing across calls.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled for 1..FN by Color_Calc; a level below Sta matches no band and stays 0.
    ''' </summary>
    Dim FCoL() As Long               '各FN(パラメータ)に対する色番号が入る配列


    ''' <summary>
    ''' Indexed (j, k) over 1..Ny and 1..Nz; XOP_Calc fills it by interpolating F along x.
    ''' </summary>
    Dim Q(,) As Double               '各格子点での断面図データが格納される配列
    ''' <summary>
    ''' Same shape as Q; holds band 1..155, or 0 for values below Sta or when DanmenCk is ticked.
    ''' </summary>
    Dim CLF(,) As Long               'YZ座標に対する色番号の格納配列
    ''' <summary>
    ''' Set to (Ed - Sta) / 155 in XOP_Calc.
    ''' </summary>
    Dim CoDf As Double               '各等高線の段階差データが入る変数

    ''' <summary>
    ''' Level n has value start + Inta * (n - 1), and its colour is the band i whose range Sta +
    ''' Dvnf * (i - 1) up to Sta + Dvnf * i holds it. Example: Sta 0, Ed 155 and Inta 10 give Dvnf
    ''' 1, so level 3 (value 20) lands in band 21. Sta, Ed and Inta must already be set by
    ''' Button8_Click.
    ''' </summary>
    Private Sub Color_Calc()
        ' 各格子点データがどの等高線レベルにいるかの計算
        ReDim FCoL(FN) '各パラメータ配列に対応する等高線レベルが格納された配列

        Dim Dvnf As Double '離散化データの階差を求める式

        ' If Ed equals Sta this is 0, no lower band can match, and any value at or above Sta gets
        ' band 155.
        Dvnf = (Ed - Sta) / 155

        ' 距離に応じて、等高線のレベルを算出
        ' 格子点の個数に応じて振り分け
        If TouchiVC.Checked = False Then
            ' Without TouchiVC, one colour is found for each level 1..FN.
            For n = 1 To FN ' 格子点のパラメータ数だけ

                For i = 1 To 155
                    If i < 155 Then
                        If Sta + Dvnf * (i - 1) <= Val(StartT.Text) + Inta * (n - 1) And Sta + Inta * (n - 1) < Sta + Dvnf * i Then
                            FCoL(n) = i '配列に色番号を入れていく。
                            ' Setting the counter to 155 makes Next step past the limit, ending
                            ' the search once a band is found.
                            i = 155
                        End If
                    ElseIf i = 155 Then
                        ' The top band has no upper limit, so values at or above Ed also get 155.
                        If Sta + Dvnf * (i - 1) <= Sta + Inta * (n - 1) Then '最後の色番号の区分
                            FCoL(n) = i
                            i = 155
                        End If
                    End If
                Next i
            Next n
        ElseIf TouchiVC.Checked = True Then
            ' With TouchiVC ticked only the single value in TouchiVT is banded, into FCoL(1); the
            ' other entries stay 0.
            For i = 1 To 155
                If i < 155 Then
                    If Sta + Dvnf * (i - 1) <= Val(TouchiVT.Text) And Val(TouchiVT.Text) < Sta + Dvnf * i Then
                        FCoL(1) = i '配列に色番号を入れていく。
                        i = 155
                    End If
                ElseIf i = 155 Then
                    If Sta + Dvnf * (i - 1) <= Val(TouchiVT.Text) Then '最後の色番号の区分
                        FCoL(1) = i
                        i = 155
                    End If
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Walks every face of the plane x = X(i) spanning Y(j)..Y(j+1) and Z(k)..Z(k+1) and gathers
    ''' the points on its edges into Pn (point numbers) and Pi, Pj, Pk (grid indices). An LxNo point
    ''' counts only when its position LxPX equals X(i) exactly, so it lies on this plane; LyNo and
    ''' LzNo entries are taken as they are.
    ''' </summary>
    Private Sub Calc_X()

        For i = 1 To Nx
            For j = 1 To Ny - 1
                For k = 1 To Nz - 1 '計算は全部終わっているのでここでデータを取得する
                    ' PPN restarts for each face; Pn, Pi, Pj and Pk are reused, so only entries
                    ' 1..PPN belong to this face.
                    PPN = 0 '初期設定

                    If LxNo(i, j, k + 1) > -1 And LxPX(i, j, k + 1) = X(i) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                    End If
                    If LxNo(i, j, k) > -1 And LxPX(i, j, k) = X(i) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LxNo(i, j + 1, k + 1) > -1 And LxPX(i, j + 1, k + 1) = X(i) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j + 1, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k + 1
                    End If
                    If LxNo(i, j + 1, k) > -1 And LxPX(i, j + 1, k) = X(i) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                    End If
                    If LzNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LzNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                    End If
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LyNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LyNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LyNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                    End If
                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LzNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If


                    '################################交点から２点と３つの場合で振り分け################################
                    If PPN = 2 Then  '２点の時
                        ' Two points on a face form one segment, stored as row m of L for set cv.
                        L(cv, m, 1) = Pn(1)
                        L(cv, m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 3 Then '３点の時
                        ' With three points, the first one (in order 1, 2, 3) whose Y and Z equal
                        ' a face corner is dropped and the other two are joined; if none sits on a
                        ' corner no segment is made.
                        If (PY(Pn(1)) = Y(j) And PZ(Pn(1)) = Z(k)) Or (PY(Pn(1)) = Y(j + 1) And PZ(Pn(1)) = Z(k)) Or (PY(Pn(1)) = Y(j) And PZ(Pn(1)) = Z(k + 1)) Or (PY(Pn(1)) = Y(j + 1) And PZ(Pn(1)) = Z(k + 1)) Then  '2点目も3点目もなない時の処理
                            L(cv, m, 1) = Pn(2)
                            L(cv, m, 2) = Pn(3)
                            m = m + 1
                        ElseIf (PY(Pn(2)) = Y(j) And PZ(Pn(2)) = Z(k)) Or (PY(Pn(2)) = Y(j + 1) And PZ(Pn(2)) = Z(k)) Or (PY(Pn(2)) = Y(j) And PZ(Pn(2)) = Z(k + 1)) Or (PY(Pn(2)) = Y(j + 1) And PZ(Pn(2)) = Z(k + 1)) Then  '1点目も3点目もなない時の処理
                            L(cv, m, 1) = Pn(1)
                            L(cv, m, 2) = Pn(3)
                            m = m + 1
                        ElseIf (PY(Pn(3)) = Y(j) And PZ(Pn(3)) = Z(k)) Or (PY(Pn(3)) = Y(j + 1) And PZ(Pn(3)) = Z(k)) Or (PY(Pn(3)) = Y(j) And PZ(Pn(3)) = Z(k + 1)) Or (PY(Pn(3)) = Y(j + 1) And PZ(Pn(3)) = Z(k + 1)) Then  '1点目も2点目もなない時の処理
                            L(cv, m, 1) = Pn(1)
                            L(cv, m, 2) = Pn(2)
                            m = m + 1
                        End If
                    ElseIf PPN = 4 Then '４点の時
                    End If
                    '################################交点から２点と３つの場合で振り分け################################
                Next k
            Next j
            ' Progress is the share of x planes done; Nx 4 and i 1 give 25.
            Form2.ProgressBar1.Value = (i / Nx) * 100
        Next i
    End Sub

    ''' <summary>
    ''' Same scan for planes y = Y(j), faces spanning X(i)..X(i+1) and Z(k)..Z(k+1). LxNo at column
    ''' i is taken without the LxPX test, while column i+1 needs LxPX to equal X(i+1).
    ''' </summary>
    Private Sub Calc_Y()

        For i = 1 To Nx - 1
            For j = 1 To Ny
                For k = 1 To Nz - 1 '計算は全部終わっているのでここでデータを取得する
                    PPN = 0 '初期設定

                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LxNo(i, j, k + 1) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                    End If
                    If LxNo(i + 1, j, k + 1) > -1 And LxPX(i + 1, j, k + 1) = X(i + 1) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i + 1, j, k + 1)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k + 1
                    End If
                    If LzNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LzNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LxNo(i + 1, j, k) > -1 And LxPX(i + 1, j, k) = X(i + 1) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i + 1, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LzNo(i, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LzNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If

                    '################################交点から２点と３つの場合で振り分け################################
                    If PPN = 2 Then  '２点の時
                        L(cv, m, 1) = Pn(1)
                        L(cv, m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 3 Then '３点の時
                        ' The corner test compares X and Z, since these faces lie in a y plane.
                        If (PX(Pn(1)) = X(i) And PZ(Pn(1)) = Z(k)) Or (PX(Pn(1)) = X(i + 1) And PZ(Pn(1)) = Z(k)) Or (PX(Pn(1)) = X(i) And PZ(Pn(1)) = Z(k + 1)) Or (PX(Pn(1)) = X(i + 1) And PZ(Pn(1)) = Z(k + 1)) Then  '2点目も3点目もなない時の処理
                            L(cv, m, 1) = Pn(2)
                            L(cv, m, 2) = Pn(3)
                            m = m + 1
                        ElseIf (PX(Pn(2)) = X(i) And PZ(Pn(2)) = Z(k)) Or (PX(Pn(2)) = X(i + 1) And PZ(Pn(2)) = Z(k)) Or (PX(Pn(2)) = X(i) And PZ(Pn(2)) = Z(k + 1)) Or (PX(Pn(2)) = X(i + 1) And PZ(Pn(2)) = Z(k + 1)) Then  '1点目も3点目もなない時の処理
                            L(cv, m, 1) = Pn(1)
                            L(cv, m, 2) = Pn(3)
                            m = m + 1
                        ElseIf (PX(Pn(3)) = X(i) And PZ(Pn(3)) = Z(k)) Or (PX(Pn(3)) = X(i + 1) And PZ(Pn(3)) = Z(k)) Or (PX(Pn(3)) = X(i) And PZ(Pn(3)) = Z(k + 1)) Or (PX(Pn(3)) = X(i + 1) And PZ(Pn(3)) = Z(k + 1)) Then  '1点目も2点目もなない時の処理
                            L(cv, m, 1) = Pn(1)
                            L(cv, m, 2) = Pn(2)
                            m = m + 1
                        End If
                    ElseIf PPN = 4 Then '４点の時
                    End If
                    '################################交点から２点と３つの場合で振り分け################################
                Next k
            Next j
            ' Only Nx - 1 cell columns exist here, so progress divides by Nx - 1.
            Form2.ProgressBar1.Value = (i / (Nx - 1)) * 100
        Next i
    End Sub

    ''' <summary>
    ''' Same scan for planes z = Z(k), faces spanning X(i)..X(i+1) and Y(j)..Y(j+1): LxNo at both x
    ''' columns (column i+1 only when LxPX equals X(i+1)) and LyNo at both y sides.
    ''' </summary>
    Private Sub Calc_Z()

        For i = 1 To Nx - 1
            For j = 1 To Ny - 1
                For k = 1 To Nz '計算は全部終わっているのでここでデータを取得する
                    PPN = 0 '初期設定

                    If LxNo(i, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LxNo(i + 1, j, k) > -1 And LxPX(i + 1, j, k) = X(i + 1) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i + 1, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If

                    If LyNo(i + 1, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LyNo(i + 1, j, k)
                        Pi(PPN) = i + 1
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If
                    If LxNo(i + 1, j + 1, k) > -1 And LxPX(i + 1, j + 1, k) = X(i + 1) Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i + 1, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                    End If
                    If LxNo(i, j + 1, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LxNo(i, j + 1, k)
                        Pi(PPN) = i
                        Pj(PPN) = j + 1
                        Pk(PPN) = k
                    End If
                    If LyNo(i, j, k) > -1 Then
                        PPN = PPN + 1 '交点の数を数える。
                        Pn(PPN) = LyNo(i, j, k)
                        Pi(PPN) = i
                        Pj(PPN) = j
                        Pk(PPN) = k
                    End If


                    '################################交点から２点と３つの場合で振り分け################################
                    If PPN = 2 Then  '２点の時
                        L(cv, m, 1) = Pn(1)
                        L(cv, m, 2) = Pn(2)
                        m = m + 1
                    ElseIf PPN = 3 Then '３点の時
                        ' The corner test compares X and Y, since these faces lie in a z plane.
                        If (PX(Pn(1)) = X(i) And PY(Pn(1)) = Y(j)) Or (PX(Pn(1)) = X(i + 1) And PY(Pn(1)) = Y(j)) Or (PX(Pn(1)) = X(i) And PY(Pn(1)) = Y(j + 1)) Or (PX(Pn(1)) = X(i + 1) And PY(Pn(1)) = Y(j + 1)) Then  '2点目も3点目もなない時の処理
                            L(cv, m, 1) = Pn(2)
                            L(cv, m, 2) = Pn(3)
                            m = m + 1
                        ElseIf (PX(Pn(2)) = X(i) And PY(Pn(2)) = Y(j)) Or (PX(Pn(2)) = X(i + 1) And PY(Pn(2)) = Y(j)) Or (PX(Pn(2)) = X(i) And PY(Pn(2)) = Y(j + 1)) Or (PX(Pn(2)) = X(i + 1) And PY(Pn(2)) = Y(j + 1)) Then  '1点目も3点目もなない時の処理
                            L(cv, m, 1) = Pn(1)
                            L(cv, m, 2) = Pn(3)
                            m = m + 1
                        ElseIf (PX(Pn(3)) = X(i) And PY(Pn(3)) = Y(j)) Or (PX(Pn(3)) = X(i + 1) And PY(Pn(3)) = Y(j)) Or (PX(Pn(3)) = X(i) And PY(Pn(3)) = Y(j + 1)) Or (PX(Pn(3)) = X(i + 1) And PY(Pn(3)) = Y(j + 1)) Then  '1点目も2点目もなない時の処理
                            L(cv, m, 1) = Pn(1)
                            L(cv, m, 2) = Pn(2)
                            m = m + 1
                        End If
                    ElseIf PPN = 4 Then '４点の時
                    End If
                    '################################交点から２点と３つの場合で振り分け################################
                Next k
            Next j
            Form2.ProgressBar1.Value = (i / (Nx - 1)) * 100
        Next i
    End Sub

    ''' <summary>
    ''' ConCk and DanmenCk are kept exclusive. Ticking ConCk clears DanmenCk and needs StartT,
    ''' FaceNT and IntervalT filled; if any is empty Button8 is disabled and ConCk is unticked
    ''' again.
    ''' </summary>
    Private Sub ConCk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Unticking, including the untick done below, re-enters this handler and must do nothing,
        ' so it returns here.
        If ConCk.Checked = False Then Exit Sub

        If ConCk.Checked = True Then
            DanmenCk.Checked = False

            If StartT.Text = "" Or FaceNT.Text = "" Or IntervalT.Text = "" Then
                Button8.Enabled = False
                ConCk.Checked = False
                Exit Sub
            Else
                Button8.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ticking DanmenCk clears ConCk, whose handler then returns at once, and enables Button8
    ''' without checking the text boxes ConCk needs.
    ''' </summary>
    Private Sub DanmenCk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If DanmenCk.Checked = True Then
            ConCk.Checked = False
            Button8.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Runs one cross-section for the axis chosen by XOP, YOP or ZOP.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Val gives 0 for empty or non-numeric text, so blank boxes become 0 here; Color_Calc and
        ' XOP_Calc read these shared values.
        Inta = Val(IntervalT.Text)
        Sta = Val(StartT.Text)
        Ed = Val(EndL.Text)

        Dim S As String

        If DanmenT.Text = "" Then
            S = MsgBox("断面を切る位置を入力してください。")
            Exit Sub
        Else
            ' The cut must lie within minL..maxL inclusive; otherwise only a message is shown and
            ' nothing is computed.
            If Val(minL.Text) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Val(maxL.Text) Then
                Me.Cursor = Cursors.WaitCursor
                Form2.Visible = True
                Form2.ProgressBar1.Visible = True
                '独自フォームを配置できるかの確認
                CountL.Text = Val(CountL.Text) + 1

                Dim CtL As Long = Val(CountL.Text) '出力データのカウント数

                ' Only the first ticked option is used; with none ticked nothing is computed, yet
                ' the buttons below are still enabled.
                If XOP.Checked = True Then
                    Call XOP_Calc() '扱うデータの処理
                    If ConCk.Checked = True Then Call Calc_ContourX()
                ElseIf YOP.Checked = True Then
                    Call YOP_Calc()
                    If ConCk.Checked = True Then Call Calc_ContourY()
                ElseIf ZOP.Checked = True Then
                    Call ZOP_Calc()
                    If ConCk.Checked = True Then Call Calc_ContourZ()
                End If
                ' The caption tells whether the output will be the grid section (DanmenCk ticked)
                ' or the coloured VRML one.
                If DanmenCk.Checked = False Then
                    Button10.Text = "断面図（VRML）出力"
                ElseIf DanmenCk.Checked = True Then
                    Button10.Text = "断面図（格子）出力"
                End If

                Form2.ProgressBar1.Visible = False
                Form2.Visible = False
                Button10.Enabled = True
                ' Button11 becomes usable once both Button9 and Button10 are.
                If Button9.Enabled = True And Button10.Enabled = True Then Button11.Enabled = True
                Me.Cursor = Cursors.Default
            Else
                S = MsgBox("範囲外です")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Interpolates F linearly in x onto the plane x = DanmenT for every (j, k) into Q and, unless
    ''' DanmenCk is ticked, bands each value into CLF with the same rule Color_Calc uses.
    ''' </summary>
    Private Sub XOP_Calc()
        Dim cA As Long
        Dim cB As Long

        ' Recreated on each call, so values from a previous cut are reset to 0.
        ReDim Q(Ny, Nz)
        ReDim CLF(Ny, Nz)
        For i = 1 To Nx - 1
            ' Picks the cell whose range Xmin + Dx * (i - 1) to Xmin + Dx * i holds the cut;
            ' setting i to Nx - 1 stops at the first match, so a cut exactly on a node uses the
            ' lower cell.
            If Xmin + Dx * (i - 1) <= Val(DanmenT.Text) And Val(DanmenT.Text) <= Xmin + Dx * i Then
                cA = i
                cB = i + 1
                i = Nx - 1
            End If
        Next i

        For j = 1 To Ny
            For k = 1 To Nz
                ' Linear interpolation between planes cA and cB. Example: X(cA) 0, X(cB) 1, F 10
                ' and 20, cut 0.25 gives (10 - 20) * 0.25 / (0 - 1) + 10 = 12.5.
                Q(j, k) = ((F(cA, j, k) - F(cB, j, k)) * (Val(DanmenT.Text) - X(cA))) / (X(cA) - X(cB)) + F(cA, j, k)
            Next k
        Next j

        If DanmenCk.Checked = False Then

            ' Band width, as Dvnf in Color_Calc.
            CoDf = (Ed - Sta) / 155

            For j = 1 To Ny
                For k = 1 To Nz

                    ' The band loop runs in full without stopping, but the bands do not overlap,
                    ' so at most one sets CLF. Example: Sta 0 and Ed 310 give CoDf 2, and 12.5
                    ' lands in band 7 (12 <= 12.5 < 14).
                    For n = 1 To 155
                        If n < 155 Then
                            If Sta + CoDf * (n - 1) <= Q(j, k) And Q(j, k) < Sta + CoDf * n Then
                                CLF(j, k) = n
                            End If
                        ElseIf n = 155 Then
                            If Sta + CoDf * (n - 1) <= Q(j, k) Then CLF(j, k) = n
                        End If
                    Next n
                Next k
                ' Progress here follows the y index, as the share of rows banded.
                Form2.ProgressBar1.Value = (j / Ny) * 100
            Next j
        End If
    End Sub

End Class
