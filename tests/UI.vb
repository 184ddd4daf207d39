Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's own default forms as a user would: each test body runs on its own STA
''' thread (so it gets fresh default instances), presses buttons on their tab, and answers the
''' modal dialogs that Mono's WinForms shows as forms.
''' </summary>
Friend Module UI
    ''' <summary>The dialogs answered so far: caption and message of each.</summary>
    Friend Seen As New List(Of String)

    Friend Sub OnSta(body As Action, Optional seconds As Integer = 240)
        Dim err As Exception = Nothing
        Dim th As New Thread(Sub()
                                 Try
                                     Seen.Clear()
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

    ''' <summary>The program's main window, started as the program starts it.</summary>
    Friend Function Program() As Global.WindowsApplication1.Form1
        Dim f = Global.WindowsApplication1.My.MyProject.Forms.Form1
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
        Dim queue As New Queue(Of String)(replies)
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form).ToList()
                    If Not f.Visible OrElse f.IsDisposed OrElse f.GetType().Assembly Is GetType(Global.WindowsApplication1.Form1).Assembly Then Continue For
                    If queue.Count = 0 Then timer.Stop() : Exit Sub
                    Dim reply = queue.Dequeue()
                    Dim message = TryCast(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f), String)
                    Seen.Add(f.Text & ":" & If(message, ""))
                    Dim all = Controls(f).ToList()
                    Dim nameLabel = all.OfType(Of Label).FirstOrDefault(Function(l) l.Text.StartsWith("File name"))
                    If nameLabel IsNot Nothing Then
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
        timer.Start()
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
End Module
