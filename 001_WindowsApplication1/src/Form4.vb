''' <summary>
''' Draws a colour legend for data held on Form1, in a picture box that fills the form above a
''' full-width toggle button. Each repaint rereads the colour count, the RGB fractions, the range
''' and the interval from Form1's controls, so the legend shows whatever Form1 holds at paint time.
''' The button caption selects between two layouts. One is a stack of every colour band with 30
''' evenly spaced value labels. The other is one swatch per FaceNT entry, or a single swatch for the
''' TouchiVT value, each coloured by the band its value falls in. Resizing, clicking the picture and
''' pressing the button all lead to a repaint.
''' </summary>
Public Class Form4
    ''' <summary>
    ''' Per-band red, green and blue fractions, multiplied by 255 when brushes are made; slots 1 to
    ''' the Label25 count hold the bands and slot 0 stays zero.
    ''' </summary>
    Dim CoRF() As Double
    Dim CoGF() As Double
    Dim CoBF() As Double
    Dim Ed As Double
    Dim Sta As Double

    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Button1 takes the bottom 33 pixels of the client area; Resize keeps the same split.
        PictureBox1.Left = 0
        PictureBox1.Top = 0
        PictureBox1.Width = Me.ClientRectangle.Width
        PictureBox1.Height = Me.ClientRectangle.Height - 33

        Button1.Left = 0
        Button1.Width = PictureBox1.Width
        Button1.Top = PictureBox1.Height
    End Sub

    Private Sub Form4_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim G As Graphics
        ' Clearing to white after resizing wipes the old drawing, and the graphics object is
        ' disposed right after because it serves only this clear.
        G = PictureBox1.CreateGraphics()

        PictureBox1.Width = Me.ClientRectangle.Width
        PictureBox1.Height = Me.ClientRectangle.Height - 33

        Button1.Width = PictureBox1.Width
        Button1.Top = PictureBox1.Height

        G.Clear(Color.White)
        G.Dispose()
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        ' no(j) receives the band chosen for the j-th FaceNT entry; an entry that matches no band
        ' keeps 0 and so uses the zero colour slot, which draws black.
        Dim no(Val(Form1.FaceNT.Text)) As Long
        ReDim CoRF(Val(Form1.Label25.Text))
        ReDim CoGF(Val(Form1.Label25.Text))
        ReDim CoBF(Val(Form1.Label25.Text))

        For I As Long = 1 To Val(Form1.Label25.Text)
            ' Items are read by selecting each row in Form1's list boxes, so painting leaves the
            ' last row selected there.
            Form1.ListBox2.SelectedIndex = I - 1
            Form1.ListBox3.SelectedIndex = I - 1
            Form1.ListBox4.SelectedIndex = I - 1
            CoRF(I) = Val(Form1.ListBox2.SelectedItem)
            CoGF(I) = Val(Form1.ListBox3.SelectedItem)
            CoBF(I) = Val(Form1.ListBox4.SelectedItem)
        Next

        Dim OY, OX As Double
        If Button1.Text = "面だけの凡例に切り替える" Then
            ' Bands stack upward from 20 px above the bottom, each OY tall, leaving 20 px margins
            ' at top and bottom.
            OY = (Val(PictureBox1.Height) - 40) / Val(Form1.Label25.Text)

            For I As Long = 1 To Val(Form1.Label25.Text)
                Dim SX1, SY1, SX2, SY2 As Double
                SX1 = 10
                SY1 = Val(PictureBox1.Height) - 20 - OY * (I - 1)
                SX2 = 50
                SY2 = Val(PictureBox1.Height) - 20 - OY * I

                Dim p() As Point

                ReDim p(3)
                p(0) = New Point(SX1, SY1)
                p(1) = New Point(SX2, SY1)
                p(2) = New Point(SX2, SY2)
                p(3) = New Point(SX1, SY2)
                With e.Graphics
                    ' The list values are fractions; FromArgb needs 0 to 255 after scaling.
                    Using Br As New SolidBrush(Color.FromArgb(CoRF(I) * 255, CoGF(I) * 255, CoBF(I) * 255))
                        .FillPolygon(Br, p, System.Drawing.Drawing2D.FillMode.Alternate)
                    End Using
                End With
            Next

            Dim F1 As Font = New Font("Times New Roman", 10)
            Dim Stri As Double

            Sta = Val(Form1.StartT.Text)
            Ed = Val(Form1.EndL.Text)

            If Val(Form1.FaceNT.Text) = 1 Then
                OX = 0
                ' Thirty labels need 29 gaps, e.g. start 0 and end 290 give labels 0, 10, ...,
                ' 290; with one FaceNT entry OX is 0 and every label shows the start value.
                OY = (Val(PictureBox1.Height) - 40) / 29
            Else
                OX = (Ed - Sta) / 29
                OY = (Val(PictureBox1.Height) - 40) / 29
            End If

            For I As Long = 1 To 30
                Dim SX1, SY1 As Double
                SX1 = 60
                ' Each label is placed 5 px above its boundary line.
                SY1 = Val(PictureBox1.Height) - 20 - OY * (I - 1) - 5
                Stri = Sta + OX * (I - 1)
                e.Graphics.DrawString(Stri, F1, Brushes.Black, SX1, SY1)
            Next
            F1.Dispose()

        ElseIf Button1.Text = "もとの凡例に戻す" Then
            Dim no1 As Long
            Sta = Val(Form1.StartT.Text)
            ' OX is the value width of one colour band, e.g. start 0, end 100 and 4 bands give 25.
            OX = (Val(Form1.EndL.Text) - Val(Form1.StartT.Text)) / Val(Form1.Label25.Text)
            If Form1.TouchiVC.Checked = False Then
                For j As Long = 1 To Val(Form1.FaceNT.Text)
                    For i As Long = 1 To Val(Form1.Label25.Text)
                        If i < Val(Form1.Label25.Text) Then
                            ' Band i covers start+OX(i-1) up to but not including start+OXi; with
                            ' interval 30 the third entry's value 60 fails bands 1 (0-25) and 2
                            ' (25-50) and lands in band 3 (50-75).
                            If Sta + OX * (i - 1) <= Val(Form1.StartT.Text) + Form1.IntervalT.Text * (j - 1) And Sta + Form1.IntervalT.Text * (j - 1) < Val(Form1.StartT.Text) + OX * i Then
                                no(j) = i
                                ' Setting the loop variable to its bound makes Next step past it,
                                ' so the search stops at the first match.
                                i = Val(Form1.Label25.Text)
                            End If
                        ElseIf i = Val(Form1.Label25.Text) Then
                            ' The last band has no upper limit, so any value at or above its lower
                            ' edge falls into it.
                            If Val(Form1.StartT.Text) + OX * (i - 1) <= Val(Form1.StartT.Text) + Form1.IntervalT.Text * (j - 1) Then
                                no(j) = i
                                i = Val(Form1.Label25.Text)
                            End If
                        End If
                    Next i
                Next j

                ' Swatch height now divides the space among FaceNT entries instead of colour
                ' bands.
                OY = (Val(PictureBox1.Height) - 40) / Val(Form1.FaceNT.Text)


                For I As Long = 1 To Val(Form1.FaceNT.Text)
                    Dim SX1, SY1, SX2, SY2 As Double
                    SX1 = 10
                    SY1 = Val(PictureBox1.Height) - 20 - OY * (I - 1)
                    SX2 = 50
                    SY2 = Val(PictureBox1.Height) - 20 - OY * I

                    Dim p() As Point

                    ReDim p(3)
                    p(0) = New Point(SX1, SY1)
                    p(1) = New Point(SX2, SY1)
                    p(2) = New Point(SX2, SY2)
                    p(3) = New Point(SX1, SY2)
                    Dim no2 As Long
                    no2 = no(I)
                    With e.Graphics
                        Using Br As New SolidBrush(Color.FromArgb(CoRF(no2) * 255, CoGF(no2) * 255, CoBF(no2) * 255))
                            .FillPolygon(Br, p, System.Drawing.Drawing2D.FillMode.Alternate)
                        End Using
                    End With
                Next
            ElseIf Form1.TouchiVC.Checked = True Then
                For i As Long = 1 To Val(Form1.Label25.Text)
                    If i < Val(Form1.Label25.Text) Then
                        ' Same band search as above, applied to the single TouchiVT value and
                        ' stored in no(1).
                        If Sta + OX * (i - 1) <= Val(Form1.TouchiVT.Text) And Val(Form1.TouchiVT.Text) < Val(Form1.StartT.Text) + OX * i Then
                            no(1) = i
                            i = Val(Form1.Label25.Text)
                        End If
                    ElseIf i = Val(Form1.Label25.Text) Then
                        If Val(Form1.StartT.Text) + OX * (i - 1) <= Val(Form1.TouchiVT.Text) Then
                            no(1) = i
                            i = Val(Form1.Label25.Text)
                        End If
                    End If
                Next i

                Dim SX1, SY1, SX2, SY2 As Double
                SX1 = 10
                ' A fixed 30-pixel-high swatch placed near the vertical middle of the box.
                SY1 = (Val(PictureBox1.Height) - 20 - 5 + 15) / 2 + 20
                SX2 = 50
                SY2 = (Val(PictureBox1.Height) - 20 - 5 + 15) / 2 - 10

                Dim p() As Point

                ReDim p(3)
                p(0) = New Point(SX1, SY1)
                p(1) = New Point(SX2, SY1)
                p(2) = New Point(SX2, SY2)
                p(3) = New Point(SX1, SY2)
                no1 = no(1)
                With e.Graphics
                    Using Br As New SolidBrush(Color.FromArgb(CoRF(no1) * 255, CoGF(no1) * 255, CoBF(no1) * 255))
                        .FillPolygon(Br, p, System.Drawing.Drawing2D.FillMode.Alternate)
                    End Using
                End With
            End If

            If Form1.TouchiVC.Checked = True Then
                Dim F2 As Font = New Font("Times New Roman", 10)
                Dim Stri As Double

                Sta = Val(Form1.StartT.Text)
                Ed = Val(Form1.EndL.Text)

                Dim SX1, SY1 As Double
                SX1 = 60
                ' The label's top sits 10 px below the swatch's top edge.
                SY1 = (Val(PictureBox1.Height) - 20 - 5 + 15) / 2
                Stri = Val(Form1.TouchiVT.Text)
                e.Graphics.DrawString(Stri, F2, Brushes.Black, SX1, SY1)
                F2.Dispose()
            Else
                Dim F2 As Font = New Font("Times New Roman", 10)
                Dim Stri As Double

                Sta = Val(Form1.StartT.Text)
                Ed = Val(Form1.EndL.Text)

                If Val(Form1.FaceNT.Text) = 1 Then
                    OX = 0
                    OY = (Val(PictureBox1.Height) - 40) / Val(Form1.FaceNT.Text)
                Else
                    ' Labels step over FaceNT-1 gaps so the first shows the start and the last the
                    ' end, e.g. 0 to 100 over 5 entries gives 0, 25, 50, 75, 100.
                    OX = (Ed - Sta) / (Val(Form1.FaceNT.Text) - 1)
                    OY = (Val(PictureBox1.Height) - 40) / Val(Form1.FaceNT.Text)
                End If
                For I As Long = 1 To Val(Form1.FaceNT.Text)
                    Dim SX1, SY1 As Double
                    SX1 = 60
                    ' Subtracting OY/2 moves each label to the middle of its swatch, with a
                    ' further 10 px lift.
                    SY1 = Val(PictureBox1.Height) - 20 - OY * (I - 1) - 10 - OY / 2
                    Stri = Sta + OX * (I - 1)
                    e.Graphics.DrawString(Stri, F2, Brushes.Black, SX1, SY1)
                Next
                F2.Dispose()
            End If
        End If
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        ' Hiding and reshowing invalidates the box, so the legend is rebuilt from Form1's current
        ' values.
        PictureBox1.Visible = False
        PictureBox1.Visible = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Each click swaps the caption that Paint branches on; the repaint queued by the
        ' visibility toggle is handled after this handler returns, so it draws the new layout.
        If Button1.Text = "面だけの凡例に切り替える" Then
            PictureBox1.Visible = False
            PictureBox1.Visible = True
            Button1.Text = "もとの凡例に戻す"
        ElseIf Button1.Text = "もとの凡例に戻す" Then
            PictureBox1.Visible = False
            PictureBox1.Visible = True
            Button1.Text = "面だけの凡例に切り替える"
        End If
    End Sub
End Class
