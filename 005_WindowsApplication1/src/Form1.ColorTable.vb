' Draws a vertical color legend into Form4's picture box: 155 stacked bands colored from the CoRF,
' CoGF and CoBF arrays, then 30 numeric labels stepping from Sta toward Ed. The button handler
' shows Form4 before drawing. The checkbox switches αT and sT between locked zeros and editable
' defaults.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Bitmap
Imports System.Drawing
Imports System

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Form4.Visible = False Then
            Form4.Visible = True
        End If
        ColorTable_Calc()
    End Sub


    Private Sub ColorTable_Calc()
        Dim myGraphics As Graphics = Form4.PictureBox1.CreateGraphics()
        Dim Pts(3) As Point
        Dim yb, yUp, temp, dy As Double
        Dim jH As Double
        Dim myFont As Font
        myGraphics.Clear(Color.White)
        ' Band height leaves a 20-pixel margin top and bottom; for example, height 350 gives
        ' 310/155 = 2 pixels per band.
        jH = (Val(Form4.PictureBox1.Height) - 40) / 155
        For i = 1 To 155
            ' Band i runs from the baseline minus jH*(i-1) up to minus jH*i, between x=10 and
            ' x=50, so band 1 is at the bottom.
            yUp = Val(Form4.PictureBox1.Height) - 20 - jH * (i - 1)
            yb = 10
            Pts(0) = New Point(yb, yUp)
            yUp = Val(Form4.PictureBox1.Height) - 20 - jH * (i - 1)
            yb = 50
            Pts(1) = New Point(yb, yUp)
            yUp = Val(Form4.PictureBox1.Height) - 20 - jH * (i)
            yb = 50
            Pts(2) = New Point(yb, yUp)
            yUp = Val(Form4.PictureBox1.Height) - 20 - jH * (i)
            yb = 10
            Pts(3) = New Point(yb, yUp)
            ' The arrays hold fractions scaled to 0–255; FromArgb throws if a product falls
            ' outside that range.
            Using bandBrush As New SolidBrush(Color.FromArgb(CoRF(i) * 255, CoGF(i) * 255, CoBF(i) * 255))
                myGraphics.FillPolygon(bandBrush, Pts, FillMode.Alternate)
            End Using
        Next i
        myFont = New Font("Times New Roman", 10)
        ' A FaceNT value of 1 leaves dy at zero, so all 30 labels read Sta.
        If Val(FaceNT.Text) = 1 Then
            dy = 0
            jH = (Val(Form4.PictureBox1.Height) - 40) / 29
        Else
            ' There are 29 steps across 30 labels, so the top label reads Ed; for example, Sta 0
            ' and Ed 58 gives steps of 2.
            dy = (Ed - Sta) / 29
            jH = (Val(Form4.PictureBox1.Height) - 40) / 29
        End If

        For i = 1 To 30
            yUp = Val(Form4.PictureBox1.Height) - 20 - jH * (i - 1) - 5
            temp = Sta + dy * (i - 1)
            yb = 60
            myGraphics.DrawString(CStr(temp), myFont, Brushes.Black, yb, yUp)
        Next
        myFont.Dispose()
        myGraphics.Dispose()
    End Sub

    
    
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case CheckBox1.Checked
            Case True
                αT.Text = CStr(0)
                sT.Text = CStr(0)
                αT.Enabled = False
                sT.Enabled = False
            Case Else
                αT.Text = CStr(0)
                sT.Text = CStr(2)
                αT.Enabled = True
                sT.Enabled = True
        End Select
    End Sub



End Class
