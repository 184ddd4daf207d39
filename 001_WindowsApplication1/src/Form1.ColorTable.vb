' Draws a vertical color legend in Form4's picture box and locks or unlocks two input fields from
' a check box. Button13 shows Form4 and calls ColorTable_Calc, which paints ColorNo colored bands
' from bottom to top and then writes 30 numeric labels beside them. Band colors come from the
' shared CoRF, CoGF and CoBF arrays (indexed 1 to ColorNo), and label values come from Sta and Ed.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        If Form4.Visible = False Then
            Form4.Visible = True
        End If
        Form4.PictureBox1.Visible = False
        Form4.PictureBox1.Visible = True
        Call ColorTable_Calc()
    End Sub
    Private Sub ColorTable_Calc()
        Dim g As System.Drawing.Graphics
        g = Form4.PictureBox1.CreateGraphics
        g.Clear(Drawing.Color.White)
        Dim DotH As Double

        ' A 20-pixel margin is left at top and bottom, so a height of 440 with ColorNo 10 gives
        ' bands 40 pixels tall, and band 1 spans y 420 to 380.
        DotH = (Val(Form4.PictureBox1.Height) - 40) / ColorNo

        For i = 1 To ColorNo
            Dim StartX = 10
            Dim EndY = Val(Form4.PictureBox1.Height) - 20 - DotH * (i - 1)
            Dim EndX = 50
            Dim StartY = Val(Form4.PictureBox1.Height) - 20 - DotH * (i)
            Dim myPoints(3) As Point
            myPoints(0) = New Point(StartX, EndY)
            myPoints(1) = New Point(EndX, EndY)
            myPoints(2) = New Point(EndX, StartY)
            myPoints(3) = New Point(StartX, StartY)
            ' Components are fractions scaled to 0–255, so each must lie between 0 and 1 or
            ' FromArgb throws.
            Using Br As New SolidBrush(System.Drawing.Color.FromArgb(CoRF(i) * 255, CoGF(i) * 255, CoBF(i) * 255))
                g.FillPolygon(Br, myPoints, Drawing2D.FillMode.Alternate)
            End Using
        Next i
        Dim fnt As New Font("Times New Roman", 10)
        Dim DH, TK As Double

        ' When FaceNT is 1 the step is zero, so every label shows Sta.
        If Val(FaceNT.Text) = 1 Then
            TK = 0
            DotH = (Val(Form4.PictureBox1.Height) - 40) / 29
        Else
            ' Thirty labels over 29 steps run from Sta to Ed, so Sta 0 and Ed 29 give 0, 1, …, 29.
            TK = (Ed - Sta) / 29
            DotH = (Val(Form4.PictureBox1.Height) - 40) / 29

        End If

        For i = 1 To 30
            Dim StartX = 60
            Dim EndY = Val(Form4.PictureBox1.Height) - 20 - DotH * (i - 1) - 5
            DH = Sta + TK * (i - 1)

            g.DrawString(DH, fnt, Brushes.Black, StartX, EndY)
        Next i
        fnt.Dispose()
        g.Dispose()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        ' Checking the box zeroes and disables αT and sT, and unchecking enables them and resets
        ' sT to 4.
        Select Case CheckBox1.Checked
            Case True
                αT.Text = 0
                sT.Text = 0
                αT.Enabled = False
                sT.Enabled = False

            Case False
                αT.Text = 0
                sT.Text = 4
                αT.Enabled = True
                sT.Enabled = True

        End Select
    End Sub

End Class
