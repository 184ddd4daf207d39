''' <summary>
''' Sizes the form on load to a square half the primary screen's width.
''' </summary>
Public Class Form5
    Private Sub Form5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            .Width = Screen.PrimaryScreen.Bounds.Width / 2
            .Height = .Width
        End With
    End Sub
End Class
