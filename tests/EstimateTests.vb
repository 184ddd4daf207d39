Imports WindowsApplication1

''' <summary>Measurements, grid box, estimate, grid export, error report, analysis CSV, grid count, clear and exit.</summary>
Public Class EstimateTests
    ''' <summary>
    ''' When a method is given, WNck is ticked and ComboBox1 gets the method before Button3 is
    ''' pressed; with Nothing, the form keeps whatever method and settings it already holds, so
    ''' callers can re-run with the previous choice.
    ''' </summary>
    Private Shared Sub Estimate(f As Form1, Optional method As String = Nothing)
        If method IsNot Nothing Then
            f.WNck.Checked = True
            f.ComboBox1.Text = method
        End If
        Press(f.Button3)
    End Sub

    <Fact>
    Public Sub Loading_measurements_fills_the_ranges_and_opens_the_grid_box()
        OnSta(Sub()
                  Dim file = Path.Combine(Folder(), "m.txt")
                  ' Values split on commas, spaces or line breaks, so the third record reads id 9
                  ' then 8, 4, 6, 40 across two lines; the 0 id stops the read and the row of 100s
                  ' is never counted. Three points remain: X from -5 to 8, Y from 2 to 20, Z from
                  ' 0.5 to 6 and F from -1 to 40.
                  IO.File.WriteAllText(file, "7,1,2,3,4" & vbCrLf & "3 -5 20 0.5 -1" & vbCrLf & "9" & vbCrLf & "8,4,6,40" & vbCrLf & "0,0,0,0,0" & vbCrLf & "5,100,100,100,100")
                  Dim f = Program()
                  ' A file without its 0 id ends the read; the next load still opens its file.
                  Dim cut = Path.Combine(Folder(), "cut.txt")
                  IO.File.WriteAllText(cut, "7,1,2,3,4")
                  Answer(cut)
                  ' The cut file has no 0 id to end it, so the load throws; the next assert checks
                  ' the wait cursor is put back even then.
                  Assert.ThrowsAny(Of Exception)(Sub() Press(f.Button1))
                  Assert.Equal(Cursors.Default, f.Cursor)
                  Answer(file)
                  Press(f.Button1)
                  Assert.Equal("3", f.DataL.Text)
                  Assert.Equal({"-5", "8", "2", "20", "0.5", "6", "-1", "40"},
                               {f.XminL.Text, f.XmaxL.Text, f.YminL.Text, f.YmaxL.Text, f.ZminL.Text, f.ZmaxL.Text, f.FminL.Text, f.FmaxL.Text})
                  Assert.Equal(file, f.FileNameL.Text)
                  ' Loading unlocks the grid box, but the estimate stays off until the node counts
                  ' are filled in.
                  Assert.True(f.XminT.Enabled And f.NzT.Enabled And f.αT.Enabled)
                  Assert.False(f.Button3.Enabled)
              End Sub)
    End Sub

    <Fact>
    Public Sub Grid_box_sets_spacings_and_radii_and_enables_the_estimate_only_with_three_spacings()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  ' Spacing is the box width over n - 1 intervals: 11 nodes across 10 give 1, 5
                  ' across 20 give 5, and the default 3 across 20 give 10.
                  f.YmaxT.Text = "20" : f.ZmaxT.Text = "20" : f.NxT.Text = "11" : f.NyT.Text = "5"
                  Assert.Equal({"1", "5", "10"}, {f.DxL.Text, f.DyL.Text, f.DzL.Text})
                  Assert.Equal({"15", "37", "6"}, {f.RL.Text, f.RT.Text, f.RoT.Text})
                  Assert.True(f.Button3.Enabled And f.Button22.Enabled)
                  ' A single node leaves no interval, so Dz falls back to its placeholder and the
                  ' estimate is switched off again.
                  f.NzT.Text = "1"
                  Assert.Equal("Dz", f.DzL.Text)
                  Assert.False(f.Button3.Enabled)
                  ' A zero or inverted width in x has no valid spacing either, which likewise
                  ' turns the estimate off.
                  f.NzT.Text = "3" : f.XmaxT.Text = "0"
                  Assert.Equal("Dx", f.DxL.Text)
                  Assert.False(f.Button3.Enabled)
                  ' An empty bound clears the derived radius and disables Button22 as well.
                  f.XmaxT.Text = ""
                  Assert.Equal("", f.RoT.Text)
                  Assert.False(f.Button22.Enabled)
              End Sub)
    End Sub

    <Fact>
    Public Sub Linear_fit_reproduces_a_linear_field_at_every_node()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  Estimate(f, "1次式")
                  ' A finished estimate marks the grid as not yet written, turns Button3 into a
                  ' redo button and reports zero unsolvable nodes.
                  Assert.Equal({"未出力", "推定やり直し", "0"}, {f.Label8.Text, f.Button3.Text, f.nullL.Text})
                  ' The linear field has gradient (1, 2, 3), so across a 10-wide box it rises by
                  ' 60 from 1 at one corner to 61 at the opposite one.
                  Assert.Equal(1.0, Val(f.Fmin2L.Text), 6)
                  Assert.Equal(61.0, Val(f.Fmax2L.Text), 6)
                  ' The grid box stays locked until the estimate is undone.
                  Assert.False(f.XminT.Enabled)
                  AssertGrid(Export(f), 3, AddressOf Linear)
              End Sub)
    End Sub

    <Fact>
    Public Sub Quadratic_fit_reproduces_a_quadratic_field_at_every_node()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Quadratic))
                  Estimate(f, "2次式")
                  AssertGrid(Export(f), 3, AddressOf Quadratic)
              End Sub)
    End Sub

    <Fact>
    Public Sub Weighted_average_is_the_inverse_distance_mean()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Quadratic))
                  ' With α = 1 and s = 2 the weight of each point is 1 / (d² + 1)², which the
                  ' expected function below recomputes for each node.
                  f.αT.Text = "1" : f.sT.Text = "2"
                  Estimate(f)
                  AssertGrid(Export(f), 3, Function(x, y, z)
                                               Dim w = Spots.Select(Function(p) 1 / ((x - p(0)) ^ 2 + (y - p(1)) ^ 2 + (z - p(2)) ^ 2 + 1) ^ 2).ToArray()
                                               Return Spots.Select(Function(p, q) w(q) * Quadratic(p(0), p(1), p(2))).Sum() / w.Sum()
                                           End Function)
              End Sub)
    End Sub

    <Fact>
    Public Sub Near_points_only_fits_reproduce_a_linear_field()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  ' Only points within RoT of a node take part, and at least MNPT of them are
                  ' used.
                  f.kinboudataCk.Checked = True
                  f.RoT.Text = "3" : f.MNPT.Text = "6"
                  Estimate(f, "1次式")
                  AssertGrid(Export(f), 3, AddressOf Linear, 0.00001)
                  ' Pressing Button3 while it reads 推定やり直し undoes the estimate, so the settings
                  ' can be edited and the estimate run again.
                  Press(f.Button3)
                  ' A quadratic fit needs a larger count; 12 falls inside the 10 to 20 range that
                  ' the settings check enforces for 2次式.
                  f.RoT.Text = "4" : f.MNPT.Text = "12"
                  Estimate(f, "2次式")
                  AssertGrid(Export(f), 3, AddressOf Linear, 0.00001)
              End Sub)
    End Sub

    <Fact>
    Public Sub Near_points_only_average_tops_up_to_the_minimum_count_from_outside_the_radius()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Quadratic))
                  f.kinboudataCk.Checked = True
                  ' A radius of 0.1 catches almost nothing, so the minimum count of 1 has to be
                  ' met by the nearest point outside it.
                  f.RoT.Text = "0.1" : f.MNPT.Text = "1"
                  Estimate(f)
                  ' No point lies within 0.1 of most nodes, so each takes its nearest point's value.
                  AssertGrid(Export(f), 3, Function(x, y, z)
                                               Dim near = Spots.OrderBy(Function(p) (x - p(0)) ^ 2 + (y - p(1)) ^ 2 + (z - p(2)) ^ 2).First()
                                               Return Quadratic(near(0), near(1), near(2))
                                           End Function)
                  ' 重みなし: every point within the radius counts once, whichever point comes first.
                  Press(f.Button3)
                  ' Ticking 重みなし makes every point inside the radius count equally; a radius of 8
                  ' means d² ≤ 64 in the expected average.
                  f.CheckBox1.Checked = True
                  f.RoT.Text = "8"
                  Estimate(f)
                  AssertGrid(Export(f), 3, Function(x, y, z) Spots.Where(Function(p) (x - p(0)) ^ 2 + (y - p(1)) ^ 2 + (z - p(2)) ^ 2 <= 64).Average(Function(p) Quadratic(p(0), p(1), p(2))))
              End Sub)
    End Sub

    <Fact>
    Public Sub No_weight_locks_alpha_and_s_and_unticking_restores_them()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  f.CheckBox1.Checked = True
                  ' Ticking 重みなし zeroes α and s and locks both fields; unticking it brings back α
                  ' 0 and s 4.
                  Assert.Equal({"0", "0"}, {f.αT.Text, f.sT.Text})
                  Assert.False(f.αT.Enabled Or f.sT.Enabled)
                  Estimate(f, "1次式")
                  AssertGrid(Export(f), 3, AddressOf Linear)
                  Press(f.Button3)
                  f.CheckBox1.Checked = False
                  Assert.Equal({"0", "4"}, {f.αT.Text, f.sT.Text})
                  Assert.True(f.αT.Enabled And f.sT.Enabled)
                  ' Loading points opens s again while 重みなし stays ticked; with α = 0 a point on
                  ' a node then weighs infinitely and gives the node its value.
                  f.CheckBox1.Checked = True
                  ' These points sit exactly on the 3 × 3 × 3 nodes, so each node has one point at
                  ' distance zero.
                  Load(f, Points(AddressOf Linear, Nodes(3)))
                  ' s is set again after the load, and a count of 12 is valid for both methods in
                  ' the loop below.
                  f.sT.Text = "4" : f.MNPT.Text = "12"
                  ' Each pass undoes its estimate with Button3, so the next near-points and method
                  ' combination starts from an editable form.
                  For Each near In {False, True}
                      For Each method In {"1次式", "2次式"}
                          f.kinboudataCk.Checked = near
                          Estimate(f, method)
                          AssertGrid(Export(f), 3, AddressOf Linear)
                          Press(f.Button3)
                      Next
                  Next
              End Sub)
    End Sub

    <Fact>
    Public Sub Saving_at_the_end_writes_the_grid_and_marks_it_written()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  ' With SAVECk ticked the estimate writes the grid by itself when it finishes,
                  ' using the file name queued by Answer.
                  f.SAVECk.Checked = True
                  Dim file = Path.Combine(Folder(), "end.grd")
                  Answer(file)
                  Estimate(f, "1次式")
                  Assert.Equal("出力済み", f.Label8.Text)
                  Dim text = IO.File.ReadAllText(file).Trim()
                  ' The saved text carries KeikaT's text at its end, so that tail is cut off
                  ' before the numbers are parsed.
                  Assert.EndsWith(f.KeikaT.Text, text)
                  IO.File.WriteAllText(file, text.Substring(0, text.Length - f.KeikaT.Text.Length))
                  AssertGrid(Numbers(file), 3, AddressOf Linear)
              End Sub)
    End Sub

    <Fact>
    Public Sub Mistakes_in_the_estimate_settings_are_reported_and_nothing_runs()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  ' The page holding ComboBox1 must be shown, since a WinForms control on a hidden
                  ' tab always reports Visible as False.
                  f.TabControl1.SelectedTab = f.TabPage2
                  f.WNck.Checked = True
                  Assert.True(f.ComboBox1.Visible)
                  ' Each press fails one check in turn: no function chosen, a count of 5 under the
                  ' quadratic's minimum of 10, and a count of 21 over the average's maximum of 20.
                  Answer("OK")
                  Press(f.Button3)
                  f.ComboBox1.Text = "2次式"
                  f.kinboudataCk.Checked = True
                  f.MNPT.Text = "5"
                  Answer("OK")
                  Press(f.Button3)
                  f.WAck.Checked = True
                  Assert.False(f.ComboBox1.Visible)
                  f.MNPT.Text = "21"
                  Answer("OK")
                  Press(f.Button3)
                  Assert.Equal(3, Seen.Count)
                  Assert.Contains("関数を選択してください", Seen(0))
                  Assert.Contains("10以上 20 以下", Seen(1))
                  Assert.Contains("1以上 20 以下", Seen(2))
                  ' After the rejected presses the button keeps its first caption and export stays
                  ' disabled.
                  Assert.Equal("推定実行", f.Button3.Text)
                  Assert.False(f.Button5.Enabled)
              End Sub)
    End Sub

    <Fact>
    Public Sub Unsolvable_nodes_are_marked_9E150_and_filled_from_the_nearest_point()
        OnSta(Sub()
                  Dim f = Program()
                  ' All points on the plane z = 0 leave the z slope of a linear fit undetermined.
                  Dim flat = Spots.Select(Function(p) {p(0), p(1), 0}).ToArray()
                  Load(f, Points(AddressOf Linear, flat))
                  Estimate(f, "1次式")
                  Dim grid = Export(f)
                  ' The first 9 values are the grid header, so only node values are counted
                  ' against the 9E150 marker.
                  Dim empty = grid.Skip(9).Count(Function(v) v = 9.0E+150)
                  ' At least one of the 27 nodes must fail, but not every one of them.
                  Assert.InRange(empty, 1, 26)
                  Assert.Equal(empty.ToString(), f.nullL.Text)
                  ' While unsolvable nodes remain, the grid count cannot be changed.
                  Assert.False(f.NxxT.Enabled)
                  ' Marked nodes are left out of the reported maximum, so it stays below the
                  ' marker.
                  Assert.True(Val(f.Fmax2L.Text) < 9.0E+150)
              End Sub)
    End Sub

    <Fact>
    Public Sub Export_writes_the_header_and_every_value_k_fastest()
        OnSta(Sub()
                  Dim f = Program()
                  ' The extra argument gives 4 nodes per axis, so the export holds 64 values.
                  Load(f, Points(AddressOf Linear), 4)
                  Estimate(f, "1次式")
                  Dim file = Path.Combine(Folder(), "out.grd")
                  Answer(file)
                  Press(f.Button5)
                  Assert.Equal("出力済み", f.Label8.Text)
                  Dim lines = IO.File.ReadAllLines(file)
                  ' The export has two lines, the 9-field header and then all node values with k
                  ' changing fastest.
                  Assert.Equal(2, lines.Length)
                  Assert.Equal(9, lines(0).Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Length)
                  AssertGrid(Numbers(file), 4, AddressOf Linear)
              End Sub)
    End Sub

    <Fact>
    Public Sub Error_report_follows_an_estimate()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  Estimate(f, "1次式")
                  ' Every one of the 20 points falls into either the Np group or the N0 group.
                  Assert.Equal({"20", "20"}, {f.NaL.Text, (Val(f.NpL.Text) + Val(f.N0L.Text)).ToString()})
                  Assert.InRange(Val(f.ErrorMaxL.Text), 0, 0.000001)
                  Assert.InRange(Val(f.ErrorMinL.Text), 0, Val(f.ErrorMaxL.Text))
                  Assert.StartsWith("±", f.allgosa.Text)
                  ' The gradient (1, 2, 3) squared over the 10 x 10 x 10 box, and no curvature.
                  Assert.Equal(14000, Val(f.J1L.Text), 3)
                  Assert.Equal(0, Val(f.J2L.Text), 3)
                  ' Two nodes along x still give the splines' slopes.
                  Press(f.Button3)
                  ' The earlier 1次式 choice stays in place, so the re-run changes only the node
                  ' count in x.
                  f.NxT.Text = "2"
                  Estimate(f)
                  Assert.InRange(CDbl(f.ErrorMinL.Text), 0, 0.000001)
                  Assert.Equal(14000, CDbl(f.J1L.Text), 3)
              End Sub)
    End Sub

    <Fact>
    Public Sub Analysis_csv_lists_each_point_measured_and_estimated()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Quadratic))
                  Estimate(f, "2次式")
                  Dim file = Path.Combine(Folder(), "analysis.csv")
                  Answer(file)
                  Press(f.Button21)
                  ' Invariant culture keeps the decimal point fixed whatever the machine's locale.
                  Dim rows = IO.File.ReadAllLines(file).Select(Function(l) l.Split(","c).Select(Function(t) Double.Parse(t, Globalization.CultureInfo.InvariantCulture)).ToArray()).ToArray()
                  Assert.NotEmpty(rows)
                  For Each r In rows
                      ' The first column is the point's 1-based position in Spots; the next four
                      ' are its coordinates and measured value, and the sixth is the estimate.
                      Dim p = Spots(CInt(r(0)) - 1)
                      Assert.Equal({p(0), p(1), p(2), Quadratic(p(0), p(1), p(2))}, r.Skip(1).Take(4).ToArray())
                      Assert.Equal(r(4), r(5), 4)
                  Next
              End Sub)
    End Sub

    <Fact>
    Public Sub Grid_count_resamples_and_switches_between_the_two_grids()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  Estimate(f, "1次式")
                  ' Five nodes across a width of 10 give 4 intervals of 2.5 on each axis.
                  f.NxxT.Text = "5" : f.NyyT.Text = "5" : f.NzzT.Text = "5"
                  Assert.Equal({"2.5", "2.5", "2.5"}, {f.DxxL.Text, f.DyyL.Text, f.DzzL.Text})
                  Press(f.Button19)
                  AssertGrid(Export(f), 5, AddressOf Linear)
                  ' Button20 swaps back to the original 3-node grid and then offers the way back
                  ' to the resampled one.
                  Press(f.Button20)
                  Assert.Equal("変更後のデータへ", f.Button20.Text)
                  AssertGrid(Export(f), 3, AddressOf Linear)
                  Press(f.Button20)
                  AssertGrid(Export(f), 5, AddressOf Linear)
              End Sub)
    End Sub

    <Fact>
    Public Sub Clear_all_returns_the_window_to_no_data()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  Estimate(f, "1次式")
                  ' Button15 puts every label back to its placeholder and empties the grid box
                  ' entries.
                  Press(f.Button15)
                  Assert.Equal({"NoData", "Xmin", "Fmax", "未入力", "推定実行", "", "NoData"},
                               {f.DataL.Text, f.XminL.Text, f.FmaxL.Text, f.Label8.Text, f.Button3.Text, f.NxT.Text, f.Xmin2L.Text})
                  Assert.False(f.Button3.Enabled Or f.Button5.Enabled Or f.XminT.Enabled Or f.ComboBox1.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub Exit_and_closing_ask_while_the_grid_is_not_written()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  ' The grid has not been written, so exiting and closing must both ask first.
                  Estimate(f)
                  Answer("Cancel")
                  Press(f.Button4)
                  Answer("Cancel")
                  f.Close()
                  ' Cancel keeps the window open, and OK lets it close and be disposed.
                  Assert.True(f.Visible)
                  Answer("OK")
                  f.Close()
                  Assert.True(f.IsDisposed)
                  ' Exiting once and closing twice give three identical prompts.
                  Assert.Equal(Enumerable.Repeat("確認:格子データ未出力です。本当に終了しますか？", 3), Seen)
              End Sub)
    End Sub
End Class
