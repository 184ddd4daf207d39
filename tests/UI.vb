Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's own default forms as a user would: each test body runs on its own STA
''' thread (so it gets fresh default instances), presses buttons on their tab, and answers the
''' modal dialogs that Mono's WinForms shows as forms.
''' </summary>
Friend Module UI
    ''' <summary>The message and input boxes answered so far: caption and message of each.</summary>
    Friend Seen As New List(Of String)

    Friend Sub OnSta(body As Action, Optional seconds As Integer = 240)
        Dim err As Exception = Nothing
        Dim th As New Thread(Sub()
                                 Try
                                     Seen.Clear()
                                     Pending.Clear()
                                     Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
                                     AddHandler timer.Tick, Sub() AnswerDialogs()
                                     timer.Start()
                                     body()
                                 Catch ex As Exception
                                     err = ex
                                 Finally
                                     For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                         f.Dispose()
                                     Next
                                 End Try
                             End Sub)
        th.SetApartmentState(ApartmentState.STA)
        th.IsBackground = True
        th.Start()
        Assert.True(th.Join(seconds * 1000), "the test did not end in time")
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    Friend ReadOnly Property Forms As Global.WindowsApplication1.My.MyProject.MyForms
        Get
            Return Global.WindowsApplication1.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>The program's main window, started as the program starts it.</summary>
    Friend Function Program() As Global.WindowsApplication1.Form1
        Dim f = Forms.Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Selects the tab that holds the button, then clicks it.</summary>
    Friend Sub Press(b As Button)
        Dim c As Control = b
        Do While c IsNot Nothing
            If TypeOf c Is TabPage Then CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
            c = c.Parent
        Loop
        Application.DoEvents()
        Assert.True(b.Enabled, b.Name & " is disabled")
        b.PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers, in order, the dialogs the next steps open: a path for a file dialog, a button
    ''' caption ("OK", "Cancel", "Yes", "No") for a message box, "text|OK" for an input box.
    ''' </summary>
    Friend Sub Answer(ParamArray replies() As String)
        Pending = New Queue(Of String)(replies)
    End Sub

    Private Pending As New Queue(Of String)

    Private Sub AnswerDialogs()
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse f.IsDisposed OrElse f.GetType().Assembly Is GetType(Global.WindowsApplication1.Form1).Assembly Then Continue For
            Dim message = TryCast(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), String)
            If Pending.Count = 0 Then
                Seen.Add("unanswered " & f.Text & ":" & message)
                f.Close()
                Exit Sub
            End If
            Dim reply = Pending.Dequeue()
            Dim all = Controls(f).ToList()
            If message Is Nothing Then message = String.Concat(all.OfType(Of Label).Select(Function(l) l.Text))
            Dim nameLabel = all.OfType(Of Label).FirstOrDefault(Function(l) l.Text.StartsWith("File name"))
            If nameLabel Is Nothing Then Seen.Add(f.Text & ":" & If(message, ""))
            If nameLabel IsNot Nothing And reply = "Cancel" Then
                Click(all, "Cancel")
            ElseIf nameLabel IsNot Nothing Then
                Dim box = all.OfType(Of ComboBox).Where(Function(x) x.Parent Is nameLabel.Parent).OrderBy(Function(x) Math.Abs(x.Top - nameLabel.Top)).First()
                box.Text = reply
                Click(all, If(f.Text.StartsWith("Save"), "Save", "Open"))
            ElseIf reply.Contains("|") Then
                all.OfType(Of TextBox).First().Text = reply.Split("|"c)(0)
                Click(all, reply.Split("|"c)(1))
            Else
                Click(all, reply)
            End If
            Exit Sub
        Next
    End Sub

    Private Sub Click(all As IEnumerable(Of Control), caption As String)
        all.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = caption).PerformClick()
    End Sub

    Private Iterator Function Controls(c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each grand In Controls(child)
                Yield grand
            Next
        Next
    End Function

    ''' <summary>A new empty folder for one test's files.</summary>
    Friend Function Folder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "grid3d-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Twenty measuring points with whole coordinates in the 0..10 cube.</summary>
    Friend ReadOnly Spots As Double()() = MakeSpots()

    Private Function MakeSpots() As Double()()
        Dim rnd As New Random(5)
        Return Enumerable.Range(1, 20).Select(Function(q) New Double() {rnd.Next(0, 11), rnd.Next(0, 11), rnd.Next(0, 11)}).ToArray()
    End Function

    Friend Function Linear(x As Double, y As Double, z As Double) As Double
        Return x + 2 * y + 3 * z + 1
    End Function

    Friend Function Quadratic(x As Double, y As Double, z As Double) As Double
        Return x * x + y * z + x
    End Function

    ''' <summary>Writes the points with the field's values as a measurement file, ended by a 0 id.</summary>
    Friend Function Points(field As Func(Of Double, Double, Double, Double), Optional spotList As Double()() = Nothing) As String
        Dim file = Path.Combine(Folder(), "points.csv")
        Dim lines = (If(spotList, Spots)).Select(Function(p, q) $"{q + 1},{p(0)},{p(1)},{p(2)},{field(p(0), p(1), p(2))}").ToList()
        lines.Add("0,0,0,0,0")
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>Loads a measurement file with 「測定データ」 and sets the 0..10 cube with n nodes an axis.</summary>
    Friend Sub Load(f As Global.WindowsApplication1.Form1, file As String, Optional n As Integer = 3)
        Answer(file)
        Press(f.Button1)
        f.XminT.Text = "0" : f.YminT.Text = "0" : f.ZminT.Text = "0"
        f.XmaxT.Text = "10" : f.YmaxT.Text = "10" : f.ZmaxT.Text = "10"
        f.NxT.Text = n.ToString() : f.NyT.Text = n.ToString() : f.NzT.Text = n.ToString()
    End Sub

    ''' <summary>
    ''' Estimates a field measured on every node of the 0..10 cube, so the grid holds it exactly,
    ''' and sets the isosurface levels with 「自動」.
    ''' </summary>
    Friend Function Gridded(field As Func(Of Double, Double, Double, Double), Optional n As Integer = 5) As Global.WindowsApplication1.Form1
        Dim f = Program()
        Load(f, Points(field, Nodes(n)), n)
        Press(f.Button3)
        Press(f.Button6)
        Return f
    End Function

    ''' <summary>Writes the grid with 「格子データ出力」 and returns the numbers of the .grd file.</summary>
    Friend Function Export(f As Global.WindowsApplication1.Form1) As Double()
        Dim file = Path.Combine(Folder(), "grid.grd")
        Answer(file)
        Press(f.Button5)
        Return Numbers(file)
    End Function

    Friend Function Numbers(file As String) As Double()
        Return Nums(IO.File.ReadAllText(file))
    End Function

    Friend Function Nums(text As String) As Double()
        Return text.Split({" "c, ","c, vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(t) Double.Parse(t, Globalization.CultureInfo.InvariantCulture)).ToArray()
    End Function

    ''' <summary>Presses a button that asks where to save, answers the further dialogs and returns the file's text.</summary>
    Friend Function Saved(b As Button, ParamArray more() As String) As String
        Dim file = Path.Combine(Folder(), "out.wrl")
        Answer({file}.Concat(more).ToArray())
        Press(b)
        Return IO.File.ReadAllText(file)
    End Function

    ''' <summary>The numbers of every "name[ ... ]" list of a VRML text, one array a list.</summary>
    Friend Function Lists(text As String, name As String) As List(Of Double())
        Return Regex.Matches(text, "(?<![A-Za-z])" & name & "\[([^\]]*)\]").Cast(Of Match)().Select(Function(m) Nums(m.Groups(1).Value)).ToList()
    End Function

    ''' <summary>Measuring points on every node of the 0..10 cube with n nodes an axis.</summary>
    Friend Function Nodes(n As Integer) As Double()()
        Dim d = 10 / (n - 1)
        Return (From i In Enumerable.Range(0, n) From j In Enumerable.Range(0, n) From k In Enumerable.Range(0, n) Select New Double() {i * d, j * d, k * d}).ToArray()
    End Function

    ''' <summary>Checks grid values (k fastest, then j, then i) against a field on the 0..10 cube.</summary>
    Friend Sub AssertGrid(grid As Double(), n As Integer, field As Func(Of Double, Double, Double, Double), Optional tolerance As Double = 0.000001)
        Dim d = 10 / (n - 1), q = 9
        Assert.Equal({n, n, n, 0, 0, 0, d, d, d}.Select(Function(v) Math.Round(v, 6)), grid.Take(9).Select(Function(v) Math.Round(v, 6)).ToArray())
        For i = 0 To n - 1
            For j = 0 To n - 1
                For k = 0 To n - 1
                    Assert.InRange(grid(q), field(i * d, j * d, k * d) - tolerance, field(i * d, j * d, k * d) + tolerance)
                    q += 1
                Next
            Next
        Next
    End Sub
End Module
