' Writes a user-chosen VRML 2.0 scene file: after checking the angle inputs it writes navigation,
' background, viewpoint and optional light nodes, then calls PointData and the optional grid
' routines while the file is still open, closes it and shows the file in Form3's browser.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SitenOK()
        ' Val of an empty string gives 0, which passes the range tests, so the explicit empty
        ' checks are what reject blank input; θ must lie in [0, 360) and φ in [-90, 90].
        If Val(θT.Text) < 0 Or 360 <= Val(θT.Text) Or θT.Text = "" Then
            Exit Sub
        ElseIf Val(φT.Text) < -90 Or 90 < Val(φT.Text) Or φT.Text = "" Then
            Exit Sub
        End If


        SaveFileDialog1.InitialDirectory = "" 'ダイアログの初期ディレクトリをセット
        'ファイルのフィルタをセット
        SaveFileDialog1.Filter = "wrlファイル(*.wrl)|*.wrl|全てのファイル|*.*"
        SaveFileDialog1.FilterIndex = 1 'フィルタの選択状態をセット
        'ダイアログを表示
        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'OKボタン押下
            FileNo = 3
            FileOpen(FileNo, SaveFileDialog1.FileName, OpenMode.Output)
            PrintLine(FileNo, "#VRML V2.0 utf8")
            PrintLine(FileNo, "NavigationInfo {")
            If hedlightCk.Checked = True Then
                PrintLine(FileNo, "headlight TRUE")
            ElseIf hedlightCk.Checked = False Then
                PrintLine(FileNo, "headlight FALSE")
            End If
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "Background{")
            PrintLine(FileNo, "skyColor[")
            If BackCk.Checked = False Then
                PrintLine(FileNo, "0 0 0")
            ElseIf BackCk.Checked = True Then
                PrintLine(FileNo, "1 1 1")
            End If
            PrintLine(FileNo, "]")
            PrintLine(FileNo, "}")
            PrintLine(FileNo, "Viewpoint{")
            PrintLine(FileNo, "position", cx, cy, cz)
            ' Rotation about the x axis by 90 − φc degrees, converted to radians; for φc = 30 this
            ' is 60°, about 1.047.
            PrintLine(FileNo, "orientation", 1, 0, 0, (90 - φc) * Math.PI / 180)
            PrintLine(FileNo, "}")
            If hedlightCk.Checked = False Then
                PrintLine(FileNo, "DirectionalLight{")
                PrintLine(FileNo, "direction", bx, by, bz)
                PrintLine(FileNo, "ambientIntensity", 0.5)
                PrintLine(FileNo, "}")
            End If
            PointData()
            If GridLineCk.Checked = True Then
                GridLine()
            End If
            If GridS3Ck.Checked = True Then
                GridS3()
            End If
            ' Closing before navigating makes sure buffered output is on disk before the browser
            ' loads the file.
            FileClose(FileNo)
            Form3.Visible = True
            Form3.WebBrowser1.Navigate(SaveFileDialog1.FileName)
        End If
    End Sub


End Class
