''' <summary>
''' Opens the main window and checks its caption, its five tab captions in order, that Button1 is
''' visible and enabled, and that Button5 starts disabled.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub Start_shows_the_five_tabs_and_the_measurement_button()
        OnSta(Sub()
                  Dim f = Program()
                  Assert.Equal("3次元格子推定", f.Text)
                  Assert.Equal({"ファイル入力", "格子点値の推定", "視点設定", "描写＆出力設定", "レポート＆格子数変更"},
                               f.TabControl1.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray())
                  Assert.True(f.Button1.Visible And f.Button1.Enabled)
                  Assert.False(f.Button5.Enabled)
              End Sub)
    End Sub
End Class
