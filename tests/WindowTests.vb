Imports System.Drawing
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports WindowsApplication1

''' <summary>Legend, colour tables, VRML history, data distribution, view and light.</summary>
Public Class WindowTests
    ''' <summary>Raises a protected On... event method of a control, as the mouse would.</summary>
    Private Shared Sub Raise(c As Control, name As String, args As EventArgs)
        ' GetMethod on Control finds the protected On... methods, and Invoke still dispatches to
        ' any override, so the control's handlers run as for real input; DoEvents then lets queued
        ' messages such as repaints finish before the caller asserts.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {args})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Left button, one click and no wheel delta, at client coordinates x and y.
    ''' </summary>
    Private Shared Function Mouse(x As Integer, y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    Private Shared Function Drawn(c As Control) As Bitmap
        ' The bitmap matches the control's current size, so a pixel read from it sits at the same
        ' position on the control.
        Dim bmp As New Bitmap(c.Width, c.Height)
        c.DrawToBitmap(bmp, New Rectangle(0, 0, c.Width, c.Height))
        Return bmp
    End Function

    Private Shared Function Entry(f As Form1, band As Integer) As Color
        ' ListBox2, ListBox3 and ListBox4 hold red, green and blue for each band as fractions from
        ' 0 to 1, and band is 1-based; for example a red of 1/3 gives CInt(85.0) = 85.
        Return Color.FromArgb(CInt(Val(f.ListBox2.Items(band - 1)) * 255), CInt(Val(f.ListBox3.Items(band - 1)) * 255), CInt(Val(f.ListBox4.Items(band - 1)) * 255))
    End Function

    <Fact>
    Public Sub Legend_shows_the_colour_table_then_only_the_surfaces()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear, 3)
                  Press(f.Button13)
                  Dim legend = Forms.Form4
                  Assert.True(legend.Visible)
                  Dim h = legend.PictureBox1.Height
                  Dim full = Drawn(legend.PictureBox1)
                  ' Row h - 21 shows band 1 and row 21 shows band 155, so the bar leaves 20 pixels
                  ' at each end and puts the lowest band at the bottom.
                  Assert.Equal(Entry(f, 1).ToArgb(), full.GetPixel(30, h - 21).ToArgb())
                  Assert.Equal(Entry(f, 155).ToArgb(), full.GetPixel(30, 21).ToArgb())
                  Press(legend.Button1)
                  ' The caption change shows that the button now switches back rather than
                  ' forward.
                  Assert.Equal("もとの凡例に戻す", legend.Button1.Text)
                  ' Five surfaces 1, 17, ..., 65 over 1..65: the second, 17, lies in band 39 of 155.
                  Dim surfaces = Drawn(legend.PictureBox1)
                  ' The bar's h - 40 pixels are split into five slots, and the second surface is
                  ' checked 1.5 slots above the bottom edge, in the middle of its slot.
                  Assert.Equal(Entry(f, 39).ToArgb(), surfaces.GetPixel(30, CInt(h - 20 - 1.5 * (h - 40) / 5)).ToArgb())
                  Assert.Equal(Entry(f, 1).ToArgb(), surfaces.GetPixel(30, h - 21).ToArgb())
              End Sub)
    End Sub

    <Fact>
    Public Sub Colour_tables_come_built_in_or_from_a_file()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear, 3)
                  ' Each pair is a table index and its entry count: 155, 100 and 60 for the
                  ' built-in tables, with Label25 echoing the count.
                  For Each pair In {(0, 155), (1, 100), (2, 60)}
                      f.ColorTableCom.SelectedIndex = pair.Item1
                      Assert.Equal(pair.Item2.ToString(), f.Label25.Text)
                      Assert.Equal(pair.Item2, f.ListBox2.Items.Count)
                  Next
                  ' After the loop the lists hold table 2, so its first red value, 1/3, is checked
                  ' to nine decimal places.
                  Assert.Equal(1 / 3, Val(f.ListBox2.Items(0)), 9)
                  Dim file = Path.Combine(Folder(), "colours.txt")
                  ' The first line gives the entry count and each later line one colour from 0 to
                  ' 255, split by a comma or a space, since both forms appear.
                  IO.File.WriteAllText(file, "3" & vbCrLf & "255,0,0" & vbCrLf & "0 128 0" & vbCrLf & "0,0,255" & vbCrLf)
                  Answer(file)
                  f.ColorTableCom.SelectedIndex = 3
                  Assert.Equal("3", f.Label25.Text)
                  Assert.Equal({1.0, 0, 0}, {Val(f.ListBox2.Items(0)), Val(f.ListBox3.Items(0)), Val(f.ListBox4.Items(0))})
                  ' Entries are scaled to 0..1 on load, so the 128 in the file becomes 128/255.
                  Assert.Equal(128 / 255, Val(f.ListBox3.Items(1)), 9)
                  Assert.Equal(3, f.ListBox4.Items.Count)
                  ' The highest surface takes the last colour of the table.
                  Dim colours = Regex.Matches(Saved(f.Button9), "diffuseColor([^\n]*)").Cast(Of Match)().Select(Function(m) Nums(m.Groups(1).Value)).ToArray()
                  Assert.Equal({0.0, 0, 1}, colours.Last())
              End Sub)
    End Sub

    <Fact>
    Public Sub Opened_vrml_files_are_listed_and_open_again_on_a_double_click()
        OnSta(Sub()
                  Dim f = Program()
                  Dim file = Path.Combine(Folder(), "scene.wrl")
                  ' A bare VRML 2.0 header line is the only content the file needs.
                  IO.File.WriteAllText(file, "#VRML V2.0 utf8")
                  Answer(file)
                  Press(f.Button23)
                  ' The list holds the full path once.
                  Assert.Equal({file}, f.ListBox1.Items.Cast(Of String)())
                  Assert.True(Forms.Form3.Visible)
                  ' Hiding Form3 first means the second visibility check proves that the
                  ' double-click opened it again.
                  Forms.Form3.Hide()
                  f.ListBox1.SelectedIndex = 0
                  Raise(f.ListBox1, "OnDoubleClick", EventArgs.Empty)
                  Assert.True(Forms.Form3.Visible)
              End Sub)
    End Sub

    <Fact>
    Public Sub Data_distribution_draws_the_points_and_the_typed_box()
        Dim here = Environment.CurrentDirectory
        Try
            ' The working directory is changed for this test and restored in Finally, so a failure
            ' cannot leak it into other tests.
            Environment.CurrentDirectory = Folder()
            OnSta(Sub()
                      Dim f = Program()
                      Load(f, Points(AddressOf Linear))
                      f.ZmaxT.Text = "20"
                      Press(f.Button22)
                      Dim text = IO.File.ReadAllText("c:\Point.wrl")
                      ' The text is expected to contain exactly 20 spheres.
                      Assert.Equal(20, Regex.Matches(text, "geometry Sphere").Count)
                      Dim box = Lists(text, "point").Single()
                      ' Eight corners of the box: the bottom face at z 0 with x and y from 0 to
                      ' 10, then the same four corners at z 20, taken from ZmaxT.
                      Assert.Equal({0.0, 0, 0, 10, 0, 0, 10, 10, 0, 0, 10, 0, 0, 0, 20, 10, 0, 20, 10, 10, 20, 0, 10, 20}, box)
                      Assert.True(Forms.Form3.Visible)
                  End Sub)
        Finally
            Environment.CurrentDirectory = here
        End Try
    End Sub

    <Fact>
    Public Sub View_and_light_settings_set_the_viewpoint_and_the_light()
        OnSta(Sub()
                  Dim f = Gridded(AddressOf Linear, 3)
                  f.TabControl1.SelectedTab = f.TabPage4
                  f.XDT.Text = "2"
                  ' Editing XDT leaves the distance at its default of 30.
                  Assert.Equal("30", f.RT.Text)
                  Press(f.Button16)
                  ' Button16 sets all three scales back to 1 and sets direction 195, dip 55 and
                  ' distance 21.
                  Assert.Equal({"1", "1", "1", "195", "55", "21"}, {f.XDT.Text, f.YDT.Text, f.ZDT.Text, f.θT.Text, f.φT.Text, f.RT.Text})
                  ' The compass: right of the centre (85, 85) is 90, the lower arc at 45 degrees down is 45.
                  Raise(f.GroupBox11, "OnMouseMove", Mouse(120, 85))
                  Assert.Equal("90", f.Label13.Text)
                  Assert.True(f.Label13.Visible)
                  ' Hovering only updates the label, and MouseDown stores the hovered value; (77,
                  ' 328) lies on the dip arc.
                  Raise(f.GroupBox11, "OnMouseDown", Mouse(120, 85))
                  Raise(f.GroupBox11, "OnMouseMove", Mouse(77, 328))
                  Assert.Equal("45", f.Label14.Text)
                  Raise(f.GroupBox11, "OnMouseDown", Mouse(77, 328))
                  Assert.Equal({"90", "45"}, {f.θT.Text, f.φT.Text})
                  ' Moving onto the tab page outside the compass hides both hover labels.
                  Raise(f.TabPage4, "OnMouseMove", Mouse(5, 5))
                  Assert.False(f.Label13.Visible Or f.Label14.Visible)
                  ' Clicking GroupBox12 switches the compass to the light, and its caption
                  ' changes.
                  Raise(f.GroupBox12, "OnMouseClick", Mouse(5, 5))
                  Assert.Equal({"光源方向と光源伏角", "光源方向"}, {f.GroupBox11.Text, f.Label15.Text})
                  Raise(f.GroupBox11, "OnMouseMove", Mouse(85, 50))
                  ' The point (85, 50) lies straight above the centre, which gives a trend of 0.
                  Raise(f.GroupBox11, "OnMouseDown", Mouse(85, 50))
                  Assert.Equal("0", f.LightTrendT.Text)
                  Raise(f.GroupBox10, "OnMouseClick", Mouse(5, 5))
                  Assert.Equal("視点方向と視点伏角", f.GroupBox11.Text)
                  f.hedlightCk.Checked = True
                  ' Checking the headlight box disables the trend box.
                  Assert.False(f.LightTrendT.Enabled)
                  Press(f.Button17)
                  ' Button17 clears the headlight and sets the light to trend 180 and dip 45.
                  Assert.Equal({"False", "180", "45", "True"}, {f.hedlightCk.Checked.ToString(), f.LightTrendT.Text, f.LightDipT.Text, f.LightTrendT.Enabled.ToString()})
                  ' Looking straight down from the south: the camera is RT above the centre.
                  f.θT.Text = "180" : f.φT.Text = "90"
                  Dim text = Saved(f.Button12)
                  ' The centre (5, 5) with the camera 21 above it, the distance RT was given
                  ' earlier; rounding to nine places absorbs floating-point error.
                  Assert.Equal({5.0, 5, 5 + 21}, Nums(Regex.Match(text, "position([^\n]*)").Groups(1).Value).Select(Function(v) Math.Round(v, 9)))
                  ' 0.707106781 is sin 45° rounded to nine places.
                  Assert.Equal({0.0, 0.707106781, -0.707106781}, Nums(Regex.Match(text, "direction([^\n]*)").Groups(1).Value).Select(Function(v) Math.Round(v, 9)))
              End Sub)
    End Sub

    <Fact>
    Public Sub Weight_formula_is_drawn_on_the_estimate_tab()
        OnSta(Sub()
                  Dim f = Program()
                  f.TabControl1.SelectedTab = f.TabPage2
                  ' DoEvents lets the newly shown tab paint before its pixels are read.
                  Application.DoEvents()
                  ' Pixel (80, 32) of GroupBox3 is expected to be black once the tab is painted.
                  Assert.Equal(Color.Black.ToArgb(), Drawn(f.GroupBox3).GetPixel(80, 32).ToArgb())
              End Sub)
    End Sub
End Class
