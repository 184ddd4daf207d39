Imports System.Text.RegularExpressions
Imports WindowsApplication1

''' <summary>Button2 「格子データ」: a 3-D grid or a DEM from the files the program writes.</summary>
Public Class GridFileTests
    ''' <summary>Heights (x + y) / 4 from 0 to 5, and a field that also grows with z.</summary>
    Private Shared Function Field(x As Double, y As Double, z As Double) As Double
        ' At z = 0 the value is exactly the height (x + y) / 4, so the z = 0 section that
        ' ZSectionGrid writes can be read back as the terrain; at (10, 10, 10) the field reaches 5
        ' + 1 = 6.
        Return (x + y) / 4 + z / 10
    End Function

    ''' <summary>
    ''' The same Button2 reads either kind of file, chosen by which option is checked, so the option
    ''' is set first; the answer is queued before the press because the file dialog opens during the
    ''' click.
    ''' </summary>
    Private Shared Sub LoadGrid(f As Form1, file As String, dem As Boolean)
        If dem Then f.DEMOPCk.Checked = True Else f.Grid3DOPCk.Checked = True
        Answer(file)
        Press(f.Button2)
    End Sub

    ''' <summary>Writes the Z section at z = 0 as a section grid, the file a DEM is read from.</summary>
    Private Shared Function ZSectionGrid(f As Form1) As String
        ' With DanmenCk checked Button10 writes the section as a grid file instead of VRML; the
        ' box is cleared afterwards so later presses of Button10 draw VRML again.
        Dim file = Path.Combine(Folder(), "dem.grd")
        f.ZOP.Checked = True
        f.DanmenT.Text = "0"
        f.DanmenCk.Checked = True
        Answer(file)
        Press(f.Button10)
        f.DanmenCk.Checked = False
        Return file
    End Function

    <Fact>
    Public Sub A_loaded_grid_gives_the_same_isosurface_as_before_the_restart()
        ' Each OnSta body runs on its own thread with fresh default forms, so the isosurface text
        ' is kept in a variable outside both bodies and compared after the restart.
        Dim file = Path.Combine(Folder(), "grid.grd"), before = ""
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear)
                  Answer(file)
                  Press(f.Button5)
                  before = Saved(f.Button9)
              End Sub)
        OnSta(Sub()
                  Dim f = Program()
                  ' A grid cut short ends the read; the next load still opens its file.
                  Dim cut = Path.Combine(Folder(), "cut.grd")
                  ' The header gives 5 nodes an axis, origin 0 and spacing 2.5, but only two of
                  ' the 125 values follow, so the read runs out of numbers.
                  IO.File.WriteAllText(cut, " 5  5  5  0  0  0  2.5  2.5  2.5 " & vbCrLf & "1 2")
                  Assert.ThrowsAny(Of Exception)(Sub() LoadGrid(f, cut, False))
                  ' Loading the complete file right after the failed read checks that the form can
                  ' still open and read a grid.
                  LoadGrid(f, file, False)
                  ' Five nodes from 0 with spacing 2.5 end at 0 + 4 * 2.5 = 10 on each axis.
                  Assert.Equal({"0", "10", "0", "10", "0", "10", "5", "5", "5", "2.5", "2.5", "2.5"},
                               {f.Xmin2L.Text, f.Xmax2L.Text, f.Ymin2L.Text, f.Ymax2L.Text, f.Zmin2L.Text, f.Zmax2L.Text, f.Nx2L.Text, f.Ny2L.Text, f.Nz2L.Text, f.Dx2L.Text, f.Dy2L.Text, f.Dz2L.Text})
                  ' Linear gives 1 at (0, 0, 0) and 10 + 20 + 30 + 1 = 61 at (10, 10, 10); the
                  ' grid holds no empty cells.
                  Assert.Equal({"1", "61", "0"}, {f.Fmin2L.Text, f.Fmax2L.Text, f.nullL.Text})
                  ' Button6 sets the levels again from the loaded range, so the isosurface must
                  ' match the one drawn from the estimated grid.
                  Press(f.Button6)
                  Assert.Equal(before, Saved(f.Button9))
                  AssertGrid(Export(f), 5, AddressOf Linear)
                  f.NxxT.Text = "3" : f.NyyT.Text = "3" : f.NzzT.Text = "3"
                  ' Three nodes an axis fall on 0, 5 and 10, which are also nodes of the 5-node
                  ' grid, so the resampled values still match Linear.
                  Press(f.Button19)
                  AssertGrid(Export(f), 3, AddressOf Linear)
              End Sub)
    End Sub

    <Fact>
    Public Sub Measurements_after_a_grid_fill_its_empty_cells_and_report_the_errors()
        OnSta(Sub()
                  Dim file = Path.Combine(Folder(), "holes.grd")
                  ' Nodes(3) runs with k fastest, so index 26 is the corner (10, 10, 10); the
                  ' value 9.0E+150 marks it as empty.
                  Dim values = Nodes(3).Select(Function(p) Linear(p(0), p(1), p(2))).ToArray()
                  values(26) = 9.0E+150
                  ' Header: 3 nodes an axis, origin 0, spacing 5, followed by the 27 values.
                  IO.File.WriteAllText(file, " 3  3  3  0  0  0  5  5  5 " & vbCrLf & String.Join(" ", values))
                  Dim f = Program()
                  LoadGrid(f, file, False)
                  ' With the corner empty the largest value left is Linear(5, 10, 10) = 5 + 20 +
                  ' 30 + 1 = 56, and one cell is counted as empty.
                  Assert.Equal({"1", "56", "1"}, {f.Fmin2L.Text, f.Fmax2L.Text, f.nullL.Text})
                  Assert.False(f.NxxT.Enabled)
                  ' The point at (10, 10, 10) is nearest the empty corner and gives it 61.
                  Answer(Points(AddressOf Linear, Nodes(3).Skip(13).ToArray()))
                  Press(f.Button1)
                  ' All 14 points are read, and the counts in NpL and N0L together cover every one
                  ' of them.
                  Assert.Equal({"14", "14"}, {f.NaL.Text, (Val(f.NpL.Text) + Val(f.N0L.Text)).ToString()})
                  ' Each point lies on a grid node with Linear's exact value, so the largest error
                  ' stays near zero.
                  Assert.InRange(Val(f.ErrorMaxL.Text), 0, 0.000001)
                  Assert.Equal(14000, Val(f.J1L.Text), 3)
                  ' The export still writes the empty marker for the last node.
                  Assert.Equal(9.0E+150, Export(f).Last())
              End Sub)
    End Sub

    <Fact>
    Public Sub A_dem_is_read_from_a_z_section_grid_and_switches_the_terrain_on()
        OnSta(Sub()
                  Dim f = Program()
                  ' DEMOPCk stays disabled until a 3-D grid has been estimated.
                  Assert.False(f.DEMOPCk.Enabled)
                  f = Gridded(AddressOf Field)
                  Assert.True(f.DEMOPCk.Enabled)
                  ' DEMCk can only be checked once a DEM has been read.
                  Assert.False(f.DEMCk.Enabled)
                  Dim file = ZSectionGrid(f)
                  LoadGrid(f, file, True)
                  Assert.Equal({file, "断面図設定（地形面DEM入力済）"}, {f.DEMFileNameL.Text, f.GroupBox6.Text})
                  Assert.True(f.DEMCk.Enabled)
                  ' A new 3-D grid leaves the DEM behind.
                  Dim grid = Path.Combine(Folder(), "grid.grd")
                  Answer(grid)
                  Press(f.Button5)
                  ' Reading a 3-D grid after the DEM restores the plain group caption and disables
                  ' the DEM check box again.
                  LoadGrid(f, grid, False)
                  Assert.Equal("断面図設定", f.GroupBox6.Text)
                  Assert.False(f.DEMCk.Enabled)
                  ' After Button15 the grid labels read NoData, the DEM file label reports that no
                  ' file is open, and DEMOPCk is neither enabled nor checked.
                  Press(f.Button15)
                  Assert.Equal({"NoData", "NoData", "NoData", "格子データ（DEM）ファイルは開かれていません"}, {f.Xmin2L.Text, f.Nz2L.Text, f.Dz2L.Text, f.DEMFileNameL.Text})
                  Assert.False(f.DEMOPCk.Enabled Or f.DEMOPCk.Checked)
              End Sub)
    End Sub

    <Fact>
    Public Sub A_section_along_the_terrain_with_its_contours_and_clipped_sides()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Field)
                  ' The DEM comes from the z = 0 section of Field, so every terrain height is (x +
                  ' y) / 4.
                  LoadGrid(f, ZSectionGrid(f), True)
                  ' With an empty position and DEMCk checked, the Z section follows the terrain
                  ' instead of a typed height.
                  f.DanmenT.Text = ""
                  f.ZOP.Checked = True
                  f.DEMCk.Checked = True
                  f.ConCk.Checked = True
                  f.SokumenCk.Checked = True
                  Assert.True(f.Button10.Enabled)
                  Dim text = Saved(f.Button10)
                  Dim terrain = Lists(text, "point")(0)
                  ' One terrain point for each node of the 5 by 5 section.
                  Assert.Equal(25 * 3, terrain.Length)
                  For q = 0 To terrain.Length - 1 Step 3
                      Assert.Equal((terrain(q) + terrain(q + 1)) / 4, terrain(q + 2), 9)
                  Next
                  ' Levels are Start + Interval * c for c from 0 to FaceN - 1, rounded to 6 places
                  ' so they compare with the rounded field values below.
                  Dim levels = Enumerable.Range(0, Val(f.FaceNT.Text)).Select(Function(c) Math.Round(Val(f.StartT.Text) + Val(f.IntervalT.Text) * c, 6)).ToArray()
                  Dim contour = Lists(text, "point")(1)
                  Assert.NotEmpty(contour)
                  For q = 0 To contour.Length - 1 Step 3
                      ' Each contour point on the terrain must carry one of those levels.
                      Assert.Contains(Math.Round(Field(contour(q), contour(q + 1), contour(q + 2)), 6), levels)
                  Next
                  ' The four sides stop at the terrain.
                  Dim sides = Lists(text, "point").Skip(2).Take(4).ToList()
                  Assert.Equal(4, sides.Count)
                  For Each side In sides
                      For q = 0 To side.Length - 1 Step 3
                          ' Each side point lies between z = 0 and the terrain height at its x and
                          ' y; the 1e-9 allows for rounding.
                          Assert.InRange(side(q + 2), 0, (side(q) + side(q + 1)) / 4 + 0.000000001)
                      Next
                  Next
                  ' X and Y cuts with their sides give one colour group for each face.
                  f.ConCk.Checked = False
                  For Each cut In {f.XOP, f.YOP}
                      cut.Checked = True
                      f.DanmenT.Text = "5"
                      For Each shape In Saved(f.Button10).Split({"geometry IndexedFaceSet"}, StringSplitOptions.None).Skip(1)
                          ' In each face set, the number of faces (the -1 ends in coordIndex) must
                          ' equal the number of colour groups (the -1 ends in colorIndex).
                          Assert.Equal(Lists(shape, "coordIndex")(0).Count(Function(v) v = -1), Lists(shape, "colorIndex")(0).Count(Function(v) v = -1))
                      Next
                  Next
                  ' A Z cut below the terrain leaves the terrain as it was for the next cut.
                  f.DanmenCk.Checked = True
                  ' DanmenCk is checked, so these saves are section grids; a Z cut at 1 is made
                  ' between two equal cuts at 3, and both texts must match.
                  For Each cut In {f.ZOP, f.XOP}
                      cut.Checked = True
                      f.DanmenT.Text = "3"
                      Dim first = Saved(f.Button10)
                      f.ZOP.Checked = True
                      f.DanmenT.Text = "1"
                      Saved(f.Button10)
                      cut.Checked = True
                      f.DanmenT.Text = "3"
                      Assert.Equal(first, Saved(f.Button10))
                  Next
              End Sub)
    End Sub
End Class
