Imports System.Text.RegularExpressions
Imports WindowsApplication1

''' <summary>Isosurfaces, sections, points, animation, legend, colour tables, VRML history, data distribution, view and light.</summary>
Public Class VrmlTests
    ''' <summary>The colour band of a value, as the program assigns it: 1 below Sta, ColorNo from the last band up.</summary>
    Private Shared Function Band(value As Double, sta As Double, ed As Double, count As Integer) As Integer
        ' Band width is (ed - sta) / count; the floor of the offset over that width plus one,
        ' clamped to 1..count. For sta 1, ed 65 and 155 bands, value 17 gives floor(16 * 155 / 64)
        ' + 1 = 38 + 1 = 39, and value 65 gives 156, clamped to 155.
        Return Math.Max(1, Math.Min(count, CInt(Math.Floor((value - sta) / ((ed - sta) / count))) + 1))
    End Function

    Private Shared Sub AssertOnLevel(points As Double(), field As Func(Of Double, Double, Double, Double), level As Double)
        ' The points come as flat x, y, z triples; the field at each must equal the level to 6
        ' decimal places.
        For q = 0 To points.Length - 1 Step 3
            Assert.Equal(level, field(points(q), points(q + 1), points(q + 2)), 6)
        Next
    End Sub

    ''' <summary>Checks a face or line index list: groups ended by -1, every index naming a point.</summary>
    Private Shared Sub AssertIndexes(index As Double(), pointCount As Integer, size As Integer)
        ' Each group holds size indexes followed by a -1, so the list length is a multiple of size
        ' + 1; for triangles that is 4.
        Assert.Equal(0, index.Length Mod (size + 1))
        For q = 0 To index.Length - 1
            ' The slot at q Mod (size + 1) = size must be the -1 end; every other slot must name
            ' one of the points.
            If q Mod (size + 1) = size Then Assert.Equal(-1, index(q)) Else Assert.InRange(index(q), 0, pointCount - 1)
        Next
    End Sub

    <Fact>
    Public Sub Automatic_levels_run_from_the_minimum_past_the_maximum()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  ' Linear on the 5-node grid runs from 1 to 61; five levels from 1 in steps of 16
                  ' end at 1 + 16 * 4 = 65, above the maximum.
                  Assert.Equal({"1", "5", "16", "65", "65"}, {f.StartT.Text, f.FaceNT.Text, f.IntervalT.Text, f.EndT.Text, f.EndL.Text})
                  Assert.True(f.Button9.Enabled And f.Button14.Enabled)
                  f.StartT.Text = "0" : f.FaceNT.Text = "4" : f.EndT.Text = "10"
                  ' Start 0, 4 levels and end 10 give an interval of (10 - 0) / 3 = 3.3333 to four
                  ' places, and a last level of 3 * 3.3333 = 9.9999.
                  Assert.Equal({"3.3333", "9.9999"}, {f.IntervalT.Text, f.EndL.Text})
                  f.FaceNT.Text = "1"
                  Press(f.Button6)
                  ' With a single level, Button6 sets both the interval and the end to 0.
                  Assert.Equal({"0", "0"}, {f.IntervalT.Text, f.EndT.Text})
                  f.TouchiVC.Checked = True
                  Assert.True(f.TouchiVT.Visible)
                  f.ToumeiCK.Checked = True
                  ' The transparency percentage starts at 50 and is clamped to 0..100 as it is
                  ' typed.
                  Assert.Equal("50", f.ParcentT.Text)
                  f.ParcentT.Text = "150"
                  Assert.Equal("100", f.ParcentT.Text)
                  f.ParcentT.Text = "-5"
                  Assert.Equal("0", f.ParcentT.Text)
                  f.ToumeiCK.Checked = False
                  Assert.False(f.ParcentT.Enabled)
              End Sub)
    End Sub

    <Fact>
    Public Sub Isosurface_vrml_puts_every_vertex_on_its_level()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  Dim text = Saved(f.Button9)
                  Assert.StartsWith("#VRML V2.0 utf8", text)
                  Dim points = Lists(text, "point"), faces = Lists(text, "coordIndex")
                  ' One point list for each level: 1, 17, 33, 49 and 65.
                  Assert.Equal(5, points.Count)
                  For cv = 0 To 4
                      AssertOnLevel(points(cv), AddressOf Linear, 1 + 16 * cv)
                      AssertIndexes(faces(cv), points(cv).Length \ 3, 3)
                  Next
                  Assert.All({1, 2, 3}, Sub(cv) Assert.NotEmpty(faces(cv)))
                  ' Level 65 lies above the grid's maximum of 61, so its surface has no points.
                  Assert.Empty(points(4))
                  ' By default the file switches the headlight off and uses a directional light.
                  Assert.Contains("headlight FALSE", text)
                  Assert.Contains("DirectionalLight{", text)
                  Assert.True(Forms.Form3.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub Isosurface_options_add_transparency_grid_lines_points_and_light()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear, 3)
                  f.ToumeiCK.Checked = True : f.XGridCk.Checked = True : f.PointCk.Checked = True
                  f.GridS3Ck.Checked = True : f.hedlightCk.Checked = True : f.BackCk.Checked = True
                  Dim text = Saved(f.Button9)
                  ' Runs of spaces are collapsed twice before matching, so the check holds
                  ' whatever the spacing.
                  Assert.Contains("transparency 0.5", text.Replace("  ", " ").Replace("  ", " "))
                  Assert.Contains("emissiveColor", text)
                  Assert.Contains("headlight TRUE", text)
                  Assert.DoesNotContain("DirectionalLight", text)
                  Assert.Contains("1 1 1", text)
                  ' PointCk draws one sphere for each of the 27 measuring points of the 3-node
                  ' cube.
                  Assert.Equal(27, Regex.Matches(text, "geometry Sphere").Count)
                  Assert.Equal(5 + 5 + 1, Regex.Matches(text, "geometry IndexedLineSet").Count + Regex.Matches(text, "geometry IndexedFaceSet").Count)
                  Dim lines = Lists(text, "coordIndex")
                  Assert.Equal(2 * (3 + 3 + 3) * 3, lines.Last().Length)
              End Sub)
    End Sub

    <Fact>
    Public Sub A_single_value_surface_asks_for_more_values()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.TouchiVC.Checked = True
                  f.TouchiVT.Text = "20"
                  ' After the surface at 20, the input box is answered with 30 and the next prompt
                  ' with Cancel, so two surfaces are drawn.
                  Dim points = Lists(Saved(f.Button9, "30|OK", "Cancel"), "point")
                  Assert.Equal(2, points.Count)
                  AssertOnLevel(points(0), AddressOf Linear, 20)
                  AssertOnLevel(points(1), AddressOf Linear, 30)
                  ' Two dialogs were answered; the first reports the level already drawn.
                  Assert.Equal(2, Seen.Count)
                  Assert.Contains("描いた面 = 20", Seen(0))
              End Sub)
    End Sub

    <Fact>
    Public Sub Sections_cut_the_grid_at_the_typed_position_in_each_direction()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.SokumenCk.Checked = True
                  For Each cut In {f.XOP, f.YOP, f.ZOP}
                      cut.Checked = True
                      f.DanmenT.Text = "5"
                      Dim text = Saved(f.Button10)
                      Dim section = Lists(text, "point")(0), bands = Lists(text, "colorIndex")(0)
                      Dim axis = If(cut Is f.XOP, 0, If(cut Is f.YOP, 1, 2))
                      ' The section at 5 holds one point for each node of the 5 by 5 cut, each
                      ' with 5 on the cut's axis.
                      Assert.Equal(25 * 3, section.Length)
                      For q = 0 To 24
                          Assert.Equal(5, section(3 * q + axis), 9)
                      Next
                      ' The first quad's corners are points 0, 5, 6 and 1.
                      Assert.Equal({0, 5, 6, 1, -1}, Lists(text, "coordIndex")(0).Take(5))
                      ' The colour index of each corner is its band for levels from 1 to 65 in 155
                      ' bands.
                      Assert.Equal({0, 5, 6, 1}.Select(Function(p) CDbl(Band(Linear(section(3 * p), section(3 * p + 1), section(3 * p + 2)), 1, 65, 155))), bands.Take(4))
                      ' SokumenCk adds the side faces as further point lists after the section.
                      Assert.True(Lists(text, "point").Count > 1)
                      Assert.Equal("VRML_断面図", Forms.Form5.Text)
                      Assert.True(Forms.Form5.Visible)
                  Next
                  ' CountL has counted the three sections saved.
                  Assert.Equal("3", f.CountL.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub Section_contours_lie_on_the_levels()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.SokumenCk.Checked = True
                  f.ConCk.Checked = True
                  f.DanmenT.Text = "5"
                  Dim text = Saved(f.Button10)
                  Dim contour = Lists(text, "point")(1)
                  Assert.NotEmpty(contour)
                  For q = 0 To contour.Length - 1 Step 3
                      Dim value = Linear(contour(q), contour(q + 1), contour(q + 2))
                      ' Every contour point lies on one of the five automatic levels.
                      Assert.Contains(Math.Round(value, 6), {1.0, 17, 33, 49, 65})
                  Next
                  ' One cell whose level 1 runs through its top-left, then its bottom-right corner
                  ' and crosses two other edges: one segment, without the corner point.
                  For Each cut In {f.XOP, f.YOP, f.ZOP}
                      ' On the unit cell the first g has corner values g(0,0) = 0, g(1,0) = 2,
                      ' g(0,1) = 1 and g(1,1) = 0, the second g(0,0) = 0, g(1,0) = 1, g(0,1) = 2
                      ' and g(1,1) = 0; level 1 meets one corner in each case.
                      For Each g As Func(Of Double, Double, Double) In {Function(s, t) 2 * s + t - 3 * s * t, Function(s, t) s + 2 * t - 3 * s * t}
                          ' g is laid on the two axes that span the cut, scaled by 10, so the
                          ' single cell of a 2-node grid covers the cube.
                          Dim field As Func(Of Double, Double, Double, Double) = Function(x, y, z) If(cut Is f.XOP, g(y / 10, z / 10), If(cut Is f.YOP, g(x / 10, z / 10), g(x / 10, y / 10)))
                          Press(f.Button3)
                          Gridded(field, 2)
                          f.StartT.Text = "1" : f.FaceNT.Text = "1"
                          Press(f.Button6)
                          cut.Checked = True
                          f.DanmenT.Text = "5"
                          contour = Lists(Saved(f.Button10), "point")(1)
                          ' Exactly one segment: two points of three numbers.
                          Assert.Equal(2 * 3, contour.Length)
                          AssertOnLevel(contour, field, 1)
                      Next
                  Next
              End Sub)
    End Sub

    <Fact>
    Public Sub Without_sides_further_cuts_are_offered_in_turn()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.DanmenT.Text = "5"
                  ' After the X cut at 5: another X cut at 2.5, Cancel ends the X cuts, OK accepts
                  ' the Y question, a Y cut at 7.5, Cancel ends the Y cuts, and Cancel declines
                  ' the Z question.
                  Dim text = Saved(f.Button10, "2.5|OK", "Cancel", "OK", "7.5|OK", "Cancel", "Cancel")
                  Dim sections = Lists(text, "point")
                  Assert.Equal(3, sections.Count)
                  ' The first two sections are X cuts, so the x of their first point is the cut
                  ' position; the third is a Y cut at 7.5.
                  Assert.Equal({5.0, 2.5}, {sections(0)(0), sections(1)(0)})
                  Assert.Equal(7.5, sections(2)(1))
                  Assert.Contains("Y方向の断面を切りますか？", Seen(2))
                  Assert.Contains("Z方向の断面を切りますか？", Seen(5))
                  Assert.True(f.YOP.Checked)
              End Sub)
    End Sub

    <Fact>
    Public Sub Section_grid_file_holds_the_cut_values_with_its_header()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.ZOP.Checked = True
                  f.DanmenT.Text = "5"
                  f.DanmenCk.Checked = True
                  Assert.Equal("断面図（格子）出力", f.Button10.Text)
                  Dim grid = Nums(Saved(f.Button10))
                  ' Header: 5 by 5 nodes, origin 0 and 0, spacing 2.5 and 2.5, then 25 values.
                  Assert.Equal({5, 5, 0, 0, 2.5, 2.5}, grid.Take(6))
                  Assert.Equal(6 + 25, grid.Length)
                  For q = 0 To 24
                      ' q \ 5 gives the x node and q Mod 5 the y node, so y runs fastest; z is the
                      ' cut position 5.
                      Assert.Equal(Linear(2.5 * (q \ 5), 2.5 * (q Mod 5), 5), grid(6 + q), 9)
                  Next
                  ' Writing a section grid does not show the VRML window.
                  Assert.False(Forms.Form5.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub A_cut_outside_the_grid_is_refused()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.DanmenT.Text = "11"
                  ' 11 lies outside the 0..10 grid; OK dismisses the message, and no section is
                  ' counted.
                  Answer("OK", "Cancel")
                  Press(f.Button10)
                  Assert.Contains("範囲外です", Seen(0))
                  Assert.Equal("0", f.CountL.Text)
              End Sub)
    End Sub

    <Fact>
    Public Sub Isosurface_and_section_go_into_one_file_with_the_points()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear, 3)
                  f.DanmenT.Text = "5"
                  f.PointCk.Checked = True
                  Dim text = Saved(f.Button11)
                  Dim points = Lists(text, "point")
                  ' Five isosurfaces plus one section in a single file.
                  Assert.Equal(6, points.Count)
                  For cv = 0 To 4
                      AssertOnLevel(points(cv), AddressOf Linear, 1 + 16 * cv)
                  Next
                  ' The 3-node section holds 9 points, each with x = 5.
                  Assert.All(Enumerable.Range(0, 9), Sub(q) Assert.Equal(5, points(5)(3 * q)))
                  Assert.Equal(27, Regex.Matches(text, "geometry Sphere").Count)
                  Assert.True(Forms.Form3.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub Points_vrml_draws_every_measurement_grey_or_in_its_band()
        OnSta(Sub()
                  Dim f = Program()
                  Load(f, Points(AddressOf Linear))
                  Press(f.Button3)
                  Press(f.Button6)
                  Dim grey = Saved(f.Button12)
                  ' Without colours, each of the 20 spots is drawn in grey 0.8.
                  Assert.Equal(20, Regex.Matches(grey, "diffuseColor\s+0.8\s+0.8\s+0.8").Count)
                  ' θ 195 turns the points by θc = -15 degrees about z.
                  Dim t = 15 * Math.PI / 180, p = Spots(0)
                  Dim first = Nums(Regex.Match(grey, "translation([^\n]*)").Groups(1).Value)
                  ' The first translation is Spots(0) turned by 15 degrees about z, compared to 9
                  ' places.
                  Assert.Equal({p(0) * Math.Cos(t) - p(1) * Math.Sin(t), p(0) * Math.Sin(t) + p(1) * Math.Cos(t), p(2)}.Select(Function(v) Math.Round(v, 9)), first.Select(Function(v) Math.Round(v, 9)))
                  f.PointColorCk.Checked = True
                  Assert.Equal("測定点カラー出力", f.Button12.Text)
                  Dim colour = Saved(f.Button12)
                  ' Each spot's band is taken from Start to EndL over 155 bands; ListBox2 and
                  ' ListBox4 hold one entry for each band, found at index band - 1.
                  Dim expected = Spots.Select(Function(s) Band(Linear(s(0), s(1), s(2)), Val(f.StartT.Text), Val(f.EndL.Text), 155)).ToArray()
                  Dim rgb = Regex.Matches(colour, "diffuseColor([^\n]*)").Cast(Of Match)().Select(Function(m) Nums(m.Groups(1).Value)).ToArray()
                  Assert.Equal(20, rgb.Length)
                  Assert.Equal(Val(f.ListBox2.Items(expected(0) - 1)), rgb(0)(0), 9)
                  Assert.Equal(Val(f.ListBox4.Items(expected(19) - 1)), rgb(19)(2), 9)
              End Sub)
    End Sub

    <Fact>
    Public Sub Animation_shows_each_surface_in_turn()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  f.DtT.Text = "2" : f.EDtT.Text = "0.5"
                  Dim text = Saved(f.Button14)
                  Assert.Equal("VRML_動画", Forms.Form5.Text)
                  ' The second point list is the surface at level 17.
                  AssertOnLevel(Lists(text, "point")(1), AddressOf Linear, 17)
                  ' 2 s a surface in 0.5 s steps: 4 steps a surface, 4 x 5 + 3 keys.
                  Dim keys = Lists(text, "key"), values = Lists(text, "keyValue")
                  Assert.Equal(23, keys(0).Length)
                  ' The keyValue list is 0 at keys 5 to 9 and 1 everywhere else.
                  Assert.Equal(Enumerable.Range(0, 23).Select(Function(q) If(q >= 5 And q <= 9, 0.0, 1.0)), values(0))
                  Assert.Contains("cycleInterval", text)
                  ' (2 / 4 + 5) * 2 = 11 seconds for the whole cycle.
                  Assert.Equal((2 / 4 + 5) * 2, Nums(Regex.Match(text, "cycleInterval([^\n]*)").Groups(1).Value)(0), 9)
                  ' A step longer than twice the time a surface shows makes no key step.
                  f.DtT.Text = "1" : f.EDtT.Text = "3"
                  Press(f.Button14)
                  Assert.Contains(Seen, Function(m) m.Contains("等値面動画設定を正しく行ってください。"))
                  ' After refusing the settings, the cursor is back to the default.
                  Assert.Equal(Cursors.Default, f.Cursor)
              End Sub)
    End Sub

    <Fact>
    Public Sub Triangles_close_the_last_face_along_y()
        OnSta(Sub()
                  ' One cell; on its face y = 10 the level 1 crosses all four edges.
                  Dim f = Gridded(Function(x, y, z) (x - 5) * (z - 5) * y / 10, 2)
                  f.StartT.Text = "1" : f.FaceNT.Text = "1"
                  Press(f.Button6)
                  Dim text = Saved(f.Button9)
                  Dim points = Lists(text, "point")(0), faces = Lists(text, "coordIndex")(0)
                  ' Six points, and four triangles of four indexes each.
                  Assert.Equal(6 * 3, points.Length)
                  Assert.Equal(4 * 4, faces.Length)
                  ' At least one triangle has all three vertices on y = 10, which closes that
                  ' face.
                  Assert.Contains(Enumerable.Range(0, 4), Function(t) Enumerable.Range(0, 3).All(Function(c) points(3 * CInt(faces(4 * t + c)) + 1) = 10))
              End Sub)
    End Sub
End Class
