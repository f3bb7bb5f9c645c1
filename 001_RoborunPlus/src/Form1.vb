''' <summary>
''' Declares an empty form with no members or behavior of its own.
''' </summary>
Public Class Form1

End Class
