''' <summary>
''' Window whose two progress bars Form1 shows during long calculations.
''' </summary>
Public Class Form2

End Class
